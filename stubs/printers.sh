#!/usr/bin/env bash
# Stand-in for the label printer, a device: CUPS from Debian's packages (cups-daemon, cups-client)
# with two queues, LabelPrinter and OfficePrinter, whose jobs a small backend appends to the files
# /tmp/printer-stand-in/<queue>.prn. Mono's System.Drawing.Printing lists the queues as installed
# printers. Run as root.
set -eu
out=/tmp/printer-stand-in
mkdir -p "$out"
cat > /usr/lib/cups/backend/stand-in <<'BACKEND'
#!/bin/sh
# CUPS backend of the printer stand-in: appends the job to the file that the device URI names.
[ $# -ge 5 ] || exit 0
cat "${6:--}" >> "${DEVICE_URI#stand-in:}"
BACKEND
chmod 0700 /usr/lib/cups/backend/stand-in
if ! lpstat -r 2>/dev/null | grep -q "scheduler is running"; then
  cupsd
  for _ in $(seq 50); do lpstat -r 2>/dev/null | grep -q "scheduler is running" && break; sleep 0.2; done
fi
for queue in LabelPrinter OfficePrinter; do
  lpadmin -p "$queue" -E -v "stand-in:$out/$queue.prn"
done
lpstat -v
