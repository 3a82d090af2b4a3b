#!/usr/bin/env bash
# Stand-in for the Optima database server: starts this machine's PostgreSQL and, when the database
# "optima" is missing, creates it from optima.sql. The program's App.config points at it.
set -e
cd "$(dirname "$0")"
for v in /etc/postgresql/*/; do pg_ctlcluster "$(basename "$v")" main start 2>/dev/null || true; done
until pg_isready -q -h localhost; do sleep 1; done
su postgres -c "psql -q -c \"ALTER USER postgres PASSWORD 'postgres'\""
if [ -z "$(su postgres -c "psql -tAc \"SELECT 1 FROM pg_database WHERE datname = 'optima'\"")" ]; then
  su postgres -c "createdb optima"
  su postgres -c "PGCLIENTENCODING=UTF8 psql -q -v ON_ERROR_STOP=1 -d optima" < optima.sql
fi
