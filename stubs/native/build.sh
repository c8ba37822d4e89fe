#!/usr/bin/env bash
# Builds the one native stand-in library for the Windows DLLs the code P/Invokes (see stubs/native/*.c).
set -e
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -o libwinstub.so *.c
