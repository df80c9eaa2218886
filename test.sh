#!/usr/bin/env bash
# Builds every project of the solution, then runs every test assembly (bin/*.Tests.dll) under Mono with the
# xunit console runner, under Xvfb when no display is set. Ends with the line "N passed, N failed".
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Expert.slnx -nologo -clp:ErrorsOnly -v q || { echo "0 passed, 1 failed"; exit 1; }
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
xvfb=""
[ -z "${DISPLAY:-}" ] && xvfb="xvfb-run -a"
passed=0
failed=0
for tests in bin/*.Tests.dll; do
    log=$(mktemp)
    (cd bin && timeout 1200 $xvfb mono "$runner" "$(basename "$tests")" -noshadow -parallel none) 2>&1 | tee "$log" | grep -v '^\s*at '
    summary=$(grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+" "$log" | tail -1)
    if [ -z "$summary" ]; then
        echo "$tests: the runner ended without a summary"
        failed=$((failed + 1))
    else
        read -r total errors fails skipped <<<"$(echo "$summary" | sed -E 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/')"
        passed=$((passed + total - errors - fails - skipped))
        failed=$((failed + errors + fails))
    fi
    rm -f "$log"
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
