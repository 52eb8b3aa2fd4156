' Lets the user view and edit an MR330 device's voltage-output mode, voltage scale and position
' setpoint through three numeric boxes. Values are read from the clsMR330ModBusCommands object
' passed in through SetMR330 when the control loads and whenever it gets focus. Each edited value
' is written back to its register from the boxes' ReportValue events. The mode value decides which
' one of three scale labels is visible. Up and Down arrow keys move focus between the child
' controls.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports BraviLin

Public Class ucVoltOut

    Inherits UserControl

    ''' <summary>
    ''' Set only through SetMR330; the fill and report handlers all read this shared instance.
    ''' </summary>
    Private WithEvents MR330 As clsMR330ModBusCommands
    Private brNormal As Brush
    Private brEdit As Brush
    Private brError As Brush

    ''' <summary>
    ''' Holds the last arrow direction as an Object; only Up and Down are ever assigned by the key
    ''' handler.
    ''' </summary>
    Private _focusMoveValue As Object = FocusNavigationDirection.Next
    Private _focusPredicted As Boolean
    Private _predictedControl As Object


    Private Sub ucVoltOut_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
      txtVoltMode.MinValue = 0
      txtVoltMode.MaxValue = 3
      If Not MR330 Is Nothing AndAlso MR330.IsConnected Then
        FillValues()
      End If
      ShowScale()


    End Sub

    ''' <summary>
    ''' Assign this before the control loads or gets focus, otherwise the boxes stay empty and every
    ''' scale label stays hidden.
    ''' </summary>
    Public WriteOnly Property SetMR330 As clsMR330ModBusCommands
      Set(value As clsMR330ModBusCommands)
        MR330 = value
      End Set
    End Property

	  Private Sub FillValues()
		  If Not MR330 Is Nothing AndAlso MR330.IsConnected Then
			  ' Position is reset to 0 rather than read back, while mode and scale come from
			  ' registers 200 and 201.
			  txtSetPosition.Text = 0
				txtVoltMode.Text = MR330.R200_VoltMode
			  txtVoltScale.Text = MR330.R201_VoltScale
			Else
				' When disconnected, the boxes are cleared, so the following ShowScale hides all
				' three labels.
				txtSetPosition.Text = ""
			  txtVoltMode.Text = ""
			  txtVoltScale.Text = ""
		  End If

	  End Sub

	  Private Sub OnPredictFocus()
			Dim predictor As DependencyObject
			Dim ele As UIElement
			Dim ctl As Control

			predictor = Nothing
			ele = TryCast(Keyboard.FocusedElement, UIElement)
			If Not ele Is Nothing Then
				' You may need to change the logic of predicting next focus element according to your real world scenario.
				If _focusMoveValue = FocusNavigationDirection.Up OrElse _focusMoveValue = FocusNavigationDirection.Down OrElse _focusMoveValue = FocusNavigationDirection.Left OrElse _focusMoveValue = FocusNavigationDirection.Right Then
					' PredictFocus only reports which element would receive focus; focus moves
					' only when that element is a Control.
					predictor = ele.PredictFocus(CType(_focusMoveValue, FocusNavigationDirection))
					ctl = TryCast(predictor, Control)
					If Not ctl Is Nothing Then
						_predictedControl = ctl
						_predictedControl.focus
					End If
				End If
			End If
	  End Sub

	  ''' <summary>
	  ''' PreviewKeyDown runs before the child boxes see the arrow keys, and setting Handled keeps
	  ''' them from processing the key too.
	  ''' </summary>
	  Private Sub ucVoltOut_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles MyBase.PreviewKeyDown
		  If (e.Key = System.Windows.Input.Key.Up) Then
			  _focusMoveValue = FocusNavigationDirection.Up
			  OnPredictFocus()
			  e.Handled = True
		  End If
		  If (e.Key = System.Windows.Input.Key.Down) Then
			  _focusMoveValue = FocusNavigationDirection.Down
			  OnPredictFocus()
			  e.Handled = True
		  End If

	  End Sub

	  Private Sub ShowScale()
		  ' Text "2" matches Case 2 and shows only VScale_2T, while "5" falls to Case Else and
		  ' hides all labels. The empty case is tested first, before the numeric cases convert the
		  ' text.
		  Select Case txtVoltMode.Text
			  Case ""
				  VScale_1T.Visibility = Visibility.Hidden
				  VScale_2T.Visibility = Visibility.Hidden
				  VScale_3T.Visibility = Visibility.Hidden
			  Case 0
				  VScale_1T.Visibility = Visibility.Hidden
				  VScale_2T.Visibility = Visibility.Hidden
				  VScale_3T.Visibility = Visibility.Hidden
				Case 1
					VScale_1T.Visibility = Visibility.Visible
					VScale_2T.Visibility = Visibility.Hidden
					VScale_3T.Visibility = Visibility.Hidden
				Case 2
					VScale_1T.Visibility = Visibility.Hidden
					VScale_2T.Visibility = Visibility.Visible
					VScale_3T.Visibility = Visibility.Hidden
				Case 3
					VScale_1T.Visibility = Visibility.Hidden
					VScale_2T.Visibility = Visibility.Hidden
					VScale_3T.Visibility = Visibility.Visible
				Case Else
					VScale_1T.Visibility = Visibility.Hidden
					VScale_2T.Visibility = Visibility.Hidden
					VScale_3T.Visibility = Visibility.Hidden
			End Select
	  End Sub


	  ''' <summary>
	  ''' These update the box and the labels but do not write register 200 themselves.
	  ''' </summary>
	  Private Sub lnkMode0()
			txtVoltMode.Text = 0
			ShowScale()
	  End Sub

	  Private Sub lnkMode1()
			txtVoltMode.Text = 1
			ShowScale()
	  End Sub

	  Private Sub lnkMode2()
			txtVoltMode.Text = 2
			ShowScale()
	  End Sub

	  Private Sub lnkMode3()
			txtVoltMode.Text = 3
			ShowScale()
	  End Sub

	  Private Sub ucVoltOut_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.GotFocus
		  FillValues()
		  ShowScale()
	  End Sub

	  ''' <summary>
	  ''' Writes the new mode straight to register 200; MR330 must already be set here.
	  ''' </summary>
	  Private Sub txtVoltMode_ReportValue(Value As Integer) Handles txtVoltMode.ReportValue
		  MR330.R200_VoltMode = Value
		  ShowScale()
	  End Sub

	  Private Sub txtVoltScale_ReportValue(Value As Integer) Handles txtVoltScale.ReportValue
		  MR330.R201_VoltScale = Value
		End Sub

	  Private Sub txtSetPosition_ReportValue(Value As Integer) Handles txtSetPosition.ReportValue
			' Sends the box's text, which Visual Basic converts to the property's type.
			MR330.R100_PositionSet = txtSetPosition.Text
		End Sub


End Class
