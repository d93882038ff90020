#!/bin/bash
# Runs Debian's xsp4 web server on Mono 6.8. Debian's xsp4 4.2 dies at start on Mono 6.8 because
# Mono.Security.Protocol.Tls is gone; this script builds a small shim of those types (TlsShim.cs)
# and a copy of xsp4.exe re-pointed at it (Repoint.cs), once, into stubs/xsp4/out/, then runs it
# with every argument given: xsp4.sh --address 127.0.0.1 --port 8080 --applications /:dir,...
set -e
here="$(cd "$(dirname "$0")" && pwd)"
out="$here/out"
cecil=/usr/lib/mono/gac/Mono.Cecil/0.11.0.0__0738eb9f132ed756/Mono.Cecil.dll
mkdir -p "$out"
exec 9> "$out/.build.lock"; flock 9
if [ ! -f "$out/xsp4.exe" ] || [ "$here/TlsShim.cs" -nt "$out/xsp4.exe" ]; then
  mcs -nologo -target:library -out:"$out/XspTlsShim.dll" "$here/TlsShim.cs"
  mcs -nologo -r:"$cecil" -out:"$out/Repoint.exe" "$here/Repoint.cs"
  cp /usr/lib/mono/4.5/Mono.WebServer2.dll "$out/"
  MONO_PATH="$(dirname "$cecil")" mono "$out/Repoint.exe" /usr/lib/mono/4.5/xsp4.exe "$out/xsp4.exe"
fi
# Mono's OleDb throws from Dispose; without this a finalized OleDbConnection ends the server.
[ -f "$out/xsp4.exe.config" ] || echo '<configuration><runtime><legacyUnhandledExceptionPolicy enabled="1"/></runtime></configuration>' > "$out/xsp4.exe.config"
flock -u 9; exec 9>&-
[ "${1:-}" = "--build" ] && exit 0
export MONO_PATH="$out${MONO_PATH:+:$MONO_PATH}"
# Each server compiles its pages in a temp folder of its own: servers of the same app side by side
# (the tests) would otherwise replace each other's compiled pages.
export TMPDIR="$(mktemp -d /tmp/xsp4.XXXXXX)"
exec mono "$out/xsp4.exe" "$@"
