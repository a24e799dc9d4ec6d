Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports DataType = ModbusTCP.PlcClient.DataType

Namespace PlcInterop
''' <summary>
''' Modbus communication layer over TCP. Each connection takes a slot of ES_GS; the four flag
''' tables are indexed by the same slot. A slot whose RTU_Station is 0 or above sends Modbus RTU
''' frames (station, function, data, CRC-16) to a DTU, otherwise Modbus TCP frames.
''' Results: 0 success; -1 no or short answer (timeout, link lost); -2 an answer that does not fit
''' the request; -3 unknown handle; -4 connection table full; -5 connect failed; -6 a type or value
''' that cannot be converted; -10 - n the device's exception code n.
''' </summary>
Public Module PlcNativeApi

    ''' <summary>
    ''' Each connection takes the first Nothing entry of this 16-slot table, and that index also
    ''' selects its entries in the four swap-flag tables, RTU_Station and HandleOf. A Nothing entry
    ''' marks a free slot.
    ''' </summary>
    Public ES_GS(15) As TcpClient
    Public ReadByteSwap(15) As Boolean
    Public ReadWordSwap(15) As Boolean
    Public WriteByteSwap(15) As Boolean
    Public WriteWordSwap(15) As Boolean
    ''' <summary>
    ''' -1 selects Modbus TCP framing in Transact, and 0 or above is the RTU station address.
    ''' PPStartCommunication resets it to -1.
    ''' </summary>
    Public RTU_Station(15) As Integer
    ''' <summary>
    ''' The handle issued for each slot. SlotOf compares against it, so an old handle for a slot
    ''' that was closed and reused no longer matches.
    ''' </summary>
    Private HandleOf(15) As Long
    Private HandleCount As Long
    ''' <summary>
    ''' The source of MBAP transaction ids. Transact increments it atomically and keeps only the low
    ''' 16 bits.
    ''' </summary>
    Private TransId As Integer

    Public Function PPStartCommunication(pcIP As String, pcPort As UShort, plcIP As String, plcPort As UShort, ByRef Handle As IntPtr, WaitTime As UShort) As Short
        ' The local end takes pcIP; its port is left to the system, so stations share one address.
        Dim Client As TcpClient = Nothing
        ' A failed start leaves the handle at zero, and SlotOf rejects every handle that is 0 or
        ' below.
        Handle = IntPtr.Zero
        Try
            Client = New TcpClient(New IPEndPoint(IPAddress.Parse(pcIP), 0))
            ' Wait returns False on timeout, and the throw sends that case to the same Catch as a
            ' refused connect, which closes the client and returns -5.
            If Not Client.ConnectAsync(plcIP, plcPort).Wait(WaitTime) Then Throw New TimeoutException()
        Catch ex As Exception
            Client?.Close()
            Return -5
        End Try
        ' These timeouts bound each stream Read in ReadFull. A read that times out throws, and
        ' Transact turns that into -1.
        Client.NoDelay = True
        Client.ReceiveTimeout = WaitTime
        Client.SendTimeout = WaitTime
        ' Slot choice and handle issue are locked so two starts cannot take one slot. The connect
        ' itself runs before the lock, so a full table is only found after connecting, and that
        ' client is then closed with -4.
        SyncLock ES_GS
            Dim slot As Integer = Array.IndexOf(ES_GS, Nothing)
            If slot < 0 Then Client.Close() : Return -4
            ES_GS(slot) = Client
            ReadByteSwap(slot) = False : ReadWordSwap(slot) = False : WriteByteSwap(slot) = False : WriteWordSwap(slot) = False
            RTU_Station(slot) = -1
            HandleCount += 1
            ' The low four bits hold the slot and the rest is a running count. For example, a
            ' third start landing in slot 5 gives 3*16+5 = 53, and 53 And 15 = 5.
            HandleOf(slot) = HandleCount * 16 + slot
            Handle = New IntPtr(HandleOf(slot))
        End SyncLock
        Return 0
    End Function

    ''' <summary>The slot of an open connection's handle, or -1.</summary>
    Public Function SlotOf(Handle As IntPtr) As Short
        Dim slot As Integer = CInt(Handle.ToInt64() And 15)
        If Handle.ToInt64() <= 0 OrElse HandleOf(slot) <> Handle.ToInt64() OrElse ES_GS(slot) Is Nothing Then Return -1
        Return slot
    End Function

    ''' <summary>
    ''' Returns -3 for a handle SlotOf rejects. Clearing the entry frees the slot and makes the old
    ''' handle fail SlotOf from then on.
    ''' </summary>
    Public Function PPStopCommunication(Handle As IntPtr) As Short
        Dim slot As Short = SlotOf(Handle)
        If slot < 0 Then Return -3
        ES_GS(slot).Close()
        ES_GS(slot) = Nothing
        Return 0
    End Function

    ''' <summary>
    ''' The areas map to Modbus function codes: DI reads discrete inputs (2), DQ reads coils (1), DR
    ''' reads input registers (4) and HR reads holding registers (3).
    ''' </summary>
    Public Function PPRead_DI(Handle As IntPtr, ValType As Integer, Address As UShort, Count As UShort, ByRef Redata() As Object) As Short
        Return ReadArea(2, Handle, ValType, Address, Count, Redata)
    End Function

    Public Function PPRead_DQ(Handle As IntPtr, ValType As Integer, Address As UShort, Count As UShort, ByRef Redata() As Object) As Short
        Return ReadArea(1, Handle, ValType, Address, Count, Redata)
    End Function

    Public Function PPRead_DR(Handle As IntPtr, ValType As Integer, Address As UShort, Count As UShort, ByRef Redata() As Object) As Short
        Return ReadArea(4, Handle, ValType, Address, Count, Redata)
    End Function

    Public Function PPRead_HR(Handle As IntPtr, ValType As Integer, Address As UShort, Count As UShort, ByRef Redata() As Object) As Short
        Return ReadArea(3, Handle, ValType, Address, Count, Redata)
    End Function

    ''' <summary>
    ''' Sends function 15 (write multiple coils) and ignores ValType. Any value whose CInt is not 0
    ''' sets its coil, so True, which converts to -1, works.
    ''' </summary>
    Public Function PPWrite_DQ(Handle As IntPtr, ValType As Integer, Address As UShort, Count As UShort, ByRef Data() As Object) As Short
        Dim slot As Short = SlotOf(Handle)
        If slot < 0 Then Return -3
        ' Coils are packed lowest bit first, eight per byte. For Count 10 there are 2 bytes, and
        ' values 1,0,1 give byte 0 = 5.
        Dim Packed((Count + 7) \ 8 - 1) As Byte
        Try
            ' If Data has fewer than Count items, the index error is caught and the call returns
            ' -6.
            For i As Integer = 0 To Count - 1
                If CInt(Data(i)) <> 0 Then Packed(i \ 8) = Packed(i \ 8) Or CByte(1 << (i Mod 8))
            Next
        Catch ex As Exception
            Return -6
        End Try
        Dim Pdu As New List(Of Byte) From {15, Hi(Address), Lo(Address), Hi(Count), Lo(Count), CByte(Packed.Length)}
        Pdu.AddRange(Packed)
        Return Transact(slot, Pdu.ToArray(), Nothing)
    End Function

    ''' <summary>
    ''' Sends function 16 (write multiple registers). The quantity is counted in registers, so two
    ''' REAL32 values send quantity 4 and byte count 8.
    ''' </summary>
    Public Function PPWrite_DR(Handle As IntPtr, ValType As Integer, Address As UShort, Count As UShort, ByRef Data() As Object) As Short
        Dim slot As Short = SlotOf(Handle)
        If slot < 0 Then Return -3
        Dim Size As Integer = WordsOf(ValType)
        If Size = 0 Or Count = 0 Then Return -6
        Dim Words(Count * Size - 1) As UShort
        Try
            For i As Integer = 0 To Count - 1
                ToWords(ValType, Data(i), Words, i * Size)
            Next
        Catch ex As Exception
            Return -6
        End Try
        ' The swap runs after conversion, so words leave in device order and are then split high
        ' byte first.
        Swap(Words, WriteByteSwap(slot), WriteWordSwap(slot))
        Dim Pdu As New List(Of Byte) From {16, Hi(Address), Lo(Address), Hi(Words.Length), Lo(Words.Length), CByte(Words.Length * 2)}
        For Each w As UShort In Words
            Pdu.Add(Hi(w)) : Pdu.Add(Lo(w))
        Next
        Return Transact(slot, Pdu.ToArray(), Nothing)
    End Function

    ''' <summary>
    ''' A single value is sent as a one-item function 16 write.
    ''' </summary>
    Public Function PPWrite_Register(Handle As IntPtr, ValType As Integer, Address As UShort, Data As Object) As Short
        Return PPWrite_DR(Handle, ValType, Address, 1, {Data})
    End Function

    ''' <summary>
    ''' Between types of one size the bits are taken as they are (a DINT32's bits as REAL32);
    ''' between sizes the number is converted.
    ''' </summary>
    Public Function PPDataConvert(SourType As Integer, SourData As Object, DestType As Integer, ByRef DestData As Object) As Short
        ' Two words hold either size, and no swap is applied here.
        Dim Words(1) As UShort
        If WordsOf(SourType) = 0 Or WordsOf(DestType) = 0 Then Return -6
        Try
            ' With equal sizes, the value is encoded as its source type and decoded as DestType,
            ' so DINT32 1065353216 becomes REAL32 1.0. With different sizes it is encoded as
            ' DestType, so INT16 -5 becomes REAL32 -5.0.
            ToWords(If(WordsOf(SourType) = WordsOf(DestType), SourType, DestType), SourData, Words, 0)
        Catch ex As Exception
            Return -6
        End Try
        DestData = FromWords(DestType, Words, 0)
        Return 0
    End Function

    Private Function ReadArea(Fc As Byte, Handle As IntPtr, ValType As Integer, Address As UShort, Count As UShort, ByRef Redata() As Object) As Short
        Dim slot As Short = SlotOf(Handle)
        If slot < 0 Then Return -3
        ' Coil and discrete reads take one bit per item whatever ValType is. Register reads
        ' request Count times the type's word count.
        Dim Size As Integer = If(Fc <= 2, 1, WordsOf(ValType))
        If Size = 0 Or Count = 0 Then Return -6
        Dim Reply() As Byte = Nothing
        Dim Result As Short = Transact(slot, {Fc, Hi(Address), Lo(Address), Hi(Count * Size), Lo(Count * Size)}, Reply)
        If Result < 0 Then Return Result
        ' Reply(1) is the device's byte count, and it must cover what was asked for. For example,
        ' 10 coils need 2 bytes and 3 DINT32 values need 12.
        If Reply(1) < If(Fc <= 2, (Count + 7) \ 8, Count * Size * 2) Then Return -2
        ReDim Redata(Count - 1)
        If Fc <= 2 Then
            For i As Integer = 0 To Count - 1
                ' Bits come back as Short 0 or 1, lowest bit first. Item 9 is bit 1 of the second
                ' data byte.
                Redata(i) = CShort((Reply(2 + i \ 8) >> (i Mod 8)) And 1)
            Next
            Return 0
        End If
        Dim Words(Count * Size - 1) As UShort
        For i As Integer = 0 To Words.Length - 1
            Words(i) = CUShort(Reply(2 + 2 * i) * 256 + Reply(3 + 2 * i))
        Next
        ' The same Swap that orders words for writing also undoes the device order here, because
        ' each of its swaps reverses itself.
        Swap(Words, ReadByteSwap(slot), ReadWordSwap(slot))
        For i As Integer = 0 To Count - 1
            Redata(i) = FromWords(ValType, Words, i * Size)
        Next
        Return 0
    End Function

    ''' <summary>Sends one request PDU and hands back the answer PDU (function code first).</summary>
    Private Function Transact(slot As Integer, Pdu() As Byte, ByRef Reply() As Byte) As Short
        ' TCP frames carry an MBAP header (id, protocol 0, length, unit 1) before the PDU. RTU
        ' frames are station, PDU and CRC.
        Dim Frame As New List(Of Byte)
        Dim Station As Integer = RTU_Station(slot)
        Try
            Dim s As NetworkStream = ES_GS(slot).GetStream()
            If Station < 0 Then
                Dim Id As Integer = Threading.Interlocked.Increment(TransId) And &HFFFF
                ' The length field counts the unit byte plus the PDU, so a 5-byte read request
                ' carries 6.
                Frame.AddRange({Hi(Id), Lo(Id), 0, 0, Hi(Pdu.Length + 1), Lo(Pdu.Length + 1), 1})
                Frame.AddRange(Pdu)
                s.Write(Frame.ToArray(), 0, Frame.Count)
                Dim Head() As Byte = ReadFull(s, 7)
                ' The whole answer is read before the id is checked, so a mismatched reply does
                ' not leave bytes in the stream for the next request.
                Reply = ReadFull(s, Head(4) * 256 + Head(5) - 1)
                If Head(0) * 256 + Head(1) <> Id Then Return -2
            Else
                Frame.Add(CByte(Station))
                Frame.AddRange(Pdu)
                Frame.AddRange(Crc16(Frame))
                s.Write(Frame.ToArray(), 0, Frame.Count)
                ' A read of 2 registers answers with byte count 4, so 6 more bytes follow these 3,
                ' which covers the data and the CRC.
                Frame = New List(Of Byte)(ReadFull(s, 3))
                ' Exception: 5 bytes; reads: byte count at 3rd place; writes: 8 bytes.
                Frame.AddRange(ReadFull(s, If(Frame(1) >= &H80, 2, If(Frame(1) <= 4, Frame(2) + 2, 5))))
                ' The CRC covers everything except the last two bytes and is compared low byte
                ' first, the order Crc16 returns.
                Dim Crc() As Byte = Crc16(Frame.GetRange(0, Frame.Count - 2))
                If Frame(0) <> Station Or Crc(0) <> Frame(Frame.Count - 2) Or Crc(1) <> Frame(Frame.Count - 1) Then Return -2
                ' Dropping the station and CRC gives the same function-code-first layout as the
                ' TCP branch.
                Reply = Frame.GetRange(1, Frame.Count - 3).ToArray()
            End If
        Catch ex As Exception
            ' Any stream or socket failure, including a timeout or a closed link, gives -1. The
            ' connection stays in its slot.
            Return -1
        End Try
        ' An exception reply sets the high bit of the function code. Exception code 2, for
        ' example, gives -12.
        If Reply(0) = (Pdu(0) Or &H80) Then Return CShort(-10 - Reply(1))
        If Reply(0) <> Pdu(0) Then Return -2
        Return 0
    End Function

    ''' <summary>
    ''' Read may return fewer bytes than asked, so the loop keeps reading. A return of 0 means the
    ''' link closed, and the IOException becomes -1 in Transact.
    ''' </summary>
    Private Function ReadFull(s As Stream, Count As Integer) As Byte()
        Dim Buffer(Count - 1) As Byte
        Dim Done As Integer
        Do While Done < Count
            Dim n As Integer = s.Read(Buffer, Done, Count - Done)
            If n <= 0 Then Throw New IOException()
            Done += n
        Loop
        Return Buffer
    End Function

    ''' <summary>
    ''' This is Modbus CRC-16: start value FFFF and reflected polynomial A001. It is returned low
    ''' byte first, as sent on the wire.
    ''' </summary>
    Private Function Crc16(Data As IEnumerable(Of Byte)) As Byte()
        Dim Crc As Integer = &HFFFF
        For Each b As Byte In Data
            Crc = Crc Xor b
            For i As Integer = 1 To 8
                Crc = If((Crc And 1) = 1, (Crc >> 1) Xor &HA001, Crc >> 1)
            Next
        Next
        Return {Lo(Crc), Hi(Crc)}
    End Function

    ''' <summary>
    ''' Unknown types give 0, which the callers turn into -6.
    ''' </summary>
    Private Function WordsOf(ValType As Integer) As Integer
        Select Case ValType
            Case DataType.INT16, DataType.UINT16, DataType.BIN16 : Return 1
            Case DataType.DINT32, DataType.HEX32, DataType.REAL32 : Return 2
        End Select
        Return 0
    End Function

    ''' <summary>Byte swap inside each word; word swap of each pair of words.</summary>
    Private Sub Swap(Words() As UShort, ByteSwap As Boolean, WordSwap As Boolean)
        For i As Integer = 0 To Words.Length - 1
            If ByteSwap Then Words(i) = CUShort(((Words(i) And 255) << 8) Or (Words(i) >> 8))
            If WordSwap And i Mod 2 = 1 Then
                Dim w As UShort = Words(i - 1)
                Words(i - 1) = Words(i)
                Words(i) = w
            End If
        Next
    End Sub

    ''' <summary>
    ''' 32-bit values are stored high word first at i and i+1. Values that do not fit the type
    ''' throw, and callers catch that as -6.
    ''' </summary>
    Private Sub ToWords(ValType As Integer, Value As Object, Words() As UShort, i As Integer)
        Dim u As UInteger
        Select Case ValType
            ' Two's complement: -5 is stored as FFFBh.
            Case DataType.INT16 : Words(i) = CUShort(CShort(Value) And &HFFFF) : Return
            Case DataType.UINT16, DataType.BIN16 : Words(i) = CUShort(Value) : Return
            Case DataType.DINT32 : u = BitConverter.ToUInt32(BitConverter.GetBytes(CInt(Value)), 0)
            Case DataType.HEX32 : u = CUInt(Value)
            Case DataType.REAL32 : u = BitConverter.ToUInt32(BitConverter.GetBytes(CSng(Value)), 0)
        End Select
        Words(i) = CUShort(u >> 16)
        Words(i + 1) = CUShort(u And &HFFFF)
    End Sub

    ''' <summary>
    ''' Returns UShort for UINT16 and BIN16, and UInteger for HEX32.
    ''' </summary>
    Private Function FromWords(ValType As Integer, Words() As UShort, i As Integer) As Object
        Select Case ValType
            ' Words above 32767 wrap to negative, so FFFBh (65531) reads as -5.
            Case DataType.INT16 : Return CShort(If(Words(i) > 32767, Words(i) - 65536, Words(i)))
            Case DataType.UINT16, DataType.BIN16 : Return Words(i)
        End Select
        Dim u As UInteger = (CUInt(Words(i)) << 16) Or Words(i + 1)
        Select Case ValType
            Case DataType.DINT32 : Return BitConverter.ToInt32(BitConverter.GetBytes(u), 0)
            Case DataType.REAL32 : Return BitConverter.ToSingle(BitConverter.GetBytes(u), 0)
        End Select
        Return u
    End Function

    ''' <summary>
    ''' UShort and CRC values widen to Integer here, and only bits 8 to 15 are kept.
    ''' </summary>
    Private Function Hi(Value As Integer) As Byte
        Return CByte((Value >> 8) And 255)
    End Function

    Private Function Lo(Value As Integer) As Byte
        Return CByte(Value And 255)
    End Function

End Module
End Namespace
