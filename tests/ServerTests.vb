Imports OPC_Server_Net
Imports OPC_Server_Net.Module1
Imports Tests.ServerFixture

''' <summary>OPCServerNet's configuration jobs, through its default form instances.</summary>
<Collection("devices")>
Public Class ServerTests
    ''' <summary>
    ''' Caption of the box that NoticeDialog waits for after each control it triggers.
    ''' </summary>
    Private Const Notice As String = "ABORT FROM NORTHWIND LABS"

    ''' <summary>Each test starts from the fixture's Par.ini and Tag.ini.</summary>
    Public Sub New()
        ' xUnit builds a new instance for each test, so every test rewrites both files and Load
        ' reloads them into the shared window.
        Load(DefaultPar, DefaultTags)
    End Sub

    Private Shared Function Forms() As Global.OPC_Server_Net.My.MyProject.MyForms
        Return Global.OPC_Server_Net.My.MyProject.Forms
    End Function

    <Fact>
    Public Sub StartShowsParametersAndTags()
        ' StartTexts is captured once by the fixture: status, local IP, server port, station
        ' count, remote IP and port, write address, four grid rows, and row 3's name, which comes
        ' from the fourth tag line.
        Assert.Equal({ResourceStrings.StringTable.GetString(5308), "127.0.0.1", "15600", "2", "127.0.0.1", "15502", "100", "4", "PLC_2_W0"}, StartTexts)
        ' cmbReadArea holds three items, so Count - 1 gives 2.
        Assert.Equal(2, Ui(Function() Main.cmbReadArea.Items.Count - 1))
    End Sub

    <Fact>
    Public Sub StationParametersSave()
        Dim ParFile As String = Application.StartupPath & ResourceStrings.StringTable.GetString(5114)
        Ui(Sub()
               Main.butPageEx.PerformClick()
               Main.cmbMaxPlcIndex.SelectedIndex = 2
               Main.cmbCurrPlc.SelectedIndex = 2
               Main.cmbProtocol.SelectedIndex = 1
               Main.txtRemoteIP.Text = "127.0.0.3"
               Main.txtRemotePort.Text = "15503"
               Main.txtStation.Text = "5"
               Main.cmbReadArea.SelectedIndex = 0
               Main.txtReadAdd.Text = "10"
               Main.cmbWriteArea.SelectedIndex = 0
               Main.txtWriteAdd.Text = "20"
               Main.cmbRdExByte.SelectedIndex = 1
               Main.cmbWtExWord.SelectedIndex = 1
               Main.txtServerPort.Text = "15601"
               Main.butParaSave.PerformClick()
           End Sub)
        Assert.Equal(2, MaxPlcIndex)
        Assert.Equal(15601, ServerPort)
        With MyPlc(2)
            ' The order matches the saved controls: protocol 1, port 15503, station 5, read area 0
            ' at 10, write area 0 at 20, then cmbRdExByte index 1 and cmbWtExWord index 1.
            Assert.Equal({1, 15503, 5, 0, 10, 0, 20, 1, 0, 0, 1}, New Integer() {.Protocol, .NetPort, .Station, .ReadArea, .ReadAdd, .WriteArea, .WriteAdd, .ReadExByte, .ReadExWord, .WriteExByte, .WriteExWord})
            Assert.Equal("127.0.0.3", .IpAddress)
        End With
        ' After a resource separator is replaced with tabs, the station's line shows IP, port,
        ' station, read area and read address joined by tabs.
        Assert.Contains(vbTab & "127.0.0.3" & vbTab & "15503" & vbTab & "5" & vbTab & "0" & vbTab & "10", IO.File.ReadAllText(ParFile).Replace(ResourceStrings.StringTable.GetString(6172), vbTab))
        ' Two stations with one address: refused with its message, the file stays.
        IO.File.Delete(ParFile)
        UiAsync(Sub()
                    Main.txtRemoteIP.Text = "127.0.0.1"
                    Main.butParaSave.PerformClick()
                End Sub)
        ' The file was deleted before the refused save, so its absence proves nothing was written.
        CloseBox(ResourceStrings.StringTable.GetString(6112))
        Assert.False(IO.File.Exists(ParFile))
        ' The fixture's station count and port are put back and the data page is shown again.
        Ui(Sub()
               Main.txtRemoteIP.Text = "127.0.0.3"
               Main.cmbMaxPlcIndex.SelectedIndex = 1
               Main.txtServerPort.Text = "15600"
               Main.butParaSave.PerformClick()
               Main.butDataDisp.PerformClick()
           End Sub)
        Assert.Equal(1, MaxPlcIndex)
    End Sub

    <Fact>
    Public Sub AddTags()
        ' Grid row i shows MyTag(i), as EditTag shows with row 2, so the first added tag is
        ' MyTag(Rows).
        Dim Rows As Integer = Ui(Function() Main.grdData.Rows.Count)
        UiAsync(Sub() Main.butAddItem.PerformClick())
        ' frmAddItem is modal, so it opens through UiAsync and the test polls until it is visible.
        WaitFor(Function() Ui(Function() Forms().frmAddItem.Visible))
        ' Each call fills the dialog and confirms it. It runs inside Ui calls because the dialog's
        ' own message loop serves the window thread.
        Dim Add As Action(Of String, String, Integer, Integer, String) =
            Sub(Count, Index, DataType, ReadWrite, Name)
                With Forms().frmAddItem
                    .txtAddCnt.Text = Count
                    .txtAddIndex.Text = Index
                    .cmbDataType.SelectedIndex = DataType
                    .cmbReadWrite.SelectedIndex = ReadWrite
                    .txtTagName.Text = Name
                    .butAckAdd.PerformClick()
                End With
            End Sub
        Ui(Sub()
               ' The counts are 2 + 2 + 2 + 1 + 0, so seven rows are added; a count of 0 adds
               ' none.
               Add("2", "20", 0, 0, "")
               Add("2", "30", 1, 1, "")
               Add("2", "40", 2, 0, "Total")
               Add("1", "44", 3, 1, "")
               Add("0", "50", 1, 0, "")
           End Sub)
        Assert.Equal(Rows + 7, Ui(Function() Main.grdData.Rows.Count))
        ' Generated names end in the address, with a 1 in front for cmbReadWrite index 1: 20, then
        ' 131 for 31, then 144 for 44. A repeated given name gets "_1".
        Assert.Equal({"PLC_1_5016" & "20", "PLC_1_" & "5016" & "131", "PLC_1_Total", "PLC_1_Total_1", "PLC_1_" & "5016" & "144"},
                     {MyTag(Rows).Name, MyTag(Rows + 3).Name, MyTag(Rows + 4).Name, MyTag(Rows + 5).Name, MyTag(Rows + 6).Name})
        ' The Total batch starts at 40 with data type 2, and its second tag lands at 42, so that
        ' type steps the address by 2.
        Assert.Equal({1, 31, 42, 3}, {MyTag(Rows + 3).ReadWrite, MyTag(Rows + 3).AddIndex, MyTag(Rows + 5).AddIndex, MyTag(Rows + 6).DataType})
        ' Three adds are refused, each with a box: a non-Latin name, address 200, and two tags
        ' from 199. The row count stays Rows + 7.
        UiAsync(Sub() Add("1", "60", 1, 0, "温度"))
        CloseBox("添加变量")
        UiAsync(Sub() Add("1", "200", 1, 0, ""))
        CloseBox("添加变量")
        UiAsync(Sub() Add("2", "199", 1, 0, ""))
        CloseBox("添加变量")
        Ui(Sub() Forms().frmAddItem.butClose.PerformClick())
        Assert.Equal(Rows + 7, Ui(Function() Main.grdData.Rows.Count))
        Dim Saved As String = IO.File.ReadAllText(IO.Path.Combine(Application.StartupPath, "Tag.ini"))
        ' In Tag.ini a tag's number is its MyTag index plus 1, followed by name, station, address,
        ' data type and read/write.
        Assert.Contains(Rows + 5 & vbTab & "PLC_1_Total" & vbTab & "0" & vbTab & "40" & vbTab & "2" & vbTab & "0", Saved)
    End Sub

    <Fact>
    Public Sub EditTag()
        ' Station 0 gets ten PDW slots, and the tag write lands there: 40000 read as a Short is
        ' 40000 - 65536 = -25536.
        MyPlc(0).PDW = New Object(9) {}
        Ui(Sub()
               ' The current cell picks the tag to edit; row 2 is PLC_1_SET.
               Main.grdData.CurrentCell = Main.grdData.Rows(2).Cells(1)
               Main.butTagEdit.PerformClick()
           End Sub)
        Dim Edit As frmTagEdit = Ui(Function() Forms().frmTagEdit)
        Assert.Equal("PLC_1_SET", Ui(Function() Edit.txtTagName.Text))
        Ui(Sub()
               Edit.txtTagName.Text = "PLC_1_SETPOINT"
               Edit.butNewName.PerformClick()
               Edit.txtData.Text = "40000"
               Edit.butNewVal.PerformClick()
           End Sub)
        Assert.Equal("PLC_1_SETPOINT", Ui(Function() Main.grdData.Rows(2).Cells(1).Value))
        Assert.Equal(40000US, MyTag(2).Value)
        Assert.Equal(-25536S, MyPlc(0).PDW(0))
        ' 70000 is above 65535, so the box appears and the tag keeps 40000.
        UiAsync(Sub()
                    Edit.txtData.Text = "70000"
                    Edit.butNewVal.PerformClick()
                End Sub)
        CloseBox("数据无效")
        Assert.Equal(40000US, MyTag(2).Value)
        ' The original name is restored before the dialog closes; EditShow then turns false.
        Ui(Sub()
               Edit.txtTagName.Text = "PLC_1_SET"
               Edit.butNewName.PerformClick()
               Edit.butClose.PerformClick()
           End Sub)
        Assert.False(EditShow)
    End Sub

    <Fact>
    Public Sub DeleteTag()
        Dim Rows As Integer = Ui(Function() Main.grdData.Rows.Count)
        Dim Name As String = MyTag(Rows - 1).Name
        UiAsync(Sub()
                    Main.grdData.CurrentCell = Main.grdData.Rows(Rows - 1).Cells(1)
                    Main.butDelItem.PerformClick()
                End Sub)
        CloseBox("提示", DialogResult.Yes)
        WaitFor(Function() Ui(Function() Main.grdData.Rows.Count) = Rows - 1)
        Assert.Equal(Rows - 2, MaxGrdIndex)
        Assert.DoesNotContain(Name, IO.File.ReadAllText(IO.Path.Combine(Application.StartupPath, "Tag.ini")))
    End Sub

    <Fact>
    Public Sub LicenceDialog()
        Ui(Sub() Main.butLicence.PerformClick())
        Dim Licence As frmLicence = Ui(Function() Forms().frmLicence)
        Dim Code As String = Ui(Function() Licence.txtSoftID.Text)
        ' txtSoftID shows what GetSN returns.
        Assert.Equal(Licence.GetSN(), Code)
        Assert.EndsWith("1346", Code)
        UiAsync(Sub()
                    Licence.txtKey.Text = "00123456789012345678901"
                    Licence.butAck.PerformClick()
                End Sub)
        ' Except skips frmLicence itself, so only the box raised by the refused 23-character key
        ' is closed; KeyCheck gives a negative result for that key.
        CloseBox("软件激活", Except:=GetType(frmLicence))
        Assert.True(Licence.KeyCheck("00123456789012345678901") < 0)
        Ui(Sub() Licence.butClose.PerformClick())
        ' The key file's round trip.
        GetType(frmLicence).GetMethod("BinKeySave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Licence, {"AB-12"})
        Assert.Equal("AB-12", Licence.BinKeyLoad())
        IO.File.Delete(IO.Path.Combine(Application.StartupPath, "Aut.lic"))
        Assert.Equal("", Licence.BinKeyLoad())
    End Sub

    <Fact>
    Public Sub TrayHideAndRestore()
        ' Hiding to the tray shows NotifyIcon1. Restoring runs through timRestore, so the wait
        ' lasts until the form is visible and the timer has stopped.
        Ui(Sub() Main.butToTray.PerformClick())
        Assert.False(Ui(Function() Main.Visible))
        Assert.True(Ui(Function() Main.NotifyIcon1.Visible))
        Ui(Sub() Main.RestoreToolStripMenuItem.PerformClick())
        WaitFor(Function() Ui(Function() Main.Visible AndAlso Not Main.timRestore.Enabled))
        ' A user Close hides the form rather than ending it, and restore brings it back.
        Ui(Sub() Main.Close())
        Assert.False(Ui(Function() Main.Visible))
        Ui(Sub() Main.RestoreToolStripMenuItem.PerformClick())
        WaitFor(Function() Ui(Function() Main.Visible AndAlso Not Main.timRestore.Enabled))
        ' A Windows shutdown or logoff is not held back in the tray.
        Dim Shutdown As New FormClosingEventArgs(CloseReason.WindowsShutDown, False)
        ' Calling OnFormClosing directly raises the event without closing, so the form stays
        ' visible while Cancel remains false.
        Ui(Sub() GetType(Form).GetMethod("OnFormClosing", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main, {Shutdown}))
        Assert.False(Shutdown.Cancel)
        Assert.True(Ui(Function() Main.Visible))
    End Sub

    ''' <summary>Exit ends the program (End), so it runs in a child process: this class's ExitChild.</summary>
    <Fact>
    Public Sub TrayExit()
        Dim Child As New Process()
        ' The child runs only ExitChild, and EXIT_CHILD=1 turns it on. Output is read to the end
        ' before the wait, so a full pipe cannot stall the child.
        Child.StartInfo = New ProcessStartInfo("mono", "xunit.console.exe Tests.dll -noappdomain -method Tests.ServerTests.ExitChild") With {
            .WorkingDirectory = Application.StartupPath, .UseShellExecute = False, .RedirectStandardOutput = True}
        Child.StartInfo.EnvironmentVariables("EXIT_CHILD") = "1"
        Child.Start()
        Dim Output As String = Child.StandardOutput.ReadToEnd()
        Assert.True(Child.WaitForExit(30000))
        Assert.Contains("OLEPCS UnregisterServer", Output)
        ' The process ends before xunit prints its summary, so "Finished:" is absent, and the exit
        ' code is 0.
        Assert.DoesNotContain("Finished:", Output)
        Assert.Equal(0, Child.ExitCode)
    End Sub

    <Fact>
    Public Sub ExitChild()
        ' Without the variable the test returns at once, so ordinary runs pass.
        If Environment.GetEnvironmentVariable("EXIT_CHILD") <> "1" Then Return
        Ui(Sub() Main.ExitToolStripMenuItem.PerformClick())
        ' The sleep keeps the test alive while Exit ends the process.
        Threading.Thread.Sleep(10000)
    End Sub

    <Fact>
    Public Sub NoticeDialog()
        Ui(Sub() Main.butManual.PerformClick())
        CloseBox(Notice)
        Ui(Sub()
               Main.butPageEx.PerformClick()
               Main.butMainHelp.PerformClick()
           End Sub)
        CloseBox(Notice)
        ' Picking index 2 on each combo raises the box and puts the selection back to 1; index 8
        ' on cmbMaxPlcIndex goes back to 7.
        For Each Choice As ComboBox In Ui(Function() {Main.cmbProtocol, Main.cmbReadArea, Main.cmbWriteArea})
            UiAsync(Sub() Choice.SelectedIndex = 2)
            CloseBox(Notice)
            Assert.Equal(1, Ui(Function() Choice.SelectedIndex))
        Next
        UiAsync(Sub() Main.cmbMaxPlcIndex.SelectedIndex = 8)
        CloseBox(Notice)
        Assert.Equal(7, Ui(Function() Main.cmbMaxPlcIndex.SelectedIndex))
        Ui(Sub()
               ' The station count is restored from MaxPlcIndex and the data page is shown again.
               Main.cmbMaxPlcIndex.SelectedIndex = MaxPlcIndex
               Main.butDataDisp.PerformClick()
           End Sub)
    End Sub
End Class
