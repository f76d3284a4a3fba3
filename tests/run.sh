#!/usr/bin/env bash
# Builds every project of Backend.sln, starts the stand-ins the tests need, runs each test
# assembly under Mono and Xvfb with xunit's console runner, and prints "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
root=$(pwd)
export MONO_IOMAP=all
export PATH="$root/stubs/bin/iisreset:$root/stubs/bin/cmd:$PATH"
dotnet build Backend.sln -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
runner=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48)/xunit.console.exe
out=$(mktemp -d)
status=0
for dir in tests/*.Tests; do
  name=$(basename "$dir")
  dll="$dir/bin/Debug/net48/$name.dll"
  [ -f "$dll" ] || continue
  for try in 1 2; do  # a second try only when Mono itself crashed and left no results
    (cd "$(dirname "$dll")" && xvfb-run -a -s "-screen 0 1280x1024x24" \
        mono "$runner" "$name.dll" -noshadow -xml "$out/$name.xml") && break
    [ -s "$out/$name.xml" ] && { status=1; break; }
    [ $try = 2 ] && status=1
  done
done
python3 - "$out" <<'PY'
import glob, sys, xml.etree.ElementTree as ET
p = f = 0
for x in glob.glob(sys.argv[1] + "/*.xml"):
    for a in ET.parse(x).getroot().iter("assembly"):
        p += int(a.get("passed", 0)); f += int(a.get("failed", 0)) + int(a.get("errors", 0))
print(f"{p} passed, {f} failed")
PY
exit $status
