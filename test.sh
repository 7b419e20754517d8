#!/bin/sh
# Builds everything and runs every test project under Mono (Xvfb is started when no display is set).
# The last line reads "N passed, N failed".
set -e
cd "$(dirname "$0")"
sh build.sh
export MONO_IOMAP=all
if [ -z "$DISPLAY" ]; then
    Xvfb :97 -screen 0 1280x1024x24 >/dev/null 2>&1 &
    export DISPLAY=:97
    sleep 2
fi
runner=$(ls "$HOME"/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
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
