#!/usr/bin/env bash
# Builds everything, then runs every test assembly with xunit's console runner under Mono
# (in a virtual display for the forms) and ends with one line "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
bash ./build.sh || exit 1
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
results=$(mktemp -d)
export MONO_IOMAP=all FONTCONFIG_FILE="$PWD/fonts/fonts.conf"
xvfb-run -a mono "$runner" \
  tests/DentalLibrary.Tests/bin/Release/net48/DentalLibrary.Tests.dll \
  tests/lanteNia.Tests/bin/Release/net48/lanteNia.Tests.dll \
  tests/BradeRixWebClient.Tests/bin/Release/net48/BradeRixWebClient.Tests.dll \
  -parallel none -noshadow -xml "$results/results.xml"
status=$?
python3 - "$results/results.xml" "$status" <<'PY'
import sys, xml.etree.ElementTree as ET
try:
    asms = ET.parse(sys.argv[1]).getroot().findall("assembly")
except Exception:
    asms = []
passed = sum(int(a.get("passed", 0)) for a in asms)
failed = sum(int(a.get("failed", 0)) + int(a.get("errors", 0)) for a in asms)
if not asms or sys.argv[2] != "0":
    failed = max(failed, 1)
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed else 0)
PY
