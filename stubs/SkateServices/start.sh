#!/bin/sh
# Starts the SkateServices stand-in server (built beforehand into site/bin) in the background on
# 127.0.0.1 and prints its URL. Usage: start.sh [port] [data folder]; defaults from
# site/bin/SkateServicesStub.exe.config (8092, data/). The process id goes to server-<port>.pid
# here, the server's output to server-<port>.log. Builds nothing.
DIR=$(cd "$(dirname "$0")" && pwd)
PORT=${1:-$(sed -n 's/.*key="Port" value="\([0-9]*\)".*/\1/p' "$DIR/site/bin/SkateServicesStub.exe.config")}
URL="http://127.0.0.1:$PORT/skateservices/skateservices.asmx"
if [ -n "$2" ]; then DATA=$(cd "$2" && pwd); else DATA=""; fi
nohup mono "$DIR/site/bin/SkateServicesStub.exe" "$PORT" $DATA > "$DIR/server-$PORT.log" 2>&1 &
echo $! > "$DIR/server-$PORT.pid"
i=0
while [ $i -lt 60 ]; do
  if curl -s -o /dev/null "$URL?WSDL"; then echo "$URL"; exit 0; fi
  if ! kill -0 "$(cat "$DIR/server-$PORT.pid")" 2>/dev/null; then cat "$DIR/server-$PORT.log" >&2; exit 1; fi
  i=$((i+1)); sleep 0.5
done
echo "SkateServices stand-in did not answer on $URL" >&2
exit 1
