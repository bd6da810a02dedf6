#!/usr/bin/env bash
# Stand-in for the report printer (a device): starts cupsd with Debian's cups-pdf queue "PDF"
# as the default printer; each job lands as a PDF in the user's ~/PDF.
set -e
pgrep -x cupsd >/dev/null || cupsd
for i in $(seq 30); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 1; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF
echo "Printer ready: $(lpstat -d)"
