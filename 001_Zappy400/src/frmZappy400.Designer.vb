<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmZappy400
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmZappy400))
        Me.ilIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.tbrMain = New System.Windows.Forms.ToolBar()
        Me.btnHome = New System.Windows.Forms.ToolBarButton()
        Me.btnLoad = New System.Windows.Forms.ToolBarButton()
        Me.btnSaveParam = New System.Windows.Forms.ToolBarButton()
        Me.btnEncoder = New System.Windows.Forms.ToolBarButton()
        Me.btnUpload = New System.Windows.Forms.ToolBarButton()
        Me.btnDownload = New System.Windows.Forms.ToolBarButton()
        Me.btnOperate = New System.Windows.Forms.ToolBarButton()
        Me.btnDiagnostic = New System.Windows.Forms.ToolBarButton()
        Me.btnHelp = New System.Windows.Forms.ToolBarButton()
        Me.btnExit = New System.Windows.Forms.ToolBarButton()
        Me.btnRestart = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbComPort = New System.Windows.Forms.ComboBox()
        Me.txtIPAddress = New System.Windows.Forms.TextBox()
        Me.rbSerialISO = New System.Windows.Forms.RadioButton()
        Me.rbModbusTCP_IP = New System.Windows.Forms.RadioButton()
        Me.rbSerialModbusRTU = New System.Windows.Forms.RadioButton()
        Me.cbSerialAddr = New System.Windows.Forms.ComboBox()
        Me.lblSyravexInfo = New System.Windows.Forms.Label()
        Me.gbSelectConnection = New System.Windows.Forms.GroupBox()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.gbSelectConnection.SuspendLayout()
        Me.SuspendLayout()
        '
        'ilIcons
        '
        Me.ilIcons.ImageStream = CType(resources.GetObject("ilIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilIcons.TransparentColor = System.Drawing.Color.White
        Me.ilIcons.Images.SetKeyName(0, "")
        Me.ilIcons.Images.SetKeyName(1, "")
        Me.ilIcons.Images.SetKeyName(2, "")
        Me.ilIcons.Images.SetKeyName(3, "")
        Me.ilIcons.Images.SetKeyName(4, "")
        Me.ilIcons.Images.SetKeyName(5, "")
        Me.ilIcons.Images.SetKeyName(6, "")
        Me.ilIcons.Images.SetKeyName(7, "")
        Me.ilIcons.Images.SetKeyName(8, "")
        Me.ilIcons.Images.SetKeyName(9, "")
        Me.ilIcons.Images.SetKeyName(10, "")
        Me.ilIcons.Images.SetKeyName(11, "")
        Me.ilIcons.Images.SetKeyName(12, "")
        Me.ilIcons.Images.SetKeyName(13, "")
        '
        'tbrMain
        '
        Me.tbrMain.AutoSize = False
        Me.tbrMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbrMain.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnHome, Me.btnLoad, Me.btnSaveParam, Me.btnEncoder, Me.btnUpload, Me.btnDownload, Me.btnOperate, Me.btnDiagnostic, Me.btnHelp, Me.btnExit})
        Me.tbrMain.ButtonSize = New System.Drawing.Size(83, 55)
        Me.tbrMain.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.tbrMain.DropDownArrows = True
        Me.tbrMain.ImageList = Me.ilIcons
        Me.tbrMain.Location = New System.Drawing.Point(0, 0)
        Me.tbrMain.Name = "tbrMain"
        Me.tbrMain.ShowToolTips = True
        Me.tbrMain.Size = New System.Drawing.Size(989, 74)
        Me.tbrMain.TabIndex = 7
        Me.tbrMain.Wrappable = False
        '
        'btnHome
        '
        Me.btnHome.ImageIndex = 13
        Me.btnHome.Name = "btnHome"
        Me.btnHome.Text = "Home"
        Me.btnHome.ToolTipText = "Startup Screen"
        '
        'btnLoad
        '
        Me.btnLoad.ImageIndex = 2
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Text = "Load Param"
        Me.btnLoad.ToolTipText = "Retrieve Parameters from previously stored files"
        '
        'btnSaveParam
        '
        Me.btnSaveParam.ImageIndex = 4
        Me.btnSaveParam.Name = "btnSaveParam"
        Me.btnSaveParam.Text = "Save Param"
        Me.btnSaveParam.ToolTipText = "Save parameters in the table to a file"
        '
        'btnEncoder
        '
        Me.btnEncoder.ImageIndex = 7
        Me.btnEncoder.Name = "btnEncoder"
        Me.btnEncoder.Text = "Encoder"
        Me.btnEncoder.ToolTipText = "View all parameters in table format"
        '
        'btnUpload
        '
        Me.btnUpload.ImageIndex = 1
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Text = "Upload to PC"
        Me.btnUpload.ToolTipText = "Upload Parameters from Encoder into PC"
        '
        'btnDownload
        '
        Me.btnDownload.ImageIndex = 0
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Text = "Save to Unit"
        Me.btnDownload.ToolTipText = "Download parameters in table to encoder"
        '
        'btnOperate
        '
        Me.btnOperate.ImageIndex = 6
        Me.btnOperate.Name = "btnOperate"
        Me.btnOperate.Text = "Operate"
        Me.btnOperate.ToolTipText = "Operate the Encoder in Real Time"
        '
        'btnDiagnostic
        '
        Me.btnDiagnostic.ImageIndex = 12
        Me.btnDiagnostic.Name = "btnDiagnostic"
        Me.btnDiagnostic.Text = "Diagnostics"
        Me.btnDiagnostic.ToolTipText = "Diagnostic Functions"
        '
        'btnHelp
        '
        Me.btnHelp.ImageIndex = 8
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Text = "Instructions"
        Me.btnHelp.ToolTipText = "Show the Instructions"
        '
        'btnExit
        '
        Me.btnExit.ImageIndex = 5
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Text = "EXIT !"
        Me.btnExit.ToolTipText = "Exit this program"
        '
        'btnRestart
        '
        Me.btnRestart.Location = New System.Drawing.Point(783, 76)
        Me.btnRestart.Name = "btnRestart"
        Me.btnRestart.Size = New System.Drawing.Size(90, 26)
        Me.btnRestart.TabIndex = 41
        Me.btnRestart.Text = "Restart"
        Me.btnRestart.UseVisualStyleBackColor = True
        '
        'cbComPort
        '
        Me.cbComPort.FormattingEnabled = True
        Me.cbComPort.Location = New System.Drawing.Point(319, 286)
        Me.cbComPort.Name = "cbComPort"
        Me.cbComPort.Size = New System.Drawing.Size(121, 31)
        Me.cbComPort.TabIndex = 43
        Me.ToolTip1.SetToolTip(Me.cbComPort, "Choose appropriate Serial " & vbCrLf & "Communications Port." & vbCrLf & "Even when connected by USB an " & vbCrLf & "appropriate VCP (Virtual Com Port) " & vbCrLf & "must beselecetd")
        '
        'txtIPAddress
        '
        Me.txtIPAddress.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIPAddress.Location = New System.Drawing.Point(303, 417)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(167, 28)
        Me.txtIPAddress.TabIndex = 42
        Me.txtIPAddress.Text = "192.168.1.65"
        Me.txtIPAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txtIPAddress, "When using Modbus TCP/IP the pre-assigned" & vbCrLf & "IP address of the converter module must be " & vbCrLf & "entered here." & vbCrLf)
        '
        'rbSerialISO
        '
        Me.rbSerialISO.AutoSize = True
        Me.rbSerialISO.BackColor = System.Drawing.Color.Transparent
        Me.rbSerialISO.Font = New System.Drawing.Font("Arial", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSerialISO.Location = New System.Drawing.Point(42, 277)
        Me.rbSerialISO.Name = "rbSerialISO"
        Me.rbSerialISO.Size = New System.Drawing.Size(148, 23)
        Me.rbSerialISO.TabIndex = 2
        Me.rbSerialISO.TabStop = True
        Me.rbSerialISO.Text = "Serial ISO 1745"
        Me.ToolTip1.SetToolTip(Me.rbSerialISO, "Protocol ISO1745 is a legacy protocol." & vbCrLf & "use for MR320 controllers with previous " & vbCrLf & "versions of 2.10 ")
        Me.rbSerialISO.UseVisualStyleBackColor = False
        '
        'rbModbusTCP_IP
        '
        Me.rbModbusTCP_IP.AutoSize = True
        Me.rbModbusTCP_IP.BackColor = System.Drawing.Color.Transparent
        Me.rbModbusTCP_IP.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbModbusTCP_IP.Location = New System.Drawing.Point(42, 418)
        Me.rbModbusTCP_IP.Name = "rbModbusTCP_IP"
        Me.rbModbusTCP_IP.Size = New System.Drawing.Size(180, 26)
        Me.rbModbusTCP_IP.TabIndex = 1
        Me.rbModbusTCP_IP.TabStop = True
        Me.rbModbusTCP_IP.Text = "Modbus TCP/IP "
        Me.ToolTip1.SetToolTip(Me.rbModbusTCP_IP, "Modbus TCP/IP is via Ethernet networks." & vbCrLf & "It requires that the MR320 is connected via " & vbCrLf & "an Ethernet Modbus TCP/IP to Modbus RTU " & vbCrLf & "converter module.")
        Me.rbModbusTCP_IP.UseVisualStyleBackColor = False
        '
        'rbSerialModbusRTU
        '
        Me.rbSerialModbusRTU.AutoSize = True
        Me.rbSerialModbusRTU.BackColor = System.Drawing.Color.Transparent
        Me.rbSerialModbusRTU.Font = New System.Drawing.Font("Arial", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSerialModbusRTU.Location = New System.Drawing.Point(42, 306)
        Me.rbSerialModbusRTU.Name = "rbSerialModbusRTU"
        Me.rbSerialModbusRTU.Size = New System.Drawing.Size(180, 23)
        Me.rbSerialModbusRTU.TabIndex = 0
        Me.rbSerialModbusRTU.TabStop = True
        Me.rbSerialModbusRTU.Text = "Serial Modbus/RTU"
        Me.ToolTip1.SetToolTip(Me.rbSerialModbusRTU, "Modbus RTU is a standard register based " & vbCrLf & "protocol." & vbCrLf & "Use this if connected via serial port or via " & vbCrLf & "USB and Virtual com Port (VCP)")
        Me.rbSerialModbusRTU.UseVisualStyleBackColor = False
        '
        'cbSerialAddr
        '
        Me.cbSerialAddr.Font = New System.Drawing.Font("Arial", 9.5!)
        Me.cbSerialAddr.Items.AddRange(New Object() {"00 - Common", "129", "145", "161", "177", "234", "16", "17", "18", "20", "21", "22", "23", "24", "25", "32", "33", "34", ""})
        Me.cbSerialAddr.Location = New System.Drawing.Point(534, 256)
        Me.cbSerialAddr.Name = "cbSerialAddr"
        Me.cbSerialAddr.Size = New System.Drawing.Size(196, 26)
        Me.cbSerialAddr.TabIndex = 10
        Me.cbSerialAddr.Text = "SELECT ADDRESS"
        Me.ToolTip1.SetToolTip(Me.cbSerialAddr, resources.GetString("cbSerialAddr.ToolTip"))
        '
        'lblSyravexInfo
        '
        Me.lblSyravexInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSyravexInfo.AutoSize = True
        Me.lblSyravexInfo.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.lblSyravexInfo.Location = New System.Drawing.Point(94, 714)
        Me.lblSyravexInfo.Name = "lblSyravexInfo"
        Me.lblSyravexInfo.Size = New System.Drawing.Size(325, 51)
        Me.lblSyravexInfo.TabIndex = 44
        Me.lblSyravexInfo.Text = "ZAPPY V4.02 " & vbCrLf & "EXAMPLE CORP.      SPRINGFIELD, ST 00000,  USA" & vbCrLf & "PH: 555 010 0100        www.vendor.example"
        '
        'gbSelectConnection
        '
        Me.gbSelectConnection.BackgroundImage = My.Resources.Interface_Picture_Serial_TCP
        Me.gbSelectConnection.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.gbSelectConnection.Controls.Add(Me.btnConnect)
        Me.gbSelectConnection.Controls.Add(Me.cbComPort)
        Me.gbSelectConnection.Controls.Add(Me.txtIPAddress)
        Me.gbSelectConnection.Controls.Add(Me.rbSerialISO)
        Me.gbSelectConnection.Controls.Add(Me.rbModbusTCP_IP)
        Me.gbSelectConnection.Controls.Add(Me.rbSerialModbusRTU)
        Me.gbSelectConnection.Controls.Add(Me.cbSerialAddr)
        Me.gbSelectConnection.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbSelectConnection.Location = New System.Drawing.Point(97, 108)
        Me.gbSelectConnection.Name = "gbSelectConnection"
        Me.gbSelectConnection.Size = New System.Drawing.Size(776, 574)
        Me.gbSelectConnection.TabIndex = 43
        Me.gbSelectConnection.TabStop = False
        Me.gbSelectConnection.Text = "Choose Type of Connection"
        '
        'btnConnect
        '
        Me.btnConnect.BackColor = System.Drawing.Color.Green
        Me.btnConnect.Font = New System.Drawing.Font("Arial", 13.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConnect.ForeColor = System.Drawing.Color.Yellow
        Me.btnConnect.Location = New System.Drawing.Point(279, 42)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(191, 46)
        Me.btnConnect.TabIndex = 3
        Me.btnConnect.Text = "CONNECT"
        Me.btnConnect.UseVisualStyleBackColor = False
        '
        'frmZappy400
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(989, 761)
        Me.Controls.Add(Me.lblSyravexInfo)
        Me.Controls.Add(Me.gbSelectConnection)
        Me.Controls.Add(Me.btnRestart)
        Me.Controls.Add(Me.tbrMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(1007, 808)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(1007, 808)
        Me.Name = "frmZappy400"
        Me.Text = "ZAPPY - Encoder Setup  (Modbus TCP/IP); VER4.02 [ 2004 - 2017 by EXAMPLE CORP ]  "
        Me.gbSelectConnection.ResumeLayout(False)
        Me.gbSelectConnection.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ilIcons As System.Windows.Forms.ImageList
    Friend WithEvents tbrMain As System.Windows.Forms.ToolBar
    Friend WithEvents btnLoad As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSaveParam As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnEncoder As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnUpload As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDownload As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnOperate As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDiagnostic As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnHome As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnExit As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnHelp As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRestart As System.Windows.Forms.Button
    Friend WithEvents txtIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents gbSelectConnection As System.Windows.Forms.GroupBox
    Friend WithEvents rbSerialISO As System.Windows.Forms.RadioButton
    Friend WithEvents rbModbusTCP_IP As System.Windows.Forms.RadioButton
    Friend WithEvents rbSerialModbusRTU As System.Windows.Forms.RadioButton
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents cbComPort As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblSyravexInfo As System.Windows.Forms.Label
    Friend WithEvents cbSerialAddr As System.Windows.Forms.ComboBox
    Private components As System.ComponentModel.IContainer
End Class
