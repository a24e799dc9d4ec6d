' Runs the main window's lifecycle around a tray icon. Loading hides the form, stops a second
' instance, fills combo lists from the string table and makes sure two files exist under the
' startup folder. It then hands the rest of startup to timLoad, which loads and shows the
' parameters and registers and starts the server. Closing depends on FrmClsCmd: an ordinary close
' hides the form to the tray, while the Exit item or a Windows shutdown unregisters the server and
' saves parameters before FormClosed ends the process.
Imports System.Runtime.InteropServices
Imports ResourceStrings.StringTable

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub butToTray_Click(sender As System.Object, e As System.EventArgs) Handles butToTray.Click
        Me.Hide()
        NotifyIcon1.Icon = Me.Icon
        NotifyIcon1.Visible = True
        NotifyIcon1.Text = Me.Text
    End Sub

    Private Sub RestoreToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles RestoreToolStripMenuItem.Click
        ' Restoring is done by timRestore rather than directly here; its handler runs on two ticks
        ' before switching itself off.
        timRestore.Enabled = True
    End Sub

    Private Sub timRestore_Tick(sender As System.Object, e As System.EventArgs) Handles timRestore.Tick
        Me.Height = 416
        Me.Width = 664
        CenterToScreen()

        ' Resetting FrmClsCmd to 0 makes a later close from the window hide it to the tray again
        ' instead of exiting.
        FrmClsCmd = 0
        Me.WindowState = FormWindowState.Normal
        Me.ShowInTaskbar = True
        Me.Show()
        Me.Activate()

        ' A restored window always opens on the data panel, with the parameter panel hidden.
        panData.Top = 0
        panData.Left = 0
        panData.Width = Me.Width
        panData.Visible = True

        panPara.Top = 0
        panPara.Left = 0
        panPara.Width = Me.Width
        panPara.Visible = False

        ' The first tick sets the count to 1 and the second reaches 2, which stops the timer and
        ' resets the count for the next restore.
        RestoreCnt = RestoreCnt + 1
        If RestoreCnt >= 2 Then
            timRestore.Enabled = False
            RestoreCnt = 0
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' The question is asked only while the server runs; Yes stops it before closing, No leaves
        ' everything as it was.
        If SysRun Then
            Dim i As MsgBoxResult = MsgBox(LangRef(4630), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, LangRef(4674))
            If i = vbNo Then
                Exit Sub
            ElseIf i = vbYes Then
                Call StopServer()
            End If
        End If
        ' FrmClsCmd = 1 is what lets frmMain_FormClosing go ahead instead of hiding the form.
        FrmClsCmd = 1
        Me.Close()
    End Sub

    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim j As Short

        Me.WindowState = FormWindowState.Minimized
        Me.Hide()
        ' GetProcessesByName includes this process, so one other copy gives two entries and a
        ' UBound of 1.
        If UBound(Process.GetProcessesByName(LangRef(4686))) > 0 Then '是否已有同名程序运行
            MsgBox(LangRef(4734), MsgBoxStyle.Information, LangRef(4686))
            Me.Dispose()
            End
        End If

        Me.Height = 416
        Me.Width = 664
        Me.Text = LangRef(4796)

        SetAutoRun(LangRef(4878), Application.StartupPath & LangRef(4934))

        StrReadWrite(0) = LangRef(4992) '读
        StrReadWrite(1) = LangRef(5000) '写

        StrMemory(0) = LangRef(5008)
        StrMemory(1) = LangRef(5016)
        Me.cmbReadArea.Items.Clear()
        Me.cmbWriteArea.Items.Clear()
        For j = 0 To 1
            ' Empty memory names are skipped, so each list holds up to two areas plus the
            ' LangRef(5038) entry, and index 0 is selected.
            If StrMemory(j) <> "" Then Me.cmbReadArea.Items.Add(StrMemory(j) & LangRef(5024))
            If StrMemory(j) <> "" Then Me.cmbWriteArea.Items.Add(StrMemory(j) & LangRef(5024))
        Next
        Me.cmbReadArea.Items.Add(LangRef(5038))
        Me.cmbWriteArea.Items.Add(LangRef(5038))
        Me.cmbReadArea.SelectedIndex = 0
        Me.cmbWriteArea.SelectedIndex = 0

        StrDataType(0) = LangRef(922)
        StrDataType(1) = LangRef(942)
        StrDataType(2) = LangRef(962)
        StrDataType(3) = LangRef(982)

        'add 2013/3/13
        StrDataT(0) = LangRef(5052)
        StrDataT(1) = LangRef(5066)
        StrDataT(2) = LangRef(5082)
        StrDataT(3) = LangRef(5098)
        My.Forms.frmAddItem.cmbDataType.Items.Clear()
        For j = 0 To UBound(StrDataType)
            My.Forms.frmAddItem.cmbDataType.Items.Add(StrDataType(j))
        Next

        For j = 0 To 7
            ' Each of the eight MyPlc entries, 0 to 7, starts with a WordLimit of 200.
            MyPlc(j).WordLimit = 200
        Next

        If Not System.IO.File.Exists(Application.StartupPath & LangRef(5114)) Then
            ' File.Create returns an open stream; closing it at once frees the new empty file for
            ' later use.
            System.IO.File.Create(Application.StartupPath & LangRef(5114)).Close()
        End If
        If Not System.IO.File.Exists(Application.StartupPath & LangRef(5142)) Then
            System.IO.File.Create(Application.StartupPath & LangRef(5142)).Close()
        End If
        ' The rest of startup runs in timLoad, which disables itself on its first tick so it runs
        ' once.
        timLoad.Enabled = True
    End Sub

    Private Sub timLoad_Tick(sender As System.Object, e As System.EventArgs) Handles timLoad.Tick
        Dim i As Short

        timLoad.Enabled = False
        tolRunTime.Text = ""
        RestoreToolStripMenuItem.Text = LangRef(5174)
        ExitToolStripMenuItem.Text = LangRef(4674)

        Call Para_Load()   '载入数据
        Call Para_Disp()   '显示数据
        Call Config_Load()
        Call Fill_GrdData()

        ' GUID(0) and SvrName(0) are passed again to UnregisterServer when the form closes.
        GUID = GUIDToByte(LangRef(5186))
        SvrName = StringToByte(LangRef(4686))
        SvrDesc = StringToByte(LangRef(4686))
        ExePath = StringToByte(Application.ExecutablePath)
        VendorInfo = StringToByte(LangRef(5254))

        i = Deactivate30MinTimer(LangRef(5264))
        ' On any result other than 1 only the status text is set: the server is not initialised,
        ' SysReg stays False, and the form is neither sent to the tray nor is Timer1 started.
        If i = 1 Then '注册组件
            RegServer()
        Else
            StrStatus = LangRef(5308)
            Exit Sub
        End If
        Call IniServer()
        SysReg = True
        If AutoRun Then
            Call StartServer()
        End If
        Call butToTray_Click(Nothing, Nothing)
        Me.Timer1.Enabled = True
    End Sub

    Private Sub frmMain_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim j As MsgBoxResult

        ' FrmClsCmd 0 means the close came from the window itself, so the form is hidden to the
        ' tray instead of closing. Only the tray Exit item sets it to 1; a Windows shutdown or
        ' logoff closes it as well.
        If FrmClsCmd = 0 And e.CloseReason <> CloseReason.WindowsShutDown Then
            e.Cancel = True
            Call butToTray_Click(Nothing, Nothing)
            Exit Sub
        Else
            ' When NumbrClientConnections reports clients, answering No cancels the close and
            ' hides the form to the tray.
            If NumbrClientConnections() Then
                j = MsgBox(LangRef(5328), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, LangRef(4674))
                If j = vbNo Then
                    e.Cancel = True
                    Call butToTray_Click(Nothing, Nothing)
                    Exit Sub
                End If
            End If
        End If
        ' Only a close that got past both checks reaches this point, so the server is unregistered
        ' and the parameters saved once, on the way out.
        UnregisterServer(GUID(0), SvrName(0))
        Call Para_Save()
        SysReg = False
    End Sub

    Private Sub frmMain_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The tray icon is removed before End stops the whole process.
        NotifyIcon1.Visible = False
        End
    End Sub
End Class
