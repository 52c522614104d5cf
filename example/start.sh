#!/usr/bin/env bash
# Starts the example: the database side (db/start.sh), then fastcgi-mono-server4 and nginx serving
# example/ on 127.0.0.1:$EXAMPLE_PORT (8080). Pids and logs go to .run/; example/stop.sh stops them.
set -euo pipefail
cd "$(dirname "$0")/.."
port=${EXAMPLE_PORT:-8080} fcgi=${FASTCGI_PORT:-9001} site=$PWD/example run=$PWD/.run
bash db/start.sh
if [[ -f $run/nginx.master.pid ]] && kill -0 "$(cat "$run/nginx.master.pid")" 2>/dev/null; then
  echo "The example: http://127.0.0.1:$port/"; exit 0
fi
dotnet build -nologo -v q -clp:ErrorsOnly example
nohup fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:"$fcgi" > "$run/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$port;
    root $site;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_index Default.aspx;
      fastcgi_pass 127.0.0.1:$fcgi;
    }
  }
}
CONF
nohup nginx -c "$run/nginx.conf" >> "$run/nginx.log" 2>&1 &
echo $! > "$run/nginx.master.pid"
# the first request compiles the page
for _ in $(seq 120); do
  curl -sf -o /dev/null "http://127.0.0.1:$port/Default.aspx" && { echo "The example: http://127.0.0.1:$port/"; exit 0; }
  sleep 1
done
echo "the example did not answer: see .run/fastcgi.log and .run/nginx.log" >&2
exit 1
