#!/usr/bin/env bash
# Starts the TraceService stand-in (and its FTP host) in the background on 127.0.0.1.
# Port: $TRACESERVICE_PORT (default 8091). Usage: start.sh [data folder]; default site/App_Data.
# Needs a build of Skate.sln first.
here=$(cd "$(dirname "$0")" && pwd)
port=${TRACESERVICE_PORT:-8091}
data=$(cd "${1:-$here/site/App_Data}" && pwd)
nohup mono "$here/site/bin/AsmxHost.exe" "$here/site" "$port" ${1:+"$data"} > "$here/site/host.log" 2>&1 &
echo $! > "$here/site/host.pid"
for i in $(seq 1 50); do
  curl -s -o /dev/null "http://127.0.0.1:$port/TraceService.asmx" && break
  sleep 0.2
done
# FTP host for the recording uploads (Debian's python3-pyftpdlib), with the user and port of Web.config
setting() { sed -n "s/.*key=\"$1\" value=\"\([^\"]*\)\".*/\1/p" "$here/site/Web.config"; }
mkdir -p "$data/ftp/PCCall"
nohup /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p "$(setting FtpPort)" -w -u "$(setting FtpUserName)" -P "$(setting FtpPassword)" \
  -d "$data/ftp" > "$here/site/ftp.log" 2>&1 &
echo $! > "$here/site/ftp.pid"
echo "http://127.0.0.1:$port/TraceService.asmx"
