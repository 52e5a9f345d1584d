#!/usr/bin/env bash
# Builds the application and serves it on 127.0.0.1 with its own MariaDB server,
# mono-fastcgi-server4 and nginx; creates the database from db/schema.sql when there is none.
#   ./start.sh          build, start all three and wait until the page answers
#   ./start.sh stop     stop all three
# PORT (8080) is the web port, FCGI_PORT (9001) and DB_PORT (3307) the others; RUN_DIR (.run)
# holds the data folder, configs, logs and pids. NO_BUILD=1 skips the build.
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
RUN=$(mkdir -p "${RUN_DIR:-$ROOT/.run}" && cd "${RUN_DIR:-$ROOT/.run}" && pwd)
PORT=${PORT:-8080}; FCGI_PORT=${FCGI_PORT:-9001}; DB_PORT=${DB_PORT:-3307}

stop() {
  for name in nginx fastcgi mariadb; do
    if [ -f "$RUN/$name.pid" ]; then
      pid=$(cat "$RUN/$name.pid")
      kill "$pid" 2>/dev/null || true
      for _ in $(seq 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.2; done
      rm -f "$RUN/$name.pid"
    fi
  done
}
if [ "${1:-}" = stop ]; then stop; exit 0; fi

if [ "${NO_BUILD:-}" != 1 ]; then
  dotnet build "$ROOT/src/App.vbproj" -nologo -v q
fi

# The database server, its data folder made when there is none.
DB="mariadb --no-defaults --socket=$RUN/db.sock -u root"
NEW_DB=0
if [ ! -d "$RUN/db/mysql" ]; then
  mariadb-install-db --no-defaults --user=root --datadir="$RUN/db" > "$RUN/db-install.log" 2>&1
  NEW_DB=1
fi
mariadbd --no-defaults --user=root --datadir="$RUN/db" --socket="$RUN/db.sock" --port="$DB_PORT" \
  --bind-address=127.0.0.1 --pid-file="$RUN/mariadb.pid" --sql-mode=ORACLE,NO_BACKSLASH_ESCAPES --lower-case-table-names=1 \
  > "$RUN/mariadb.log" 2>&1 &
for _ in $(seq 100); do $DB -e "SELECT 1" > /dev/null 2>&1 && break; sleep 0.2; done
if [ "$NEW_DB" = 1 ] || ! $DB -e "USE his" > /dev/null 2>&1; then
  $DB -e "CREATE DATABASE IF NOT EXISTS his CHARACTER SET utf8mb4;
          CREATE USER IF NOT EXISTS 'his'@'localhost' IDENTIFIED BY 'his';
          CREATE USER IF NOT EXISTS 'his'@'127.0.0.1' IDENTIFIED BY 'his';
          GRANT ALL ON his.* TO 'his'@'localhost'; GRANT ALL ON his.* TO 'his'@'127.0.0.1';"
  $DB his < "$ROOT/db/schema.sql"
fi

# The application under mono-fastcgi-server4; HIS_DB_PORT tells it the database's port.
MONO_IOMAP=all HIS_DB_PORT="$DB_PORT" fastcgi-mono-server4 /applications=/:"$ROOT"/ \
  /socket=tcp:127.0.0.1:"$FCGI_PORT" > "$RUN/fastcgi.log" 2>&1 &
echo $! > "$RUN/fastcgi.pid"

# nginx in front of it, with its own config, pid and temp paths.
mkdir -p "$RUN/nginx"
cat > "$RUN/nginx.conf" <<CONF
worker_processes 1;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events { worker_connections 64; }
http {
  access_log $RUN/nginx-access.log;
  client_body_temp_path $RUN/nginx/body;
  fastcgi_temp_path $RUN/nginx/fastcgi;
  proxy_temp_path $RUN/nginx/proxy;
  uwsgi_temp_path $RUN/nginx/uwsgi;
  scgi_temp_path $RUN/nginx/scgi;
  server {
    listen 127.0.0.1:$PORT;
    root $ROOT;
    location / {
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
nginx -e "$RUN/nginx-error.log" -c "$RUN/nginx.conf" -p "$RUN"

for _ in $(seq 300); do
  if curl -s "http://127.0.0.1:$PORT/src/AjaxRequest.aspx" 2>/dev/null | grep -q "Session Expired."; then
    echo "Serving http://127.0.0.1:$PORT/src/AjaxRequest.aspx"
    exit 0
  fi
  sleep 0.5
done
echo "The application did not answer; see $RUN/*.log" >&2
exit 1
