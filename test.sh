#!/usr/bin/env bash
# Builds every project and the modem-line shim, then runs every test under Mono with the shim.
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p stubs/bin
gcc -shared -fPIC -O2 -Wall -o stubs/bin/modemlines.so stubs/modemlines.c -ldl
dotnet build
LD_PRELOAD="$PWD/stubs/bin/modemlines.so" xvfb-run -a dotnet test --no-build
