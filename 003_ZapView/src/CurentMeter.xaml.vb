' Displays a current value computed from a count pushed in through SetCurrent, using the mode,
' scale, turn count and resolution that arrive as events from the MR330 object. Each event handler
' stores its value and calls PrepareCurrentConstant to refresh the slope and wrap point, which
' CalculateOutput then uses, so those events must have arrived before counts give meaningful
' output. In modes 1 and 2 the reading is held within 0 to 16 and shifted up by 4, giving 4.00 to
' 20.00. Closing the window only hides it until ShutDown allows the real close.
Imports System.Windows.Media.Animation
Imports System.Windows.Markup
Imports System.ComponentModel
Imports System.Windows

Class CurentMeter
    Private IColorForGround As System.Windows.Media.Brush = System.Windows.Media.Brushes.Gray
    WithEvents MR330 As BraviLin.clsMR330ModBusCommands
    Private CurrentScale As Integer
    Private Currentmode As Integer
    Private CurrentReading As Single
    Private CurrentConstant As Single
    Private WrapPoint As Integer
    Private MaxTurns As Integer
    Private Resolution As Integer = 8192
    Private OkToClose As Boolean

    ''' <summary>
    ''' Hiding first and then cancelling keeps the window object alive for reuse; only after
    ''' ShutDown sets OkToClose does the close go through.
    ''' </summary>
    Private Sub CurentMeter_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Me.Visibility = Windows.Visibility.Hidden
        If OkToClose = False Then
            e.Cancel = True
        End If
    End Sub
    Private Sub CurrentMeter_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        IColorForGround = TryFindResource("LCDFontGreen")
        txtCurrent.Foreground = IColorForGround
    End Sub
    Public Sub ShutDown()
        OkToClose = True
        Me.Close()
    End Sub
    Public WriteOnly Property SetMR330 As BraviLin.clsMR330ModBusCommands
        Set(value As BraviLin.clsMR330ModBusCommands)
            MR330 = value
        End Set
    End Property


    Public WriteOnly Property SetCurrent As Integer
        Set(value As Integer)
            CalculateOutput(value)
        End Set
    End Property
    ''' <summary>
    ''' Example in mode 1 with Resolution 8192 and CurrentScale 4096: the constant is 16/4096, a
    ''' Value of 10000 wraps to 1808, giving 7.0625, which is shown as 11.06 after the offset.
    ''' </summary>
    Private Sub CalculateOutput(ByVal Value As Integer)
        If Currentmode = 0 Then                         '0 Mode
            CurrentReading = -3.71 + Rnd() / 60         'set to constant value 
        ElseIf Currentmode = 1 Then                     'Periodic Mode
            CurrentReading = CurrentConstant * (Value Mod Resolution)

            If CurrentReading < 0 Then CurrentReading = 0
            If CurrentReading > 16 Then CurrentReading = 16
        ElseIf Currentmode = 2 Then                     'Non-Periodic
            CurrentReading = CurrentConstant * Value

            '16 will be the cutoff value for each flow zone
            If CurrentReading < 0 And Value > WrapPoint Then CurrentReading = 0
            If CurrentReading < 0 And Value < WrapPoint Then CurrentReading = 16
            If CurrentReading > 16 And Value < WrapPoint Then CurrentReading = 16
            If CurrentReading > 16 And Value > WrapPoint Then CurrentReading = 0
        Else
            CurrentReading = -4
        End If

        ' The offset maps 0..16 to 4..20; mode 0 lands near 0.29 to 0.31, and unknown modes land
        ' at 0.00.
        CurrentReading += 4
        txtCurrent.Text = CurrentReading.ToString("0.00")     'Write the output value
    End Sub

    Private Sub PrepareCurrentConstant()
        ' Example: MaxTurns 12 and Resolution 8192 give 4096 * 8192 = 33554432 counts in total.
        Dim MaxCount As Integer = (2 ^ MaxTurns) * Resolution
        If Currentmode = 0 Then                         '0 Mode
            CurrentConstant = 0
        ElseIf Currentmode = 1 Then                     'Periodic Mode
            CurrentConstant = 16 / (CurrentScale)
            ' Example: with that total and CurrentScale 1000000, WrapPoint = 32554432 / 2 +
            ' 1000000 = 17277216.
            WrapPoint = (MaxCount - CurrentScale) / 2 + CurrentScale   'wrap point is midway through out of range
        ElseIf Currentmode = 2 Then                     'Non-Periodic
            CurrentConstant = 16 / (CurrentScale)
            WrapPoint = (MaxCount - CurrentScale) / 2 + CurrentScale  'wrap point is midway through out of range
        Else
            CurrentConstant = 0
        End If
    End Sub

    ''' <summary>
    ''' Each handler recomputes after storing its value, so the constant always reflects the latest
    ''' mode, scale, turns and resolution, whatever order they arrive in.
    ''' </summary>
    Private Sub MR330_MaxTurnsChanged(Turns As Integer) Handles MR330.MaxTurnsChanged
        MaxTurns = Turns
        PrepareCurrentConstant()
    End Sub
    Private Sub MR330_CurrentModeChanged(Mode As Integer) Handles MR330.CurrentModeChanged
        Currentmode = Mode
        PrepareCurrentConstant()
        lblMode.Content = "Mode: " & Currentmode.ToString
    End Sub
    Private Sub MR330_CurrentScaleChanged(Scale As Integer) Handles MR330.CurrentScaleChanged
        CurrentScale = Scale
        PrepareCurrentConstant()
        lblScale.Content = "Scale: " & CurrentScale.ToString
    End Sub
    Private Sub MR330_ResolutionChanged(CountResolution As Integer) Handles MR330.ResolutionChanged
        ' A value of 13 selects 8192 counts per turn (2^13); any other value selects 13950.
        If CountResolution = 13 Then
            Resolution = 8192
        Else
            Resolution = 13950
        End If
        PrepareCurrentConstant()
    End Sub
End Class
