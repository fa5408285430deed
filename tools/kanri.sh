#!/usr/bin/env bash
# Makes the user of this machine the administrator and prepares the folder that stands for the
# administrator's drive (Module5 F_kanriDrive: the C: of C:\VB\... and c:\windows\fonts\msgothic.ttc).
#   bash tools/kanri.sh EXE_FOLDER        (the drive folder: $KANRI_DRIVE, default ~/kanriDrive)
# - 00kanri.id beside the exe: the 管理 button opens the administrator menu (Module6 subKanri);
# - the shipped tree (EXE_FOLDER/admin: folders, templates, placeholder images, databases) copied into
#   the drive folder, keeping what is there already;
# - windows/fonts/msgothic.ttc there: a link to Debian's fonts-wqy-zenhei TrueType collection;
# - Jra.ini (app folder) [SpAnalyzer] KanriDrive=the drive folder. Before the first start the app folder
#   does not exist yet (and must not be made here: appFolderCheck fills it only when it is new), so the
#   setting is then written in the background once the program has made it.
set -e
exe=$(cd "$1" && pwd)
drive=${KANRI_DRIVE:-$HOME/kanriDrive}
mkdir -p "$drive/windows/fonts"
drive=$(cd "$drive" && pwd)
touch "$exe/00kanri.id"
cp -rn "$exe/admin/." "$drive/"
ln -sfn /usr/share/fonts/truetype/wqy/wqy-zenhei.ttc "$drive/windows/fonts/msgothic.ttc"
app="${XDG_CONFIG_HOME:-$HOME/.config}/tipsterGOLD"
setIni() {
  ini="$app/Jra.ini"
  if [ -f "$ini" ] && grep -qi '^KanriDrive=' "$ini"; then
    sed -i "s|^KanriDrive=.*|KanriDrive=$drive\r|I" "$ini"
  elif [ -f "$ini" ] && grep -qi '^\[SpAnalyzer\]' "$ini"; then
    sed -i "/^\[SpAnalyzer\]/Ia KanriDrive=$drive\r" "$ini"
  else
    printf '[SpAnalyzer]\r\nKanriDrive=%s\r\n' "$drive" >> "$ini"
  fi
}
if [ -f "$app/narbase.dat" ]; then
  setIni
else
  ( for i in $(seq 1 600); do [ -f "$app/narbase.dat" ] && break; sleep 1; done; sleep 5; setIni ) >/dev/null 2>&1 &
fi
