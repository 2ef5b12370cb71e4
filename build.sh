#!/usr/bin/env bash
# Installs what the build and the programs need (Mono, Xvfb, a CJK font, xdg-open) where missing,
# then builds every part, the stand-ins and the tests.
set -euo pipefail
cd "$(dirname "$0")"
need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v xvfb-run >/dev/null || need+=(xvfb xauth)
[ -e /usr/lib/libgdiplus.so ] || [ -e /usr/lib/x86_64-linux-gnu/libgdiplus.so.0 ] || need+=(libgdiplus)
fc-list 2>/dev/null | grep -qi "WenQuanYi Zen Hei" || need+=(fonts-wqy-zenhei)
command -v xdg-open >/dev/null || need+=(xdg-utils)   # SydeDex's 帮助 opens its help file with it
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi
dotnet build DentalLab.slnx -c Release -nologo -v q
