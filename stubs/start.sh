#!/usr/bin/env bash
# Starts TELSAVIA (or, with "monitor", TELSAVIAMonitor as TELSAVIA starts it) against the stand-ins:
# the SQL Server stand-in with bin/Data.xml (copied from stubs/SqlServerStandIn/Data.xml at the first
# start, and kept with what TELSAVIA writes) on a free local port, and the keypad
# stand-in behind the serial port /dev/ttyS_COM1. TELSAVIA gets that database's connection string,
# user 7 and school 1. Lines typed here are entered on the keypad. Ctrl+C stops everything.
# Needs a build (dotnet build TELSAVIA.sln), root (for /dev/ttyS_COM1) and an X display.
set -eu
cd "$(dirname "$0")/.."
export LC_ALL=C.UTF-8 MONO_IOMAP=all
trap 'kill $(jobs -p) 2>/dev/null' EXIT
gcc -shared -fPIC -o bin/ptyioctl.so stubs/Keypad/ptyioctl.c -ldl
log=$(mktemp)
[ -e bin/Data.xml ] || cp stubs/SqlServerStandIn/Data.xml bin/Data.xml
mono bin/SqlServerStandIn.exe 0 bin/Data.xml > "$log" &
until grep -q listening "$log"; do sleep 0.2; done
port=$(sed -n 's/.*127\.0\.0\.1,//p' "$log" | head -1)
echo "SQL Server stand-in on 127.0.0.1,$port (its calls: $log)"
rm -f /dev/ttyS_COM1 /tmp/telsavia-keypad
socat pty,raw,echo=0,link=/dev/ttyS_COM1 pty,raw,echo=0,link=/tmp/telsavia-keypad &
until [ -e /dev/ttyS_COM1 ] && [ -e /tmp/telsavia-keypad ]; do sleep 0.2; done
export LD_PRELOAD="$PWD/bin/ptyioctl.so"
if [ "${1:-}" = monitor ]; then
  # The port and the launch key, as TELSAVIA's Monitor Codes passes them.
  mono bin/TELSAVIAMonitor.exe /dev/ttyS_COM1 $'\u0096\u00dd\u009b\u0099\u00b4\u00c9\u009a\u00ab\u00b2\u00b2' &
else
  mono bin/TELSAVIA.exe "Data Source=127.0.0.1,$port;User ID=telsavia;Password=telsavia;Encrypt=False" 7 1 &
fi
LD_PRELOAD= mono bin/Keypad.exe /tmp/telsavia-keypad
