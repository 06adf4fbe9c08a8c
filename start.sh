#!/usr/bin/env bash
# Starts the site on http://127.0.0.1:8080/ : PostgreSQL with db/schema.sql loaded, the build of src/,
# Mono's ASP.NET FastCGI server on 127.0.0.1:9000 and nginx in front of it. Stop it with: bash start.sh stop (a new start stops the last one first)
set -e
cd "$(dirname "$0")"
root=$PWD
run=/tmp/backend-site
for pid in $run/nginx.pid $run/mono.pid; do
  [ -f $pid ] && { kill "$(cat $pid)" 2>/dev/null || true; rm -f $pid; sleep 1; }
done
[ "${1:-}" = stop ] && exit 0
mkdir -p $run
service postgresql start
su postgres -c "psql -q -tc \"SELECT 1 FROM pg_roles WHERE rolname='backend'\" | grep -q 1 || psql -q -c \"CREATE ROLE backend LOGIN PASSWORD 'backend'\""
su postgres -c "psql -q -tc \"SELECT 1 FROM pg_database WHERE datname='backend'\" | grep -q 1 || createdb -O backend backend"
PGPASSWORD=backend psql -h 127.0.0.1 -U backend -d backend -q -v ON_ERROR_STOP=1 -f db/schema.sql
dotnet build src/App.vbproj -nologo -v q
cat > $run/nginx.conf <<EOT
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:8080;
    root $root/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9000;
    }
  }
}
EOT
nohup fastcgi-mono-server4 /applications=/:$root/src /socket=tcp:127.0.0.1:9000 > $run/mono.log 2>&1 &
echo $! > $run/mono.pid
nginx -c $run/nginx.conf
for i in $(seq 60); do
  curl -sf -o /dev/null http://127.0.0.1:8080/HK/HKAjaxRequest.aspx && { echo "Back end is on http://127.0.0.1:8080/"; exit 0; }
  sleep 1
done
echo "the site did not answer; see $run/mono.log" >&2
exit 1
