#!/usr/bin/env bash
# Starts the stand-in PJL printers (PjlPrinter.exe, built from this folder into /tmp/pjlprinter/bin): a network printer on
# 127.0.0.1:9100 and the device of local port USB001 on 127.0.0.1:9101, which the native port stand-in
# (stubs/native/winiolibapi.c) reaches through /tmp/pjlprinter/usb-ports.conf. Idempotent; returns once both answer.
dir=$(cd "$(dirname "$0")" && pwd)
state=/tmp/pjlprinter
mkdir -p "$state"
echo "USB001 127.0.0.1 9101 MFG:VELROTRO;CMD:PJL,PCL,PCLXL;MDL:C332;CLS:PRINTER;DES:VELROTRO C332;" > "$state/usb-ports.conf"
exe="$state/bin/PjlPrinter.exe"
up() { (exec 3<>/dev/tcp/127.0.0.1/$1) 2>/dev/null; }
start() { # port model serial
  up "$1" && return 0
  nohup mono "$exe" "$1" "$2" "$3" >"$state/printer-$1.log" 2>&1 &
}
up 9100 && up 9101 || dotnet build "$dir/PjlPrinter.csproj" -o "$state/bin" >/dev/null || exit 1
start 9100 C332 NETSN0001
start 9101 C332 USBSN0001
for i in $(seq 1 30); do
  up 9100 && up 9101 && exit 0
  sleep 1
done
echo "PJL printers did not answer; see $state/printer-*.log" >&2
exit 1
