#!/usr/bin/env bash
# Stand-in database: starts the machine's PostgreSQL 15 in place of SQL Server, sets the postgres
# user's password and loads src/CiclosEscolares.sql into a fresh database `ciclos`.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! command -v pg_ctlcluster >/dev/null || [ ! -x /usr/lib/postgresql/15/bin/postgres ]; then
    apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y postgresql-15
fi
# A server left from boot may still be starting or shutting down: start one if none runs, until it answers.
for _ in $(seq 30); do
    pg_isready -q && break
    pg_ctlcluster 15 main status >/dev/null || pg_ctlcluster 15 main start || true
    sleep 1
done
psql() { runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 "$@"; }
psql -c "ALTER USER postgres PASSWORD 'postgres'"
psql -c "DROP DATABASE IF EXISTS ciclos WITH (FORCE)"
psql -c "CREATE DATABASE ciclos"
psql -d ciclos < src/CiclosEscolares.sql
