#!/bin/bash
# Starts a local MariaDB server, loads tests/odbc.sql, defines the DSN TickerPointTest for it in
# /etc/odbc.ini and lists the DSN in Mono's registry, where the ODBC dialog looks for it.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! mariadb-admin ping >/dev/null 2>&1; then
    mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
    [ -d /var/lib/mysql/mysql ] || mariadb-install-db --user=mysql >/dev/null
    (mariadbd --user=mysql >/tmp/mariadbd.log 2>&1 &)
    for i in $(seq 60); do mariadb-admin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb < tests/odbc.sql
cat > /etc/odbc.ini <<'INI'
[TickerPointTest]
Driver = MariaDB Unicode
Server = localhost
Database = tickerpoint
INI
key="$HOME/.mono/registry/CurrentUser/software/odbc/odbc.ini/odbc data sources"
mkdir -p "$key"
echo '<values><value name="TickerPointTest" type="string">MariaDB Unicode</value></values>' > "$key/values.xml"
