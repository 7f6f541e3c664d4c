#!/usr/bin/env bash
# Builds everything, then runs the xunit tests under Mono inside Xvfb with a HOME of their own.
# Prints "N passed, N failed" and exits with the runner's code.
set -u
root=$(cd "$(dirname "$0")/.." && pwd)
cd "$root"
dotnet build PowDLL.slnx -c Release -nologo -v q || exit 1
out="$root/tests/PowDLL.Tests/bin/Release/net48"
# The runner is copied beside the tests, so that the program's own folder (where it keeps its
# Pow.xml) is the test output folder, not the NuGet cache.
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* "$out"/ || exit 1
export HOME="$root/tests/.home" MONO_IOMAP=all
rm -rf "$HOME" && mkdir -p "$HOME"
run() {
  (cd "$out" && xvfb-run -a mono --debug xunit.console.exe PowDLL.Tests.dll -nologo -noshadow -parallel none -xml "$HOME/results.xml") 2>&1 | tee "$HOME/run.log"
  return "${PIPESTATUS[0]}"
}
run; rc=$?
# Mono's WinForms sometimes fails its first display open under load: retry that run once.
if [ $rc -ne 0 ] && grep -q "Could not open display" "$HOME/run.log"; then run; rc=$?; fi
python3 - "$HOME/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
try:
    a = ET.parse(sys.argv[1]).getroot().find("assembly")
    print(f'{a.get("passed")} passed, {a.get("failed")} failed, {a.get("skipped")} skipped')
except Exception:
    print("0 passed, 1 failed")
PY
exit $rc
