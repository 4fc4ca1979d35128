#!/bin/bash
# Sets up the machine, builds DrataNor and its tests, and runs the tests under Xvfb.
set -e
root="$(cd "$(dirname "$0")/.." && pwd)"
bash "$root/scripts/setup.sh"
dotnet build "$root/tests/DrataNor.Tests.vbproj"
export DISPLAY="${DISPLAY:-:99}" MONO_IOMAP=all
cd "$root/tests/bin/Debug/net48"
status=0
mono "$HOME/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe" DrataNor.Tests.dll --noheader || status=$?
# The plain closing line
grep -o 'passed="[0-9]*" failed="[0-9]*"' TestResult.xml | head -1 | sed 's/passed="\([0-9]*\)" failed="\([0-9]*\)"/\1 passed, \2 failed/'
exit $status
