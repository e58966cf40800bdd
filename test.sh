#!/usr/bin/env bash
# Builds everything, then runs all the tests under Xvfb with the stand-ins' native parts.
set -euo pipefail
cd "$(dirname "$0")"
bash build.sh
root=$(pwd)
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
cd tests/bin/Release/net48
xvfb-run -a env LD_LIBRARY_PATH="$root/stubs/coredll" LD_PRELOAD="$root/stubs/monoserial/libptyshim.so" \
  mono "$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" InPort.Tests.dll
