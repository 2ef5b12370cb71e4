#!/usr/bin/env bash
# Installs what the build and the programs need (Mono, Xvfb, a CJK font, xdg-open, CUPS with a
# PDF printer) where missing, then builds every part, the stand-ins and the tests.
set -euo pipefail
cd "$(dirname "$0")"
need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v xvfb-run >/dev/null || need+=(xvfb xauth)
[ -e /usr/lib/libgdiplus.so ] || [ -e /usr/lib/x86_64-linux-gnu/libgdiplus.so.0 ] || need+=(libgdiplus)
fc-list 2>/dev/null | grep -qi "WenQuanYi Zen Hei" || need+=(fonts-wqy-zenhei)
command -v xdg-open >/dev/null || need+=(xdg-utils)   # SydeDex's 帮助 opens its help file with it
[ -e /usr/lib/x86_64-linux-gnu/libXtst.so.6 ] || need+=(libxtst6)   # the tests' real pointer drags (XTest)
command -v cupsd >/dev/null || need+=(cups)
[ -e /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd ] || need+=(printer-driver-cups-pdf)
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi
# The font cache of fonts/fonts.conf, which names WenQuanYi Zen Hei 宋体 for the programs.
FONTCONFIG_FILE="$PWD/fonts/fonts.conf" fc-cache -f
# Mono's printing needs a printer even for a print preview: a virtual PDF printer as the default.
pgrep -x cupsd >/dev/null || cupsd
for i in $(seq 100); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.2; done
lpstat -d 2>/dev/null | grep -q "destination: PDF" || {
  lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null && lpadmin -d PDF; }
dotnet build DentalLab.slnx -c Release -nologo -v q
