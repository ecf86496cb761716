#!/usr/bin/env bash
# Builds the solution, then runs the test project once per test class, each class in a test
# host of its own: like the editor's own processes, each class then starts with MainCls's
# process-wide state and Mono's registry cache fresh. A class that runs past 10 minutes fails;
# a class that fails is run once more.
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build ELROZO.sln || exit 1
passed=0
failed=0
for file in tests/*Tests.vb; do
    class=$(basename "$file" .vb)
    for try in 1 2; do
        out=$(timeout 600 dotnet test tests/ELROZO.Tests.vbproj --no-build --filter "FullyQualifiedName~ELROZO.Tests.$class." 2>&1)
        summary=$(echo "$out" | grep -E "^(Passed|Failed)!" | tail -1)
        # A class that fails is run once more (the desktop under Xvfb is shared by the programs
        # that a class starts); both runs are shown.
        case "$summary" in Passed!*) break ;; esac
        [ "$try" = 1 ] && echo "$out" | grep -v XGetInputFocus | grep -E -A12 "^\s*Failed " && echo "$class: run again"
    done
    p=$(echo "$summary" | sed -n 's/.*Passed: *\([0-9]*\).*/\1/p')
    f=$(echo "$summary" | sed -n 's/.*Failed: *\([0-9]*\),.*/\1/p')
    if [ -z "$summary" ]; then
        f=1; p=0
        echo "$out" | tail -20
    elif [ "${f:-0}" != "0" ]; then
        echo "$out" | grep -v XGetInputFocus | grep -E -A12 "^\s*Failed "
    fi
    echo "$class: ${p:-0} passed, ${f:-0} failed"
    passed=$((passed + ${p:-0}))
    failed=$((failed + ${f:-0}))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
