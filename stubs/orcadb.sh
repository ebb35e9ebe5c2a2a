#!/usr/bin/env bash
# Starts Debian's PostgreSQL on this machine and loads orca.sql, the stand-in for the clinic's
# ORCA database (run as root).
set -e
cd "$(dirname "$0")"
read -r ver name _ < <(pg_lsclusters -h)
pg_ctlcluster "$ver" "$name" start 2>/dev/null || pg_ctlcluster "$ver" "$name" status >/dev/null
su postgres -c "psql -q -v ON_ERROR_STOP=1 -f -" < orca.sql
