#!/bin/bash
# Loads the test data into the database that start.sh set up, then runs the tests against the site it serves.
set -e
cd "$(dirname "$0")"
PGPASSWORD=indent psql -q -h localhost -U indent -d indent -v ON_ERROR_STOP=1 -f seed.sql
SITE_ROOT=$(cd ../src && pwd) dotnet test App.Tests.vbproj
