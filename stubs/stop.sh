#!/usr/bin/env bash
# Stops the stand-ins that stubs/start.sh started.
for f in /tmp/dental-sqlserver.pid /tmp/dental-service.pid; do
  [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null; rm -f "$f"
done
exit 0
