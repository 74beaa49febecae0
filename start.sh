#!/usr/bin/env bash
# Starts the web sites' stand-in on the sample site, then the program, which reaches the sites
# through it as its HTTP proxy. Needs a display (under Xvfb: xvfb-run -a bash start.sh).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src/NACOChartSync.vbproj -nologo -v quiet
dotnet build stubs/WebSites/WebSites.vbproj -nologo -v quiet
mono stubs/WebSites/bin/Debug/net48/WebSites.exe 8089 stubs/site &
sites=$!
trap 'kill $sites' EXIT
sleep 1
MONO_IOMAP=all http_proxy=http://127.0.0.1:8089 mono src/bin/Debug/net48/NACOChartSync.exe
