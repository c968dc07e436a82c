#!/usr/bin/env bash
# Installs and starts what the tests need (start.sh), runs them, and stops it all again.
# The tests put steps of today up to 12 hours back, so the site, the database and the tests all run with the clock
# in a zone where it is now 20:00-20:59.
set -euo pipefail
cd "$(dirname "$0")"
h=$(date -u +%-H)
k=$(( (20 - h + 36) % 24 - 12 ))
if [ $k -ge 0 ]; then export TZ=Etc/GMT-$k; else export TZ=Etc/GMT+$(( -k )); fi
./start.sh stop
trap './start.sh stop' EXIT
./start.sh
dotnet test tests/Tests.vbproj
