#!/usr/bin/env bash
# Builds the solution and runs every test assembly under Mono; ends with "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Automation.sln -nologo -v q 2>&1 | grep -E "error|Error" | sort -u
[ "${PIPESTATUS[0]}" -eq 0 ] || { echo "build failed"; echo "0 passed, 1 failed"; exit 1; }
# The SQL Server stand-in for the tests that use a database, on its own port and data folder.
export DB_PORT=${DB_PORT:-14331} DB_SERVER="127.0.0.1,${DB_PORT:-14331}"
data=$(mktemp -d)
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "$DB_PORT" "$data" >"${DB_LOG:-/dev/null}" 2>&1 &
dbpid=$!
trap 'kill $dbpid 2>/dev/null; rm -rf "$data"' EXIT
for i in $(seq 50); do (echo >/dev/tcp/127.0.0.1/$DB_PORT) 2>/dev/null && break; sleep 0.2; done
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0
for dll in tests/*/bin/Debug/*.Tests.dll; do
  out=$(mono "$runner" "$dll" -noappdomain 2>&1); echo "$out" | grep -vE "^\s+at |^\s*$"
  line=$(echo "$out" | grep -E "Total: [0-9]+" | tail -1)
  if [ -z "$line" ]; then failed=$((failed + 1)); continue; fi
  t=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/'); e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/'); s=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + t - f - e - s)); failed=$((failed + f + e))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
