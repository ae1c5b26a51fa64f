#!/usr/bin/env bash
# Stand-in for the SQL Server that the library was written for, which cannot be had here:
# MariaDB (Debian's mariadb-server) in MSSQL mode, so the given SQL's [brackets] work.
# Installs MariaDB when missing, starts it on 127.0.0.1 with a data folder of its own,
# creates the database and user of the connection setting (src/My/Settings.Designer.vb),
# loads src/capadatos/samm.sql, then each SQL file given as an argument.
# It can be run again: a server that already answers is kept and the schema reloaded.
set -euo pipefail
raiz=$(cd "$(dirname "$0")/.." && pwd)
datos=${SAMM_DATOS:-/tmp/samm-mariadb}
puerto=3307
socket=$datos/mariadb.sock
if ! command -v mariadbd >/dev/null 2>&1; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq --no-install-recommends mariadb-server mariadb-client >/dev/null
fi
if ! mariadb-admin --socket="$socket" -uroot ping >/dev/null 2>&1; then
  if [ ! -d "$datos/mysql" ]; then
    mkdir -p "$datos"
    mariadb-install-db --user=root --datadir="$datos" --auth-root-authentication-method=socket >"$datos/install.log" 2>&1
  fi
  mariadbd --user=root --datadir="$datos" --socket="$socket" --pid-file="$datos/mariadb.pid" \
    --bind-address=127.0.0.1 --port=$puerto --sql-mode=MSSQL --skip-log-bin \
    --log-error="$datos/error.log" >/dev/null 2>&1 &
  for _ in $(seq 60); do
    mariadb-admin --socket="$socket" -uroot ping >/dev/null 2>&1 && break
    sleep 1
  done
fi
sql() { mariadb --socket="$socket" -uroot "$@"; }
sql -e "CREATE DATABASE IF NOT EXISTS samm;
  CREATE USER IF NOT EXISTS 'samm'@'127.0.0.1' IDENTIFIED BY 'samm';
  GRANT ALL ON samm.* TO 'samm'@'127.0.0.1';"
sql samm < "$raiz/src/capadatos/samm.sql"
for archivo in "$@"; do sql samm < "$archivo"; done
