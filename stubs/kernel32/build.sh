#!/bin/sh
# Builds the kernel32 INI stand-in as stubs/native-out/libkernel32.so (Mono loads it for
# Lib "kernel32" when LD_LIBRARY_PATH contains that folder; stubs/env.sh sets it).
set -e
cd "$(dirname "$0")"
out=../native-out
mkdir -p "$out"
[ -f "$out/.gitignore" ] || echo '*' > "$out/.gitignore"
gcc -shared -fPIC -O2 -Wall -o "$out/libkernel32.so" profile.c
