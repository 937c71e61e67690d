-- The ODBC test source: a database, a user with a password and a table with a few rows.
CREATE DATABASE IF NOT EXISTS tickerpoint;
CREATE USER IF NOT EXISTS 'ticker'@'localhost' IDENTIFIED BY 'ticker-pw';
GRANT ALL PRIVILEGES ON tickerpoint.* TO 'ticker'@'localhost';
USE tickerpoint;
DROP TABLE IF EXISTS news;
CREATE TABLE news (id INT PRIMARY KEY, headline VARCHAR(100), category VARCHAR(20));
INSERT INTO news VALUES (1, 'Markets open higher', 'Business'), (2, 'Rain expected', 'Weather'), (3, 'Team wins final', 'Sport');
