#!/usr/bin/env bash
# Starts the TraceService stand-in (and its FTP host) in the background on 127.0.0.1.
# Port: $TRACESERVICE_PORT (default 8091). Needs a build of Skate.sln first.
here=$(cd "$(dirname "$0")" && pwd)
port=${TRACESERVICE_PORT:-8091}
cp "$here/../AsmxHost/bin/Debug/AsmxHost.exe" "$here/site/bin/"
nohup mono "$here/site/bin/AsmxHost.exe" "$here/site" "$port" > "$here/site/host.log" 2>&1 &
echo $! > "$here/site/host.pid"
for i in $(seq 1 50); do
  curl -s -o /dev/null "http://127.0.0.1:$port/TraceService.asmx" && break
  sleep 0.2
done
echo "http://127.0.0.1:$port/TraceService.asmx"
