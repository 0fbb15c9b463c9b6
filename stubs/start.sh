#!/bin/bash
# Starts the stand-ins in the background unless they already listen: SQL Server (stubs/sqlserver,
# 127.0.0.1:1433) and the delivery platforms (stubs/platforms, 127.0.0.1:443/80/8889, after
# stubs/setup.sh has made their certificates and host names) and the NFe service (stubs/nfe,
# 127.0.0.1:9090). Logs go to $TMPDIR or /tmp.
cd "$(dirname "$0")/.."
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
log=${TMPDIR:-/tmp}
if ! listening 1433; then
  dotnet build stubs/sqlserver -nologo -v q >/dev/null || exit 1
  nohup dotnet stubs/sqlserver/bin/Debug/net10.0/SqlServerStandIn.dll > "$log/sqlserver-standin.log" 2>&1 &
fi
bash stubs/setup.sh >/dev/null || exit 1
if ! listening 443; then
  dotnet build stubs/platforms -nologo -v q >/dev/null || exit 1
  nohup dotnet stubs/platforms/bin/Debug/net10.0/PlatformStandIns.dll > "$log/platforms-standin.log" 2>&1 &
fi
if ! listening 9090; then
  dotnet build stubs/nfe -nologo -v q >/dev/null || exit 1
  nohup dotnet stubs/nfe/bin/Debug/net10.0/NFeStandIn.dll > "$log/nfe-standin.log" 2>&1 &
fi
for i in $(seq 90); do listening 1433 && listening 443 && listening 9090 && exit 0; sleep 1; done
echo "stand-ins did not start: see $log/*-standin.log" >&2; exit 1
