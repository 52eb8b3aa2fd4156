Imports System.Windows

''' <summary>
''' The voltage output's twin of CurentMeter: shows the voltage the MR330 puts out for a count,
''' computed as ucVoltMeter computes it from the voltage mode, scale, turns and resolution.
''' </summary>
Class VoltMeter
    ''' <summary>
    ''' Until the four event handlers below have run, the scale, mode and turns stay 0 and
    ''' Resolution stays 8192. With mode 0 every count shows 0.00.
    ''' </summary>
    WithEvents MR330 As BraviLin.clsMR330ModBusCommands
    Private VoltageScale As Integer
    Private Voltagemode As Integer
    Private VoltReading As Single
    Private VoltConstant As Single
    Private WrapPoint As Integer
    Private MaxTurns As Integer
    Private Resolution As Integer = 8192
    ''' <summary>
    ''' Closing only hides the window until ShutDown sets this, so the same window and its state can
    ''' be shown again.
    ''' </summary>
    Private OkToClose As Boolean

    Private Sub VoltMeter_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The window is hidden before the check, so a user's close hides it while the cancel keeps
        ' it alive.
        Me.Visibility = Windows.Visibility.Hidden
        If OkToClose = False Then e.Cancel = True
    End Sub
    Private Sub VoltMeter_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txtVolt.Foreground = TryFindResource("LCDFontGreen")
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
    Public WriteOnly Property SetVoltage As Integer
        Set(value As Integer)
            CalculateOutput(value)
        End Set
    End Property

    ''' <summary>
    ''' The constants must already be prepared. With scale 1000 (constant 0.01), the modes work out
    ''' as follows. In mode 1, count 8500 with Resolution 8192 uses 8500 mod 8192 = 308 and shows
    ''' 3.08, and a negative count shows 0. In mode 2, 500 shows 5.00. In mode 3, 1500 shows 0.01 ×
    ''' 1500 − 10 = 5.00.
    ''' </summary>
    Private Sub CalculateOutput(ByVal Value As Integer)
        Select Case Voltagemode
            Case 1
                VoltReading = Math.Max(0, VoltConstant * (Value Mod Resolution))
                If VoltReading > 10.002 Then VoltReading = 10
            Case 2
                VoltReading = Clamp(VoltConstant * Value, 0, 10, Value)
            Case 3
                VoltReading = Clamp(VoltConstant * Value - 10, -10, 10, Value)
            Case Else
                VoltReading = 0
        End Select
        txtVolt.Text = VoltReading.ToString("0.00")
    End Sub

    ''' <summary>Outside Low..High, counts below WrapPoint show High and counts above it Low.</summary>
    Private Function Clamp(ByVal Reading As Single, ByVal Low As Single, ByVal High As Single, ByVal Value As Integer) As Single
        ' With mode 2, 0 turns, resolution 8192 and scale 1000, WrapPoint is 4596. Count 2000
        ' gives 20 V, which is below the wrap point and shows 10. Count 8000 gives 80 V, which is
        ' above it and shows 0. A count equal to WrapPoint keeps its raw reading.
        If (Reading < Low OrElse Reading > High) AndAlso Value < WrapPoint Then Return High
        If (Reading < Low OrElse Reading > High) AndAlso Value > WrapPoint Then Return Low
        Return Reading
    End Function

    Private Sub PrepareVoltageConstant()
        ' 2^MaxTurns is a Double, so the product is rounded to Integer. With MaxTurns capped at
        ' 12, the largest total is 4096 × 13950 = 57,139,200.
        Dim TotalCount As Integer = (2 ^ MaxTurns) * Resolution
        ' Integer operands divide as Double here, so a scale of 0 gives an infinite constant
        ' rather than an exception.
        If Voltagemode >= 1 AndAlso Voltagemode <= 3 Then VoltConstant = 10 / VoltageScale Else VoltConstant = 0
        If Voltagemode = 3 Then
            ' Mode 3 centres the wrap on half the total plus the scale: 8192 counts at scale 1000
            ' give 5096. Modes 1 and 2 put it halfway through the counts above the scale: (8192 −
            ' 1000) / 2 + 1000 = 4596.
            WrapPoint = (TotalCount / 2) + VoltageScale
        Else
            WrapPoint = ((TotalCount - VoltageScale) / 2) + VoltageScale
        End If
    End Sub

    Private Sub MR330_MaxTurnsChanged(Turns As Integer) Handles MR330.MaxTurnsChanged
        ' Turns are clamped to 0..12 so that 2^MaxTurns × Resolution stays within Integer. None of
        ' these handlers redraws the reading; the new constants show from the next SetVoltage.
        MaxTurns = Math.Min(12, Math.Max(0, Turns))
        PrepareVoltageConstant()
    End Sub
    Private Sub MR330_VoltageModeChanged(Mode As Integer) Handles MR330.VoltageModeChanged
        Voltagemode = Mode
        PrepareVoltageConstant()
        lblMode.Content = "Mode: " & Voltagemode.ToString
    End Sub
    Private Sub MR330_VoltageScaleChanged(Scale As Integer) Handles MR330.VoltageScaleChanged
        VoltageScale = Scale
        PrepareVoltageConstant()
        lblScale.Content = "Scale: " & VoltageScale.ToString
    End Sub
    Private Sub MR330_ResolutionChanged(CountResolution As Integer) Handles MR330.ResolutionChanged
        ' Any value other than 13 selects 13950 counts per turn.
        If CountResolution = 13 Then Resolution = 8192 Else Resolution = 13950
        PrepareVoltageConstant()
    End Sub
End Class
