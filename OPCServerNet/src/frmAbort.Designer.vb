<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbort
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbort))
        Me.butClose = New System.Windows.Forms.Button
        Me.labInfor = New System.Windows.Forms.Label
        Me.labSell1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.labSell2 = New System.Windows.Forms.Label
        Me.labSell3 = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'butClose
        '
        Me.butClose.Location = New System.Drawing.Point(359, 121)
        Me.butClose.Name = "butClose"
        Me.butClose.Size = New System.Drawing.Size(85, 31)
        Me.butClose.TabIndex = 6
        Me.butClose.Text = "&Close"
        Me.butClose.UseVisualStyleBackColor = True
        '
        'labInfor
        '
        Me.labInfor.AutoSize = True
        Me.labInfor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.labInfor.Location = New System.Drawing.Point(16, 81)
        Me.labInfor.Name = "labInfor"
        Me.labInfor.Size = New System.Drawing.Size(49, 14)
        Me.labInfor.TabIndex = 7
        Me.labInfor.Text = "Label1"
        '
        'labSell1
        '
        Me.labSell1.AutoSize = True
        Me.labSell1.Font = New System.Drawing.Font("Times New Roman", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.labSell1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.labSell1.Location = New System.Drawing.Point(138, 9)
        Me.labSell1.Name = "labSell1"
        Me.labSell1.Size = New System.Drawing.Size(49, 14)
        Me.labSell1.TabIndex = 8
        Me.labSell1.Text = "Label1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Times New Roman", 10.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Location = New System.Drawing.Point(5, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(119, 14)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "NORTHWIND LABS"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(6, 6)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(117, 50)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'labSell2
        '
        Me.labSell2.AutoSize = True
        Me.labSell2.Font = New System.Drawing.Font("Times New Roman", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.labSell2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.labSell2.Location = New System.Drawing.Point(138, 32)
        Me.labSell2.Name = "labSell2"
        Me.labSell2.Size = New System.Drawing.Size(49, 14)
        Me.labSell2.TabIndex = 11
        Me.labSell2.Text = "Label1"
        '
        'labSell3
        '
        Me.labSell3.AutoSize = True
        Me.labSell3.Font = New System.Drawing.Font("Times New Roman", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.labSell3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.labSell3.Location = New System.Drawing.Point(138, 55)
        Me.labSell3.Name = "labSell3"
        Me.labSell3.Size = New System.Drawing.Size(49, 14)
        Me.labSell3.TabIndex = 12
        Me.labSell3.Text = "Label1"
        '
        'frmAbort
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(456, 163)
        Me.Controls.Add(Me.labSell3)
        Me.Controls.Add(Me.labSell2)
        Me.Controls.Add(Me.butClose)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.labSell1)
        Me.Controls.Add(Me.labInfor)
        Me.Font = New System.Drawing.Font("Times New Roman", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAbort"
        Me.Text = "ABORT FROM NORTHWIND LABS"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents butClose As System.Windows.Forms.Button
    Friend WithEvents labInfor As System.Windows.Forms.Label
    Friend WithEvents labSell1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents labSell2 As System.Windows.Forms.Label
    Friend WithEvents labSell3 As System.Windows.Forms.Label
End Class
