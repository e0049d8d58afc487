#!/usr/bin/env bash
# Builds Security.sln and runs every test project under Xvfb and Mono with the xunit console runner.
# Prints "N passed, N failed" last and exits non-zero when a test fails.
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Security.sln -nologo -v:q || exit 1
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe
dlls=$(ls tests/*/bin/Debug/net48/*.Tests.dll 2>/dev/null)
[ -n "$dlls" ] || { echo "no test assembly built"; exit 1; }
rm -rf tests/results; mkdir -p tests/results
timeout -k 10 1200 xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "$runner" $dlls -parallel none -noshadow -xml tests/results/all.xml
python3 - <<'PY'
import sys, xml.etree.ElementTree as ET
try:
    root = ET.parse("tests/results/all.xml").getroot()
except Exception as e:
    print("0 passed, 1 failed"); sys.exit(1)
p = f = 0
for a in root.iter("assembly"):
    p += int(a.get("passed", 0)); f += int(a.get("failed", 0)) + int(a.get("errors", 0) or 0)
print(f"{p} passed, {f} failed")
sys.exit(1 if f or not p else 0)
PY
