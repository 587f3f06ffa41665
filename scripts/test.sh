#!/bin/bash
# Builds and runs all tests: fresh databases and the site started (scripts/start.sh with RESET=1),
# the xunit tests run under Mono (arguments pass on to xunit.console), then everything stopped.
# Ends with a line "N passed, N failed".
top=$(cd "$(dirname "$0")/.." && pwd)
RESET=1 bash "$top/scripts/start.sh" || exit 1
trap 'bash "$top/scripts/stop.sh"' EXIT
dotnet build "$top/tests/Tests.vbproj" -v q -nologo >"$top/run/test-build.log" 2>&1 || { cat "$top/run/test-build.log"; exit 1; }
runner=$(ls -d "$(dotnet nuget locals global-packages -l | sed 's/^[^/]*//')"/xunit.runner.console/2.9.3/tools/net48)
# Mono does not give the tests their own Tests.dll.config: run them in the runner's domain, with it as the runner's config.
rm -rf "$top/run/xunit" && cp -r "$runner" "$top/run/xunit"
cp "$top/tests/bin/Tests.dll.config" "$top/run/xunit/xunit.console.exe.config"
MONO_IOMAP=all mono "$top/run/xunit/xunit.console.exe" "$top/tests/bin/Tests.dll" -noappdomain -parallel none "$@" | tee "$top/run/test.log"
summary=$(grep -E 'Total: [0-9]+' "$top/run/test.log" | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$summary")
failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$summary")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$summary")
skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$summary")
[ -z "$summary" ] && { echo "0 passed, 1 failed"; exit 1; }
failed=$((failed + errors))
echo "$((total - failed - skipped)) passed, $failed failed"
[ "$failed" = 0 ]
