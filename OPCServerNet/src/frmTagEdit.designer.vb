<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTagEdit
    Inherits System.Windows.Forms.Form

    'Form 覆盖 Dispose 以清理组件列表。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTagEdit))
        Me.labPlcIndex = New System.Windows.Forms.Label()
        Me.labAddress = New System.Windows.Forms.Label()
        Me.labDataType = New System.Windows.Forms.Label()
        Me.txtTagName = New System.Windows.Forms.TextBox()
        Me.butNewName = New System.Windows.Forms.Button()
        Me.butNewVal = New System.Windows.Forms.Button()
        Me.butClose = New System.Windows.Forms.Button()
        Me.txtData = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'labPlcIndex
        '
        Me.labPlcIndex.AutoSize = True
        Me.labPlcIndex.ForeColor = System.Drawing.Color.Blue
        Me.labPlcIndex.Location = New System.Drawing.Point(42, 13)
        Me.labPlcIndex.Name = "labPlcIndex"
        Me.labPlcIndex.Size = New System.Drawing.Size(42, 14)
        Me.labPlcIndex.TabIndex = 16
        Me.labPlcIndex.Text = "XXXX"
        '
        'labAddress
        '
        Me.labAddress.AutoSize = True
        Me.labAddress.ForeColor = System.Drawing.Color.Blue
        Me.labAddress.Location = New System.Drawing.Point(124, 13)
        Me.labAddress.Name = "labAddress"
        Me.labAddress.Size = New System.Drawing.Size(42, 14)
        Me.labAddress.TabIndex = 18
        Me.labAddress.Text = "XXXX"
        '
        'labDataType
        '
        Me.labDataType.AutoSize = True
        Me.labDataType.ForeColor = System.Drawing.Color.Blue
        Me.labDataType.Location = New System.Drawing.Point(210, 13)
        Me.labDataType.Name = "labDataType"
        Me.labDataType.Size = New System.Drawing.Size(42, 14)
        Me.labDataType.TabIndex = 20
        Me.labDataType.Text = "XXXX"
        '
        'txtTagName
        '
        Me.txtTagName.Location = New System.Drawing.Point(59, 44)
        Me.txtTagName.Name = "txtTagName"
        Me.txtTagName.Size = New System.Drawing.Size(136, 23)
        Me.txtTagName.TabIndex = 25
        Me.txtTagName.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'butNewName
        '
        Me.butNewName.Location = New System.Drawing.Point(14, 83)
        Me.butNewName.Name = "butNewName"
        Me.butNewName.Size = New System.Drawing.Size(75, 28)
        Me.butNewName.TabIndex = 24
        Me.butNewName.Text = "新名称"
        Me.butNewName.UseVisualStyleBackColor = True
        '
        'butNewVal
        '
        Me.butNewVal.Location = New System.Drawing.Point(120, 83)
        Me.butNewVal.Name = "butNewVal"
        Me.butNewVal.Size = New System.Drawing.Size(75, 28)
        Me.butNewVal.TabIndex = 23
        Me.butNewVal.Text = "新数值"
        Me.butNewVal.UseVisualStyleBackColor = True
        '
        'butClose
        '
        Me.butClose.Location = New System.Drawing.Point(229, 83)
        Me.butClose.Name = "butClose"
        Me.butClose.Size = New System.Drawing.Size(75, 28)
        Me.butClose.TabIndex = 22
        Me.butClose.Text = "关闭"
        Me.butClose.UseVisualStyleBackColor = True
        '
        'txtData
        '
        Me.txtData.Location = New System.Drawing.Point(229, 44)
        Me.txtData.Name = "txtData"
        Me.txtData.Size = New System.Drawing.Size(75, 23)
        Me.txtData.TabIndex = 21
        Me.txtData.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(174, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(42, 14)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "数据类型"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(87, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(42, 14)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Modbus地址"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 14)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "节点号"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 14)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "XXXX"
        '
        'frmTagEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(317, 122)
        Me.Controls.Add(Me.labPlcIndex)
        Me.Controls.Add(Me.labAddress)
        Me.Controls.Add(Me.labDataType)
        Me.Controls.Add(Me.txtTagName)
        Me.Controls.Add(Me.butNewName)
        Me.Controls.Add(Me.butNewVal)
        Me.Controls.Add(Me.butClose)
        Me.Controls.Add(Me.txtData)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmTagEdit"
        Me.Text = "标记编辑"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents labPlcIndex As System.Windows.Forms.Label
    Friend WithEvents labAddress As System.Windows.Forms.Label
    Friend WithEvents labDataType As System.Windows.Forms.Label
    Friend WithEvents txtTagName As System.Windows.Forms.TextBox
    Friend WithEvents butNewName As System.Windows.Forms.Button
    Friend WithEvents butNewVal As System.Windows.Forms.Button
    Friend WithEvents butClose As System.Windows.Forms.Button
    Friend WithEvents txtData As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
