#!/usr/bin/env bash
# Builds and runs the tests: starts everything (start.sh), loads the tests' data (tests/data.sql), runs
# the VB xunit tests against the site over SOAP, then stops what start.sh started.
set -uo pipefail
cd "$(dirname "$0")"
bash start.sh || { bash start.sh stop; exit 1; }
mariadb -S run/mysql.sock -u root < tests/data.sql
dotnet test tests/Tests.vbproj -nologo --logger "console;verbosity=normal" | tee run/tests.log
rc=${PIPESTATUS[0]}
echo "tests: $(grep -oP '^\s+Passed:\s+\K\d+' run/tests.log || echo 0) passed, $(grep -oP '^\s+Failed:\s+\K\d+' run/tests.log || echo 0) failed"
bash start.sh stop
exit $rc
