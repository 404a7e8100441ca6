#!/usr/bin/env bash
# Builds the stand-ins of stubs/: the dongle (Dongle.exe) and, into stubs/bin, the registry
# (libadvapi32.so) and the modem lines of the pty (libmodemlines.so).
set -eu
cd "$(dirname "$0")"
dotnet build -v q -nologo dongle/Dongle.vbproj >/dev/null
mkdir -p bin
gcc -shared -fPIC -O2 -o bin/libadvapi32.so registry/advapi32.c
gcc -shared -fPIC -O2 -o bin/libmodemlines.so pty/modemlines.c -ldl
