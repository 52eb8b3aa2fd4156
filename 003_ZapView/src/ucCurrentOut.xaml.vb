' A user control that shows and edits an MR330 device's current-output settings (mode, scale and a
' position value) through the command object passed in by SetMR330. Handlers use that object
' without checking for Nothing, so it must be set before the control gets focus or a box reports
' an edit. Values are read into the boxes on load when connected and again on every GotFocus.
' Edits reported by the boxes are written back to the device. The mode (0 to 2) decides which
' scale panel ShowScale displays.
Imports BraviLin
Imports System.Windows
Imports System.Windows.Input

Class ucCurrentOut

    Dim MR330 As clsMR330ModBusCommands

    Dim brNormal As System.Windows.Media.Brush
    Dim brEdit As System.Windows.Media.Brush
    Dim brError As System.Windows.Media.Brush

    Public WriteOnly Property SetMR330 As clsMR330ModBusCommands
        Set(value As clsMR330ModBusCommands)
            MR330 = value
        End Set
    End Property

    ''' <summary>
    ''' The default FocusNavigationDirection is Next, which is not one of the four arrow directions,
    ''' so OnPredictFocus does nothing until a key handler stores Up or Down.
    ''' </summary>
    Dim _focusMoveValue As Object = New FocusNavigationDirection
    Dim _focusPredicted As Boolean
    Dim _predictedControl As Object

    ''' <summary>
    ''' PredictFocus names the neighbour in the stored direction, and only a result that is a
    ''' Control gets focus; any other result leaves focus where it is.
    ''' </summary>
    Private Sub OnPredictFocus()
        Dim element = TryCast(Keyboard.FocusedElement, UIElement)
        If element IsNot Nothing Then

            Dim predictFocusResult As DependencyObject = Nothing
            If _focusMoveValue = FocusNavigationDirection.Up OrElse _focusMoveValue = FocusNavigationDirection.Down OrElse _focusMoveValue = FocusNavigationDirection.Left OrElse _focusMoveValue = FocusNavigationDirection.Right Then
                predictFocusResult = element.PredictFocus(CType(_focusMoveValue, FocusNavigationDirection))

                Dim control = TryCast(predictFocusResult, System.Windows.Controls.Control)
                If control IsNot Nothing Then
                    _predictedControl = control
                    _predictedControl.focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' PreviewKeyDown runs before the child boxes see the key, so Up and Down move between fields,
    ''' and Handled keeps the key from reaching them; other keys pass through.
    ''' </summary>
    Private Sub ucCurrentOut_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = System.Windows.Input.Key.Up Then
            _focusMoveValue = FocusNavigationDirection.Up
            OnPredictFocus()
            e.Handled = True
        End If

        If e.Key = System.Windows.Input.Key.Down Then
            _focusMoveValue = FocusNavigationDirection.Down
            OnPredictFocus()
            e.Handled = True
        End If
    End Sub

    Private Sub ucCurrentOut_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        txtCurrentMode.minValue = 0
        txtCurrentMode.maxvalue = 2

        ' AndAlso skips IsConnected when no device is set, and ShowScale still runs on whatever
        ' text the mode box already holds.
        If (MR330 IsNot Nothing) AndAlso (MR330.IsConnected = True) Then
            FillValues()
        End If
        ShowScale()
    End Sub
    ''' <summary>
    ''' Mode 1 shows only CScale_1T, mode 2 shows only CScale_2T, and any other text hides both; for
    ''' example, text "2" makes only CScale_2T visible.
    ''' </summary>
    Private Sub ShowScale()
        Select Case txtCurrentMode.Text
            ' Blank text is matched first, so it never reaches the numeric comparisons below.
            Case Is = ""
                CScale_1T.visibility = Windows.Visibility.Hidden 'Not supported
                CScale_2T.visibility = Windows.Visibility.Hidden 'Not supported
            Case Is = 0
                CScale_1T.visibility = Windows.Visibility.Hidden 'Not supported
                CScale_2T.visibility = Windows.Visibility.Hidden 'Not supported
            Case Is = 1
                CScale_1T.visibility = Windows.Visibility.Visible 'typical
                CScale_2T.visibility = Windows.Visibility.Hidden
            Case Is = 2
                CScale_1T.visibility = Windows.Visibility.Hidden
                CScale_2T.visibility = Windows.Visibility.Visible
            Case Else
                CScale_1T.visibility = Windows.Visibility.Hidden 'Not supported
                CScale_2T.visibility = Windows.Visibility.Hidden 'Not supported
        End Select
    End Sub

#Region "Group/Recipe"

    Private Sub FillValues()

        ' When disconnected, all three boxes are blanked, and ShowScale then treats the blank mode
        ' as no mode.
        If MR330.IsConnected = True Then
            txtSetPosition.text = MR330.R209_ResetValue
            txtCurrentMode.Text = MR330.R204_CurrentMode
            txtCurrentScale.Text = MR330.R205_CurrentScale
        Else
            txtSetPosition.text = ""
            txtCurrentMode.Text = ""
            txtCurrentScale.Text = ""
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Changes the mode only on screen and refreshes the scales; nothing is written to the device
    ''' here.
    ''' </summary>
    Private Sub lnkMode0()
        txtCurrentMode.Text = 0
        ShowScale()
    End Sub

    Private Sub lnkMode1()
        txtCurrentMode.Text = 1
        ShowScale()
    End Sub

    Private Sub lnkMode2()
        txtCurrentMode.Text = 2
        ShowScale()
    End Sub

    Private Sub ucCurrentOut_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.GotFocus

        FillValues()

    End Sub

    ''' <summary>
    ''' The register is written before ShowScale runs, so the visible scale panel follows the mode
    ''' just sent.
    ''' </summary>
    Private Sub txtCurrentMode_ReportValue(Value As Integer) Handles txtCurrentMode.ReportValue
        MR330.R204_CurrentMode = Value
        ShowScale()
    End Sub

    Private Sub txtcurrentScale_ReportValue(Value As Integer) Handles txtcurrentScale.ReportValue
        MR330.R205_CurrentScale = Value
    End Sub

    Private Sub txtSetPosition_ReportValue(Value As Integer) Handles txtSetPosition.ReportValue
        ' The box's Text goes to R100, while FillValues fills this box from R209.
        MR330.R100_PositionSet = txtSetPosition.Text
    End Sub


End Class
