#!/usr/bin/env bash
# Starts CyroTra against the stand-in box (stubs/BoxStub, not a real receiver): the box on TCP
# 127.0.0.1:PORT (the ATC-1000 way in), socat joining a pty linked as /dev/ttyUSB0 to it (the serial
# way in), placeholder install files beside the program where there are none, then the program.
# Usage: bash stubs/start.sh [maxi|orig] [PORT]   (needs a display: Xvfb :99 & export DISPLAY=:99)
set -u
cd "$(dirname "$0")/.."
mode=${1:-maxi}
port=${2:-4001}
dotnet build src -c Release -nologo -v q >/dev/null || exit 1
dotnet build stubs/BoxStub -c Release -nologo -v q >/dev/null || exit 1
gcc -shared -fPIC -o stubs/ptyshim.so stubs/ptyshim.c -ldl || exit 1
app=src/bin/Release/net48
mkdir -p /tmp/boxstub-usb
# Placeholders of the sizes the program checks; their CRC differs from the real files, and the program says so.
for f in urecoverAT_700.app:30408704 uflasherHDbox.app:327680 ubootflasherOrg.app:589824 ubootflasherMini.app:65313; do
    [ -f "$app/${f%%:*}" ] || head -c "${f##*:}" /dev/urandom > "$app/${f%%:*}"
done
mono stubs/BoxStub/bin/Release/net48/BoxStub.exe "$port" /tmp/boxstub-usb "$mode" &
box=$!
(while kill -0 $box 2>/dev/null; do
    socat PTY,link=/dev/ttyUSB0,raw,echo=0,waitslave TCP:127.0.0.1:"$port" 2>/dev/null; sleep 0.5
done) &
trap 'kill $box 2>/dev/null' EXIT
sleep 1
MONO_IOMAP=all LD_PRELOAD="$PWD/stubs/ptyshim.so" mono "$app/CyroTra.exe"
