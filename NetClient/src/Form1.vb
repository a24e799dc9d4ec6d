''' <summary>
''' A form that connects to a data server, lists the server's tag names and reads or writes the
''' value of the selected tag. The user must connect first, because the list that the read and write
''' handlers use is filled only by the connect button. Each server call reports status text that is
''' shown in labInfor. The code treats a negative return as failure, and the handler then stops with
''' a message box.
''' </summary>
Public Class Form1

    Private Sub butLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butLink.Click
        Dim i As Int16
        Dim strInfor As String = ""
        Dim sTagNames() As String
        Dim nRet As Int16
        Dim strTagNames As String = ""

        strInfor = ""

        '连接服务器
        nRet = LinkServer(Trim(txtServerIP.Text), Val(txtServerPort.Text), strInfor)
        labInfor.Text = strInfor

        If nRet < 0 Then
            MsgBox("数据服务器连接失败.", vbExclamation, "连接服务器")
            Exit Sub
        End If

        '读取标签名称
        nRet = ReadTag("TagNames", strTagNames, strInfor)
        labInfor.Text = strInfor
        If nRet < 0 Then
            MsgBox("读取所有标签名称失败.", vbExclamation, "连接服务器")
            Exit Sub
        End If

        'Tag1,Tag2,Tag3,Tag4,Tag5
        If strTagNames <> "" Then
            sTagNames = Split(strTagNames, ",")
            If UBound(sTagNames) >= 0 Then
                lstTagName.Items.Clear()
                For i = 0 To UBound(sTagNames)
                    lstTagName.Items.Add(sTagNames(i))
                Next
            End If
        End If
    End Sub

    Private Sub butDeLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butDeLink.Click
        Dim nRet As Int16

        '关闭连接
        nRet = CloseLink()
        If nRet < 0 Then
            MsgBox("断开服务器连接失败.", vbExclamation, "断开服务器")
            Exit Sub
        End If
    End Sub

    Private Sub lstTagName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTagName.SelectedIndexChanged
        Dim i As Int16
        Dim nRet As Int16
        Dim strInfor As String = ""
        Dim sTagValue As String = ""

        If lstTagName.Items.Count < 1 Then Exit Sub

        i = lstTagName.SelectedIndex

        ' SelectedIndex is -1 when nothing is selected, so no read is sent then.
        If i < 0 Then Exit Sub

        nRet = ReadTag(lstTagName.Items.Item(i).ToString(), sTagValue, strInfor)
        labInfor.Text = strInfor
        If nRet < 0 Then
            MsgBox("标签数据读取失败.", vbExclamation, "读标签数据")
            Exit Sub
        End If

        ' This is reached only on success, so a failed read leaves the previous value showing.
        txtValue.Text = sTagValue

    End Sub

    Private Sub butDataSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butDataSet.Click
        Dim i As Int16
        Dim nRet As Int16
        Dim strInfor As String = ""
        Dim vWrite As String
        If lstTagName.Items.Count < 1 Then Exit Sub

        i = lstTagName.SelectedIndex
        If i < 0 Then Exit Sub

        ' The new value is sent as trimmed text, so an empty box sends an empty string.
        vWrite = Trim(txtNewValue.Text)

        nRet = WriteTag(lstTagName.Items.Item(i).ToString(), vWrite, strInfor)
        labInfor.Text = strInfor
        If nRet < 0 Then
            MsgBox("写标签数据失败.", vbExclamation, "写标签数据")
            Exit Sub
        End If

    End Sub

End Class
