#!/usr/bin/env bash
# Stands in for the program's SQL Server: a local PostgreSQL on 127.0.0.1:5433 holding the
# database analyzing_promotions (schema.sql, then the sample data of data.sql).
# Idempotent: installs PostgreSQL with apt if missing, makes its own data directory once, starts
# the server if it is not running, then recreates and loads the database. Run as root (or as the
# owner of the data directory).
set -euo pipefail
HERE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
PORT="${AP_PGPORT:-5433}"
DATA="${AP_PGDATA:-/var/tmp/ap-pgdata}"
LOG="$DATA.log"
DB=analyzing_promotions
export PGOPTIONS='-c client_min_messages=warning'

findbin() { ls -d /usr/lib/postgresql/*/bin 2>/dev/null | sort -V | tail -n 1; }
BIN="$(findbin)"
if [ -z "$BIN" ] || [ ! -x "$BIN/initdb" ] || [ ! -x "$BIN/pg_ctl" ]; then
    echo "db: installing PostgreSQL with apt-get..."
    export DEBIAN_FRONTEND=noninteractive
    apt-get update -qq >/dev/null
    apt-get install -y -qq postgresql >/dev/null
    BIN="$(findbin)"
fi
PSQL="$BIN/psql"; [ -x "$PSQL" ] || PSQL="$(command -v psql)"

cd /
if [ "$(id -u)" = 0 ]; then
    id postgres >/dev/null 2>&1 || useradd --system --home-dir /var/lib/postgresql --shell /bin/bash postgres
    as_pg() { runuser -u postgres -- "$@"; }
else
    as_pg() { "$@"; }
fi

if [ ! -s "$DATA/PG_VERSION" ]; then
    mkdir -p "$DATA"
    [ "$(id -u)" = 0 ] && chown postgres: "$DATA"
    chmod 700 "$DATA"
    as_pg "$BIN/initdb" -D "$DATA" -A trust -U postgres -E UTF8 --locale=C >/dev/null
fi
[ "$(id -u)" = 0 ] && { touch "$LOG"; chown postgres: "$LOG"; }

ask() { "$PSQL" -h 127.0.0.1 -p "$PORT" -U postgres -d postgres -XAtqc "$1" 2>/dev/null; }
if ! ask "select 1" >/dev/null; then
    as_pg "$BIN/pg_ctl" -D "$DATA" -l "$LOG" -w -t 60 \
        -o "-p $PORT -c listen_addresses=127.0.0.1 -c unix_socket_directories=''" start >/dev/null
    for _ in $(seq 1 60); do ask "select 1" >/dev/null && break; sleep 1; done
    ask "select 1" >/dev/null || { echo "db: the server does not answer on port $PORT (see $LOG)" >&2; exit 1; }
fi

"$PSQL" -h 127.0.0.1 -p "$PORT" -U postgres -d postgres -Xq -v ON_ERROR_STOP=1 >/dev/null <<SQL
DROP DATABASE IF EXISTS $DB WITH (FORCE);
CREATE DATABASE $DB TEMPLATE template0 ENCODING 'UTF8';
SQL
for f in schema.sql data.sql; do
    "$PSQL" -h 127.0.0.1 -p "$PORT" -U postgres -d "$DB" \
        -X -q -v ON_ERROR_STOP=1 -f "$HERE/$f" >/dev/null
done
echo "db: $DB ready on 127.0.0.1:$PORT"
