#!/usr/bin/env bash
# Stand-in for the race-card and horse-history web sites of the free-site mode: serves this folder's
# sample pages with busybox httpd on 127.0.0.1:$SITE_PORT (default 8104) and points the program at them
# (Jra.ini keys SyutubaUrl and UmaUrl, through tools/ini.sh).  bash tests/site/serve.sh
set -e
here="$(cd "$(dirname "$0")" && pwd)"
port="${SITE_PORT:-8104}"
bash "$here/../../tools/ini.sh" "SyutubaUrl=http://127.0.0.1:$port/race/denma/" "UmaUrl=http://127.0.0.1:$port/horse/"
if ! busybox wget -q -O /dev/null "http://127.0.0.1:$port/race/denma/2606050401/" 2>/dev/null; then
  busybox httpd -p "127.0.0.1:$port" -h "$here"
fi
