' Main window of an encoder setup tool: the user picks Modbus TCP/IP, serial Modbus RTU or serial
' ISO, a background worker opens the link, and a toolbar swaps docked user controls (splash,
' encoder, diagnostics, graph, instructions) into view. Load restores saved settings, lists COM
' ports, optionally reads an RS422 address list and lets command-line arguments override both. The
' worker's completion hands off to FinalizeInitialize on the UI thread, which builds or rebinds
' the screens. Every screen holds its own reference to the shared MR310 object, so each new
' connection must be pushed to all of them.
Imports BraviLin
Imports System.ComponentModel

Public Class frmZappy400
    ''' <summary>
    ''' Lets FinalizeInitialize re-invoke itself on the UI thread when the worker's completion
    ''' callback arrives on another thread.
    ''' </summary>
    Private Delegate Sub dlInitCompleted()
    ''' <summary>
    ''' Starts as Nothing; InitScreens treats Nothing as "first connection" and builds every screen
    ''' in that case.
    ''' </summary>
    Private WithEvents encoder As ctlEncoder
    WithEvents splash As New SplashScreen
    Private WithEvents diagnostic As uctrlDiagnostics_FA
    Private WithEvents operate As New uctrlGraph
    Private WithEvents Instructions As New uctrlInstructions
    ''' <summary>
    ''' Set only by CheckForRS422Operation, from whether ZPRS422.TXT exists beside the executable.
    ''' </summary>
    Dim IsRS422 As Boolean

    ''' <summary>
    ''' Created fresh by the worker on each connect, and closed and set to Nothing on disconnect.
    ''' </summary>
    Private WithEvents MR310 As clsMR310ModBusUniversal
    Private bwInitialize As New BackgroundWorker
    ''' <summary>
    ''' Filled from a numeric command-line argument through VB's implicit string-to-integer
    ''' conversion.
    ''' </summary>
    Dim DeviceAddress As Integer

    ''' <summary>
    ''' Runs on the worker thread and picks the transport from whichever radio button is checked; if
    ''' none is checked, no object is created. It only builds when MR310 is Nothing, which
    ''' btnConnect_Click ensures by clearing it first.
    ''' </summary>
    Private Sub bwInitCommunications(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        If MR310 Is Nothing Then
            If rbModbusTCP_IP.Checked Then
                MR310 = New clsMR310ModBusUniversal
                MR310.DeviceAddress = My.Settings.DeviceAddress
                MR310.InitPortTCP_IP(txtIPAddress.Text)
            ElseIf rbSerialModbusRTU.Checked Then
                MR310 = New clsMR310ModBusUniversal
                ' Only this branch sets IsISOCommand explicitly; the other branches keep whatever
                ' the class defaults to.
                MR310.IsISOCommand = False
                MR310.DeviceAddress = My.Settings.DeviceAddress
                MR310.InitPortSerialRTU(My.Settings.ComPort)
            ElseIf rbSerialISO.Checked Then
                MR310 = New clsMR310ModBusUniversal
                MR310.DeviceAddress = My.Settings.DeviceAddress
                MR310.InitPortISO_Serial(My.Settings.ComPort)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raised once DoWork returns; all UI work is left to FinalizeInitialize.
    ''' </summary>
    Private Sub bwInitCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        FinalizeInitialize()
    End Sub

    ''' <summary>
    ''' Returns False and focuses the port list only when the selected item equals "Select". The
    ''' check also runs when TCP/IP is chosen.
    ''' </summary>
    Private Function CheckSerialPort() As Boolean
        CheckSerialPort = True
        If cbComPort.SelectedItem = "Select" Then
            MsgBox("Select a Comport ?")
            cbComPort.Focus()
            CheckSerialPort = False
        End If
    End Function

    ''' <summary>
    ''' Re-enables the connect button whether or not the link came up. On success it builds the
    ''' screens, flips the button to its disconnect state, enables every toolbar button and shows
    ''' the connection string as the title. On failure it shows a "not found" dialog and returns the
    ''' toolbar to its initial state.
    ''' </summary>
    Private Sub FinalizeInitialize()
        If Me.InvokeRequired Then
            Dim sc As New dlInitCompleted(AddressOf FinalizeInitialize)
            Me.Invoke(sc)
        Else
            btnConnect.Enabled = True
            If MR310.Connected Then
                InitScreens()
                btnConnect.Text = "Disconnect !"
                btnConnect.BackColor = Color.Red
                SetToolbarButtonsWhenConnected()
                Me.Text = MR310.ConnectionString
            Else
                Me.Refresh()
                Dim sb As New DialogSerial
                sb.Visible = True
                sb.lblSerialInit.Text = "MR320 not found"
                sb.Refresh()
                sb.DialogResult = Windows.Forms.DialogResult.OK
                tbrMain.Enabled = True
                DeactivateButtonsWithNoSerialPort()
                btnConnect.Text = "CONNECT"
                btnConnect.BackColor = Color.Green
                SetToolbarButtonsInitial()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The button caption doubles as the connection state: "CONNECT" means disconnected. The button
    ''' stays disabled until FinalizeInitialize runs, so RunWorkerAsync cannot be called while the
    ''' worker is still busy; BackgroundWorker throws InvalidOperationException in that case.
    ''' </summary>
    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        If btnConnect.Text = "CONNECT" Then
            If Not CheckSerialPort() Then Exit Sub
            MR310 = Nothing
            btnConnect.Enabled = False
            bwInitialize.RunWorkerAsync()

        Else
            ' The screens keep their reference to the closed object until the next InitScreens
            ' rebinds them.
            If MR310 IsNot Nothing Then
                MR310.Close()
                MR310 = Nothing
                btnConnect.Text = "CONNECT"
                btnConnect.BackColor = Color.Green
                SetToolbarButtonsInitial()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order matters. Restoring the protocol checks a radio button, whose handler already lists
    ''' serial ports. The RS422 file may then replace the address list. Command-line arguments run
    ''' last, so they override both the saved protocol and the saved address.
    ''' </summary>
    Private Sub frmZappy_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitInstructionScreen()
        InitSplashScreen()
        SetToolbarButtonsInitial()
        txtIPAddress.Text = My.Settings.IPAddress
        GetProtocolSetting()
        ' MR310 is still Nothing during Load, so the worker handlers are attached exactly once.
        If MR310 Is Nothing Then
            AddHandler bwInitialize.DoWork, AddressOf Me.bwInitCommunications
            AddHandler bwInitialize.RunWorkerCompleted, AddressOf Me.bwInitCompleted
        End If
        EvaluateComPort()
        CheckForRS422Operation()
        CheckCommandLineParameters()
    End Sub

    ''' <summary>
    ''' Selecting the entry raises cbSerialAddr_SelectedIndexChanged, which stores it as the device
    ''' address. An empty string is ignored.
    ''' </summary>
    Private Sub DeviceSelection(ByVal Addr As String)
        If Addr = "" Then Exit Sub
        If Not cbSerialAddr.Items.Contains(Addr) Then cbSerialAddr.Items.Add(Addr)
        cbSerialAddr.SelectedItem = Addr
        cbComPort.Refresh()
    End Sub

    Private Sub CheckCommandLineParameters()
        Dim s As String
        Dim ipAddr As New Net.IPAddress(0)
        If System.Environment.GetCommandLineArgs.Length > 1 Then
            s = System.Environment.GetCommandLineArgs(1)
            If s.Contains(".") And Net.IPAddress.TryParse(s, ipAddr) Then
                txtIPAddress.Text = s
                rbModbusTCP_IP.Checked = True
            ElseIf IsNumeric(s) Then
                DeviceAddress = s
                DeviceSelection(s)
            End If
        End If
        If System.Environment.GetCommandLineArgs.Length > 2 Then
            s = System.Environment.GetCommandLineArgs(2)
            If s.Contains(".") And Net.IPAddress.TryParse(s, ipAddr) Then
                txtIPAddress.Text = s
                rbModbusTCP_IP.Checked = True
            ElseIf IsNumeric(s) Then
                DeviceAddress = s
                DeviceSelection(s)
            End If
        End If
    End Sub

    ''' <summary>
    ''' With no ports present, the box shows "none" and nothing is selected. Otherwise it shows the
    ''' "Select" placeholder, then tries to reselect the saved port.
    ''' </summary>
    Private Sub EvaluateComPort()
        cbComPort.Items.Clear()
        cbComPort.Items.AddRange(IO.Ports.SerialPort.GetPortNames)
        If cbComPort.Items.Count <= 0 Then
            cbComPort.Text = "none"
            Exit Sub
        End If
        cbComPort.Text = "Select"
        cbComPort.SelectedItem = My.Settings.ComPort
    End Sub

    ''' <summary>
    ''' Uses the same 0/1/2 mapping that SaveSettings writes. Any other stored value leaves the
    ''' radio buttons as they are.
    ''' </summary>
    Private Sub GetProtocolSetting()
        Select Case My.Settings.Protocol
            Case 0
                rbSerialISO.Checked = True
            Case 1
                rbSerialModbusRTU.Checked = True
            Case 2
                rbModbusTCP_IP.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' Only rebinds the three existing screens; it assumes InitScreens has already created them.
    ''' </summary>
    Private Sub ReconnectScreens()
        encoder.MR310 = MR310
        diagnostic.MR310 = MR310
        operate.MR310 = MR310
    End Sub

    ''' <summary>
    ''' On a later connect, only the encoder screen is rebuilt. diagnostic.encoder must be
    ''' reassigned because InitEncoderScreen replaces the encoder object. On the first connect,
    ''' InitEncoderScreen must run before InitDiagnosticScreen, which reads encoder.
    ''' </summary>
    Private Sub InitScreens()
        If encoder IsNot Nothing Then
            InitEncoderScreen()
            encoder.MR310 = MR310
            diagnostic.encoder = encoder
            diagnostic.MR310 = MR310
            operate.MR310 = MR310
        Else
            Threading.Thread.Sleep(20)
            diagnostic = New uctrlDiagnostics_FA
            Threading.Thread.Sleep(20)
            operate = New uctrlGraph
            encoder = New ctlEncoder
            InitEncoderScreen()
            InitDiagnosticScreen()
            InitOperate()
            DeactivateButtonsWithNoSerialPort()
        End If
    End Sub

    ''' <summary>
    ''' Hidden until SetScreens shows it. Its height is the form height minus the toolbar and a
    ''' 60-pixel margin.
    ''' </summary>
    Private Sub InitSplashScreen()
        splash.Visible = False
        splash.lblTitle.Text = "MR320 "
        splash.lblTitle2.Text = "Fiber Optic Encoder System"
        splash.lblAddress.Text = "EXAMPLE CORP" & CRLF & "Springfield, ST 00000" & CRLF & "USA"
        splash.Label1.Text = "www.vendor.example" & CRLF & "555 010 0100" & CRLF & "Rev. 4.02"
        splash.Location = New Point(10, 50)
        Me.Controls.Add(splash)
        splash.Dock = DockStyle.Bottom
        splash.Size = New System.Drawing.Size(splash.Size.Width, Me.Size.Height - tbrMain.Size.Height - 60)
    End Sub

    ''' <summary>
    ''' The device address is saved only while a live connection exists. The protocol is stored as 0
    ''' for ISO, 1 for RTU and 2 for TCP/IP.
    ''' </summary>
    Private Sub SaveSettings()
        My.Settings.IPAddress = txtIPAddress.Text
        If MR310 IsNot Nothing Then
            If MR310.Connected Then My.Settings.DeviceAddress = MR310.DevAddress
        End If
        If rbSerialISO.Checked Then My.Settings.Protocol = 0
        If rbSerialModbusRTU.Checked Then My.Settings.Protocol = 1
        If rbModbusTCP_IP.Checked Then My.Settings.Protocol = 2
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Always disposes the existing encoder control and builds a new one bound to the current
    ''' MR310, so encoder must not be Nothing on entry. The grid layout depends on whether the ISO
    ''' protocol is selected.
    ''' </summary>
    Private Sub InitEncoderScreen()
        If Me.Controls.Contains(encoder) Then Me.Controls.Remove(encoder)
        encoder.Dispose()
        encoder = New ctlEncoder
        encoder.MR310 = MR310
        encoder.Visible = False
        Me.Controls.Add(encoder)
        encoder.Dock = DockStyle.Bottom
        encoder.GetDataPath()
        encoder.Size = New System.Drawing.Size(encoder.Size.Width, Me.Size.Height - tbrMain.Size.Height - 68)
        encoder.DefineDataGrid(rbSerialISO.Checked)

    End Sub

    ''' <summary>
    ''' The Contains guard stops a second call from adding the control twice.
    ''' </summary>
    Private Sub InitInstructionScreen()
        If Me.Controls.Contains(Instructions) = False Then
            Instructions.Visible = False
            Me.Controls.Add(Instructions)
            Instructions.Location = New Point(10, 40)
            Instructions.Dock = DockStyle.Bottom
            Instructions.Size = New System.Drawing.Size(Me.Size.Width - 4, Me.Size.Height - tbrMain.Size.Height - 48)
        End If
    End Sub

    Private Sub InitDiagnosticScreen()
        If Me.Controls.Contains(diagnostic) = False Then
            diagnostic.Visible = False
            Me.Controls.Add(diagnostic)
            diagnostic.Dock = DockStyle.Bottom
            diagnostic.encoder = encoder
            diagnostic.Size = New System.Drawing.Size(diagnostic.Size.Width, Me.Size.Height - tbrMain.Size.Height - 68)
            diagnostic.MR310 = MR310
        End If
    End Sub

    Private Sub InitOperate()
        If Me.Controls.Contains(operate) = False Then
            operate.Visible = False
            Me.Controls.Add(operate)
            operate.Dock = DockStyle.Bottom
            operate.Size = New System.Drawing.Size(operate.Size.Width, Me.Size.Height - tbrMain.Size.Height - 68)
            operate.MR310 = MR310
        End If
    End Sub


    ''' <summary>
    ''' Dispatches on the lower-cased button caption, so the captions must match these strings. On
    ''' exit, End stops the program at once, which is why settings and the data path are saved
    ''' before it.
    ''' </summary>
    Private Sub tbrMain_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbrMain.ButtonClick
        Select Case e.Button.Text.ToLower
            Case "home"
                SetScreens(splash.Name)
            Case "load param"
                SetScreens(encoder.Name)
                encoder.LoadFile()
            Case "save param"
                SetScreens(encoder.Name)
                encoder.SaveToFile()
            Case "encoder"
                SetScreens(encoder.Name)
            Case "upload to pc"
                SetScreens(encoder.Name)
                encoder.UpLoadParameters()
            Case "save to unit"
                SetScreens(encoder.Name)
                encoder.DownLoadParameters()
            Case "operate"
                SetScreens(operate.Name)
            Case "diagnostics"
                SetScreens(diagnostic.Name)
                diagnostic.DoAllTests(tbrMain)
            Case "instructions"
                SetScreens(Instructions.Name)
            Case "exit !"
                Opacity = 0.6
                Me.Refresh()
                SaveSettings()
                If encoder Is Nothing Then
                Else
                    encoder.SaveDataPath()
                End If
                End
        End Select
    End Sub

    ''' <summary>
    ''' Blocks the calling thread, looping until t milliseconds have passed.
    ''' </summary>
    Private Sub Delay(ByVal t As Integer)
        Dim tstop As DateTime = Now.AddMilliseconds(t)
        Do While tstop > Now
        Loop
    End Sub

    ''' <summary>
    ''' Hides every form control except the toolbar and the named one, including the connection
    ''' group box. The group box is shown again only when the name is "SplashScreen", so this relies
    ''' on the splash control's Name having that value.
    ''' </summary>
    Private Sub SetScreens(ByVal Name As String)
        Dim ctrl As Control
        For Each ctrl In Me.Controls
            If ctrl.Name <> Name And ctrl.Name <> "tbrMain" Then ctrl.Visible = False
            If ctrl.Name = Name Then
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next
        If Name = "SplashScreen" Then
            gbSelectConnection.Visible = True
            gbSelectConnection.BringToFront()
            Me.Text = "ZAPPY - Encoder Setup  (Modbus TCP/IP); VER4.02 [ 2004 - 2017 by EXAMPLE CORP ]  "
        End If
    End Sub

    ''' <summary>
    ''' Leaves only buttons 0 and 9 enabled and unlocks the protocol choice. The toolbar needs at
    ''' least ten buttons.
    ''' </summary>
    Private Sub SetToolbarButtonsInitial()
        Dim idx As Integer
        For idx = 1 To 8
            tbrMain.Buttons(idx).Enabled = False
        Next
        tbrMain.Buttons(0).Enabled = True
        tbrMain.Buttons(9).Enabled = True
        rbModbusTCP_IP.Enabled = True
        rbSerialISO.Enabled = True
        rbSerialModbusRTU.Enabled = True
    End Sub

    ''' <summary>
    ''' Locks the protocol radio buttons while connected, so the transport cannot change under a
    ''' live link.
    ''' </summary>
    Private Sub SetToolbarButtonsWhenConnected()
        Dim idx As Integer
        For idx = 0 To 9
            tbrMain.Buttons(idx).Enabled = True
        Next
        rbModbusTCP_IP.Enabled = False
        rbSerialISO.Enabled = False
        rbSerialModbusRTU.Enabled = False
    End Sub

    ''' <summary>
    ''' Buttons 1, 2, 4 and 5 are disabled while diagnostics is visible and re-enabled when it
    ''' hides. DeactivateButtonsWithNoSerialPort then disables 4, 5 and 6 again if the device does
    ''' not report ok.
    ''' </summary>
    Private Sub diagnostic_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles diagnostic.VisibleChanged
        If diagnostic.Visible Then
            tbrMain.Buttons(1).Enabled = False
            tbrMain.Buttons(2).Enabled = False
            tbrMain.Buttons(4).Enabled = False
            tbrMain.Buttons(5).Enabled = False
        Else
            tbrMain.Buttons(1).Enabled = True
            tbrMain.Buttons(2).Enabled = True
            tbrMain.Buttons(4).Enabled = True
            tbrMain.Buttons(5).Enabled = True
        End If
        DeactivateButtonsWithNoSerialPort()
    End Sub
    ''' <summary>
    ''' Same rule as the diagnostics handler, except button 6 is enabled in both branches.
    ''' </summary>
    Private Sub instructions_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Instructions.VisibleChanged
        If Instructions.Visible Then
            tbrMain.Buttons(1).Enabled = False
            tbrMain.Buttons(2).Enabled = False
            tbrMain.Buttons(4).Enabled = False
            tbrMain.Buttons(5).Enabled = False
            tbrMain.Buttons(6).Enabled = True
        Else
            tbrMain.Buttons(1).Enabled = True
            tbrMain.Buttons(2).Enabled = True
            tbrMain.Buttons(4).Enabled = True
            tbrMain.Buttons(5).Enabled = True
            tbrMain.Buttons(6).Enabled = True
        End If
        DeactivateButtonsWithNoSerialPort()
    End Sub
    ''' <summary>
    ''' Overrides the enabling done by the visibility handlers. It does nothing when there is no
    ''' device object.
    ''' </summary>
    Private Sub DeactivateButtonsWithNoSerialPort()
        If MR310 Is Nothing Then Exit Sub
        If MR310.ok = False Then
            tbrMain.Buttons(4).Enabled = False
            tbrMain.Buttons(5).Enabled = False
            tbrMain.Buttons(6).Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other visibility handlers, this one does not call
    ''' DeactivateButtonsWithNoSerialPort. Hiding the graph therefore re-enables buttons 4 and 5
    ''' regardless of the link state.
    ''' </summary>
    Private Sub operate_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles operate.VisibleChanged
        If operate.Visible Then
            tbrMain.Buttons(1).Enabled = False
            tbrMain.Buttons(2).Enabled = False
            tbrMain.Buttons(4).Enabled = False
            tbrMain.Buttons(5).Enabled = False
            tbrMain.Buttons(6).Enabled = True
        Else
            tbrMain.Buttons(1).Enabled = True
            tbrMain.Buttons(2).Enabled = True
            tbrMain.Buttons(4).Enabled = True
            tbrMain.Buttons(5).Enabled = True
            tbrMain.Buttons(5).Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Strips leading spaces, dashes and dots, then uses the first space-separated token as the
    ''' address. For example, "- 12 Left" gives "12". An address of 0 is replaced with 234. The
    ''' index is stored so that CheckForRS422Operation can restore it.
    ''' </summary>
    Private Sub cbSerialAddr_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSerialAddr.SelectedIndexChanged
        Dim ls(2) As String
        ls(0) = cbSerialAddr.Text.TrimStart(" -.")
        System.Diagnostics.Debug.WriteLine(ls(0))
        ls = ls(0).Split(" ")
        System.Diagnostics.Debug.WriteLine(ls(0))
        My.Settings.RS422Index = cbSerialAddr.SelectedIndex

        My.Settings.DeviceAddress = ls(0)
        If My.Settings.DeviceAddress = 0 Then My.Settings.DeviceAddress = 234
        If MR310 IsNot Nothing Then MR310.DeviceAddress = My.Settings.DeviceAddress
    End Sub

    ''' <summary>
    ''' Each non-blank line not starting with ";" becomes an address entry. Reading stops at the end
    ''' of the file or at the first blank line, even one in the middle. The saved index is restored
    ''' only if it is within the list.
    ''' </summary>
    Private Sub CheckForRS422Operation()
        Dim appPath As String = AppDomain.CurrentDomain.BaseDirectory()
        Dim f As New IO.FileInfo(appPath & "ZPRS422.TXT")
        Dim stream As IO.TextReader
        Dim line As String
        If f.Exists Then
            IsRS422 = True
            stream = f.OpenText
            cbSerialAddr.Items.Clear()
            Do
                ' ReadLine returns Nothing at the end of the file; If() turns that into "", which
                ' ends the loop.
                line = If(stream.ReadLine, "").Trim(" ")
                If line > "" Then
                    If line(0) = ";" Then Continue Do
                    cbSerialAddr.Items.Add(line)
                End If
            Loop Until line = ""
            stream.Close()
            If cbSerialAddr.Items.Count > My.Settings.RS422Index Then cbSerialAddr.SelectedIndex = My.Settings.RS422Index
        Else
            IsRS422 = False
        End If
    End Sub

    Private Sub btnRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestart.Click
        Application.Restart()
    End Sub
