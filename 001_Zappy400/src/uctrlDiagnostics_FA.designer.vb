<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uctrlDiagnostics_FA
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(uctrlDiagnostics_FA))
        Me.grpRCVRTest = New System.Windows.Forms.GroupBox()
        Me.lblsecsago = New System.Windows.Forms.Label()
        Me.lblminsago = New System.Windows.Forms.Label()
        Me.txtLastCald = New System.Windows.Forms.TextBox()
        Me.txtLastMoved = New System.Windows.Forms.TextBox()
        Me.lblLastCald = New System.Windows.Forms.Label()
        Me.lblLastMove = New System.Windows.Forms.Label()
        Me.cbContinuous = New System.Windows.Forms.CheckBox()
        Me.lblXMTPowerB = New System.Windows.Forms.Label()
        Me.lblPWRLevelB = New System.Windows.Forms.Label()
        Me.txtPowerLevelB = New System.Windows.Forms.TextBox()
        Me.lblXMTPowerA = New System.Windows.Forms.Label()
        Me.lblPWRLevelA = New System.Windows.Forms.Label()
        Me.txtPowerLevelA = New System.Windows.Forms.TextBox()
        Me.lblCHBGain = New System.Windows.Forms.Label()
        Me.lblCHBGainLimits = New System.Windows.Forms.Label()
        Me.txtCHBGain = New System.Windows.Forms.TextBox()
        Me.lblCHBAmpOut = New System.Windows.Forms.Label()
        Me.lblCHBAmpOutLimits = New System.Windows.Forms.Label()
        Me.txtCHBAmpOut = New System.Windows.Forms.TextBox()
        Me.lblCHBPwr = New System.Windows.Forms.Label()
        Me.lblCHBPWRLimit = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtCHBPWR = New System.Windows.Forms.TextBox()
        Me.lblCHAGain = New System.Windows.Forms.Label()
        Me.lblCHAGainLimits = New System.Windows.Forms.Label()
        Me.txtCHAGain = New System.Windows.Forms.TextBox()
        Me.lblCHAAmpOut = New System.Windows.Forms.Label()
        Me.lblCHAAmpOutLimits = New System.Windows.Forms.Label()
        Me.txtCHAAmpOut = New System.Windows.Forms.TextBox()
        Me.lblCHAPwr = New System.Windows.Forms.Label()
        Me.lblCHAPWRLimit = New System.Windows.Forms.Label()
        Me.lbl_CHA = New System.Windows.Forms.Label()
        Me.btnReceiverCheck = New System.Windows.Forms.Button()
        Me.txtCHAPWR = New System.Windows.Forms.TextBox()
        Me.grpDACS = New System.Windows.Forms.GroupBox()
        Me.txtDACVoltage = New System.Windows.Forms.TextBox()
        Me.lblCurrentDac = New System.Windows.Forms.Label()
        Me.txtDACCurrent = New System.Windows.Forms.TextBox()
        Me.lblVoltageDAC = New System.Windows.Forms.Label()
        Me.btnGetDACS = New System.Windows.Forms.Button()
        Me.grpSpeed = New System.Windows.Forms.GroupBox()
        Me.lblRPM = New System.Windows.Forms.Label()
        Me.lblFrequency = New System.Windows.Forms.Label()
        Me.txtRPMDiag = New System.Windows.Forms.TextBox()
        Me.txtFrequency = New System.Windows.Forms.TextBox()
        Me.btnGetPeriod = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblREF25VLimits = New System.Windows.Forms.Label()
        Me.lblREF25V = New System.Windows.Forms.Label()
        Me.txtREF25V = New System.Windows.Forms.TextBox()
        Me.lblPWR5VLimits = New System.Windows.Forms.Label()
        Me.lblPWR5V = New System.Windows.Forms.Label()
        Me.txtPWR5V = New System.Windows.Forms.TextBox()
        Me.lblPWR12VLimits = New System.Windows.Forms.Label()
        Me.lblPWR12V = New System.Windows.Forms.Label()
        Me.txtPWR12V = New System.Windows.Forms.TextBox()
        Me.gbPowerSupply = New System.Windows.Forms.GroupBox()
        Me.btnVoltageCheck = New System.Windows.Forms.Button()
        Me.grbReport = New System.Windows.Forms.GroupBox()
        Me.btnSaveReport = New System.Windows.Forms.Button()
        Me.lblRepair = New System.Windows.Forms.Label()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.lblSLOWRPM = New System.Windows.Forms.Label()
        Me.btnM12V = New System.Windows.Forms.Button()
        Me.btn0V = New System.Windows.Forms.Button()
        Me.btn12V = New System.Windows.Forms.Button()
        Me.btn0mA = New System.Windows.Forms.Button()
        Me.btn4mA = New System.Windows.Forms.Button()
        Me.btn12mA = New System.Windows.Forms.Button()
        Me.btn20mA = New System.Windows.Forms.Button()
        Me.gbCalibration = New System.Windows.Forms.GroupBox()
        Me.VoltOffset = New System.Windows.Forms.Label()
        Me.tbarOffset = New System.Windows.Forms.TrackBar()
        Me.tbarCHB = New System.Windows.Forms.TrackBar()
        Me.tbarCHA = New System.Windows.Forms.TrackBar()
        Me.cb1300nm = New System.Windows.Forms.CheckBox()
        Me.cb850nm = New System.Windows.Forms.CheckBox()
        Me.btnResetMode = New System.Windows.Forms.Button()
        Me.btnSaveConfig = New System.Windows.Forms.Button()
        Me.btnRestoreConfig = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpRCVRTest.SuspendLayout()
        Me.grpDACS.SuspendLayout()
        Me.grpSpeed.SuspendLayout()
        Me.gbPowerSupply.SuspendLayout()
        Me.grbReport.SuspendLayout()
        Me.gbCalibration.SuspendLayout()
        CType(Me.tbarOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbarCHB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbarCHA, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpRCVRTest
        '
        Me.grpRCVRTest.BackColor = System.Drawing.SystemColors.Control
        Me.grpRCVRTest.Controls.Add(Me.lblsecsago)
        Me.grpRCVRTest.Controls.Add(Me.lblminsago)
        Me.grpRCVRTest.Controls.Add(Me.txtLastCald)
        Me.grpRCVRTest.Controls.Add(Me.txtLastMoved)
        Me.grpRCVRTest.Controls.Add(Me.lblLastCald)
        Me.grpRCVRTest.Controls.Add(Me.lblLastMove)
        Me.grpRCVRTest.Controls.Add(Me.cbContinuous)
        Me.grpRCVRTest.Controls.Add(Me.lblXMTPowerB)
        Me.grpRCVRTest.Controls.Add(Me.lblPWRLevelB)
        Me.grpRCVRTest.Controls.Add(Me.txtPowerLevelB)
        Me.grpRCVRTest.Controls.Add(Me.lblXMTPowerA)
        Me.grpRCVRTest.Controls.Add(Me.lblPWRLevelA)
        Me.grpRCVRTest.Controls.Add(Me.txtPowerLevelA)
        Me.grpRCVRTest.Controls.Add(Me.lblCHBGain)
        Me.grpRCVRTest.Controls.Add(Me.lblCHBGainLimits)
        Me.grpRCVRTest.Controls.Add(Me.txtCHBGain)
        Me.grpRCVRTest.Controls.Add(Me.lblCHBAmpOut)
        Me.grpRCVRTest.Controls.Add(Me.lblCHBAmpOutLimits)
        Me.grpRCVRTest.Controls.Add(Me.txtCHBAmpOut)
        Me.grpRCVRTest.Controls.Add(Me.lblCHBPwr)
        Me.grpRCVRTest.Controls.Add(Me.lblCHBPWRLimit)
        Me.grpRCVRTest.Controls.Add(Me.Label24)
        Me.grpRCVRTest.Controls.Add(Me.txtCHBPWR)
        Me.grpRCVRTest.Controls.Add(Me.lblCHAGain)
        Me.grpRCVRTest.Controls.Add(Me.lblCHAGainLimits)
        Me.grpRCVRTest.Controls.Add(Me.txtCHAGain)
        Me.grpRCVRTest.Controls.Add(Me.lblCHAAmpOut)
        Me.grpRCVRTest.Controls.Add(Me.lblCHAAmpOutLimits)
        Me.grpRCVRTest.Controls.Add(Me.txtCHAAmpOut)
        Me.grpRCVRTest.Controls.Add(Me.lblCHAPwr)
        Me.grpRCVRTest.Controls.Add(Me.lblCHAPWRLimit)
        Me.grpRCVRTest.Controls.Add(Me.lbl_CHA)
        Me.grpRCVRTest.Controls.Add(Me.btnReceiverCheck)
        Me.grpRCVRTest.Controls.Add(Me.txtCHAPWR)
        Me.grpRCVRTest.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpRCVRTest.Location = New System.Drawing.Point(40, 43)
        Me.grpRCVRTest.Name = "grpRCVRTest"
        Me.grpRCVRTest.Size = New System.Drawing.Size(503, 364)
        Me.grpRCVRTest.TabIndex = 4
        Me.grpRCVRTest.TabStop = False
        Me.grpRCVRTest.Text = "Optical Receiver"
        '
        'lblsecsago
        '
        Me.lblsecsago.AutoSize = True
        Me.lblsecsago.Location = New System.Drawing.Point(392, 26)
        Me.lblsecsago.Name = "lblsecsago"
        Me.lblsecsago.Size = New System.Drawing.Size(88, 22)
        Me.lblsecsago.TabIndex = 38
        Me.lblsecsago.Text = "minutes ago"
        '
        'lblminsago
        '
        Me.lblminsago.AutoSize = True
        Me.lblminsago.Location = New System.Drawing.Point(392, 46)
        Me.lblminsago.Name = "lblminsago"
        Me.lblminsago.Size = New System.Drawing.Size(88, 22)
        Me.lblminsago.TabIndex = 37
        Me.lblminsago.Text = "minutes ago"
        '
        'txtLastCald
        '
        Me.txtLastCald.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtLastCald.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLastCald.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLastCald.Location = New System.Drawing.Point(316, 46)
        Me.txtLastCald.Margin = New System.Windows.Forms.Padding(1)
        Me.txtLastCald.Name = "txtLastCald"
        Me.txtLastCald.ReadOnly = True
        Me.txtLastCald.Size = New System.Drawing.Size(74, 25)
        Me.txtLastCald.TabIndex = 36
        Me.txtLastCald.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtLastMoved
        '
        Me.txtLastMoved.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtLastMoved.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLastMoved.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLastMoved.Location = New System.Drawing.Point(316, 22)
        Me.txtLastMoved.Margin = New System.Windows.Forms.Padding(1)
        Me.txtLastMoved.Name = "txtLastMoved"
        Me.txtLastMoved.ReadOnly = True
        Me.txtLastMoved.Size = New System.Drawing.Size(74, 25)
        Me.txtLastMoved.TabIndex = 35
        Me.txtLastMoved.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblLastCald
        '
        Me.lblLastCald.AutoSize = True
        Me.lblLastCald.Location = New System.Drawing.Point(234, 46)
        Me.lblLastCald.Name = "lblLastCald"
        Me.lblLastCald.Size = New System.Drawing.Size(78, 22)
        Me.lblLastCald.TabIndex = 34
        Me.lblLastCald.Text = "Calibrated:"
        '
        'lblLastMove
        '
        Me.lblLastMove.AutoSize = True
        Me.lblLastMove.Location = New System.Drawing.Point(254, 23)
        Me.lblLastMove.Name = "lblLastMove"
        Me.lblLastMove.Size = New System.Drawing.Size(58, 22)
        Me.lblLastMove.TabIndex = 33
        Me.lblLastMove.Text = "Moved:"
        '
        'cbContinuous
        '
        Me.cbContinuous.AutoSize = True
        Me.cbContinuous.Location = New System.Drawing.Point(259, 83)
        Me.cbContinuous.Name = "cbContinuous"
        Me.cbContinuous.Size = New System.Drawing.Size(152, 26)
        Me.cbContinuous.TabIndex = 32
        Me.cbContinuous.Text = "Continuous Update"
        Me.cbContinuous.UseVisualStyleBackColor = True
        '
        'lblXMTPowerB
        '
        Me.lblXMTPowerB.Location = New System.Drawing.Point(24, 324)
        Me.lblXMTPowerB.Name = "lblXMTPowerB"
        Me.lblXMTPowerB.Size = New System.Drawing.Size(128, 23)
        Me.lblXMTPowerB.TabIndex = 31
        Me.lblXMTPowerB.Text = "XMT Power"
        Me.lblXMTPowerB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPWRLevelB
        '
        Me.lblPWRLevelB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblPWRLevelB.Location = New System.Drawing.Point(256, 326)
        Me.lblPWRLevelB.Name = "lblPWRLevelB"
        Me.lblPWRLevelB.Size = New System.Drawing.Size(107, 23)
        Me.lblPWRLevelB.TabIndex = 30
        Me.lblPWRLevelB.Text = "15% .. 100%"
        Me.lblPWRLevelB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPowerLevelB
        '
        Me.txtPowerLevelB.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtPowerLevelB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPowerLevelB.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPowerLevelB.Location = New System.Drawing.Point(176, 326)
        Me.txtPowerLevelB.Margin = New System.Windows.Forms.Padding(1)
        Me.txtPowerLevelB.Name = "txtPowerLevelB"
        Me.txtPowerLevelB.ReadOnly = True
        Me.txtPowerLevelB.Size = New System.Drawing.Size(74, 28)
        Me.txtPowerLevelB.TabIndex = 29
        Me.txtPowerLevelB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblXMTPowerA
        '
        Me.lblXMTPowerA.Location = New System.Drawing.Point(24, 197)
        Me.lblXMTPowerA.Name = "lblXMTPowerA"
        Me.lblXMTPowerA.Size = New System.Drawing.Size(128, 23)
        Me.lblXMTPowerA.TabIndex = 28
        Me.lblXMTPowerA.Text = "XMT Power"
        Me.lblXMTPowerA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPWRLevelA
        '
        Me.lblPWRLevelA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblPWRLevelA.Location = New System.Drawing.Point(256, 194)
        Me.lblPWRLevelA.Name = "lblPWRLevelA"
        Me.lblPWRLevelA.Size = New System.Drawing.Size(107, 23)
        Me.lblPWRLevelA.TabIndex = 27
        Me.lblPWRLevelA.Text = "[15% .. 100%]"
        Me.lblPWRLevelA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPowerLevelA
        '
        Me.txtPowerLevelA.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtPowerLevelA.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPowerLevelA.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPowerLevelA.Location = New System.Drawing.Point(176, 193)
        Me.txtPowerLevelA.Margin = New System.Windows.Forms.Padding(1)
        Me.txtPowerLevelA.Name = "txtPowerLevelA"
        Me.txtPowerLevelA.ReadOnly = True
        Me.txtPowerLevelA.Size = New System.Drawing.Size(74, 28)
        Me.txtPowerLevelA.TabIndex = 26
        Me.txtPowerLevelA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCHBGain
        '
        Me.lblCHBGain.Location = New System.Drawing.Point(24, 271)
        Me.lblCHBGain.Name = "lblCHBGain"
        Me.lblCHBGain.Size = New System.Drawing.Size(144, 23)
        Me.lblCHBGain.TabIndex = 25
        Me.lblCHBGain.Text = "Amplifier Gain"
        Me.lblCHBGain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCHBGainLimits
        '
        Me.lblCHBGainLimits.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblCHBGainLimits.Location = New System.Drawing.Point(256, 273)
        Me.lblCHBGainLimits.Name = "lblCHBGainLimits"
        Me.lblCHBGainLimits.Size = New System.Drawing.Size(64, 23)
        Me.lblCHBGainLimits.TabIndex = 24
        Me.lblCHBGainLimits.Text = "[3 .. 20]"
        Me.lblCHBGainLimits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCHBGain
        '
        Me.txtCHBGain.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtCHBGain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCHBGain.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCHBGain.Location = New System.Drawing.Point(176, 273)
        Me.txtCHBGain.Margin = New System.Windows.Forms.Padding(1)
        Me.txtCHBGain.Name = "txtCHBGain"
        Me.txtCHBGain.ReadOnly = True
        Me.txtCHBGain.Size = New System.Drawing.Size(74, 28)
        Me.txtCHBGain.TabIndex = 23
        Me.txtCHBGain.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCHBAmpOut
        '
        Me.lblCHBAmpOut.Location = New System.Drawing.Point(24, 299)
        Me.lblCHBAmpOut.Name = "lblCHBAmpOut"
        Me.lblCHBAmpOut.Size = New System.Drawing.Size(128, 23)
        Me.lblCHBAmpOut.TabIndex = 22
        Me.lblCHBAmpOut.Text = "Amplifier Output [V]"
        Me.lblCHBAmpOut.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCHBAmpOutLimits
        '
        Me.lblCHBAmpOutLimits.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblCHBAmpOutLimits.Location = New System.Drawing.Point(256, 299)
        Me.lblCHBAmpOutLimits.Name = "lblCHBAmpOutLimits"
        Me.lblCHBAmpOutLimits.Size = New System.Drawing.Size(107, 23)
        Me.lblCHBAmpOutLimits.TabIndex = 21
        Me.lblCHBAmpOutLimits.Text = "[1.7V .. 2.6V]"
        Me.lblCHBAmpOutLimits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCHBAmpOut
        '
        Me.txtCHBAmpOut.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtCHBAmpOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCHBAmpOut.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCHBAmpOut.Location = New System.Drawing.Point(176, 299)
        Me.txtCHBAmpOut.Margin = New System.Windows.Forms.Padding(1)
        Me.txtCHBAmpOut.Name = "txtCHBAmpOut"
        Me.txtCHBAmpOut.ReadOnly = True
        Me.txtCHBAmpOut.Size = New System.Drawing.Size(74, 28)
        Me.txtCHBAmpOut.TabIndex = 20
        Me.txtCHBAmpOut.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCHBPwr
        '
        Me.lblCHBPwr.Location = New System.Drawing.Point(24, 246)
        Me.lblCHBPwr.Name = "lblCHBPwr"
        Me.lblCHBPwr.Size = New System.Drawing.Size(144, 23)
        Me.lblCHBPwr.TabIndex = 19
        Me.lblCHBPwr.Text = "Optical Power [dBm]"
        Me.lblCHBPwr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCHBPWRLimit
        '
        Me.lblCHBPWRLimit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblCHBPWRLimit.Location = New System.Drawing.Point(256, 246)
        Me.lblCHBPWRLimit.Name = "lblCHBPWRLimit"
        Me.lblCHBPWRLimit.Size = New System.Drawing.Size(162, 23)
        Me.lblCHBPWRLimit.TabIndex = 18
        Me.lblCHBPWRLimit.Text = "[-25.2dBm .. -33.0dBm]"
        Me.lblCHBPWRLimit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(20, 225)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(148, 23)
        Me.Label24.TabIndex = 17
        Me.Label24.Text = "Channel B [850nm]"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCHBPWR
        '
        Me.txtCHBPWR.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtCHBPWR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCHBPWR.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCHBPWR.Location = New System.Drawing.Point(176, 246)
        Me.txtCHBPWR.Margin = New System.Windows.Forms.Padding(1)
        Me.txtCHBPWR.Name = "txtCHBPWR"
        Me.txtCHBPWR.ReadOnly = True
        Me.txtCHBPWR.Size = New System.Drawing.Size(74, 28)
        Me.txtCHBPWR.TabIndex = 16
        Me.txtCHBPWR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCHAGain
        '
        Me.lblCHAGain.Location = New System.Drawing.Point(24, 143)
        Me.lblCHAGain.Name = "lblCHAGain"
        Me.lblCHAGain.Size = New System.Drawing.Size(144, 23)
        Me.lblCHAGain.TabIndex = 15
        Me.lblCHAGain.Text = "Amplifier Gain"
        Me.lblCHAGain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCHAGainLimits
        '
        Me.lblCHAGainLimits.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblCHAGainLimits.Location = New System.Drawing.Point(256, 141)
        Me.lblCHAGainLimits.Name = "lblCHAGainLimits"
        Me.lblCHAGainLimits.Size = New System.Drawing.Size(64, 23)
        Me.lblCHAGainLimits.TabIndex = 14
        Me.lblCHAGainLimits.Text = "[3 .. 20]"
        Me.lblCHAGainLimits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCHAGain
        '
        Me.txtCHAGain.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtCHAGain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCHAGain.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCHAGain.Location = New System.Drawing.Point(176, 139)
        Me.txtCHAGain.Margin = New System.Windows.Forms.Padding(1)
        Me.txtCHAGain.Name = "txtCHAGain"
        Me.txtCHAGain.ReadOnly = True
        Me.txtCHAGain.Size = New System.Drawing.Size(74, 28)
        Me.txtCHAGain.TabIndex = 13
        Me.txtCHAGain.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCHAAmpOut
        '
        Me.lblCHAAmpOut.Location = New System.Drawing.Point(24, 170)
        Me.lblCHAAmpOut.Name = "lblCHAAmpOut"
        Me.lblCHAAmpOut.Size = New System.Drawing.Size(128, 23)
        Me.lblCHAAmpOut.TabIndex = 12
        Me.lblCHAAmpOut.Text = "Amplifier Output [V]"
        Me.lblCHAAmpOut.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCHAAmpOutLimits
        '
        Me.lblCHAAmpOutLimits.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblCHAAmpOutLimits.Location = New System.Drawing.Point(256, 168)
        Me.lblCHAAmpOutLimits.Name = "lblCHAAmpOutLimits"
        Me.lblCHAAmpOutLimits.Size = New System.Drawing.Size(107, 23)
        Me.lblCHAAmpOutLimits.TabIndex = 11
        Me.lblCHAAmpOutLimits.Text = "[1.7V .. 2.6V]"
        Me.lblCHAAmpOutLimits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCHAAmpOut
        '
        Me.txtCHAAmpOut.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtCHAAmpOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCHAAmpOut.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCHAAmpOut.Location = New System.Drawing.Point(176, 166)
        Me.txtCHAAmpOut.Margin = New System.Windows.Forms.Padding(1)
        Me.txtCHAAmpOut.Name = "txtCHAAmpOut"
        Me.txtCHAAmpOut.ReadOnly = True
        Me.txtCHAAmpOut.Size = New System.Drawing.Size(74, 28)
        Me.txtCHAAmpOut.TabIndex = 10
        Me.txtCHAAmpOut.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCHAPwr
        '
        Me.lblCHAPwr.Location = New System.Drawing.Point(24, 118)
        Me.lblCHAPwr.Name = "lblCHAPwr"
        Me.lblCHAPwr.Size = New System.Drawing.Size(144, 23)
        Me.lblCHAPwr.TabIndex = 9
        Me.lblCHAPwr.Text = "Optical Power [dBm]"
        Me.lblCHAPwr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCHAPWRLimit
        '
        Me.lblCHAPWRLimit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblCHAPWRLimit.Location = New System.Drawing.Point(256, 115)
        Me.lblCHAPWRLimit.Name = "lblCHAPWRLimit"
        Me.lblCHAPWRLimit.Size = New System.Drawing.Size(162, 23)
        Me.lblCHAPWRLimit.TabIndex = 7
        Me.lblCHAPWRLimit.Text = "[-25.2dBm .. -33.0dBm]"
        Me.lblCHAPWRLimit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_CHA
        '
        Me.lbl_CHA.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_CHA.Location = New System.Drawing.Point(19, 95)
        Me.lbl_CHA.Name = "lbl_CHA"
        Me.lbl_CHA.Size = New System.Drawing.Size(148, 23)
        Me.lbl_CHA.TabIndex = 4
        Me.lbl_CHA.Text = "Channel A [1300nm]"
        Me.lbl_CHA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnReceiverCheck
        '
        Me.btnReceiverCheck.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReceiverCheck.Location = New System.Drawing.Point(6, 26)
        Me.btnReceiverCheck.Name = "btnReceiverCheck"
        Me.btnReceiverCheck.Size = New System.Drawing.Size(197, 33)
        Me.btnReceiverCheck.TabIndex = 1
        Me.btnReceiverCheck.Text = "Analyze System"
        Me.ToolTip1.SetToolTip(Me.btnReceiverCheck, "Retrieve diagnostic values from unit." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "See detailed instructions for interpretat" & _
        "ion " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "of diagnostic values")
        '
        'txtCHAPWR
        '
        Me.txtCHAPWR.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtCHAPWR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCHAPWR.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCHAPWR.Location = New System.Drawing.Point(176, 112)
        Me.txtCHAPWR.Margin = New System.Windows.Forms.Padding(1)
        Me.txtCHAPWR.Name = "txtCHAPWR"
        Me.txtCHAPWR.ReadOnly = True
        Me.txtCHAPWR.Size = New System.Drawing.Size(74, 28)
        Me.txtCHAPWR.TabIndex = 2
        Me.txtCHAPWR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'grpDACS
        '
        Me.grpDACS.Controls.Add(Me.txtDACVoltage)
        Me.grpDACS.Controls.Add(Me.lblCurrentDac)
        Me.grpDACS.Controls.Add(Me.txtDACCurrent)
        Me.grpDACS.Controls.Add(Me.lblVoltageDAC)
        Me.grpDACS.Controls.Add(Me.btnGetDACS)
        Me.grpDACS.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDACS.Location = New System.Drawing.Point(557, 227)
        Me.grpDACS.Name = "grpDACS"
        Me.grpDACS.Size = New System.Drawing.Size(344, 144)
        Me.grpDACS.TabIndex = 5
        Me.grpDACS.TabStop = False
        Me.grpDACS.Text = "ANALOG  Outputs"
        '
        'txtDACVoltage
        '
        Me.txtDACVoltage.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtDACVoltage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDACVoltage.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDACVoltage.Location = New System.Drawing.Point(186, 80)
        Me.txtDACVoltage.Name = "txtDACVoltage"
        Me.txtDACVoltage.ReadOnly = True
        Me.txtDACVoltage.Size = New System.Drawing.Size(80, 28)
        Me.txtDACVoltage.TabIndex = 6
        Me.txtDACVoltage.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCurrentDac
        '
        Me.lblCurrentDac.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentDac.Location = New System.Drawing.Point(6, 107)
        Me.lblCurrentDac.Name = "lblCurrentDac"
        Me.lblCurrentDac.Size = New System.Drawing.Size(174, 23)
        Me.lblCurrentDac.TabIndex = 5
        Me.lblCurrentDac.Text = "Current [0..24mA]"
        Me.lblCurrentDac.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDACCurrent
        '
        Me.txtDACCurrent.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtDACCurrent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDACCurrent.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDACCurrent.Location = New System.Drawing.Point(186, 107)
        Me.txtDACCurrent.Name = "txtDACCurrent"
        Me.txtDACCurrent.ReadOnly = True
        Me.txtDACCurrent.Size = New System.Drawing.Size(80, 28)
        Me.txtDACCurrent.TabIndex = 4
        Me.txtDACCurrent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblVoltageDAC
        '
        Me.lblVoltageDAC.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVoltageDAC.Location = New System.Drawing.Point(6, 80)
        Me.lblVoltageDAC.Name = "lblVoltageDAC"
        Me.lblVoltageDAC.Size = New System.Drawing.Size(174, 23)
        Me.lblVoltageDAC.TabIndex = 3
        Me.lblVoltageDAC.Text = "Voltage [-12V .. +12V]"
        Me.lblVoltageDAC.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnGetDACS
        '
        Me.btnGetDACS.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGetDACS.Location = New System.Drawing.Point(24, 24)
        Me.btnGetDACS.Name = "btnGetDACS"
        Me.btnGetDACS.Size = New System.Drawing.Size(307, 34)
        Me.btnGetDACS.TabIndex = 1
        Me.btnGetDACS.Text = "Get Analog Outputs"
        '
        'grpSpeed
        '
        Me.grpSpeed.Controls.Add(Me.lblRPM)
        Me.grpSpeed.Controls.Add(Me.lblFrequency)
        Me.grpSpeed.Controls.Add(Me.txtRPMDiag)
        Me.grpSpeed.Controls.Add(Me.txtFrequency)
        Me.grpSpeed.Controls.Add(Me.btnGetPeriod)
        Me.grpSpeed.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSpeed.Location = New System.Drawing.Point(557, 379)
        Me.grpSpeed.Name = "grpSpeed"
        Me.grpSpeed.Size = New System.Drawing.Size(344, 139)
        Me.grpSpeed.TabIndex = 11
        Me.grpSpeed.TabStop = False
        Me.grpSpeed.Text = "Speed Measurement"
        '
        'lblRPM
        '
        Me.lblRPM.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRPM.Location = New System.Drawing.Point(24, 73)
        Me.lblRPM.Name = "lblRPM"
        Me.lblRPM.Size = New System.Drawing.Size(48, 23)
        Me.lblRPM.TabIndex = 11
        Me.lblRPM.Text = "RPM"
        Me.lblRPM.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFrequency
        '
        Me.lblFrequency.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFrequency.Location = New System.Drawing.Point(155, 73)
        Me.lblFrequency.Name = "lblFrequency"
        Me.lblFrequency.Size = New System.Drawing.Size(67, 23)
        Me.lblFrequency.TabIndex = 10
        Me.lblFrequency.Text = "f [Hz]"
        Me.lblFrequency.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRPMDiag
        '
        Me.txtRPMDiag.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtRPMDiag.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRPMDiag.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRPMDiag.Location = New System.Drawing.Point(80, 72)
        Me.txtRPMDiag.Name = "txtRPMDiag"
        Me.txtRPMDiag.ReadOnly = True
        Me.txtRPMDiag.Size = New System.Drawing.Size(69, 28)
        Me.txtRPMDiag.TabIndex = 8
        Me.txtRPMDiag.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtFrequency
        '
        Me.txtFrequency.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtFrequency.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFrequency.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFrequency.Location = New System.Drawing.Point(232, 72)
        Me.txtFrequency.Name = "txtFrequency"
        Me.txtFrequency.ReadOnly = True
        Me.txtFrequency.Size = New System.Drawing.Size(79, 28)
        Me.txtFrequency.TabIndex = 7
        Me.txtFrequency.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnGetPeriod
        '
        Me.btnGetPeriod.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGetPeriod.Location = New System.Drawing.Point(24, 24)
        Me.btnGetPeriod.Name = "btnGetPeriod"
        Me.btnGetPeriod.Size = New System.Drawing.Size(307, 31)
        Me.btnGetPeriod.TabIndex = 1
        Me.btnGetPeriod.Text = "GetSpeed"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'lblREF25VLimits
        '
        Me.lblREF25VLimits.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblREF25VLimits.Location = New System.Drawing.Point(213, 75)
        Me.lblREF25VLimits.Name = "lblREF25VLimits"
        Me.lblREF25VLimits.Size = New System.Drawing.Size(112, 23)
        Me.lblREF25VLimits.TabIndex = 11
        Me.lblREF25VLimits.Text = "[2.48V.. 2.52V]"
        Me.lblREF25VLimits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblREF25V
        '
        Me.lblREF25V.Location = New System.Drawing.Point(24, 75)
        Me.lblREF25V.Name = "lblREF25V"
        Me.lblREF25V.Size = New System.Drawing.Size(96, 23)
        Me.lblREF25V.TabIndex = 10
        Me.lblREF25V.Text = "REF 2.5V"
        Me.lblREF25V.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtREF25V
        '
        Me.txtREF25V.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtREF25V.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtREF25V.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtREF25V.Location = New System.Drawing.Point(126, 75)
        Me.txtREF25V.Name = "txtREF25V"
        Me.txtREF25V.ReadOnly = True
        Me.txtREF25V.Size = New System.Drawing.Size(74, 28)
        Me.txtREF25V.TabIndex = 9
        Me.txtREF25V.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPWR5VLimits
        '
        Me.lblPWR5VLimits.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblPWR5VLimits.Location = New System.Drawing.Point(213, 102)
        Me.lblPWR5VLimits.Name = "lblPWR5VLimits"
        Me.lblPWR5VLimits.Size = New System.Drawing.Size(112, 23)
        Me.lblPWR5VLimits.TabIndex = 14
        Me.lblPWR5VLimits.Text = "[5.0V .. 5.4V]"
        Me.lblPWR5VLimits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPWR5V
        '
        Me.lblPWR5V.Location = New System.Drawing.Point(24, 102)
        Me.lblPWR5V.Name = "lblPWR5V"
        Me.lblPWR5V.Size = New System.Drawing.Size(96, 23)
        Me.lblPWR5V.TabIndex = 13
        Me.lblPWR5V.Text = "POWER 5V"
        Me.lblPWR5V.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPWR5V
        '
        Me.txtPWR5V.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtPWR5V.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPWR5V.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPWR5V.Location = New System.Drawing.Point(126, 102)
        Me.txtPWR5V.Name = "txtPWR5V"
        Me.txtPWR5V.ReadOnly = True
        Me.txtPWR5V.Size = New System.Drawing.Size(74, 28)
        Me.txtPWR5V.TabIndex = 12
        Me.txtPWR5V.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPWR12VLimits
        '
        Me.lblPWR12VLimits.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblPWR12VLimits.Location = New System.Drawing.Point(213, 129)
        Me.lblPWR12VLimits.Name = "lblPWR12VLimits"
        Me.lblPWR12VLimits.Size = New System.Drawing.Size(112, 23)
        Me.lblPWR12VLimits.TabIndex = 17
        Me.lblPWR12VLimits.Text = "[12V .. 14V]"
        Me.lblPWR12VLimits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPWR12V
        '
        Me.lblPWR12V.Location = New System.Drawing.Point(24, 128)
        Me.lblPWR12V.Name = "lblPWR12V"
        Me.lblPWR12V.Size = New System.Drawing.Size(96, 23)
        Me.lblPWR12V.TabIndex = 16
        Me.lblPWR12V.Text = "POWER 12V"
        Me.lblPWR12V.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPWR12V
        '
        Me.txtPWR12V.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtPWR12V.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPWR12V.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPWR12V.Location = New System.Drawing.Point(126, 129)
        Me.txtPWR12V.Name = "txtPWR12V"
        Me.txtPWR12V.ReadOnly = True
        Me.txtPWR12V.Size = New System.Drawing.Size(74, 28)
        Me.txtPWR12V.TabIndex = 15
        Me.txtPWR12V.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'gbPowerSupply
        '
        Me.gbPowerSupply.Controls.Add(Me.btnVoltageCheck)
        Me.gbPowerSupply.Controls.Add(Me.lblPWR12VLimits)
        Me.gbPowerSupply.Controls.Add(Me.lblPWR12V)
        Me.gbPowerSupply.Controls.Add(Me.txtPWR12V)
        Me.gbPowerSupply.Controls.Add(Me.lblPWR5VLimits)
        Me.gbPowerSupply.Controls.Add(Me.lblREF25V)
        Me.gbPowerSupply.Controls.Add(Me.lblPWR5V)
        Me.gbPowerSupply.Controls.Add(Me.txtPWR5V)
        Me.gbPowerSupply.Controls.Add(Me.lblREF25VLimits)
        Me.gbPowerSupply.Controls.Add(Me.txtREF25V)
        Me.gbPowerSupply.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbPowerSupply.Location = New System.Drawing.Point(557, 47)
        Me.gbPowerSupply.Name = "gbPowerSupply"
        Me.gbPowerSupply.Size = New System.Drawing.Size(344, 166)
        Me.gbPowerSupply.TabIndex = 13
        Me.gbPowerSupply.TabStop = False
        Me.gbPowerSupply.Text = "Power Supply Voltages"
        '
        'btnVoltageCheck
        '
        Me.btnVoltageCheck.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVoltageCheck.Location = New System.Drawing.Point(24, 24)
        Me.btnVoltageCheck.Name = "btnVoltageCheck"
        Me.btnVoltageCheck.Size = New System.Drawing.Size(307, 33)
        Me.btnVoltageCheck.TabIndex = 1
        Me.btnVoltageCheck.Text = "Measure Voltages"
        '
        'grbReport
        '
        Me.grbReport.Controls.Add(Me.btnSaveReport)
        Me.grbReport.Controls.Add(Me.lblRepair)
        Me.grbReport.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grbReport.Location = New System.Drawing.Point(40, 413)
        Me.grbReport.Name = "grbReport"
        Me.grbReport.Size = New System.Drawing.Size(503, 105)
        Me.grbReport.TabIndex = 14
        Me.grbReport.TabStop = False
        Me.grbReport.Text = "Diagnostic Report"
        '
        'btnSaveReport
        '
        Me.btnSaveReport.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveReport.Location = New System.Drawing.Point(37, 56)
        Me.btnSaveReport.Name = "btnSaveReport"
        Me.btnSaveReport.Size = New System.Drawing.Size(368, 39)
        Me.btnSaveReport.TabIndex = 1
        Me.btnSaveReport.Text = "Save Report"
        Me.ToolTip1.SetToolTip(Me.btnSaveReport, "save a complete diagnostic report" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to a text file")
        '
        'lblRepair
        '
        Me.lblRepair.Location = New System.Drawing.Point(37, 28)
        Me.lblRepair.Name = "lblRepair"
        Me.lblRepair.Size = New System.Drawing.Size(336, 25)
        Me.lblRepair.TabIndex = 0
        Me.lblRepair.Text = "This Diagnostic Report may be saved to a text file. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'btnHelp
        '
        Me.btnHelp.Font = New System.Drawing.Font("Arial", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHelp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnHelp.Location = New System.Drawing.Point(793, 4)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(59, 37)
        Me.btnHelp.TabIndex = 15
        Me.btnHelp.Text = "?"
        '
        'lblSLOWRPM
        '
        Me.lblSLOWRPM.BackColor = System.Drawing.Color.LightCoral
        Me.lblSLOWRPM.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSLOWRPM.ForeColor = System.Drawing.Color.Yellow
        Me.lblSLOWRPM.Location = New System.Drawing.Point(40, 10)
        Me.lblSLOWRPM.Name = "lblSLOWRPM"
        Me.lblSLOWRPM.Size = New System.Drawing.Size(503, 32)
        Me.lblSLOWRPM.TabIndex = 16
        Me.lblSLOWRPM.Text = "RPM - TOO SLOW!!!"
        Me.lblSLOWRPM.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSLOWRPM.Visible = False
        '
        'btnM12V
        '
        Me.btnM12V.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnM12V.Location = New System.Drawing.Point(137, 34)
        Me.btnM12V.Margin = New System.Windows.Forms.Padding(1)
        Me.btnM12V.Name = "btnM12V"
        Me.btnM12V.Size = New System.Drawing.Size(59, 26)
        Me.btnM12V.TabIndex = 19
        Me.btnM12V.Tag = "341"
        Me.btnM12V.Text = "-10V"
        Me.ToolTip1.SetToolTip(Me.btnM12V, "Use these buttons for testing the analog outputs")
        '
        'btn0V
        '
        Me.btn0V.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn0V.Location = New System.Drawing.Point(23, 34)
        Me.btn0V.Margin = New System.Windows.Forms.Padding(1)
        Me.btn0V.Name = "btn0V"
        Me.btn0V.Size = New System.Drawing.Size(59, 26)
        Me.btn0V.TabIndex = 20
        Me.btn0V.Tag = "2047"
        Me.btn0V.Text = "0V"
        Me.ToolTip1.SetToolTip(Me.btn0V, "Use these buttons for testing the analog outputs")
        '
        'btn12V
        '
        Me.btn12V.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn12V.Location = New System.Drawing.Point(80, 34)
        Me.btn12V.Margin = New System.Windows.Forms.Padding(1)
        Me.btn12V.Name = "btn12V"
        Me.btn12V.Size = New System.Drawing.Size(59, 26)
        Me.btn12V.TabIndex = 21
        Me.btn12V.Tag = "3754"
        Me.btn12V.Text = "10V"
        Me.ToolTip1.SetToolTip(Me.btn12V, "Use these buttons for testing the analog outputs")
        '
        'btn0mA
        '
        Me.btn0mA.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn0mA.Location = New System.Drawing.Point(207, 34)
        Me.btn0mA.Margin = New System.Windows.Forms.Padding(1)
        Me.btn0mA.Name = "btn0mA"
        Me.btn0mA.Size = New System.Drawing.Size(59, 26)
        Me.btn0mA.TabIndex = 22
        Me.btn0mA.Tag = "0"
        Me.btn0mA.Text = "0mA"
        Me.ToolTip1.SetToolTip(Me.btn0mA, "Use these buttons for testing the analog outputs")
        '
        'btn4mA
        '
        Me.btn4mA.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn4mA.Location = New System.Drawing.Point(264, 34)
        Me.btn4mA.Margin = New System.Windows.Forms.Padding(1)
        Me.btn4mA.Name = "btn4mA"
        Me.btn4mA.Size = New System.Drawing.Size(59, 26)
        Me.btn4mA.TabIndex = 23
        Me.btn4mA.Tag = "682"
        Me.btn4mA.Text = "4mA"
        Me.ToolTip1.SetToolTip(Me.btn4mA, "Use these buttons for testing the analog outputs")
        '
        'btn12mA
        '
        Me.btn12mA.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn12mA.Location = New System.Drawing.Point(321, 34)
        Me.btn12mA.Margin = New System.Windows.Forms.Padding(1)
        Me.btn12mA.Name = "btn12mA"
        Me.btn12mA.Size = New System.Drawing.Size(59, 26)
        Me.btn12mA.TabIndex = 24
        Me.btn12mA.Tag = "2047"
        Me.btn12mA.Text = "12mA"
        Me.ToolTip1.SetToolTip(Me.btn12mA, "Use these buttons for testing the analog outputs")
        '
        'btn20mA
        '
        Me.btn20mA.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn20mA.Location = New System.Drawing.Point(378, 34)
        Me.btn20mA.Margin = New System.Windows.Forms.Padding(1)
        Me.btn20mA.Name = "btn20mA"
        Me.btn20mA.Size = New System.Drawing.Size(59, 26)
        Me.btn20mA.TabIndex = 25
        Me.btn20mA.Tag = "3413"
        Me.btn20mA.Text = "20mA"
        Me.ToolTip1.SetToolTip(Me.btn20mA, "Use these buttons for testing the analog outputs")
        '
        'gbCalibration
        '
        Me.gbCalibration.Controls.Add(Me.VoltOffset)
        Me.gbCalibration.Controls.Add(Me.tbarOffset)
        Me.gbCalibration.Controls.Add(Me.btn12mA)
        Me.gbCalibration.Controls.Add(Me.btn4mA)
        Me.gbCalibration.Controls.Add(Me.btn20mA)
        Me.gbCalibration.Controls.Add(Me.btn0mA)
        Me.gbCalibration.Controls.Add(Me.btn12V)
        Me.gbCalibration.Controls.Add(Me.btnM12V)
        Me.gbCalibration.Controls.Add(Me.btn0V)
        Me.gbCalibration.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCalibration.Location = New System.Drawing.Point(409, 524)
        Me.gbCalibration.Name = "gbCalibration"
        Me.gbCalibration.Size = New System.Drawing.Size(492, 170)
        Me.gbCalibration.TabIndex = 26
        Me.gbCalibration.TabStop = False
        Me.gbCalibration.Text = "Hardware Test"
        Me.gbCalibration.Visible = False
        '
        'VoltOffset
        '
        Me.VoltOffset.AutoSize = True
        Me.VoltOffset.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VoltOffset.Location = New System.Drawing.Point(23, 88)
        Me.VoltOffset.Name = "VoltOffset"
        Me.VoltOffset.Size = New System.Drawing.Size(56, 20)
        Me.VoltOffset.TabIndex = 29
        Me.VoltOffset.Text = "Vout-Ofs"
        '
        'tbarOffset
        '
        Me.tbarOffset.Location = New System.Drawing.Point(80, 74)
        Me.tbarOffset.Maximum = 128
        Me.tbarOffset.Name = "tbarOffset"
        Me.tbarOffset.Size = New System.Drawing.Size(363, 56)
        Me.tbarOffset.TabIndex = 28
        Me.tbarOffset.TickFrequency = 10
        Me.tbarOffset.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.tbarOffset.Value = 65
        '
        'tbarCHB
        '
        Me.tbarCHB.Location = New System.Drawing.Point(319, 548)
        Me.tbarCHB.Maximum = 127
        Me.tbarCHB.Name = "tbarCHB"
        Me.tbarCHB.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbarCHB.Size = New System.Drawing.Size(56, 146)
        Me.tbarCHB.TabIndex = 35
        Me.tbarCHB.TickFrequency = 25
        Me.tbarCHB.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.ToolTip1.SetToolTip(Me.tbarCHB, resources.GetString("tbarCHB.ToolTip"))
        Me.tbarCHB.Value = 65
        '
        'tbarCHA
        '
        Me.tbarCHA.Location = New System.Drawing.Point(232, 548)
        Me.tbarCHA.Maximum = 127
        Me.tbarCHA.Name = "tbarCHA"
        Me.tbarCHA.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbarCHA.Size = New System.Drawing.Size(56, 146)
        Me.tbarCHA.TabIndex = 34
        Me.tbarCHA.TickFrequency = 25
        Me.tbarCHA.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.ToolTip1.SetToolTip(Me.tbarCHA, resources.GetString("tbarCHA.ToolTip"))
        Me.tbarCHA.Value = 65
        '
        'cb1300nm
        '
        Me.cb1300nm.Checked = True
        Me.cb1300nm.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cb1300nm.Location = New System.Drawing.Point(248, 529)
        Me.cb1300nm.Name = "cb1300nm"
        Me.cb1300nm.Size = New System.Drawing.Size(72, 24)
        Me.cb1300nm.TabIndex = 27
        Me.cb1300nm.Text = "1300nm"
        '
        'cb850nm
        '
        Me.cb850nm.Checked = True
        Me.cb850nm.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cb850nm.Location = New System.Drawing.Point(327, 529)
        Me.cb850nm.Name = "cb850nm"
        Me.cb850nm.Size = New System.Drawing.Size(72, 24)
        Me.cb850nm.TabIndex = 26
        Me.cb850nm.Text = "850nm"
        '
        'btnResetMode
        '
        Me.btnResetMode.BackColor = System.Drawing.Color.Red
        Me.btnResetMode.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnResetMode.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.btnResetMode.Location = New System.Drawing.Point(46, 538)
        Me.btnResetMode.Name = "btnResetMode"
        Me.btnResetMode.Size = New System.Drawing.Size(166, 40)
        Me.btnResetMode.TabIndex = 27
        Me.btnResetMode.Text = "RESET to Normal"
        Me.ToolTip1.SetToolTip(Me.btnResetMode, "The controller is currently in a setup mode. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Click RESET to return to normal operational m" & _
        "ode")
        Me.btnResetMode.UseVisualStyleBackColor = False
        Me.btnResetMode.Visible = False
        '
        'btnSaveConfig
        '
        Me.btnSaveConfig.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveConfig.Location = New System.Drawing.Point(50, 582)
        Me.btnSaveConfig.Margin = New System.Windows.Forms.Padding(1)
        Me.btnSaveConfig.Name = "btnSaveConfig"
        Me.btnSaveConfig.Size = New System.Drawing.Size(162, 28)
        Me.btnSaveConfig.TabIndex = 34
        Me.btnSaveConfig.Tag = "2047"
        Me.btnSaveConfig.Text = "Save to EEPROM"
        Me.ToolTip1.SetToolTip(Me.btnSaveConfig, "Save power setting changes to EEPROM" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'btnRestoreConfig
        '
        Me.btnRestoreConfig.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRestoreConfig.Location = New System.Drawing.Point(50, 612)
        Me.btnRestoreConfig.Margin = New System.Windows.Forms.Padding(1)
        Me.btnRestoreConfig.Name = "btnRestoreConfig"
        Me.btnRestoreConfig.Size = New System.Drawing.Size(162, 28)
        Me.btnRestoreConfig.TabIndex = 39
        Me.btnRestoreConfig.Tag = "2047"
        Me.btnRestoreConfig.Text = "Restore from EEPROM"
        Me.ToolTip1.SetToolTip(Me.btnRestoreConfig, "Restore EEPROM settings")
        '
        'uctrlDiagnostics_FA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.tbarCHB)
        Me.Controls.Add(Me.btnRestoreConfig)
        Me.Controls.Add(Me.tbarCHA)
        Me.Controls.Add(Me.btnSaveConfig)
        Me.Controls.Add(Me.btnResetMode)
        Me.Controls.Add(Me.cb1300nm)
        Me.Controls.Add(Me.gbCalibration)
        Me.Controls.Add(Me.cb850nm)
        Me.Controls.Add(Me.lblSLOWRPM)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.grbReport)
        Me.Controls.Add(Me.gbPowerSupply)
        Me.Controls.Add(Me.grpDACS)
        Me.Controls.Add(Me.grpRCVRTest)
        Me.Controls.Add(Me.grpSpeed)
        Me.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "uctrlDiagnostics_FA"
        Me.Size = New System.Drawing.Size(952, 737)
        Me.grpRCVRTest.ResumeLayout(False)
        Me.grpRCVRTest.PerformLayout()
        Me.grpDACS.ResumeLayout(False)
        Me.grpDACS.PerformLayout()
        Me.grpSpeed.ResumeLayout(False)
        Me.grpSpeed.PerformLayout()
        Me.gbPowerSupply.ResumeLayout(False)
        Me.gbPowerSupply.PerformLayout()
        Me.grbReport.ResumeLayout(False)
        Me.gbCalibration.ResumeLayout(False)
        Me.gbCalibration.PerformLayout()
        CType(Me.tbarOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbarCHB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbarCHA, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grpDACS As GroupBox
    Friend WithEvents btnGetDACS As Button
    Friend WithEvents lblVoltageDAC As Label
    Friend WithEvents lblCurrentDac As Label
    Friend WithEvents txtDACCurrent As TextBox
    Friend WithEvents txtRPMDiag As TextBox
    Friend WithEvents txtFrequency As TextBox
    Friend WithEvents btnGetPeriod As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents lbl_CHA As Label
    Friend WithEvents gbPowerSupply As GroupBox
    Friend WithEvents grpRCVRTest As GroupBox
    Friend WithEvents btnReceiverCheck As Button
    Friend WithEvents btnVoltageCheck As Button
    Friend WithEvents Label24 As Label
    Friend WithEvents lblRepair As Label
    Friend WithEvents txtCHAPWR As TextBox
    Friend WithEvents grpSpeed As GroupBox
    Friend WithEvents lblRPM As Label
    Friend WithEvents lblFrequency As Label
    Friend WithEvents lblCHAPWRLimit As Label
    Friend WithEvents lblREF25VLimits As Label
    Friend WithEvents lblREF25V As Label
    Friend WithEvents txtREF25V As TextBox
    Friend WithEvents lblPWR5VLimits As Label
    Friend WithEvents lblPWR5V As Label
    Friend WithEvents txtPWR5V As TextBox
    Friend WithEvents lblPWR12VLimits As Label
    Friend WithEvents lblPWR12V As Label
    Friend WithEvents txtPWR12V As TextBox
    Friend WithEvents lblCHAPwr As Label
    Friend WithEvents lblCHAAmpOut As Label
    Friend WithEvents lblCHAAmpOutLimits As Label
    Friend WithEvents txtCHAAmpOut As TextBox
    Friend WithEvents lblCHAGain As Label
    Friend WithEvents lblCHAGainLimits As Label
    Friend WithEvents txtCHAGain As TextBox
    Friend WithEvents lblCHBGain As Label
    Friend WithEvents lblCHBGainLimits As Label
    Friend WithEvents txtCHBGain As TextBox
    Friend WithEvents lblCHBAmpOut As Label
    Friend WithEvents lblCHBAmpOutLimits As Label
    Friend WithEvents txtCHBAmpOut As TextBox
    Friend WithEvents lblCHBPwr As Label
    Friend WithEvents lblCHBPWRLimit As Label
    Friend WithEvents txtCHBPWR As TextBox
    Friend WithEvents btnSaveReport As Button
    Friend WithEvents grbReport As GroupBox
    Friend WithEvents txtDACVoltage As TextBox
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents btnHelp As Button
    Friend WithEvents lblSLOWRPM As Label
    Friend WithEvents btnM12V As Button
    Friend WithEvents btn0V As Button
    Friend WithEvents btn12V As Button
    Friend WithEvents btn0mA As Button
    Friend WithEvents btn4mA As Button
    Friend WithEvents btn12mA As Button
    Friend WithEvents btn20mA As Button
    Friend WithEvents gbCalibration As GroupBox
    Friend WithEvents btnResetMode As Button
    Friend WithEvents cb850nm As CheckBox
    Friend WithEvents tbarOffset As TrackBar
    Friend WithEvents lblXMTPowerB As Label
    Friend WithEvents lblPWRLevelB As Label
    Friend WithEvents txtPowerLevelB As TextBox
    Friend WithEvents lblXMTPowerA As Label
    Friend WithEvents lblPWRLevelA As Label
    Friend WithEvents txtPowerLevelA As TextBox
    Friend WithEvents VoltOffset As Label
    Friend WithEvents cbContinuous As CheckBox
    Friend WithEvents lblsecsago As Label
    Friend WithEvents lblminsago As Label
    Friend WithEvents txtLastCald As TextBox
    Friend WithEvents txtLastMoved As TextBox
    Friend WithEvents lblLastCald As Label
    Friend WithEvents lblLastMove As Label
    Friend WithEvents btnSaveConfig As Button
    Friend WithEvents btnRestoreConfig As Button
    Friend WithEvents tbarCHB As TrackBar
    Friend WithEvents tbarCHA As TrackBar
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cb1300nm As CheckBox
End Class
