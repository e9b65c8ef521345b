#!/usr/bin/env bash
# Builds every part, starts the database servers and runs all tests under Mono.
# Ends with "N passed, N failed" and a non-zero exit code when anything failed.
set -u
cd "$(dirname "$0")"
# 007's event viewer window needs a display: without one, the run goes on under Xvfb.
if [ -z "${DISPLAY:-}" ] && command -v xvfb-run >/dev/null; then exec xvfb-run -a bash "$PWD/$(basename "$0")" "$@"; fi
export MONO_IOMAP=all
bash scripts/servers.sh start || { echo "0 passed, 1 failed (servers did not start)"; exit 1; }
dotnet build Enterprise.slnx -nologo -v q || { echo "0 passed, 1 failed (build)"; exit 1; }
runner=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
passed=0; failed=0
for t in */tests/bin/Debug/net48/*.Tests.dll; do
    out=$(mono "$runner" "$t" 2>&1); echo "$out"
    sum=$(echo "$out" | grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+" | tail -1)
    if [ -z "$sum" ]; then failed=$((failed + 1)); continue; fi
    read -r total errors fails skipped <<<"$(echo "$sum" | sed -E 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/')"
    passed=$((passed + total - fails - skipped)); failed=$((failed + fails + errors))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
