#!/usr/bin/env bash
# Starts the MRD quick view on this machine: installs the Debian packages that it lacks, starts
# PostgreSQL with the database "mrd" and its schema, builds the site, and serves it through
# fastcgi-mono-server4 and nginx on http://127.0.0.1:8080.
set -euo pipefail
cd "$(dirname "$0")/.."

packages="mono-devel mono-fastcgi-server4 nginx postgresql binutils-mingw-w64-x86-64 cpp curl"
if ! dpkg -s $packages >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends $packages
fi

pg_ctlcluster 15 main status >/dev/null || pg_ctlcluster 15 main start
psql_admin() { runuser -u postgres -- psql -tAc "$1"; }
[ "$(psql_admin "SELECT 1 FROM pg_roles WHERE rolname = 'mrd'")" = 1 ] || psql_admin "CREATE ROLE mrd LOGIN PASSWORD 'mrd'"
[ "$(psql_admin "SELECT 1 FROM pg_database WHERE datname = 'mrd'")" = 1 ] || psql_admin "CREATE DATABASE mrd OWNER mrd"
PGPASSWORD=mrd psql -q -h 127.0.0.1 -U mrd -d mrd -f src/schema.sql

dotnet build src/App.vbproj -o site/bin
npm ci --prefix site

pkill -f fastcgi-mono-server4 || true
nginx -c "$PWD/scripts/nginx.conf" -s stop 2>/dev/null || true
sleep 1
nohup fastcgi-mono-server4 /applications=/:"$PWD/site" /socket=tcp:127.0.0.1:9000 >/tmp/mrd-fastcgi.log 2>&1 &
nginx -c "$PWD/scripts/nginx.conf"
url=http://127.0.0.1:8080/MRD/MRDQuickView.aspx
for _ in $(seq 60); do
    curl -sf -o /dev/null "$url" && break
    sleep 1
done
curl -sf -o /dev/null "$url"
echo "The MRD quick view: $url"
