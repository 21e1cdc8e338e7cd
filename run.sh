#!/bin/bash
# Sets up what FENNEREN Timing needs on this machine (Mono, Xvfb, the database server and the
# timing device's stand-in), then runs the tests (`bash run.sh test`) or starts the program
# (`bash run.sh`).
set -e
cd "$(dirname "$0")"
command -v mono >/dev/null && command -v Xvfb >/dev/null ||
    { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete xvfb; }
bash db/setup.sh
bash stubs/timing-device.sh
pgrep -f 'Xvfb :99' >/dev/null || { setsid Xvfb :99 -nolisten tcp </dev/null >/dev/null 2>&1 & sleep 2; }
export DISPLAY="${DISPLAY:-:99}" LD_PRELOAD="$PWD/stubs/ptyioctl.so"
if [ "$1" = test ]; then
    dotnet test tests
else
    dotnet build stubs/Launcher
    exec mono stubs/Launcher/bin/Debug/net48/Launcher.exe
fi
