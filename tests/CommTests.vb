Imports OPC_Server_Net
Imports OPC_Server_Net.Module1
Imports PlcInterop.PlcNativeApi
Imports Tests.ServerFixture

''' <summary>
''' OPCServerNet's communication with the device stand-ins, begun behind the toolkit's licence
''' check. Each run starts as a new process would, with the library's trial unused.
''' </summary>
<Collection("devices")>
Public Class CommTests
    Private Declare Function ClientWrite Lib "olepcs" (ByVal Handle As Integer, ByVal Value As Double) As Integer
    Private Const TrialBox As String = "320"

    ''' <summary>Reads or writes a device's holding registers directly, outside the program.</summary>
    Friend Shared Function Device(Dtu As Boolean, Address As UShort, Count As UShort, Optional Words() As Object = Nothing) As Object()
        Dim Handle As IntPtr, Data() As Object = Nothing
        Assert.Equal(0S, PPStartCommunication("127.0.0.1", 0, If(Dtu, "127.0.0.2", "127.0.0.1"), If(Dtu, 15503US, 15502US), Handle, 1000))
        If Dtu Then RTU_Station(SlotOf(Handle)) = 3
        ' With Words left as Nothing, Count holding registers are read into Data. Otherwise Count
        ' words are written from Address and Nothing is returned.
        Assert.Equal(0S, If(Words Is Nothing, PPRead_HR(Handle, 1, Address, Count, Data), PPWrite_DR(Handle, 1, Address, Count, Words)))
        PPStopCommunication(Handle)
        Return Data
    End Function

    ''' <summary>
    ''' A header with the highest index, 8, then nine tags. After the name come the station, the
    ''' word address, a type code (0 bit, 1 word, 2 double word, 3 float) and 1 for the write area.
    ''' Write-area tags sit 100 registers above their address on the device, so SetWord at 0 is
    ''' register 100 and DtuSet at 0 is the DTU's register 100.
    ''' </summary>
    Private Shared ReadOnly CommTags() As String = {
        "MaxItemIndex:|8|'",
        "1|Bit|0|0|0|0", "2|Word|0|1|1|0", "3|DWord|0|2|2|0", "4|Float|0|4|3|0",
        "5|SetWord|0|0|1|1", "6|SetDWord|0|2|2|1", "7|SetFloat|0|4|3|1",
        "8|DtuWord|1|0|1|0", "9|DtuSet|1|0|1|1"}

    ''' <summary>
    ''' Loads Par.ini (station 0 Modbus TCP, station 1 a DTU's station 3, and Station2 if given) and
    ''' the tags (CommTags unless given), runs the start-up steps that follow the toolkit's check in
    ''' timLoad_Tick, restores the window from the tray and, without AutoRun, presses Start.
    ''' </summary>
    Friend Shared Sub StartCommunication(Optional ServerPort As Integer = 15600, Optional Station2 As String = Nothing, Optional Auto As Boolean = False, Optional Tags() As String = Nothing)
        ' The Para field set to 1 or 2 is the highest station index in use. With 1, the Plc2 line
        ' is still written, with an empty address when Station2 is Nothing, and tolPLC shows 2;
        ' with 2 it shows 3.
        Load({String.Join("|", "Para", "127.0.0.1", "0", If(Auto, "1", "0"), If(Station2 Is Nothing, "1", "2"), "127.0.0.1", ServerPort),
              "Plc0|0|127.0.0.1|15502|1|1|0|1|100|0|0|0|0",
              "Plc1|1|127.0.0.2|15503|3|1|0|1|100|0|0|0|0",
              "Plc2|0|" & Station2 & "|15599|1|1|0|1|100|0|0|0|0"},
             If(Tags, CommTags))
        ' 1, 65534, 100000, 2.5 to read; 7, 123456, -1.25 to seed the writable tags.
        Device(False, 0, 6, {1S, -2S, 1S, -31072S, &H4020S, 0S})
        ' Double words go high word first: 1 and -7616 (&HE240) give &H1E240 = 123456, and -16480
        ' (&HBFA0) with 0 gives &HBFA00000, the float -1.25. The read area works the same way: 1
        ' and -31072 (&H86A0) make 100000.
        Device(False, 100, 6, {7S, 0S, 1S, -7616S, -16480S, 0S})
        ' The DTU's register 0 holds 300 for DtuWord, and its register 100 holds 9 for DtuSet.
        Device(True, 0, 2, {300S, 0S})
        Device(True, 100, 2, {9S, 0S})
        ' Resets the library's exchange count so polling starts with the whole trial;
        ' TrialEndsWithOneMessage shows calls being refused once this count reaches
        ' ES_Exchange_Time.
        Session.ConnectionState.ES_ExchangeCount = 0
        ' Cleared so a -99 left by an earlier test can't satisfy the wait in UnlicensedRunStops.
        LastStatus = 0
        Ui(Sub()
               For Each StartStep As String In {"RegServer", "IniServer"}
                   ' RegServer and IniServer are private instance methods of frmMain, so they are
                   ' found by reflection and run, in this order, on the UI thread against Main.
                   GetType(frmMain).GetMethod(StartStep, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main, Nothing)
               Next
               SysReg = True
               ' AutoRun comes from the Para line's flag; when it is set the server starts here
               ' and Start is not pressed below.
               If AutoRun Then Main.StartServer()
               Main.butToTray.PerformClick()
               Main.Timer1.Enabled = True
               Main.RestoreToolStripMenuItem.PerformClick()
           End Sub)
        ' Restore is over once Main is visible and timRestore has stopped; only then is Start
        ' pressed.
        WaitFor(Function() Ui(Function() Main.Visible AndAlso Not Main.timRestore.Enabled))
        If Not Auto Then Ui(Sub() Main.butRunOpera.PerformClick())
        Assert.True(SysRun)
    End Sub

    ''' <summary>Presses Stop and answers Yes, closing the trial's boxes as a user would.</summary>
    Friend Shared Sub StopCommunication()
        ' String 5442 is the text of the question Stop raises; the loop answers it with Yes.
        Dim Question As String = ResourceStrings.StringTable.GetString(5442)
        Do While SysRun
            If Boxes(TrialBox) > 0 Then CloseBox(TrialBox)
            ' Stop is pressed without waiting, since a blocking Ui call would be held until its
            ' question box is answered.
            UiAsync(Sub()
                        If SysRun Then Main.butRunOpera.PerformClick()
                    End Sub)
            ' Waits for the question, a trial box or the stop itself; when only a trial box comes,
            ' the next pass closes it and presses Stop again.
            WaitFor(Function() Boxes(Question) + Boxes(TrialBox) > 0 Or Not SysRun)
            If Boxes(Question) > 0 Then CloseBox(Question, DialogResult.Yes)
        Loop
        ' Until none has come for a second (a poll thread freed from one ends after its 500 ms pause).
        Do
            Threading.Thread.Sleep(1000)
            If Boxes(TrialBox) = 0 Then Exit Do
            CloseBox(TrialBox)
        Loop
        Ui(Sub() Main.Timer1.Enabled = False)
    End Sub

    <Fact>
    Public Sub PollStationsIntoTags()
        StartCommunication()
        Try
            ' IniWtVal on both stations means their write areas were seeded, and the read and DTU
            ' values show a full poll has arrived.
            WaitFor(Function() MyPlc(0).IniWtVal AndAlso MyPlc(1).IniWtVal AndAlso MyTag(3).Value = 2.5F AndAlso MyTag(7).Value = 300US)
            ' Each tag keeps its type's value: Bit as Short, Word as UShort (register -2 reads as
            ' 65534), DWord as Integer, Float as Single.
            Assert.Equal({1S, 65534US, 100000, 2.5F, 7US, 123456, -1.25F, 300US, 9US},
                         New Object() {MyTag(0).Value, MyTag(1).Value, MyTag(2).Value, MyTag(3).Value, MyTag(4).Value, MyTag(5).Value, MyTag(6).Value, MyTag(7).Value, MyTag(8).Value})
            ' A value set in frmTagEdit reaches the device.
            Ui(Sub()
                   ' Row 5 is SetDWord, whose two words are registers 102 and 103.
                   Main.grdData.CurrentCell = Main.grdData.Rows(5).Cells(1)
                   Main.butTagEdit.PerformClick()
                   Global.OPC_Server_Net.My.MyProject.Forms.frmTagEdit.txtData.Text = "-4321"
                   Global.OPC_Server_Net.My.MyProject.Forms.frmTagEdit.butNewVal.PerformClick()
                   Global.OPC_Server_Net.My.MyProject.Forms.frmTagEdit.butClose.PerformClick()
               End Sub)
            ' -4321 as 32 bits is &HFFFFEF1F, so the low word -4321 goes to register 103 and the
            ' high word -1 (&HFFFF) to register 102.
            WaitFor(Function() Device(False, 102, 2)(1).Equals(-4321S))
            Assert.Equal(-1S, Device(False, 102, 2)(0))
            WaitFor(Function() Ui(Function() Main.tolStrStatus.Text) = "数据采集通信正常 - 代码:0 !!!")
            ' Two stations, nine tags after string 5378's label, and column 5 of rows 1 and 3
            ' holding the Word and Float values.
            Assert.Equal({"2", ResourceStrings.StringTable.GetString(5378) & "9", "65534", "2.5"},
                         Ui(Function() {Main.tolPLC.Text, Main.tolTotalNum.Text, CStr(Main.grdData.Rows(1).Cells(5).Value), CStr(Main.grdData.Rows(3).Cells(5).Value)}))
            Assert.True(IsNumeric(Ui(Function() Main.labPeriod.Text)))
            ' The library's trial: polling ends with its -99, one box, -199 for the first station;
            ' Stop goes through while the box stands.
            WaitFor(Function() Boxes(TrialBox) > 0 AndAlso MyPlc(0).CommError = -199)
            ' A further second gives a later poll time to raise another box; there must still be
            ' just one.
            Threading.Thread.Sleep(1000)
            Assert.Equal(1, Boxes(TrialBox))
            ' Stop is pressed and answered Yes while the trial box stays open.
            UiAsync(Sub() Main.butRunOpera.PerformClick())
            CloseBox(ResourceStrings.StringTable.GetString(5442), DialogResult.Yes)
            ' Stopping releases the tags, leaving handle 0, and the trial box remains the only
            ' one.
            WaitFor(Function() Not SysRun AndAlso MyTag(0).Handle = 0)
            Assert.Equal(1, Boxes(TrialBox))
            CloseBox(TrialBox)
        Finally
            StopCommunication()
        End Try
    End Sub

    <Fact>
    Public Sub RestartSeedsFromDevices()
        StartCommunication()
        Try
            WaitFor(Function() MyPlc(0).IniWtVal AndAlso MyPlc(1).IniWtVal AndAlso MyTag(4).Value = 7US AndAlso MyTag(8).Value = 9US)
            StopCommunication()
            ' The write areas change while stopped, so the restart must seed from the devices
            ' rather than keep 7 and 9.
            Device(False, 100, 1, {1111S})
            Device(True, 100, 1, {2222S})
            Ui(Sub() Main.butRunOpera.PerformClick())
            WaitFor(Function() MyPlc(0).IniWtVal AndAlso MyPlc(1).IniWtVal AndAlso MyTag(4).Value = 1111US AndAlso MyTag(8).Value = 2222US)
            ' Half a second lets any write-back of old tag values reach the devices; both must
            ' still hold the new values.
            Threading.Thread.Sleep(500)
            Assert.Equal({1111S, 2222S}, {Device(False, 100, 1)(0), Device(True, 100, 1)(0)})
        Finally
            StopCommunication()
        End Try
    End Sub

    ''' <summary>
    ''' Only the DTU has points, and its 60 words of each area fill two packets exactly: both packets
    ''' are read, and the write area is seeded from the device.
    ''' </summary>
    <Fact>
    Public Sub LaterStationWithWholePackets()
        ' Register 58 is the tag's read word and 158 its write word, 100 above.
        Device(True, 58, 1, {4242S})
        Device(True, 158, 1, {777S})
        StartCommunication(Tags:={"1|DtuFar|1|58|1|0", "2|DtuFarSet|1|58|1|1"})
        Try
            WaitFor(Function() MyPlc(1).IniWtVal AndAlso MyTag(0).Value = 4242US AndAlso MyTag(1).Value = 777US)
            Threading.Thread.Sleep(500)
            ' Seeding reads the device and must not write a different value back.
            Assert.Equal(777S, Device(True, 158, 1)(0))
        Finally
            StopCommunication()
        End Try
    End Sub

    ''' <summary>A station that links after the others have seeded seeds its own write area.</summary>
    <Fact>
    Public Sub LateStationSeedsItsWriteArea()
        Device(False, 150, 1, {5555S})
        StartCommunication(Station2:="127.0.0.3", Tags:=CommTags.Concat({"10|LateSet|2|50|1|1"}).ToArray())
        ' Station 3 is reached through a relay to the Modbus TCP device, opened only now.
        Dim Relay As New Net.Sockets.TcpListener(Net.IPAddress.Parse("127.0.0.3"), 15599)
        Try
            ' Stations 0 and 1 seed while station 2 fails to link with -305.
            WaitFor(Function() MyPlc(0).IniWtVal AndAlso MyPlc(1).IniWtVal AndAlso MyPlc(2).CommError = -305)
            Relay.Start()
            Using Near As Net.Sockets.TcpClient = Relay.AcceptTcpClient(), Far As New Net.Sockets.TcpClient("127.0.0.1", 15502)
                ' The copies are not awaited; they forward bytes both ways until the Using block
                ' disposes both clients.
                Near.GetStream().CopyToAsync(Far.GetStream())
                Far.GetStream().CopyToAsync(Near.GetStream())
                WaitFor(Function() MyPlc(2).IniWtVal AndAlso MyTag(9).Value = 5555US)
                Threading.Thread.Sleep(500)
                Assert.Equal(5555S, Device(False, 150, 1)(0))
            End Using
        Finally
            Relay.Stop()
            StopCommunication()
        End Try
    End Sub

    <Fact>
    Public Sub UnreachableStationWithAutoRun()
        StartCommunication(Station2:="127.0.0.3", Auto:=True)
        Try
            WaitFor(Function() Ui(Function() Main.tolStrStatus.Text).Contains("-305"))
            Assert.Equal("3", Ui(Function() Main.tolPLC.Text))
        Finally
            StopCommunication()
        End Try
    End Sub

    <Fact>
    Public Sub DataServer()
        StartCommunication(ServerPort:=15601)
        Try
            WaitFor(Function() MyPlc(1).IniWtVal AndAlso MyTag(1).Value = 65534US)
            Using Client As New Net.Sockets.TcpClient("127.0.0.1", 15601)
                Dim Stream As Net.Sockets.NetworkStream = Client.GetStream()
                Client.ReceiveTimeout = 1000
                Dim Ask As Func(Of String, String) =
                    Function(Request)
                        ' One write and one read per request: the reply is whatever the first read
                        ' returns, up to 4097 bytes, and a read that times out after 1000 ms gives
                        ' an empty string.
                        Dim Bytes() As Byte = Text.Encoding.UTF8.GetBytes(Request), Reply(4096) As Byte
                        Stream.Write(Bytes, 0, Bytes.Length)
                        Try
                            Return Text.Encoding.UTF8.GetString(Reply, 0, Stream.Read(Reply, 0, Reply.Length))
                        Catch ex As IO.IOException
                            Return ""
                        End Try
                    End Function
                ' ALL;READ lists every tag name, each followed by ';', then string 6038.
                Assert.Equal("Bit;Word;DWord;Float;SetWord;SetDWord;SetFloat;DtuWord;DtuSet;" & ResourceStrings.StringTable.GetString(6038) & ";", Ask("ALL;READ"))
                Assert.Equal("65534;Word;", Ask("Word;READ"))
                ' A value sent to a write-area tag is echoed back and reaches the DTU's register
                ' 100.
                Assert.Equal("1234 send response to DtuSet value:1234", Ask("DtuSet;1234"))
                WaitFor(Function() Device(True, 100, 1)(0).Equals(1234S))
                ' Word is in the read area, so a write to it is answered NULL.
                Assert.Equal("NULL", Ask("Word;5"))
                ' An unknown name gets no reply, so the read times out.
                Assert.Equal("", Ask("Nothing;READ"))
                Ask("STOP")
                ' After STOP the server closes the connection, so the read returns 0 bytes.
                Assert.Equal(0, Stream.Read(New Byte(9) {}, 0, 10))
            End Using
        Finally
            StopCommunication()
        End Try
    End Sub

    <Fact>
    Public Sub OpcClientWrite()
        StartCommunication()
        Try
            WaitFor(Function() MyPlc(0).IniWtVal AndAlso MyTag(6).Value = -1.25F)
            ' ClientWrite returns 1, and the tag holds the new value at once, before the device
            ' has it.
            Assert.Equal(1, ClientWrite(MyTag(6).Handle, 3.75))
            Assert.Equal(3.75, MyTag(6).Value)
            ' 3.75 as a float is &H40700000, so register 104 gets the high word &H4070.
            WaitFor(Function() Device(False, 104, 1)(0).Equals(&H4070S))
            Assert.Equal(1, ClientWrite(MyTag(5).Handle, 4321))
            ' 4321 fits in the low word, register 103, which leaves 0 in register 102.
            WaitFor(Function() Device(False, 102, 2)(1).Equals(4321S))
            Assert.Equal(0S, Device(False, 102, 2)(0))
            ' Bit is not a write-area tag, so the write is refused with -1.
            Assert.Equal(-1, ClientWrite(MyTag(0).Handle, 1))
        Finally
            StopCommunication()
        End Try
    End Sub

    <Fact>
    Public Sub UnlicensedRunStops()
        Dim RunSaveTime As Reflection.FieldInfo = GetType(frmMain).GetField("RunSaveTime", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        StartCommunication()
        Try
            Assert.False(LicenPass)
            ' With LicenPass False and RunSaveTime at this value, the program stops on its own:
            ' LastStatus becomes -99, SysRun goes False and tag handles are released.
            RunSaveTime.SetValue(Main, 23995UL)
            WaitFor(Function() LastStatus = -99 And Not SysRun)
            Assert.Equal(0, MyTag(0).Handle)
        Finally
            StopCommunication()
            ' The next run starts as a new process would.
            RunSaveTime.SetValue(Main, 0UL)
        End Try
    End Sub
End Class
