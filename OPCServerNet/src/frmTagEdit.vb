''' <summary>
''' Edits the one tag selected by the shared EditTagIndex. Load raises EditShow and fills the fields
''' through EditUp. The value button converts the typed text to the tag's data type, stores it,
''' publishes it with good quality and sends it to the PLC. The name button renames the tag only
''' while SysRun is false, then refreshes the main grid. Closing sets the index back to -1 so the
''' handlers' range checks reject it.
''' </summary>
Public Class frmTagEdit

    Private Sub frmTagEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterToScreen()
        TopMost = True
        EditShow = True

        EditUp(EditTagIndex)
    End Sub
    Public Sub EditUp(ByVal Item As Short)
        If Item < 0 Or Item > MaxGrdIndex Then
            Exit Sub
        End If
        ' Tags at or below ReadOnly get a locked value box, and butNewVal ignores them too.
        If MyTag(Item).ReadWrite <= eReadWrite.ReadOnly Then
            txtData.ReadOnly = True
        Else
            txtData.ReadOnly = False
        End If
        If SysRun Then
            txtTagName.ReadOnly = True
        Else
            txtTagName.ReadOnly = False
        End If
        Dim mPlcIndex As UInt16 = MyTag(Item).PlcIndex
        txtTagName.Text = MyTag(Item).Name
        ' PlcIndex is zero-based but shown from one, so index 0 reads "#1".
        labPlcIndex.Text = "#" & (mPlcIndex + 1)
        If MyTag(Item).ReadWrite <= eReadWrite.ReadOnly Then
            ' Because + binds tighter than &, base address plus offset is summed first: ReadAdd
            ' 100 and AddIndex 3 give the area prefix followed by "103".
            labAddress.Text = StrMemory(MyPlc(mPlcIndex).ReadArea) & MyPlc(mPlcIndex).ReadAdd + MyTag(Item).AddIndex
        Else
            labAddress.Text = StrMemory(MyPlc(mPlcIndex).WriteArea) & MyPlc(mPlcIndex).WriteAdd + MyTag(Item).AddIndex
        End If
        labDataType.Text = StrDataType(MyTag(Item).DataType)
        ' Val yields 0 for text with no leading number.
        txtData.Text = Val(MyTag(Item).Value).ToString
    End Sub

    Private Sub butClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butClose.Click
        EditTagIndex = -1
        EditShow = False
        Close()
    End Sub

    Private Sub butNewVal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butNewVal.Click
        Dim Item As Short = EditTagIndex
        If Item < 0 Or Item > MaxGrdIndex Then
            Exit Sub
        End If
        If MyTag(Item).ReadWrite <= eReadWrite.ReadOnly Then
            Exit Sub
        End If
        Try
            ' Other data types skip conversion but still republish the old value.
            Select Case MyTag(Item).DataType '变换数据类型
                Case TagField.eDataType.VT_I2 '短整型
                    ' A value out of the type's range, such as 70000 for Int16, throws and shows
                    ' the message box below.
                    MyTag(Item).Value = CType(Val(txtData.Text), Int16)
                Case TagField.eDataType.VT_UI2 '无符号短整型
                    MyTag(Item).Value = CType(Val(txtData.Text), UInt16)
                Case TagField.eDataType.VT_I4 '长整形
                    MyTag(Item).Value = CType(Val(txtData.Text), Int32)
                Case TagField.eDataType.VT_R4 '浮点型
                    MyTag(Item).Value = CType(Val(txtData.Text), Single)
            End Select
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "数据无效")
            Exit Sub
        End Try
        ' The stored value is published before the PLC write.
        UpdateTag(MyTag(Item).Handle, MyTag(Item).Value, OPCQuality.OPC_QUALITY_GOOD)
        TagToPlc(Item)
    End Sub

    Private Sub butNewName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butNewName.Click
        Dim Item As Short = EditTagIndex
        If Item < 0 Or Item > MaxGrdIndex Then
            Exit Sub
        End If
        If SysRun Then
            MsgBox("Modbus服务运行中不能改标记描述或名称!" & Chr(10) & _
            "无效。请重新程序", MsgBoxStyle.Exclamation, "程序未运行")
            Exit Sub
        End If
        MyTag(Item).Name = Trim(txtTagName.Text)
        ' Redraws the main grid so the new name appears there.
        frmMain.Fill_GrdData()
    End Sub

End Class
