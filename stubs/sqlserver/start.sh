#!/bin/bash
# Starts the PostgreSQL server behind the SQL Server stand-in and makes the database named in $1
# (default mirivik) with the stand-in ERP schema and T-SQL functions, if it does not exist yet
# (with "fresh" as $2, it is made anew).
# Login: user mirivik, password mirivik, on localhost:5432.
set -e
DB=${1:-mirivik}
HERE=$(cd "$(dirname "$0")" && pwd)
VER=$(ls /usr/lib/postgresql | sort -n | tail -1)
if ! pg_lsclusters -h | grep -q online; then
  pg_lsclusters -h | grep -q . || pg_createcluster "$VER" main
  pg_ctlcluster "$VER" main start
fi
psql_pg() { su postgres -c "psql -v ON_ERROR_STOP=1 -qAt $*"; }
for i in $(seq 30); do psql_pg "-c 'select 1'" >/dev/null 2>&1 && break; sleep 1; done
psql_pg "-c \"select 1 from pg_roles where rolname='mirivik'\"" | grep -q 1 ||
  psql_pg "-c \"create role mirivik login superuser password 'mirivik'\""
[ "$2" = fresh ] && psql_pg "-c 'drop database if exists $DB with (force)'"
if ! psql_pg "-c \"select 1 from pg_database where datname='$DB'\"" | grep -q 1; then
  psql_pg "-c 'create database $DB owner mirivik'"
  PGPASSWORD=mirivik psql -v ON_ERROR_STOP=1 -q -h localhost -U mirivik -d "$DB" -f "$HERE/schema.sql" -f "$HERE/functions.sql"
fi
