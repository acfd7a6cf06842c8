#!/usr/bin/env bash
# Builds the site and serves src/ at http://127.0.0.1:8080/ (PostgreSQL, fastcgi-mono-server4 behind nginx).
# Installs what is missing and creates the database with its sample rows when missing; safe to run again.
set -e
cd "$(dirname "$0")"
if ! dpkg -s postgresql mono-fastcgi-server4 mono-mcs nginx-light >/dev/null 2>&1; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql mono-fastcgi-server4 mono-mcs nginx-light
fi
# A killed server leaves its socket's lock file, and a live process that got its PID stops the next start.
pg_lsclusters -h 15 main | grep -q online || { rm -f /var/run/postgresql/.s.PGSQL.5432.lock; pg_ctlcluster 15 main start; }
db() { su postgres -c "psql -q -v ON_ERROR_STOP=1 $*"; }
db "-tAc \"SELECT 1 FROM pg_roles WHERE rolname = 'beds'\"" | grep -q 1 ||
    db "-c \"CREATE ROLE beds LOGIN PASSWORD 'beds'\""
db "-tAc \"SELECT 1 FROM pg_database WHERE datname = 'beds'\"" | grep -q 1 || db "-c 'CREATE DATABASE beds OWNER beds'"
db "-d beds -tAc \"SELECT to_regclass('bedtypes')\"" | grep -q bedtypes ||
    PGPASSWORD=beds psql -q -h localhost -U beds -d beds -v ON_ERROR_STOP=1 -f src/App_Data/BedTypes.sql
dotnet build src -nologo -v q

running='fastcgi-mono-server4|nginx -c /tmp/bedtypes-nginx.conf'
pkill -f "$running" || true
while pgrep -f "$running" >/dev/null; do sleep 0.5; done
rm -f /tmp/bedtypes-fastcgi.sock
cat > /tmp/bedtypes-nginx.conf <<CONF
pid /tmp/bedtypes-nginx.pid;
error_log /tmp/bedtypes-nginx.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:8080;
        root $PWD/src;
        index Default.aspx;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass unix:/tmp/bedtypes-fastcgi.sock;
        }
    }
}
CONF
umask 0  # nginx's workers write to the server's socket
setsid fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=unix:/tmp/bedtypes-fastcgi.sock >/tmp/bedtypes-fastcgi.log 2>&1 < /dev/null &
nginx -c /tmp/bedtypes-nginx.conf
for i in $(seq 120); do
    curl -sf -o /dev/null http://127.0.0.1:8080/ && { echo "Serving http://127.0.0.1:8080/"; exit 0; }
    sleep 1
done
echo "The site did not answer; see /tmp/bedtypes-fastcgi.log" >&2
exit 1
