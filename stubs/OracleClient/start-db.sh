#!/usr/bin/env bash
# Part of the OracleClient replacement: starts the local PostgreSQL that stands in for Oracle, on
# 127.0.0.1 at the port, database, user and password of Xmlオラクル in src/INI/初期設定.xml, and on
# first start loads oracle.sql and db/schema.sql. Does nothing when the server already runs.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
top=$(cd "$here/../.." && pwd)
conn=$(iconv -f SHIFT_JIS -t UTF-8 "$top/src/INI/初期設定.xml" | sed -n 's:.*<Xmlオラクル>\(.*\)</Xmlオラクル>.*:\1:p')
port=$(echo "$conn" | sed -n 's/.*Data Source=[^:;]*:\([0-9]*\).*/\1/p')
db=$(echo "$conn" | sed -n 's/.*Data Source=[^;]*\/\([^;]*\).*/\1/p')
user=$(echo "$conn" | sed -n 's/.*User Id=\([^;]*\).*/\1/p')
pass=$(echo "$conn" | sed -n 's/.*Password=\([^;]*\).*/\1/p')
data=${MT0527_PGDATA:-/tmp/mt0527-pgdata}
bin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
psql_pg() { psql -h 127.0.0.1 -p "$port" -v ON_ERROR_STOP=1 -q "$@"; }

if psql_pg -U postgres -d postgres -c 'SELECT 1' >/dev/null 2>&1; then exit 0; fi
if [ ! -f "$data/PG_VERSION" ]; then
  mkdir -p "$data"
  [ "$(id -u)" = 0 ] && chown postgres "$data"
  as_pg "$bin/initdb" -D "$data" -U postgres -A trust -E UTF8 --locale=C >/dev/null
fi
# A server that was killed leaves lock files naming a process that is gone or a zombie: drop them.
pid=$(head -n 1 "$data/postmaster.pid" 2>/dev/null || true)
if [ -n "$pid" ] && ! grep -qs '^State:[[:space:]]*[^Z[:space:]]' "/proc/$pid/status"; then
  rm -f "$data/postmaster.pid" "/tmp/.s.PGSQL.$port.lock"
fi
as_pg "$bin/pg_ctl" -D "$data" -o "-h 127.0.0.1 -p $port -k /tmp" -l "$data/server.log" -w start >/dev/null
if [ -z "$(psql_pg -U postgres -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = '$db'")" ]; then
  psql_pg -U postgres -d postgres -c "CREATE USER $user PASSWORD '$pass'" -c "CREATE DATABASE $db OWNER $user"
  PGPASSWORD=$pass psql_pg -U "$user" -d "$db" -f "$here/oracle.sql" -f "$top/db/schema.sql"
fi
