#!/usr/bin/env bash
# Starts AlbeRia with the stand-ins of stubs/: builds, starts the Core stand-in (stubs/CoreServer), the RFID
# reader stand-in (stubs/RfidReader) and the local HTTP answer (stubs/HttpAnswer: the external address and the
# load drawings), puts the stand-ins' config (stubs/AlbeRia.config) where AppConfig reads it, runs AlbeRia.exe
# (under xvfb-run when there is no display) and stops the stand-ins when it exits.
# Environment: SKIP_BUILD=1 skips the build; RUN_DIR (default /tmp/alberia-run) gets the stand-ins' logs and
# the reader's input pipe: write the reader's command lines to $RUN_DIR/reader.in to put tags into its field or take
# them out (e.g. echo "add <PC hex> <EPC hex>" > $RUN_DIR/reader.in; "remove <EPC hex>"; see stubs/RfidReader);
# READER_ARGS are passed to the reader stand-in.
set -euo pipefail
ROOT="$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)"
RUN_DIR="${RUN_DIR:-/tmp/alberia-run}"
# AppConfig's folder: CommonApplicationData (/usr/share under Mono) / company / product.
CONFIG_DIR="${ALBERIA_CONFIG_DIR:-/usr/share/AlbeRia/AlbeRia}"
export MONO_IOMAP=all

if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null; then
  apt-get update && apt-get install -y mono-complete xvfb xauth
fi

if [ -z "${SKIP_BUILD:-}" ]; then
  dotnet build "$ROOT/AlbeRia.sln" -nologo -v q
  for proj in "$ROOT/AlbeRia/AlbeRia.csproj" "$ROOT"/stubs/CoreServer/*.*proj "$ROOT"/stubs/RfidReader/*.*proj; do
    grep -q "$(basename "$proj")" "$ROOT/AlbeRia.sln" || dotnet build "$proj" -nologo -v q
  done
fi

exe() { ls "$ROOT/$1"/bin/Debug/net48/*.exe | head -n 1; }
wait_port() {
  for _ in $(seq 100); do
    (exec 9<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0
    sleep 0.2
  done
  echo "start.sh: nothing answers on 127.0.0.1:$1 ($2); see $RUN_DIR" >&2
  return 1
}

PIDS=()
stop_stand_ins() {
  exec 8>&- 2>/dev/null || true
  for pid in "${PIDS[@]}"; do kill "$pid" 2>/dev/null || true; done
  for pid in "${PIDS[@]}"; do wait "$pid" 2>/dev/null || true; done
}
trap stop_stand_ins EXIT
trap 'exit 130' INT TERM

mkdir -p "$RUN_DIR"
python3 "$ROOT/stubs/HttpAnswer/http_answer.py" --port 80 >"$RUN_DIR/http.log" 2>&1 &
PIDS+=($!)
CORE_EXE="$(exe stubs/CoreServer)"
(cd "$(dirname "$CORE_EXE")" && exec mono "$CORE_EXE") >"$RUN_DIR/core.log" 2>&1 &
PIDS+=($!)
rm -f "$RUN_DIR/reader.in" && mkfifo "$RUN_DIR/reader.in"
READER_EXE="$(exe stubs/RfidReader)"
# shellcheck disable=SC2086
(cd "$(dirname "$READER_EXE")" && exec mono "$READER_EXE" ${READER_ARGS:-}) <"$RUN_DIR/reader.in" >"$RUN_DIR/reader.log" 2>&1 &
PIDS+=($!)
exec 8>"$RUN_DIR/reader.in"   # held open, so the reader's input stays open while AlbeRia runs
wait_port 80 "HTTP answer"
wait_port 20051 "Core stand-in"

# The stand-ins' config goes in place once; on later starts the saved settings stay, only the stand-ins' addresses and the GPS loopback switch are set.
mkdir -p "$CONFIG_DIR"
[ -f "$CONFIG_DIR/AlbeRia.config" ] || cp "$ROOT/stubs/AlbeRia.config" "$CONFIG_DIR/AlbeRia.config"
for key in RFIDReaderIPAddress LocationLoopbackEnabled ExternalIPAddressServer PDFPrefix GoogleMapsIconURL; do
  line="$(grep "key=\"$key\"" "$ROOT/stubs/AlbeRia.config")"
  sed -i "s#^.*key=\"$key\".*\$#${line//&/\\&}#" "$CONFIG_DIR/AlbeRia.config"
done

APP="$ROOT/AlbeRia/bin/Debug/net48/AlbeRia.exe"
cd "$(dirname "$APP")"
status=0
if [ -n "${DISPLAY:-}" ]; then mono "$APP" "$@" || status=$?; else xvfb-run -a mono "$APP" "$@" || status=$?; fi
exit "$status"
