#!/usr/bin/env bash
# Sets keys of [SpAnalyzer] in the app folder's Jra.ini:  bash tools/ini.sh KEY=VALUE ...
# The app folder is made and filled by the program's own first start (appFolderCheck, which fills only
# a folder it makes itself), so before that the keys are written in the background once it has made it.
app="${XDG_CONFIG_HOME:-$HOME/.config}/tipsterGOLD"
setKeys() {
  ini="$app/Jra.ini"
  [ -f "$ini" ] || printf '[SpAnalyzer]\r\n' > "$ini"
  grep -qi '^\[SpAnalyzer\]' "$ini" || printf '[SpAnalyzer]\r\n' >> "$ini"
  for kv in "$@"; do
    sed -i "/^${kv%%=*}=/Id" "$ini"
    sed -i "/^\[SpAnalyzer\]/Ia ${kv}\r" "$ini"
  done
}
# one writer at a time (the start command may set keys from more than one script)
lockedSet() { ( flock 9; setKeys "$@" ) 9>/tmp/tipsterGOLD-ini.lock; }
if [ -f "$app/CodeTable.csv" ]; then
  lockedSet "$@"
else
  ( for i in $(seq 1 600); do [ -f "$app/CodeTable.csv" ] && break; sleep 1; done; sleep 2; lockedSet "$@" ) >/dev/null 2>&1 &
fi
