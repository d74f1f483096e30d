# Sourced by the scripts: Mono settings, and a virtual display of this run's own where there is none.
export MONO_IOMAP=all
if [ -z "$DISPLAY" ]; then
  n=90
  while [ -e /tmp/.X11-unix/X$n ] || [ -e /tmp/.X$n-lock ]; do n=$((n + 1)); done
  Xvfb :$n -screen 0 1280x1024x24 >/dev/null 2>&1 &
  xvfb_pid=$!
  trap 'kill $xvfb_pid 2>/dev/null' EXIT
  export DISPLAY=:$n
  for i in 1 2 3 4 5 6 7 8 9 10; do [ -e /tmp/.X11-unix/X$n ] && break; sleep 0.5; done
fi
