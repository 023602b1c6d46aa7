#!/bin/bash
# Stops what scripts/start.sh started: nginx, the FastCGI server and MariaDB.
ROOT="$(cd "$(dirname "$0")/.." && pwd)"; RUN="$ROOT/.run"
[ -f "$RUN/nginx/nginx.pid" ] && kill "$(cat "$RUN/nginx/nginx.pid")" 2>/dev/null
[ -f "$RUN/fastcgi.pid" ] && kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null
[ -f "$RUN/mariadb/mysqld.pid" ] && kill "$(cat "$RUN/mariadb/mysqld.pid")" 2>/dev/null
true
