#!/usr/bin/env bash
# Makes the serial pair for a run in place of a USB serial adapter and a unit's cable: a socat pty
# pair whose one end is linked as /dev/ttyUSBn (which Mono's SerialPort.GetPortNames lists) and
# whose other end is for the device stand-in, and builds ptyshim.so, which Mono needs
# (LD_PRELOAD) to open a pty. Usage: serialpair.sh [/dev/ttyUSB7] [/tmp/devport]
# It prints the LD_PRELOAD setting to use and leaves socat running; kill it to end the pair.
set -e
here=$(cd "$(dirname "$0")" && pwd)
app=${1:-/dev/ttyUSB7}; dev=${2:-/tmp/devport}
mkdir -p "$here/bin"
[ "$here/bin/ptyshim.so" -nt "$here/ptyshim.c" ] || gcc -shared -fPIC -o "$here/bin/ptyshim.so" "$here/ptyshim.c" -ldl
socat pty,raw,echo=0,link="$app" pty,raw,echo=0,link="$dev" >/dev/null 2>&1 &
for i in $(seq 50); do [ -e "$app" ] && [ -e "$dev" ] && break; sleep 0.1; done
echo "export LD_PRELOAD=$here/bin/ptyshim.so   # socat pid $!: $app <-> $dev"
