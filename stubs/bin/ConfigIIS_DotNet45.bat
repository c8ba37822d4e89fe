#!/bin/sh
# Stand-in for the IIS feature install that IISTool's "Configure IIS" starts from its folder (IIS 7 with
# ASP.NET 4.5, Windows authentication and the IIS 6 metabase compatibility). It enters IIS and its W3SVC
# service in the registry (Mono's file registry, HKLM), writes the IIS stand-in's metabase
# (%WINDIR%\System32\InetSrv\MetaBase.xml) with the default web site, stopped until a site is configured,
# and puts the appcmd.exe stand-in beside it.
echo "$(date '+%Y-%m-%d %H:%M:%S') ConfigIIS_DotNet45.bat $*" >> "${STUB_BIN_LOG:-/tmp/stubs-bin.log}"
set -e
registry="${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine"
# values of one HKLM key (lower case, as Mono stores keys), int where numeric: key name=value...
values() {
  key="$registry/$1"; shift
  mkdir -p "$key"
  { echo '<values>'
    for v in "$@"; do
      case "${v#*=}" in *[!0-9]*) type=string ;; *) type=int ;; esac
      echo "<value name=\"${v%%=*}\" type=\"$type\">${v#*=}</value>"
    done
    echo '</values>'; } > "$key/values.xml"
}
values software/microsoft/inetstp MajorVersion=7 MinorVersion=5
values software/microsoft/inetstp/components ASPNET45=1 NetFxExtensibility45=1 Metabase=1 LegacyScripts=1 \
  WMICompatibility=1 WindowsAuthentication=1
values system/currentcontrolset/services/w3svc Start=2 ServiceName=W3SVC
inetsrv="$WINDIR/System32/InetSrv"
mkdir -p "$inetsrv" "$WINDIR/../inetpub/wwwroot"
cp "$(dirname "$0")/appcmd.exe" "$inetsrv/"
[ -f "$inetsrv/MetaBase.xml" ] || cat > "$inetsrv/MetaBase.xml" <<XML
<?xml version="1.0" encoding="utf-8"?>
<MetaBase>
  <IIsWebService Location="/LM/W3SVC" />
  <IIsWebServer Location="/LM/W3SVC/1" ServerComment="Default Web Site" ServerBindings=":80:" ServerState="4" />
  <IIsWebVirtualDir Location="/LM/W3SVC/1/ROOT" Path="$(cd "$WINDIR/../inetpub/wwwroot" && pwd)" AccessFlags="513" AccessSSLFlags="0" />
</MetaBase>
XML
