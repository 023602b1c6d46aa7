#!/bin/bash
# Builds the web application and lays out the site in the given folder: the files of web/ (no code),
# bin/ and, where the folder has none yet, config.ini.  Usage: scripts/site.sh SITE_FOLDER
set -e
ROOT="$(cd "$(dirname "$0")/.." && pwd)"
SITE="$1"
dotnet build "$ROOT/001_part/src/App.vbproj" -c Release -nologo -v q -o "$ROOT/.run/build" >"$ROOT/.run/build.log" 2>&1 || { cat "$ROOT/.run/build.log"; exit 1; }
mkdir -p "$SITE/bin"
(cd "$ROOT/web" && find . -type f ! -name '*.vb' ! -name 'config.ini' | while read -r f; do mkdir -p "$SITE/$(dirname "$f")"; cp "$f" "$SITE/$f"; done)
cp "$ROOT"/.run/build/*.dll "$SITE/bin/"
[ -f "$SITE/config.ini" ] || cp "$ROOT/web/config.ini" "$SITE/config.ini"
