#!/bin/sh
# Starts the printer stand-in: Debian's snmpd on 127.0.0.1:161 with snmpd.conf beside this script.
# Idempotent; run as root (port 161). Returns once the agent answers.
dir=$(cd "$(dirname "$0")" && pwd)
state=/var/tmp/printerfleet-snmpd
probe() { snmpget -v2c -c public -t 1 -r 0 -Oqv 127.0.0.1 1.3.6.1.2.1.1.5.0 2>/dev/null; }

[ "$(probe)" = '"LP-100"' ] && exit 0
mkdir -p "$state"
# Another snmpd (the system's, or ours from an older run) would hold the port: stop it.
if [ -f "$state/snmpd.pid" ]; then kill "$(cat "$state/snmpd.pid")" 2>/dev/null; fi
service snmpd stop >/dev/null 2>&1 || true
if [ -f /run/snmpd.pid ]; then kill "$(cat /run/snmpd.pid)" 2>/dev/null; fi
sleep 1
SNMP_PERSISTENT_DIR="$state" /usr/sbin/snmpd -C -c "$dir/snmpd.conf" -p "$state/snmpd.pid" -Lf "$state/snmpd.log" -m "" -I -hr_device,-hr_print
for i in $(seq 1 30); do
    [ "$(probe)" = '"LP-100"' ] && exit 0
    sleep 1
done
echo "snmpd did not answer; see $state/snmpd.log" >&2
exit 1
