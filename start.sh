#!/usr/bin/env bash
# Installs what is missing, builds, starts PostgreSQL and the site at http://127.0.0.1:8080/.
#   bash start.sh        keeps the site running
#   bash start.sh test   runs the tests against it, then stops it
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD

need=""
command -v mono >/dev/null || need="$need mono-complete"
command -v fastcgi-mono-server4 >/dev/null || need="$need mono-fastcgi-server4"
command -v nginx >/dev/null || need="$need nginx-light"
ls /usr/lib/postgresql/*/bin/postgres >/dev/null 2>&1 || need="$need postgresql"
command -v npm >/dev/null || need="$need npm"
if [ -n "$need" ]; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y $need
fi

js=src/App_JScript/jquery-1.12.4.min.js
if [ ! -f $js ]; then
  tmp=$(mktemp -d)
  npm install --prefix "$tmp" --no-save --silent jquery@1.12.4
  mkdir -p src/App_JScript
  cp "$tmp/node_modules/jquery/dist/jquery.min.js" $js
fi
dotnet build src/App.vbproj --nologo -v q

ver=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_ctlcluster "$ver" main status >/dev/null || pg_ctlcluster "$ver" main start
sql() { su postgres -c "psql -tAc \"$1\""; }
[ "$(sql "SELECT 1 FROM pg_roles WHERE rolname='launcher'")" = 1 ] || sql "CREATE ROLE launcher LOGIN PASSWORD 'launcher'"
[ "$(sql "SELECT 1 FROM pg_database WHERE datname='launcher'")" = 1 ] || sql "CREATE DATABASE launcher OWNER launcher"
PGPASSWORD=launcher PGOPTIONS='-c client_min_messages=warning' psql -q -h 127.0.0.1 -U launcher -d launcher -f src/App_Data/schema.sql

# (The probe on 9000 makes mono log "Failed to receive record": harmless.)
listening() { for i in $(seq 60); do (exec 3<>/dev/tcp/127.0.0.1/$1) 2>/dev/null && return; sleep 1; done; return 1; }
trap 'kill $(jobs -p) 2>/dev/null' EXIT
fastcgi-mono-server4 /applications=/:"$root/src/" /socket=tcp:127.0.0.1:9000 &
conf=$(mktemp)
cat > "$conf" <<EOF
daemon off; pid $conf.pid; error_log stderr;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:8080;
    root $root/src;
    location / {
      fastcgi_pass 127.0.0.1:9000;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
EOF
listening 9000
nginx -c "$conf" &
listening 8080
echo "site at http://127.0.0.1:8080/hosts/launchfrompasswordstab.aspx"

if [ "${1:-}" = test ]; then
  dotnet test tests --nologo
else
  wait
fi
