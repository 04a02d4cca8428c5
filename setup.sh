#!/usr/bin/env bash
# Installs what the program and its tests need from Debian's packages, then starts PostgreSQL (the
# stand-in for SQL Server) with the Sample database and its schema. Run it as root; it can run again.
set -euo pipefail
cd "$(dirname "$0")"
packages="mono-devel libmono-system-windows-forms4.0-cil xvfb xauth postgresql"
dpkg -s $packages >/dev/null 2>&1 || { apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q $packages; }
read -r version cluster port status _ < <(pg_lsclusters -h)
# A server that ended without cleaning up leaves its socket's lock behind, which stops the next start.
[ "$status" = online ] || { rm -f "/var/run/postgresql/.s.PGSQL.$port.lock"; pg_ctlcluster "$version" "$cluster" start; }
sql() { su postgres -c "PGOPTIONS='-c client_min_messages=warning' psql -v ON_ERROR_STOP=1 -qAt $*"; }
sql "-c \"ALTER USER postgres PASSWORD 'postgres'\""
[ "$(sql "-c \"SELECT 1 FROM pg_database WHERE datname = 'Sample'\"")" = 1 ] || sql "-c 'CREATE DATABASE \"Sample\"'"
sql -d Sample < src/Sample.sql
