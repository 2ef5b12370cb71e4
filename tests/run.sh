#!/usr/bin/env bash
# Builds everything, starts the SQL Server stand-in on 127.0.0.1:14330 with a fresh data folder,
# runs every test assembly with xunit's console runner under Mono (in a virtual display for the
# forms), stops the stand-in and ends with one line "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
bash ./build.sh || exit 1
runner=$(dirname "$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)")
results=$(mktemp -d)
export MONO_IOMAP=all FONTCONFIG_FILE="$PWD/fonts/fonts.conf" PATH="$PWD/stubs/osql/bin/Release/net48:$PATH"
dotnet stubs/SqlServer/bin/Release/net10.0/SqlServer.dll --port 14330 --data "$results/sqldata" \
  --login sa:123 > "$results/sqlserver.log" 2>&1 &
sql_pid=$!
trap 'kill $sql_pid 2>/dev/null' EXIT
for i in $(seq 100); do (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null && break; sleep 0.2; done
status=0
for t in DentalLibrary.Tests lanteNia.Tests BradeRixWebClient.Tests SydeDex.Tests; do
  bin=tests/$t/bin/Release/net48
  # The runner runs from the test's own folder, so Application.StartupPath is that folder.
  cp "$runner"/xunit.* "$bin"/
  xvfb-run -a mono "$bin/xunit.console.exe" "$bin/$t.dll" -parallel none -noshadow \
    -xml "$results/$t.xml" || status=1
done
python3 - "$results" "$status" <<'PY'
import sys, glob, xml.etree.ElementTree as ET
asms = []
for f in glob.glob(sys.argv[1] + "/*.xml"):
    try:
        asms += ET.parse(f).getroot().findall("assembly")
    except Exception:
        pass
passed = sum(int(a.get("passed", 0)) for a in asms)
failed = sum(int(a.get("failed", 0)) + int(a.get("errors", 0)) for a in asms)
if not asms or sys.argv[2] != "0":
    failed = max(failed, 1)
print(f"{passed} passed, {failed} failed")
sys.exit(1 if failed else 0)
PY
