#!/usr/bin/env bash
# Stops what start.sh started.
here=$(cd "$(dirname "$0")" && pwd)
kill $(cat "$here/site/host.pid" "$here/site/ftp.pid" 2>/dev/null) 2>/dev/null
rm -f "$here/site/host.pid" "$here/site/ftp.pid"
