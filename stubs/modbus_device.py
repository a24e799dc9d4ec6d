# Stand-in for the field devices (not rebuilt): Debian's pymodbus server on 127.0.0.1.
#   /usr/bin/python3 stubs/modbus_device.py PORT        a Modbus TCP device
#   /usr/bin/python3 stubs/modbus_device.py PORT rtu    a DTU: Modbus RTU frames (station, CRC) over TCP
# 1000 coils and 1000 holding registers; the discrete inputs read the coils and the input
# registers read the holding registers, as if each output were wired back to an input.
import sys
from pymodbus.server import StartTcpServer
from pymodbus.transaction import ModbusSocketFramer, ModbusRtuFramer
from pymodbus.datastore import ModbusSequentialDataBlock, ModbusSlaveContext, ModbusServerContext

bits, words = ModbusSequentialDataBlock(0, [0] * 1000), ModbusSequentialDataBlock(0, [0] * 1000)
device = ModbusSlaveContext(di=bits, co=bits, hr=words, ir=words, zero_mode=True)
framer = ModbusRtuFramer if sys.argv[2:] == ["rtu"] else ModbusSocketFramer
StartTcpServer(context=ModbusServerContext(slaves=device, single=True), address=("127.0.0.1", int(sys.argv[1])), framer=framer)
