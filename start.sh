#!/usr/bin/env bash
# Builds everything, lays out run/ holding c:/vsmkgs (the smoke.exe and Vsmoke.mdb stand-ins), and
# starts the ArcMap stand-in with the add-in's config.xml; type its commands on standard input.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build -v q -nologo >&2
mkdir -p run/c:/vsmkgs
cp -r stubs/vsmkgs/. run/c:/vsmkgs/
cp stubs/smoke/bin/Debug/net48/smoke.exe run/c:/vsmkgs/
cd run
host=(mono ../stubs/ArcMap/bin/Debug/net48/ArcMap.exe ../src/bin/Debug/net48/config.xml)
[ -n "${DISPLAY:-}" ] || host=(xvfb-run -a "${host[@]}")
MONO_IOMAP=all exec "${host[@]}"
