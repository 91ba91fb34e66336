#!/usr/bin/env bash
# The test command: builds the tests, starts the site as start.sh does, runs the tests through it, then stops it.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/Tests.vbproj -nologo -v q
mkdir -p .run
./start.sh > .run/start.log 2>&1 & started=$!
trap 'kill $started; wait $started || true' EXIT
until grep -q '^Serving' .run/start.log; do kill -0 $started || { cat .run/start.log; exit 1; }; sleep 1; done
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Tests.dll
