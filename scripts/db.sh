#!/bin/bash
# Makes sure PostgreSQL answers where the XmlDB接続 setting of src/INI/INIT.xml points. When none
# answers, starts a local server (initdb into $PGDATA_DIR, owned by postgres) on that host and port,
# creates the database and loads src/DB/MT2353.sql into it.
set -e
cd "$(dirname "$0")/.."
CONN=$(iconv -f SHIFT_JIS -t UTF-8 src/INI/INIT.xml | sed -n 's:.*<XmlDB接続>\(.*\)</XmlDB接続>.*:\1:p')
part() { tr ';' '\n' <<<"$CONN" | sed -n "s/^$1=//p"; }
HOST=$(part Host); PORT=$(part Port); DB=$(part Database); PGUSER=$(part Username)
PGBIN=/usr/lib/postgresql/15/bin
PGDATA_DIR=${PGDATA_DIR:-/tmp/mt2353-pgdata}
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

if ! pg_isready -q -h "$HOST" -p "$PORT"; then
  if [ ! -s "$PGDATA_DIR/PG_VERSION" ]; then
    mkdir -p "$PGDATA_DIR"
    [ "$(id -u)" = 0 ] && chown postgres "$PGDATA_DIR"
    as_pg "$PGBIN/initdb" -D "$PGDATA_DIR" -U "$PGUSER" --auth=trust -E UTF8 --locale=C >/dev/null
  fi
  as_pg "$PGBIN/pg_ctl" -D "$PGDATA_DIR" -l "$PGDATA_DIR/server.log" -w \
    -o "-p $PORT -c listen_addresses=$HOST -k /tmp" start >/dev/null
fi
if [ -z "$(psql -h "$HOST" -p "$PORT" -U "$PGUSER" -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = '$DB'")" ]; then
  createdb -h "$HOST" -p "$PORT" -U "$PGUSER" "$DB"
  psql -q -h "$HOST" -p "$PORT" -U "$PGUSER" -d "$DB" -v ON_ERROR_STOP=1 -f src/DB/MT2353.sql
fi
