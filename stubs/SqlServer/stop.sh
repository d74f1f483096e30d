#!/usr/bin/env bash
# Stand-in for SQL Server (TDS) over MariaDB: stops the TDS stand-in and the private MariaDB server.
here="$(cd "$(dirname "$0")" && pwd)"
D="${WATERCOST_DATA:-$(cd "$here/../.." && pwd)/.data}"
for n in sqlserver mariadb; do
  f="$D/$n.pid"
  if [ -f "$f" ] && kill -0 "$(cat "$f")" 2>/dev/null; then
    p=$(cat "$f"); kill "$p"
    for i in $(seq 1 60); do kill -0 "$p" 2>/dev/null || break; sleep 0.5; done
  fi
  rm -f "$f"
done
