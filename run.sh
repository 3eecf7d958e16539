#!/usr/bin/env bash
# ./run.sh test         installs what is missing, builds everything and runs the tests
# ./run.sh start ARGS   builds and starts ScanAndSave with ARGS, with the shape service stand-in
set -e
aqui=$(cd "$(dirname "$0")" && pwd)
paquetes="mono-complete libgdiplus xvfb imagemagick ghostscript"
if ! dpkg -s $paquetes > /dev/null 2>&1; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y $paquetes
fi
# Debian's ImageMagick refuses PDF until its policy lets it through.
sed -i 's/rights="none" pattern="PDF"/rights="read|write" pattern="PDF"/' /etc/ImageMagick-6/policy.xml
modo=$1; shift
dotnet build "$aqui/stubs/ShapeService/ShapeService.vbproj"
dotnet build "$aqui/$([ "$modo" = test ] && echo tests/Tests.vbproj || echo src/ScanAndSave.vbproj)"
trap 'kill $(jobs -p) 2> /dev/null' EXIT
if [ -z "$DISPLAY" ] || [ "$modo" = test ]; then
  Xvfb :99 & export DISPLAY=:99
fi
mono "$aqui/stubs/ShapeService/bin/Debug/net48/ShapeService.exe" &
sleep 2
if [ "$modo" = test ]; then
  cd "$aqui/tests/bin/Debug/net48"
  mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe Tests.dll
else
  # The program writes c:\precal\result.txt (a file of that name here) in the current folder.
  mono "$aqui/src/bin/Debug/net48/ScanAndSave.exe" "$@"
fi
