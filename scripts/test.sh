#!/usr/bin/env bash
# Builds and starts the site (scripts/site.sh), runs the tests through it with xunit.console
# under Mono, and stops the site again.
set -euo pipefail
cd "$(dirname "$0")/.."
trap 'scripts/site.sh stop' EXIT
scripts/site.sh
dotnet build tests/App.Tests/App.Tests.vbproj -nologo -v q -clp:NoSummary
SITE_DIR=$PWD/site mono tests/App.Tests/bin/Debug/net48/runner/xunit.console.exe tests/App.Tests/bin/Debug/net48/App.Tests.dll
