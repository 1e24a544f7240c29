#!/bin/bash
# Starts the add-on in the point-of-sale host stand-in, with the scale device stand-in on a pty pair
# made by socat: /dev/ttyUSB-scale is the add-on's serial port (choose it in Hardware Options),
# /tmp/scale-dev the device's. The device answers as $SCALE_TYPE (CAS_PD_Series_Type_2 unless set;
# or Magellan_8500_Series) with what is written to the file /tmp/scale-weight, e.g.
# `echo 1.25 > /tmp/scale-weight`, `echo motion > ...`, `echo label 012345678905 > ...`
# (see stubs/ScaleDevice/ScaleDevice.vb). It builds first.
cd "$(dirname "$0")/.." || exit 1
dotnet build GarvoMex.sln -nologo -v q >/dev/null || exit 1
export MONO_IOMAP=all MONO_CONFIG=$(mktemp /tmp/mono-serial.XXXXXX)
trap 'kill $device $socat 2>/dev/null; rm -f "$MONO_CONFIG"' EXIT
trap 'exit 1' INT TERM
sh stubs/ScaleDevice/mono-serial-config.sh "$MONO_CONFIG" || exit 1

rm -f /dev/ttyUSB-scale /tmp/scale-dev
socat pty,raw,echo=0,link=/dev/ttyUSB-scale pty,raw,echo=0,link=/tmp/scale-dev & socat=$!
timeout 5 sh -c 'until [ -e /tmp/scale-dev ]; do sleep 0.1; done' || exit 1
echo 0 > /tmp/scale-weight
mono stubs/ScaleDevice/bin/Debug/net48/ScaleDevice.exe "${SCALE_TYPE:-CAS_PD_Series_Type_2}" /tmp/scale-dev /tmp/scale-weight & device=$!

if [ -z "$DISPLAY" ]; then xvfb=(xvfb-run -a); fi
"${xvfb[@]}" mono stubs/PosHost/bin/Debug/net48/PosHost.exe
