<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.lstTagName = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.butDeLink = New System.Windows.Forms.Button()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.txtNewValue = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.butDataSet = New System.Windows.Forms.Button()
        Me.butLink = New System.Windows.Forms.Button()
        Me.txtServerIP = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtServerPort = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.labInfor = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lstTagName
        '
        Me.lstTagName.FormattingEnabled = True
        Me.lstTagName.ItemHeight = 14
        Me.lstTagName.Location = New System.Drawing.Point(12, 12)
        Me.lstTagName.Name = "lstTagName"
        Me.lstTagName.ScrollAlwaysVisible = True
        Me.lstTagName.Size = New System.Drawing.Size(146, 172)
        Me.lstTagName.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(176, 115)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 14)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "当前数值："
        '
        'butDeLink
        '
        Me.butDeLink.Location = New System.Drawing.Point(379, 150)
        Me.butDeLink.Name = "butDeLink"
        Me.butDeLink.Size = New System.Drawing.Size(93, 31)
        Me.butDeLink.TabIndex = 3
        Me.butDeLink.Text = "关闭连接"
        Me.butDeLink.UseVisualStyleBackColor = True
        '
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(259, 111)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.ReadOnly = True
        Me.txtValue.Size = New System.Drawing.Size(100, 23)
        Me.txtValue.TabIndex = 4
        Me.txtValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtNewValue
        '
        Me.txtNewValue.Location = New System.Drawing.Point(259, 157)
        Me.txtNewValue.Name = "txtNewValue"
        Me.txtNewValue.Size = New System.Drawing.Size(100, 23)
        Me.txtNewValue.TabIndex = 6
        Me.txtNewValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(176, 161)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 14)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "准备值："
        '
        'butDataSet
        '
        Me.butDataSet.Location = New System.Drawing.Point(379, 84)
        Me.butDataSet.Name = "butDataSet"
        Me.butDataSet.Size = New System.Drawing.Size(93, 31)
        Me.butDataSet.TabIndex = 7
        Me.butDataSet.Text = "数值写入"
        Me.butDataSet.UseVisualStyleBackColor = True
        '
        'butLink
        '
        Me.butLink.Location = New System.Drawing.Point(379, 18)
        Me.butLink.Name = "butLink"
        Me.butLink.Size = New System.Drawing.Size(93, 31)
        Me.butLink.TabIndex = 9
        Me.butLink.Text = "连接服务器"
        Me.butLink.UseVisualStyleBackColor = True
        '
        'txtServerIP
        '
        Me.txtServerIP.Location = New System.Drawing.Point(259, 19)
        Me.txtServerIP.Name = "txtServerIP"
        Me.txtServerIP.Size = New System.Drawing.Size(100, 23)
        Me.txtServerIP.TabIndex = 14
        Me.txtServerIP.Text = "192.168.1.80"
        Me.txtServerIP.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(176, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 14)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "服务器IP："
        '
        'txtServerPort
        '
        Me.txtServerPort.Location = New System.Drawing.Point(259, 65)
        Me.txtServerPort.Name = "txtServerPort"
        Me.txtServerPort.Size = New System.Drawing.Size(100, 23)
        Me.txtServerPort.TabIndex = 16
        Me.txtServerPort.Text = "8500"
        Me.txtServerPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(176, 69)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 14)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "服务器端口："
        '
        'labInfor
        '
        Me.labInfor.AutoSize = True
        Me.labInfor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.labInfor.Location = New System.Drawing.Point(12, 204)
        Me.labInfor.Name = "labInfor"
        Me.labInfor.Size = New System.Drawing.Size(70, 14)
        Me.labInfor.TabIndex = 17
        Me.labInfor.Text = "Is all OK"
        Me.labInfor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(489, 228)
        Me.Controls.Add(Me.labInfor)
        Me.Controls.Add(Me.txtServerPort)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtServerIP)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.butLink)
        Me.Controls.Add(Me.butDataSet)
        Me.Controls.Add(Me.txtNewValue)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtValue)
        Me.Controls.Add(Me.butDeLink)
        Me.Controls.Add(Me.lstTagName)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "Form1"
        Me.Text = "Easy Net Client"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstTagName As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents butDeLink As System.Windows.Forms.Button
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents txtNewValue As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents butDataSet As System.Windows.Forms.Button
    Friend WithEvents butLink As System.Windows.Forms.Button
    Friend WithEvents txtServerIP As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtServerPort As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents labInfor As System.Windows.Forms.Label

End Class
