' Holds the shared state and worker routines of a tag server that polls Modbus TCP controllers and
' TransRtu DTU devices. PlcComm or DtuComm, entered through InvokePlcComm or InvokeDtuComm, loops
' for one MyPlc entry while SysReg and SysRun stay True. On each pass it connects if needed, reads
' the write area once into PDW to seed the writable tags, reads blocks into PDR and writes blocks
' from PDW. The 20 ms timer runs PlcToTag, which decodes PDR words into MyTag and publishes
' changes with UpdateTag. Client writes arrive through MyWriteCallback, and TagToPlc encodes them
' into PDW for the next write pass. The helper conversions split 32-bit values into two 16-bit
' words, high word first.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System.Net
Imports System.Threading
Imports System.Math

Module Module1

    '******************************************************************************
    '****模块描述:定义服务器所需所有全局变量、结构体、常数、API函数 
    '******************************************************************************

    'API函数
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef dest As IntPtr, ByRef source As IntPtr, ByVal numbytes As Int32)
    ''' <summary>
    ''' Returns milliseconds; PlcComm and DtuComm subtract two readings to get the length of one
    ''' read-and-write pass.
    ''' </summary>
    Public Declare Function timeGetTime Lib "winmm.dll" () As Long
    Public Declare Function SendARP Lib "iphlpapi.dll" (ByVal DestIP As UInt32, ByVal SrcIP As UInt32, ByVal pMacAddr() As Byte, ByRef PhyAddrLen As Int32) As Int32

    ''' <summary>
    ''' A single Modbus TCP client serves every PlcComm loop; each connection is told apart by the
    ''' Handle kept in its MyPlc entry.
    ''' </summary>
    Public PLC As New ModbusTCP.PlcClient
    ''' <summary>
    ''' A single TransRtu client serves every DtuComm loop in the same way, with Station choosing
    ''' the device on that link.
    ''' </summary>
    Public DTU As New TransRtu.PlcClient
        
    '定义PLC结构体
    Structure PlcConfig
        Dim Handle As IntPtr      '连接句柄
        Dim IpAddress As String    '地址(对于串口就是PortName)
        Dim Protocol As UInt16    '通讯协议1-Modbus
        Dim NetPort As UInt32          'IP端口号
        Dim PeriodTime As Int32    '通讯周期
        ''' <summary>
        ''' PDR and PDW hold one 16-bit word per element, indexed by TAGDATA.AddIndex. The comm loop
        ''' fills PDR and sends PDW, while PlcToTag reads PDR and TagToPlc fills PDW. Both must
        ''' already hold at least ReadCount and WriteCount elements before a loop starts, because
        ''' Array.Copy writes straight into them.
        ''' </summary>
        Dim PDR() As Object        'PLC数据缓冲(输入区)
        Dim PDW() As Object        'PLC数据缓冲(输出区)
        Dim ReadCount As Int16     '输入变量字节个数
        Dim WriteCount As Int16    '输出变量字节个数
        Dim ReadAdd As UInt16      '读写最大数据区(PDR,PDW)使用字节数(=最大Index+1)
        Dim WriteAdd As UInt16     '以上用于写数据是得到发送的数据长度
        Dim PlcLink As Boolean     '连接标志
        Dim CommCount As UInt16    '通信计数(0-9)
        Dim CommError As Int16     '通信错误
        '//以下设置后2010-3-9新加
        Dim CommRdLen As UInt16   '读代码长度
        Dim CommRdNum As UInt16   '读代码条数
        Dim CommWtLen As UInt16   '写代码长度
        Dim CommWtNum As UInt16   '写代码条数
        Dim ReadArea As UInt16    '数据区
        Dim WriteArea As UInt16   '数据区  
        Dim WordLimit As Short
        '//------------------------------
        Dim ReadExByte As UInt16  '2016-4-8
        Dim ReadExWord As UInt16  '2016-4-8
        Dim WriteExByte As UInt16  '2016-4-8
        Dim WriteExWord As UInt16  '2016-4-8
        ''' <summary>
        ''' Sent as the station argument on every DTU read and write; PlcComm does not pass it.
        ''' </summary>
        Dim Station As UInt16     'DTU组网
        ''' <summary>
        ''' Stays False until the write area has been read back from the device and IniWtTag has
        ''' copied it into the writable tags; the regular write blocks only run after that.
        ''' </summary>
        Dim IniWtVal As Boolean   '初始写值标志
    End Structure
    ''' <summary>
    ''' Eight entries, indexes 0 to 7. The index is the number handed to PlcComm or DtuComm, and it
    ''' is folded into CommError as (index + 1) * 100.
    ''' </summary>
    Public MyPlc(7) As PlcConfig
    '定义TAG点结构体
    Structure TAGDATA
        Dim Handle As Int32
        Dim Name As String      '变量名称
        ''' <summary>
        ''' PlcIndex picks the MyPlc entry and AddIndex the word in its PDR or PDW; the 32-bit types
        ''' also use the word at AddIndex + 1.
        ''' </summary>
        Dim PlcIndex As UInt16  '所在PLC的Index
        Dim AddIndex As UInt16  '所在地址Index
        Dim DataType As UInt16  '数据类型1-9,0-数字量,1-有符号整数,2-无符号整数,3-长整数,4-浮点数,5-8位字符串,9-16位字符串
        ''' <summary>
        ''' Compared with eReadWrite.ReadOnly (0): any larger value makes the tag writable, which
        ''' moves it from the PDR path to the PDW path.
        ''' </summary>
        Dim ReadWrite As UInt16  '读写标志 0-只读 1-读写
        ''' <summary>
        ''' Value is what clients see, and it is compared with freshly decoded data so that
        ''' UpdateTag is called only on a change.
        ''' </summary>
        Dim Value As Object     '数值    
        Dim SetVal As Object    '更新数据时用
    End Structure
    ''' <summary>
    ''' 401 entries; only indexes 0 to MaxGrdIndex are scanned.
    ''' </summary>
    Public MyTag(400) As TAGDATA

    Public MaxPlcIndex As UInt16    'PLC个数(=实际值-1)
    Public MaxGrdIndex As Int16       'TAG点个数(=实际值-1)
    Public StrMemory(4) As String   '引用区
    Public StrDataType(3) As String '数据类型
    Public StrDataT(3) As String    '数据类型
    Public StrReadWrite(1) As String '读写属性
    Public StrStatus As String      '状态
    Public LastStatus As Int16      '状态用于判断
    Public TagUpdateErr As Int16    '数据更新错误

    Public LicenPass As Boolean
    Public EditTagIndex As Int16    '编辑的Tag点索引
    '标志:系统已运行,系统已注册,数据服务器标志
    Public SysRun As Boolean, SysReg As Boolean, DataServer As Int16
    '全局错误变量
    Public ErrInt As Int32, ErrBol As Boolean
    'IP地址 端口 自动运行
    Public LocalIP As String, LocalPort As Int32, ServerIP As String, ServerPort As Int32
    Public AutoRun As Int16
    '全局标志:编辑菜单已出现
    Public EditShow As Boolean

    '常数
    Public Delegate Sub WriteCallback(ByVal Itemhandle As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByRef newValue As Object, ByRef DeviceErrInt As Integer)
    Public Delegate Sub UnknownItemCallback(ByRef Path As Byte, ByRef Item As Byte)
    Public WCB As WriteCallback
    Public UICB As UnknownItemCallback

    ''' <summary>
    ''' Interval 20 ms. The Elapsed handler stops the timer on entry and restarts it itself, so
    ''' refresh runs never overlap.
    ''' </summary>
    Public WithEvents timUpTag As New System.Timers.Timer(20)
    ''' <summary>
    ''' Reads a braced GUID string of the form {xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx}, so the Mid
    ''' positions begin after the brace. The first three groups are taken pair by pair from right to
    ''' left, which gives the little-endian field layout of the Windows GUID structure. The last two
    ''' groups are copied from left to right into bytes 8 to 15.
    ''' </summary>
    Public Function GUIDToByte(ByVal strGUID As String) As Byte()
        Dim bytGUID(16) As Byte
        bytGUID(0) = Val("&H" & Mid$(strGUID, 8, 2))
        bytGUID(1) = Val("&H" & Mid$(strGUID, 6, 2))
        bytGUID(2) = Val("&H" & Mid$(strGUID, 4, 2))
        bytGUID(3) = Val("&H" & Mid$(strGUID, 2, 2))
        bytGUID(4) = Val("&H" & Mid$(strGUID, 13, 2))
        bytGUID(5) = Val("&H" & Mid$(strGUID, 11, 2))
        bytGUID(6) = Val("&H" & Mid$(strGUID, 18, 2))
        bytGUID(7) = Val("&H" & Mid$(strGUID, 16, 2))
        bytGUID(8) = Val("&H" & Mid$(strGUID, 21, 2))
        bytGUID(9) = Val("&H" & Mid$(strGUID, 23, 2))
        bytGUID(10) = Val("&H" & Mid$(strGUID, 26, 2))
        bytGUID(11) = Val("&H" & Mid$(strGUID, 28, 2))
        bytGUID(12) = Val("&H" & Mid$(strGUID, 30, 2))
        bytGUID(13) = Val("&H" & Mid$(strGUID, 32, 2))
        bytGUID(14) = Val("&H" & Mid$(strGUID, 34, 2))
        bytGUID(15) = Val("&H" & Mid$(strGUID, 36, 2))
        GUIDToByte = bytGUID
    End Function
    ''' <summary>
    ''' Encodes each character with Asc into a 101-byte buffer and ends it with a zero byte. A
    ''' negative Asc value is treated as a two-byte code: 65536 plus the value gives the unsigned
    ''' code, written high byte first and then low byte, and j_index shifts the following characters
    ''' by one. Example: -20319 becomes 45217, stored as 176 then 161. On Error Resume Next lets the
    ''' loop continue when a write falls outside the buffer.
    ''' </summary>
    Public Function StringToByte(ByVal strString As String) As Byte()
        Dim asc_value As Int32
        Dim bytString(100) As Byte
        On Error Resume Next
        Dim i_index As Short
        Dim j_index As Short
        For i_index = 0 To Len(strString) - 1
            asc_value = Asc(Mid$(strString, i_index + 1, 1))
            If asc_value < 0 Then
                bytString(i_index + j_index) = Int((65536 + asc_value) / 256)
                j_index = j_index + 1
                bytString(i_index + j_index) = Int((65536 + asc_value) Mod 256)
            Else
                bytString(i_index + j_index) = asc_value
            End If
        Next i_index
        bytString(i_index + j_index) = 0
        StringToByte = bytString
    End Function
    ''' <summary>
    ''' Turns every byte into one character with Chr and joins them, zero bytes included, so a
    ''' zero-padded buffer from StringToByte comes back with trailing null characters.
    ''' </summary>
    Public Function ByteToString(ByVal ByteArray() As Byte) As String
        Dim I As Int16
        Dim sTemp As String = ""
        On Error Resume Next
        For I = 0 To UBound(ByteArray)
            sTemp = sTemp & Chr(ByteArray(I))
        Next I
        ByteToString = sTemp
    End Function
    ''' <summary>
    ''' Handles a client write. The first tag that matches the handle and is writable takes newValue
    ''' and is republished through UpdateTag, whose result goes back as DeviceErrInt. TagToPlc then
    ''' encodes the value into PDW, and the device receives it on the comm loop's next write pass. A
    ''' handle that matches no writable tag leaves DeviceErrInt at 0 and changes nothing.
    ''' </summary>
    Public Sub MyWriteCallback(ByVal Itemhandle As Integer, ByRef newValue As Object, ByRef DeviceErrInt As Integer)
        Dim I As Int16
        DeviceErrInt = 0
        For I = 0 To MaxGrdIndex
            If Itemhandle = MyTag(I).Handle And MyTag(I).ReadWrite > eReadWrite.ReadOnly Then
                MyTag(I).Value = newValue
                DeviceErrInt = UpdateTag(MyTag(I).Handle, MyTag(I).Value, OPCQuality.OPC_QUALITY_GOOD)
                TagToPlc(I) '写值写入到 Plc
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Joins the path and item names into a "Could not add tag:" text. Each name is read up to its
    ''' first zero byte or 100 bytes, and a dot goes between them only when the path is not empty.
    ''' </summary>
    Public Sub MyUnknownItemCallback(ByRef Path As Byte, ByRef Item As Byte)
        Dim I As Int32
        Dim byt(100) As Byte
        Dim bty(100) As Byte
        Dim strText As String
        CopyMemory(bty(0), Path, 100)
        CopyMemory(byt(0), Item, 100)
        strText = "Could not add tag:"
        For I = 0 To 99
            If bty(I) = 0 Then Exit For
            strText = strText & Chr(bty(I))
        Next
        If bty(0) <> 0 Then
            strText &= "."
        End If
        For I = 0 To 99
            If byt(I) = 0 Then Exit For
            strText = strText & Chr(byt(I))
        Next
    End Sub
    ''' <summary>
    ''' Blank or whitespace-only input returns False without pinging. OverTime is the ping timeout
    ''' in milliseconds, and any exception from the ping, such as an unresolvable name, is turned
    ''' into False.
    ''' </summary>
    Public Function NetPing(ByVal IP As String, Optional ByVal OverTime As Int32 = 1000) As Boolean
        Dim FlagPing As Boolean
        If Trim(IP) = "" Then NetPing = False : Exit Function
        Try
            FlagPing = (My.Computer.Network.Ping(Trim(IP), OverTime))
        Catch ex As Exception
            Return False
        End Try
        If FlagPing = True Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Loop for one Modbus TCP controller that runs until SysReg or SysRun turns False. Each pass
    ''' connects if needed, seeds the write tags once, reads every read block into PDR, writes every
    ''' write block from PDW and times the work. Any failed connect, read or write drops the link,
    ''' records the error and waits before the next pass, so that pass begins with a reconnect.
    ''' Successful passes follow one another with no wait.
    ''' </summary>
    Public Sub PlcComm(ByVal PlcNum As UInt16)
        Dim lReturn As Int16
        Dim iCount As Int32
        ' Declared outside the loop, so the memory areas picked at connect time stay in force for
        ' all later passes until the next reconnect picks them again.
        Dim MyPlcDia As ModbusTCP.PlcClient.PlcMemory, MyPlcDiaW As ModbusTCP.PlcClient.PlcMemory
        Dim MyPlcStart As UInt16, MyPlcLength As UInt16, I As Int16
        Dim ItemData() As Object

        With MyPlc(PlcNum)
            Do
                ' CommCount wraps from 9 back to 0, so it counts passes modulo 10.
                .CommCount += 1I
                If .CommCount > 9 Then .CommCount = 0
                '建立连接
                If SysReg = False Or SysRun = False Then Exit Do
                If .PlcLink = False Then
                    If CheckIP(.IpAddress) = False Then
                        ' An address that fails CheckIP is never dialled. The controller number is
                        ' folded in as (PlcNum + 1) * 100, so PlcNum 2 stores -68 - 300 = -368.
                        .CommError = -68 - (PlcNum + 1) * 100
                        ' GoTo NextPass jumps to the loop test, so a stop request still ends the loop
                        ' after the delay.
                        Thread.Sleep(200) : GoTo NextPass
                    End If
                    ' A nonzero return is the client's error code. Handle identifies this
                    ' connection in every later call on PLC.
                    lReturn = PLC.EntLink(LocalIP, LocalPort, .IpAddress, .NetPort, "FF-FF-FF-FF", .Handle, 1000)
                    If lReturn <> 0 Then
                        PLC.DeLink(.Handle)
                        If .Handle <> 0 Then PLC.DeLink(.Handle)
                        .PlcLink = False
                        ' Client errors get the same offset: a return of -5 on PlcNum 0 is stored
                        ' as -105. A nonzero CommError also makes PlcToTag and IniWtTag skip this
                        ' controller's buffers, so its tags keep their last values.
                        .CommError = lReturn - (PlcNum + 1) * 100
                        Thread.Sleep(500)
                        GoTo NextPass
                    Else
                        .PlcLink = True        '表明建立连接成功
                        '2016-4-16
                        .CommError = 0
                        '读写代码
                        Select Case .ReadArea
                            Case 0 '输入/输出线圈
                                MyPlcDia = ModbusTCP.PlcClient.PlcMemory.DQ
                            Case 1 '输入/保持寄存器
                                MyPlcDia = ModbusTCP.PlcClient.PlcMemory.HR
                        End Select
                        Select Case .WriteArea
                            Case 0 '输入/输出线圈
                                MyPlcDiaW = ModbusTCP.PlcClient.PlcMemory.DQ
                            Case 1 '输入/保持寄存器
                                MyPlcDiaW = ModbusTCP.PlcClient.PlcMemory.HR
                        End Select
                        ' The swap settings are applied to the new handle before any data moves.
                        PLC.ReadExchangeByte(.Handle) = (.ReadExByte > 0)
                        PLC.ReadExchangeWord(.Handle) = (.ReadExWord > 0)
                        PLC.WriteExchangeByte(.Handle) = (.WriteExByte > 0)
                        PLC.WriteExchangeWord(.Handle) = (.WriteExWord > 0)
                    End If
                End If

                '//初次写入变量时,系统无法确定其初始状态,所以需要先添加变量到客户端,然后在连接PLC,此时才开始写初始化值;,
                If .IniWtVal = False And .WriteCount > 0 Then
                    For I = 0 To .CommWtNum - 1
                        '添加客户端---------
                        If I = (.CommWtNum - 1) Then
                            If .WriteCount > .CommWtLen Then
                                MyPlcLength = .WriteCount - I * .CommWtLen
                            Else
                                MyPlcLength = .WriteCount
                            End If
                        Else
                            MyPlcLength = .CommWtLen
                        End If
                        ReDim ItemData(MyPlcLength - 1)
                        MyPlcStart = .WriteAdd + I * .CommWtLen '从0开始
                        '数据采集
                        lReturn = PLC.CmdRead(.Handle, MyPlcDiaW, ModbusTCP.PlcClient.DataType.INT16, MyPlcStart, MyPlcLength, ItemData)
                        ' A failed readback drops the link, so the next pass reconnects and
                        ' repeats the readback from the first block.
                        If lReturn <> 0 Then
                            If .Handle <> 0 Then PLC.DeLink(.Handle)
                            .PlcLink = False
                            .CommError = lReturn - (PlcNum + 1) * 100
                            Thread.Sleep(500)
                            GoTo NextPass
                        End If
                        '------------------
                        .PlcLink = True  '表明时连接成功之后的操作
                        .CommError = 0
                        ' Copying at offset I * CommWtLen keeps PDW index 0 lined up with address
                        ' WriteAdd, which is what AddIndex counts from.
                        System.Array.Copy(ItemData, 0, MyPlc(PlcNum).PDW, I * .CommWtLen, MyPlcLength)
                        ' IniWtTag runs after every block and rescans all tags. It returns False
                        ' only when a float conversion fails, and that keeps the readback
                        ' repeating on later passes.
                        .IniWtVal = IniWtTag() '出现错误,函数内部调用ErrExit
                    Next I
                End If

                If SysReg = False Or SysRun = False Then Exit Do
                ' Timing starts after the seeding step, so PeriodTime covers only the read and
                ' write blocks.
                iCount = timeGetTime  '获取时间
                '数据采集
                If .ReadCount > 0 Then
                    ' Read blocks are sized the same way from ReadCount and CommRdLen, and each
                    ' one lands in PDR at I * CommRdLen, so PDR index 0 matches address ReadAdd.
                    For I = 0 To .CommRdNum - 1
                        '添加客户端---------
                        If I = (.CommRdNum - 1) Then
                            If .ReadCount > .CommRdLen Then
                                MyPlcLength = .ReadCount - I * .CommRdLen
                            Else
                                MyPlcLength = .ReadCount
                            End If
                        Else
                            MyPlcLength = .CommRdLen
                        End If
                        ReDim ItemData(MyPlcLength - 1)
                        MyPlcStart = .ReadAdd + I * .CommRdLen '从0开始
                        '数据采集
                        lReturn = PLC.CmdRead(.Handle, MyPlcDia, ModbusTCP.PlcClient.DataType.INT16, MyPlcStart, MyPlcLength, ItemData)
                        If lReturn <> 0 Then
                            If .Handle <> 0 Then PLC.DeLink(.Handle)
                            .PlcLink = False
                            .CommError = lReturn - (PlcNum + 1) * 100
                            Thread.Sleep(500)
                            GoTo NextPass
                        End If
                        '------------------
                        .PlcLink = True  '表明时连接成功之后的操作
                        .CommError = 0
                        System.Array.Copy(ItemData, 0, MyPlc(PlcNum).PDR, I * .CommRdLen, MyPlcLength)
                    Next I
                End If
                ' Checked again so that a stop request between reading and writing skips the write
                ' blocks.
                If SysReg = False Or SysRun = False Then Exit Do
                '数据写入
                If .WriteCount > 0 And .IniWtVal = True Then
                    For I = 0 To .CommWtNum - 1
                        '添加客户端---------
                        If I = (.CommWtNum - 1) Then
                            If .WriteCount > .CommWtLen Then
                                MyPlcLength = .WriteCount - I * .CommWtLen
                            Else
                                MyPlcLength = .WriteCount
                            End If
                        Else
                            MyPlcLength = .CommWtLen
                        End If
                        ReDim ItemData(MyPlcLength - 1)
                        MyPlcStart = .WriteAdd + I * .CommWtLen '从0开始
                        System.Array.Copy(MyPlc(PlcNum).PDW, I * .CommWtLen, ItemData, 0, MyPlcLength)
                        '数据写入
                        lReturn = PLC.CmdWrite(.Handle, MyPlcDiaW, ModbusTCP.PlcClient.DataType.INT16, MyPlcStart, MyPlcLength, ItemData)
                        If lReturn <> 0 Then
                            If .Handle <> 0 Then PLC.DeLink(.Handle)
                            .PlcLink = False
                            .CommError = lReturn - (PlcNum + 1) * 100
                            Thread.Sleep(500)
                            GoTo NextPass
                        End If
                        .CommError = 0
                        .PlcLink = True  '表明时连接成功之后的操作
                    Next I
                End If

                ' Elapsed milliseconds of this pass's reads and writes. A value above 10 is then
                ' cut by 5, so 23 ms is stored as 18.
                .PeriodTime = timeGetTime - iCount

                '2016-4-8
                If .PeriodTime > 10 Then MyPlc(PlcNum).PeriodTime -= 5  '缩小差值,使 系统运行稳定3秒.??
NextPass:
            Loop While SysReg = True And SysRun = True
        End With
    End Sub
    '//DTU通信
    Public Sub DtuComm(ByVal DtuNum As UInt16)
        ' Same pass structure as PlcComm, but for a DTU reached through the TransRtu client. It
        ' connects without a timeout argument and passes Station and the UInteger data type on
        ' every read and write. The areas are named Coil and Register, and error codes use the
        ' offset (DtuNum + 1) * 100.
        Dim lReturn As Int16
        Dim iCount As Int32
        Dim MyPlcDia As TransRtu.PlcClient.PlcMemory, MyPlcDiaW As TransRtu.PlcClient.PlcMemory
        Dim MyPlcStart As UInt16, MyPlcLength As UInt16, I As Int16
        Dim ItemData() As Object

        With MyPlc(DtuNum)
            Do
                .CommCount += 1I
                If .CommCount > 9 Then .CommCount = 0
                '建立连接
                If SysReg = False Or SysRun = False Then Exit Do
                If .PlcLink = False Then
                    If CheckIP(.IpAddress) = False Then
                        .CommError = -68 - (DtuNum + 1) * 100
                        Thread.Sleep(200) : GoTo NextPass
                    End If
                    'Rtu数采
                    lReturn = DTU.EntLink(LocalIP, LocalPort, .IpAddress, .NetPort, "FF-FF-FF-FF", .Handle)
                    If lReturn <> 0 Then
                        DTU.DeLink(.Handle)
                        If .Handle <> 0 Then DTU.DeLink(.Handle)
                        .PlcLink = False
                        .CommError = lReturn - (DtuNum + 1) * 100
                        Thread.Sleep(500)
                        GoTo NextPass
                    Else
                        .PlcLink = True        '表明建立连接成功
                        '2016-4-16
                        .CommError = 0
                        '读写代码
                        Select Case .ReadArea
                            Case 0 '输入/输出线圈
                                MyPlcDia = TransRtu.PlcClient.PlcMemory.Coil
                            Case 1 '输入/保持寄存器
                                MyPlcDia = TransRtu.PlcClient.PlcMemory.Register
                        End Select
                        Select Case .WriteArea
                            Case 0 '输入/输出线圈
                                MyPlcDiaW = TransRtu.PlcClient.PlcMemory.Coil
                            Case 1 '输入/保持寄存器
                                MyPlcDiaW = TransRtu.PlcClient.PlcMemory.Register
                        End Select
                        DTU.ReadExchangeByte(.Handle) = (.ReadExByte > 0)
                        DTU.ReadExchangeWord(.Handle) = (.ReadExWord > 0)
                        DTU.WriteExchangeByte(.Handle) = (.WriteExByte > 0)
                        DTU.WriteExchangeWord(.Handle) = (.WriteExWord > 0)
                    End If
                End If

                '//初次写入变量时,系统无法确定其初始状态,所以需要先添加变量到客户端,然后在连接PLC,此时才开始写初始化值;,
                If .IniWtVal = False And .WriteCount > 0 Then
                    For I = 0 To .CommWtNum - 1
                        '添加客户端---------
                        If I = (.CommWtNum - 1) Then
                            If .WriteCount > .CommWtLen Then
                                MyPlcLength = .WriteCount - I * .CommWtLen
                            Else
                                MyPlcLength = .WriteCount
                            End If
                        Else
                            MyPlcLength = .CommWtLen
                        End If
                        ReDim ItemData(MyPlcLength - 1)
                        MyPlcStart = .WriteAdd + I * .CommWtLen '从0开始
                        '数据采集
                        lReturn = DTU.CmdRead(.Handle, .Station, MyPlcDiaW, TransRtu.PlcClient.DataType.UInteger, MyPlcStart, MyPlcLength, ItemData)
                        If lReturn <> 0 Then
                            If .Handle <> 0 Then DTU.DeLink(.Handle)
                            .PlcLink = False
                            .CommError = lReturn - (DtuNum + 1) * 100
                            Thread.Sleep(500)
                            GoTo NextPass
                        End If
                        '------------------
                        .PlcLink = True  '表明时连接成功之后的操作
                        .CommError = 0
                        System.Array.Copy(ItemData, 0, MyPlc(DtuNum).PDW, I * .CommWtLen, MyPlcLength)
                        .IniWtVal = IniWtTag() '出现错误,函数内部调用ErrExit
                    Next I
                End If

                If SysReg = False Or SysRun = False Then Exit Do
                iCount = timeGetTime  '获取时间
                '数据采集
                If .ReadCount > 0 Then
                    For I = 0 To .CommRdNum - 1
                        '添加客户端---------
                        If I = (.CommRdNum - 1) Then
                            If .ReadCount > .CommRdLen Then
                                MyPlcLength = .ReadCount - I * .CommRdLen
                            Else
                                MyPlcLength = .ReadCount
                            End If
                        Else
                            MyPlcLength = .CommRdLen
                        End If
                        ReDim ItemData(MyPlcLength - 1)
                        MyPlcStart = .ReadAdd + I * .CommRdLen '从0开始
                        '数据采集
                        lReturn = DTU.CmdRead(.Handle, .Station, MyPlcDia, TransRtu.PlcClient.DataType.UInteger, MyPlcStart, MyPlcLength, ItemData)
                        If lReturn <> 0 Then
                            If .Handle <> 0 Then DTU.DeLink(.Handle)
                            .PlcLink = False
                            .CommError = lReturn - (DtuNum + 1) * 100
                            Thread.Sleep(500)
                            GoTo NextPass
                        End If
                        '------------------
                        .PlcLink = True  '表明时连接成功之后的操作
                        .CommError = 0
                        System.Array.Copy(ItemData, 0, MyPlc(DtuNum).PDR, I * .CommRdLen, MyPlcLength)
                    Next I
                End If
                If SysReg = False Or SysRun = False Then Exit Do

                '数据写入
                If .WriteCount > 0 And .IniWtVal = True Then
                    For I = 0 To .CommWtNum - 1
                        '添加客户端---------
                        If I = (.CommWtNum - 1) Then
                            If .WriteCount > .CommWtLen Then
                                MyPlcLength = .WriteCount - I * .CommWtLen
                            Else
                                MyPlcLength = .WriteCount
                            End If
                        Else
                            MyPlcLength = .CommWtLen
                        End If
                        ReDim ItemData(MyPlcLength - 1)
                        MyPlcStart = .WriteAdd + I * .CommWtLen '从0开始
                        System.Array.Copy(MyPlc(DtuNum).PDW, I * .CommWtLen, ItemData, 0, MyPlcLength)
                        '数据写入
                        lReturn = DTU.CmdWrite(.Handle, .Station, MyPlcDiaW, TransRtu.PlcClient.DataType.UInteger, MyPlcStart, MyPlcLength, ItemData)
                        If lReturn <> 0 Then
                            If .Handle <> 0 Then DTU.DeLink(.Handle)
                            .PlcLink = False
                            .CommError = lReturn - (DtuNum + 1) * 100
                            Thread.Sleep(500)
                            GoTo NextPass
                        End If
                        .CommError = 0
                        .PlcLink = True  '表明时连接成功之后的操作
                    Next I
                End If

                ' Timed and cut by 5 in the same way as in PlcComm.
                .PeriodTime = timeGetTime - iCount

                '2016-4-8
                If .PeriodTime > 10 Then MyPlc(DtuNum).PeriodTime -= 5  '缩小差值,使 系统运行稳定3秒.??
NextPass:
            Loop While SysReg = True And SysRun = True
        End With
    End Sub
    ''' <summary>
    ''' Reads a signed 16-bit value as unsigned: -1 becomes 65535 and -32768 becomes 32768; values
    ''' from 0 to 65535 pass through unchanged.
    ''' </summary>
    Public Function IntToUint16(ByVal IntVal As Int32) As UInt16
        If IntVal < 0 Then
            IntToUint16 = IntVal + 65536
        Else
            IntToUint16 = CUShort(IntVal)
        End If
    End Function
    ''' <summary>
    ''' Inverse of IntToUint16: a value above 32767 loses 65536, so 40000 becomes -25536 and 65535
    ''' becomes -1.
    ''' </summary>
    Public Function UintToInt16(ByVal IntVal As UInt32) As Int16
        If IntVal > 32767 Then
            UintToInt16 = IntVal - 65536
        Else
            UintToInt16 = CShort(IntVal)
        End If
    End Function
    ''' <summary>
    ''' Maps a negative Int32 onto the unsigned 32-bit range inside an Int64: -1 becomes 4294967295.
    ''' </summary>
    Private Function IntToUint32(ByVal IntVal As Int32) As Int64
        If IntVal < 0 Then
            IntToUint32 = IntVal + &H100000000
        Else
            IntToUint32 = IntVal
        End If
    End Function
    ''' <summary>
    ''' Inverse of IntToUint32: a value above 2147483647 loses 4294967296, so 4294967295 becomes -1.
    ''' </summary>
    Private Function UintToInt32(ByVal IntVal As Int64) As Int32
        If IntVal > &H7FFFFFFF Then
            UintToInt32 = IntVal - &H100000000
        Else
            UintToInt32 = IntVal
        End If
    End Function
    ''' <summary>
    ''' Walks the upper-cased text from its last character and adds each digit times 16 to the power
    ''' of its position; characters other than 0-9 and A-F add nothing. The sum is folded into the
    ''' Int32 range by UintToInt32, so "FFFF" gives 65535 and "FFFFFFFF" gives -1.
    ''' </summary>
    Private Function HexToDec(ByVal Hex As String) As Int32
        Dim I As Int32
        Dim iTempData As String
        Dim iTemp As Int64
        Hex = UCase(Hex)
        For I = 1 To Len(Hex)
            iTempData = Mid(Hex, Len(Hex) - I + 1, 1)
            If iTempData = "0" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 0
            ElseIf iTempData = "1" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 1
            ElseIf iTempData = "2" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 2
            ElseIf iTempData = "3" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 3
            ElseIf iTempData = "4" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 4
            ElseIf iTempData = "5" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 5
            ElseIf iTempData = "6" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 6
            ElseIf iTempData = "7" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 7
            ElseIf iTempData = "8" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 8
            ElseIf iTempData = "9" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 9
            ElseIf iTempData = "A" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 10
            ElseIf iTempData = "B" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 11
            ElseIf iTempData = "C" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 12
            ElseIf iTempData = "D" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 13
            ElseIf iTempData = "E" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 14
            ElseIf iTempData = "F" Then
                iTemp = iTemp + (16 ^ (I - 1)) * 15
            End If
        Next
        HexToDec = UintToInt32(iTemp)
    End Function
    '将一个dint型的32位的整数转化为2个16位的整数
    Public Function DintToInt2(ByVal Dint As Int32, ByRef ShtH As Int16, ByRef ShtL As Int16) As Boolean
        ' Hex gives up to 8 digits, in two's-complement form for negatives. Padding with zeros and
        ' keeping the last 8 gives a fixed string whose first and last 4 digits are the high and
        ' low words. Example: 74565 is 12345 in hex, padded to 00012345, so ShtH = 1 and ShtL =
        ' 9029. The result is always True.
        Dim strTemp, strH, strL As String

        strTemp = "&H0000000" & Hex(Dint)
        strTemp = Mid(strTemp, Len(strTemp) - 7, 8)
        strH = Mid(strTemp, 1, 4)
        strL = Mid(strTemp, 5, 4)

        '将高低字节转换为十进制有符号短整数型
        ShtH = UintToInt16(HexToDec(strH))
        ShtL = UintToInt16(HexToDec(strL))

        Return True
    End Function
    '将2个16位的整数(一般为高低有符号16位整数)转换为一个32位整数
    Public Function Int2ToDint(ByVal ShtH As Int16, ByVal ShtL As Int16) As Int32
        ' Reverse of DintToInt2. Each word's Hex is padded and cut to its last 4 digits, then
        ' joined high first into 8 hex digits and parsed. Example: ShtH 1 and ShtL 9029 give 0001
        ' and 2345, and 00012345 is 74565.
        Dim strH, strL, strTemp1, strTemp2, strTemp As String

        strTemp1 = "&H000" & Hex(ShtH)
        strTemp2 = "&H000" & Hex(ShtL)

        strH = Mid(strTemp1, Len(strTemp1) - 3, 4)
        strL = Mid(strTemp2, Len(strTemp2) - 3, 4)
        strTemp = strH & strL
        Int2ToDint = CInt(Val("&H" & strTemp))

    End Function
    '数据刷新
    Private Sub timUpTag_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timUpTag.Elapsed
        ' Runs PlcToTag while the timer is stopped. A False result sets TagUpdateErr to -1 and
        ' leaves the timer off. Success clears only that -1 value, leaving other codes untouched,
        ' and restarts the timer only while SysRun is True.
        Dim lReturn As Boolean
        timUpTag.Stop()
        lReturn = PlcToTag()
        If lReturn = False Then
            TagUpdateErr = -1
        Else
            If TagUpdateErr = -1 Then TagUpdateErr = 0
        End If
        If SysRun = True And lReturn = True Then timUpTag.Start()
    End Sub
    '检测IP地址正确性
    Public Function CheckIP(ByVal IP As String) As Boolean
        ' Accepts text with exactly four dot-separated parts, each with a Val from 0 to 255; text
        ' with three or five parts gives False.
        Dim I As Int16
        Dim IpArray() As String = Split(Trim(IP), ".")
        If UBound(IpArray) <> 3 Then
            Return False
        Else
            For I = 0 To 3
                If Val(IpArray(I)) < 0 Or Val(IpArray(I)) > 255 Then Return False
            Next I
            Return True
        End If
    End Function
    
    '初始将所有写变量写入实际值
    Public Function IniWtTag() As Boolean
        ' Copies PDW back into every writable tag so clients see the values read from the device.
        ' It skips tags on a controller that has CommError set or no write area. Words are decoded
        ' as in PlcToTag, and only changed values go to UpdateTag. A failed float conversion
        ' returns False at once; a stop request ends the scan early and still returns True.
        Dim MyTagIndex As UInt16, MyPlcIndex As UInt16
        Dim lReturn As Int16
        Dim ItemValueInt32 As Object = 0
        Dim ItemValueUint As Object = 0
        Dim ItemValueSng As Object = 0
        Dim FlagUpTag As Boolean
        For MyTagIndex = 0 To MaxGrdIndex
            FlagUpTag = False
            If MyTag(MyTagIndex).ReadWrite > eReadWrite.ReadOnly Then '只有可写的点才有效
                MyPlcIndex = MyTag(MyTagIndex).PlcIndex
                If MyPlc(MyPlcIndex).CommError <> 0 Or MyPlc(MyPlcIndex).WriteCount <= 0 Then Continue For
                Select Case MyTag(MyTagIndex).DataType
                    Case TagField.eDataType.VT_I2 'bit
                        ItemValueUint = MyPlc(MyPlcIndex).PDW(MyTag(MyTagIndex).AddIndex)
                        If MyTag(MyTagIndex).Value <> ItemValueUint Then
                            MyTag(MyTagIndex).Value = ItemValueUint
                            FlagUpTag = True
                        End If
                    Case TagField.eDataType.VT_UI2 'Uint
                        ItemValueUint = IntToUint16(MyPlc(MyPlcIndex).PDW(MyTag(MyTagIndex).AddIndex))
                        If MyTag(MyTagIndex).Value <> ItemValueUint Then
                            MyTag(MyTagIndex).Value = ItemValueUint
                            FlagUpTag = True
                        End If
                    Case TagField.eDataType.VT_I4 'Dint
                        ItemValueInt32 = Int2ToDint(MyPlc(MyPlcIndex).PDW(MyTag(MyTagIndex).AddIndex), MyPlc(MyPlcIndex).PDW(MyTag(MyTagIndex).AddIndex + 1))
                        If MyTag(MyTagIndex).Value <> ItemValueInt32 Then '判断数据是否变化,再更新
                            MyTag(MyTagIndex).Value = ItemValueInt32
                            FlagUpTag = True
                        End If
                    Case TagField.eDataType.VT_R4 'float
                        ItemValueInt32 = Int2ToDint(MyPlc(MyPlcIndex).PDW(MyTag(MyTagIndex).AddIndex), MyPlc(MyPlcIndex).PDW(MyTag(MyTagIndex).AddIndex + 1))
                        '转化为single
                        lReturn = PLC.DataConvert(ModbusTCP.PlcClient.DataType.DINT32, ItemValueInt32, ModbusTCP.PlcClient.DataType.REAL32, ItemValueSng)
                        If lReturn < 0 Then
                            Return False
                        End If
                        If MyTag(MyTagIndex).Value <> ItemValueSng Then
                            MyTag(MyTagIndex).Value = ItemValueSng
                            FlagUpTag = True
                        End If
                End Select
                If FlagUpTag = True Then
                    UpdateTag(MyTag(MyTagIndex).Handle, MyTag(MyTagIndex).Value, OPCQuality.OPC_QUALITY_GOOD)
                End If
                If SysRun = False Then Exit For
            End If
        Next
        Return True

    End Function
    '从控制器数据区提取数据到 发布缓冲变量
    Public Function PlcToTag() As Boolean
        ' Called by the refresh timer. Only tags whose ReadWrite equals ReadOnly pass the skip
        ' test, and only on controllers with CommError 0 and a read area. Example for VT_I4: PDR
        ' words 1 and 9029 decode to 74565. VT_R4 joins the two words the same way, then converts
        ' the 32-bit pattern to a single through DataConvert; a negative return ends the whole
        ' scan with False.
        Dim MyTagIndex As UInt16, MyAddIndex As UInt16, MyPlcIndex As UInt16
        Dim lReturn As Int16
        Dim ItemValueInt32 As Object = 0, ItemValueUint As Object = 0, ItemValueSng As Object = 0
        Dim FlagUpTag As Boolean
        MyAddIndex = 0
        For MyTagIndex = 0 To MaxGrdIndex
            FlagUpTag = False
            If MyTag(MyTagIndex).ReadWrite > eReadWrite.ReadOnly Then Continue For '只有可读的点才有效
            MyPlcIndex = MyTag(MyTagIndex).PlcIndex
            If MyPlc(MyPlcIndex).CommError <> 0 Or MyPlc(MyPlcIndex).ReadCount <= 0 Then Continue For
            MyAddIndex = MyTag(MyTagIndex).AddIndex
            '从PLC提取数据
            Select Case MyTag(MyTagIndex).DataType
                Case TagField.eDataType.VT_I2 'bit
                    ItemValueUint = MyPlc(MyPlcIndex).PDR(MyAddIndex)
                    If MyTag(MyTagIndex).Value <> ItemValueUint Then
                        MyTag(MyTagIndex).Value = ItemValueUint
                        FlagUpTag = True
                    End If
                Case TagField.eDataType.VT_UI2 'Uint
                    ItemValueUint = IntToUint16(MyPlc(MyPlcIndex).PDR(MyAddIndex))
                    If MyTag(MyTagIndex).Value <> ItemValueUint Then
                        MyTag(MyTagIndex).Value = ItemValueUint
                        FlagUpTag = True
                    End If
                Case TagField.eDataType.VT_I4 'Dint
                    ItemValueInt32 = Int2ToDint(MyPlc(MyPlcIndex).PDR(MyAddIndex), MyPlc(MyPlcIndex).PDR(MyAddIndex + 1))
                    If MyTag(MyTagIndex).Value <> ItemValueInt32 Then '判断数据是否变化,再更新
                        MyTag(MyTagIndex).Value = ItemValueInt32
                        FlagUpTag = True
                    End If
                Case TagField.eDataType.VT_R4 'float
                    ItemValueInt32 = Int2ToDint(MyPlc(MyPlcIndex).PDR(MyAddIndex), MyPlc(MyPlcIndex).PDR(MyAddIndex + 1))
                    '转化为single
                    lReturn = PLC.DataConvert(ModbusTCP.PlcClient.DataType.DINT32, ItemValueInt32, ModbusTCP.PlcClient.DataType.REAL32, ItemValueSng)
                    If lReturn < 0 Then
                        Return False
                    End If
                    If MyTag(MyTagIndex).Value <> ItemValueSng Then
                        MyTag(MyTagIndex).Value = ItemValueSng
                        FlagUpTag = True
                    End If

            End Select
            If FlagUpTag = True Then
                UpdateTag(MyTag(MyTagIndex).Handle, MyTag(MyTagIndex).Value, OPCQuality.OPC_QUALITY_GOOD)
            End If
            If SysRun = False Then Exit For
        Next
        Return True

    End Function
    '将尚未写入的数据写入到控制器数据区(索引小于0,全部扫描;大于0写更新点)
    Public Function TagToPlc(Optional ByVal Index As Short = -1) As Boolean
        ' Encodes tag values into PDW, the reverse of PlcToTag. VT_UI2 goes through UintToInt16,
        ' and VT_I4 is split by DintToInt2 into the high word at AddIndex and the low word at
        ' AddIndex + 1. VT_R4 is first turned into its 32-bit integer pattern by DataConvert. An
        ' Index of 0 or more encodes that one tag and leaves a read-only tag alone; a negative
        ' Index rewrites every writable tag. The result is always True.
        Dim MyTagIndex As UInt16, MyAddIndex As UInt16, MyPlcIndex As UInt16
        Dim ItemValueInt32 As Int32 = 0
        Dim ItemValueSng As Single = 0
        If Index >= 0 Then
            If MyTag(Index).ReadWrite <= eReadWrite.ReadOnly Then Return True '只有可写的点才有效
            MyPlcIndex = MyTag(Index).PlcIndex
            MyAddIndex = MyTag(Index).AddIndex
            Select Case MyTag(Index).DataType
                Case TagField.eDataType.VT_I2 'bit
                    MyPlc(MyPlcIndex).PDW(MyAddIndex) = MyTag(Index).Value
                Case TagField.eDataType.VT_UI2 'UInt
                    MyPlc(MyPlcIndex).PDW(MyAddIndex) = UintToInt16(MyTag(Index).Value)
                Case TagField.eDataType.VT_I4 'Dint
                    DintToInt2(MyTag(Index).Value, MyPlc(MyPlcIndex).PDW(MyAddIndex), MyPlc(MyPlcIndex).PDW(MyAddIndex + 1))
                Case TagField.eDataType.VT_R4 'Float
                    ItemValueSng = MyTag(Index).Value
                    '转换为整数
                    PLC.DataConvert(ModbusTCP.PlcClient.DataType.REAL32, ItemValueSng, ModbusTCP.PlcClient.DataType.DINT32, ItemValueInt32)
                    '-----
                    DintToInt2(ItemValueInt32, MyPlc(MyPlcIndex).PDW(MyAddIndex), MyPlc(MyPlcIndex).PDW(MyAddIndex + 1))
            End Select
            Return True
        Else
            For MyTagIndex = 0 To MaxGrdIndex
                If MyTag(MyTagIndex).ReadWrite > eReadWrite.ReadOnly Then
                    MyPlcIndex = MyTag(MyTagIndex).PlcIndex
                    MyAddIndex = MyTag(MyTagIndex).AddIndex
                    Select Case MyTag(MyTagIndex).DataType
                        Case TagField.eDataType.VT_I2 'bit
                            MyPlc(MyPlcIndex).PDW(MyAddIndex) = MyTag(MyTagIndex).Value
                        Case TagField.eDataType.VT_UI2 'UInt
                            MyPlc(MyPlcIndex).PDW(MyAddIndex) = UintToInt16(MyTag(MyTagIndex).Value)
                        Case TagField.eDataType.VT_I4 'Dint
                            DintToInt2(MyTag(MyTagIndex).Value, MyPlc(MyPlcIndex).PDW(MyAddIndex), MyPlc(MyPlcIndex).PDW(MyAddIndex + 1))
                        Case TagField.eDataType.VT_R4 'Float
                            ItemValueSng = MyTag(MyTagIndex).Value
                            '转换为整数
                            PLC.DataConvert(ModbusTCP.PlcClient.DataType.REAL32, ItemValueSng, ModbusTCP.PlcClient.DataType.DINT32, ItemValueInt32)
                            '-----
                            DintToInt2(ItemValueInt32, MyPlc(MyPlcIndex).PDW(MyAddIndex), MyPlc(MyPlcIndex).PDW(MyAddIndex + 1))
                    End Select
                    '结束
                End If
            Next MyTagIndex
            Return True
        End If

    End Function
    '设置开机自启
    Public Function SetAutoRun(ByVal keyName As String, ByVal filePath As String) As Boolean
        ' Stores filePath under keyName in the machine-wide Run key, which Windows reads at logon.
        ' Any exception, such as access being denied under HKEY_LOCAL_MACHINE, returns False.
        Dim reg As RegistryKey
        Try
            reg = Registry.LocalMachine
            Dim runKey As RegistryKey = reg.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")
            runKey.SetValue(keyName, filePath)
            runKey.Close()
            reg.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Returns True as soon as any character of the trimmed text has a code above 127, meaning any
    ''' non-ASCII character; empty or blank text returns False.
    ''' </summary>
    Public Function IsChinese(ByVal Text As String) As Boolean
        Dim X As UInt16
        Dim StrLen As UInt16 = Len(Trim(Text))
        If StrLen = 0 Then Return False
        For X = 0 To StrLen - 1
            If AscW(Mid(Trim(Text), X + 1, 1)) > 127 Then Return True
        Next
        Return False

    End Function

    Public Enum StationErr
        空闲 = 0
    End Enum

    ''' <summary>
    ''' Only ReadOnly is named; the code treats any larger ReadWrite value as writable.
    ''' </summary>
    Public Enum eReadWrite
        [ReadOnly] = 0
    End Enum

    ''' <summary>
    ''' Passed with every UpdateTag call in this module.
    ''' </summary>
    Public Enum OPCQuality
        OPC_QUALITY_GOOD = 192
    End Enum

    Public Class TagField
        '数据类型,与 TAGDATA.DataType 同序
        Public Enum eDataType
            ''' <summary>
            ''' PlcToTag, IniWtTag and TagToPlc handle only these four values, so a tag with any
            ''' other DataType is neither decoded nor encoded.
            ''' </summary>
            VT_I2 = 0
            VT_UI2 = 1
            VT_I4 = 2
            VT_R4 = 3
        End Enum
    End Class

    '通讯线程入口
    Public Sub InvokePlcComm(ByVal PlcNum As Object)
        ' Takes Object so it can serve as a ParameterizedThreadStart target. The boxed index is
        ' converted to UInt16 on the call, and the thread ends when PlcComm returns after a stop
        ' request.
        PlcComm(PlcNum)
    End Sub

    ''' <summary>
    ''' Thread entry for DtuComm, built the same way as InvokePlcComm.
    ''' </summary>
    Public Sub InvokeDtuComm(ByVal DtuNum As Object)
        DtuComm(DtuNum)
    End Sub

End Module
