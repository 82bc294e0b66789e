#!/usr/bin/env bash
# Starts a private MariaDB on 127.0.0.1, loads db/schema.sql into a fresh database and exports
# DAL_CONNECTION_STRING; then runs the command given as arguments, if any, with that setting.
#   bash db/start.sh dotnet test tests/DAL.Tests
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
port=${DAL_DB_PORT:-3407}
data=${DAL_DB_DIR:-/tmp/dal-mariadb}
if ! command -v mariadbd >/dev/null; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mariadb-server >/dev/null
fi
sock="$data/mysqld.sock"
if ! mariadb-admin --socket="$sock" -uroot ping >/dev/null 2>&1; then
  if [ ! -d "$data/mysql" ]; then
    mkdir -p "$data"
    mariadb-install-db --user=root --datadir="$data" --lower-case-table-names=1 >/dev/null 2>&1
  fi
  mariadbd --user=root --datadir="$data" --socket="$sock" --pid-file="$data/mysqld.pid" --bind-address=127.0.0.1 \
    --port="$port" --lower-case-table-names=1 --sql-mode=NO_ENGINE_SUBSTITUTION --skip-log-bin >"$data/server.log" 2>&1 &
  for _ in $(seq 60); do mariadb-admin --socket="$sock" -uroot ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb --socket="$sock" -uroot <<SQL
DROP DATABASE IF EXISTS dal;
CREATE DATABASE dal;
CREATE USER IF NOT EXISTS 'dal'@'127.0.0.1' IDENTIFIED BY 'dal';
GRANT ALL ON dal.* TO 'dal'@'127.0.0.1';
SQL
mariadb --socket="$sock" -uroot dal <"$here/schema.sql"
export DAL_CONNECTION_STRING="Server=127.0.0.1;Port=$port;Database=dal;Uid=dal;Pwd=dal;SslMode=None"
if [ $# -gt 0 ]; then exec "$@"; fi
echo "DAL_CONNECTION_STRING=$DAL_CONNECTION_STRING"
