#!/usr/bin/env bash
# Starts InPort as on the handheld: working directory /, the database "/Storage Card/DB_Inport2.sdf"
# (made from DB_Inport2.sql where there is none) and the probe stand-in on the far end of a socat
# pseudo-terminal pair whose near end is /COM8. Needs a display: a desktop, or DISPLAY set to an
# Xvfb. Settings for the probe stand-in may follow, e.g. bash start.sh probe=4321 readings=my.txt
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
[ -f "$root/001_InPort/src/bin/Release/net48/InPort.exe" ] || bash "$root/build.sh"
mkdir -p "/Storage Card"
[ -f "/Storage Card/DB_Inport2.sdf" ] || sqlite3 "/Storage Card/DB_Inport2.sdf" < "$root/001_InPort/src/DB_Inport2.sql"
rm -f /COM8 /PROBE
socat pty,raw,echo=0,link=/COM8 pty,raw,echo=0,link=/PROBE & socat_pid=$!
trap 'kill ${probe_pid:-} $socat_pid 2>/dev/null' EXIT
while [ ! -e /PROBE ]; do sleep 0.1; done
mono "$root/stubs/probe/bin/Release/net48/Probe.exe" port=/PROBE readings="$root/stubs/probe/readings.txt" "$@" & probe_pid=$!
cd /
MONO_IOMAP=all LD_LIBRARY_PATH="$root/stubs/coredll" LD_PRELOAD="$root/stubs/monoserial/libptyshim.so" \
  mono "$root/stubs/monoserial/bin/Release/net48/InPortLauncher.exe" "$root/001_InPort/src/bin/Release/net48/InPort.exe"
