#!/usr/bin/env bash
# The envelope preview asks the system for a printer: starts CUPS (if it isn't running) with a
# PDF printer (cups-pdf, writing to ~/PDF) as the default destination.
set -euo pipefail
SUDO=""; [ "$(id -u)" = 0 ] || SUDO="sudo"
LC_ALL=C lpstat -r 2>/dev/null | grep -q "scheduler is running" || { $SUDO cupsd; sleep 2; }
lpstat -p PDF >/dev/null 2>&1 || $SUDO lpadmin -p PDF -v cups-pdf:/ -E -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null
$SUDO lpadmin -d PDF
