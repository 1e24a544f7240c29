#!/usr/bin/env bash
# Builds every project and runs the xunit tests under Mono (and Xvfb where there is no display).
# Prints the closing line "N passed, N failed"; exits non-zero on a build error or a failed test.
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build GarvoMex.sln -nologo -v q || exit 1
export MONO_IOMAP=all
export MONO_CONFIG=$(mktemp)
sh stubs/ScaleDevice/mono-serial-config.sh "$MONO_CONFIG" || exit 1
packages=$(dotnet nuget locals global-packages --list | sed "s/^global-packages: *//")
runner=$(ls "$packages"/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe) || exit 1
out=$(mktemp)
x=""; [ -z "${DISPLAY:-}" ] && x="xvfb-run -a"
$x mono "$runner" tests/bin/Debug/net48/GarvoMex.Tests.dll -noshadow -noappdomain -parallel none 2>&1 | tee "$out"
rc=${PIPESTATUS[0]}
total=$(grep -oP 'Total: \K\d+' "$out" | tail -1); failed=$(grep -oP 'Failed: \K\d+' "$out" | tail -1)
errors=$(grep -oP 'Errors: \K\d+' "$out" | tail -1); skipped=$(grep -oP 'Skipped: \K\d+' "$out" | tail -1)
failed=$(( ${failed:-0} + ${errors:-0} ))
# The failures again at the end, where a shortened log still shows them.
grep -A6 "\[FAIL\]" "$out"
echo "$(( ${total:-0} - failed - ${skipped:-0} )) passed, $failed failed"
[ "$rc" -eq 0 ] && [ -n "$total" ] && [ "$failed" -eq 0 ]
