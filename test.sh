#!/bin/bash
# Builds everything and runs all tests (xunit's net48 console runner under Mono, in Xvfb).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build TP30.sln -nologo -v quiet
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48"
out=tests/bin/Debug/net48
cp "$runner"/xunit.console.exe "$runner"/xunit.runner.*.dll "$out"/
cp tests/xunit.console.exe.config "$out"/
status=0
xvfb-run -a -s "-screen 0 1920x1080x24" mono "$out"/xunit.console.exe "$out"/TP30.Tests.dll -parallel none -noappdomain "$@" | tee "$out"/test-output.txt || status=$?
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/echo "tests: $((\1-\2-\3-\4)) passed, $((\2+\3)) failed, \4 skipped"/p' "$out"/test-output.txt | bash
exit $status
