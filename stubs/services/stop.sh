#!/bin/sh
# Stops the local map services started by start.sh, by the pid it saved.
PIDFILE=/tmp/ogc-services/server.pid
[ -f "$PIDFILE" ] || exit 0
kill "$(cat "$PIDFILE")" 2>/dev/null
rm -f "$PIDFILE"
