#!/usr/bin/env bash
# The test command: sets up what the tests need (stubs/setup.sh: packages, PostgreSQL and the test
# database sk0722test), starts a private Xvfb display, builds, runs the NUnit tests under Mono and
# prints "N passed, N failed". The copies of the program that the tests made are removed afterwards.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
bash "$root/stubs/setup.sh" sk0722 sk0722test
dotnet build "$root/tests/SK0722.Tests/SK0722.Tests.vbproj" -nologo -v q
source "$root/stubs/xvfb.sh"
cd "$root/tests/SK0722.Tests/bin/Debug/net48"
set +e
mono ~/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe SK0722.Tests.exe --noheader --inprocess --labels=Before --result=TestResult.xml 2>&1 | tee /tmp/sk0722-tests.txt
set -e
rm -rf "${TMPDIR:-/tmp}"/sk0722-*/
line=$(grep -m1 'Test Count:' /tmp/sk0722-tests.txt || echo "Test Count: 0, Passed: 0, Failed: 1")
passed=$(sed -E 's/.*Passed: ([0-9]+).*/\1/' <<<"$line")
failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$line")
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
