#!/bin/sh
# Builds everything and runs every test project under Mono, on an Xvfb display of their own.
# The last line reads "N passed, N failed".
set -e
cd "$(dirname "$0")"
sh build.sh
export MONO_IOMAP=all
runner=$(ls "$HOME"/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
# The tests write the registry, the dictionaries and the clipboard: they get a home, a registry
# and a display of their own.
export HOME=$(mktemp -d) MONO_REGISTRY_PATH=$(mktemp -d)
exec 3<>"$HOME/display"
Xvfb -displayfd 3 -screen 0 1280x1024x24 >/dev/null 2>&1 &
xvfb=$!
trap 'kill $xvfb' EXIT
sleep 2
export DISPLAY=:$(head -n 1 "$HOME/display")
status=0
mono "$runner" $(ls */tests/bin/Debug/net48/*.Tests.dll) -noshadow -xml TestResults.xml || status=$?
python3 - <<'PY'
import xml.etree.ElementTree as ET
a = ET.parse("TestResults.xml").getroot().findall("assembly")
total = sum(int(x.get("total")) for x in a)
failed = sum(int(x.get("failed")) + int(x.get("errors")) for x in a)
print(f"{total - failed} passed, {failed} failed")
PY
exit $status
