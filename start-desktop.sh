#!/usr/bin/env bash
# Builds and starts Enigma Messenger (under Xvfb when there is no screen), from its own folder.
set -e
cd "$(dirname "$0")"
command -v mono >/dev/null && command -v xvfb-run >/dev/null || apt-get install -y mono-complete xvfb
dotnet build src/App.vbproj -v q -nologo
cd src/bin/Debug/net48
if [ -n "$DISPLAY" ]; then exec mono EnigmaMessenger.exe; else exec xvfb-run -a mono EnigmaMessenger.exe; fi
