#!/bin/bash
# Starts the program on this machine: the SQL Server stand-in (127.0.0.1:1433, data in run/sqldata),
# a local SMTP server (127.0.0.1:2525, mails printed to run/smtp.log) and the web programs under
# xsp4 on 127.0.0.1:8080 (001 at /, 006 at /Admin, 002's Report Center at /ReportCenter,
# 005 at /AOEOWebService, 010 at /AOArchiveRestoreAPI). Build first (test.sh or dotnet build).
# Stop with: ./start.sh stop
set -e
cd "$(dirname "$0")"
root="$(pwd)"
mkdir -p run
if [ "${1:-}" = "stop" ]; then
  for f in run/*.pid; do [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null || true; rm -f "$f"; done
  exit 0
fi
source ./stubs/env.sh
port="${PORT:-8080}"
sqlport="${SQLPORT:-1433}"
nohup bash stubs/sqlserver/sqlserver.sh --port "$sqlport" --data run/sqldata > run/sqlserver.log 2>&1 &
echo $! > run/sqlserver.pid
for i in $(seq 1 120); do grep -q "listening on" run/sqlserver.log 2>/dev/null && break; sleep 1; done
nohup python3 -u -m smtpd -n -c DebuggingServer 127.0.0.1:2525 > run/smtp.log 2>&1 &
echo $! > run/smtp.pid
apps=""
add() { [ -d "$2/bin" ] && apps="${apps:+$apps,}$1:$root/$2" || true; }
add / 001_ArchiOffice/src
add /Admin 006_ArchiOfficeAdmin/src
add /ReportCenter 002_LorleNia/src
add /AOEOWebService 005_AOEOWebService/src
add /AOEOHost stubs/aoeohost
# 010 finds the schema script at <site>\Admin\Database_SQLScripts, two folders above itself.
mkdir -p run/site/Web
ln -sfn "$root/006_ArchiOfficeAdmin/src" run/site/Admin
ln -sfn "$root/010_AOArchiveRestoreAPI/src" run/site/Web/AOArchiveRestoreAPI
add /AOArchiveRestoreAPI run/site/Web/AOArchiveRestoreAPI
nohup bash stubs/xsp4/xsp4.sh --address 127.0.0.1 --port "$port" --nonstop \
  --pidfile "$root/run/xsp4.pid" --applications "$apps" > run/xsp4.log 2>&1 &
for i in $(seq 1 60); do grep -q "Listening on port" run/xsp4.log 2>/dev/null && break; sleep 1; done
echo "serving $apps on http://127.0.0.1:$port/"
