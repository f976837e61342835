#!/usr/bin/env bash
# Stand-in for the default printer: Debian's CUPS with its PDF printer. The Excel page setup reads the
# paper sizes of the default printer (Mono's PrinterSettings asks CUPS), and this machine has none.
# Installs cups and printer-driver-cups-pdf when missing, starts cupsd when it is not running, and adds
# the PDF printer as the default when none is set. Run as root, before the tests or the start.
set -uo pipefail
need=()
for p in cups printer-driver-cups-pdf; do
  dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null || exit 1
fi
if lpstat -r | grep -q "not running"; then
  cupsd || exit 1
  for _ in $(seq 50); do lpstat -r | grep -q "not running" || break; sleep 0.1; done
fi
if ! lpstat -d | grep -q "destination:"; then
  lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd -E && lpoptions -d PDF >/dev/null || exit 1
fi
lpstat -d
