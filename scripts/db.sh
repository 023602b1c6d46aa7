#!/bin/bash
# Starts MariaDB (Debian's mariadb-server) on 127.0.0.1 with the project's own data folder if it
# isn't running, then creates the database and user that the given config.ini names and its tables
# from the schema files in web/App_Data.  Usage: scripts/db.sh [config.ini]
set -e
ROOT="$(cd "$(dirname "$0")/.." && pwd)"
INI="${1:-$ROOT/web/config.ini}"
val() { sed -n "/^\[Database\]/,/^\[/p" "$INI" | grep -i "^$1=" | head -1 | cut -d= -f2- | tr -d '\r'; }
PORT="$(val Port)"; DB="$(val Database)"; USER_="$(val User)"; PASS="$(val Password)"
DATA="$ROOT/.run/mariadb"; SOCK="$DATA/mysqld.sock"
mkdir -p "$DATA"
if ! mysqladmin --socket="$SOCK" -uroot ping >/dev/null 2>&1; then
  if [ ! -d "$DATA/db/mysql" ]; then
    mariadb-install-db --no-defaults --datadir="$DATA/db" --user="$(id -un)" --auth-root-authentication-method=socket >"$DATA/install.log" 2>&1
  fi
  (mariadbd --no-defaults --datadir="$DATA/db" --socket="$SOCK" --bind-address=127.0.0.1 --port="$PORT" \
     --pid-file="$DATA/mysqld.pid" --user="$(id -un)" --log-error="$DATA/error.log" >/dev/null 2>&1 &)
  for i in $(seq 1 60); do mysqladmin --socket="$SOCK" -uroot ping >/dev/null 2>&1 && break; sleep 0.5; done
fi
mysql --socket="$SOCK" -uroot <<SQL
CREATE DATABASE IF NOT EXISTS \`$DB\` CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS '$USER_'@'127.0.0.1' IDENTIFIED BY '$PASS';
CREATE USER IF NOT EXISTS '$USER_'@'localhost' IDENTIFIED BY '$PASS';
GRANT ALL ON \`$DB\`.* TO '$USER_'@'127.0.0.1';
GRANT ALL ON \`$DB\`.* TO '$USER_'@'localhost';
SQL
for f in "$ROOT"/web/App_Data/schema*.sql; do mysql --socket="$SOCK" -uroot "$DB" < "$f"; done
