#!/usr/bin/env bash
# Stand-in serial controller: a pseudo-terminal linked as the port $1 (/dev/ttyS9), which sends
# one carriage return each time the port is opened and appends all it is sent to the file $2.
port=${1:-/dev/ttyS9}
log=${2:-serial.bin}
while true; do
  socat pty,raw,echo=0,link="$port",wait-slave SYSTEM:"printf '\r'; cat >> '$log'" 2>/dev/null || sleep 1
done
