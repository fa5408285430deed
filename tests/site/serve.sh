#!/usr/bin/env bash
# Stand-in for the race-card and horse-history web sites of the free-site mode: serves this folder's
# sample pages with busybox httpd on 127.0.0.1:$SITE_PORT (default 8104), points the program at them
# (Jra.ini keys SyutubaUrl and UmaUrl in the app folder) and loads the sample race day into the app
# folder's narbase.dat (narbase.sql; the version row stays as it is). Run it after the build.
set -e
here="$(cd "$(dirname "$0")" && pwd)"
port="${SITE_PORT:-8104}"
app="${XDG_CONFIG_HOME:-$HOME/.config}/tipsterGOLD"
exe="$here/../../src/bin/Debug/net48"
# Jra.ini lives in the app folder. Before the first start there is none, and the program's
# appFolderCheck fills only a folder it creates itself: do here what it does for a new folder.
if [ ! -d "$app" ]; then
  mkdir -p "$app"
  cp "$exe/narbase.dat" "$exe/JraVanDB.mdb" "$exe/kaisai.mdb" "$exe/CodeTable.csv" "$app/"
fi
sqlite3 "$app/narbase.dat" < "$here/narbase.sql"
ini="$app/Jra.ini"
touch "$ini"
sed -i '/^\(SyutubaUrl\|UmaUrl\)=/d' "$ini"
grep -q '^\[SpAnalyzer\]' "$ini" || printf '[SpAnalyzer]\n' >> "$ini"
sed -i "/^\[SpAnalyzer\]/a SyutubaUrl=http://127.0.0.1:$port/race/denma/\nUmaUrl=http://127.0.0.1:$port/horse/" "$ini"
if ! busybox wget -q -O /dev/null "http://127.0.0.1:$port/race/denma/2606050401/" 2>/dev/null; then
  busybox httpd -p "127.0.0.1:$port" -h "$here"
fi
