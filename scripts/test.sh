#!/usr/bin/env bash
# Builds everything and runs every test assembly under Mono with xunit's console runner.
# The program's window tests share one main window per process, so each of their classes runs in
# a process of its own. Ends with one line: N passed, N failed.
set -e
cd "$(dirname "$0")/.."
bash scripts/build.sh
. scripts/env.sh
bash stubs/SqlServer/start.sh
[ -f out/xunit.console.exe ] || cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net472/* out/
passed=0; failed=0; status=0
run() {
  log=$(mktemp)
  # A hang fails its run instead of eating the whole CI time.
  (cd out && timeout -k 30 "${WATERCOST_TEST_TIMEOUT:-600}" mono xunit.console.exe "$@" -noshadow -noappdomain -nocolor) >"$log" 2>&1 || status=1
  cat "$log"
  line=$(grep -E 'Total: [0-9]+' "$log" | tail -1)
  if [ -z "$line" ]; then echo "no result from $*"; status=1; failed=$((failed+1)); fi
  total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  fail=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
  err=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  skip=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + ${total:-0} - ${fail:-0} - ${err:-0} - ${skip:-0})); failed=$((failed + ${fail:-0} + ${err:-0}))
  rm -f "$log"
}
for t in out/*.Tests.dll; do
  name=$(basename "$t" .dll)
  if [ "$name" = WaterCost.Tests ]; then
    for c in $(grep -ho "public class \w*Tests" tests/WaterCost.Tests/*.cs | awk '{print $3}' | sort -u); do
      run "$name.dll" -class "WaterCost.Tests.$c"
    done
  else
    run "$name.dll"
  fi
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && exit $status || exit 1
