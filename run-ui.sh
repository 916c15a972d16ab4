#!/usr/bin/env bash
# Builds and starts the console; where no display is set, under Xvfb (xvfb-run takes the first free
# display from :99 on).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build CabineTRACKHostUI/src/App.vbproj -nologo -v q
cd CabineTRACKHostUI/src/bin/Debug/net48
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then
  exec mono App.exe
else
  exec xvfb-run -a -s "-screen 0 1280x1024x24" mono App.exe
fi
