#!/bin/bash
# Builds the program, its stand-ins and its tests, and runs the tests under Xvfb; ends with 'N passed, N failed'.
set -e
[ -n "${DISPLAY:-}" ] || exec xvfb-run -a -s "-ac -screen 0 1024x768x24" bash "$0"
cd "$(dirname "$0")/.."
gcc -shared -fPIC -o stubs/libwinmm.so stubs/winmm.c
dotnet build tests/InstaladorScripts.Tests.vbproj -v q -nologo
matchbox-window-manager 2>/dev/null &
sleep 1
set +e
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    tests/bin/Debug/net48/InstaladorScripts.Tests.dll | tee tests/bin/xunit.log
status=${PIPESTATUS[0]}
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' tests/bin/xunit.log |
    { read -r total errors failed skipped; echo "$((total - failed - skipped)) passed, $((failed + errors)) failed"; }
exit $status
