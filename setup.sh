#!/bin/bash
# One-time (and idempotent) setup of a machine for the kit: packages, services, databases,
# host names, the folder that stands for drive C:, the OCR model, and the device stand-ins.
# Run as root from the repository root: ./setup.sh
set -e
cd "$(dirname "$0")"
export CDRIVE_ROOT="${CDRIVE_ROOT:-/srv/C}"

PKGS="mono-complete libgdiplus xvfb xauth x11-apps xdotool imagemagick mariadb-server rabbitmq-server
      mosquitto mosquitto-clients libtesseract5 liblept5 tesseract-ocr-eng sqlite3 libsqlite3-0 gcc"
missing=""
for p in $PKGS; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
command -v npm >/dev/null || missing="$missing npm"   # the machine's Node.js usually brings it
if [ -n "$missing" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi

# Host names of the code's connection strings point at this machine.
for h in db.example sensor-db.example; do
  grep -qE "[[:space:]]$h([[:space:]]|\$)" /etc/hosts || echo "127.0.0.1 $h" >> /etc/hosts
done

# Services: MariaDB, RabbitMQ (System.Messaging under Mono), mosquitto (MQTT).
mysqladmin ping >/dev/null 2>&1 || service mariadb start >/dev/null
rabbitmqctl -q status >/dev/null 2>&1 || service rabbitmq-server start >/dev/null
pgrep -x mosquitto >/dev/null || mosquitto -d
for i in $(seq 30); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
mysql -uroot < db/schema.sql

# Drive C: (see stubs/cdrive) and what the programs find there.
for d in Infinite/Alarm Infinite/RawAlarm ProgramData/MyInf/tessdata ProgramData/Infinite QGEMService; do
  mkdir -p "$CDRIVE_ROOT/$d"
done
# The saved settings (shared by 001 and 003), pointed at this machine: the image store, the
# frame grabber's and the IO card's ports (the stand-ins below).
SETTINGS="$CDRIVE_ROOT/ProgramData/Infinite/Settings.xml"
[ -f "$SETTINGS" ] || sed -e 's#<ImageStore />#<ImageStore>C:\\Infinite\\RawAlarm\\</ImageStore>#' \
  -e 's#<ComPort />#<ComPort>/dev/ttyUSB0</ComPort>#' -e 's#<IOPort>COM5</IOPort>#<IOPort>/dev/ttyUSB1</IOPort>#' \
  003_proHighlightAlarm/src/Settings.xml > "$SETTINGS"
[ -f "$CDRIVE_ROOT/QGEMService/GEM.mdb" ] || sqlite3 "$CDRIVE_ROOT/QGEMService/GEM.mdb" < stubs/OleDb/secs_alarm.sql

# English model with the legacy engine (EngineMode.TesseractOnly), from the npm registry.
MODEL=stubs/tessdata/eng.traineddata
if [ ! -f "$MODEL" ]; then
  mkdir -p stubs/tessdata
  tmp=$(mktemp -d)
  (cd "$tmp" && npm pack -q @tesseract.js-data/eng@1.0.0 >/dev/null && tar xzf tesseract.js-data-eng-1.0.0.tgz)
  gunzip -c "$tmp/package/4.0.0/eng.traineddata.gz" > "$MODEL"
  rm -rf "$tmp"
fi
cp -f "$MODEL" "$CDRIVE_ROOT/ProgramData/MyInf/tessdata/eng.traineddata"

# Build, then start the stand-ins: frame grabber on /dev/ttyUSB0, IO card on /dev/ttyUSB1,
# machine software on localhost:9100 (App.config of 001). Logs in /tmp/kit-*.log.
./build.sh
start() {
  pgrep -f "$1" >/dev/null && return
  setsid nohup mono "$@" > "/tmp/kit-$(basename "$1" .exe).log" 2>&1 < /dev/null &
}
start stubs/FrameGrabber/bin/Debug/FrameGrabber.exe /dev/ttyUSB0
start stubs/IOCard/bin/Debug/IOCard.exe /dev/ttyUSB1
start stubs/MachineSoftware/bin/Debug/MachineSoftware.exe 9100
echo "setup done (drive C: is $CDRIVE_ROOT)"
