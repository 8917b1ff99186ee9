#!/usr/bin/env bash
# Installs what is missing, starts PostgreSQL, loads the schema, builds and starts the site.
# "./run.sh test" then runs the tests and stops the site; "./run.sh start" keeps it running.
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD
packages="mono-complete mono-fastcgi-server4 nginx-light postgresql"
if ! dpkg -s $packages > /dev/null 2>&1; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $packages > /dev/null
fi

pg_ctlcluster 15 main start 2> /dev/null || true
sql() { runuser -u postgres -- psql -qtAc "$1"; }
[ "$(sql "SELECT 1 FROM pg_roles WHERE rolname = 'emr'")" ] || sql "CREATE ROLE emr LOGIN PASSWORD 'emr'"
[ "$(sql "SELECT 1 FROM pg_database WHERE datname = 'emr'")" ] || sql "CREATE DATABASE emr OWNER emr"
export PGPASSWORD=emr
psql -h localhost -U emr -d emr -q -v ON_ERROR_STOP=1 -f db/schema.sql

dotnet build src/App.vbproj -nologo -v q

pkill -f "fastcgi-mono-server4|-c nginx.conf" || true
export MONO_IOMAP=all
PATH="$root/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$root" /socket=tcp:127.0.0.1:9001 &
nginx -p "$root/" -c nginx.conf &
trap 'kill $(jobs -p) 2> /dev/null' EXIT
page=http://localhost:8081/src/SummaryDisplayOrder.aspx
# The first request compiles the page; it answers by sending a visitor to the sign-in page.
for i in $(seq 120); do
    [ "$(curl -s -o /dev/null -w '%{http_code}' "$page")" = 302 ] && break
    sleep 2
done

if [ "${1:-}" = test ]; then
    psql -h localhost -U emr -d emr -qc "TRUNCATE summary_order"
    dotnet test tests/Tests.vbproj -nologo
else
    echo "The page is served at $page"
    wait
fi
