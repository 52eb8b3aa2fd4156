' Displays and edits the settings of an MR330 sensor through a Modbus command object that is
' handed in via SetMR330. FillValues reads the device name, serial number, version, status and
' several registers into the controls. It runs when a connected object is set, on ReloadValues,
' and whenever focus enters the control. Edits go back one register at a time: numeric boxes raise
' ReportValue, and checkboxes raise Checked or Unchecked, each writing straight to its register.
' Status values are routed through DispStatus, and Up and Down keys move focus to the predicted
' neighbouring control.
Imports BraviLin
Imports System.Windows.Media
Imports System.Windows

Partial Public Class ucSystemInfo


    ''' <summary>
    ''' Declared WithEvents so that MR330_StatusChanged receives its StatusChanged event; the
    ''' handlers below assume it has been set.
    ''' </summary>
    Private WithEvents MR330 As BraviLin.clsMR330ModBusCommands

    Public Sub New()
        InitializeComponent()
    End Sub
    Dim brNormal As Brush
    Dim brEdit As Brush
    Dim brError As Brush
    ''' <summary>
    ''' The manual path is appended with no separator added, so this value must end in a backslash.
    ''' </summary>
    Dim BasePath As String

    ''' <summary>
    ''' Bounds for the numeric boxes (turns 0 to 16, hysteresis 0 to 8191, address 0 to 255);
    ''' txtCountRes gets no range.
    ''' </summary>
    Private Sub ucSystemInfo_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'set ranges
        txtTurnCount.MaxValue = 16
        txtTurnCount.MinValue = 0
        txtRestoreHyst.MaxValue = 8191
        txtRestoreHyst.MinValue = 0
        txtDeviceAddr.MaxValue = 255
        txtDeviceAddr.MinValue = 0
    End Sub
    Public Sub ReloadValues()
        FillValues()
    End Sub

    Public WriteOnly Property SetMR330 As clsMR330ModBusCommands
        Set(value As clsMR330ModBusCommands)
            MR330 = value
            ' A disconnected object is stored but not read, so the old texts stay until
            ' ReloadValues or a focus change.
            If MR330 IsNot Nothing AndAlso MR330.IsConnected Then
                FillValues()
            End If
        End Set
    End Property
    Public WriteOnly Property SetBasePath As String
        Set(value As String)
            BasePath = value
        End Set
    End Property



    'predict focus on arrow
    Private _focusMoveValue As Object = New System.Windows.Input.FocusNavigationDirection
    Private _focusPredicted As Boolean
    Private _predictedControl As Object
    'predict focus on arrow
    Private Sub OnPredictFocus()
        Dim src As System.Windows.UIElement = TryCast(Input.Keyboard.FocusedElement, System.Windows.UIElement)
        If src IsNot Nothing Then
            'arrow up, down, left or right then predict focus
            Dim predict As DependencyObject = Nothing
            If _focusMoveValue = Input.FocusNavigationDirection.Up OrElse _focusMoveValue = Input.FocusNavigationDirection.Down OrElse _focusMoveValue = Input.FocusNavigationDirection.Left OrElse _focusMoveValue = Input.FocusNavigationDirection.Right Then
                ' PredictFocus only reports the neighbour in that direction; focus moves only if
                ' that neighbour is a Control, otherwise it stays put.
                predict = src.PredictFocus(_focusMoveValue)
                Dim ctrl As System.Windows.Controls.Control = TryCast(predict, System.Windows.Controls.Control)
                If ctrl IsNot Nothing Then
                    _predictedControl = ctrl
                    _predictedControl.focus()
                End If
            End If
        End If
    End Sub

    Private Sub ucSystemInfo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key() = Input.Key.Up Then
            _focusMoveValue = Input.FocusNavigationDirection.Up
            OnPredictFocus()
            ' Marking the key handled stops the focused box from also acting on the arrow; keys
            ' other than Up and Down pass through untouched.
            e.Handled = True
        End If
        If e.Key() = Input.Key.Down Then
            _focusMoveValue = Input.FocusNavigationDirection.Down
            OnPredictFocus()
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Single-turn preset: 0 turns, hysteresis 0, power-up mode 0; the registers get the values
    ''' read back from the boxes, so screen and device agree.
    ''' </summary>
    Private Sub lnkSingleTurn()
        txtTurnCount.Text = 0
        txtRestoreHyst.Text = 0
        cbRestoreTurns.IsChecked = False

        MR330.R136_MaximumTurns = txtTurnCount.Text
        MR330.R237_Position_Hysteresis = txtRestoreHyst.Text
        MR330.R20C_PowerUpMode = 0

    End Sub
    ''' <summary>
    ''' Multi-turn preset: 6 turns, hysteresis 1024, power-up mode 1; checking the box also fires
    ''' cbRestoreTurns_Checked, which writes mode 1 too.
    ''' </summary>
    Private Sub lnkMultiTurn()
        txtTurnCount.Text = 6
        txtRestoreHyst.Text = 1024
        cbRestoreTurns.IsChecked = True

        MR330.R136_MaximumTurns = txtTurnCount.Text
        MR330.R237_Position_Hysteresis = txtRestoreHyst.Text
        MR330.R20C_PowerUpMode = 1


    End Sub

    Private Sub lnkWebSyravex()

        Try
            System.Diagnostics.Process.Start("http://www.sensor-vendor.example")
        Catch ex As Exception

        End Try

    End Sub
    Private Sub lnkUserManual()

        Try
            Dim frm As New frmAdobeRdr
            Dim Path As String
            ' For example, a BasePath of C:\App\ gives C:\App\Documents\MR330Manual.pdf, which
            ' Label1 also shows.
            Path = BasePath & "Documents\MR330Manual.pdf"
            Label1.Content = Path
            frm.SetPathName = Path
            frm.Show()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub FillValues()
        ' Placeholder texts remain when no connected device is present.
        txtModel.Text = "MR330-T"
        txtSN.Text = "12345"
        txtVersion.Text = "VV.vv"
        txtStatus.Text = 0
        Dim x As Short
        If MR330 IsNot Nothing AndAlso MR330.IsConnected Then
            txtModel.Text = MR330.R400_DeviceName
            txtSN.Text = MR330.R408_SerialNumber
            txtVersion.Text = MR330.R404_Version
            ' A status that does not parse leaves x at 0, so it is shown as the no-error state.
            Integer.TryParse(MR330.R000_SystemStatus, x)
            DispStatus(x)
            txtTurnCount.Text = MR330.R136_MaximumTurns
            txtCountRes.Text = MR330.R137_Resolution
            txtRestoreHyst.Text = MR330.R237_Position_Hysteresis
            ' Changing IsChecked here raises the Checked or Unchecked handlers, which write the
            ' same value back to the device.
            cbRestoreTurns.IsChecked = (MR330.R20C_PowerUpMode = 1)
            cbDirection.IsChecked = (MR330.R20B_Direction = 1)
            txtDeviceAddr.Text = MR330.R104_DevAddress
        End If

    End Sub
    ''' <summary>
    ''' GotFocus bubbles, so this re-reads the device each time any child control gains focus,
    ''' including after arrow navigation.
    ''' </summary>
    Private Sub ucSystemInfo_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.GotFocus
        FillValues()
    End Sub

    Private Sub DispStatus(Status As Short)
        txtStatus.Text = Status.ToString
        lblError.Content = MR330.StatusGetDescription(Status)
        ' Status 0 is drawn black and any other value red.
        If Status = 0 Then
            lblError.Foreground = Brushes.Black
            txtBlockErrorHint.Text = ""
        Else
            lblError.Foreground = Brushes.Red
        End If
        lblError.Content = MR330.StatusGetDescription(Status)
        ' Only 769 and &H302 get a hint; every other status clears it.
        If Status = 769 Then
            txtBlockErrorHint.Text = "Use Tab Page 'Real Time' to pair the sensor to the controller"
        ElseIf Status = &H302 Then
            txtBlockErrorHint.Text = "Make sure the fiber link is connected !"
        Else
            txtBlockErrorHint.Text = ""
        End If
    End Sub
    Private Sub btnRefresh_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        'read status
        DispStatus(MR330.R000_SystemStatus)
    End Sub

    Private Sub btnReset_Click(sender As System.Object, e As RoutedEventArgs) Handles btnReset.Click
        'reset status
        MR330.FC55_ClearStatus()
        'read status
        DispStatus(MR330.R000_SystemStatus)
    End Sub

    Private Sub MR330_StatusChanged(Status As Short) Handles MR330.StatusChanged
        DispStatus(Status)
    End Sub

    ''' <summary>
    ''' Each reported value is written to its register at once, without batching or confirmation.
    ''' </summary>
    Private Sub txtTurnCount_ReportValue(Value As Integer) Handles txtTurnCount.ReportValue
        MR330.R136_MaximumTurns = Value
    End Sub
    ''' <summary>
    ''' Despite its name, this handles ReportValue, like the other numeric boxes.
    ''' </summary>
    Private Sub txtCountRes_TextChanged(Value As Integer) Handles txtCountRes.ReportValue
        MR330.R137_Resolution = Value
    End Sub
    Private Sub txtRestoreHyst_ReportValue(Value As Integer) Handles txtRestoreHyst.ReportValue
        MR330.R237_Position_Hysteresis = Value
    End Sub
    Private Sub txtDeviceAddr_ReportValue(Value As Integer) Handles txtDeviceAddr.ReportValue
        MR330.R104_DevAddress = Value
    End Sub

    ''' <summary>
    ''' The restore-turns box maps to power-up mode 1 when checked and 0 when unchecked.
    ''' </summary>
    Private Sub cbRestoreTurns_Checked(sender As Object, e As RoutedEventArgs) Handles cbRestoreTurns.Checked
        MR330.R20C_PowerUpMode = 1
    End Sub

    Private Sub cbRestoreTurns_UnChecked(sender As Object, e As RoutedEventArgs) Handles cbRestoreTurns.Unchecked
        MR330.R20C_PowerUpMode = 0
    End Sub

    ''' <summary>
    ''' The direction box maps to direction register value 1 when checked and 0 when unchecked.
    ''' </summary>
    Private Sub cbDirection_Checked(sender As Object, e As RoutedEventArgs) Handles cbDirection.Checked
        MR330.R20B_Direction = 1
    End Sub

    Private Sub cbDirection_UnChecked(sender As Object, e As RoutedEventArgs) Handles cbDirection.Unchecked
        MR330.R20B_Direction = 0
    End Sub

End Class
