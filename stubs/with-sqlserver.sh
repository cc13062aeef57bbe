#!/usr/bin/env bash
# Starts the SQL Server stand-in (stubs/SqlServer) on 127.0.0.1:${FENRODEX_SQL_PORT:-14333} with the
# schema of FenroDex/sql and the sample data of stubs/SampleData.sql, runs the command given,
# then ends the stand-in. FENRODEX_DATA names the data folder (default: a new empty one).
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
port=${FENRODEX_SQL_PORT:-14333}
data=${FENRODEX_DATA:-$(mktemp -d)}
mkdir -p "$data"
dotnet build "$root/stubs/SqlServer/SqlServer.csproj" -nologo -v q -o "$root/stubs/SqlServer/bin/out" >/dev/null
dotnet "$root/stubs/SqlServer/bin/out/SqlServer.dll" --port "$port" --data "$data" \
    "$root"/FenroDex/sql/*.sql "$root/stubs/SampleData.sql" >"$data/sqlserver.log" 2>&1 &
pid=$!
trap 'kill $pid 2>/dev/null || true' EXIT
for _ in $(seq 1 150); do
    (echo >"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break
    kill -0 $pid 2>/dev/null || { cat "$data/sqlserver.log"; exit 1; }
    sleep 0.2
done
export MONO_IOMAP=all
"$@"
