#!/usr/bin/env bash
# Stand-in for the SAP HANA database server: a throwaway PostgreSQL cluster on 127.0.0.1.
# Usage: stubs/pg.sh start | stop | company SCHEMA.  Port from B1_PGPORT (default 54329), data in B1_PGDATA.
# "company SCHEMA" (re)creates that SAP company schema in the database B1_PGDATABASE (default b1) from stubs/company.sql
# (and the HANA catalog views of stubs/hana_sys.sql).
# The role and database "b1" (password "b1") hold the parameter schema and the company schemas.
set -e
PORT=${B1_PGPORT:-54329}
DATA=${B1_PGDATA:-/tmp/b1pg}
BIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
RUN="runuser -u postgres --"
[ "$(id -u)" = 0 ] || RUN=""
case "$1" in
  start)
    if [ ! -f "$DATA/PG_VERSION" ]; then
      mkdir -p "$DATA"; [ -n "$RUN" ] && chown postgres "$DATA"
      $RUN "$BIN/initdb" -D "$DATA" -A trust -U postgres -E UTF8 --locale=C.UTF-8 >/dev/null
    fi
    $RUN "$BIN/pg_ctl" -D "$DATA" status >/dev/null 2>&1 ||
    $RUN "$BIN/pg_ctl" -D "$DATA" -o "-p $PORT -k /tmp -c listen_addresses=127.0.0.1" -l "$DATA.log" -w start >/dev/null
    psql -h 127.0.0.1 -p "$PORT" -U postgres -qtAc "SELECT 1 FROM pg_roles WHERE rolname='b1'" | grep -q 1 ||
      psql -h 127.0.0.1 -p "$PORT" -U postgres -q -c "CREATE ROLE b1 LOGIN SUPERUSER PASSWORD 'b1'" \
        -c "CREATE ROLE root LOGIN SUPERUSER" -c "CREATE DATABASE b1 OWNER b1"
    echo "PostgreSQL on 127.0.0.1:$PORT" ;;
  stop)
    $RUN "$BIN/pg_ctl" -D "$DATA" -m fast stop >/dev/null || true ;;
  company)
    [ -n "$2" ] || { echo "usage: $0 company SCHEMA"; exit 2; }
    S=${2//\"/\"\"}
    PGPASSWORD=b1 psql -h 127.0.0.1 -p "$PORT" -U b1 -q -v ON_ERROR_STOP=1 "${B1_PGDATABASE:-b1}" \
      -c "SET client_min_messages TO warning" -c "DROP SCHEMA IF EXISTS \"$S\" CASCADE" -c "CREATE SCHEMA \"$S\"" -c "SET search_path TO \"$S\"" \
      -f "$(dirname "$0")/company.sql" -f "$(dirname "$0")/hana_sys.sql" ;;
  *) echo "usage: $0 start|stop|company SCHEMA"; exit 2 ;;
esac
