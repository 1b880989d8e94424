#!/usr/bin/env bash
# Builds, loads the tests' own rows into a fresh database, starts the site, runs the tests, and stops the site.
set -uo pipefail
cd "$(dirname "$(readlink -f "$0")")"
FRESH=1 ./start.sh tests/data.sql &
site=$!
trap 'kill $site 2>/dev/null; wait $site' EXIT
for _ in $(seq 120); do
    curl -sf -o /dev/null http://127.0.0.1:8080/DynReport/DynQuerySearch.aspx && break
    kill -0 $site 2>/dev/null || exit 1
    sleep 1
done
dotnet test tests
