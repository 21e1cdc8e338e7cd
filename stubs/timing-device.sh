#!/bin/bash
# Stand-in for the timing device: a virtual serial line made with socat. The program's end is
# /dev/ttyUSB0, listed among the machine's serial ports; timing lines written to the device's
# end, /tmp/timing-device, arrive there. It also builds ptyioctl.so (see ptyioctl.c), which
# the program is started with as LD_PRELOAD so that it can open the pty.
set -e
cd "$(dirname "$0")"
command -v socat >/dev/null || { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y socat; }
gcc -shared -fPIC -o ptyioctl.so ptyioctl.c -ldl
pkill -f 'link=/dev/ttyUSB0' || true
setsid socat pty,raw,echo=0,link=/dev/ttyUSB0 pty,raw,echo=0,link=/tmp/timing-device </dev/null >/dev/null 2>&1 &
while [ ! -e /dev/ttyUSB0 ] || [ ! -e /tmp/timing-device ]; do sleep 0.1; done
