# Stand-in for the field devices (not rebuilt): Debian's pymodbus server on 127.0.0.1.
#   /usr/bin/python3 stubs/modbus_device.py PORT        a Modbus TCP device
#   /usr/bin/python3 stubs/modbus_device.py PORT rtu    a DTU: Modbus RTU frames (station, CRC) over TCP
# An address HOST:PORT binds another loopback address.
# 1000 coils and 1000 holding registers; the discrete inputs read the coils and the input
# registers read the holding registers, as if each output were wired back to an input. Each
# request takes 10 ms, as on a device's network.
import sys, time
from pymodbus.server import StartTcpServer
from pymodbus.transaction import ModbusSocketFramer, ModbusRtuFramer
from pymodbus.datastore import ModbusSequentialDataBlock, ModbusSlaveContext, ModbusServerContext

bits, words = ModbusSequentialDataBlock(0, [0] * 1000), ModbusSequentialDataBlock(0, [0] * 1000)


class Device(ModbusSlaveContext):
    def validate(self, fc_as_hex, address, count=1):
        time.sleep(0.01)
        return super().validate(fc_as_hex, address, count)


device = Device(di=bits, co=bits, hr=words, ir=words, zero_mode=True)
host, port = sys.argv[1].rsplit(":", 1) if ":" in sys.argv[1] else ("127.0.0.1", sys.argv[1])
framer = ModbusRtuFramer if sys.argv[2:] == ["rtu"] else ModbusSocketFramer
StartTcpServer(context=ModbusServerContext(slaves=device, single=True), address=(host, int(port)), framer=framer)
