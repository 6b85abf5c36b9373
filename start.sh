#!/bin/bash
# Starts MT2353: the local PostgreSQL when none answers at the INIT.xml setting, the printer stand-in
# when no printer is installed, a build when needed, then the program on this display (under
# xvfb-run where there is none).
set -e
cd "$(dirname "$0")"
bash scripts/db.sh
[ -n "$(lpstat -e 2>/dev/null)" ] || bash stubs/printer/start.sh || echo "no printer: preview and print will not work"
dotnet build src -nologo -v q
cd src/bin/Debug/net48
if [ -n "$DISPLAY" ]; then
  MONO_IOMAP=all exec mono MT2353.exe "$@"
else
  MONO_IOMAP=all exec xvfb-run -a -s "-screen 0 1280x1024x24" mono MT2353.exe "$@"
fi
