Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Windows 窗体设计器所必需的
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.panData = New System.Windows.Forms.Panel()
        Me.panPara = New System.Windows.Forms.Panel()
        Me.grdData = New System.Windows.Forms.DataGridView()
        Me.butRunOpera = New System.Windows.Forms.Button()
        Me.butAddItem = New System.Windows.Forms.Button()
        Me.butDelItem = New System.Windows.Forms.Button()
        Me.butTagEdit = New System.Windows.Forms.Button()
        Me.butPageEx = New System.Windows.Forms.Button()
        Me.butToTray = New System.Windows.Forms.Button()
        Me.butLicence = New System.Windows.Forms.Button()
        Me.butManual = New System.Windows.Forms.Button()
        Me.grpPara = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtLocalIP = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtLocalPort = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtServerIP = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtServerPort = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbMaxPlcIndex = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbCurrPlc = New System.Windows.Forms.ComboBox()
        Me.chkAutoRun = New System.Windows.Forms.CheckBox()
        Me.PlcGroup = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.cmbProtocol = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtRemoteIP = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtRemotePort = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtStation = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbReadArea = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtReadAdd = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.cmbWriteArea = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtWriteAdd = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmbRdExByte = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cmbRdExWord = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cmbWtExByte = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.cmbWtExWord = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.labRdCnt = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.labWtCnt = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.labPeriod = New System.Windows.Forms.Label()
        Me.butParaSave = New System.Windows.Forms.Button()
        Me.butDataDisp = New System.Windows.Forms.Button()
        Me.butMainHelp = New System.Windows.Forms.Button()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tolPLC = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tolTotalNum = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tolStrStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tolRunTime = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RestoreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.timLoad = New System.Windows.Forms.Timer(Me.components)
        Me.timRestore = New System.Windows.Forms.Timer(Me.components)
        CType(Me.grdData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panData
        '
        Me.panData.Controls.Add(Me.grdData)
        Me.panData.Controls.Add(Me.butRunOpera)
        Me.panData.Controls.Add(Me.butAddItem)
        Me.panData.Controls.Add(Me.butDelItem)
        Me.panData.Controls.Add(Me.butTagEdit)
        Me.panData.Controls.Add(Me.butPageEx)
        Me.panData.Controls.Add(Me.butToTray)
        Me.panData.Controls.Add(Me.butLicence)
        Me.panData.Controls.Add(Me.butManual)
        Me.panData.Location = New System.Drawing.Point(0, 0)
        Me.panData.Name = "panData"
        Me.panData.Size = New System.Drawing.Size(664, 360)
        '
        'panPara
        '
        Me.panPara.Controls.Add(Me.grpPara)
        Me.panPara.Controls.Add(Me.PlcGroup)
        Me.panPara.Controls.Add(Me.butParaSave)
        Me.panPara.Controls.Add(Me.butDataDisp)
        Me.panPara.Controls.Add(Me.butMainHelp)
        Me.panPara.Location = New System.Drawing.Point(0, 0)
        Me.panPara.Name = "panPara"
        Me.panPara.Size = New System.Drawing.Size(664, 360)
        Me.panPara.Visible = False
        '
        'grdData
        '
        Me.grdData.AllowUserToAddRows = False
        Me.grdData.AllowUserToDeleteRows = False
        Me.grdData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column4, Me.Column5, Me.Column6, Me.Column7})
        Me.grdData.MultiSelect = False
        Me.grdData.ReadOnly = True
        Me.grdData.RowHeadersVisible = False
        Me.grdData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdData.Location = New System.Drawing.Point(6, 6)
        Me.grdData.Name = "grdData"
        Me.grdData.Size = New System.Drawing.Size(540, 330)
        '
        'butRunOpera
        '
        Me.butRunOpera.UseVisualStyleBackColor = True
        Me.butRunOpera.Location = New System.Drawing.Point(556, 6)
        Me.butRunOpera.Name = "butRunOpera"
        Me.butRunOpera.Size = New System.Drawing.Size(95, 30)
        Me.butRunOpera.Text = "开始通讯"
        '
        'butAddItem
        '
        Me.butAddItem.UseVisualStyleBackColor = True
        Me.butAddItem.Location = New System.Drawing.Point(556, 46)
        Me.butAddItem.Name = "butAddItem"
        Me.butAddItem.Size = New System.Drawing.Size(95, 30)
        Me.butAddItem.Text = "添加变量"
        '
        'butDelItem
        '
        Me.butDelItem.UseVisualStyleBackColor = True
        Me.butDelItem.Location = New System.Drawing.Point(556, 86)
        Me.butDelItem.Name = "butDelItem"
        Me.butDelItem.Size = New System.Drawing.Size(95, 30)
        Me.butDelItem.Text = "删除变量"
        '
        'butTagEdit
        '
        Me.butTagEdit.UseVisualStyleBackColor = True
        Me.butTagEdit.Location = New System.Drawing.Point(556, 126)
        Me.butTagEdit.Name = "butTagEdit"
        Me.butTagEdit.Size = New System.Drawing.Size(95, 30)
        Me.butTagEdit.Text = "编辑变量"
        '
        'butPageEx
        '
        Me.butPageEx.UseVisualStyleBackColor = True
        Me.butPageEx.Location = New System.Drawing.Point(556, 166)
        Me.butPageEx.Name = "butPageEx"
        Me.butPageEx.Size = New System.Drawing.Size(95, 30)
        Me.butPageEx.Text = "参数设置"
        '
        'butToTray
        '
        Me.butToTray.UseVisualStyleBackColor = True
        Me.butToTray.Location = New System.Drawing.Point(556, 206)
        Me.butToTray.Name = "butToTray"
        Me.butToTray.Size = New System.Drawing.Size(95, 30)
        Me.butToTray.Text = "隐藏到托盘"
        '
        'butLicence
        '
        Me.butLicence.UseVisualStyleBackColor = True
        Me.butLicence.Location = New System.Drawing.Point(556, 246)
        Me.butLicence.Name = "butLicence"
        Me.butLicence.Size = New System.Drawing.Size(95, 30)
        Me.butLicence.Text = "软件激活"
        '
        'butManual
        '
        Me.butManual.UseVisualStyleBackColor = True
        Me.butManual.Location = New System.Drawing.Point(556, 286)
        Me.butManual.Name = "butManual"
        Me.butManual.Size = New System.Drawing.Size(95, 30)
        Me.butManual.Text = "帮助"
        '
        'grpPara
        '
        Me.grpPara.Controls.Add(Me.Label6)
        Me.grpPara.Controls.Add(Me.txtLocalIP)
        Me.grpPara.Controls.Add(Me.Label7)
        Me.grpPara.Controls.Add(Me.txtLocalPort)
        Me.grpPara.Controls.Add(Me.Label20)
        Me.grpPara.Controls.Add(Me.txtServerIP)
        Me.grpPara.Controls.Add(Me.Label21)
        Me.grpPara.Controls.Add(Me.txtServerPort)
        Me.grpPara.Controls.Add(Me.Label1)
        Me.grpPara.Controls.Add(Me.cmbMaxPlcIndex)
        Me.grpPara.Controls.Add(Me.Label2)
        Me.grpPara.Controls.Add(Me.cmbCurrPlc)
        Me.grpPara.Controls.Add(Me.chkAutoRun)
        Me.grpPara.Location = New System.Drawing.Point(6, 2)
        Me.grpPara.Name = "grpPara"
        Me.grpPara.Size = New System.Drawing.Size(640, 82)
        Me.grpPara.Text = "系统参数"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 14)
        Me.Label6.Text = "本机IP"
        '
        'txtLocalIP
        '
        Me.txtLocalIP.Location = New System.Drawing.Point(75, 20)
        Me.txtLocalIP.Name = "txtLocalIP"
        Me.txtLocalIP.Size = New System.Drawing.Size(75, 21)
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(165, 24)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 14)
        Me.Label7.Text = "本机端口"
        '
        'txtLocalPort
        '
        Me.txtLocalPort.Location = New System.Drawing.Point(230, 20)
        Me.txtLocalPort.Name = "txtLocalPort"
        Me.txtLocalPort.Size = New System.Drawing.Size(75, 21)
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(320, 24)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(60, 14)
        Me.Label20.Text = "服务器IP"
        '
        'txtServerIP
        '
        Me.txtServerIP.Location = New System.Drawing.Point(385, 20)
        Me.txtServerIP.Name = "txtServerIP"
        Me.txtServerIP.Size = New System.Drawing.Size(75, 21)
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(475, 24)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(60, 14)
        Me.Label21.Text = "服务器端口"
        '
        'txtServerPort
        '
        Me.txtServerPort.Location = New System.Drawing.Point(540, 20)
        Me.txtServerPort.Name = "txtServerPort"
        Me.txtServerPort.Size = New System.Drawing.Size(75, 21)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 14)
        Me.Label1.Text = "站点个数"
        '
        'cmbMaxPlcIndex
        '
        Me.cmbMaxPlcIndex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMaxPlcIndex.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.cmbMaxPlcIndex.Location = New System.Drawing.Point(75, 50)
        Me.cmbMaxPlcIndex.Name = "cmbMaxPlcIndex"
        Me.cmbMaxPlcIndex.Size = New System.Drawing.Size(75, 21)
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(165, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 14)
        Me.Label2.Text = "当前站点"
        '
        'cmbCurrPlc
        '
        Me.cmbCurrPlc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCurrPlc.Location = New System.Drawing.Point(230, 50)
        Me.cmbCurrPlc.Name = "cmbCurrPlc"
        Me.cmbCurrPlc.Size = New System.Drawing.Size(75, 21)
        '
        'chkAutoRun
        '
        Me.chkAutoRun.UseVisualStyleBackColor = True
        Me.chkAutoRun.Location = New System.Drawing.Point(320, 52)
        Me.chkAutoRun.Name = "chkAutoRun"
        Me.chkAutoRun.Size = New System.Drawing.Size(120, 18)
        Me.chkAutoRun.Text = "开机自动运行"
        '
        'PlcGroup
        '
        Me.PlcGroup.Controls.Add(Me.Label17)
        Me.PlcGroup.Controls.Add(Me.cmbProtocol)
        Me.PlcGroup.Controls.Add(Me.Label8)
        Me.PlcGroup.Controls.Add(Me.txtRemoteIP)
        Me.PlcGroup.Controls.Add(Me.Label9)
        Me.PlcGroup.Controls.Add(Me.txtRemotePort)
        Me.PlcGroup.Controls.Add(Me.Label18)
        Me.PlcGroup.Controls.Add(Me.txtStation)
        Me.PlcGroup.Controls.Add(Me.Label10)
        Me.PlcGroup.Controls.Add(Me.cmbReadArea)
        Me.PlcGroup.Controls.Add(Me.Label14)
        Me.PlcGroup.Controls.Add(Me.txtReadAdd)
        Me.PlcGroup.Controls.Add(Me.Label19)
        Me.PlcGroup.Controls.Add(Me.cmbWriteArea)
        Me.PlcGroup.Controls.Add(Me.Label4)
        Me.PlcGroup.Controls.Add(Me.txtWriteAdd)
        Me.PlcGroup.Controls.Add(Me.Label11)
        Me.PlcGroup.Controls.Add(Me.cmbRdExByte)
        Me.PlcGroup.Controls.Add(Me.Label13)
        Me.PlcGroup.Controls.Add(Me.cmbRdExWord)
        Me.PlcGroup.Controls.Add(Me.Label15)
        Me.PlcGroup.Controls.Add(Me.cmbWtExByte)
        Me.PlcGroup.Controls.Add(Me.Label16)
        Me.PlcGroup.Controls.Add(Me.cmbWtExWord)
        Me.PlcGroup.Controls.Add(Me.Label3)
        Me.PlcGroup.Controls.Add(Me.labRdCnt)
        Me.PlcGroup.Controls.Add(Me.Label12)
        Me.PlcGroup.Controls.Add(Me.labWtCnt)
        Me.PlcGroup.Controls.Add(Me.Label5)
        Me.PlcGroup.Controls.Add(Me.labPeriod)
        Me.PlcGroup.Location = New System.Drawing.Point(6, 88)
        Me.PlcGroup.Name = "PlcGroup"
        Me.PlcGroup.Size = New System.Drawing.Size(640, 200)
        Me.PlcGroup.Text = "站点参数"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(10, 28)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(70, 14)
        Me.Label17.Text = "通讯协议"
        '
        'cmbProtocol
        '
        Me.cmbProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProtocol.Items.AddRange(New Object() {"Modbus TCP", "Modbus RTU (DTU)", "其它协议"})
        Me.cmbProtocol.Location = New System.Drawing.Point(82, 24)
        Me.cmbProtocol.Name = "cmbProtocol"
        Me.cmbProtocol.Size = New System.Drawing.Size(68, 21)
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(165, 28)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(70, 14)
        Me.Label8.Text = "站点IP"
        '
        'txtRemoteIP
        '
        Me.txtRemoteIP.Location = New System.Drawing.Point(237, 24)
        Me.txtRemoteIP.Name = "txtRemoteIP"
        Me.txtRemoteIP.Size = New System.Drawing.Size(68, 21)
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(320, 28)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(70, 14)
        Me.Label9.Text = "站点端口"
        '
        'txtRemotePort
        '
        Me.txtRemotePort.Location = New System.Drawing.Point(392, 24)
        Me.txtRemotePort.Name = "txtRemotePort"
        Me.txtRemotePort.Size = New System.Drawing.Size(68, 21)
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(475, 28)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(70, 14)
        Me.Label18.Text = "站号"
        '
        'txtStation
        '
        Me.txtStation.Location = New System.Drawing.Point(547, 24)
        Me.txtStation.Name = "txtStation"
        Me.txtStation.Size = New System.Drawing.Size(68, 21)
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 70)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(70, 14)
        Me.Label10.Text = "读数据区"
        '
        'cmbReadArea
        '
        Me.cmbReadArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbReadArea.Location = New System.Drawing.Point(82, 66)
        Me.cmbReadArea.Name = "cmbReadArea"
        Me.cmbReadArea.Size = New System.Drawing.Size(68, 21)
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(165, 70)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(70, 14)
        Me.Label14.Text = "读起始地址"
        '
        'txtReadAdd
        '
        Me.txtReadAdd.Location = New System.Drawing.Point(237, 66)
        Me.txtReadAdd.Name = "txtReadAdd"
        Me.txtReadAdd.Size = New System.Drawing.Size(68, 21)
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(320, 70)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(70, 14)
        Me.Label19.Text = "写数据区"
        '
        'cmbWriteArea
        '
        Me.cmbWriteArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWriteArea.Location = New System.Drawing.Point(392, 66)
        Me.cmbWriteArea.Name = "cmbWriteArea"
        Me.cmbWriteArea.Size = New System.Drawing.Size(68, 21)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(475, 70)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 14)
        Me.Label4.Text = "写起始地址"
        '
        'txtWriteAdd
        '
        Me.txtWriteAdd.Location = New System.Drawing.Point(547, 66)
        Me.txtWriteAdd.Name = "txtWriteAdd"
        Me.txtWriteAdd.Size = New System.Drawing.Size(68, 21)
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(10, 112)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(70, 14)
        Me.Label11.Text = "读字节交换"
        '
        'cmbRdExByte
        '
        Me.cmbRdExByte.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRdExByte.Items.AddRange(New Object() {"不交换", "交换"})
        Me.cmbRdExByte.Location = New System.Drawing.Point(82, 108)
        Me.cmbRdExByte.Name = "cmbRdExByte"
        Me.cmbRdExByte.Size = New System.Drawing.Size(68, 21)
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(165, 112)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(70, 14)
        Me.Label13.Text = "读字交换"
        '
        'cmbRdExWord
        '
        Me.cmbRdExWord.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRdExWord.Items.AddRange(New Object() {"不交换", "交换"})
        Me.cmbRdExWord.Location = New System.Drawing.Point(237, 108)
        Me.cmbRdExWord.Name = "cmbRdExWord"
        Me.cmbRdExWord.Size = New System.Drawing.Size(68, 21)
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(320, 112)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(70, 14)
        Me.Label15.Text = "写字节交换"
        '
        'cmbWtExByte
        '
        Me.cmbWtExByte.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWtExByte.Items.AddRange(New Object() {"不交换", "交换"})
        Me.cmbWtExByte.Location = New System.Drawing.Point(392, 108)
        Me.cmbWtExByte.Name = "cmbWtExByte"
        Me.cmbWtExByte.Size = New System.Drawing.Size(68, 21)
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(475, 112)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(70, 14)
        Me.Label16.Text = "写字交换"
        '
        'cmbWtExWord
        '
        Me.cmbWtExWord.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWtExWord.Items.AddRange(New Object() {"不交换", "交换"})
        Me.cmbWtExWord.Location = New System.Drawing.Point(547, 108)
        Me.cmbWtExWord.Name = "cmbWtExWord"
        Me.cmbWtExWord.Size = New System.Drawing.Size(68, 21)
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 154)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 14)
        Me.Label3.Text = "读字数"
        '
        'labRdCnt
        '
        Me.labRdCnt.Location = New System.Drawing.Point(82, 150)
        Me.labRdCnt.Name = "labRdCnt"
        Me.labRdCnt.Size = New System.Drawing.Size(68, 21)
        Me.labRdCnt.Text = "0"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(165, 154)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(70, 14)
        Me.Label12.Text = "写字数"
        '
        'labWtCnt
        '
        Me.labWtCnt.Location = New System.Drawing.Point(237, 150)
        Me.labWtCnt.Name = "labWtCnt"
        Me.labWtCnt.Size = New System.Drawing.Size(68, 21)
        Me.labWtCnt.Text = "0"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(320, 154)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(70, 14)
        Me.Label5.Text = "周期(ms)"
        '
        'labPeriod
        '
        Me.labPeriod.Location = New System.Drawing.Point(392, 150)
        Me.labPeriod.Name = "labPeriod"
        Me.labPeriod.Size = New System.Drawing.Size(68, 21)
        Me.labPeriod.Text = "0"
        '
        'butParaSave
        '
        Me.butParaSave.UseVisualStyleBackColor = True
        Me.butParaSave.Location = New System.Drawing.Point(356, 300)
        Me.butParaSave.Name = "butParaSave"
        Me.butParaSave.Size = New System.Drawing.Size(95, 30)
        Me.butParaSave.Text = "保存参数"
        '
        'butDataDisp
        '
        Me.butDataDisp.UseVisualStyleBackColor = True
        Me.butDataDisp.Location = New System.Drawing.Point(456, 300)
        Me.butDataDisp.Name = "butDataDisp"
        Me.butDataDisp.Size = New System.Drawing.Size(95, 30)
        Me.butDataDisp.Text = "数据显示"
        '
        'butMainHelp
        '
        Me.butMainHelp.UseVisualStyleBackColor = True
        Me.butMainHelp.Location = New System.Drawing.Point(556, 300)
        Me.butMainHelp.Name = "butMainHelp"
        Me.butMainHelp.Size = New System.Drawing.Size(90, 30)
        Me.butMainHelp.Text = "帮助"
        '
        'Column1
        '
        Me.Column1.HeaderText = "序号"
        Me.Column1.Name = "Column1"
        Me.Column1.Width = 45
        '
        'Column2
        '
        Me.Column2.HeaderText = "变量名称"
        Me.Column2.Name = "Column2"
        Me.Column2.Width = 130
        '
        'Column3
        '
        Me.Column3.HeaderText = "站点"
        Me.Column3.Name = "Column3"
        Me.Column3.Width = 55
        '
        'Column4
        '
        Me.Column4.HeaderText = "地址"
        Me.Column4.Name = "Column4"
        Me.Column4.Width = 80
        '
        'Column5
        '
        Me.Column5.HeaderText = "数据类型"
        Me.Column5.Name = "Column5"
        Me.Column5.Width = 70
        '
        'Column6
        '
        Me.Column6.HeaderText = "数值"
        Me.Column6.Name = "Column6"
        Me.Column6.Width = 90
        '
        'Column7
        '
        Me.Column7.HeaderText = "读写"
        Me.Column7.Name = "Column7"
        Me.Column7.Width = 60
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.tolPLC, Me.ToolStripStatusLabel2, Me.tolTotalNum, Me.tolStrStatus, Me.tolRunTime})
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Text = "站点数:"
        '
        'tolPLC
        '
        Me.tolPLC.Name = "tolPLC"
        Me.tolPLC.Text = "0"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Text = "变量数:"
        '
        'tolTotalNum
        '
        Me.tolTotalNum.Name = "tolTotalNum"
        Me.tolTotalNum.Text = "0"
        '
        'tolStrStatus
        '
        Me.tolStrStatus.Name = "tolStrStatus"
        Me.tolStrStatus.Text = ""
        '
        'tolRunTime
        '
        Me.tolRunTime.Name = "tolRunTime"
        Me.tolRunTime.Text = ""
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RestoreToolStripMenuItem, Me.ToolStripMenuItem1, Me.ExitToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'RestoreToolStripMenuItem
        '
        Me.RestoreToolStripMenuItem.Name = "RestoreToolStripMenuItem"
        Me.RestoreToolStripMenuItem.Text = "Restore"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        '
        'Timer1
        '
        Me.Timer1.Interval = 100
        '
        'timLoad
        '
        Me.timLoad.Interval = 50
        '
        'timRestore
        '
        Me.timRestore.Interval = 50
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(658, 386)
        Me.Controls.Add(Me.panData)
        Me.Controls.Add(Me.panPara)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "frmMain"
        CType(Me.grdData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents butRunOpera As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents tolRunTime As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tolTotalNum As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tolStrStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtLocalPort As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtLocalIP As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents RestoreToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents butToTray As System.Windows.Forms.Button
    Friend WithEvents chkAutoRun As System.Windows.Forms.CheckBox
    Friend WithEvents grpPara As System.Windows.Forms.GroupBox
    Friend WithEvents timLoad As System.Windows.Forms.Timer
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tolPLC As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents timRestore As System.Windows.Forms.Timer
    Friend WithEvents butAddItem As System.Windows.Forms.Button
    Friend WithEvents panData As System.Windows.Forms.Panel
    Friend WithEvents panPara As System.Windows.Forms.Panel
    Friend WithEvents butPageEx As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbMaxPlcIndex As System.Windows.Forms.ComboBox
    Friend WithEvents txtRemoteIP As System.Windows.Forms.TextBox
    Friend WithEvents txtRemotePort As System.Windows.Forms.TextBox
    Friend WithEvents txtReadAdd As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbReadArea As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents butParaSave As System.Windows.Forms.Button
    Friend WithEvents butDelItem As System.Windows.Forms.Button
    Friend WithEvents txtWriteAdd As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents butDataDisp As System.Windows.Forms.Button
    Friend WithEvents PlcGroup As System.Windows.Forms.GroupBox
    Friend WithEvents butLicence As System.Windows.Forms.Button
    Friend WithEvents grdData As System.Windows.Forms.DataGridView
    Friend WithEvents butTagEdit As System.Windows.Forms.Button
    Friend WithEvents butManual As System.Windows.Forms.Button
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
