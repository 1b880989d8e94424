#!/usr/bin/env bash
# Builds the page, brings up PostgreSQL and the database, and serves
# http://127.0.0.1:8080/DynReport/DynQuerySearch.aspx until stopped.
# FRESH=1 drops the database first; SQL files named as arguments load after the schema into a new database.
set -euo pipefail
cd "$(dirname "$(readlink -f "$0")")"
dotnet build src -nologo -v q

service postgresql start >/dev/null
sql() { runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 "$@"; }
sql -c "DO \$\$ BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'dynquery') THEN CREATE ROLE dynquery LOGIN PASSWORD 'dynquery'; END IF; END \$\$"
[ "${FRESH:-}" = 1 ] && sql -c "DROP DATABASE IF EXISTS dynquery"
if [ -z "$(sql -tAc "SELECT 1 FROM pg_database WHERE datname = 'dynquery'")" ]; then
    sql -c "CREATE DATABASE dynquery OWNER dynquery"
    for file in stubs/oracle.sql src/App_Data/Schema.sql "$@"; do
        PGPASSWORD=dynquery psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U dynquery -d dynquery -f "$file"
    done
fi

trap 'kill $(jobs -p) 2>/dev/null' EXIT
trap 'exit 143' TERM INT
fastcgi-mono-server4 /applications=/:"$PWD/src/" /socket=tcp:127.0.0.1:9000 &
nginx -p "$PWD" -c conf/nginx.conf -g "daemon off;" &
echo "Serving http://127.0.0.1:8080/DynReport/DynQuerySearch.aspx"
wait
