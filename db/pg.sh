#!/usr/bin/env bash
# Starts a throwaway PostgreSQL on 127.0.0.1, loads db/schema.sql and db/sample.sql, sets FENNOREN_DB
# to it and runs the command given; the server and its files go when the command ends.
set -e
cd "$(dirname "$0")/.."
bin=$(ls -d /usr/lib/postgresql/*/bin | tail -n 1)
port=${PGPORT:-55432}
dir=$(mktemp -d)
as() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
[ "$(id -u)" = 0 ] && chown postgres "$dir"
as "$bin/initdb" -D "$dir" -A trust -U postgres >/dev/null
as "$bin/pg_ctl" -D "$dir" -o "-h 127.0.0.1 -p $port -k $dir" -l "$dir/log" -w start >/dev/null
trap 'as "$bin/pg_ctl" -D "$dir" -m fast stop >/dev/null; rm -rf "$dir"' EXIT
psql -q -h 127.0.0.1 -p "$port" -U postgres -v ON_ERROR_STOP=1 -f db/schema.sql -f db/sample.sql
export FENNOREN_DB="Host=127.0.0.1;Port=$port;Username=postgres"
"$@"
