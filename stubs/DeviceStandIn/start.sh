#!/bin/bash
# Device stand-in (not part of the product): starts played devices of the suite on loopback
# addresses (127.0.0.x), so that the main program and CAPDebugger can be run without hardware.
#
# Usage: start.sh [--fresh] [DEVICE ...]      (default: every folder of devices/)
#   Each device runs from a copy of devices/DEVICE in $STANDIN_RUN (default: run/ beside this
#   script); the copy keeps what the tool writes and the commands.log. --fresh starts from new
#   copies. Builds the stand-in when needed, starts one FTP server per device (ftp_server.py,
#   Debian's python3-pyftpdlib) and the stand-in (UDP setup port, Telnet, TCP file port).
#   Runs until stopped (Ctrl+C or kill of this script).
# Needs: mono, python3-pyftpdlib, the .NET SDK for the build; root for ports 21 and 23 (or other
# ports in the devices' standin.ini).
set -e
HERE=$(cd "$(dirname "$0")" && pwd)
RUN=${STANDIN_RUN:-$HERE/run}
FRESH=0
if [ "$1" = "--fresh" ]; then FRESH=1; shift; fi
if [ $# -gt 0 ]; then NAMES=("$@"); else NAMES=($(ls "$HERE/devices")); fi

EXE=$HERE/bin/Debug/DeviceStandIn.exe
if [ ! -f "$EXE" ] || [ -n "$(find "$HERE" -maxdepth 1 \( -name '*.vb' -o -name '*.vbproj' \) -newer "$EXE")" ]; then
  (cd "$HERE" && dotnet build -nologo -clp:ErrorsOnly)
fi

mkdir -p "$RUN"
FOLDERS=()
for NAME in "${NAMES[@]}"; do
  SRC=$HERE/devices/$NAME
  DST=$RUN/$NAME
  if [ ! -f "$SRC/standin.ini" ]; then echo "start.sh: no device '$NAME' in $HERE/devices" >&2; exit 1; fi
  if [ $FRESH = 1 ]; then rm -rf "$DST"; fi
  if [ ! -d "$DST" ]; then cp -r "$SRC" "$DST"; fi
  mkdir -p "$DST/data" "$DST/tmp" "$DST/var" "$DST/etc"
  FOLDERS+=("$DST")
done

PIDS=()
cleanup() { trap - EXIT INT TERM; kill "${PIDS[@]}" 2>/dev/null || true; }
trap cleanup EXIT INT TERM
for DEV in "${FOLDERS[@]}"; do
  /usr/bin/python3 "$HERE/ftp_server.py" "$DEV" >"$DEV.ftp.log" 2>&1 &
  PIDS+=($!)
done
mono "$EXE" "${FOLDERS[@]}" &
PIDS+=($!)
wait $!
