#!/usr/bin/env bash
# Builds every project of FileSend.slnx and runs every test under Mono.
# The tests start windows and broadcast on UDP, so they run inside the fs-solo host of ../shared/netns
# (root needed) on an X display (Xvfb is started when DISPLAY is unset).
# Last line: "N passed, N failed".
set -eo pipefail
cd "$(dirname "$0")"
dotnet build FileSend.slnx -c Release -nologo -v q
if [ -z "$DISPLAY" ]; then
  Xvfb :97 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  xvfb=$!; trap 'kill $xvfb' EXIT
  export DISPLAY=:97; sleep 1
fi
export MONO_IOMAP=all
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
rm -rf tests/results; mkdir -p tests/results
# the programs keep their settings and history under HOME: the tests get a HOME of their own
testhome=$(mktemp -d)
status=0
# the test projects of FileSend.slnx (outputs follow $BuildTag, which MSBuild also takes from the environment)
for proj in $(grep -o 'Path="tests/[^"]*proj"' FileSend.slnx | cut -d'"' -f2); do
  t=$(dirname "$proj"); name=$(basename "${proj%.*}")
  dll=$(ls "$t"/bin/$name$BuildTag/Release/net48/$name.dll)
  HOME=$testhome ../shared/netns run fs-solo mono "$runner" "$dll" -noshadow -parallel none -xml "tests/results/$name.xml" || status=1
done
python3 - tests/results/*.xml <<'PY'
import sys, xml.etree.ElementTree as ET
p = f = 0
for x in sys.argv[1:]:
    for a in ET.parse(x).getroot().iter('assembly'):
        p += int(a.get('passed', 0)); f += int(a.get('failed', 0)) + int(a.get('errors', 0))
print('%d passed, %d failed' % (p, f))
PY
exit $status
