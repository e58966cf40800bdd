#!/usr/bin/env bash
# Builds InPort, the serial library and its example, the stand-ins in stubs/ and the tests.
set -euo pipefail
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -o stubs/coredll/libcoredll.so stubs/coredll/coredll.c -lpthread
ln -sf libcoredll.so stubs/coredll/libCoredll.so
gcc -shared -fPIC -O2 -o stubs/monoserial/libptyshim.so stubs/monoserial/ptyshim.c -ldl
dotnet build InPort.slnx -c Release -nologo -v q -clp:ErrorsOnly
