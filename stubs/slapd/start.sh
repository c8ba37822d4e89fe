#!/usr/bin/env bash
# Starts the stand-in for 012_CyviTor's Active Directory: Debian's slapd on ldap://127.0.0.1:3389
# (base dc=example,dc=com, users from users.ldif). Idempotent; returns once ldapsearch answers.
set -e
DIR="$(cd "$(dirname "$0")" && pwd)"
DATA=/var/tmp/slapd-012
URL=ldap://127.0.0.1:3389
ask() { ldapsearch -x -H "$URL" -b dc=example,dc=com -s base dn >/dev/null 2>&1; }
wait_answer() { for i in $(seq 1 100); do ask && return 0; sleep 0.2; done; echo "slapd did not answer on $URL" >&2; return 1; }
if [ -f "$DATA/slapd.pid" ] && kill -0 "$(cat "$DATA/slapd.pid")" 2>/dev/null; then wait_answer; exit; fi
rm -rf "$DATA" && mkdir -p "$DATA/db"
sed -e "s|@DIR@|$DIR|g" -e "s|@DATA@|$DATA|g" "$DIR/slapd.conf" > "$DATA/slapd.conf"
slapadd -q -f "$DATA/slapd.conf" -l "$DIR/users.ldif"
slapd -f "$DATA/slapd.conf" -h "$URL/"
wait_answer
