#!/usr/bin/env bash
# Starts the SMB share stand-in for 004_My (DocNet.Sender.TesteUncConexao): Debian's smbd on
# 127.0.0.1:445 with the share \\127.0.0.1\docnet and the user docnet / docnet (smb.conf beside
# this file). Idempotent; returns once the port answers. Needs root and the samba package.
set -e
conf="$(cd "$(dirname "$0")" && pwd)/smb.conf"
base=/var/tmp/stub-samba
if (exec 3<>/dev/tcp/127.0.0.1/445) 2>/dev/null; then exit 0; fi
mkdir -p $base/private $base/lock $base/state $base/cache $base/run $base/ncalrpc $base/docnet
id docnet >/dev/null 2>&1 || useradd -M -s /usr/sbin/nologin docnet
chown docnet $base/docnet
printf 'docnet\ndocnet\n' | smbpasswd -c "$conf" -s -a docnet >/dev/null
smbd -D -s "$conf"
for i in $(seq 1 50); do
  if (exec 3<>/dev/tcp/127.0.0.1/445) 2>/dev/null; then exit 0; fi
  sleep 0.2
done
echo "smbd did not answer on 127.0.0.1:445" >&2
exit 1
