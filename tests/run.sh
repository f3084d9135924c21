#!/usr/bin/env bash
# Builds the program and its tests, then runs the tests under Mono in a virtual display and
# prints "N passed, N failed". Exits non-zero when the build or a test fails.
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/WindowsApplication1.Tests.vbproj -c Release -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.22.0/tools/nunit3-console.exe"
log="$(mktemp)"
cd tests/bin/Release/net48
MONO_IOMAP=all TZ=Europe/Amsterdam HOME="$(mktemp -d)" xvfb-run -a -s "-screen 0 1024x768x24 -noreset" \
    mono "$runner" WindowsApplication1.Tests.dll --inprocess --noresult > "$log" 2>&1
status=$?
sed -n '/Errors, Failures and Warnings/,/Run Settings/p' "$log"
summary="$(sed -nE 's/^ *Test Count: [0-9]+, Passed: ([0-9]+), Failed: ([0-9]+).*/\1 passed, \2 failed/p' "$log")"
if [ -z "$summary" ]; then cat "$log"; echo "0 passed, 1 failed"; exit 1; fi
echo "$summary"
exit $status
