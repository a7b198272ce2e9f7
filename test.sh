#!/bin/bash
# Builds the kit and runs every test project under Mono on a virtual X display, with drive C:
# in a scratch folder ($CDRIVE_ROOT, default /tmp/kit-test-C) made afresh for the run.
# Needs the services that setup.sh starts. Prints "N passed, N failed"; exits non-zero when a
# test fails, a test project does not run, or the build breaks. Usage: ./test.sh
set -e
cd "$(dirname "$0")"
ROOT="$PWD"
./build.sh

export CDRIVE_ROOT="${CDRIVE_ROOT:-/tmp/kit-test-C}"
rm -rf "$CDRIVE_ROOT"
for d in Infinite/Alarm Infinite/RawAlarm ProgramData/MyInf/tessdata ProgramData/Infinite QGEMService; do
  mkdir -p "$CDRIVE_ROOT/$d"
done
cp 003_proHighlightAlarm/src/Settings.xml "$CDRIVE_ROOT/ProgramData/Infinite/Settings.xml"
sqlite3 "$CDRIVE_ROOT/QGEMService/GEM.mdb" < stubs/OleDb/secs_alarm.sql
cp stubs/tessdata/eng.traineddata "$CDRIVE_ROOT/ProgramData/MyInf/tessdata/"

RUNNER="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
TESTS="001_CyvaRex/tests/CyvaRex.Tests/bin/Debug/CyvaRex.Tests.dll
002_proGemMDBSync/tests/proGemMDBSync.Tests/bin/Debug/proGemMDBSync.Tests.dll
003_proHighlightAlarm/tests/proHighlightAlarm.Tests/bin/Debug/proHighlightAlarm.Tests.dll
004_TesseractOCR/tests/TesseractOCR.Tests/bin/Debug/TesseractOCR.Tests.dll"

passed=0; failed=0; broken=0
for dll in $TESTS; do
  dir=$(dirname "$dll"); name=$(basename "$dll")
  rm -f "$dir/results.xml"
  # A process that used System.Messaging may not exit after its Main returns: the runner writes
  # its results first, so a run that outlives its time is ended and its results still read.
  # A fresh HOME gives Mono's file dialogs a fresh last-used folder.
  mkdir -p "$CDRIVE_ROOT/home"
  (cd "$dir" && HOME="$CDRIVE_ROOT/home" LD_PRELOAD="$ROOT/stubs/cdrive/libcdrive.so" timeout -k 5 1200 \
     xvfb-run -a -s "-screen 0 1400x900x24" mono "$RUNNER" "$name" -noshadow -xml results.xml) || true
  if [ -f "$dir/results.xml" ]; then
    p=$(grep -o '<assembly [^>]*' "$dir/results.xml" | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*')
    f=$(grep -o '<assembly [^>]*' "$dir/results.xml" | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*')
    passed=$((passed + p)); failed=$((failed + f))
  else
    echo "$name: no results"; broken=$((broken + 1))
  fi
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$broken" -eq 0 ]
