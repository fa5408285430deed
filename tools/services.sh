#!/usr/bin/env bash
# Starts what the program and the tests need here: an X display with a window manager (when none is
# set), the cups-pdf printer queue (the default printer; printed pages land as PDFs in ~/PDF) and the
# font settings of tools/fonts.conf.
# Source it: `. tools/services.sh`.
if [ -z "$DISPLAY" ]; then
  export DISPLAY=:90
  if ! xdpyinfo -display "$DISPLAY" >/dev/null 2>&1; then
    Xvfb "$DISPLAY" -screen 0 1400x1000x24 >/dev/null 2>&1 &
    for i in $(seq 1 50); do xdpyinfo -display "$DISPLAY" >/dev/null 2>&1 && break; sleep 0.2; done
    openbox >/dev/null 2>&1 &
  fi
fi
if ! pgrep -x cupsd >/dev/null; then
  cupsd
  for i in $(seq 1 50); do LC_ALL=C lpstat -r 2>&1 | grep -q 'not running' || break; sleep 0.2; done
fi
if ! lpstat -p PDF >/dev/null 2>&1; then
  lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd -E 2>/dev/null
fi
lpadmin -d PDF
export FONTCONFIG_FILE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)/fonts.conf"
export MONO_IOMAP=all LANG=ja_JP.UTF-8
