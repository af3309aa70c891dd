#!/usr/bin/env bash
# Builds everything and runs every test under Xvfb (net48 tests run on Mono). The tests reach the
# web services through the stand-in (stubs/StandIn), which stubs/standin.sh starts as their proxy.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Program.slnx
source stubs/standin.sh
# Printing goes to CUPS's PDF printer (printer-driver-cups-pdf), made the default, or to a second one,
# PDF2, chosen in the print dialog; each writes every job into ~/PDF of the user who prints. cupsd is
# started unless it runs already, and is left running.
SUDO=""
[ "$(id -u)" = 0 ] || SUDO=sudo
if ! lpstat -r 2>/dev/null | grep -q "scheduler is running"; then
    $SUDO cupsd
    for _ in $(seq 50); do lpstat -r 2>/dev/null | grep -q "scheduler is running" && break; sleep 0.2; done
fi
$SUDO lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd
$SUDO lpadmin -p PDF2 -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd
$SUDO lpadmin -d PDF
xvfb-run -a dotnet test Program.slnx
