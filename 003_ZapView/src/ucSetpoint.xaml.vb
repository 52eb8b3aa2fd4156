' Binds a panel of setpoint text boxes and a reset-mode check box to register properties of an
' MR330 Modbus command object. Values are read from the device into the controls when the object
' is assigned, when the control loads and whenever it gets focus, but only while the object is
' connected. Each text box's ReportValue event and the check box's Checked/Unchecked events write
' the new value straight back to the matching register. Up and Down keys are intercepted to move
' keyboard focus between neighbouring controls.
Imports System.Windows
Imports System.Windows.Input
Imports BraviLin

Public Class ucSetpoint
    Dim MR330 As clsMR330ModBusCommands
    Private brNormal As Media.Brush
    Private brEdit As Media.Brush
    Private brError As Media.Brush

    Public Event SetPointsChanged(ByVal SetArrow As Boolean)
    ''' <summary>
    ''' Starts as the default FocusNavigationDirection value, which is none of the four arrow
    ''' directions, so OnPredictFocus does nothing until a key handler sets it.
    ''' </summary>
    Private _focusMoveValue As Object = CType(Nothing, System.Windows.Input.FocusNavigationDirection)
    Private _focusPredicted As Boolean
    Private _predictedControl As Object = Nothing

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub


    ''' <summary>
    ''' Reads again on load because the object may have been assigned before the child controls were
    ''' ready.
    ''' </summary>
    Private Sub ucSetpoint_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If MR330 Is Nothing OrElse Not MR330.IsConnected Then Exit Sub
        FillValues()
    End Sub
    Public WriteOnly Property SetMR330() As clsMR330ModBusCommands
        Set(ByVal value As clsMR330ModBusCommands)
            MR330 = value
            ' Assigning a disconnected or Nothing object stores it but leaves the fields
            ' untouched.
            If MR330 Is Nothing OrElse Not MR330.IsConnected Then Exit Property
            FillValues()

        End Set
    End Property
    Private Sub FillValues()
        If MR330 IsNot Nothing AndAlso MR330.IsConnected Then
            txtSetPt1On.Text = MR330.R230_SetPoint1_ON
            txtSetpt1OFF.Text = MR330.R232_SetPoint1_OFF
            txtSetPt2On.Text = MR330.R234_SetPoint2_ON
            txtSetpt2OFF.Text = MR330.R236_SetPoint2_OFF
            txtResetPoint.Text = MR330.R209_ResetValue
            ' A register 208 value of 1 means checked. Changing IsChecked here raises
            ' cbResetMode_Checked or cbResetMode_UnChecked, which writes that same 0 or 1 back to
            ' R208.
            cbResetMode.IsChecked = (CInt(MR330.R208_Reset_Mode) = 1)
        Else
            ' Without a connected device the fields are blanked so they do not show earlier
            ' readings.
            txtSetPt1On.Text = ""
            txtSetpt1OFF.Text = ""
            txtSetPt2On.Text = ""
            txtSetpt2OFF.Text = ""
            txtResetPoint.Text = ""
            cbResetMode.IsChecked = False
        End If
    End Sub

    Private Sub ucSetpoint_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.GotFocus
        FillValues()
    End Sub

    ''' <summary>
    ''' Each ReportValue handler passes the integer straight to its register property, so MR330 must
    ''' already be assigned when the event fires.
    ''' </summary>
    Private Sub txtSetPt1On_ReportValue(ByVal Value As Integer) Handles txtSetPt1On.ReportValue
        MR330.R230_SetPoint1_ON = Value
    End Sub
    Private Sub txtSetPt1Off_ReportValue(ByVal Value As Integer) Handles txtSetpt1OFF.ReportValue
        MR330.R232_SetPoint1_OFF = Value
    End Sub
    Private Sub txtSetPt2On_ReportValue(ByVal Value As Integer) Handles txtSetPt2On.ReportValue
        MR330.R234_SetPoint2_ON = Value
    End Sub
    Private Sub txtSetPt2Off_ReportValue(ByVal Value As Integer) Handles txtSetpt2OFF.ReportValue
        MR330.R236_SetPoint2_OFF = Value
    End Sub
    Private Sub txtResetPoint_ReportValue(ByVal Value As Integer) Handles txtResetPoint.ReportValue
        MR330.R209_ResetValue = Value
    End Sub
    ''' <summary>
    ''' txtSetPosition is never filled by FillValues; it only writes R100.
    ''' </summary>
    Private Sub txtSetPosition_ReportValue(ByVal Value As Integer) Handles txtSetPosition.ReportValue
        MR330.R100_PositionSet = Value
    End Sub

    Private Sub OnPredictFocus()
        Dim b As System.Windows.UIElement = Nothing
        Dim p As DependencyObject = Nothing
        Dim ctl As System.Windows.Controls.Control
        b = TryCast(Keyboard.FocusedElement, System.Windows.UIElement)
        If b Is Nothing Then
            Exit Sub
        End If
        ' _focusMoveValue is an Object, so these comparisons are late-bound against the boxed enum
        ' value.
        If _focusMoveValue = System.Windows.Input.FocusNavigationDirection.Up OrElse _focusMoveValue = System.Windows.Input.FocusNavigationDirection.Down OrElse _focusMoveValue = System.Windows.Input.FocusNavigationDirection.Left OrElse _focusMoveValue = System.Windows.Input.FocusNavigationDirection.Right Then
            p = b.PredictFocus(_focusMoveValue)
            'We expect the predicted focus control to be the same type as the
            '   source control (a nice thing about the PredictFocus method). We
            '   simply check to make sure it's the right type. If it is, we
            '   set focus to the predicted location.
            ' ... Convert DependencyObject to Control.
            ctl = TryCast(p, System.Windows.Controls.Control)
            ' If there is no neighbour, or it is not a Control, focus stays where it is.
            If ctl IsNot Nothing Then
                _predictedControl = ctl
                _predictedControl.focus()
            End If

        End If
    End Sub 'OnPredictFocus

    ''' <summary>
    ''' PreviewKeyDown runs before the focused text box sees the key. Up and Down are marked handled
    ''' even when no neighbour is found, so the text box never receives them, while Left and Right
    ''' still reach it.
    ''' </summary>
    Private Sub ucSetpoint_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Up Then
            _focusMoveValue = System.Windows.Input.FocusNavigationDirection.Up
            OnPredictFocus()
            e.Handled = True
        End If
        If e.Key = Key.Down Then
            _focusMoveValue = System.Windows.Input.FocusNavigationDirection.Down
            OnPredictFocus()
            e.Handled = True
        End If
    End Sub
    Private Sub cbResetMode_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cbResetMode.Checked
        MR330.R208_Reset_Mode = 1
    End Sub

    Private Sub cbResetMode_UnChecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cbResetMode.Unchecked
        MR330.R208_Reset_Mode = 0
    End Sub

    ''' <summary>
    ''' Raises SetPointsChanged with True; listeners decide what the flag means.
    ''' </summary>
    Private Sub lnkResetBtn()
        RaiseEvent SetPointsChanged(True)
    End Sub

    ''' <summary>
    ''' Only changes the check box; the resulting Unchecked event writes 0 to R208, just as
    ''' lnkDebounce leads to 1.
    ''' </summary>
    Private Sub lnkRising()
        cbResetMode.IsChecked = False
    End Sub

    Private Sub lnkDebounce()
        cbResetMode.IsChecked = True
    End Sub

End Class
