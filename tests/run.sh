#!/usr/bin/env bash
# Installs what the build and the tests need, builds, and runs the tests with the xunit console runner under Mono.
set -e
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || [ ! -f /usr/lib/mono/4.5/Mono.Data.Sqlite.dll ] || ! command -v Xvfb >/dev/null || ! command -v xdg-open >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-devel libmono-system-windows-forms4.0-cil libmono-sqlite4.0-cil xvfb xauth xdg-utils >/dev/null
fi
if [ -z "$DISPLAY" ]; then
  Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  export DISPLAY=:99
  sleep 1
fi
dotnet build tests/Tests.vbproj -nologo -v q
out=tests/bin/Debug/net48
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* "$out"/
cd "$out"
MONO_IOMAP=all mono xunit.console.exe Tests.dll -parallel none
