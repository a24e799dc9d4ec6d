<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLicence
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLicence))
        Me.txtSoftID = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtKey = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.butAck = New System.Windows.Forms.Button()
        Me.butClose = New System.Windows.Forms.Button()
        Me.butLicHelp = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtSoftID
        '
        Me.txtSoftID.Location = New System.Drawing.Point(73, 13)
        Me.txtSoftID.Name = "txtSoftID"
        Me.txtSoftID.ReadOnly = True
        Me.txtSoftID.Size = New System.Drawing.Size(206, 23)
        Me.txtSoftID.TabIndex = 6
        Me.txtSoftID.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 14)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "软件标识:"
        '
        'txtKey
        '
        Me.txtKey.Location = New System.Drawing.Point(73, 51)
        Me.txtKey.Name = "txtKey"
        Me.txtKey.Size = New System.Drawing.Size(206, 23)
        Me.txtKey.TabIndex = 0
        Me.txtKey.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 14)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "软件密匙:"
        '
        'butAck
        '
        Me.butAck.Location = New System.Drawing.Point(210, 87)
        Me.butAck.Name = "butAck"
        Me.butAck.Size = New System.Drawing.Size(72, 28)
        Me.butAck.TabIndex = 13
        Me.butAck.Text = "激活(&A)"
        Me.butAck.UseVisualStyleBackColor = True
        '
        'butClose
        '
        Me.butClose.Location = New System.Drawing.Point(112, 87)
        Me.butClose.Name = "butClose"
        Me.butClose.Size = New System.Drawing.Size(72, 28)
        Me.butClose.TabIndex = 12
        Me.butClose.Text = "关闭(&C)"
        Me.butClose.UseVisualStyleBackColor = True
        '
        'butLicHelp
        '
        Me.butLicHelp.Location = New System.Drawing.Point(15, 87)
        Me.butLicHelp.Name = "butLicHelp"
        Me.butLicHelp.Size = New System.Drawing.Size(72, 28)
        Me.butLicHelp.TabIndex = 14
        Me.butLicHelp.Text = "软件试用(&T)"
        Me.butLicHelp.UseVisualStyleBackColor = True
        '
        'frmLicence
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(300, 125)
        Me.Controls.Add(Me.butLicHelp)
        Me.Controls.Add(Me.butAck)
        Me.Controls.Add(Me.butClose)
        Me.Controls.Add(Me.txtKey)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtSoftID)
        Me.Controls.Add(Me.Label2)
        Me.Font = New System.Drawing.Font("微软雅黑", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmLicence"
        Me.Text = "软件激活"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtSoftID As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents butAck As System.Windows.Forms.Button
    Friend WithEvents butClose As System.Windows.Forms.Button
    Friend WithEvents butLicHelp As System.Windows.Forms.Button
End Class
