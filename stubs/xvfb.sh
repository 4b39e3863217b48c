# Sourced by start.sh and tests/run.sh: starts a private Xvfb display (the Windows desktop's
# stand-in) on the first free number from :90, exports DISPLAY and stops it when the shell exits.
n=90
while [ -e /tmp/.X$n-lock ]; do n=$((n + 1)); done
Xvfb :$n -screen 0 1024x768x24 >/dev/null 2>&1 &
trap 'kill $!' EXIT
export DISPLAY=:$n
sleep 1
