#!/usr/bin/env bash
# Builds, makes the cable (a socat pty pair: one end linked as Com8 in the folder ArduinoTest runs
# in, the other for the board), starts ArduinoTest on it and runs the board's stand-in in the
# foreground, where typed lines drive its inputs. When the board ends, the cable is taken down;
# the script ends when ArduinoTest's window is closed.
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p stubs/bin
gcc -shared -fPIC -O2 -Wall -o stubs/bin/modemlines.so stubs/modemlines.c -ldl
dotnet build
export LD_PRELOAD="$PWD/stubs/bin/modemlines.so"
program=002_ArduinoTest/src/bin/Debug/net48
rm -f "$program/Com8" stubs/bin/board
socat pty,raw,echo=0,link="$program/Com8" pty,raw,echo=0,link=stubs/bin/board &
cable=$!
trap 'kill $cable 2>/dev/null || true' EXIT
while [ ! -e "$program/Com8" ] || [ ! -e stubs/bin/board ]; do sleep 0.1; done
(cd "$program" && mono ArduinoTest.exe) &
mono stubs/ArduinoBoard/bin/Debug/net48/ArduinoBoard.exe stubs/bin/board
kill $cable
wait
