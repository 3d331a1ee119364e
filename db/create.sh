#!/usr/bin/env bash
# Starts this machine's PostgreSQL 15 and, when missing, creates the user csvimport and the database
# (csvimport, or the name given) with the schema and the first-start rows (messages, one company, one staff).
set -e
cd "$(dirname "$0")"
db=${1:-csvimport}
pg_ctlcluster 15 main start 2>/dev/null || true
q() { su postgres -c "psql -tAc \"$1\""; }
q "SELECT 1 FROM pg_roles WHERE rolname='csvimport'" | grep -q 1 ||
    q "CREATE ROLE csvimport LOGIN PASSWORD 'csvimport'"
if ! q "SELECT 1 FROM pg_database WHERE datname='$db'" | grep -q 1; then
    su postgres -c "createdb -O csvimport -E UTF8 -T template0 $db"
    PGPASSWORD=csvimport psql -q -h localhost -U csvimport -d "$db" -v ON_ERROR_STOP=1 \
        -f schema.sql -f seed.sql
fi
