#!/bin/bash
# Installs what the screen needs, builds it and starts it on http://127.0.0.1:8080/;
# `bash start.sh test` then runs the tests against it.
set -e
cd "$(dirname "$0")"
root=$PWD
if ! (command -v fastcgi-mono-server4 && command -v nginx && command -v pg_ctlcluster && command -v chromedriver) >/dev/null; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-complete mono-fastcgi-server4 nginx-light postgresql chromium chromium-driver
fi
npm install --no-audit --no-fund
# Where the page asks for them; jQuery UI 1.11.3 is not served, 1.13.3 also runs on jQuery 1.9.1.
mkdir -p src/JS
cp node_modules/jquery/jquery.js src/JS/jquery-1.9.1.js
cp node_modules/jquery-ui/dist/jquery-ui.js src/JS/jquery-ui-1.11.3.js
dotnet build src/App.vbproj

# The site stops before its database is made anew from the schema and the sample data.
pkill -f fastcgi-mono-server4 || true
nginx -c /tmp/cas-nginx.conf -s stop 2>/dev/null || true
service postgresql start
su postgres -c psql <<'SQL'
DROP DATABASE IF EXISTS cas WITH (FORCE);
DROP ROLE IF EXISTS cas;
CREATE ROLE cas LOGIN PASSWORD 'cas';
CREATE DATABASE cas OWNER cas;
SQL
PGPASSWORD=cas psql -h 127.0.0.1 -U cas -d cas -q -v ON_ERROR_STOP=1 -f src/App_Data/Schema.sql -f stubs/SampleData.sql

# Mono's ASP.NET behind nginx; its page compiles call stubs/vbnc.
PATH=$root/stubs:$PATH nohup fastcgi-mono-server4 /applications=/:$root/src/ /socket=tcp:127.0.0.1:9000 > /tmp/cas-mono.log 2>&1 &
cat > /tmp/cas-nginx.conf <<CONF
pid /tmp/cas-nginx.pid;
error_log /tmp/cas-nginx.log;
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
CONF
nginx -c /tmp/cas-nginx.conf
for i in $(seq 120); do
    curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx && break
    sleep 2
done
echo "Open http://127.0.0.1:8080/InvestigationPackage.aspx?VisitNo=V1&Pt_no=P1&DoCode=DOC1&VisitDate=15/12/2026"
if [ "$1" = test ]; then
    dotnet test tests/Tests.vbproj
fi
