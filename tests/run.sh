#!/usr/bin/env bash
# Builds the add-in, its stand-ins and its tests, readies the database, and runs the tests
# under Mono on a virtual display.
set -euo pipefail
cd "$(dirname "$0")/.."
bash setup-db.sh
dotnet build tests/CodeLibMySQLVS.Tests/CodeLibMySQLVS.Tests.vbproj -nologo -v q
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
out=tests/CodeLibMySQLVS.Tests/bin/Debug/net48
status=0
rm -f "$out/results.xml"
xvfb-run -a -s "-screen 0 1280x1024x24" env MONO_IOMAP=all \
  mono "$runner" "$out/CodeLibMySQLVS.Tests.dll" -noappdomain -parallel none -xml "$out/results.xml" || status=$?
# The plain closing line: counts read from xunit's result file.
python3 - "$out/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find('assembly')
print('%d passed, %d failed' % (int(a.get('passed')), int(a.get('failed')) + int(a.get('errors', 0))))
PY
exit $status
