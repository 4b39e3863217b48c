#!/usr/bin/env bash
# Sets up what stands in for the Oracle server and the Windows desktop on this machine: installs
# what is missing (mono-complete, xvfb, postgresql-15-orafce), starts PostgreSQL, makes the role
# sk0722 and the given databases (default: sk0722), makes each answer Oracle SQL (pg_compat.sql)
# and loads src/schema.sql into a database that has no tables yet.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v Xvfb >/dev/null || need+=(xvfb)
[ -f /usr/share/postgresql/15/extension/orafce.control ] || need+=(postgresql-15-orafce)
if [ ${#need[@]} -gt 0 ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi
pg_ctlcluster 15 main start >/dev/null 2>&1 || pg_ctlcluster 15 main status >/dev/null
export PGOPTIONS=--client-min-messages=warning
su postgres -c "psql -qtAc \"SELECT 1 FROM pg_roles WHERE rolname = 'sk0722'\"" | grep -q 1 ||
    su postgres -c "psql -qc \"CREATE ROLE sk0722 LOGIN PASSWORD 'sk0722'\""
for db in "${@:-sk0722}"; do
    su postgres -c "psql -qtAc \"SELECT 1 FROM pg_database WHERE datname = '$db'\"" | grep -q 1 ||
        su postgres -c "createdb -O sk0722 $db"
    su postgres -c "psql -q -v ON_ERROR_STOP=1 -d $db -f '$here/pg_compat.sql'"
    if [ -z "$(PGPASSWORD=sk0722 psql -h localhost -U sk0722 -d "$db" -qtAc "SELECT to_regclass('syohn')")" ]; then
        PGPASSWORD=sk0722 psql -h localhost -U sk0722 -d "$db" -q -v ON_ERROR_STOP=1 -f "$here/../src/schema.sql"
    fi
done
