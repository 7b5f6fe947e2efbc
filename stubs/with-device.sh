#!/bin/bash
# Runs a command beside the device stand-in: builds the preload library (ptyioctl.c) and the
# stand-in (Device.vb), makes two socat pseudo-terminal pairs, starts the stand-in on one end of
# the first and runs the command with the preload library and MONO_IOMAP=all. TS620_PORT names
# the port the stand-in answers on; TS620_WIRE and TS620_PEER are the ends of the second pair.
set -e
stubs=$(cd "$(dirname "$0")" && pwd)
dir=$(mktemp -d)
gcc -shared -fPIC -o "$dir/ptyioctl.so" "$stubs/ptyioctl.c" -ldl
dotnet build -v q -o "$dir/device" "$stubs/Device.vbproj" >/dev/null
socat pty,raw,echo=0,link="$dir/device-end" pty,raw,echo=0,link="$dir/port" & pair1=$!
socat pty,raw,echo=0,link="$dir/wire" pty,raw,echo=0,link="$dir/peer" & pair2=$!
trap 'kill $pair1 $pair2 $device 2>/dev/null; rm -rf "$dir"' EXIT
sleep 1
export LD_PRELOAD="$dir/ptyioctl.so" MONO_IOMAP=all TS620_PORT="$dir/port" TS620_WIRE="$dir/wire" TS620_PEER="$dir/peer"
mono "$dir/device/Device.exe" "$dir/device-end" & device=$!
echo "Device stand-in: type $TS620_PORT into the port field"
"$@"
