#!/bin/bash
# Builds the site, starts PostgreSQL, fastcgi-mono-server4 and nginx, and returns once
# http://127.0.0.1:8080/navshell.aspx answers, with the servers running in the background.
# It can be run again: it restarts the web servers on the new build.
set -e
cd "$(dirname "$0")"
root=$(pwd)
mkdir -p run

# The script that the page's head loads.
[ -f node_modules/jquery/jquery.min.js ] || npm install --no-save --no-package-lock --prefix "$root" jquery@1.9.1
mkdir -p src/App_JScript
cp node_modules/jquery/jquery.min.js src/App_JScript/jquery-1.9.1.min.js

# The database that src/Web.config's connection string names.
pg_ctlcluster 15 main status > /dev/null || pg_ctlcluster 15 main start
sql() { su postgres -c "psql -qtAc \"$1\""; }
[ "$(sql "SELECT 1 FROM pg_roles WHERE rolname = 'navshell'")" = 1 ] || sql "CREATE ROLE navshell LOGIN PASSWORD 'navshell'"
[ "$(sql "SELECT 1 FROM pg_database WHERE datname = 'navshell'")" = 1 ] || sql "CREATE DATABASE navshell OWNER navshell"
PGPASSWORD=navshell PGOPTIONS=--client-min-messages=warning psql -q -h 127.0.0.1 -U navshell -d navshell -f db/schema.sql

dotnet build src -nologo -v q

# fastcgi-mono-server4 keeps the assembly it has loaded, so it starts anew on each run.
pkill -f fastcgi-mono-server4 || true
while pgrep -f fastcgi-mono-server4 > /dev/null; do sleep 0.2; done
setsid nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 > run/mono.log 2>&1 < /dev/null &
nginx -p "$root/" -c "$root/nginx.conf" -s reload 2> /dev/null || nginx -p "$root/" -c "$root/nginx.conf"

for i in $(seq 120); do
    code=$(curl -s -o /dev/null -w '%{http_code}' http://127.0.0.1:8080/navshell.aspx || true)
    if [ "$code" = 200 ] || [ "$code" = 302 ]; then
        echo "Serving http://127.0.0.1:8080/navshell.aspx"
        exit 0
    fi
    sleep 1
done
echo "navshell.aspx did not answer; see run/mono.log and run/error.log" >&2
exit 1
