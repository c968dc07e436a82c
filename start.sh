#!/usr/bin/env bash
# Installs what the dashboard needs, builds it and starts it: PostgreSQL on localhost:5433 (data in .pgdata/),
# Mono's FastCGI server on 127.0.0.1:9000 and nginx on 127.0.0.1:8080. `./start.sh stop` stops all three.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
cd "$root"
pg() { su postgres -s /bin/sh -c "$*"; }
running() { [ -f "$1" ] && kill -0 "$(head -n 1 "$1")" 2>/dev/null; }

if [ "${1:-}" = stop ]; then
    if running .run/nginx.pid; then nginx -p "$root/" -c conf/nginx.conf -s stop; fi
    if running .run/fastcgi.pid; then kill "$(cat .run/fastcgi.pid)"; fi
    if running .pgdata/postmaster.pid; then pg "$(ls -d /usr/lib/postgresql/*/bin | tail -n 1)/pg_ctl -D '$root/.pgdata' -m fast stop"; fi
    exit 0
fi

packages="mono-fastcgi-server4 nginx-light postgresql curl tzdata"
if ! dpkg -s $packages >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $packages
fi
pgbin=$(ls -d /usr/lib/postgresql/*/bin | tail -n 1)
(cd src && npm install --no-audit --no-fund --no-package-lock)
cp stubs/Login.aspx src/Login.aspx
dotnet build src/App.vbproj
mkdir -p .run

# The database runs as postgres, which must reach the project's folder.
pg "test -x '$root'" || { d=$root; while [ "$d" != / ]; do chmod o+x "$d"; d=$(dirname "$d"); done; }
if [ ! -f .pgdata/PG_VERSION ]; then
    mkdir -p .pgdata && chown postgres .pgdata
    pg "$pgbin/initdb -D '$root/.pgdata' -U postgres --auth=trust" >/dev/null
    printf "port = 5433\nlisten_addresses = 'localhost'\nunix_socket_directories = ''\n" >> .pgdata/postgresql.conf
fi
if ! running .pgdata/postmaster.pid; then
    pg "$pgbin/pg_ctl -D '$root/.pgdata' -l '$root/.pgdata/server.log' -w start" >/dev/null
fi
export PGHOST=localhost PGPORT=5433 PGUSER=postgres PGOPTIONS='-c client_min_messages=warning'
psql -tAc "SELECT 1 FROM pg_database WHERE datname = 'hospitaldashboard'" | grep -q 1 || createdb hospitaldashboard
psql -q -v ON_ERROR_STOP=1 -d hospitaldashboard -f src/App_Data/schema.sql

if ! running .run/fastcgi.pid; then
    PATH="$root/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 > .run/fastcgi.log 2>&1 &
    echo $! > .run/fastcgi.pid
fi
if ! running .run/nginx.pid; then nginx -p "$root/" -c conf/nginx.conf; fi
url=http://127.0.0.1:8080/OP/HospitalDashboard.aspx
curl -s -o /dev/null --fail --retry 60 --retry-delay 1 --retry-connrefused "$url"
echo "The dashboard is at $url"
