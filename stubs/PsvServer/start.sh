#!/usr/bin/env bash
# Starts the PSV server stand-in (PsvServer.exe, built from this folder into /tmp/psvserver/bin) on http://127.0.0.1:8090/ with its data
# in /tmp/psvserver. Idempotent; returns once it answers "OK" to ?mode=test.
dir=$(cd "$(dirname "$0")" && pwd)
state=/tmp/psvserver
mkdir -p "$state"
exe="$state/bin/PsvServer.exe"
up() { [ "$(curl -s 'http://127.0.0.1:8090/AgentData.aspx?mode=test')" = OK ]; }
up && exit 0
dotnet build "$dir/PsvServer.csproj" -o "$state/bin" >/dev/null || exit 1
nohup mono "$exe" 8090 "$state" >"$state/server.log" 2>&1 &
for i in $(seq 1 30); do
  up && exit 0
  sleep 1
done
echo "PSV server stand-in did not answer; see $state/server.log" >&2
exit 1
