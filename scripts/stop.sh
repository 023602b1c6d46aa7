#!/bin/bash
# Stops what scripts/start.sh started: nginx, the FastCGI server and MariaDB.
ROOT="$(cd "$(dirname "$0")/.." && pwd)"; RUN="$ROOT/.run"
[ -f "$RUN/nginx/nginx.pid" ] && kill "$(cat "$RUN/nginx/nginx.pid")" 2>/dev/null
pkill -f "fastcgi-mono-server4.exe /applications=/:$RUN/site " 
[ -f "$RUN/mariadb/mysqld.pid" ] && kill "$(cat "$RUN/mariadb/mysqld.pid")" 2>/dev/null
true
