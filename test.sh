#!/usr/bin/env bash
# Starts the local PostgreSQL (installing it when missing), prepares the login and database that
# SERVICES_CONNECTION_STRING names, and runs every test of the solution.
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v pg_ctlcluster >/dev/null; then
  apt-get update && apt-get install -y postgresql
fi
cluster=$(pg_lsclusters -h | head -n 1)
[ -n "$cluster" ] || { pg_createcluster "$(ls /usr/lib/postgresql | sort -n | tail -n 1)" main; cluster=$(pg_lsclusters -h | head -n 1); }
set -- $cluster
[ "$4" = online ] || pg_ctlcluster "$1" "$2" start
su postgres -c "psql -p $3 -v ON_ERROR_STOP=1 -q" <<SQL
SELECT 'CREATE ROLE services LOGIN CREATEDB PASSWORD ''services''' WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'services')\gexec
SELECT 'CREATE DATABASE services OWNER services' WHERE NOT EXISTS (SELECT 1 FROM pg_database WHERE datname = 'services')\gexec
SQL
export SERVICES_CONNECTION_STRING="${SERVICES_CONNECTION_STRING:-Host=localhost;Port=$3;Username=services;Password=services;Database=services}"
dotnet test Services.slnx
