' Wraps a native PLC communication API in a client class. EntLink checks the setup and both IP
' strings, then opens a session that fills a handle. The read, write, register and bit methods
' pass that handle on to native or session routines, and DeLink stops communication. Each data
' method first asks Session.ConnectionState whether the server is reachable and may show a message
' box before returning -99. Shared fields in Session.ConnectionState (ES_Exchange,
' ES_Exchange_Time, ES_IO_Link, ES_ExchangeCount) link the settings EntLink makes to the success
' counting that later calls do.
Option Strict Off
Option Explicit On

Namespace ModbusTCP
Public Class PlcClient

    ''' <summary>
    ''' Chooses which native routine CmdRead and CmdWrite dispatch to; the members start at 1, so
    ''' the default value 0 matches none of them.
    ''' </summary>
    Public Enum PlcMemory
        DI = 1
        DQ = 2
        DR = 3
        HR = 4
    End Enum

    ''' <summary>
    ''' Passed through unchanged to the native routines and PPDataConvert as the value format; this
    ''' class never branches on it itself.
    ''' </summary>
    Public Enum DataType
        INT16 = 1
        UINT16 = 2
        DINT32 = 3
        HEX32 = 4
        REAL32 = 5
        BIN16 = 6
    End Enum

    ''' <summary>
    ''' This is the default property, so client(handle) reads or writes this flag. A handle that
    ''' SlotOf cannot map to a valid slot reads as False, and a write to it is silently dropped.
    ''' </summary>
    Default Public Property ReadExchangeByte(Handle As IntPtr) As Boolean
        '描述：读 IOExchange 字节状态
        Get
            ' SlotOf turns the handle into an index into the per-slot flag arrays; a negative
            ' index fails the check below.
            Dim Slot As Short = PlcInterop.PlcNativeApi.SlotOf(Handle)
            ' The bound comes from ES_GS, so ReadByteSwap must be at least as long as ES_GS. Or
            ' evaluates both sides, which is harmless here.
            If Slot < 0 Or Slot > UBound(PlcInterop.PlcNativeApi.ES_GS) Then
                Return False
            End If
            Return PlcInterop.PlcNativeApi.ReadByteSwap(Slot)
        End Get
        Set(value As Boolean)
            Dim Slot As Short = PlcInterop.PlcNativeApi.SlotOf(Handle)
            If Slot < 0 Or Slot > UBound(PlcInterop.PlcNativeApi.ES_GS) Then
                Exit Property
            End If
            PlcInterop.PlcNativeApi.ReadByteSwap(Slot) = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same slot lookup and bounds check as the default property, but reads and writes
    ''' ReadWordSwap; an unmapped handle reads False and ignores writes.
    ''' </summary>
    Public Property ReadExchangeWord(Handle As IntPtr) As Boolean
        '描述：读 IOExchange 字状态
        Get
            Dim Slot As Short = PlcInterop.PlcNativeApi.SlotOf(Handle)
            If Slot < 0 Or Slot > UBound(PlcInterop.PlcNativeApi.ES_GS) Then
                Return False
            End If
            Return PlcInterop.PlcNativeApi.ReadWordSwap(Slot)
        End Get
        Set(value As Boolean)
            Dim Slot As Short = PlcInterop.PlcNativeApi.SlotOf(Handle)
            If Slot < 0 Or Slot > UBound(PlcInterop.PlcNativeApi.ES_GS) Then
                Exit Property
            End If
            PlcInterop.PlcNativeApi.ReadWordSwap(Slot) = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as the read flags, backed by WriteByteSwap and bounded by ES_GS.
    ''' </summary>
    Public Property WriteExchangeByte(Handle As IntPtr) As Boolean
        '描述：读 WriteExchange 字节状态
        Get
            Dim Slot As Short = PlcInterop.PlcNativeApi.SlotOf(Handle)
            If Slot < 0 Or Slot > UBound(PlcInterop.PlcNativeApi.ES_GS) Then
                Return False
            End If
            Return PlcInterop.PlcNativeApi.WriteByteSwap(Slot)
        End Get
        Set(value As Boolean)
            Dim Slot As Short = PlcInterop.PlcNativeApi.SlotOf(Handle)
            If Slot < 0 Or Slot > UBound(PlcInterop.PlcNativeApi.ES_GS) Then
                Exit Property
            End If
            PlcInterop.PlcNativeApi.WriteByteSwap(Slot) = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern again, backed by WriteWordSwap; all four properties share the ES_GS upper
    ''' bound.
    ''' </summary>
    Public Property WriteExchangeWord(Handle As IntPtr) As Boolean
        '描述：读 WriteExchange 字状态
        Get
            Dim Slot As Short = PlcInterop.PlcNativeApi.SlotOf(Handle)
            If Slot < 0 Or Slot > UBound(PlcInterop.PlcNativeApi.ES_GS) Then
                Return False
            End If
            Return PlcInterop.PlcNativeApi.WriteWordSwap(Slot)
        End Get
        Set(value As Boolean)
            Dim Slot As Short = PlcInterop.PlcNativeApi.SlotOf(Handle)
            If Slot < 0 Or Slot > UBound(PlcInterop.PlcNativeApi.ES_GS) Then
                Exit Property
            End If
            PlcInterop.PlcNativeApi.WriteWordSwap(Slot) = value
        End Set
    End Property

    ''' <summary>
    ''' Each failed pre-check returns its own code (-80 to -83) before any native call, so callers
    ''' can tell which step stopped. Handle is filled by PPStartCommunication and must be passed to
    ''' every later call. A negative native result is returned unchanged; otherwise the function
    ''' returns 0.
    ''' </summary>
    Public Function EntLink(pcIP As String, pcPort As UShort, plcIP As String, plcPort As UShort, ByVal SN As String, ByRef Handle As IntPtr, Optional ByVal WaitTime As UShort = 1000) As Short
        '描述：开始与plc服务器建立连接

        Dim Result As Short

        If Not Session.ConnectionState.ConnectDefined() Then
            Return -80
        End If

        If Not Session.ConnectionState.IsValidIP(pcIP) Then
            Return -81
        End If

        If Not Session.ConnectionState.IsValidIP(plcIP) Then
            Return -82
        End If

        ' Uses a fixed 1000 here, whatever WaitTime is; WaitTime goes only to the native start
        ' call.
        If Not Session.ConnectionState.StartConnect(plcIP, 1000) Then
            Return -83
        End If

        Result = PlcInterop.PlcNativeApi.PPStartCommunication(pcIP, pcPort, plcIP, plcPort, Handle, WaitTime)

        If Result < 0 Then
            Return Result
        End If

        ' Runs only after the native start succeeded, so a failed start leaves ES_Exchange as it
        ' was.
        Session.ConnectionState.ES_Exchange = CInt(Session.ConnectionState.GetExchangeValue())

        ' Any SN other than this table entry turns counting on, because ES_Exchange_Time 500 is
        ' above 0. It also clears ES_IO_Link, which lets the unreachable-server message boxes
        ' appear. A matching SN leaves both fields unchanged.
        If SN <> StringLookup.StringTable.GetString(276) Then
            Session.ConnectionState.ES_Exchange_Time = 500
            Session.ConnectionState.ES_IO_Link = False
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Communication is stopped before the server check. If the server is then not reachable, the
    ''' native result is discarded and -99 is returned, even when the stop itself succeeded.
    ''' </summary>
    Public Function DeLink(Handle As IntPtr) As Short
        Dim Result As Short

        Result = PlcInterop.PlcNativeApi.PPStopCommunication(Handle)
        If Not Session.ConnectionState.IsSever_OK() Then
            ' And evaluates both operands, so CheckMessage runs even when ES_IO_Link is True. The
            ' box appears only when ES_IO_Link is False and CheckMessage returns 0.
            If Not Session.ConnectionState.ES_IO_Link And Session.ConnectionState.CheckMessage(Nothing, StringLookup.StringTable.GetString(320)) = 0 Then
                Call MsgBox(StringLookup.StringTable.GetString(332), MsgBoxStyle.Exclamation, StringLookup.StringTable.GetString(320))
            End If
            Return -99
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Redata is ByRef so the native read routine can fill or replace the caller's array. Address
    ''' and Count are forwarded unchanged.
    ''' </summary>
    Public Function CmdRead(Handle As IntPtr, Memory As PlcClient.PlcMemory, ValType As PlcClient.DataType, Address As UShort, Count As UShort, ByRef Redata() As Object) As Short
        Dim Result As Short
        If Not Session.ConnectionState.IsSever_OK() Then
            If Not Session.ConnectionState.ES_IO_Link And Session.ConnectionState.CheckMessage(Nothing, StringLookup.StringTable.GetString(320)) = 0 Then
                Call MsgBox(StringLookup.StringTable.GetString(332), MsgBoxStyle.Exclamation, StringLookup.StringTable.GetString(320))
            End If
            Return -99
        End If
        ' A Memory value outside the four members matches no Case, so Result keeps its default 0.
        ' The call then reports success and counts an exchange.
        Select Case Memory
            Case PlcClient.PlcMemory.DI
                Result = PlcInterop.PlcNativeApi.PPRead_DI(Handle, ValType, Address, Count, Redata)
            Case PlcClient.PlcMemory.DQ
                Result = PlcInterop.PlcNativeApi.PPRead_DQ(Handle, ValType, Address, Count, Redata)
            Case PlcClient.PlcMemory.DR
                Result = PlcInterop.PlcNativeApi.PPRead_DR(Handle, ValType, Address, Count, Redata)
            Case PlcClient.PlcMemory.HR
                Result = PlcInterop.PlcNativeApi.PPRead_HR(Handle, ValType, Address, Count, Redata)
        End Select
        ' Only successful calls are counted, and only while ES_Exchange_Time is positive. For
        ' example, after EntLink sets it to 500, three successful reads raise ES_ExchangeCount by
        ' 3, while a read returning -5 adds nothing.
        If Session.ConnectionState.ES_Exchange_Time > 0 And Result = 0 Then
            Session.ConnectionState.ES_ExchangeCount = Session.ConnectionState.ES_ExchangeCount + 1
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Mirrors CmdRead for writes. Data is ByRef like Redata, and the same -99 guard runs before
    ''' the memory area is checked.
    ''' </summary>
    Public Function CmdWrite(Handle As IntPtr, Memory As PlcClient.PlcMemory, ValType As PlcClient.DataType, Address As UShort, Count As UShort, ByRef Data() As Object) As Short
        Dim Result As Short
        If Not Session.ConnectionState.IsSever_OK() Then
            If Not Session.ConnectionState.ES_IO_Link And Session.ConnectionState.CheckMessage(Nothing, StringLookup.StringTable.GetString(320)) = 0 Then
                Call MsgBox(StringLookup.StringTable.GetString(332), MsgBoxStyle.Exclamation, StringLookup.StringTable.GetString(320))
            End If
            Return -99
        End If
        Select Case Memory
            Case PlcClient.PlcMemory.DI
                ' DI is refused with -70 before any native call, so no exchange is counted for it.
                Return -70
            Case PlcClient.PlcMemory.DQ
                Result = PlcInterop.PlcNativeApi.PPWrite_DQ(Handle, ValType, Address, Count, Data)
            Case PlcClient.PlcMemory.DR
                Result = PlcInterop.PlcNativeApi.PPWrite_DR(Handle, ValType, Address, Count, Data)
            Case PlcClient.PlcMemory.HR
                Result = PlcInterop.PlcNativeApi.PPWrite_DR(Handle, ValType, Address, Count, Data)
        End Select
        If Session.ConnectionState.ES_Exchange_Time > 0 And Result = 0 Then
            Session.ConnectionState.ES_ExchangeCount = Session.ConnectionState.ES_ExchangeCount + 1
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Writes a single value through PPWrite_Register; Data is one Object passed ByVal rather than
    ''' an array.
    ''' </summary>
    Public Function RegWrite(Handle As IntPtr, Memory As PlcClient.PlcMemory, ValType As PlcClient.DataType, Address As UShort, ByVal Data As Object) As Short
        Dim Result As Short
        If Not Session.ConnectionState.IsSever_OK() Then
            If Not Session.ConnectionState.ES_IO_Link And Session.ConnectionState.CheckMessage(Nothing, StringLookup.StringTable.GetString(320)) = 0 Then
                Call MsgBox(StringLookup.StringTable.GetString(332), MsgBoxStyle.Exclamation, StringLookup.StringTable.GetString(320))
            End If
            Return -99
        End If
        Result = PlcInterop.PlcNativeApi.PPWrite_Register(Handle, ValType, Address, Data)
        If Session.ConnectionState.ES_Exchange_Time > 0 And Result = 0 Then
            Session.ConnectionState.ES_ExchangeCount = Session.ConnectionState.ES_ExchangeCount + 1
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Bit operations go through Session.ConnectionState instead of PlcNativeApi. State is ByRef so
    ''' the session routine can hand back the tested bit.
    ''' </summary>
    Public Function Bit_Test(Handle As IntPtr, Memory As PlcClient.PlcMemory, Address As UShort, Bit As UShort, ByRef State As Boolean) As Short
        Dim Result As Short
        If Not Session.ConnectionState.IsSever_OK() Then
            If Not Session.ConnectionState.ES_IO_Link And Session.ConnectionState.CheckMessage(Nothing, StringLookup.StringTable.GetString(320)) = 0 Then
                Call MsgBox(StringLookup.StringTable.GetString(332), MsgBoxStyle.Exclamation, StringLookup.StringTable.GetString(320))
            End If
            Return -99
        End If
        Result = Session.ConnectionState.PPBit_Test(Handle, Memory, Address, Bit, State)
        If Session.ConnectionState.ES_Exchange_Time > 0 And Result = 0 Then
            Session.ConnectionState.ES_ExchangeCount = Session.ConnectionState.ES_ExchangeCount + 1
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Same guard and success counting as Bit_Test, delegating to PPBit_Set with the same handle,
    ''' area, address and bit.
    ''' </summary>
    Public Function Bit_Set(Handle As IntPtr, Memory As PlcClient.PlcMemory, Address As UShort, Bit As UShort) As Short
        Dim Result As Short
        If Not Session.ConnectionState.IsSever_OK() Then
            If Not Session.ConnectionState.ES_IO_Link And Session.ConnectionState.CheckMessage(Nothing, StringLookup.StringTable.GetString(320)) = 0 Then
                Call MsgBox(StringLookup.StringTable.GetString(332), MsgBoxStyle.Exclamation, StringLookup.StringTable.GetString(320))
            End If
            Return -99
        End If
        Result = Session.ConnectionState.PPBit_Set(Handle, Memory, Address, Bit)
        If Session.ConnectionState.ES_Exchange_Time > 0 And Result = 0 Then
            Session.ConnectionState.ES_ExchangeCount = Session.ConnectionState.ES_ExchangeCount + 1
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Same guard and success counting as Bit_Set, delegating to PPBit_Reset.
    ''' </summary>
    Public Function Bit_Reset(Handle As IntPtr, Memory As PlcClient.PlcMemory, Address As UShort, Bit As UShort) As Short
        Dim Result As Short
        If Not Session.ConnectionState.IsSever_OK() Then
            If Not Session.ConnectionState.ES_IO_Link And Session.ConnectionState.CheckMessage(Nothing, StringLookup.StringTable.GetString(320)) = 0 Then
                Call MsgBox(StringLookup.StringTable.GetString(332), MsgBoxStyle.Exclamation, StringLookup.StringTable.GetString(320))
            End If
            Return -99
        End If
        Result = Session.ConnectionState.PPBit_Reset(Handle, Memory, Address, Bit)
        If Session.ConnectionState.ES_Exchange_Time > 0 And Result = 0 Then
            Session.ConnectionState.ES_ExchangeCount = Session.ConnectionState.ES_ExchangeCount + 1
        End If
        Return Result
    End Function

    Public Function DataConvert(SourType As PlcClient.DataType, SourData As Object, DestType As PlcClient.DataType, ByRef DestData As Object) As Short
        '描述：将 根据SourType type 类型的 SourData 转换为 DestType type 赋值到 DestData 中
        Dim Result As Short
        If Not Session.ConnectionState.IsSever_OK() Then
            If Not Session.ConnectionState.ES_IO_Link And Session.ConnectionState.CheckMessage(Nothing, StringLookup.StringTable.GetString(320)) = 0 Then
                Call MsgBox(StringLookup.StringTable.GetString(332), MsgBoxStyle.Exclamation, StringLookup.StringTable.GetString(320))
            End If
            ' Unlike the other methods, an unreachable server blocks the conversion only when
            ' ES_IO_Link is False. With the flag True, the call goes on to PPDataConvert, which
            ' takes no handle.
            If Not Session.ConnectionState.ES_IO_Link Then
                Return -99
            End If
        End If
        Result = PlcInterop.PlcNativeApi.PPDataConvert(SourType, SourData, DestType, DestData)
        ' A successful conversion also counts as an exchange when counting is on, just like a read
        ' or a write.
        If Session.ConnectionState.ES_Exchange_Time > 0 And Result = 0 Then
            Session.ConnectionState.ES_ExchangeCount = Session.ConnectionState.ES_ExchangeCount + 1
        End If
        Return Result
    End Function

End Class
End Namespace
