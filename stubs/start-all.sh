#!/usr/bin/env bash
# Builds the native Windows-DLL stand-in and starts every local stand-in server (stubs/*/start.sh).
set -e
cd "$(dirname "$0")"
shopt -s nullglob
native=(native/*.c)
if [ ${#native[@]} -gt 0 ]; then bash native/build.sh; fi
for s in */start.sh; do
  echo "== starting ${s%/start.sh}"
  bash "$s"
done
