#!/usr/bin/env bash
# Starts the stand-ins in the background for a local run: the SQL Server stand-in on
# 127.0.0.1:1433 (data in ${SQL_DATA:-/tmp/dental-sqldata}) and the order-service stand-in on
# http://127.0.0.1:8080/BradeRixService.asmx. Stop them with: bash stubs/stop.sh
# SydeDex's 检查更新 (FrmPrint.ImportExport.cs IsUpdate) asks the update server named in its code: /etc/hosts
# points that name at this machine, the stand-in takes the login written there, and its PrintDb
# gets the tb_xm of Drarolio.sql.
set -euo pipefail
cd "$(dirname "$0")/.."
grep -q '[[:space:]]server03\.example\b' /etc/hosts || echo '127.0.0.1 server03.example' >> /etc/hosts ||
  echo "could not add server03.example to /etc/hosts" >&2
printdb() {
  { echo "if object_id('tb_xm') is not null drop table tb_xm"; echo GO
    grep -E "^(create table|insert into) tb_xm " 001_lanteNia/src/Drarolio.sql; } |
    mono stubs/osql/bin/Release/net48/osql.exe -U sa -P 123 -S 127.0.0.1,1433 -d PrintDb > /dev/null
}
mkdir -p "${SQL_DATA:-/tmp/dental-sqldata}"
if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
  nohup dotnet stubs/SqlServer/bin/Release/net10.0/SqlServer.dll --port 1433 \
    --data "${SQL_DATA:-/tmp/dental-sqldata}" --login sa:123 --login '<user>:<password>' \
    > /tmp/dental-sqlserver.log 2>&1 &
  echo $! > /tmp/dental-sqlserver.pid
fi
if ! (exec 3<>/dev/tcp/127.0.0.1/8080) 2>/dev/null; then
  nohup mono stubs/BradeRixService/bin/Release/net48/BradeRixService.exe \
    http://127.0.0.1:8080/BradeRixService.asmx > /tmp/dental-service.log 2>&1 &
  echo $! > /tmp/dental-service.pid
fi
for i in $(seq 50); do
  (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null && (exec 3<>/dev/tcp/127.0.0.1/8080) 2>/dev/null && printdb && exit 0
  sleep 0.2
done
echo "stand-ins did not start; see /tmp/dental-*.log" >&2; exit 1
