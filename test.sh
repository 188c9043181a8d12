#!/usr/bin/env bash
# Builds every project and runs every test: the desktop program's under Xvfb, the sites' over HTTP
# against the sites started the way start-sites.sh starts them (they keep running afterwards).
set -e
cd "$(dirname "$0")"
dotnet build All.slnx -nologo -v q
# -noreset: the server stays up when the export test's own program, its only client then, exits
xvfb-run -a -s -noreset dotnet test tests/EnigmaMessenger.Tests --no-build
./start-sites.sh --background
dotnet test tests/Sites.Tests --no-build
