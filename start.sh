#!/usr/bin/env bash
# Serves a site folder with Debian's fastcgi-mono-server4 behind nginx on 127.0.0.1, in the foreground.
# Usage: ./start.sh [SITE] [PORT]  (defaults: 002_welriro/src, then $PORT or 8080; mono listens on $FCGI_PORT or PORT+1000)
# A missing database App_Data/NAME.db is first made from App_Data/NAME.sql with sqlite3.
set -eu
top=$(cd "$(dirname "$0")" && pwd)
site=$(cd "${1:-$top/002_welriro/src}" && pwd)
port=${2:-${PORT:-8080}}
fcgi=${FCGI_PORT:-$((port + 1000))}
for sql in "$site"/App_Data/*.sql; do
  if [ -e "$sql" ] && [ ! -e "${sql%.sql}.db" ]; then sqlite3 "${sql%.sql}.db" < "$sql"; fi
done
tmp=$(mktemp -d)
chmod 755 "$tmp"
cat > "$tmp/nginx.conf" <<CONF
daemon off;
pid $tmp/nginx.pid;
error_log $tmp/error.log;
events {}
http {
  include /etc/nginx/mime.types;
  access_log off;
  charset utf-8;
  client_body_temp_path $tmp/body;
  fastcgi_temp_path $tmp/fastcgi;
  proxy_temp_path $tmp/proxy;
  uwsgi_temp_path $tmp/uwsgi;
  scgi_temp_path $tmp/scgi;
  server {
    listen 127.0.0.1:$port;
    root $site;
    location /CalendarResource/ { alias $top/001_AspWebControl/src/CalendarResource/; }
    location / {
      fastcgi_pass 127.0.0.1:$fcgi;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
  }
}
CONF
trap 'kill $(jobs -p) 2>/dev/null; rm -rf "$tmp"' EXIT
trap 'exit 0' INT TERM
fastcgi-mono-server4 --applications=/:"$site" --socket=tcp:127.0.0.1:"$fcgi" &
nginx -c "$tmp/nginx.conf" &
echo "Serving $site on http://127.0.0.1:$port/"
wait -n
