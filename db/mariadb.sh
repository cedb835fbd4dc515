#!/usr/bin/env bash
# Local MariaDB for the program and the tests (no systemd, loopback only, run as root).
#   db/mariadb.sh start   fresh data dir, server on 127.0.0.1:${DBPORT:-3306}, user app/secret, schema + sample data
#   db/mariadb.sh stop    stops the server started by "start" (pid file)
set -euo pipefail
HERE=$(cd "$(dirname "$0")" && pwd)
DB=${DBDIR:-/tmp/auditoriaiva-db}
SOCK=$DB/run/mysqld.sock
PIDF=$DB/run/mysqld.pid

stop() {
  [ -f "$PIDF" ] || return 0
  local pid; pid=$(cat "$PIDF")
  if kill "$pid" 2>/dev/null; then
    for _ in $(seq 120); do kill -0 "$pid" 2>/dev/null || break; sleep 0.5; done
  fi
  rm -f "$PIDF"
}

start() {
  stop
  rm -rf "$DB"; mkdir -p "$DB/data" "$DB/run"
  mariadb-install-db --no-defaults --user=root --datadir="$DB/data" \
    --auth-root-authentication-method=socket --skip-test-db >"$DB/install.log" 2>&1
  mariadbd --no-defaults --user=root --datadir="$DB/data" --socket="$SOCK" \
    --pid-file="$PIDF" --bind-address=127.0.0.1 --port="${DBPORT:-3306}" --skip-name-resolve \
    --lower-case-table-names=1 --sql-mode=NO_ENGINE_SUBSTITUTION \
    --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci \
    --log-error="$DB/err.log" >/dev/null 2>&1 &
  for _ in $(seq 60); do mariadb-admin --socket="$SOCK" -uroot ping >/dev/null 2>&1 && break; sleep 0.5; done
  mariadb-admin --socket="$SOCK" -uroot ping >/dev/null || { cat "$DB/err.log" >&2; exit 1; }
  mariadb --socket="$SOCK" -uroot -e "CREATE USER 'app'@'%' IDENTIFIED VIA mysql_native_password USING PASSWORD('secret'); GRANT ALL ON *.* TO 'app'@'%';"
  for f in schema.sql sample.sql; do
    mariadb --socket="$SOCK" -uroot <"$HERE/$f" || { echo "db/$f failed to load" >&2; stop; exit 1; }
  done
  echo "MariaDB up: 127.0.0.1:${DBPORT:-3306} user app/secret (socket $SOCK)"
}

case "${1:-}" in
  start) start ;;
  stop) stop ;;
  *) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
