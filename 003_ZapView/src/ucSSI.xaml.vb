' Shows and edits a connected MR330 device's SSI baud rate in one text box. The value is read from
' the device when a device is assigned, when the control loads, and when it gains focus; edits
' reported by the text box are written back. Up and Down arrow keys move keyboard focus to the
' neighbouring control. Link handlers either raise ShowTerminators or open a help PDF found under
' the base path.
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Controls
Imports BraviLin

Partial Public Class ucSSI
    Inherits UserControl
    ''' <summary>
    ''' Shared by FillValues and the ReportValue handler; it stays Nothing until SetMR330 assigns
    ''' it.
    ''' </summary>
    Private MR330 As clsMR330ModBusCommands
    Private BasePath As String
#Region "Events"

    Public Delegate Sub ShowTerminatorsEventHandler(Visible As Boolean)
    Public Event ShowTerminators As ShowTerminatorsEventHandler
#End Region
    Private Sub ucSSI_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        If MR330 IsNot Nothing AndAlso MR330.IsConnected Then
            FillValues()
        End If

    End Sub
    Public WriteOnly Property SetBasePath As String
        Set(value As String)
            BasePath = value
        End Set


    End Property
#Region "Link Buttons"
    Private Sub lnkResistor()
        RaiseEvent ShowTerminators(True)
    End Sub
    Private Sub lnkSSISimulator()
        Try
            Dim MyForm As New frmAdobeRdr()
            ' No separator is added, so BasePath needs a trailing backslash: "C:\App\" gives
            ' "C:\App\Documents\SSI_Display_Help.pdf".
            Dim PathName As String = BasePath & "Documents\SSI_Display_Help.pdf"
            MyForm.SetPathName = PathName
            MyForm.Show()
        Catch ex As Exception
        End Try
    End Sub

#End Region
    'these settings are unique to this module
    Public WriteOnly Property SetMR330 As clsMR330ModBusCommands
        Set(value As clsMR330ModBusCommands)
            MR330 = value
            If MR330 IsNot Nothing AndAlso MR330.IsConnected Then
                FillValues()
            End If
        End Set
    End Property

#Region "Focus Items"
    Private _focusMoveValue = New FocusNavigationDirection
    Private _focusPredicted As Boolean
    Private _predictedControl As Object
    Private Sub OnPredictFocus()
        Dim element As UIElement = TryCast(Keyboard.FocusedElement, UIElement)

        If element IsNot Nothing Then
            Dim predict As DependencyObject = Nothing

            If (_focusMoveValue = FocusNavigationDirection.Up OrElse _focusMoveValue = FocusNavigationDirection.Down) OrElse _
                 (_focusMoveValue = FocusNavigationDirection.Left OrElse _focusMoveValue = FocusNavigationDirection.Right) Then

                ' PredictFocus only reports the element that would get focus in that direction;
                ' focus moves only if that element is a Control.
                predict = element.PredictFocus(_focusMoveValue)
                Dim predictedControl = TryCast(predict, Control)

                If predictedControl IsNot Nothing Then
                    _predictedControl = predictedControl

                    _predictedControl.focus()
                End If
            End If

        End If
    End Sub

    Private Sub ucSSI_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Up Then
            _focusMoveValue = FocusNavigationDirection.Up
            OnPredictFocus()
            ' Marking the key handled keeps the focused child, such as a text box, from also
            ' acting on the arrow.
            e.Handled = True
        End If

        If e.Key = Key.Down Then
            _focusMoveValue = FocusNavigationDirection.Down
            OnPredictFocus()
            e.Handled = True
        End If


    End Sub

    Private Sub ucSSI_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.GotFocus
        FillValues()
    End Sub

#End Region

    Private Sub FillValues()
        Me.BeginInit()
        If MR330 IsNot Nothing AndAlso MR330.IsConnected Then
            txtSSIBaud.Text = MR330.R138_SSIBaudRate

        Else
            ' Clearing the box while disconnected keeps a stale baud rate from being shown.
            txtSSIBaud.Text = ""

        End If
        Me.EndInit()
    End Sub

    Private Sub txtSSIBaud_ReportValue(Value As Integer) Handles txtSSIBaud.ReportValue
        ' The text box text is written instead of Value, and this line needs MR330 to be assigned
        ' already.
        MR330.R138_SSIBaudRate = txtSSIBaud.Text

    End Sub

End Class
