#!/bin/sh
# Starts the PSV server stand-in (PsvServer.exe, built beside this script) on http://127.0.0.1:8090/ with its data
# in /tmp/psvserver. Idempotent; returns once it answers "OK" to ?mode=test.
dir=$(cd "$(dirname "$0")" && pwd)
state=/tmp/psvserver
mkdir -p "$state"
exe="$dir/bin/Debug/net48/PsvServer.exe"
[ -f "$exe" ] || dotnet build "$dir/PsvServer.csproj" -o "$dir/bin/Debug/net48" >/dev/null || exit 1
up() { [ "$(curl -s 'http://127.0.0.1:8090/AgentData.aspx?mode=test')" = OK ]; }
up && exit 0
nohup mono "$exe" 8090 "$state" >"$state/server.log" 2>&1 &
for i in $(seq 1 30); do
  up && exit 0
  sleep 1
done
echo "PSV server stand-in did not answer; see $state/server.log" >&2
exit 1
