#!/bin/bash
# Stops the site that start.sh started.
run=$(dirname "$0")/.run
for p in nginx fastcgi; do
  [ -f "$run/$p.pid" ] && kill "$(cat "$run/$p.pid")" 2>/dev/null
  rm -f "$run/$p.pid"
done
exit 0
