#!/bin/sh
# Stand-in for the .bat beside IISTool.exe that makes a .NET 4 application pool (arguments: pool name, virtual
# directory) for a new virtual directory: enters the pool in the IIS stand-in's metabase and assigns it there.
echo "$(date '+%Y-%m-%d %H:%M:%S') CreateAppPool_DotNet40.bat $*" >> "${STUB_BIN_LOG:-/tmp/stubs-bin.log}"
metabase="$WINDIR/System32/InetSrv/MetaBase.xml"
grep -q "Location=\"/LM/W3SVC/AppPools/$1\"" "$metabase" ||
  sed -i "s|</MetaBase>|  <IIsApplicationPool Location=\"/LM/W3SVC/AppPools/$1\" ManagedRuntimeVersion=\"v4.0\" />\n&|" "$metabase"
sed -i "/Location=\"\/LM\/W3SVC\/[^\/\"]*\/ROOT\/$2\"/Is|Location=\"[^\"]*\"|& AppPoolId=\"$1\"|" "$metabase"
