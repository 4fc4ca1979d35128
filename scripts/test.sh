#!/bin/bash
# Sets up the machine, builds DrataNor and its tests, and runs the tests under Xvfb.
set -e
root="$(cd "$(dirname "$0")/.." && pwd)"
bash "$root/scripts/setup.sh"
dotnet build "$root/tests/DrataNor.Tests.vbproj"
packages="$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')"
export DISPLAY=:99 MONO_IOMAP=all
cd "$root/tests/bin/Debug/net48"
status=0
mono "$packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe" DrataNor.Tests.dll --noheader --inprocess || status=$?
# The plain closing line
grep -o 'passed="[0-9]*" failed="[0-9]*"' TestResult.xml | head -1 | sed 's/passed="\([0-9]*\)" failed="\([0-9]*\)"/\1 passed, \2 failed/'
exit $status
