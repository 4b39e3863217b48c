#!/usr/bin/env bash
# Starts SK0722 as its users start it: sets up the stand-in database (setup.sh), builds, and runs
# SK0722.exe under Mono with the given argument (none: the range screen; 1, 2 or 3: a night run)
# on $DISPLAY, or on a private Xvfb display when none is set.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
bash "$root/stubs/setup.sh"
dotnet build "$root/src/SK0722.vbproj" -nologo -v q
[ -n "${DISPLAY:-}" ] || source "$root/stubs/xvfb.sh"
cd "$root/src/bin/Debug/net48"
MONO_IOMAP=all mono SK0722.exe "$@"
