#!/usr/bin/env bash
# Builds every part of the suite and runs the tests under Mono.
#   bash build.sh          build, then run the tests
#   bash build.sh build    build only
# Parts in REQUIRED must compile (the run fails otherwise); parts in PENDING are still being
# brought into the build: their error count is printed as a report and does not fail the run.
set -u
cd "$(dirname "$0")"

REQUIRED=(
  007_NortavioCommon/src/NortavioCommon.vbproj
  tests/NortavioCommon.Tests/NortavioCommon.Tests.vbproj
  002_CloseConsoleUtil/src/CloseConsoleUtil.vbproj
  004_StepListControl/src/StepListControl.vbproj
  005_VoipSearch/src/VoipSearch.vbproj
  008_SyslogViewer/src/SyslogViewer.vbproj
  tests/CloseConsoleUtil.Tests/CloseConsoleUtil.Tests.vbproj
  tests/StepListControl.Tests/StepListControl.Tests.vbproj
  tests/SyslogViewer.Tests/SyslogViewer.Tests.vbproj
  011_VoipDeviceInfo/src/VoipDeviceInfo.vbproj
  tests/VoipDeviceInfo.Tests/VoipDeviceInfo.Tests.vbproj
  006_CAPDebugger/src/CAPDebugger.vbproj
  tests/CAPDebugger.Tests/CAPDebugger.Tests.vbproj
  stubs/EnterpriseDT.Net.Ftp/EnterpriseDT.Net.Ftp.vbproj
  stubs/DeviceStandIn/DeviceStandIn.vbproj
  012_VoipShell/src/VoipShell.vbproj
  tests/VoipShell.Tests/VoipShell.Tests.vbproj
  010_VoipDataAccess/src/VoipDataAccess.vbproj
  tests/VoipDataAccess.Tests/VoipDataAccess.Tests.vbproj
  tests/DefaultDatabase.Tests/DefaultDatabase.Tests.vbproj
  tests/LssDataAccess.Tests/LssDataAccess.Tests.vbproj
  009_VIP102BTool/src/VIP102BTool.vbproj
  tests/VIP102BTool.Tests/VIP102BTool.Tests.vbproj
  003_VoipDataConverter/src/VoipDataConverter.vbproj
  tests/VoipDataConverter.Tests/VoipDataConverter.Tests.vbproj
)
PENDING=(
)

failed=0
for p in "${REQUIRED[@]}"; do
  echo "=== build $p"
  if ! dotnet build "$p" -nologo -v q -clp:ErrorsOnly > /tmp/build.$$.log 2>&1; then
    grep -E "error" /tmp/build.$$.log | sort -u | head -40
    echo "BUILD FAILED: $p"
    failed=1
  fi
done
for p in "${PENDING[@]}"; do
  dotnet build "$p" -nologo -v q -clp:ErrorsOnly > /tmp/build.$$.log 2>&1
  n=$(grep -E ": error " /tmp/build.$$.log | sort -u | wc -l)
  echo "=== report only (not yet required): $p: $n errors"
done
rm -f /tmp/build.$$.log
[ "$failed" = 0 ] || { echo "0 passed, 1 failed"; exit 1; }
[ "${1:-}" = "build" ] && exit 0

# Run every built test assembly of a required test project.
export MONO_IOMAP=all
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
dlls=()
for p in "${REQUIRED[@]}"; do
  case "$p" in tests/*)
    name=$(basename "$p" .vbproj)
    dlls+=("$(dirname "$p")/bin/Debug/$name.dll");;
  esac
done
# A test that hangs (e.g. on a dialog) ends the run after 20 minutes instead of holding CI.
timeout 1200 mono "$runner" "${dlls[@]}" -noappdomain -noshadow -parallel none 2>&1 | tee /tmp/tests.$$.log
rc=${PIPESTATUS[0]}
python3 - /tmp/tests.$$.log <<'PY'
import re, sys
t = f = e = s = 0
for line in open(sys.argv[1], errors="replace"):
    m = re.search(r"^\s+[\w.]+\s+Total:\s+(\d+), Errors:\s+(\d+), Failed:\s+(\d+), Skipped:\s+(\d+)", line)
    if m:
        a, b, c, d = map(int, m.groups())
        t += a; e += b; f += c; s += d
print(f"{t - f - e - s} passed, {f + e} failed, {s} skipped")
PY
rm -f /tmp/tests.$$.log
exit $rc