#Region "serial connections"

    ''' <summary>
    ''' A single handler serves all three radio buttons, so it fires for both the button being
    ''' unchecked and the one being checked. Serial modes re-list the ports each time.
    ''' </summary>
    Private Sub rbModbusTCP_IP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbModbusTCP_IP.CheckedChanged, rbSerialISO.CheckedChanged, rbSerialModbusRTU.CheckedChanged
        If rbSerialModbusRTU.Checked Then
            cbComPort.Enabled = True
            EvaluateComPort()
            txtIPAddress.Enabled = False
            gbSelectConnection.BackgroundImage = My.Resources.Interface_Picture_Serial
        ElseIf rbSerialISO.Checked Then
            cbComPort.Enabled = True
            txtIPAddress.Enabled = False
            EvaluateComPort()
            gbSelectConnection.BackgroundImage = My.Resources.Interface_Picture_Serial
        ElseIf rbModbusTCP_IP.Checked Then
            cbComPort.Enabled = False
            txtIPAddress.Enabled = True
            gbSelectConnection.BackgroundImage = My.Resources.Interface_Picture_Serial_TCP
        End If
    End Sub


    ''' <summary>
    ''' Updates the setting in memory only; it reaches disk when SaveSettings calls Save.
    ''' </summary>
    Private Sub cbComPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbComPort.SelectedIndexChanged
        My.Settings.ComPort = cbComPort.SelectedItem
    End Sub

#End Region

End Class
