#!/usr/bin/env bash
# Installs what is missing (Debian packages), builds the program and its tests, and runs the
# tests under Mono and Xvfb. Ends with a line "N passed, N failed".
set -euo pipefail
cd "$(dirname "$0")"
packages="mono-complete xvfb xauth libgdiplus libgs10 fonts-liberation fontconfig xdg-utils"
if ! dpkg -s $packages >/dev/null 2>&1; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends $packages
fi
dotnet build tests/NACOChartSync.Tests/NACOChartSync.Tests.vbproj -nologo -v quiet
runner="$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
results="$(mktemp -d)"
status=0
xvfb-run -a env XDG_DATA_HOME="$results/settings" MONO_IOMAP=all http_proxy=http://127.0.0.1:8091 \
  mono "$runner" tests/NACOChartSync.Tests/bin/Debug/net48/NACOChartSync.Tests.dll --noheader --work="$results" || status=$?
run=$(grep -o '<test-run [^>]*>' "$results/TestResult.xml" || true)
passed=$(echo "$run" | sed -n 's/.* passed="\([0-9]*\)".*/\1/p')
failed=$(echo "$run" | sed -n 's/.* failed="\([0-9]*\)".*/\1/p')
echo "${passed:-0} passed, ${failed:-0} failed"
exit $status
