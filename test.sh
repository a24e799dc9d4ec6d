#!/bin/bash
# Builds everything, starts the device stand-ins and runs all tests.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build OPCServer.sln
/usr/bin/python3 stubs/modbus_device.py 15502 & DEVICE=$!
/usr/bin/python3 stubs/modbus_device.py 15503 rtu & DTU=$!
trap 'kill $DEVICE $DTU' EXIT
for port in 15502 15503; do
  timeout 20 bash -c "until (echo > /dev/tcp/127.0.0.1/$port) 2>/dev/null; do sleep 0.2; done"
done
MONO_IOMAP=all xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe tests/bin/Debug/net48/Tests.dll -noappdomain
