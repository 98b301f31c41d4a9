#!/usr/bin/env bash
# Starts (or, with "stop", stops) the site on 127.0.0.1:8080: builds it into site/, starts
# PostgreSQL with the database that src/Site/Web.config names (the schema loaded if it has no
# tables), then fastcgi-mono-server4 behind nginx. Processes and logs are kept in run/.
set -euo pipefail
cd "$(dirname "$0")/.."
root=$PWD run=$PWD/run
if [ "${1:-start}" = stop ]; then
  for p in nginx fastcgi; do [ -f "$run/$p.pid" ] && kill "$(cat "$run/$p.pid")" 2>/dev/null || true; rm -f "$run/$p.pid"; done
  exit 0
fi
mkdir -p "$run"
dotnet build src/App.vbproj -nologo -v q -clp:NoSummary
dotnet build stubs/SignIn/SignIn.vbproj -nologo -v q -clp:NoSummary

pg_ctlcluster "$(ls /usr/lib/postgresql | sort -n | tail -1)" main start >/dev/null 2>&1 || true
psql_admin() { runuser -u postgres -- psql -v ON_ERROR_STOP=1 -qtA "$@"; }
until psql_admin -c 'select 1' >/dev/null 2>&1; do sleep 1; done
[ -n "$(psql_admin -c "select 1 from pg_roles where rolname = 'antenatal'")" ] ||
  psql_admin -c "create role antenatal login password 'antenatal'"
[ -n "$(psql_admin -c "select 1 from pg_database where datname = 'antenatal'")" ] ||
  psql_admin -c "create database antenatal owner antenatal"
[ -n "$(PGPASSWORD=antenatal psql -h 127.0.0.1 -U antenatal -d antenatal -qtA -c "select 1 from pg_tables where schemaname = 'public' limit 1")" ] ||
  PGPASSWORD=antenatal psql -h 127.0.0.1 -U antenatal -d antenatal -q -v ON_ERROR_STOP=1 -f src/Database/Schema.sql

"$0" stop
setsid fastcgi-mono-server4 /applications=/:"$root/site/" /socket=tcp:127.0.0.1:9081 > "$run/fastcgi.log" 2>&1 < /dev/null &
echo $! > "$run/fastcgi.pid"
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log $run/nginx-access.log;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:8080;
    root $root/site;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9081;
    }
  }
}
CONF
setsid nginx -p "$run" -c "$run/nginx.conf" > "$run/nginx.log" 2>&1 < /dev/null &
for i in $(seq 60); do
  curl -sf -o /dev/null http://127.0.0.1:8080/Scripts/jquery-1.10.2.min.js && exit 0
  sleep 1
done
echo "the site did not answer on 127.0.0.1:8080; see run/" >&2
exit 1
