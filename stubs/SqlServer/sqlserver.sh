#!/bin/bash
# Starts/stops the SQL Server stand-in (TDS server on 127.0.0.1:1433) and the MariaDB behind it.
# Usage: sqlserver.sh start | stop | load FILE.sql [DATABASE]
# CYNOTIA_MARIADB (data folder) and STANDIN_PORT (default 1433) let a second instance run beside the first.
D="$(cd "$(dirname "$0")" && pwd)"
DATA=${CYNOTIA_MARIADB:-/tmp/cynotia-mariadb}
SOCK=$DATA/mysqld.sock
BIN=$D/bin/Release/net10.0/SqlServerStandIn.dll
export STANDIN_SOCKET=$SOCK STANDIN_DATA=$DATA
up() { (exec 3<>/dev/tcp/127.0.0.1/${STANDIN_PORT:-1433}) 2>/dev/null; }
dbup() {
  mkdir -p "$DATA"
  if [ ! -d "$DATA/db/mysql" ]; then
    mariadb-install-db --user=root --datadir="$DATA/db" --auth-root-authentication-method=normal >"$DATA/install.log" 2>&1 || { cat "$DATA/install.log"; exit 1; }
  fi
  if ! mariadb-admin --socket="$SOCK" -uroot ping >/dev/null 2>&1; then
    mariadbd --no-defaults --user=root --datadir="$DATA/db" --socket="$SOCK" --skip-networking \
      --pid-file="$DATA/mariadb.pid" --lower-case-table-names=1 --character-set-server=utf8mb4 \
      --collation-server=utf8mb4_general_ci --log-error="$DATA/mariadb.err" --max-allowed-packet=256M \
      --log-bin-trust-function-creators=1 >/dev/null 2>&1 &
    for i in $(seq 60); do mariadb-admin --socket="$SOCK" -uroot ping >/dev/null 2>&1 && break; sleep 0.5; done
  fi
}
build() {
  if [ ! -f "$BIN" ] || [ -n "$(find "$D" -maxdepth 1 \( -name '*.vb' -o -name '*.vbproj' \) -newer "$BIN")" ]; then
    dotnet build -c Release "$D/SqlServerStandIn.vbproj" >"$DATA/build.log" 2>&1 || { cat "$DATA/build.log"; exit 1; }
  fi
}
case "$1" in
start)
  dbup
  build
  if ! up; then
    nohup dotnet "$BIN" >"$DATA/standin.log" 2>&1 &
    echo $! >"$DATA/standin.pid"
    for i in $(seq 60); do up && break; sleep 0.5; done
  fi
  up || { echo "stand-in did not start"; cat "$DATA/standin.log"; exit 1; } ;;
stop)
  [ -f "$DATA/standin.pid" ] && kill "$(cat "$DATA/standin.pid")" 2>/dev/null; rm -f "$DATA/standin.pid"
  mariadb-admin --socket="$SOCK" -uroot shutdown 2>/dev/null; true ;;
load)
  dbup
  build
  dotnet "$BIN" --load "$2" "${3:-master}" ;;
*) echo "usage: $0 start|stop|load FILE.sql [DATABASE]"; exit 2 ;;
esac
