#!/usr/bin/env bash
# Stand-in for a printer (a device, which is not rebuilt): starts CUPS and makes the default
# queue "YourDir" on the Generic PostScript driver with a file device, so a printed job lands
# as a PostScript file, by default /tmp/YourDir-printed.ps (the first argument names another).
# Run it as root before the program starts: the program reads the printers when it starts.
set -e
out=${1:-/tmp/YourDir-printed.ps}
conf=/etc/cups/cups-files.conf
grep -q '^FileDevice Yes' "$conf" || echo 'FileDevice Yes' >> "$conf"
pkill -x cupsd && sleep 1 || true
cupsd
until lpstat -r 2>/dev/null | grep -q 'is running'; do sleep 0.5; done
lpadmin -p YourDir -E -v "file:$out" -m drv:///sample.drv/generic.ppd
lpadmin -d YourDir
