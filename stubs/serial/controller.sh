#!/usr/bin/env bash
# Stand-in serial controller: a pseudo-terminal linked as the port $1 (/dev/ttyS9) that stays
# across the program's opens and closes, appends all it is sent to the file $2, and keeps a
# carriage return waiting (one every 0.1 s), since the program reads what is waiting right
# after each open and Mono's read waits for at least one byte.
port=${1:-/dev/ttyS9}
log=${2:-serial.bin}
exec socat pty,raw,echo=0,link="$port",ignoreeof SYSTEM:"while printf '\r'; do sleep 0.1; done & cat >> '$log'"
