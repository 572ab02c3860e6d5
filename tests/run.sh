#!/usr/bin/env bash
# Builds the program and its tests, runs the tests under Mono on a virtual display, and ends with
# the line "N passed, N failed" from the runner's totals.
cd "$(dirname "$0")" || exit 2
dotnet build vchecker.Tests.vbproj -c Release -nologo -v q || exit 1
runner="$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
MONO_IOMAP=all xvfb-run -a mono "$runner" bin/Release/net48/vchecker.Tests.dll -noshadow 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
read -r total errors failed skipped < <(grep -oE 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' "$log" | tail -n 1 | grep -oE '[0-9]+' | tr '\n' ' ')
rm -f "$log"
echo "$(( ${total:-0} - ${errors:-0} - ${failed:-0} - ${skipped:-0} )) passed, $(( ${errors:-0} + ${failed:-0} )) failed"
exit "$rc"
