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
  # A fresh HOME gives Mono's file dialogs a fresh last-used folder.
  mkdir -p "$CDRIVE_ROOT/home"
  log="$CDRIVE_ROOT/$name.log"
  (cd "$dir" && HOME="$CDRIVE_ROOT/home" LD_PRELOAD="$ROOT/stubs/cdrive/libcdrive.so" \
     xvfb-run -a -s "-screen 0 1400x900x24" timeout -k 5 1200 mono "$RUNNER" "$name" -noshadow -verbose -xml results.xml) > "$log" 2>&1 &
  run=$!
  # The runner writes its results only after it has unloaded the tests' AppDomain, and under Mono
  # that unload can wait for ever on a thread that does not abort. A run whose tests have all
  # finished gets a minute for it; then it is ended and its counts are read from the runner's own
  # lines.
  waited=0
  while kill -0 $run 2>/dev/null; do
    sleep 1
    if grep -q "^  Finished: " "$log"; then waited=$((waited + 1)); fi
    if [ $waited -ge 60 ]; then
      pkill -KILL -f "^mono .*xunit.console.exe $name" || true
    fi
  done
  wait $run || true
  grep -v '\[STARTING\]' "$log" || true
  if [ -f "$dir/results.xml" ]; then
    p=$(grep -o '<assembly [^>]*' "$dir/results.xml" | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*')
    f=$(grep -o '<assembly [^>]*' "$dir/results.xml" | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*')
    passed=$((passed + p)); failed=$((failed + f))
  elif grep -q "^  Finished: " "$log"; then
    f=$(grep -c '\[FAIL\]$' "$log" || true)
    p=$(( $(grep -c '\[FINISHED\] Time:' "$log" || true) - f ))
    echo "$name: results read from the runner's lines: $p passed, $f failed"
    passed=$((passed + p)); failed=$((failed + f))
  else
    echo "$name: no results"; broken=$((broken + 1))
  fi
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$broken" -eq 0 ]
