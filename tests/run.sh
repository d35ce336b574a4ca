#!/usr/bin/env bash
# Builds everything and runs every test under Xvfb with Mono; prints "N passed, N failed".
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build Backend.slnx -nologo -v q
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
out=tests/bin/Debug/net48
export MONO_IOMAP=all
set +e
xvfb-run -a -s "-screen 0 1280x800x24" mono "$runner" "$out/Tests.dll" -noshadow -xml "$out/results.xml"
rc=$?
set -e
python3 - "$out/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find("assembly")
print(f"{int(a.get('passed'))} passed, {int(a.get('failed')) + int(a.get('errors', 0))} failed")
PY
exit $rc
