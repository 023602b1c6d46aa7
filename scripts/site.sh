#!/bin/bash
# Builds the web application and lays out the site in the given folder: the files of web/ (no code),
# bin/ and, where the folder has none yet, config.ini.  Usage: scripts/site.sh SITE_FOLDER
set -e
ROOT="$(cd "$(dirname "$0")/.." && pwd)"
SITE="$1"
dotnet build "$ROOT/web/App.vbproj" -c Release -nologo -v q -o "$ROOT/.run/build" >"$ROOT/.run/build.log" 2>&1 || { cat "$ROOT/.run/build.log"; exit 1; }
mkdir -p "$SITE/bin"
(cd "$ROOT/web" && find . -type f ! -name '*.vb' ! -name '*.vbproj' ! -name 'config.ini' ! -path './bin/*' ! -path './obj/*' | while read -r f; do mkdir -p "$SITE/$(dirname "$f")"; cp "$f" "$SITE/$f"; done)
cp "$ROOT"/.run/build/*.dll "$SITE/bin/"
# The script libraries from their npm packages (package.json), at the paths that the pages use.
[ -d "$ROOT/node_modules/@progress/kendo-theme-default" ] || (cd "$ROOT" && npm install --no-audit --no-fund >"$ROOT/.run/npm.log" 2>&1) || { cat "$ROOT/.run/npm.log"; exit 1; }
M="$ROOT/node_modules"; mkdir -p "$SITE/js"
cp "$M/jquery/dist/jquery.min.js" "$SITE/js/jquery.js"
cp "$M/jquery-migrate/dist/jquery-migrate.min.js" "$SITE/js/jquery-migrate.js"
cp "$M/jquery-ui-dist/jquery-ui.min.js" "$SITE/js/jquery-ui.js"
cp "$M/jquery-ui-dist/jquery-ui.min.css" "$SITE/js/jquery-ui.css"
cp -r "$M/jquery-ui-dist/images" "$SITE/js/"
cp "$M/tablednd/dist/jquery.tablednd.min.js" "$SITE/js/jquery.tablednd.js"
cp "$M/@progress/kendo-ui/umd/kendo.all.min.js" "$SITE/js/kendo.all.min.js"
mkdir -p "$SITE/skins/kendo" && cp "$M/@progress/kendo-theme-default/dist/all.css" "$SITE/skins/kendo/kendo.common.min.css"
R="$M/jqrangeslider"; mkdir -p "$SITE/js/jQRangeSliders"
cat "$R"/jQRangeSliderMouseTouch.js "$R"/jQRangeSliderDraggable.js "$R"/jQRangeSlider.js "$R"/jQRangeSliderHandle.js "$R"/jQRangeSliderBar.js \
    "$R"/jQRangeSliderLabel.js "$R"/jQDateRangeSlider.js "$R"/jQDateRangeSliderHandle.js "$R"/jQEditRangeSlider.js "$R"/jQEditRangeSliderLabel.js >"$SITE/js/jQAllRangeSliders-min.js"
cp "$R/css/iThing.css" "$SITE/js/jQRangeSliders/iThing.css"
[ -f "$SITE/config.ini" ] || cp "$ROOT/web/config.ini" "$SITE/config.ini"
