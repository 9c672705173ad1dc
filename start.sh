#!/bin/bash
# Starts the mail system: builds if needed, prepares the data folder (binPath) and runs the SQL
# Server and SMTP stand-ins and the site (fastcgi-mono-server4 behind nginx) in the foreground.
# Ctrl-C stops everything it started. The data folder is binPath of web.config (relative to this
# folder), the database port that of its connString, the SMTP port that of config.ini. PORT,
# FCGI_PORT and WEB may be set to run a second copy (the tests do).
set -e
ROOT="$(cd "$(dirname "$0")" && pwd)"
PORT="${PORT:-8080}"
FCGI_PORT="${FCGI_PORT:-9000}"
WEB="${WEB:-$ROOT/web}"
export MONO_IOMAP=all
cd "$ROOT"
DATA="$(realpath -m "$(sed -n 's/.*key="binPath" value="\([^"]*\)".*/\1/p' "$WEB/web.config")")"
CONN="$(sed -n 's/.*key="connString" value="\([^"]*\)".*/\1/p' "$WEB/web.config")"
SQL_PORT="$(echo "$CONN" | sed -n 's/.*Data Source=[^,;]*,\([0-9]*\).*/\1/p')"

dotnet build "$ROOT/BrisaTo.slnx" -v q -nologo > "$ROOT/build.log" 2>&1 || { cat "$ROOT/build.log"; exit 1; }
[ "$WEB" = "$ROOT/web" ] || cp -r "$ROOT/web/bin" "$WEB/"

mkdir -p "$DATA"/{mailbox,temp,queue,log,message,nginx}
# The site's registry (service control) lives in the data folder, with the mail services installed.
export MONO_REGISTRY_PATH="$DATA/registry"
mkdir -p "$MONO_REGISTRY_PATH/LocalMachine/system/currentcontrolset/services/"{lanusmtp,lanupop3}
[ -f "$DATA/config.ini" ] || cp "$ROOT/config/config.ini" "$DATA/config.ini"

cat > "$DATA/nginx/nginx.conf" <<CONF
worker_processes 1;
user $(id -un);
pid $DATA/nginx/nginx.pid;
error_log $DATA/log/nginx-error.log;
events { worker_connections 256; }
http {
  access_log off;
  charset utf-8;
  client_max_body_size 100m;
  client_body_temp_path $DATA/nginx/body;
  fastcgi_temp_path $DATA/nginx/fastcgi;
  proxy_temp_path $DATA/nginx/proxy;
  uwsgi_temp_path $DATA/nginx/uwsgi;
  scgi_temp_path $DATA/nginx/scgi;
  server {
    listen 127.0.0.1:$PORT;
    root $WEB;
    location / {
      fastcgi_index default.aspx;
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param HTTP_HOST \$http_host;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
  }
}
CONF

PIDS=()
stop() { kill "${PIDS[@]}" 2>/dev/null; wait 2>/dev/null; exit 0; }
trap stop INT TERM

dotnet "$ROOT/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" port="$SQL_PORT" db="$DATA/BrisaTo.db" \
  schema="$ROOT/db/BrisaTo.sql" > "$DATA/log/sqlserver.log" 2>&1 &
PIDS+=($!)
for i in $(seq 1 60); do (exec 3<>"/dev/tcp/127.0.0.1/$SQL_PORT") 2>/dev/null && break; sleep 0.5; done
mono "$ROOT/stubs/Smtp/bin/Debug/net48/Smtp.exe" bin="$DATA" conn="$CONN" > "$DATA/log/smtp.out" 2>&1 &
PIDS+=($!)

fastcgi-mono-server4 --applications=/:"$WEB" --socket=tcp:127.0.0.1:$FCGI_PORT \
  --logfile="$DATA/log/fastcgi.log" > "$DATA/log/fastcgi.out" 2>&1 &
PIDS+=($!)
nginx -c "$DATA/nginx/nginx.conf" -g 'daemon off;' &
PIDS+=($!)
echo "BrisaTo Mail System: http://127.0.0.1:$PORT/login.aspx"
wait
