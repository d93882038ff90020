#!/usr/bin/env bash
# Stand-in for Microsoft SQL Server for this project's tests and start: builds (once) and runs a
# small TDS server on 127.0.0.1 that hands T-SQL on to SQLite, one file per database.
#   bash stubs/sqlserver/sqlserver.sh [--port 1433] [--data ./run/sqldata]
#   bash stubs/sqlserver/sqlserver.sh [--data DIR] --load DBNAME FILE.sql
set -e
here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
dll="$here/bin/SqlServerStandIn.dll"
stale() { [ ! -f "$dll" ] || [ -n "$(find "$here" -maxdepth 1 \( -name '*.cs' -o -name '*.csproj' \) -newer "$dll" 2>/dev/null | head -1)" ]; }
if stale; then
  # build under the lock into obj/stage, then rename the new files into bin/ (servers already
  # running keep the files they opened)
  exec 9>"$here/.build.lock"; flock 9
  if stale; then
    ( cd "$here" && dotnet build -c Release -o "$here/obj/stage" -nologo -v q SqlServerStandIn.csproj >"$here/obj.build.log" 2>&1 ) \
      || { cat "$here/obj.build.log" >&2; exit 1; }
    ( cd "$here/obj/stage" && find . -type f | while read -r f; do
        mkdir -p "$here/bin/$(dirname "$f")"
        cmp -s "$f" "$here/bin/$f" || { cp "$f" "$here/bin/$f.new" && mv -f "$here/bin/$f.new" "$here/bin/$f"; }
      done )
    touch "$dll"
  fi
  exec 9>&-
fi
exec dotnet "$dll" "$@"
