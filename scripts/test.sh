#!/bin/bash
# Builds everything and runs the tests: MariaDB is started (scripts/db.sh), a test site is laid out
# in .run/testsite on its own database, and dotnet test runs the xunit tests under Mono.
set -e
ROOT="$(cd "$(dirname "$0")/.." && pwd)"
SITE="$ROOT/.run/testsite"
mkdir -p "$ROOT/.run"
rm -rf "$SITE"
"$ROOT/scripts/site.sh" "$SITE"
sed -i 's/^Database=.*/Database=autoprov_test/' "$SITE/config.ini"
"$ROOT/scripts/db.sh" "$SITE/config.ini"
export MONO_IOMAP=all
dotnet test "$ROOT/tests/Tests.vbproj" -nologo -v q
