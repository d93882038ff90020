#!/bin/sh
# Builds the licence-library stand-in under the three names the code loads
# (BQTimeLock2015.dll, BQTimeLock2015x64.dll, BQTimeLock2015Netx64.dll) into stubs/native-out/.
# Mono finds them with LD_LIBRARY_PATH containing that folder (stubs/env.sh sets it).
set -e
cd "$(dirname "$0")"
out=../native-out
mkdir -p "$out"
[ -f "$out/.gitignore" ] || echo '*' > "$out/.gitignore"
for name in BQTimeLock2015 BQTimeLock2015x64 BQTimeLock2015Netx64; do
    gcc -shared -fPIC -O2 -Wall -o "$out/lib$name.so" bqtimelock.c
done
