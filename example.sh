#!/usr/bin/env bash
# Runs the serial library's example against the probe stand-in: a socat pseudo-terminal pair in
# a scratch folder, its near end linked as COM8 there. Settings for the probe stand-in may follow.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
[ -f "$root/002_CFSerialClassSerialIO/example/bin/Release/net48/Example.exe" ] || bash "$root/build.sh"
cd "$(mktemp -d)"
socat pty,raw,echo=0,link=COM8 pty,raw,echo=0,link=PROBE & socat_pid=$!
trap 'kill ${probe_pid:-} $socat_pid 2>/dev/null' EXIT
while [ ! -e PROBE ]; do sleep 0.1; done
mono "$root/stubs/probe/bin/Release/net48/Probe.exe" port=PROBE readings="$root/stubs/probe/readings.txt" "$@" > /dev/null & probe_pid=$!
LD_LIBRARY_PATH="$root/stubs/coredll" mono "$root/002_CFSerialClassSerialIO/example/bin/Release/net48/Example.exe" 8
