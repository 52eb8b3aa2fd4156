' Lets the user pick a serial port, baud rate and device address for a clsMR330ModBusCommands
' instance, open or close it, and see whether the unit answers. The caller passes the instance
' through SetMR330 before the form loads, because Load reads its baud rate, port name, address and
' readiness to fill the controls. Open and Close both reset the icon, label and buttons, so only
' the action that fits the current state stays enabled. OK and Cancel only set the dialog result
' and leave the port as it is.
Imports System.IO.Ports
Imports BraviLin

Public Class frmSerialPort
     
    Private WithEvents MR330 As clsMR330ModBusCommands
    Dim Baudrates As Object() = New Object() {9600, 19200, 38400, 57600, 115200}
    Private Sub frmSerialPort_Load(sender As Object, e As EventArgs) Handles Me.Load
        cbComPort.Items.Clear()
        cbBaudRate.Items.Clear()
        ' Set the combobox to the current settings if any
        If MR330.Baudrate < 9600 Then MR330.Baudrate = CInt(Baudrates(3))
        cbBaudRate.Items.AddRange(Baudrates)
        ' If the unit's rate is not in the list, no rate is selected.
        For Each t As Integer In cbBaudRate.Items
            If t = MR330.Baudrate Then cbBaudRate.SelectedItem = t
        Next
        cbComPort.Items.AddRange(IO.Ports.SerialPort.GetPortNames())
        ' The first port is the default. The loop below replaces it with a case-insensitive match
        ' on the unit's port name, so "com3" selects "COM3".
        If cbComPort.Items.Count > 0 Then cbComPort.SelectedIndex = 0
        For Each s As String In cbComPort.Items
            If String.Compare(s, MR330.ComPortName, True) = 0 Then cbComPort.SelectedItem = s
        Next

        txtDeviceAddr.Text = CStr(MR330.DeviceAddress)
        If MR330.IsUnitReady Then
            picBoxIcon.Image = My.Resources.Checkmark
            lblConnection.Text = "Ready !"
            btnClose.Enabled = True
            btnOpen.Enabled = False
        Else
            picBoxIcon.Image = My.Resources.StopIcon
            lblConnection.Text = "Disconnected !"
            btnClose.Enabled = False
            btnOpen.Enabled = True
        End If
        'Disable factory
        My.Settings.FactoryAccess = False
    End Sub

    ''' <summary>
    ''' Assigning here rebinds the WithEvents field, so the unit's events reach this form.
    ''' </summary>
    Public Property SetMR330() As clsMR330ModBusCommands
        Get
            Return MR330
        End Get
        Set(value As clsMR330ModBusCommands)
            MR330 = value
        End Set
    End Property

    Private Sub OpenSerialPort()
        ' With no instance handed in, a fresh one is created, so opening still works.
        If MR330 Is Nothing Then
            MR330 = New clsMR330ModBusCommands()
        End If
        Dim _baudrate = CInt(cbBaudRate.SelectedItem)
        Dim _comport = CStr(cbComPort.SelectedItem)
        _baudrate = CInt(cbBaudRate.SelectedItem)
        MR330.Initport(_comport, _baudrate)
        ' Val reads leading digits only, so "12x" gives 12 and "abc" gives 0. An address outside
        ' 1 to 255 is not taken: the unit's current address stays.
        If Val(txtDeviceAddr.Text) < 1 Or Val(txtDeviceAddr.Text) > 255 Then txtDeviceAddr.Text = CStr(MR330.DeviceAddress)
        ' The value is now between 1 and 255, so CByte fits. A fraction rounds, so 12.6 becomes
        ' 13.
        MR330.DeviceAddress = CByte(Val(txtDeviceAddr.Text))

        ' On failure the port is closed again and the buttons keep their earlier state.
        If MR330.IsUnitReady Then
            lblConnection.Text = "Ready !"
            picBoxIcon.Image = My.Resources.Checkmark
            btnOpen.Enabled = False
            btnClose.Enabled = True
        Else
            lblConnection.Text = "Disconnected !"
            picBoxIcon.Image = My.Resources.StopIcon
            MR330.Close()
        End If

    End Sub

    Private Sub SerialPortClose()
        ' The UI shows disconnected even when there is no instance to close.
        If MR330 IsNot Nothing Then MR330.Close()
        picBoxIcon.Image = My.Resources.StopIcon
        lblConnection.Text = "Disconnected !"
        btnClose.Enabled = False
        btnOpen.Enabled = True
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        SerialPortClose()
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        OpenSerialPort()
    End Sub
End Class
