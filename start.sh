#!/usr/bin/env bash
# Builds the SQL Server stand-in and the program, starts the stand-in on data/ (made when missing,
# holding the sample source database as FR5Data and the template as FR6BlankDB; an existing one is
# kept), runs the program with this script's arguments (/frmMain: Data Transfer), and stops the
# stand-in when the program ends.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build stubs/SqlServer/SqlServer.vbproj -v q -nologo
dotnet build src/DataTransfer.vbproj -v q -nologo
if [ ! -d data ]; then
  mkdir data
  sqlite3 data/FR5Data.mdf < tests/Data/FR5Sample.sql
  cp src/bin/Debug/net48/MainFiles/FR6BlankDB.mdf data/FR6BlankDB.mdf
fi
log=data/server.log
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe --data data > "$log" 2>&1 &
server=$!
trap 'kill $server 2>/dev/null' EXIT
for _ in $(seq 1 100); do grep -q "listening" "$log" && break; sleep 0.2; done
display=()
[ -n "${DISPLAY:-}" ] || display=(xvfb-run -a)
MONO_IOMAP=all "${display[@]}" mono src/bin/Debug/net48/DataTransfer.exe "$@"
