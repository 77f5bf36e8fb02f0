#!/usr/bin/env bash
# The database the server uses: a MariaDB server of the project's own (loopback port 13306,
# data in .build/mariadb) holding 002_AttenderServidor/sql/ and the web module stand-in's tables
# (stubs/webmodulo/tabelas.sql), and the SQL Server stand-in
# (stubs/sqlserver, loopback port 14330) that the server's ODBC connection goes through.
#   db.sh start   starts both (loads the schema and sample data the first time)
#   db.sh reset   drops the database and loads it again from the sql/ files
#   db.sh stop    stops both
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
run="$root/.build/run"; data="$root/.build/mariadb"; sock="$run/mariadb.sock"
mkdir -p "$run"
MARIADB_PORT=13306; STANDIN_PORT=14330
sql() { mariadb --no-defaults --socket="$sock" -uroot "$@"; }

load() {
    sql -e "DROP DATABASE IF EXISTS attender; CREATE DATABASE attender CHARACTER SET utf8mb4;
            CREATE OR REPLACE USER 'attender'@'127.0.0.1' IDENTIFIED BY 'ctiadmin';
            CREATE OR REPLACE USER 'attender'@'localhost' IDENTIFIED BY 'ctiadmin';
            GRANT ALL ON attender.* TO 'attender'@'127.0.0.1'; GRANT ALL ON attender.* TO 'attender'@'localhost';"
    for f in "$root"/002_AttenderServidor/sql/*.sql "$root"/stubs/webmodulo/tabelas.sql; do sql attender < "$f"; done
}

start() {
    if ! [ -d "$data/mysql" ]; then
        mariadb-install-db --no-defaults --datadir="$data" --user=root --auth-root-authentication-method=normal \
            --skip-test-db > "$run/install.log" 2>&1
    fi
    if ! mariadb-admin --no-defaults --socket="$sock" -uroot ping > /dev/null 2>&1; then
        mariadbd --no-defaults --datadir="$data" --socket="$sock" --port=$MARIADB_PORT --bind-address=127.0.0.1 \
            --lower-case-table-names=1 --skip-name-resolve --skip-ssl --sql-mode= --user=root --pid-file="$run/mariadb.pid" \
            --log-error="$run/mariadb.err" > /dev/null 2>&1 &
        for _ in $(seq 1 60); do
            mariadb-admin --no-defaults --socket="$sock" -uroot ping > /dev/null 2>&1 && break
            sleep 0.5
        done
    fi
    sql -e "USE attender" > /dev/null 2>&1 || load
    if ! (exec 3<>/dev/tcp/127.0.0.1/$STANDIN_PORT) 2> /dev/null; then
        exe="$root/stubs/sqlserver/bin/Debug/net48/SqlServerStandIn.exe"
        [ -f "$exe" ] || bash "$root/scripts/build.sh"
        nohup mono "$exe" $STANDIN_PORT 127.0.0.1 $MARIADB_PORT > "$run/sqlserver.log" 2>&1 &
        echo $! > "$run/sqlserver.pid"
        for _ in $(seq 1 40); do (exec 3<>/dev/tcp/127.0.0.1/$STANDIN_PORT) 2> /dev/null && break; sleep 0.25; done
    fi
}

stop() {
    [ -f "$run/sqlserver.pid" ] && kill "$(cat "$run/sqlserver.pid")" 2> /dev/null || true
    rm -f "$run/sqlserver.pid"
    mariadb-admin --no-defaults --socket="$sock" -uroot shutdown 2> /dev/null || true
}

case "$1" in
    start) start ;;
    reset) start; load ;;
    stop) stop ;;
    *) echo "usage: $0 start|reset|stop"; exit 2 ;;
esac
