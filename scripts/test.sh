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
set +e
dotnet test "$ROOT/tests/Tests.vbproj" -nologo -v q | tee "$ROOT/.run/test.log"
rc=${PIPESTATUS[0]}
sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\),.*/\2 passed, \1 failed/p' "$ROOT/.run/test.log" | tail -1
exit $rc
