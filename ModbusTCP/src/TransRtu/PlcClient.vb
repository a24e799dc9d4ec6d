Option Strict Off
Option Explicit On

Namespace TransRtu
''' <summary>
''' Modbus RTU frames (station, function, data, CRC-16) over a TCP connection to a DTU. Linking,
''' the checks and the connection table are ModbusTCP.PlcClient's; each call names the station.
''' </summary>
Public Class PlcClient
    Inherits ModbusTCP.PlcClient

    Public Shadows Enum PlcMemory
        Coil = ModbusTCP.PlcClient.PlcMemory.DQ
        Register = ModbusTCP.PlcClient.PlcMemory.HR
    End Enum

    Public Shadows Enum DataType
        ''' <summary>One word a value, handed over as a signed Int16.</summary>
        [UInteger] = ModbusTCP.PlcClient.DataType.INT16
    End Enum

    Public Overloads Function CmdRead(Handle As IntPtr, Station As UShort, Memory As PlcMemory, ValType As DataType, Address As UShort, Count As UShort, ByRef Redata() As Object) As Short
        SetStation(Handle, Station)
        Return MyBase.CmdRead(Handle, Memory, ValType, Address, Count, Redata)
    End Function

    Public Overloads Function CmdWrite(Handle As IntPtr, Station As UShort, Memory As PlcMemory, ValType As DataType, Address As UShort, Count As UShort, ByRef Data() As Object) As Short
        SetStation(Handle, Station)
        Return MyBase.CmdWrite(Handle, Memory, ValType, Address, Count, Data)
    End Function

    Private Sub SetStation(Handle As IntPtr, Station As UShort)
        Dim slot As Short = PlcInterop.PlcNativeApi.SlotOf(Handle)
        If slot >= 0 Then PlcInterop.PlcNativeApi.RTU_Station(slot) = Station
    End Sub

End Class
End Namespace
