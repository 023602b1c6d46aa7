#!/bin/bash
# Starts the program on this machine: MariaDB, the site built and laid out in .run/site, Mono's
# FastCGI server behind nginx, both on 127.0.0.1.  Usage: scripts/start.sh   (scripts/stop.sh stops it)
set -e
ROOT="$(cd "$(dirname "$0")/.." && pwd)"
RUN="$ROOT/.run"; SITE="$RUN/site"; PORT="${PORT:-8080}"; FCGI_PORT="${FCGI_PORT:-9090}"
mkdir -p "$RUN/nginx"
"$ROOT/scripts/site.sh" "$SITE"
"$ROOT/scripts/db.sh" "$SITE/config.ini"
pkill -f "fastcgi-mono-server4.exe /applications=/:$SITE " || true
[ -f "$RUN/nginx/nginx.pid" ] && kill "$(cat "$RUN/nginx/nginx.pid")" 2>/dev/null || true
sleep 1
export MONO_IOMAP=all
(cd "$SITE" && exec nohup fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:$FCGI_PORT >"$RUN/fastcgi.log" 2>&1) &
cat >"$RUN/nginx/nginx.conf" <<CONF
daemon on;
pid $RUN/nginx/nginx.pid;
error_log $RUN/nginx/error.log;
events {}
http {
  access_log $RUN/nginx/access.log;
  client_body_temp_path $RUN/nginx/body;
  fastcgi_temp_path $RUN/nginx/fastcgi;
  proxy_temp_path $RUN/nginx/proxy;
  client_max_body_size 100m;
  server {
    listen 127.0.0.1:$PORT;
    root $SITE;
    location / {
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
nginx -c "$RUN/nginx/nginx.conf"
echo "The editor runs at http://127.0.0.1:$PORT/editor/builder/login.aspx"
