#!/usr/bin/env bash
# Starts PostgreSQL, fastcgi-mono-server4 (port 9000) and nginx in the background. Run again, it restarts the site.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
run=$root/.run
pkgs="mono-runtime mono-fastcgi-server4 libmono-system-web4.0-cil libmono-system-web-extensions4.0-cil
  libmono-system-web-services4.0-cil mono-mcs nginx-light postgresql"
if ! dpkg -s $pkgs >/dev/null 2>&1; then
  apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q $pkgs
fi
npm install --prefix "$root/src" --no-audit --no-fund --silent
dotnet build "$root/src/App.vbproj" -nologo -v q
mkdir -p "$run"

# PostgreSQL refuses to run as root: it runs as postgres, on a data folder of its own.
pg=$(ls -d /usr/lib/postgresql/*/bin | tail -n 1)
as_pg() { runuser -u postgres -- "$@"; }
[ -d "$run/pgdata" ] || { install -d -o postgres "$run/pgdata"; as_pg "$pg/initdb" -D "$run/pgdata" -A trust -U postgres >/dev/null; }
as_pg "$pg/pg_ctl" -D "$run/pgdata" status >/dev/null ||
  as_pg "$pg/pg_ctl" -D "$run/pgdata" -l "$run/pgdata/server.log" -w -o "-h 127.0.0.1 -p 5433 -k /tmp" start >/dev/null
psql="psql -h 127.0.0.1 -p 5433 -U postgres -q -v ON_ERROR_STOP=1"
if [ -z "$($psql -tAc "SELECT 1 FROM pg_database WHERE datname = 'emr'")" ]; then
  $psql -c "CREATE DATABASE emr" && $psql -d emr -f "$root/db/schema.sql"
fi

# stubs/ on the PATH gives Mono a VB compiler for the markup.
for p in "$run/mono.pid" "$run/nginx.pid"; do [ -f "$p" ] && kill "$(cat "$p")" 2>/dev/null || true; done
sleep 1
PATH="$root/stubs:$PATH" setsid nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 \
  >"$run/mono.log" 2>&1 </dev/null & echo $! >"$run/mono.pid"
cat >"$run/nginx.conf" <<CONF
pid $run/nginx.pid; error_log $run/nginx.log; events {}
http { client_body_temp_path $run/nginx-body; fastcgi_temp_path $run/nginx-fastcgi; access_log off;
  server { listen 127.0.0.1:8080; root $root/src;
    location / { fastcgi_pass 127.0.0.1:9000; include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; } } }
CONF
nginx -c "$run/nginx.conf"
for i in $(seq 120); do
  curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx && { echo "Site: http://127.0.0.1:8080/Login.aspx"; exit 0; }
  sleep 1
done
echo "No answer; see $run/mono.log" >&2; exit 1
