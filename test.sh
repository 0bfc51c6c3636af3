#!/usr/bin/env bash
# Builds everything, starts the database, the SQL Server stand-in and the example site (./start.sh site),
# runs all the tests under Mono, and stops what it started.
cd "$(dirname "$0")"
./start.sh site || { ./stop.sh; exit 1; }
dotnet test tests | tee /tmp/utility-tests.log
status=${PIPESTATUS[0]}
./stop.sh
sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\).*/\2 passed, \1 failed/p' /tmp/utility-tests.log
exit $status
