#!/bin/sh
# Starts the SkateServices stand-in server (built beforehand into site/bin) in the background on
# 127.0.0.1 and prints its URL. Usage: start.sh [port] [data folder]; defaults 8092 and data/ here.
# The process id goes to server-<port>.pid here, the server's output to server-<port>.log. Builds nothing.
DIR=$(cd "$(dirname "$0")" && pwd)
PORT=${1:-8092}
URL="http://127.0.0.1:$PORT/skateservices/skateservices.asmx"
DATA=$(cd "${2:-$DIR/data}" && pwd)
nohup mono "$DIR/site/bin/AsmxHost.exe" "$DIR/site" "$PORT" "$DATA" > "$DIR/server-$PORT.log" 2>&1 &
echo $! > "$DIR/server-$PORT.pid"
i=0
while [ $i -lt 60 ]; do
  if curl -s -o /dev/null "$URL?WSDL"; then echo "$URL"; exit 0; fi
  if ! kill -0 "$(cat "$DIR/server-$PORT.pid")" 2>/dev/null; then cat "$DIR/server-$PORT.log" >&2; exit 1; fi
  i=$((i+1)); sleep 0.5
done
echo "SkateServices stand-in did not answer on $URL" >&2
exit 1
