#!/bin/bash
# Builds everything, starts the programs (run/start.sh), runs the tests on Mono, stops the
# programs again and prints "N passed, N failed" as its last line.
set -e
. "$(dirname "$0")/env.sh"
cd "$ROOT"
run/build.sh
run/start.sh
trap 'run/stop.sh' EXIT
# the console runner runs from a copy beside the hosts' settings (run/host.exe.config)
rm -rf "$AO_RUN/xunit" && cp -r "$(dirname "$(cat tests/bin/Debug/net48/runner.txt)")" "$AO_RUN/xunit"
cp run/host.exe.config "$AO_RUN/xunit/xunit.console.exe.config"
runner="$AO_RUN/xunit/xunit.console.exe"
set +e
mono "$runner" tests/bin/Debug/net48/Tests.dll -noshadow -parallel none "$@" | tee "$AO_RUN/tests.log"
rc=${PIPESTATUS[0]}
set -e
line=$(grep -E 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' "$AO_RUN/tests.log" | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$line"); errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$line")
failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$line"); skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$line")
echo "$((total - failed - skipped - errors)) passed, $((failed + errors)) failed" | tee "$AO_RUN/summary"
[ "$rc" -eq 0 ] && [ -n "$line" ] && [ "$total" -gt 0 ]
