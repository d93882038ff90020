#!/bin/bash
# Builds every part and its stand-ins, runs every test project, prints "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
source ./stubs/env.sh
dotnet build ArchiOffice.sln -v q -nologo || exit 1
# Build the servers' stand-ins once, before the test projects start them side by side.
bash stubs/xsp4/xsp4.sh --build || exit 1
bash stubs/sqlserver/sqlserver.sh --data "$(mktemp -d)" --load warmup /dev/null >/dev/null || exit 1
log=$(mktemp)
dotnet test ArchiOffice.sln --no-build -v q -nologo 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
awk '/(Passed|Failed)! +- Failed: +[0-9]+, Passed: +[0-9]+, Skipped: +[0-9]+/ {
       match($0, /Failed: +[0-9]+/); f += substr($0, RSTART+7, RLENGTH-7) + 0
       match($0, /Passed: +[0-9]+/); p += substr($0, RSTART+7, RLENGTH-7) + 0
       match($0, /Skipped: +[0-9]+/); s += substr($0, RSTART+8, RLENGTH-8) + 0 }
     END { printf "%d passed, %d failed, %d skipped\n", p, f, s }' "$log"
rm -f "$log"
exit $rc
