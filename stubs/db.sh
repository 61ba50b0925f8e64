#!/usr/bin/env bash
# Stand-in for the Oracle database server, which can't be had here: a MariaDB server run with
# sql_mode=ORACLE (NVL and SYSDATE work there) in its own data folder, bound to 127.0.0.1. As in
# Oracle, text compares case-sensitively (collation utf8mb4_bin) and a backslash in a quoted
# literal is a plain character (NO_BACKSLASH_ESCAPES).
# oracle-functions.sql adds the Oracle functions MariaDB lacks (TO_DATE, TRUNC).
#   stubs/db.sh start [file.sql ...]   start it, create database cas with the stand-in's functions
#                                      and src/App_Data/schema.sql, then load the given files
#   stubs/db.sh load file.sql ...      load more files into the running database
#   stubs/db.sh stop
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
root=$(dirname "$here")
data=${DB_DATA:-$root/.db}
port=${DB_PORT:-3306}
sock=$data/mysqld.sock
client() { mariadb --protocol=socket -S "$sock" -uroot "$@"; }
load() { for f in "$@"; do client cas < "$f"; done; }
case "${1:-}" in
start)
    shift
    rm -rf "$data"; mkdir -p "$data"
    mariadb-install-db --no-defaults --user=root --datadir="$data/db" --auth-root-authentication-method=normal > "$data/install.log" 2>&1
    mariadbd --no-defaults --user=root --datadir="$data/db" --socket="$sock" --pid-file="$data/mysqld.pid" \
        --bind-address=127.0.0.1 --port="$port" --sql-mode=ORACLE,NO_BACKSLASH_ESCAPES --lower-case-table-names=1 \
        --character-set-server=utf8mb4 --collation-server=utf8mb4_bin --skip-log-bin > "$data/mysqld.log" 2>&1 &
    for _ in $(seq 60); do client -e 'select 1' > /dev/null 2>&1 && break; sleep 0.5; done
    client -e "CREATE DATABASE cas; CREATE USER cas@'127.0.0.1' IDENTIFIED BY 'cas'; GRANT ALL ON cas.* TO cas@'127.0.0.1';"
    load "$here/oracle-functions.sql" "$root/src/App_Data/schema.sql" "$@"
    ;;
load) shift; load "$@" ;;
stop)
    [ -f "$data/mysqld.pid" ] && kill "$(cat "$data/mysqld.pid")" 2>/dev/null || true
    for _ in $(seq 60); do [ -S "$sock" ] || break; sleep 0.5; done
    ;;
*) echo "usage: $0 start [file.sql ...] | load file.sql ... | stop" >&2; exit 2 ;;
esac
