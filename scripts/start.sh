#!/usr/bin/env bash
# The start command: prepares the machine, builds, and runs the program on $DISPLAY, or under
# Xvfb where there is none; the services stop when it ends.
source "$(dirname "$0")/setup.sh"

program=src/bin/Release/net48/CentralMatriculas.exe
if [ -n "${DISPLAY:-}" ]; then
    mono "$program"
else
    xvfb-run -a mono "$program"
fi
