' Starts and stops an OPC server whose tags mirror the rows of grdData, and saves the station
' settings behind it. StartServer runs several steps in order: guard checks, licence check, tag
' creation, Para_Save and Config_Save, then CalWordCount. It then splits each station's read and
' write points into packets and starts one background thread per station. StopServer undoes this
' and finally removes the tags. The methods share form-wide state, chiefly MyPlc, MyTag,
' MaxPlcIndex, MaxGrdIndex and SysRun, which is True only while the threads and timer run.
Imports System.IO
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '服务器注册参数

    '启动OPC服务器
    Public Sub StartServer()
        ' Returns silently if the server is already running, not registered, or the local IP fails
        ' CheckIP.
        If SysRun = True Then Exit Sub
        If SysReg = False Then Exit Sub
        If CheckIP(LocalIP) = False Then Exit Sub

        ' LicenPass starts True and is cleared by an empty key or a negative KeyCheck result, but
        ' startup continues either way.
        LicenPass = True
        Dim strKey As String = frmLicence.BinKeyLoad()
        If strKey = "" Then LicenPass = False

        Dim i As Short
        Dim ReadBlock As Short, ReadLeft As Short   '读包个数，读尾数
        Dim WriteBlock As Short, WriteLeft As Short '写包个数，写尾数
        Dim MyThread() As Thread
        Dim TagFlag As Boolean
        '检查软件授权
        Dim KeyFlag As Short
        KeyFlag = frmLicence.KeyCheck(strKey)
        If KeyFlag < 0 Then LicenPass = False

        ' A tag failure stops startup before anything is saved. If Para_Save fails on the next
        ' line, the tags just made are removed again: Count MaxGrdIndex+2 covers the grid tags
        ' plus the extra tag at MaxGrdIndex+1.
        TagFlag = Tag_AddNew()      '创建新标签
        If TagFlag = False Then Exit Sub
        '保存配置
        If Para_Save() = False Then Tag_Remove(0, MaxGrdIndex + 2) : Exit Sub
        Config_Save()
        '计算点数
        CalWordCount()

        '单次读写字数=通讯最大字数 
        '包个数=字数/单次读写字数
        '列包的长度=单次读写字数*包个数+尾数
        For i = 0 To MaxPlcIndex
            MyPlc(i).CommError = StationErr.空闲
            MyPlc(i).PlcLink = False
            MyPlc(i).IniWtVal = False   ' The new tags are seeded from the device's write area again.
            ' Packet length in words is 96 for protocol 0 and 30 for protocol 1. Any other
            ' protocol keeps the CommRdLen/CommWtLen it already had.
            If MyPlc(i).Protocol = 0 Then
                MyPlc(i).CommRdLen = 96
                MyPlc(i).CommWtLen = 96
            ElseIf MyPlc(i).Protocol = 1 Then
                MyPlc(i).CommRdLen = 30 '保持30
                MyPlc(i).CommWtLen = 30
            End If
            ' Example: ReadCount 200 with length 96 gives ReadBlock 2 and ReadLeft 8, so 3
            ' packets. ReadCount 50 gives ReadBlock 0, so one packet whose length shrinks to 50.
            ReadBlock = MyPlc(i).ReadCount \ MyPlc(i).CommRdLen '读包个数
            ReadLeft = MyPlc(i).ReadCount Mod MyPlc(i).CommRdLen '读尾数
            If ReadBlock = 0 Then
                MyPlc(i).CommRdNum = 1
                MyPlc(i).CommRdLen = MyPlc(i).ReadCount
            ElseIf ReadLeft > 0 Then
                MyPlc(i).CommRdNum = CUShort(ReadBlock + 1)
            Else
                MyPlc(i).CommRdNum = CUShort(ReadBlock)
            End If
            ' Block*Len+Left always equals ReadCount, so PDR holds exactly ReadCount words, e.g.
            ' upper bound 2*96+8-1=199. ReadCount 0 gives an upper bound of -1, an empty array.
            ReDim MyPlc(i).PDR(ReadBlock * MyPlc(i).CommRdLen + ReadLeft - 1)

            ' Same split for writes. An exact multiple such as 192 with 96 gives 2 packets and no
            ' tail.
            WriteBlock = MyPlc(i).WriteCount \ MyPlc(i).CommWtLen '写包个数
            WriteLeft = MyPlc(i).WriteCount Mod MyPlc(i).CommWtLen '写尾数
            If WriteBlock = 0 Then
                MyPlc(i).CommWtNum = 1
                MyPlc(i).CommWtLen = MyPlc(i).WriteCount
            ElseIf WriteLeft > 0 Then
                MyPlc(i).CommWtNum = CUShort(WriteBlock + 1)
            Else
                MyPlc(i).CommWtNum = CUShort(WriteBlock)
            End If
            ReDim MyPlc(i).PDW(WriteBlock * MyPlc(i).CommWtLen + WriteLeft - 1)
        Next

        ' Threads and the timer start when any station in use has points.
        If MaxPlcIndex >= 0 And MyPlc.Take(MaxPlcIndex + 1).Any(Function(p) p.ReadCount > 0 Or p.WriteCount > 0) Then
            ' If no active station has points, SysRun stays False and no thread or timer starts,
            ' though the tags made above stay in place.
            SysRun = True
            '初始化进行通讯的线程
            ReDim MyThread(0 To MaxPlcIndex)
            ' The station index is passed as the thread's start argument. Protocol 0 uses
            ' InvokePlcComm and every other protocol uses InvokeDtuComm.
            For i = 0 To MaxPlcIndex
                If MyPlc(i).Protocol = 0 Then
                    MyThread(i) = New Thread(AddressOf InvokePlcComm)
                Else
                    MyThread(i) = New Thread(AddressOf InvokeDtuComm)
                End If

                ' Background threads do not keep the process alive after the form closes.
                MyThread(i).IsBackground = True
                MyThread(i).Start(i)
            Next

            timUpTag.Start()   '启动更新数据定时器

            '初始化进行Socket发送的线程
            If ServerIP <> "" Then
                ' A blank ServerIP means no sender is opened and DataServer is set to 0, as
                ' StopServer also does.
                IniSender(ServerIP, ServerPort)
            Else
                DataServer = 0
            End If

            tolPLC.Text = CStr(MaxPlcIndex + 1)
            tolTotalNum.Text = ResourceStrings.StringTable.GetString(5378) & CStr(MaxGrdIndex + 1)
            StrStatus = ResourceStrings.StringTable.GetString(5396)
        End If

    End Sub

    '计算读写点数
    '单个站读写以规定长度为单位
    '读写点数要加2个拼接符
    Public Sub CalWordCount()
        ' Example: read tags at AddIndex 0, 5 and 9 give ReadCount 9+2=11. A station with no read
        ' tags stays at -1 and becomes 0. Write tags are matched by the literal 1. Tags with any
        ' other ReadWrite value count toward neither total.
        Dim i As UShort, PlcMark As Short

        ' Every MyPlc entry is reset, not only those up to MaxPlcIndex, so unused stations end at
        ' 0.
        For i = 0 To UBound(MyPlc)
            MyPlc(i).ReadCount = -1
            MyPlc(i).WriteCount = -1
        Next

        For i = 0 To MaxGrdIndex
            PlcMark = MyTag(i).PlcIndex
            If MyTag(i).ReadWrite = eReadWrite.ReadOnly Then
                If MyTag(i).AddIndex > MyPlc(PlcMark).ReadCount Then MyPlc(PlcMark).ReadCount = CShort(MyTag(i).AddIndex)
            End If
            If MyTag(i).ReadWrite = 1 Then
                If MyTag(i).AddIndex > MyPlc(PlcMark).WriteCount Then MyPlc(PlcMark).WriteCount = CShort(MyTag(i).AddIndex)
            End If
        Next

        For i = 0 To UBound(MyPlc)
            If MyPlc(i).ReadCount >= 0 Then
                MyPlc(i).ReadCount += 2
            Else
                MyPlc(i).ReadCount = 0
            End If
            If MyPlc(i).WriteCount >= 0 Then
                MyPlc(i).WriteCount += 2
            Else
                MyPlc(i).WriteCount = 0
            End If
        Next

    End Sub

    ''' <summary>
    ''' Toggles the server. Stopping needs a Yes in the confirmation box; starting needs none.
    ''' </summary>
    Private Sub butRunOpera_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butRunOpera.Click
        Dim reply As MsgBoxResult

        If SysRun = True Then
            reply = MsgBox(ResourceStrings.StringTable.GetString(5416), MsgBoxStyle.YesNo + MsgBoxStyle.Question, ResourceStrings.StringTable.GetString(5442))
            If reply <> MsgBoxResult.Yes Then Exit Sub

            StopServer()
        Else
            StartServer()
        End If

    End Sub

    ''' <summary>
    ''' Order: close the sender, clear SysRun, stop the timer, delink each station, then
    ''' RequestDisconnect. After a 200 ms pause, the tags are removed last.
    ''' </summary>
    Public Sub StopServer()
        '关闭发送数据的Socket
        If ServerIP <> "" Then
            CloseSender()
        Else
            DataServer = 0
        End If

        SysRun = False
        timUpTag.Stop()

        grpPara.Enabled = True
        '关闭正在通讯的串口   
        For i As Short = 0 To MaxPlcIndex
            MyPlc(i).CommError = StationErr.空闲
            MyPlc(i).PlcLink = False
            PLC.DeLink(MyPlc(i).Handle)
        Next
        RequestDisconnect()
        Thread.Sleep(200)
        Call Tag_Remove(0, MaxGrdIndex + 2)
        StrStatus = ResourceStrings.StringTable.GetString(5454) & LastStatus & ResourceStrings.StringTable.GetString(5464)

    End Sub

    ''' <summary>
    ''' Para_Save also reads this checkbox into AutoRun, so both paths agree.
    ''' </summary>
    Private Sub chkAutoRun_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoRun.CheckedChanged

        If chkAutoRun.Checked = True Then
            AutoRun = 1
        Else
            AutoRun = 0
        End If

    End Sub

    '采采分离模式，下载安装dll
    Private Function RegServer() As Boolean
        ' Runs only when the folder exists. Each of the two files is copied only if missing, and
        ' the two Shell calls return without waiting. The registry update always runs and sets the
        ' result, using the first GUID, name, description and path entries.
        Dim RunPath As String

        RunPath = ResourceStrings.StringTable.GetString(5470)
        If Directory.Exists(RunPath) Then
            If File.Exists(ResourceStrings.StringTable.GetString(5512)) = False Then
                File.Copy(Application.StartupPath & ResourceStrings.StringTable.GetString(5582), ResourceStrings.StringTable.GetString(5614), True)
            End If
            If File.Exists(ResourceStrings.StringTable.GetString(5686)) = False Then
                File.Copy(Application.StartupPath & ResourceStrings.StringTable.GetString(5754), ResourceStrings.StringTable.GetString(5784), True)
            End If
            Shell(ResourceStrings.StringTable.GetString(5854), AppWinStyle.MinimizedFocus, False)
            Shell(ResourceStrings.StringTable.GetString(5946), AppWinStyle.MinimizedFocus, False)
        End If
        Return UpdateRegistry(GUID(0), SvrName(0), SvrDesc(0), ExePath(0))

    End Function

    '初始化服务器 
    '参数1：随机生产的GUID,必须跟RefistryEntry中的一致 
    Private Function IniServer() As Boolean

        ' The return variable holds each step's result, so the first failing call ends the chain
        ' with False. True means every setup call and both notification hooks succeeded.
        IniServer = SetVendorInfo(VendorInfo(0))
        If IniServer = False Then Exit Function
        IniServer = InitWTOPCsvr(GUID(0), 100) '调试时该参数可设100，发布时应设0
        If IniServer = False Then Exit Function
        IniServer = ResetServerRate(100)
        If IniServer = False Then Exit Function

        'Enbale Unknown Item Notification
        '未知Tag要添加
        WCB = AddressOf MyWriteCallback
        ' The write and unknown-item callbacks are kept in variables before being handed to the
        ' enable calls below.
        UICB = AddressOf MyUnknownItemCallback
        IniServer = EnableWriteNotification(WCB, -1)
        If IniServer = False Then Exit Function

        IniServer = EnableUnknownItemNotification(UICB)
        If IniServer = False Then Exit Function

    End Function

    ''' <summary>
    ''' Rejects MaxGrdIndex of 0 or less, which means at least two grid rows are needed, and 400 or
    ''' more. Tags fill MyTag 0..MaxGrdIndex from column 1 of the grid, plus one extra tag at
    ''' MaxGrdIndex+1.
    ''' </summary>
    Private Function Tag_AddNew() As Boolean
        Dim i As Short
        Dim setvalue As Object
        Dim canwrite As Boolean

        If MaxGrdIndex <= 0 Then Return False
        If MaxGrdIndex >= 400 Then Return False


        'Create Tags 
        '按行创建标签 
        For i = 0 To MaxGrdIndex
            MyTag(i).Name = Trim(CStr(grdData.Rows(i).Cells(1).Value))
            Tagbyte = StringToByte(MyTag(i).Name)

            ' Any ReadWrite value above ReadOnly makes the tag writable by clients.
            If MyTag(i).ReadWrite > eReadWrite.ReadOnly Then
                canwrite = True
            Else
                canwrite = False
            End If

            ' VT_R4 tags start with a floating-point zero, so the initial value has that type; all
            ' other types start with integer zero.
            If MyTag(i).DataType = TagField.eDataType.VT_R4 Then
                setvalue = 0.0
            Else
                setvalue = 0
            End If

            ' The returned handle is kept so Tag_Remove can release it later.
            MyTag(i).Handle = CreateTag(Tagbyte(0), setvalue, OPCQuality.OPC_QUALITY_GOOD, canwrite)
            MyTag(i).Value = 0
        Next

        '注册未知Tag
        '如果客户端添加了一个服务器不存在的Tag时，把此Tag登记保存
        'Note: We have to create at least one tag, otherwise 
        'the server is rejected by OPC Client Test 2.04
        MyTag(MaxGrdIndex + 1).Name = ResourceStrings.StringTable.GetString(6038)
        Tagbyte = StringToByte(MyTag(MaxGrdIndex + 1).Name)
        MyTag(MaxGrdIndex + 1).Handle = CreateTag(Tagbyte(0), 0, OPCQuality.OPC_QUALITY_GOOD, 0)
        MyTag(MaxGrdIndex + 1).Value = 0

        Return True
    End Function

    ''' <summary>
    ''' Count is an exclusive end index, not a count from Index. Tags with handle 0 are skipped. A
    ''' handle is zeroed even when its removal fails, and the loop then stops, leaving later tags in
    ''' place.
    ''' </summary>
    Public Function Tag_Remove(ByVal Index As Short, ByVal Count As Short) As Boolean
        Dim boResult As Boolean
        Dim i As Short
        For i = Index To Count - 1
            If MyTag(i).Handle <> 0 Then
                boResult = RemoveTag(MyTag(i).Handle)
                MyTag(i).Handle = 0
                If boResult = False Then
                    Return False
                End If
            End If
        Next

        Return True
    End Function

    '读写数据库
    Private Function Update_GrdData() As Boolean
        Dim j As Short
        Dim i As Integer

        ' Copies each tag value into column 5 of the matching grid row by position. MyTag must
        ' have at least as many entries as the grid has rows.
        j = grdData.Rows.Count - 1
        For i = 0 To j
            grdData.Rows(i).Cells(5).Value = Val(MyTag(i).Value)
        Next

        Return True
    End Function

    '保存参数
    Private Sub butParaSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butParaSave.Click
        Dim reply As MsgBoxResult

        If SysRun = True Then
            reply = MsgBox(ResourceStrings.StringTable.GetString(6066), MsgBoxStyle.YesNo + MsgBoxStyle.Question, ResourceStrings.StringTable.GetString(6112))
            ' No cancels the save. Yes stops the running server first, then the save goes ahead.
            If reply = MsgBoxResult.No Then Exit Sub
            If reply = MsgBoxResult.Yes Then
                StopServer()
            End If
        End If

        Para_Save()
    End Sub

    ''' <summary>
    ''' Reads the form into shared settings, but only the station chosen in cmbCurrPlc takes new
    ''' values; the others keep what they held. A duplicate check or save failure returns False
    ''' before the file is written.
    ''' </summary>
    Public Function Para_Save() As Boolean
        Dim strTemp As String = ""
        Dim PlcMark As Short, i As Short, j As Short

        LocalIP = Trim(txtLocalIP.Text)
        LocalPort = Val(txtLocalPort.Text)

        ServerIP = Trim(txtServerIP.Text)
        ServerPort = Val(txtServerPort.Text)

        If chkAutoRun.Checked = True Then
            AutoRun = 1
        Else
            AutoRun = 0
        End If

        ' MaxPlcIndex is the combo index, so selecting index 2 means three active stations.
        MaxPlcIndex = CUShort(cmbMaxPlcIndex.SelectedIndex)

        PlcMark = CShort(cmbCurrPlc.SelectedIndex)
        MyPlc(PlcMark).Protocol = CUShort(cmbProtocol.SelectedIndex)
        MyPlc(PlcMark).IpAddress = Trim(txtRemoteIP.Text)
        MyPlc(PlcMark).NetPort = CUInt(Val(txtRemotePort.Text))
        MyPlc(PlcMark).Station = CUShort(Val(txtStation.Text))
        MyPlc(PlcMark).ReadArea = CUShort(cmbReadArea.SelectedIndex)
        MyPlc(PlcMark).ReadAdd = CUShort(Val(txtReadAdd.Text))
        MyPlc(PlcMark).WriteArea = CUShort(cmbWriteArea.SelectedIndex)
        MyPlc(PlcMark).WriteAdd = CUShort(Val(txtWriteAdd.Text))
        MyPlc(PlcMark).ReadExByte = CUShort(cmbRdExByte.SelectedIndex)
        MyPlc(PlcMark).ReadExWord = CUShort(cmbRdExWord.SelectedIndex)
        MyPlc(PlcMark).WriteExByte = CUShort(cmbWtExByte.SelectedIndex)
        MyPlc(PlcMark).WriteExWord = CUShort(cmbWtExWord.SelectedIndex)

        '判断模块IP是否有重复
        For i = 0 To UBound(MyPlc)

            If i > MaxPlcIndex Then Exit For
            For j = 0 To UBound(MyPlc)
                If j > MaxPlcIndex Then Exit For
                If j <> i Then
                    If MyPlc(i).IpAddress = MyPlc(j).IpAddress And Trim(MyPlc(i).IpAddress) <> "" Then
                        MsgBox(ResourceStrings.StringTable.GetString(1394) & i + 1 & ResourceStrings.StringTable.GetString(6124) & j + 1 & ResourceStrings.StringTable.GetString(6136), MsgBoxStyle.Exclamation, ResourceStrings.StringTable.GetString(6112))
                        Return False
                    End If
                End If
            Next

        Next


        ' The header record holds local IP, local port, AutoRun, MaxPlcIndex, server IP and server
        ' port. One resource string separates the fields and another closes the record, as in the
        ' station records below.
        strTemp = strTemp & ResourceStrings.StringTable.GetString(6156) & LocalIP & ResourceStrings.StringTable.GetString(6172) & LocalPort & ResourceStrings.StringTable.GetString(6172) & AutoRun _
        & ResourceStrings.StringTable.GetString(6172) & MaxPlcIndex & ResourceStrings.StringTable.GetString(6172) & ServerIP & ResourceStrings.StringTable.GetString(6172) & ServerPort & ResourceStrings.StringTable.GetString(6178)

        '保存模块参数
        For i = 0 To MaxPlcIndex
            strTemp = strTemp & ResourceStrings.StringTable.GetString(1394) & i & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).Protocol & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).IpAddress _
            & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).NetPort & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).Station _
            & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).ReadArea & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).ReadAdd _
            & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).WriteArea & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).WriteAdd _
            & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).ReadExByte & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).ReadExWord _
            & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).WriteExByte & ResourceStrings.StringTable.GetString(6172) & MyPlc(i).WriteExWord & ResourceStrings.StringTable.GetString(6178)
        Next

        ' WriteAllText replaces the whole file, so stations above MaxPlcIndex are dropped from it.
        ' The grid is then refilled from the saved data.
        File.WriteAllText(Application.StartupPath & ResourceStrings.StringTable.GetString(5114), strTemp)
        '更新数据库
        Fill_GrdData()

        StrStatus = ResourceStrings.StringTable.GetString(6188)
        Return True
    End Function


End Class
