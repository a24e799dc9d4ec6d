''' <summary>
''' A dialog that appends one or more tag entries for a chosen PLC station to the shared MyTag
''' array. Loading fills the station list from MaxPlcIndex. The confirm button validates the count,
''' start index and name, then calls AddItem once per tag, and each call writes slot MaxGrdIndex + 1
''' and then advances MaxGrdIndex. After the batch, the main form's grid is refilled, and closing
''' the dialog saves the configuration through frmMain.
''' </summary>
Public Class frmAddItem

    ''' <summary>
    ''' Re-entry guard for the confirm button: set on entry and reset on every exit path.
    ''' </summary>
    Dim Added As Boolean

    Private Sub frmAddItem_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Saves on every close, whether or not any tag was added.
        frmMain.Config_Save()
    End Sub

    Private Sub frmAddItem_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CenterToScreen()
        Me.TopMost = True

        Dim I As Short
        cmbPlcNum.Items.Clear()

        '填充到下拉列表中
        For I = 0 To MaxPlcIndex
            ' Display numbers are one-based: index 0 shows "PLC_1", matching the name prefix built
            ' in AddItem.
            cmbPlcNum.Items.Add("PLC_" & I + 1)
        Next

        cmbPlcNum.SelectedIndex = 0
        cmbDataType.SelectedIndex = 0
        cmbReadWrite.SelectedIndex = 0
    End Sub

    Private Sub butAckAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAckAdd.Click
        Dim Cnt As Short
        Dim NMax As Short
        Dim NIndex As Short
        Dim Sinx As Short


        If Added = True Then Exit Sub '添加过就不要重复添加了
        Added = True

        NMax = Val(txtAddCnt.Text) '参数转换
        NIndex = cmbPlcNum.SelectedIndex
        Sinx = Val(txtAddIndex.Text)


        If NIndex < 0 Then '当前未选择任何PLC站点
            Added = False
            Exit Sub
        End If
        If NMax < 1 Then '个数不可能<1
            Added = False
            Exit Sub
        End If
        If Sinx < 0 Then '索引不可能<0
            Added = False
            Exit Sub
        End If

        ' Data types with index above 1 occupy two words per tag. Example: Sinx 10, NMax 3, type
        ' index 2 gives a last tag at 10 + 2*2 = 14, which must stay below WordLimit.
        If Sinx + (NMax - 1) * If(cmbDataType.SelectedIndex > 1, 2, 1) >= MyPlc(NIndex).WordLimit Then '索引号超出Plc量限制
            MsgBox("当前PLC站点的操作个数已经超出最大限制。", MsgBoxStyle.Exclamation, "添加变量")
            Added = False
            Exit Sub
        End If

        If Trim(txtTagName.Text) <> "" Then
            If IsChinese(Trim(txtTagName.Text)) Then
                MsgBox("变量名称不能为中文", MsgBoxStyle.Exclamation, "添加变量")
                txtTagName.Text = ""
                Added = False
                Exit Sub
            End If
        End If


        Me.butAckAdd.Enabled = False
        For Cnt = 0 To NMax - 1
            AddItem(NIndex, Sinx, Cnt)
        Next
        txtTagName.Text = ""
        frmMain.Fill_GrdData()
        Me.butAckAdd.Enabled = True
        Added = False

    End Sub

    Private Sub butClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' 添加Plc变量
    ''' </summary>
    ''' <param name="PlcNum">Plc的站点号</param>
    ''' <param name="AddOfst">地址索引</param>
    ''' <param name="Num">序号</param>
    Sub AddItem(ByVal PlcNum As Short, ByVal AddOfst As Short, ByVal Num As Short)
        Dim I As Int16
        Dim Name As String
        Dim Cnt As UInt16
        Dim DataType As Short
        Dim ReadWrite As Short
        Dim DataBit As Short

        Dim TagTotal As Short
        ' MaxGrdIndex is only incremented at the end of this method, so each call in the batch
        ' loop writes the next free slot.
        TagTotal = MaxGrdIndex + 1

        '参数转换
        If PlcNum < 0 Then Exit Sub

        DataType = cmbDataType.SelectedIndex
        ReadWrite = cmbReadWrite.SelectedIndex
        Name = "PLC_" & PlcNum + 1


        If DataType > 1 Then
            DataBit = 2
        Else
            DataBit = 1
        End If

        MyTag(TagTotal).Name = Trim(txtTagName.Text)
        MyTag(TagTotal).DataType = DataType
        MyTag(TagTotal).ReadWrite = ReadWrite
        ' Example: AddOfst 10, Num 2, DataBit 2 gives AddIndex 14.
        MyTag(TagTotal).AddIndex = AddOfst + Num * DataBit
        MyTag(TagTotal).PlcIndex = PlcNum

        If Trim(txtTagName.Text) = "" Then '名称为空
            If MyTag(TagTotal).ReadWrite = eReadWrite.ReadOnly Then '只读
                ' Auto-name combines the station name, the memory area text and the absolute
                ' address, which is the base address plus AddIndex.
                MyTag(TagTotal).Name = Name & "_" & StrMemory(MyPlc(PlcNum).ReadArea) & CStr(MyPlc(PlcNum).ReadAdd + MyTag(TagTotal).AddIndex)
            Else '只写
                MyTag(TagTotal).Name = Name & "_" & StrMemory(MyPlc(PlcNum).WriteArea) & CStr(MyPlc(PlcNum).WriteAdd + MyTag(TagTotal).AddIndex)
            End If
        Else
            MyTag(TagTotal).Name = Name & "_" & Trim(txtTagName.Text)
        End If

        '检索相同的名称
        For I = 0 To UBound(MyTag)
            ' On a clash, a "_n" suffix is appended to the already suffixed name and I = -1
            ' restarts the scan at 0. For example, "X" becomes "X_1" and then "X_1_2" until no
            ' other slot matches.
            If MyTag(TagTotal).Name = MyTag(I).Name And TagTotal <> I Then
                MyTag(TagTotal).Name = MyTag(TagTotal).Name & "_" & CStr(Cnt + 1)
                Cnt = Cnt + 1
                I = -1 '新名称从头再检索
            End If
        Next

        MaxGrdIndex = MaxGrdIndex + 1
        ' After the loop this holds Sinx + NMax*DataBit, so the next batch continues where this
        ' one ended.
        txtAddIndex.Text = AddOfst + (Num + 1) * DataBit
    End Sub
End Class
