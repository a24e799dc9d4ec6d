' Keeps the main form's settings in two tab-separated text files beside the executable and drives
' the form from them: Par.ini holds the communication parameters and one line per PLC, and Tag.ini
' holds the data items. Para_Load fills the shared fields and the MyPlc array. Para_Disp then
' pushes them into the controls, and UpPara shows one PLC at a time. Config_Load and Config_Save
' move the MyTag array to and from Tag.ini, and Fill_GrdData rebuilds the grid between them. A
' timer refreshes counters and status text, folds the PLC error codes into one status value
' published through the tag kept just past the last data item, and limits unlicensed running time.
Imports Microsoft.Win32
Imports SoftInfor
Imports InftorClass

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "参数与配置的保存和调用"

    Public Function Para_Load() As Boolean

        ' When a line has too few fields, each missing field raises an index error that is
        ' skipped, so that setting keeps its previous value and loading carries on.
        On Error Resume Next

        Para_Load = False

        ' A missing file is created empty and False is returned, so every shared setting keeps the
        ' value it had before the call.
        If Not IO.File.Exists(Application.StartupPath & "\Par.ini") Then

            Dim SystemIniFile As IO.FileStream

            SystemIniFile = IO.File.Create(Application.StartupPath & "\Par.ini")
            SystemIniFile.Close()

            Return False

        End If

        Dim Liner As Int16

        ' The buffer holds up to 32768 lines, matching the range an Int16 line counter can index.
        Dim LineText(32767) As String

        Dim LineTotal As Int16

        Dim iStrLine() As String

        Dim IniFile As IO.StreamReader = New IO.StreamReader(Application.StartupPath & "\Par.ini", System.Text.Encoding.Default)


        ' Peek returns -1 at end of file, which ends the loop.
        While IniFile.Peek > 0

            '逐行读取INI 文本文件内容
            LineText(Liner) = IniFile.ReadLine

            Liner = Liner + 1

        End While

        IniFile.Close()
        IniFile.Dispose()

        ' For an empty file LineTotal is -1, so the parsing loop below does not run.
        LineTotal = Liner - 1


        For Liner = 0 To LineTotal

            '分割字符串
            iStrLine = Split(LineText(Liner), vbTab)

            ' A Para line carries, in order: local IP, local port, auto-run flag, highest PLC
            ' index, server IP and server port.
            If Trim(iStrLine(0)) = "Para" Then
                LocalIP = Trim(iStrLine(1))
                LocalPort = Val(iStrLine(2))
                AutoRun = Val(iStrLine(3))
                MaxPlcIndex = Val(iStrLine(4))
                ServerIP = Trim(iStrLine(5))
                ServerPort = Val(iStrLine(6))
            End If

            If Mid(Trim(iStrLine(0)), 1, 3) = "Plc" Then
                Dim plcx As Int16

                ' Only the single character after "Plc" is read as the array index, so "Plc0"
                ' fills MyPlc(0) and only indices 0 to 9 can be addressed.
                plcx = Val(Mid(Trim(iStrLine(0)), 4, 1))
                MyPlc(plcx).Protocol = Val(iStrLine(1))
                MyPlc(plcx).IpAddress = Trim(iStrLine(2))
                MyPlc(plcx).NetPort = Val(iStrLine(3))
                MyPlc(plcx).Station = Val(iStrLine(4))

                MyPlc(plcx).ReadArea = Val(iStrLine(5))
                MyPlc(plcx).ReadAdd = Val(iStrLine(6))
                MyPlc(plcx).WriteArea = Val(iStrLine(7))
                MyPlc(plcx).WriteAdd = Val(iStrLine(8))

                MyPlc(plcx).ReadExByte = Val(iStrLine(9))
                MyPlc(plcx).ReadExWord = Val(iStrLine(10))
                MyPlc(plcx).WriteExByte = Val(iStrLine(11))
                MyPlc(plcx).WriteExWord = Val(iStrLine(12))
            End If

        Next

        StrStatus = "正在运行中... "

        Return True

    End Function

    ''' <summary>
    ''' Setting cmbMaxPlcIndex raises its SelectedIndexChanged handler when the index changes, and
    ''' that handler also rebuilds cmbCurrPlc. This method then rebuilds the list again from the
    ''' same value.
    ''' </summary>
    Public Function Para_Disp() As Boolean

        On Error Resume Next

        Dim i As Int16

        txtLocalIP.Text = LocalIP.ToString
        txtLocalPort.Text = LocalPort.ToString
        txtServerIP.Text = ServerIP
        txtServerPort.Text = ServerPort.ToString

        If AutoRun Then
            chkAutoRun.Checked = True
        Else
            chkAutoRun.Checked = False
        End If

        cmbMaxPlcIndex.SelectedIndex = MaxPlcIndex

        cmbCurrPlc.Items.Clear()

        ' The list shows one-based names, so MaxPlcIndex 2 produces Plc1, Plc2 and Plc3, which map
        ' to MyPlc(0) to MyPlc(2).
        For i = 0 To cmbMaxPlcIndex.SelectedIndex
            cmbCurrPlc.Items.Add("Plc" & i + 1)
        Next

        ' Selecting the first entry also raises cmbCurrPlc_SelectedIndexChanged, which calls
        ' UpPara for the same PLC.
        cmbCurrPlc.SelectedIndex = 0
        Me.UpPara(cmbCurrPlc.SelectedIndex)

        Return True

    End Function

    ''' <summary>
    ''' Each stored number is used directly as a combo box index, so it must lie within that box's
    ''' item list. Unlike the loaders, this method has no error trapping.
    ''' </summary>
    Public Sub UpPara(ByVal plcnum As UInt16)

        cmbProtocol.SelectedIndex = MyPlc(plcnum).Protocol
        txtRemoteIP.Text = MyPlc(plcnum).IpAddress
        txtRemotePort.Text = MyPlc(plcnum).NetPort.ToString
        txtStation.Text = MyPlc(plcnum).Station.ToString

        cmbReadArea.SelectedIndex = MyPlc(plcnum).ReadArea
        txtReadAdd.Text = MyPlc(plcnum).ReadAdd.ToString
        cmbWriteArea.SelectedIndex = MyPlc(plcnum).WriteArea
        txtWriteAdd.Text = MyPlc(plcnum).WriteAdd.ToString

        cmbRdExByte.SelectedIndex = MyPlc(plcnum).ReadExByte
        cmbRdExWord.SelectedIndex = MyPlc(plcnum).ReadExWord
        cmbWtExByte.SelectedIndex = MyPlc(plcnum).WriteExByte
        cmbWtExWord.SelectedIndex = MyPlc(plcnum).WriteExWord

    End Sub

#End Region

#Region "控件的响应和处理"

    '定时显示数据更新

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick

        ' Starting at 9999 lets the lowest CommError of the configured PLCs replace it.
        Dim MinStatus As Int16 = 9999
        Dim StrError As String = ""

        Dim i As UInt16
        Dim p As Int16

        Me.Update_GrdData()

        tolStrStatus.Text = StrStatus

        p = cmbCurrPlc.SelectedIndex

        labRdCnt.Text = MyPlc(p).ReadCount
        labWtCnt.Text = MyPlc(p).WriteCount

        If SysRun Then
            butRunOpera.Text = "停止通讯"

            labPeriod.Text = MyPlc(p).PeriodTime

            ' A negative DataServer value takes priority over every PLC error code.
            If DataServer < 0 Then
                MinStatus = DataServer
            Else
                For i = 0 To MaxPlcIndex
                    If MyPlc(i).CommError < MinStatus Then
                        MinStatus = MyPlc(i).CommError
                    End If
                Next
            End If

            ' The status tag at MaxGrdIndex + 1 is pushed through UpdateTag only when the combined
            ' code changes, not on every tick.
            If MinStatus <> LastStatus Then
                LastStatus = MinStatus
                UpdateTag(MyTag(MaxGrdIndex + 1).Handle, LastStatus, OPCQuality.OPC_QUALITY_GOOD)
                MyTag(MaxGrdIndex + 1).Value = LastStatus
            End If

            If LastStatus = 0 Then
                StrStatus = "数据采集通信正常 - 代码:" & LastStatus & " !!!"

                If TagUpdateErr < 0 Then
                    LastStatus = TagUpdateErr
                    StrStatus = "数据采集运行 - 代码:" & LastStatus & " !!!"
                End If
            Else
                StrError = LastStatus.ToString
                ' Codes longer than three characters are sorted by their last two digits. For
                ' 1095, Mid gives "95", which is above 90, so it is a warning. For 1012 it gives
                ' "12", so it is an error. -99 has only three characters and gets the general
                ' error text.
                If Len(StrError) > 3 Then
                    If Val(Mid(StrError, Len(StrError) - 1, 2)) > 90 Then
                        StrStatus = "数据采集通信运行警告 - 代码:" & StrError & " !!!"
                    Else
                        StrStatus = "数据采集通信运行错误 - 代码:" & StrError & " !!!"
                    End If
                Else
                    StrStatus = "数据采集运行错误 - 代码:" & StrError & " !!!"
                End If
            End If

            If LicenPass Then
                tolRunTime.Text = Format(Now(), "yyyy年M月d日dddd HH:mm:ss")
            ElseIf LastStatus < 0 Then
                tolRunTime.Text = "未授权,运行停止..."
            Else
                ' Without a licence, every tick counts toward the running-time limit.
                RunSaveTime += 1
                Dim ss As UInt64
                Dim tmpSs As UInt64
                Dim tmpstr As String

                ' The tick count is divided by 10 before being split into units. For example, 1234
                ' ticks gives 123, which is shown as 2分3秒.
                ss = RunSaveTime \ 10

                tmpstr = ""
                If ss > 0 Then

                    '天
                    tmpSs = ss \ 60 \ 60 \ 24
                    If tmpSs > 0 Then
                        tmpstr &= tmpSs & "天"
                        ss = ss - tmpSs * (60 * 60 * 24)
                    End If

                    '小时
                    tmpSs = ss \ 60 \ 60
                    If tmpSs > 0 Then
                        tmpstr &= tmpSs & "小时"
                        ss = ss - tmpSs * (60 * 60)
                    End If

                    '分钟
                    tmpSs = ss \ 60
                    If tmpSs > 0 Then
                        tmpstr &= tmpSs & "分"
                        ss = ss - tmpSs * (60)
                    End If

                    tmpSs = ss \ 1
                    If tmpSs > 0 Then
                        tmpstr &= tmpSs & "秒"
                    End If

                    tolRunTime.Text = "已运行:" & tmpstr
                End If

                ' At 24000 ticks (2400 in displayed seconds, or 40 minutes), the server is
                ' stopped. The -99 code then sends the next ticks down the "未授权" branch.
                If RunSaveTime >= 12000 * 2 Then
                    Call StopServer()
                    LastStatus = -99
                End If
            End If

            ' Items cannot be added or deleted while communication runs.
            butAddItem.Enabled = False
            butDelItem.Enabled = False

        Else
            butRunOpera.Text = "开始通讯"
            butAddItem.Enabled = True
            butDelItem.Enabled = True

            ' While stopped, the last code is still classified with the same last-two-digit rule,
            ' using stopped-state wording.
            StrError = LastStatus.ToString
            If Len(StrError) > 3 Then
                If Val(Mid(StrError, Len(StrError) - 1, 2)) > 90 Then
                    StrStatus = "通信运行警告 - 代码:" & StrError & " !!!"
                Else
                    StrStatus = "数据采集通信运行错误 - 代码:" & StrError & " !!!"
                End If
            Else
                StrStatus = "运行错误 - 代码:" & StrError & " !!!"
            End If

        End If

    End Sub

#End Region

#Region "主界面显示切换"

    Private Sub butPageEx_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butPageEx.Click
        panPara.Visible = True
        panData.Visible = False
    End Sub

    Private Sub butDataDisp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butDataDisp.Click
        panPara.Visible = False
        panData.Visible = True
    End Sub

#End Region

#Region "触发添加数据项与启动监视"

    Private Sub butAddItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butAddItem.Click

        ' An item needs a read area and a non-negative start address before the add dialog opens.
        ' Non-numeric text passes here because Val returns 0.
        If cmbReadArea.SelectedIndex < 0 Then
            MsgBox("未设置数据项区域", MsgBoxStyle.Exclamation, "错误")
            Exit Sub
        End If

        If Val(txtReadAdd.Text) < 0 Then
            MsgBox("地址输入错误", MsgBoxStyle.Exclamation, "错误")
            Exit Sub
        End If

        frmAddItem.ShowDialog()
    End Sub

#End Region

#Region "数据项的删除"

    Private Sub butDelItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butDelItem.Click

        Dim u As Int16
        Dim v As UInt16

        ' Nothing happens unless a grid cell is selected and at least one item exists.
        If grdData.CurrentCell Is Nothing Then Exit Sub

        '返回DataGridView1所选择单元格的行索引   
        u = grdData.CurrentCell.RowIndex

        If u < 0 Then Exit Sub

        '有数据项

        If MaxGrdIndex < 0 Then Exit Sub

        If MsgBox("是否删除数据项:" & MyTag(u).Name & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "提示") <> MsgBoxResult.Yes Then Exit Sub

        ' A non-zero Handle marks a tag that is registered, so it is removed before its slot is
        ' overwritten.
        If MyTag(u).Handle <> 0 Then
            Call RemoveTag(MyTag(u).Handle)
            MyTag(u).Handle = 0
        End If

        '数据前移
        For v = u To MaxGrdIndex
            ' The loop also reads slot MaxGrdIndex + 1. That moves the status tag down, so after
            ' the decrement it still sits just past the last data item.
            MyTag(v) = MyTag(v + 1)
        Next
        '减一
        MaxGrdIndex = MaxGrdIndex - 1

        ' The grid is refilled before saving because Config_Save walks the grid rows to decide how
        ' many tags to write.
        Call Fill_GrdData()
        Call Config_Save()

    End Sub

#End Region

#Region "数据项数据的定时更新"

    ''' <summary>
    ''' Rebuilds the grid from MyTag(0) to MyTag(MaxGrdIndex). The row number is one-based and the
    ''' PLC column shows PlcIndex + 1.
    ''' </summary>
    Public Function Fill_GrdData() As Boolean

        Dim i As Int32
        Dim p As Int16
        Dim s As String

        grdData.Rows.Clear()

        If MaxGrdIndex < 0 Then Exit Function

        For i = 0 To MaxGrdIndex
            p = MyTag(i).PlcIndex
            grdData.Rows.Add(1)

            grdData.Rows(i).Cells(0).Value = i + 1

            grdData.Rows(i).Cells(1).Value = MyTag(i).Name

            grdData.Rows(i).Cells(2).Value = "Plc" & (p + 1).ToString

            If MyTag(i).DataType > 1 Then
                s = "Hex"
            Else
                s = "Dec"
            End If

            If MyTag(i).ReadWrite = eReadWrite.ReadOnly Then
                ' The address is the area name followed by the PLC's base address plus the item
                ' offset. Because + binds tighter than &, a ReadAdd of 100 and an AddIndex of 5
                ' give the area name followed by 105.
                grdData.Rows(i).Cells(3).Value = StrMemory(MyPlc(p).ReadArea) & MyPlc(p).ReadAdd + MyTag(i).AddIndex
            Else
                grdData.Rows(i).Cells(3).Value = StrMemory(MyPlc(p).WriteArea) & MyPlc(p).WriteAdd + MyTag(i).AddIndex
            End If

            grdData.Rows(i).Cells(4).Value = StrDataT(MyTag(i).DataType)

            grdData.Rows(i).Cells(6).Value = StrReadWrite(MyTag(i).ReadWrite)
            grdData.Rows(i).Cells(5).Value = ""
            ' The value column starts blank and cannot be edited.
            grdData.Rows(i).Cells(5).ReadOnly = True
            '设置1,3,5行背景色
            If (i Mod 2) <> 0 Then
                ' Odd rows and even rows get different backgrounds so that adjacent rows can be
                ' told apart.
                grdData.Rows(i).DefaultCellStyle.BackColor = Color.WhiteSmoke
            Else
                grdData.Rows(i).DefaultCellStyle.BackColor = Color.FromArgb(200, 255, 255)
            End If

        Next

        Return True
    End Function

#End Region

#Region "配置保存"

    ''' <summary>
    ''' Writes a header line, then one line per grid row: number, name, PlcIndex, AddIndex, DataType
    ''' and ReadWrite, all tab-separated. With no items, an empty file is written.
    ''' </summary>
    Public Function Config_Save() As Boolean


        Dim i As UInt16
        Dim c As String = ""

        If MaxGrdIndex >= 0 Then

            c = "MaxItemIndex:" & vbTab & MaxGrdIndex & vbTab & "'" & Now() & vbNewLine

            ' The row count comes from the grid, not from MaxGrdIndex, so the grid must already
            ' match MyTag.
            For i = 0 To grdData.Rows.Count - 1
                c = c & i + 1 & vbTab
                c = c & MyTag(i).Name & vbTab
                c = c & MyTag(i).PlcIndex & vbTab
                c = c & MyTag(i).AddIndex & vbTab
                c = c & MyTag(i).DataType & vbTab
                c = c & MyTag(i).ReadWrite & vbNewLine
            Next

        End If

        IO.File.WriteAllText(Application.StartupPath & "\Tag.ini", c)

        Return True

    End Function

#End Region

#Region "配置载入"

    ''' <summary>
    ''' Reads Tag.ini back into MyTag in file order and sets MaxGrdIndex from the number of item
    ''' lines accepted.
    ''' </summary>
    Public Function Config_Load() As Boolean

        On Error Resume Next

        Dim i As Int16

        If Not IO.File.Exists(Application.StartupPath & "\Tag.ini") Then
            ' i is still 0 here, so a missing file leaves MaxGrdIndex at -1, meaning no items.
            MaxGrdIndex = i - 1
            Return False
        End If

        Dim Liner As Int16
        Dim LineText(32767) As String
        Dim LineTotal As Int16
        Dim iStrLine() As String

        Config_Load = False

        Dim IniFile As IO.StreamReader = New IO.StreamReader(Application.StartupPath & "\Tag.ini", System.Text.Encoding.Default)

        While IniFile.Peek > 0
            '逐行读取INI 文本文件内容
            LineText(Liner) = IniFile.ReadLine

            Liner = Liner + 1

        End While

        IniFile.Close()
        IniFile.Dispose()

        LineTotal = Liner - 1


        For Liner = 0 To LineTotal

            '分割字符串
            iStrLine = Split(LineText(Liner), vbTab)

            '有值
            If UBound(iStrLine) >= 4 Then

                '最大索引值
                If UCase(Trim(iStrLine(0))) = "MAXITEMINDEX:" Then
                    ' The header that Config_Save writes splits into only three fields, so it
                    ' fails the field-count test above. MaxGrdIndex is set from the count at the
                    ' end in any case.
                    MaxGrdIndex = Val(iStrLine(1))
                Else
                    '判断是否英文名
                    If IsChinese(Trim(iStrLine(1))) Then
                        ' Lines whose name IsChinese reports as true are skipped and do not use up
                        ' an index.
                        Continue For
                    End If

                    MyTag(i).Name = Trim(iStrLine(1))
                    MyTag(i).PlcIndex = Val(iStrLine(2))
                    MyTag(i).AddIndex = Val(iStrLine(3))
                    MyTag(i).DataType = Val(iStrLine(4))
                    ' A line with exactly five fields has no sixth field, so this assignment fails
                    ' silently under On Error Resume Next and ReadWrite keeps its previous value.
                    MyTag(i).ReadWrite = Val(iStrLine(5))

                    i = i + 1
                End If

            End If

        Next

        ' The final count replaces any header value. Three accepted lines give MaxGrdIndex 2.
        MaxGrdIndex = i - 1

        Return True

    End Function


#End Region


    Private Sub butLicence_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butLicence.Click
        frmLicence.Show()
    End Sub


    ''' <summary>
    ''' Selections from the ninth PLC upward are pulled back to index 7, which allows at most eight
    ''' PLCs. The reset raises this handler again and rebuilds the list for eight PLCs.
    ''' </summary>
    Private Sub cmbMaxPlcIndex_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbMaxPlcIndex.SelectedIndexChanged

        If cmbMaxPlcIndex.SelectedIndex >= 8 Then
            cmbMaxPlcIndex.SelectedIndex = 7
            frmAbort.ShowDialog()
        Else
            cmbCurrPlc.Items.Clear()

            For i As Int16 = 0 To cmbMaxPlcIndex.SelectedIndex
                cmbCurrPlc.Items.Add("Plc" & (i + 1))
            Next

            cmbCurrPlc.SelectedIndex = 0
        End If

    End Sub

    Private Sub cmbCurrPlc_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbCurrPlc.SelectedIndexChanged
        Me.UpPara(cmbCurrPlc.SelectedIndex)
    End Sub

    Private Sub cmbReadArea_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbReadArea.SelectedIndexChanged
        ' Only the first two read areas can be chosen. A higher choice falls back to index 1 and
        ' opens frmAbort.
        If cmbReadArea.SelectedIndex >= 2 Then
            cmbReadArea.SelectedIndex = 1
            frmAbort.ShowDialog()
            Exit Sub
        End If
    End Sub


End Class
