#!/usr/bin/env bash
# Builds and starts the program under Mono, with the stand-ins it needs on this machine and the sample
# race days of tests/ (free-site pages, JV-Data files). KANRI=1 starts it as the administrator.
set -e
cd "$(dirname "$0")"
command -v mono >/dev/null && [ -f /usr/share/fonts/opentype/ipafont-gothic/ipag.ttf ] || bash tools/setup.sh
. tools/services.sh
dotnet build src/WindowsApplication1.vbproj
exe=src/bin/Debug/net48
app="${XDG_CONFIG_HOME:-$HOME/.config}/tipsterGOLD"
# The sample days' narbase.dat rows (the version row stays): into the copy that a first start puts into
# the app folder, and into the app folder's own once it has one.
for db in "$exe/narbase.dat" "$app/narbase.dat"; do
  if [ -f "$db" ]; then sqlite3 "$db" < tests/site/narbase.sql; sqlite3 "$db" < tests/JvNarbase.sql; fi
done
bash tests/site/serve.sh
export JVLINK_DATA_DIR="$PWD/tests/JvData"
if [ -n "$KANRI" ]; then bash tools/kanri.sh "$exe"; else rm -f "$exe/00kanri.id"; fi
cd "$exe"
exec mono WindowsApplication1.exe
