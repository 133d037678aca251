#!/usr/bin/env bash
# ./run.sh start  installs what is missing, builds, starts MariaDB, the SMTP receiver,
#                 fastcgi-mono-server4 and nginx, prints the page's address and serves until stopped.
# ./run.sh test   does the same, runs the tests, then stops the services.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
STATE=$ROOT/.run                  # database, mail, logs (not tracked)
PORT=${PORT:-8080}                # nginx, on 127.0.0.1
FASTCGI_PORT=${FASTCGI_PORT:-9001}
DB_PORT=3307                      # as in src/web.config
SMTP_PORT=2525                    # as in src/web.config
MODE=${1:-start}

install_packages() {
  local missing=() p
  for p in mono-complete mono-fastcgi-server4 nginx-light mariadb-server python3-aiosmtpd binutils-mingw-w64-x86-64; do
    dpkg -s "$p" >/dev/null 2>&1 || missing+=("$p")
  done
  if [ ${#missing[@]} -gt 0 ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y "${missing[@]}"
  fi
}

stop_services() {
  [ -f "$STATE/nginx.pid" ] && kill "$(cat "$STATE/nginx.pid")" 2>/dev/null || true
  for pid in "${PIDS[@]}"; do kill "$pid" 2>/dev/null || true; done
  wait 2>/dev/null || true
}

wait_for() {  # wait_for DESCRIPTION COMMAND...
  local what=$1; shift
  for _ in $(seq 120); do "$@" >/dev/null 2>&1 && return 0; sleep 1; done
  echo "$what did not start; see $STATE" >&2
  return 1
}

install_packages
dotnet build src/App.vbproj -nologo -v q
mkdir -p "$STATE/db" "$STATE/mail/new" "$STATE/mail/cur" "$STATE/mail/tmp" "$STATE/nginx"
PIDS=()
trap stop_services EXIT

new_database=
if [ ! -d "$STATE/db/mysql" ]; then
  mariadb-install-db --no-defaults --datadir="$STATE/db" --user=root --auth-root-authentication-method=normal >"$STATE/mariadb-install.log"
  new_database=1
fi
mariadbd --no-defaults --datadir="$STATE/db" --socket="$STATE/mariadb.sock" --port=$DB_PORT --bind-address=127.0.0.1 \
  --skip-name-resolve --user=root --log-error="$STATE/mariadb.log" &
PIDS+=($!)
wait_for MariaDB mariadb-admin --socket="$STATE/mariadb.sock" -u root ping
if [ -n "$new_database" ]; then
  mariadb --socket="$STATE/mariadb.sock" -u root -e "CREATE DATABASE resetportal;
    CREATE USER 'portal'@'127.0.0.1' IDENTIFIED BY 'portal'; GRANT ALL ON resetportal.* TO 'portal'@'127.0.0.1';"
  mariadb --socket="$STATE/mariadb.sock" -u root resetportal <src/App_Data/schema.sql
fi

/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:$SMTP_PORT -c aiosmtpd.handlers.Mailbox "$STATE/mail" >"$STATE/smtp.log" 2>&1 &
PIDS+=($!)

fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:$FASTCGI_PORT >"$STATE/fastcgi.log" 2>&1 &
PIDS+=($!)

cat >"$STATE/nginx.conf" <<CONF
user root;
daemon off;
pid $STATE/nginx.pid;
error_log $STATE/nginx-error.log;
events {}
http {
  access_log off;
  client_body_temp_path $STATE/nginx/body;
  fastcgi_temp_path $STATE/nginx/fastcgi;
  proxy_temp_path $STATE/nginx/proxy;
  uwsgi_temp_path $STATE/nginx/uwsgi;
  scgi_temp_path $STATE/nginx/scgi;
  server {
    listen 127.0.0.1:$PORT;
    root $ROOT/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
    }
  }
}
CONF
nginx -c "$STATE/nginx.conf" &
PIDS+=($!)
PAGE=http://127.0.0.1:$PORT/admin/passwordresetportal/users/default.aspx
wait_for "The site" curl -sf -o /dev/null http://127.0.0.1:$PORT/signin.aspx

if [ "$MODE" = test ]; then
  PORTAL_URL=http://127.0.0.1:$PORT PORTAL_MAILDIR="$STATE/mail" \
  PORTAL_DB="Server=127.0.0.1;Port=$DB_PORT;Database=resetportal;User ID=portal;Password=portal;" \
    dotnet test tests/Tests.vbproj -nologo
else
  echo "Serving $PAGE (Ctrl+C stops)"
  wait
fi
