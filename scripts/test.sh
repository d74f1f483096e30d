#!/usr/bin/env bash
# Builds everything and runs every test assembly under Mono with xunit's console runner.
# Ends with one line: N passed, N failed.
set -e
cd "$(dirname "$0")/.."
bash scripts/build.sh
. scripts/env.sh
bash stubs/SqlServer/start.sh
[ -f out/xunit.console.exe ] || cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net472/* out/
passed=0; failed=0; status=0
for t in out/*.Tests.dll; do
  [ -e "$t" ] || continue
  log=$(mktemp)
  # A hang fails its assembly instead of eating the whole run.
  (cd out && timeout -k 30 "${WATERCOST_TEST_TIMEOUT:-1800}" mono xunit.console.exe "$(basename "$t")" -noshadow -noappdomain -nocolor) >"$log" 2>&1 || status=1
  cat "$log"
  line=$(grep -E 'Total: [0-9]+' "$log" | tail -1)
  if [ -z "$line" ]; then echo "no result from $t"; status=1; failed=$((failed+1)); fi
  total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  fail=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
  err=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  skip=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + total - fail - err - skip)); failed=$((failed + fail + err))
  rm -f "$log"
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && exit $status || exit 1
