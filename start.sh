#!/usr/bin/env bash
# Builds SydeZa and its stand-ins, then starts it against the dongle stand-in on a socat pty
# (/dev/ttyUSB0) and the registry stand-in's tree, which names that port; Info's web link goes
# through xdg-open to the browser stand-in.
# Usage: bash start.sh [serial version type software]   (default: 12.34.56.78 1.2 0 4)
set -eu
cd "$(dirname "$0")"
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a -s "-screen 0 1024x768x24" bash "$0" "$@"; fi
dotnet build -v q -nologo src/SydeZa.vbproj >/dev/null
bash stubs/build.sh
far=$(mktemp -u /tmp/sydeza-dongle.XXXXXX)
socat pty,raw,echo=0,link=/dev/ttyUSB0 pty,raw,echo=0,link="$far" & socat=$!
dongle=
trap 'kill $socat $dongle 2>/dev/null' EXIT
while [ ! -e "$far" ] || [ ! -e /dev/ttyUSB0 ]; do sleep 0.1; done
[ $# -eq 4 ] || set -- 12.34.56.78 1.2 0 4
mono stubs/dongle/bin/Debug/net48/Dongle.exe "$far" "$@" & dongle=$!
MONO_IOMAP=all SYDEZA_REGISTRY="$PWD/stubs/registry/tree" LD_LIBRARY_PATH="$PWD/stubs/bin" \
  BROWSER="$PWD/stubs/browser/browser.sh" LD_PRELOAD="$PWD/stubs/bin/libmodemlines.so" mono src/bin/Debug/net48/SydeZa.exe
