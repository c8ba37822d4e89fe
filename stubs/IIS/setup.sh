#!/bin/sh
# Makes the stand-in Windows folder that IISTool.exe and the IIS stand-in use: %WINDIR% (default
# /tmp/IISStandIn/Windows) with the .NET Framework 4 folder holding the aspnet_regiis.exe stand-in, entered as
# InstallRoot in the registry (Mono's file registry, HKLM). IIS itself is installed by IISTool's "Configure IIS"
# (stubs/bin/ConfigIIS_DotNet45.bat); "setup.sh iis" runs that install too. Idempotent.
set -e
: "${WINDIR:=/tmp/IISStandIn/Windows}"
export WINDIR
bin="$(cd "$(dirname "$0")/../bin" && pwd)"
framework="$WINDIR/Microsoft.NET/Framework"
mkdir -p "$framework/v4.0.30319"
cp "$bin/aspnet_regiis.exe" "$framework/v4.0.30319/"
framework="$(cd "$framework" && pwd)/"
key="${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine/software/microsoft/.netframework"
mkdir -p "$key"
printf '<values>\n<value name="InstallRoot" type="string">%s</value>\n</values>\n' "$framework" > "$key/values.xml"
[ "$1" != iis ] || "$bin/ConfigIIS_DotNet45.bat"
