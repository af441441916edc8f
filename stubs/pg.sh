#!/bin/bash
# Stand-in database for Oracle, which cannot be had here: Debian's PostgreSQL on 127.0.0.1, with its
# own data folder and port. A new folder is created and loaded with src/LD0904.sql.
# Usage: stubs/pg.sh start | stop
set -e
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
DATA=${LD0904_PGDATA:-/tmp/ld0904-pg}
PORT=54329
SQL="$(cd "$(dirname "$0")/.." && pwd)/src/LD0904.sql"
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
case "$1" in
start)
  [ -f "$DATA/postmaster.pid" ] && kill -0 "$(head -n 1 "$DATA/postmaster.pid")" 2>/dev/null && exit 0
  if [ ! -f "$DATA/PG_VERSION" ]; then
    mkdir -p "$DATA"
    [ "$(id -u)" = 0 ] && chown postgres "$DATA"
    as_pg "$PGBIN/initdb" -D "$DATA" -A trust -U ld0904 -E UTF8 --locale=C >/dev/null
    NEW=1
  fi
  as_pg "$PGBIN/pg_ctl" -D "$DATA" -o "-h 127.0.0.1 -p $PORT -k /tmp" -l "$DATA/log" -w start >/dev/null
  if [ -n "$NEW" ]; then
    psql -q -h 127.0.0.1 -p $PORT -U ld0904 -d postgres -c "CREATE DATABASE ld0904"
    psql -q -h 127.0.0.1 -p $PORT -U ld0904 -d ld0904 -v ON_ERROR_STOP=1 -f "$SQL"
  fi ;;
stop)
  [ -f "$DATA/postmaster.pid" ] && kill "$(head -n 1 "$DATA/postmaster.pid")" ;;
*) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
