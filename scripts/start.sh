#!/usr/bin/env bash
# Starts the MRD quick view on this machine: installs the Debian packages that it lacks, starts
# PostgreSQL with the database "mrd" and its schema, and builds the site.
set -euo pipefail
cd "$(dirname "$0")/.."

if ! dpkg -s mono-devel mono-fastcgi-server4 nginx postgresql >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends mono-devel mono-fastcgi-server4 nginx postgresql
fi

pg_ctlcluster 15 main status >/dev/null || pg_ctlcluster 15 main start
psql_admin() { runuser -u postgres -- psql -tAc "$1"; }
[ "$(psql_admin "SELECT 1 FROM pg_roles WHERE rolname = 'mrd'")" = 1 ] || psql_admin "CREATE ROLE mrd LOGIN PASSWORD 'mrd'"
[ "$(psql_admin "SELECT 1 FROM pg_database WHERE datname = 'mrd'")" = 1 ] || psql_admin "CREATE DATABASE mrd OWNER mrd"
PGPASSWORD=mrd psql -q -h 127.0.0.1 -U mrd -d mrd -f src/schema.sql

dotnet build src/App.vbproj -o site/bin
