#!/bin/bash
# Printer stand-in (the printer is a device): Debian's CUPS with printer-driver-cups-pdf. Starts
# cupsd when it is not running and adds a print queue named PDF that writes each job as a PDF file
# into $CUPS_PDF_OUT (default /tmp/cups-pdf). Run as root.
set -e
OUT=${CUPS_PDF_OUT:-/tmp/cups-pdf}
mkdir -p "$OUT" && chmod 1777 "$OUT"
sed -i -E "s:^#?Out .*:Out $OUT:; s:^#?AnonDirName .*:AnonDirName $OUT:" /etc/cups/cups-pdf.conf
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
  cupsd
  for i in $(seq 50); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.2; done
fi
if ! lpstat -v PDF >/dev/null 2>&1; then
  lpadmin -p PDF -E -v cups-pdf:/ -m "$(lpinfo -m | grep -i 'cups-pdf' | head -1 | cut -d' ' -f1)"
fi
lpadmin -d PDF
