#!/usr/bin/env bash
# Makes sure the local PostgreSQL runs, that the role and database "gartaro" exist,
# and applies every part's schema file (NNN_Part/sql/*.sql, in path order).
# The SQL files are written to be run again at every start.
set -e
root="$(cd "$(dirname "$0")/.." && pwd)"
DB="${GARTARO_DB:-gartaro}"
asroot() { if [ "$(id -u)" = 0 ]; then su postgres -c "$1"; else sudo -u postgres sh -c "$1"; fi; }
if ! pg_lsclusters -h 2>/dev/null | grep -q online; then
  cluster=$(pg_lsclusters -h | awk 'NR==1{print $1" "$2}')
  if [ -z "$cluster" ]; then
    v=$(ls /usr/lib/postgresql | sort -n | tail -1)
    pg_createcluster "$v" main >/dev/null; cluster="$v main"
  fi
  pg_ctlcluster $cluster start
fi
asroot "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname='gartaro'\"" | grep -q 1 ||
  asroot "psql -qc \"CREATE ROLE gartaro LOGIN SUPERUSER PASSWORD 'gartaro'\""
asroot "psql -tAc \"SELECT 1 FROM pg_database WHERE datname='$DB'\"" | grep -q 1 ||
  asroot "createdb -O gartaro $DB"
for f in $(ls "$root"/[0-9][0-9][0-9]_*/sql/*.sql 2>/dev/null | sort); do
  PGPASSWORD=gartaro psql -q -v ON_ERROR_STOP=1 -h localhost -U gartaro -d "$DB" -f "$f" >/dev/null
done
