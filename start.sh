#!/bin/bash
# Builds the site (src/ is its root), starts PostgreSQL with the schema applied, then serves the
# site through mono-fastcgi-server4 behind nginx on 127.0.0.1:$PORT (8080 unless set).
set -e
cd "$(dirname "$0")"
root=$(pwd)/src
port=${PORT:-8080}
run=/tmp/indent-site
mkdir -p $run src/jqueryui/js src/Errorlog
dotnet build src/App.vbproj -nologo -v:q
cp /usr/share/javascript/jquery/jquery.js src/jqueryui/js/jquery-1.9.0.js

service postgresql start >/dev/null
until su postgres -c "pg_isready -q"; do sleep 1; done
su postgres -c "psql -qtc \"SELECT 1 FROM pg_roles WHERE rolname = 'indent'\"" | grep -q 1 ||
    su postgres -c "psql -qc \"CREATE ROLE indent LOGIN PASSWORD 'indent'\""
su postgres -c "psql -qtc \"SELECT 1 FROM pg_database WHERE datname = 'indent'\"" | grep -q 1 ||
    su postgres -c "createdb -O indent indent"
PGPASSWORD=indent psql -q -h localhost -U indent -d indent -v ON_ERROR_STOP=1 -f src/App_Data/schema.sql

[ -f $run/fastcgi.pid ] && kill $(cat $run/fastcgi.pid) 2>/dev/null || true
[ -f $run/nginx.pid ] && kill $(cat $run/nginx.pid) 2>/dev/null || true
sleep 1
cat > $run/nginx.conf <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:$port;
        root $root;
        location / {
            fastcgi_pass 127.0.0.1:$((port + 1));
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:$root/ /socket=tcp:127.0.0.1:$((port + 1)) > $run/fastcgi.log 2>&1 &
echo $! > $run/fastcgi.pid
nginx -c $run/nginx.conf
until curl -sf -o /dev/null http://127.0.0.1:$port/Indent/IndentPrint.aspx; do sleep 1; done
echo "The site is at http://127.0.0.1:$port/Indent/IndentPrint.aspx"
