#!/usr/bin/env bash
# Installs what is needed, builds the program, its stand-ins and the tests, and runs the tests
# under Mono and Xvfb. The results go to tests/TestResults/results.xml.
set -e
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v xauth >/dev/null \
   || [ ! -e /usr/lib/mono/4.5/System.Windows.Forms.dll ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-devel libmono-system-windows-forms4.0-cil xvfb xauth >/dev/null
fi
dotnet build -nologo -v q stubs/eco/client/eco.vbproj
dotnet build -nologo -v q tests/EcoDresserver.Tests.vbproj
for out in src tests; do
  dotnet build -nologo -v q stubs/EcoDresser/EcoDresser.vbproj -o $out/bin/Debug/net48/EcoDresser
done
mkdir -p tests/TestResults
cd tests/bin/Debug/net48
# A display of our own, accepting connections before the tests start.
n=90
while :; do
  while [ -e /tmp/.X11-unix/X$n ] || [ -e /tmp/.X$n-lock ]; do n=$((n + 1)); done
  Xvfb :$n -screen 0 1280x1024x24 -nolisten tcp -noreset >../../../TestResults/xvfb.log 2>&1 &
  xvfb=$!
  for i in $(seq 100); do
    python3 -c "import socket; socket.socket(socket.AF_UNIX).connect('/tmp/.X11-unix/X$n')" 2>/dev/null && break 2
    kill -0 $xvfb 2>/dev/null || break
    sleep 0.1
  done
  kill $xvfb 2>/dev/null; n=$((n + 1))
done
trap 'kill $xvfb 2>/dev/null' EXIT
DISPLAY=:$n mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  EcoDresserver.Tests.dll -noshadow -parallel none -xml ../../../TestResults/results.xml
