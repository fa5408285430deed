#!/usr/bin/env bash
# Builds and starts the program under Mono, with the stand-ins it needs on this machine.
set -e
cd "$(dirname "$0")"
command -v mono >/dev/null || bash tools/setup.sh
. tools/services.sh
dotnet build src/WindowsApplication1.vbproj
cd src/bin/Debug/net48
exec mono WindowsApplication1.exe
