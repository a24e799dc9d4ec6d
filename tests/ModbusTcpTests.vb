Imports ModbusTCP
Imports Session.ConnectionState

''' <summary>The library against the device stand-ins (stubs/modbus_device.py on 15502, DTU on 15503).</summary>
<Collection("devices")>
Public Class ModbusTcpTests
    Public Const DevicePort As UShort = 15502
    Public Const DtuPort As UShort = 15503
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own PlcClient; Handle is
    ''' shared by Link and Read within a test.
    ''' </summary>
    Private ReadOnly PLC As New PlcClient
    Private Handle As IntPtr

    Private Function Link() As IntPtr
        Assert.Equal(0S, PLC.EntLink("127.0.0.1", 0, "127.0.0.1", DevicePort, "FF-FF-FF-FF", Handle))
        Return Handle
    End Function

    Private Function Read(Memory As PlcClient.PlcMemory, ValType As PlcClient.DataType, Address As UShort, Count As UShort) As Object()
        Dim Data() As Object = Nothing
        ' A non-zero status fails the test at once, so Data is only returned on success.
        Assert.Equal(0S, PLC.CmdRead(Handle, Memory, ValType, Address, Count, Data))
        Return Data
    End Function

    <Fact>
    Public Sub LinkAndUnlink()
        Link()
        ' A fresh link leaves ES_IO_Link False and the exchange limit at 500.
        Assert.False(ES_IO_Link)
        Assert.Equal(500, ES_Exchange_Time)
        Assert.Equal(0S, PLC.DeLink(Handle))
        ' Closing a handle a second time gives -3.
        Assert.Equal(-3S, PLC.DeLink(Handle))
        ' Each check has its own code: -81 for a PC address with three parts, -82 for a device
        ' given by host name, -83 for an unreachable device, and -5 when the link can't be opened.
        Assert.Equal(-81S, PLC.EntLink("127.0.0", 0, "127.0.0.1", DevicePort, "", Handle))
        Assert.Equal(-82S, PLC.EntLink("127.0.0.1", 0, "localhost", DevicePort, "", Handle))
        ' A broadcast address is never pinged (no packet leaves), so the device counts as unreachable.
        Assert.Equal(-83S, PLC.EntLink("127.0.0.1", 0, "255.255.255.255", DevicePort, "", Handle))
        Assert.Equal(-5S, PLC.EntLink("127.0.0.1", 0, "127.0.0.1", 1, "", Handle))
        ' A PC address that is not this machine's can't be bound.
        Assert.Equal(-5S, PLC.EntLink("10.11.12.13", 0, "127.0.0.1", DevicePort, "", Handle))
    End Sub

    <Fact>
    Public Sub WriteAndReadEachArea()
        Link()
        Assert.Equal(0S, PLC.CmdWrite(Handle, PlcClient.PlcMemory.HR, PlcClient.DataType.INT16, 10, 3, {-2S, 7S, 300S}))
        Assert.Equal({-2S, 7S, 300S}, Read(PlcClient.PlcMemory.HR, PlcClient.DataType.INT16, 10, 3))
        ' DR and HR reach the same registers, so the -2 written above reads as 65534 unsigned.
        Assert.Equal({CUShort(65534), 7US}, Read(PlcClient.PlcMemory.DR, PlcClient.DataType.UINT16, 10, 2))
        ' Each DINT32 takes two registers, so these two values fill registers 20 to 23.
        Assert.Equal(0S, PLC.CmdWrite(Handle, PlcClient.PlcMemory.DR, PlcClient.DataType.DINT32, 20, 2, {-100000, 5}))
        Assert.Equal({-100000, 5}, Read(PlcClient.PlcMemory.HR, PlcClient.DataType.DINT32, 20, 2))
        Assert.Equal(0S, PLC.CmdWrite(Handle, PlcClient.PlcMemory.HR, PlcClient.DataType.REAL32, 30, 1, {1.5F}))
        Assert.Equal({1.5F}, Read(PlcClient.PlcMemory.DR, PlcClient.DataType.REAL32, 30, 1))
        ' HEX32 returns the raw bits: 1.5 as a float is &H3FC00000.
        Assert.Equal({&H3FC00000UI}, Read(PlcClient.PlcMemory.HR, PlcClient.DataType.HEX32, 30, 1))
        Assert.Equal(0S, PLC.CmdWrite(Handle, PlcClient.PlcMemory.DQ, PlcClient.DataType.INT16, 5, 3, {1, 0, 1}))
        Assert.Equal({1S, 0S, 1S}, Read(PlcClient.PlcMemory.DQ, PlcClient.DataType.INT16, 5, 3))
        ' DQ and DI reach the same bits, but DI itself can't be written, giving -70.
        Assert.Equal({1S, 0S, 1S}, Read(PlcClient.PlcMemory.DI, PlcClient.DataType.DINT32, 5, 3))
        Assert.Equal(-70S, PLC.CmdWrite(Handle, PlcClient.PlcMemory.DI, PlcClient.DataType.INT16, 5, 1, {1}))
        Assert.Equal(0S, PLC.RegWrite(Handle, PlcClient.PlcMemory.HR, PlcClient.DataType.DINT32, 40, 123456))
        Assert.Equal({123456}, Read(PlcClient.PlcMemory.HR, PlcClient.DataType.DINT32, 40, 1))
        ' Past the device's 1000 registers: its exception 2 (illegal address).
        Assert.Equal(-12S, PLC.CmdRead(Handle, PlcClient.PlcMemory.HR, PlcClient.DataType.INT16, 999, 2, Nothing))
        PLC.DeLink(Handle)
    End Sub

    <Fact>
    Public Sub ByteAndWordSwaps()
        Link()
        Assert.Equal(0S, PLC.CmdWrite(Handle, PlcClient.PlcMemory.HR, PlcClient.DataType.UINT16, 50, 2, {&H1234US, &H5678US}))
        ' The default property set True swaps the two bytes of each word read, so &H1234 reads as
        ' &H3412.
        PLC(Handle) = True
        Assert.True(PLC(Handle))
        Assert.Equal({&H3412US, &H7856US}, Read(PlcClient.PlcMemory.HR, PlcClient.DataType.UINT16, 50, 2))
        PLC.ReadExchangeWord(Handle) = True
        ' With words swapped too, &H3412 and &H7856 join as &H78563412.
        Assert.Equal({&H78563412UI}, Read(PlcClient.PlcMemory.HR, PlcClient.DataType.HEX32, 50, 1))
        PLC.ReadExchangeByte(Handle) = False
        PLC.ReadExchangeWord(Handle) = False
        PLC.WriteExchangeByte(Handle) = True
        PLC.WriteExchangeWord(Handle) = True
        ' &H11223344 splits into &H1122 and &H3344; with words and bytes swapped, the device gets
        ' &H4433 then &H2211.
        Assert.Equal(0S, PLC.CmdWrite(Handle, PlcClient.PlcMemory.HR, PlcClient.DataType.HEX32, 50, 1, {&H11223344UI}))
        Assert.Equal({&H4433US, &H2211US}, Read(PlcClient.PlcMemory.HR, PlcClient.DataType.UINT16, 50, 2))
        PLC.DeLink(Handle)
        ' An unknown handle reads as False and takes no write.
        PLC.WriteExchangeByte(Handle) = True
        Assert.False(PLC.WriteExchangeByte(Handle))
    End Sub

    <Fact>
    Public Sub Bits()
        Dim State As Boolean
        Link()
        Assert.Equal(0S, PLC.CmdWrite(Handle, PlcClient.PlcMemory.HR, PlcClient.DataType.UINT16, 60, 1, {&H8001US}))
        ' Bits count from the least significant: setting bit 4 of &H8001 gives &H8011, and
        ' clearing bit 15 then leaves &H0011.
        Assert.Equal(0S, PLC.Bit_Set(Handle, PlcClient.PlcMemory.HR, 60, 4))
        Assert.Equal({&H8011US}, Read(PlcClient.PlcMemory.HR, PlcClient.DataType.UINT16, 60, 1))
        Assert.Equal(0S, PLC.Bit_Reset(Handle, PlcClient.PlcMemory.HR, 60, 15))
        Assert.Equal(0S, PLC.Bit_Test(Handle, PlcClient.PlcMemory.DR, 60, 4, State))
        Assert.True(State)
        Assert.Equal({&H11US}, Read(PlcClient.PlcMemory.HR, PlcClient.DataType.UINT16, 60, 1))
        ' In the bit areas, address plus bit number names one coil, so DQ 70 bit 2 is the coil
        ' that DI 72 bit 0 tests and DQ 72 bit 0 clears.
        Assert.Equal(0S, PLC.Bit_Set(Handle, PlcClient.PlcMemory.DQ, 70, 2))
        Assert.Equal(0S, PLC.Bit_Test(Handle, PlcClient.PlcMemory.DI, 72, 0, State))
        Assert.True(State)
        Assert.Equal(0S, PLC.Bit_Reset(Handle, PlcClient.PlcMemory.DQ, 72, 0))
        Assert.Equal(0S, PLC.Bit_Test(Handle, PlcClient.PlcMemory.DQ, 70, 2, State))
        Assert.False(State)
        Assert.Equal(-70S, PLC.Bit_Set(Handle, PlcClient.PlcMemory.DI, 70, 2))
        PLC.DeLink(Handle)
    End Sub

    <Fact>
    Public Sub DataConvert()
        Dim Value As Object = Nothing
        Link()
        ' Between types of the same size the bits are kept: &H3FC00000 becomes 1.5, -2.0 becomes
        ' &HC0000000, and -1 becomes 65535.
        Assert.Equal(0S, PLC.DataConvert(PlcClient.DataType.DINT32, &H3FC00000, PlcClient.DataType.REAL32, Value))
        Assert.Equal(1.5F, Value)
        Assert.Equal(0S, PLC.DataConvert(PlcClient.DataType.REAL32, -2.0F, PlcClient.DataType.DINT32, Value))
        Assert.Equal(&HC0000000, Value)
        Assert.Equal(0S, PLC.DataConvert(PlcClient.DataType.INT16, -1S, PlcClient.DataType.UINT16, Value))
        Assert.Equal(65535US, Value)
        ' REAL32 to INT16 converts the value itself, rounding 2.6 to 3.
        Assert.Equal(0S, PLC.DataConvert(PlcClient.DataType.REAL32, 2.6F, PlcClient.DataType.INT16, Value))
        Assert.Equal(3S, Value)
        ' 70000 does not fit in INT16, so the conversion fails with -6.
        Assert.Equal(-6S, PLC.DataConvert(PlcClient.DataType.DINT32, 70000, PlcClient.DataType.INT16, Value))
        PLC.DeLink(Handle)
    End Sub

    <Fact>
    Public Sub TrialEndsWithOneMessage()
        Link()
        ' One exchange short of the limit: the next read still succeeds, and the one after it ends
        ' the trial.
        ES_ExchangeCount = ES_Exchange_Time - 1
        Assert.Equal(1, Read(PlcClient.PlcMemory.HR, PlcClient.DataType.INT16, 0, 1).Length)
        Dim Results As New List(Of Short)
        ' The thread's calls raise the trial box; their results are checked only after the box is
        ' closed and the thread joined.
        Dim Calls As New Threading.Thread(Sub()
                                               Results.Add(PLC.CmdRead(Handle, PlcClient.PlcMemory.HR, PlcClient.DataType.INT16, 0, 1, Nothing))
                                               Results.Add(PLC.DataConvert(PlcClient.DataType.INT16, 1S, PlcClient.DataType.INT16, Nothing))
                                           End Sub)
        Calls.Start()
        ServerFixture.WaitFor(Function() ServerFixture.Boxes(StringLookup.StringTable.GetString(320)) = 1)
        ' While the box is open, the other calls are refused without a second box.
        Assert.Equal(-99S, PLC.CmdWrite(Handle, PlcClient.PlcMemory.HR, PlcClient.DataType.INT16, 0, 1, {1S}))
        Assert.Equal(-99S, PLC.RegWrite(Handle, PlcClient.PlcMemory.HR, PlcClient.DataType.INT16, 0, 1S))
        Assert.Equal(-99S, PLC.Bit_Set(Handle, PlcClient.PlcMemory.HR, 0, 0))
        Assert.Equal(-99S, PLC.DeLink(Handle))
        ' CheckMessage counts one open box with the trial text.
        Assert.Equal(1, CheckMessage(Nothing, StringLookup.StringTable.GetString(320)))
        ServerFixture.CloseBox(StringLookup.StringTable.GetString(320))
        Assert.True(Calls.Join(5000))
        Assert.Equal({-99S, -99S}, Results.ToArray())
        ' Reset so later tests start with the whole trial.
        ES_ExchangeCount = 0
    End Sub

    <Fact>
    Public Sub DtuStation()
        Dim DTU As New TransRtu.PlcClient
        Dim Data() As Object = Nothing
        Assert.Equal(0S, DTU.EntLink("127.0.0.1", 0, "127.0.0.2", DtuPort, "FF-FF-FF-FF", Handle))
        Assert.Equal(0S, DTU.CmdWrite(Handle, 3, TransRtu.PlcClient.PlcMemory.Register, TransRtu.PlcClient.DataType.UInteger, 100, 2, {-5S, -25536S}))
        Assert.Equal(0S, DTU.CmdRead(Handle, 3, TransRtu.PlcClient.PlcMemory.Register, TransRtu.PlcClient.DataType.UInteger, 100, 2, Data))
        Assert.Equal({-5S, -25536S}, Data)
        ' Coils are written as Integers 0 and 1 and read back as Shorts.
        Assert.Equal(0S, DTU.CmdWrite(Handle, 3, TransRtu.PlcClient.PlcMemory.Coil, TransRtu.PlcClient.DataType.UInteger, 8, 2, {0, 1}))
        Assert.Equal(0S, DTU.CmdRead(Handle, 3, TransRtu.PlcClient.PlcMemory.Coil, TransRtu.PlcClient.DataType.UInteger, 8, 2, Data))
        Assert.Equal({0S, 1S}, Data)
        Assert.Equal(0S, DTU.DeLink(Handle))
    End Sub

End Class
