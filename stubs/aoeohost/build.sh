#!/bin/sh
# Builds the online host sign-in stand-in (AOEOHost.vb) into stubs/aoeohost/bin/ when it is missing
# or older than its sources; xsp4 serves this folder at /AOEOHost (AOEOHost.asmx).
set -e
cd "$(dirname "$0")"
if [ ! -f bin/AOEOHost.dll ] || [ -n "$(find . ../../003_EvvaNex/src -maxdepth 1 \( -name '*.vb' -o -name '*.vbproj' \) -newer bin/AOEOHost.dll | head -1)" ]; then
  flock .build.lock dotnet build -nologo -v q AOEOHost.vbproj > obj.build.log 2>&1 || { cat obj.build.log >&2; exit 1; }
fi
