#!/bin/bash
# Starts PostgreSQL (creating the database and loading the schema), builds the site and serves it
# with fastcgi-mono-server4 behind nginx on 127.0.0.1:8080. Run as root; safe to run again.
set -e
cd "$(dirname "$0")"
pg_ctlcluster 15 main start 2>/dev/null || true
until pg_isready -q -h 127.0.0.1; do sleep 1; done
su postgres -c "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname = 'theatre'\"" | grep -q 1 ||
    su postgres -c "psql -qc \"CREATE ROLE theatre LOGIN PASSWORD 'theatre'\""
su postgres -c "psql -tAc \"SELECT 1 FROM pg_database WHERE datname = 'theatre'\"" | grep -q 1 || su postgres -c "createdb -O theatre theatre"
PGPASSWORD=theatre psql -q -h 127.0.0.1 -U theatre -d theatre -v ON_ERROR_STOP=1 -f src/db/schema.sql
dotnet build src -nologo -v q
mkdir -p run
[ -f run/fastcgi.pid ] && kill "$(cat run/fastcgi.pid)" 2>/dev/null && sleep 1
[ -f run/nginx.pid ] && nginx -p "$PWD/" -c nginx.conf -s stop 2>/dev/null && sleep 1
nohup fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 > run/fastcgi.log 2>&1 &
echo $! > run/fastcgi.pid
nginx -p "$PWD/" -c nginx.conf
for i in $(seq 120); do curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx && break; sleep 1; done
curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx
echo "Dashboard: http://127.0.0.1:8080/Theatre/TheatreDashboard.aspx (sign in first at http://127.0.0.1:8080/Login.aspx)"
