#!/usr/bin/env bash
# Builds the program and the SQL Server stand-in, starts the stand-in on a fresh data folder that
# holds the sample source database (FR5Data) and the template (FR6BlankDB), runs the tests under
# Xvfb, and stops the stand-in.
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
cd "$top"
dotnet build stubs/SqlServer/SqlServer.vbproj -v q -nologo
dotnet build tests/DataTransfer.Tests/DataTransfer.Tests.vbproj -v q -nologo
data=$(mktemp -d)
sqlite3 "$data/FR5Data.mdf" < tests/Data/FR5Sample.sql
cp src/bin/Debug/net48/MainFiles/FR6BlankDB.mdf "$data/FR6BlankDB.mdf"
log="$data/server.log"
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe --data "$data" > "$log" 2>&1 &
server=$!
trap 'kill $server 2>/dev/null; rm -rf "$data"' EXIT
for _ in $(seq 1 100); do grep -q "listening" "$log" && break; sleep 0.2; done
export MONO_IOMAP=all
# The console runner sits beside the program (see the test project): extra arguments such as
# "-class DataTransfer.Tests.StartTests" choose tests.
bin=tests/DataTransfer.Tests/bin/Debug/net48
status=0
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$bin/xunit.console.exe" "$bin/DataTransfer.Tests.dll" -noshadow -xml "$data/results.xml" "$@" || status=$?
sed -n 's/.*<assembly [^>]* passed="\([0-9]*\)" failed="\([0-9]*\)" skipped="\([0-9]*\)".*/\1 passed, \2 failed, \3 skipped/p' "$data/results.xml"
exit $status
