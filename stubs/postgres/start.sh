#!/usr/bin/env bash
# Starts Debian's PostgreSQL cluster (the database of 001/015, PsvDatabase through Npgsql) and makes the role and
# database that the DbConnectionString setting's default names (psvagent / psvagent on 127.0.0.1:5432).
# Idempotent; run as root; returns once the database answers.
ver=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_ctlcluster "$ver" main start >/dev/null 2>&1 || service postgresql start >/dev/null 2>&1 || true
for i in $(seq 1 30); do
  su postgres -c "psql -qtAc 'select 1'" >/dev/null 2>&1 && break
  sleep 1
done
su postgres -c "psql -qtAc \"select 1 from pg_roles where rolname='psvagent'\"" | grep -q 1 ||
  su postgres -c "psql -qc \"create role psvagent login password 'psvagent'\""
su postgres -c "psql -qtAc \"select 1 from pg_database where datname='psvagent'\"" | grep -q 1 ||
  su postgres -c "createdb -O psvagent psvagent"
for i in $(seq 1 30); do
  PGPASSWORD=psvagent psql -h 127.0.0.1 -U psvagent -d psvagent -qtAc 'select 1' >/dev/null 2>&1 && exit 0
  sleep 1
done
echo "PostgreSQL did not answer" >&2
exit 1
