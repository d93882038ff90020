#!/usr/bin/env bash
# Stand-in for Microsoft SQL Server for this project's tests and start: builds (once) and runs a
# small TDS server on 127.0.0.1 that hands T-SQL on to SQLite, one file per database.
#   bash stubs/sqlserver/sqlserver.sh [--port 1433] [--data ./run/sqldata]
#   bash stubs/sqlserver/sqlserver.sh [--data DIR] --load DBNAME FILE.sql
set -e
here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
dll="$here/bin/SqlServerStandIn.dll"
newest=$(find "$here" -maxdepth 1 \( -name '*.cs' -o -name '*.csproj' \) -newer "$dll" 2>/dev/null | head -1)
if [ ! -f "$dll" ] || [ -n "$newest" ]; then
  ( cd "$here" && flock "$here/.build.lock" dotnet build -c Release -o "$here/bin" -nologo -v q SqlServerStandIn.csproj >"$here/obj.build.log" 2>&1 ) \
    || { cat "$here/obj.build.log" >&2; exit 1; }
fi
exec dotnet "$dll" "$@"
