#!/usr/bin/env bash
# Stand-in for the product's Oracle server: starts this machine's PostgreSQL and loads the
# schema from src/SQL into the database that src/INI/初期設定.xml names (h2432mt), when that
# database is not there yet. Usage: stubs/start-postgres.sh [database] [--reset]
set -e
here=$(cd "$(dirname "$0")/.." && pwd)
db=${1:-h2432mt}
ver=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_lsclusters -h | grep -q "^$ver main" || pg_createcluster "$ver" main >/dev/null
pg_ctlcluster "$ver" main start 2>/dev/null || true
for i in $(seq 30); do su postgres -c "psql -qAtc 'select 1'" >/dev/null 2>&1 && break; sleep 1; done
su postgres -c "psql -qAt" <<SQL
DO \$\$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'h2432mt') THEN
    CREATE ROLE h2432mt LOGIN PASSWORD 'h2432mt';
  END IF;
END \$\$;
SQL
[ "${2:-}" = --reset ] && su postgres -c "dropdb --if-exists $db"
su postgres -c "psql -qAtc \"select 1 from pg_database where datname = '$db'\"" | grep -q 1 && { echo "PostgreSQL ready: database $db"; exit 0; }
su postgres -c "createdb -O h2432mt -E UTF8 -T template0 $db"
PGPASSWORD=h2432mt psql -q -h localhost -U h2432mt -d "$db" -v ON_ERROR_STOP=1 -f "$here/src/SQL/H2432MT.sql" >/dev/null
echo "PostgreSQL ready: database $db"
