#!/usr/bin/env bash
# Starts the stand-in of the smart-light cloud (CloudStandIn.vb) and points developer-api.govee.com at it,
# so that GoveeGO's fixed URLs reach it. Run as root; running it again restarts the stand-in.
# Usage: bash stubs/start.sh API_KEY DEVICES_FILE
set -euo pipefail
key=$1
devices=$(realpath "$2")
cd "$(dirname "$0")"
host=developer-api.govee.com
grep -q " $host\$" /etc/hosts || echo "127.0.0.1 $host" >> /etc/hosts
certs=$HOME/.config/.mono/httplistener
trusted=/usr/local/share/ca-certificates/cloud-stand-in.crt
if [ ! -f "$trusted" ] || [ ! -f "$certs/443.pvk" ]; then
  mkdir -p "$certs"
  work=$(mktemp -d)
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=$host" \
    -addext "subjectAltName=DNS:$host" -keyout "$work/key.pem" -out "$work/cert.pem" 2>/dev/null
  openssl x509 -in "$work/cert.pem" -outform DER -out "$certs/443.cer"
  openssl rsa -in "$work/key.pem" -outform PVK -pvk-none -out "$certs/443.pvk" 2>/dev/null
  cp "$work/cert.pem" "$trusted"
  update-ca-certificates >/dev/null 2>&1
  rm -r "$work"
fi
dotnet build -c Release -o bin -nologo -v q CloudStandIn.vbproj >/dev/null
pkill -f CloudStandIn.exe && sleep 1
nohup mono bin/CloudStandIn.exe "$key" "$devices" > bin/log 2>&1 &
pid=$!
for _ in $(seq 100); do
  if (exec 3<>/dev/tcp/127.0.0.1/443) 2>/dev/null; then echo "Stand-in serving $host"; exit 0; fi
  kill -0 $pid 2>/dev/null || break
  sleep 0.2
done
cat bin/log
exit 1
