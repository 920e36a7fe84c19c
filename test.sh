#!/usr/bin/env bash
# Builds the solution and runs every test assembly under Mono; ends with "N passed, N failed".
# The tests use the running site and its SQL Server stand-in: when the site doesn't answer,
# ./run.sh is started here with a fresh data folder and stopped at the end.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all WEB_PORT=${WEB_PORT:-8080} DB_PORT=${DB_PORT:-14330}
export WEB_URL="http://127.0.0.1:$WEB_PORT/" DB_SERVER="127.0.0.1,$DB_PORT"
dotnet build Automation.sln -nologo -v q 2>&1 | grep -E " error |rror\(s\)" | sort -u
[ "${PIPESTATUS[0]}" -eq 0 ] || { echo "build failed"; echo "0 passed, 1 failed"; exit 1; }
if ! curl -s -o /dev/null "${WEB_URL}pSetAppLock.aspx"; then
  export DATA_DIR=$(mktemp -d)
  ./run.sh >/dev/null || { echo "start failed"; echo "0 passed, 1 failed"; exit 1; }
  trap './run.sh stop >/dev/null; rm -rf "$DATA_DIR"' EXIT
fi
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0
for dir in tests/*/; do
  name=$(basename "$dir"); dll="$dir/bin/Debug/$name.dll"
  out=$(mono "$runner" "$dll" -noappdomain 2>&1); echo "$out" | grep -vE "^\s+at |^\s*$"
  line=$(echo "$out" | grep -E "Total: [0-9]+" | tail -1)
  if [ -z "$line" ]; then failed=$((failed + 1)); continue; fi
  t=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/'); e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/'); s=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + t - f - e - s)); failed=$((failed + f + e))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
