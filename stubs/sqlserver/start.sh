#!/bin/bash
# Stand-in for SQL Server: starts a PostgreSQL 15 cluster and the TDS endpoint on 127.0.0.1:1433.
#   stubs/sqlserver/start.sh [COMPANYDB]   start (idempotent); with COMPANYDB also create an empty
#                                         ERP company database from erp_schema.sql if missing
#   stubs/sqlserver/start.sh stop          stop both
# Login: the accounts file beside this script ("user password" a line); default sa / Ralvotia.2026.
# Environment: SQLSERVER_DATA (cluster and logs, default /tmp/ralvotia-sqlserver), PGPORT (55433),
# TDS_PORT (1433).  When run as root, PostgreSQL runs as the user "postgres".
set -e
HERE=$(cd "$(dirname "$0")" && pwd)
DATA=${SQLSERVER_DATA:-/tmp/ralvotia-sqlserver}
export PYTHONDONTWRITEBYTECODE=1 PGPORT=${PGPORT:-55433} PGHOST=$DATA PGDATABASE=sqlserver PGUSER=postgres
TDS_PORT=${TDS_PORT:-1433}
BIN=/usr/lib/postgresql/15/bin
PY=/usr/bin/python3
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

if [ "$1" = stop ]; then
  [ -f "$DATA/tds.pid" ] && kill "$(cat "$DATA/tds.pid")" 2>/dev/null || true
  rm -f "$DATA/tds.pid"
  as_pg $BIN/pg_ctl -D "$DATA/pg" -m fast stop >/dev/null 2>&1 || true
  exit 0
fi

mkdir -p "$DATA"
[ "$(id -u)" = 0 ] && chown postgres "$DATA"
[ -f "$HERE/accounts" ] || printf 'sa Ralvotia.2026\n' > "$HERE/accounts"
if [ ! -f "$DATA/pg/PG_VERSION" ]; then
  as_pg $BIN/initdb -D "$DATA/pg" -U postgres -A trust -E UTF8 --locale=C.UTF-8 >"$DATA/initdb.log"
fi
if ! as_pg $BIN/pg_ctl -D "$DATA/pg" status >/dev/null 2>&1; then
  as_pg $BIN/pg_ctl -D "$DATA/pg" -l "$DATA/pg.log" -w \
    -o "-k $DATA -p $PGPORT -c listen_addresses='' -c fsync=off" start >/dev/null
fi
if ! $BIN/psql -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname='sqlserver'" | grep -q 1; then
  $BIN/createdb sqlserver
fi
$BIN/psql -q -v ON_ERROR_STOP=1 -f "$HERE/init.sql" >/dev/null

if ! (exec 3<>/dev/tcp/127.0.0.1/$TDS_PORT) 2>/dev/null; then
  TDS_PORT=$TDS_PORT nohup $PY "$HERE/tds_server.py" >"$DATA/tds.log" 2>&1 &
  echo $! > "$DATA/tds.pid"
  i=0
  until (exec 3<>/dev/tcp/127.0.0.1/$TDS_PORT) 2>/dev/null; do
    i=$((i + 1)); [ $i -gt 100 ] && { cat "$DATA/tds.log"; exit 1; }
    sleep 0.1
  done
fi
[ -n "$1" ] && $PY "$HERE/mkdb.py" "$1"
exit 0
