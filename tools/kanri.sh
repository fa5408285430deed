#!/usr/bin/env bash
# Makes the user of this machine the administrator and prepares the folder that stands for the
# administrator's drive (Module5 F_kanriDrive: the C: of C:\VB\... and c:\windows\fonts\msgothic.ttc).
#   bash tools/kanri.sh EXE_FOLDER        (the drive folder: $KANRI_DRIVE, default ~/kanriDrive)
# - 00kanri.id beside the exe: the 管理 button opens the administrator menu (Module6 subKanri);
# - the shipped tree (EXE_FOLDER/admin: folders, templates, placeholder images, databases) copied into
#   the drive folder, keeping what is there already;
# - windows/fonts/msgothic.ttc there: a link to Debian's fonts-wqy-zenhei TrueType collection;
# - Jra.ini (app folder) [SpAnalyzer] KanriDrive=the drive folder (tools/ini.sh).
set -e
exe=$(cd "$1" && pwd)
drive=${KANRI_DRIVE:-$HOME/kanriDrive}
mkdir -p "$drive/windows/fonts"
drive=$(cd "$drive" && pwd)
touch "$exe/00kanri.id"
cp -rn "$exe/admin/." "$drive/"
ln -sfn /usr/share/fonts/truetype/wqy/wqy-zenhei.ttc "$drive/windows/fonts/msgothic.ttc"
bash "$(dirname "$0")/ini.sh" "KanriDrive=$drive"
