#!/usr/bin/env bash
# Builds and starts ArduinoTest under Mono, in the folder it is built to.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build 002_ArduinoTest/src/ArduinoTest.vbproj
cd 002_ArduinoTest/src/bin/Debug/net48
mono ArduinoTest.exe
