#!/bin/bash
# Builds everything, starts the device stand-ins and runs all tests.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build OPCServer.sln
/usr/bin/python3 stubs/modbus_device.py 15502 & DEVICE=$!
/usr/bin/python3 stubs/modbus_device.py 127.0.0.2:15503 rtu & DTU=$!
trap 'kill $DEVICE $DTU' EXIT
for port in 1:15502 2:15503; do
  timeout 20 bash -c "until (echo > /dev/tcp/127.0.0.${port%%:*}/${port#*:}) 2>/dev/null; do sleep 0.2; done"
done
cd tests/bin/Debug/net48
MONO_IOMAP=all xvfb-run -a mono xunit.console.exe Tests.dll -noappdomain -parallel none
