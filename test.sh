#!/usr/bin/env bash
# Starts the site, loads the test rows and runs the tests against it.
set -e
cd "$(dirname "$0")"
./run.sh
mariadb cas < tests/patients.sql
SITE_URL=http://127.0.0.1:${HTTP_PORT:-8080} dotnet test tests
