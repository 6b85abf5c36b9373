#!/bin/bash
# Installs what is missing (Debian packages), starts the local PostgreSQL and the printer stand-in,
# builds and runs the tests under Xvfb. The last line says "N passed, N failed".
set -e
cd "$(dirname "$0")"
PKGS="mono-complete xvfb xauth xdotool fonts-ipafont-gothic postgresql cups printer-driver-cups-pdf poppler-utils"
MISSING=$(for p in $PKGS; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
if [ -n "$MISSING" ]; then
  SUDO=; [ "$(id -u)" = 0 ] || SUDO=sudo
  $SUDO apt-get update -q
  DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y -q $MISSING
fi
bash scripts/db.sh
lpstat -v PDF >/dev/null 2>&1 || bash stubs/printer/start.sh
dotnet build tests/MT2353.Tests -nologo -v q
set +e
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test tests/MT2353.Tests --no-build -nologo 2>&1 | tee /tmp/mt2353-test.log
RC=${PIPESTATUS[0]}
SUMMARY=$(grep -E "(Passed|Failed)! +- +Failed:" /tmp/mt2353-test.log | tail -1)
echo "$(sed -E 's/.*Passed: +([0-9]+).*/\1/' <<<"$SUMMARY") passed, $(sed -E 's/.*Failed: +([0-9]+), Passed.*/\1/' <<<"$SUMMARY") failed"
exit $RC
