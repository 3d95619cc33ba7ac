#!/usr/bin/env bash
# Starts PCLink with the meter stand-in on /dev/ttyUSB0 (./start.sh), or the stand-in alone
# (./start.sh meter), so that Refresh can find it from a PCLink that is already open.
set -e
cd "$(dirname "$0")"
dotnet build -v q -nologo stubs/Meter >/dev/null
gcc -shared -fPIC -o stubs/ptyserial.so stubs/ptyserial.c -ldl
meter() { exec socat PTY,link=/dev/ttyUSB0,raw,echo=0 EXEC:"mono stubs/Meter/bin/Debug/net48/Meter.exe stubs/meter.txt"; }
if [ "$1" = meter ]; then meter; exit; fi
dotnet build -v q -nologo src >/dev/null
meter & sleep 1
LD_PRELOAD=$PWD/stubs/ptyserial.so mono src/bin/Debug/net48/PCLink.exe || true
kill $! 2>/dev/null || true
