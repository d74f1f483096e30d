# Sourced by the scripts: Mono settings, and a virtual display of this run's own where there is none.
export MONO_IOMAP=all
# Mono sends varchar text in the locale's encoding where the stand-in's collation names no code page.
export LC_ALL=C.UTF-8
if [ -z "$DISPLAY" ]; then
  # Xvfb picks a free display itself and writes its number once it accepts connections.
  f=$(mktemp)
  Xvfb -displayfd 3 -noreset -screen 0 1280x1024x24 3>"$f" >/dev/null 2>&1 &
  xvfb_pid=$!
  trap 'kill $xvfb_pid 2>/dev/null' EXIT
  for i in $(seq 1 60); do [ -s "$f" ] && break; sleep 0.5; done
  export DISPLAY=:$(cat "$f"); rm -f "$f"
fi
