#!/usr/bin/env bash
# Builds everything and runs every test under Xvfb with Mono, with the SQL Server stand-in on a
# test port and the registry in a temporary folder; prints "N passed, N failed".
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build Backend.slnx -nologo -v q
out=tests/bin/Debug/net48
# The runner sits beside the program, so My.Application.Info.DirectoryPath is the test folder.
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.* "$out/"
mkdir -p "$out/c7f" "$out/res" "$out/tempbin"
export MONO_IOMAP=all MONO_REGISTRY_PATH=$(mktemp -d) SQL_STANDIN_PORT=14330
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe $SQL_STANDIN_PORT > "$out/sqlserver.log" 2>&1 &
sql=$!
trap 'kill $sql 2>/dev/null; rm -rf "$MONO_REGISTRY_PATH"' EXIT
set +e
(cd "$out" && xvfb-run -a -s "-screen 0 1280x800x24" mono xunit.console.exe Tests.dll -noshadow -xml results.xml)
rc=$?
set -e
python3 - "$out/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find("assembly")
print(f"{int(a.get('passed'))} passed, {int(a.get('failed')) + int(a.get('errors', 0))} failed")
PY
exit $rc
