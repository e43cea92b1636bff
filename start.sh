#!/usr/bin/env bash
# Builds the site and serves it on 127.0.0.1: fastcgi-mono-server4 behind nginx, in the
# foreground; both end when this script ends.
# Usage: ./start.sh [PORT] [SITE]   (defaults: 8080 and the folder src/)
set -eu
root=$(cd "$(dirname "$0")" && pwd)
port=${1:-8080}
site=$(cd "${2:-$root/src}" && pwd)

dotnet build "$root/src/DocLibrary.vbproj" -nologo -v q

run=$(mktemp -d)
mkdir -p "$run/tmp"
socket="$run/fastcgi.sock"
cat > "$run/nginx.conf" <<CONF
daemon off;
user root;
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $run/tmp/body;
  proxy_temp_path $run/tmp/proxy;
  fastcgi_temp_path $run/tmp/fastcgi;
  uwsgi_temp_path $run/tmp/uwsgi;
  scgi_temp_path $run/tmp/scgi;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:$port;
    root $site;
    location / {
      index Project.aspx;
      fastcgi_index Project.aspx;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass unix:$socket;
    }
  }
}
CONF

pids=""
stop() {
  trap - EXIT INT TERM
  [ -n "$pids" ] && kill $pids 2>/dev/null
  wait 2>/dev/null
  rm -rf "$run"
}
trap stop EXIT
trap 'exit 0' INT TERM

MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$site" /socket=unix:"$socket" &
pids="$!"
nginx -c "$run/nginx.conf" &
pids="$pids $!"
echo "Serving $site on http://127.0.0.1:$port/Project.aspx"
wait -n
