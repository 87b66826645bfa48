#!/usr/bin/env bash
# Starts the SQL Server stand-in (not SQL Server: a TDS server on SQLite) in the background.
# A new data folder gets the program's schema (001_actualnyugta/sql/schema.sql) and seed.sql.
# Settings: SQLSERVER_PORT (1433), SQLSERVER_BROWSER_PORT (1434, 0 for none),
#           SQLSERVER_DATA (data folder, /tmp/sqlserver-standin).
set -eu
here=$(cd "$(dirname "$0")" && pwd)
root=$(cd "$here/../.." && pwd)
port=${SQLSERVER_PORT:-1433}
data=${SQLSERVER_DATA:-/tmp/sqlserver-standin}
dll="$here/bin/Debug/net10.0/sqlserver-standin.dll"
[ -f "$dll" ] || dotnet build -nologo -v q "$here/SqlServerStandin.csproj" >/dev/null
if [ -f "$data.pid" ]; then kill "$(cat "$data.pid")" 2>/dev/null || true; sleep 0.5; fi
scripts=()
if [ -z "$(ls -A "$data" 2>/dev/null)" ]; then
  scripts=(--run "$root/001_actualnyugta/sql/schema.sql" --run "$here/seed.sql")
fi
mkdir -p "$data"
nohup dotnet "$dll" --port "$port" --browser-port "${SQLSERVER_BROWSER_PORT:-1434}" --data "$data" "${scripts[@]}" > "$data.log" 2>&1 &
echo $! > "$data.pid"
for _ in $(seq 150); do
  kill -0 "$(cat "$data.pid")" 2>/dev/null || break
  if grep -q "listening" "$data.log"; then cat "$data.log"; exit 0; fi
  sleep 0.2
done
cat "$data.log" >&2
exit 1
