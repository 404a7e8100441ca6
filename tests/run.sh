#!/usr/bin/env bash
# Builds SydeZa, its stand-ins and the tests, runs the tests under Mono (in Xvfb where no
# display is set) and ends with the line "N passed, N failed".
set -eu
cd "$(dirname "$0")/.."
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a -s "-screen 0 1024x768x24" bash "$0" "$@"; fi
bash stubs/build.sh
dotnet build -v q -nologo tests/SydeZa.Tests.vbproj >/dev/null
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
status=0
MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/stubs/bin" LD_PRELOAD="$PWD/stubs/bin/libmodemlines.so" \
  timeout 600 mono "$runner" tests/bin/Debug/net48/SydeZa.Tests.dll -noshadow -parallel none -noappdomain \
  | tee /tmp/sydeza-tests.log || status=$?
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' /tmp/sydeza-tests.log |
  { read -r total errors failed; echo "$((total - failed)) passed, $((failed + errors)) failed"; }
exit $status
