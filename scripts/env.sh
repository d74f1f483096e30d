# Sourced by the scripts: Mono settings, and a virtual display where there is none.
export MONO_IOMAP=all
if [ -z "$DISPLAY" ]; then
  export DISPLAY=:77
  if ! pgrep -f "Xvfb :77" >/dev/null; then
    Xvfb :77 -screen 0 1280x1024x24 >/dev/null 2>&1 &
    sleep 1
  fi
fi
