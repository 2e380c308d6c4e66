#!/bin/bash
# Starts PostgreSQL with the schema and the small data set, builds the page and serves it on
# 127.0.0.1:$PORT (8080) through nginx and fastcgi-mono-server4, with the sign-in stand-in.
set -e
cd "$(dirname "$0")"
root=$(pwd) run=$(pwd)/.run port=${PORT:-8080}
fcgi=$((port + 1))
mkdir -p "$run/bin"
./stop.sh
pg_ctlcluster 15 main start 2>/dev/null || true
runuser -u postgres -- psql -q -c "DO \$\$BEGIN CREATE ROLE lab LOGIN PASSWORD 'lab'; EXCEPTION WHEN duplicate_object THEN END\$\$" \
  -c 'DROP DATABASE IF EXISTS lab WITH (FORCE)' -c 'CREATE DATABASE lab OWNER lab'
PGPASSWORD=lab psql -h 127.0.0.1 -U lab -d lab -q -v ON_ERROR_STOP=1 -f db/schema.sql -f db/data.sql
dotnet build src/App.vbproj -nologo -v q
ln -sf ../stubs/Login.aspx src/Login.aspx
ln -sf "$root/stubs/vbnc" "$run/bin/vbnc"
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
  access_log off;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:$port;
    root $root/src;
    location /javascript/ { alias /usr/share/javascript/; }
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$fcgi;
    }
  }
}
CONF
PATH="$run/bin:$PATH" MONO_IOMAP=all setsid fastcgi-mono-server4 --applications=/:"$root/src" \
  --socket=tcp:127.0.0.1:$fcgi > "$run/fastcgi.log" 2>&1 < /dev/null &
echo $! > "$run/fastcgi.pid"
setsid nginx -c "$run/nginx.conf" > /dev/null 2>&1 < /dev/null &
url="http://127.0.0.1:$port/samplereceiptrejectgroupwise.aspx?Module=LR"
for i in $(seq 120); do
  curl -sf -o /dev/null "http://127.0.0.1:$port/Login.aspx" && break
  sleep 1
done
echo "$url"
