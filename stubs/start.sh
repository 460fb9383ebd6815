#!/usr/bin/env bash
# Starts Win-PingPong with its stand-ins: two pseudo-terminal pairs (socat) whose program-side ends
# are /dev/ttyUSBpp1 and /dev/ttyUSBpp2, the radio and sensor stand-in on the far ends with the
# sample log, and the program through the DataReceived stand-in with the modem-line library.
# Stops what it started when the window closes.
set -e
cd "$(dirname "$0")"
[ -f modemlines.so ] || cc -shared -fPIC -o modemlines.so modemlines.c -ldl
[ -f DataReceived/bin/Debug/net48/DataReceived.exe ] && [ -f Radio/bin/Debug/net48/Radio.exe ] || dotnet build ../WinPingPong.slnx
far=$(mktemp -d)
socat pty,raw,echo=0,link=/dev/ttyUSBpp1 pty,raw,echo=0,link="$far/1" & pids=$!
socat pty,raw,echo=0,link=/dev/ttyUSBpp2 pty,raw,echo=0,link="$far/2" & pids="$pids $!"
trap 'kill $pids 2>/dev/null; rm -rf "$far"' EXIT
while [ ! -e "$far/1" ] || [ ! -e "$far/2" ]; do sleep 0.1; done
mono Radio/bin/Debug/net48/Radio.exe "$far/1" "$far/2" sample.log & pids="$pids $!"
LANG=ja_JP.UTF-8 LD_PRELOAD="$PWD/modemlines.so" mono DataReceived/bin/Debug/net48/DataReceived.exe
