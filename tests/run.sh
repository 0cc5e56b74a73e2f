#!/usr/bin/env bash
# The test command: starts PostgreSQL, loads src/schema.sql and the sample data into a new database
# "shop", builds every project and runs the tests under Mono. Run as root.
set -euo pipefail
cd "$(dirname "$0")/.."
service postgresql start
su postgres -c "psql -q -c \"ALTER ROLE postgres PASSWORD 'postgres'\" && dropdb --if-exists shop && createdb shop"
cat src/schema.sql example/sample.sql | su postgres -c "psql -q -v ON_ERROR_STOP=1 -d shop"
MONO_IOMAP=all dotnet test tests
