#!/usr/bin/env bash
# Stand-in database: starts the machine's PostgreSQL 15 in place of SQL Server, sets the postgres
# user's password and loads src/CiclosEscolares.sql into a fresh database `ciclos`.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! command -v pg_ctlcluster >/dev/null || [ ! -d /usr/lib/postgresql/15 ]; then
    apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y postgresql-15
fi
pg_ctlcluster 15 main status >/dev/null || pg_ctlcluster 15 main start
psql() { runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 "$@"; }
psql -c "ALTER USER postgres PASSWORD 'postgres'"
psql -c "DROP DATABASE IF EXISTS ciclos WITH (FORCE)"
psql -c "CREATE DATABASE ciclos"
psql -d ciclos < src/CiclosEscolares.sql
