#!/bin/bash
# Starts one program of the kit under Mono, with drive C: at $CDRIVE_ROOT (default /srv/C).
# Usage: ./run.sh 001|002|003|004   (on the X display named by $DISPLAY; build first)
set -e
cd "$(dirname "$0")"
ROOT="$PWD"
case "$1" in
  001) dir=001_CyvaRex/src/CyvaRex/bin/Debug; exe=CyvaRex.exe ;;
  002) dir=002_proGemMDBSync/src/bin/Debug; exe=proGemMDBSync.exe ;;
  003) dir=003_proHighlightAlarm/src/bin/Debug; exe=proHighlightAlarm.exe ;;
  004) dir=004_TesseractOCR/src/Tesseract_OCR/bin/Debug; exe=Tesseract_OCR.exe ;;
  *) echo "usage: $0 001|002|003|004" >&2; exit 2 ;;
esac
export CDRIVE_ROOT="${CDRIVE_ROOT:-/srv/C}"
export LD_PRELOAD="$ROOT/stubs/cdrive/libcdrive.so"
cd "$dir"
exec mono "$exe"
