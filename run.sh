#!/usr/bin/env bash
# ./run.sh start : install what is missing, load a fresh database, build, serve the site on 127.0.0.1:8080
# ./run.sh test  : the same, then run the tests, then stop what it started
# ./run.sh stop  : stop the database, the FastCGI server and nginx
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD RUN=$PWD/.run
DB_PORT=3307 WEB_PORT=8080 FCGI_PORT=9000

install() {
  local need=() p
  for p in mono-complete mono-fastcgi-server4 nginx-light mariadb-server; do
    dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
  done
  if [ ${#need[@]} -gt 0 ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
  fi
}

database() {
  rm -rf "$RUN/db" && mkdir -p "$RUN/db"
  mariadb-install-db --no-defaults --datadir="$RUN/db/data" --user=root --auth-root-authentication-method=normal >"$RUN/db.log" 2>&1
  setsid mariadbd --no-defaults --datadir="$RUN/db/data" --socket="$RUN/db/sock" --pid-file="$RUN/db/pid" \
    --bind-address=127.0.0.1 --port=$DB_PORT --user=root >>"$RUN/db.log" 2>&1 < /dev/null &
  for _ in $(seq 60); do mariadb-admin --socket="$RUN/db/sock" -uroot ping >/dev/null 2>&1 && break; sleep 1; done
  mariadb --socket="$RUN/db/sock" -uroot <<'SQL'
CREATE DATABASE pos CHARACTER SET utf8mb4;
CREATE USER 'pos'@'127.0.0.1' IDENTIFIED BY 'pos';
GRANT ALL ON pos.* TO 'pos'@'127.0.0.1';
SQL
  cat db/schema.sql stubs/seed.sql | mariadb --socket="$RUN/db/sock" -uroot pos
}

web() {
  mkdir -p "$RUN/tmp"
  sed -e "s|@RUN@|$RUN|g" -e "s|@ROOT@|$ROOT|g" -e "s|@WEB_PORT@|$WEB_PORT|g" -e "s|@FCGI_PORT@|$FCGI_PORT|g" > "$RUN/nginx.conf" <<'CONF'
user root;
worker_processes 1;
pid @RUN@/nginx.pid;
error_log @RUN@/nginx-error.log;
events { worker_connections 64; }
http {
  access_log off;
  client_body_temp_path @RUN@/tmp/body;
  fastcgi_temp_path @RUN@/tmp/fastcgi;
  proxy_temp_path @RUN@/tmp/proxy;
  uwsgi_temp_path @RUN@/tmp/uwsgi;
  scgi_temp_path @RUN@/tmp/scgi;
  server {
    listen 127.0.0.1:@WEB_PORT@;
    root @ROOT@/src;
    location / {
      fastcgi_pass 127.0.0.1:@FCGI_PORT@;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME $document_root$fastcgi_script_name;
    }
  }
}
CONF
  MONO_IOMAP=all setsid fastcgi-mono-server4 /applications=/:"$ROOT/src/" /socket=tcp:127.0.0.1:$FCGI_PORT \
    >"$RUN/fastcgi.log" 2>&1 < /dev/null & echo $! > "$RUN/fastcgi.pid"
  nginx -c "$RUN/nginx.conf" -p "$RUN" 2>>"$RUN/nginx-error.log"
  for _ in $(seq 120); do
    [ "$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$WEB_PORT/login.aspx")" = 200 ] && return 0
    sleep 1
  done
  echo "the site did not answer; see $RUN/fastcgi.log" >&2
  return 1
}

stop() {
  local pids=() f
  for f in "$RUN/nginx.pid" "$RUN/fastcgi.pid" "$RUN/db/pid"; do [ -f "$f" ] && pids+=("$(cat "$f")"); done
  [ ${#pids[@]} -gt 0 ] || return 0
  kill "${pids[@]}" 2>/dev/null || true
  for _ in $(seq 60); do kill -0 "${pids[@]}" 2>/dev/null || break; sleep 0.5; done
  rm -f "$RUN/nginx.pid" "$RUN/fastcgi.pid"
}

start() {
  install
  stop
  mkdir -p "$RUN"
  database
  dotnet build src/App.vbproj -nologo -v q
  web
  echo "Sign in at http://127.0.0.1:$WEB_PORT/login.aspx"
}

case "${1:-}" in
  start) start ;;
  stop) stop ;;
  test)
    start
    trap stop EXIT
    SITE_URL="http://127.0.0.1:$WEB_PORT/" DB_CONNECTION="Server=127.0.0.1;Port=$DB_PORT;Database=pos;Uid=pos;Pwd=pos;SslMode=Disabled" \
      dotnet test tests/Tests.vbproj -nologo
    ;;
  *) echo "usage: $0 start|test|stop" >&2; exit 2 ;;
esac
