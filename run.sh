#!/usr/bin/env bash
# run.sh start: installs what is missing, builds, and serves the site on 127.0.0.1:$PORT (8080 by
#               default) with fastcgi-mono-server4 behind nginx until stopped.
# run.sh test:  builds, serves the site the same way, runs the tests in tests/, and stops the site.
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD
export PORT=${PORT:-8080}
fcgi_port=$((PORT + 1))
export SITE_FILE=${SITE_FILE:-$root/stubs/site.xml}

install() {
  if ! command -v mcs >/dev/null || ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel mono-fastcgi-server4 nginx-light
  fi
}

serve() {
  work=$(mktemp -d)
  cat > "$work/nginx.conf" <<CONF
pid $work/nginx.pid;
error_log $work/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $work/body; proxy_temp_path $work/proxy; fastcgi_temp_path $work/fastcgi;
  uwsgi_temp_path $work/uwsgi; scgi_temp_path $work/scgi;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:$PORT;
    root $root/src;
    location = /foldertree.js { alias $root/stubs/foldertree.js; }
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$fcgi_port;
    }
  }
}
CONF
  fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:$fcgi_port > "$work/fastcgi.log" 2>&1 &
  fcgi_pid=$!
  nginx -c "$work/nginx.conf"
  trap stop EXIT
  trap "exit 130" INT TERM
  for _ in $(seq 120); do
    code=$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$PORT/login.aspx" || true)
    [ "$code" != 000 ] && [ "$code" != 502 ] && return 0
    sleep 1
  done
  echo "the site did not start; see $work" >&2
  return 1
}

stop() {
  nginx -c "$work/nginx.conf" -s stop 2>/dev/null || true
  kill "$fcgi_pid" 2>/dev/null || true
}

install
dotnet build src/MetasysSampleApp.vbproj -nologo -v q
case "${1:-}" in
  start)
    serve
    echo "Serving the site at http://127.0.0.1:$PORT/login.aspx (Ctrl+C stops it)"
    wait "$fcgi_pid"
    ;;
  test)
    serve
    SITE_URL="http://127.0.0.1:$PORT/" SITE_ROOT="$root/src" dotnet test tests/MetasysSampleApp.Tests.vbproj -nologo
    ;;
  *)
    echo "usage: run.sh start|test" >&2
    exit 2
    ;;
esac
