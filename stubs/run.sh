#!/usr/bin/env bash
# Runs a command beside the stand-ins, without ever touching the machine's own serial ports.
# The command runs in a private mount namespace whose /dev holds only null, zero, random, urandom,
# tty, full, pts, ptmx, shm, fd and the stand-in ports /dev/ttyUSB0, /dev/ttyUSB1, ... (links to
# pseudo-terminals made by socat), so the program's port list shows just those.
# It builds what it needs first: the pty shim and the user32 stand-in (gcc), and StationStub.
#
# Usage: stubs/run.sh [--station "STUB ARGS"]... [--sniffer] [--] COMMAND [ARGS...]
#   --station "ARGS"  one more station stand-in (ARGS: --model NAME, --address N) on its own port:
#                     the first on /dev/ttyUSB0, the next on /dev/ttyUSB1, ...
#   --sniffer         the program's port /dev/ttyUSB0 leads to /dev/ttyUSB1 (sniffer Port 1), and
#                     /dev/ttyUSB2 (sniffer Port 2) leads to the first station.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)

if [ -z "${STUBS_PRIVATE_DEV:-}" ]; then
  exec unshare -m env STUBS_PRIVATE_DEV=1 "$0" "$@"
fi

mkdir -p "$here/bin"
[ -f "$here/bin/ptyshim.so" ] || gcc -shared -fPIC -O2 -o "$here/bin/ptyshim.so" "$here/native/ptyshim.c" -ldl
[ -f "$here/bin/libuser32.dll.so" ] || gcc -shared -fPIC -O2 -o "$here/bin/libuser32.dll.so" "$here/native/user32.c"
[ -f "$here/bin/StationStub.exe" ] || dotnet build -nologo -v q "$here/StationStub" -o "$here/bin" >&2

stations=() sniffer=0
while [ $# -gt 0 ]; do
  case "$1" in
    --station) stations+=("$2"); shift 2 ;;
    --sniffer) sniffer=1; shift ;;
    --) shift; break ;;
    *) break ;;
  esac
done

# The private /dev.
mount --make-rprivate /
dev=$(mktemp -d)
mount -t tmpfs -o mode=755 stubs-dev "$dev"
for node in null zero random urandom tty full; do
  touch "$dev/$node"
  mount --bind "/dev/$node" "$dev/$node"
done
mkdir "$dev/pts" "$dev/shm"
mount --bind /dev/pts "$dev/pts"
mount --bind /dev/shm "$dev/shm"
ln -s /proc/self/fd "$dev/fd"
ln -s pts/ptmx "$dev/ptmx"
mount --move "$dev" /dev

export LD_PRELOAD="$here/bin/ptyshim.so" LD_LIBRARY_PATH="$here/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
export STATION_STUB="$here/bin/StationStub.exe"
ends=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null || true' EXIT

pair() { # $1, $2: the two ends to link
  socat "pty,link=$1,raw,echo=0" "pty,link=$2,raw,echo=0" &
  for _ in $(seq 50); do [ -e "$1" ] && [ -e "$2" ] && return; sleep 0.1; done
  echo "socat did not make $1 and $2" >&2; exit 1
}

port=0
if [ $sniffer = 1 ]; then
  pair /dev/ttyUSB0 /dev/ttyUSB1
  port=2
fi
for i in "${!stations[@]}"; do
  pair "/dev/ttyUSB$port" "$ends/station$i"
  # shellcheck disable=SC2086
  mono "$STATION_STUB" "$ends/station$i" ${stations[$i]} &
  port=$((port + 1))
done

"$@"
