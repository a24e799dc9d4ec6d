<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddItem
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddItem))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbDataType = New System.Windows.Forms.ComboBox()
        Me.butAckAdd = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtTagName = New System.Windows.Forms.TextBox()
        Me.butClose = New System.Windows.Forms.Button()
        Me.cmbReadWrite = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbPlcNum = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtAddCnt = New System.Windows.Forms.TextBox()
        Me.txtAddIndex = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "数据类型："
        '
        'cmbDataType
        '
        Me.cmbDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDataType.FormattingEnabled = True
        Me.cmbDataType.Items.AddRange(New Object() {"Bool", "Byte", "Int16", "Int32"})
        Me.cmbDataType.Location = New System.Drawing.Point(75, 52)
        Me.cmbDataType.Name = "cmbDataType"
        Me.cmbDataType.Size = New System.Drawing.Size(125, 22)
        Me.cmbDataType.TabIndex = 1
        '
        'butAckAdd
        '
        Me.butAckAdd.Location = New System.Drawing.Point(363, 80)
        Me.butAckAdd.Name = "butAckAdd"
        Me.butAckAdd.Size = New System.Drawing.Size(85, 31)
        Me.butAckAdd.TabIndex = 2
        Me.butAckAdd.Text = "添加位变量"
        Me.butAckAdd.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(70, 14)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "变量名称："
        '
        'txtTagName
        '
        Me.txtTagName.Location = New System.Drawing.Point(75, 14)
        Me.txtTagName.Name = "txtTagName"
        Me.txtTagName.Size = New System.Drawing.Size(125, 23)
        Me.txtTagName.TabIndex = 4
        '
        'butClose
        '
        Me.butClose.Location = New System.Drawing.Point(363, 14)
        Me.butClose.Name = "butClose"
        Me.butClose.Size = New System.Drawing.Size(85, 31)
        Me.butClose.TabIndex = 5
        Me.butClose.Text = "关闭"
        Me.butClose.UseVisualStyleBackColor = True
        '
        'cmbReadWrite
        '
        Me.cmbReadWrite.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbReadWrite.FormattingEnabled = True
        Me.cmbReadWrite.Items.AddRange(New Object() {"只读", "只写"})
        Me.cmbReadWrite.Location = New System.Drawing.Point(75, 89)
        Me.cmbReadWrite.Name = "cmbReadWrite"
        Me.cmbReadWrite.Size = New System.Drawing.Size(125, 22)
        Me.cmbReadWrite.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 93)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 14)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "读写类型："
        '
        'cmbPlcNum
        '
        Me.cmbPlcNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPlcNum.FormattingEnabled = True
        Me.cmbPlcNum.Location = New System.Drawing.Point(282, 15)
        Me.cmbPlcNum.Name = "cmbPlcNum"
        Me.cmbPlcNum.Size = New System.Drawing.Size(66, 22)
        Me.cmbPlcNum.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(209, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 14)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "PLC站号："
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(209, 93)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(70, 14)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "输入个数："
        '
        'txtAddCnt
        '
        Me.txtAddCnt.Location = New System.Drawing.Point(282, 88)
        Me.txtAddCnt.Name = "txtAddCnt"
        Me.txtAddCnt.Size = New System.Drawing.Size(66, 23)
        Me.txtAddCnt.TabIndex = 11
        Me.txtAddCnt.Text = "1"
        Me.txtAddCnt.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtAddIndex
        '
        Me.txtAddIndex.Location = New System.Drawing.Point(282, 51)
        Me.txtAddIndex.Name = "txtAddIndex"
        Me.txtAddIndex.Size = New System.Drawing.Size(66, 23)
        Me.txtAddIndex.TabIndex = 13
        Me.txtAddIndex.Text = "0"
        Me.txtAddIndex.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(209, 55)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(70, 14)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "起始索引："
        '
        'frmAddItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(461, 126)
        Me.Controls.Add(Me.txtAddIndex)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtAddCnt)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmbPlcNum)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbReadWrite)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.butClose)
        Me.Controls.Add(Me.txtTagName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.butAckAdd)
        Me.Controls.Add(Me.cmbDataType)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAddItem"
        Me.Text = "添加PLC变量"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbDataType As System.Windows.Forms.ComboBox
    Friend WithEvents butAckAdd As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTagName As System.Windows.Forms.TextBox
    Friend WithEvents butClose As System.Windows.Forms.Button
    Friend WithEvents cmbReadWrite As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbPlcNum As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtAddCnt As System.Windows.Forms.TextBox
    Friend WithEvents txtAddIndex As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
