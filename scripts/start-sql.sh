#!/usr/bin/env bash
# Starts the SQL Server stand-in (stubs/SqlServer) in the background on 127.0.0.1:$SQL_PORT
# (default 14330) with the database file $SQL_DB (default run/lp.db). A new file gets the schema
# and the sample data; --fresh throws the old file away first.
set -euo pipefail
cd "$(dirname "$0")/.."
port="${SQL_PORT:-14330}"
dbfile="${SQL_DB:-run/lp.db}"
mkdir -p run
if [ -f run/sql.pid ]; then kill "$(cat run/sql.pid)" 2>/dev/null || true; rm -f run/sql.pid; sleep 0.5; fi
if (echo >"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then echo "port $port is in use" >&2; exit 1; fi
if [ "${1:-}" = "--fresh" ]; then rm -f "$dbfile" "$dbfile-wal" "$dbfile-shm"; fi
dotnet build -nologo -v q stubs/SqlServer/SqlServer.csproj >/dev/null
args=(--port "$port" --db "$dbfile" --schema DraleLia/src/App_Data/schema.sql)
[ -f DraleLia/src/App_Data/sampledata.sql ] && args+=(--data DraleLia/src/App_Data/sampledata.sql)
nohup dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "${args[@]}" >run/sql.log 2>&1 &
echo $! >run/sql.pid
for _ in $(seq 1 100); do
  (echo >"/dev/tcp/127.0.0.1/$port") 2>/dev/null && { echo "SQL Server stand-in on 127.0.0.1:$port ($dbfile)"; exit 0; }
  sleep 0.2
done
cat run/sql.log >&2; exit 1
