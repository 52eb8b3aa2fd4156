' Turns raw counts pushed through SetCurrent into a 4 to 20 reading shown in txtcurrent. The
' conversion uses mode, scale, turn count and resolution, which arrive as events from the MR430
' object passed in through SetMR330. Each of those handlers stores its value and reruns
' PrepareCurrentConstant, so the constant and WrapPoint follow the latest settings in whatever
' order the events come. Counts are only converted while the meter is enabled.
Imports System.Windows.Media
Imports BraviLin

Partial Public Class ucCurentMeter

    Dim IColorEnabled As Brush
    Dim IColorDisabled As Brush

    Private WithEvents MR430 As clsMR430ModBusCommands
    Dim iEnabled As Boolean
    Dim CurrentScale As Integer
    Dim Currentmode As Integer
    Dim CurrentReading As Single
    Dim CurrentConstant As Single
    Dim WrapPoint As Integer
    Dim MaxTurns As Integer
    ''' <summary>
    ''' Counts per turn, switched between 8192 and 13950 by the ResolutionChanged handler; it is the
    ''' modulus in mode 1 and a factor of TotalCount.
    ''' </summary>
    Dim Resolution As Integer = 8192 ' assume high resolution
    Dim OkToClose As Boolean

    Private Sub CurrentMeter_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        iEnabled = False
        SetState(iEnabled)

    End Sub
    WriteOnly Property SetMR330 As clsMR430ModBusCommands
        Set(value As clsMR430ModBusCommands)
            MR430 = value
        End Set
    End Property
    ''' <summary>
    ''' Values that arrive while the meter is disabled are dropped, so nothing is shown until
    ''' Enabled is set or SetState(True) is called.
    ''' </summary>
    WriteOnly Property SetCurrent As Integer
        Set(value As Integer)
            If iEnabled Then
                CalculateOutput(value)
            End If
        End Set
    End Property

    Public Property Enabled As Boolean
        Get
            Return iEnabled
        End Get
        Set(value As Boolean)
            iEnabled = value
            SetState(iEnabled)
        End Set
    End Property

    ''' <summary>
    ''' Also sets iEnabled, so calling it directly has the same effect as the Enabled property;
    ''' disabling also replaces the reading with "-.-".
    ''' </summary>
    Public Sub SetState(Enbl As Boolean)

        Dim TextColor As Brush
        Dim MarkingColor As Brush

        If Enbl Then
            iEnabled = True
            TextColor = Me.TryFindResource("LCDFontGreen")
            MarkingColor = Me.TryFindResource("ScaleOnMeter")
        Else
            iEnabled = False
            TextColor = Me.TryFindResource("LCDFontOff")
            MarkingColor = Me.TryFindResource("LCDFontOff")
            txtcurrent.Content = "-.-"
        End If

        txtcurrent.Foreground = TextColor
        lblV.Foreground = MarkingColor
        lblScale.Foreground = MarkingColor
        lblMode.Foreground = MarkingColor

    End Sub

    Private Sub CalculateOutput(Value As Integer)
        ' change value to current based on the mode, number of turns, 
        ' and scale that shat been set.

        ' MODE does matter in this control. So lets get to work.
        If Currentmode = 0 Then
            ' Mode 0 we just disable the meter.
            CurrentReading = -3.71 + (Rnd() / 60)
            ' This clears iEnabled, so later SetCurrent values are ignored until the meter is
            ' enabled again; the lines after the If still add 4 and write this value.
            SetState(False)

        ElseIf Currentmode = 1 Then
            ' Only the position within one turn counts. With Resolution 8192 and scale 4096, Value
            ' 10000 gives 1808 * 0.00390625 = 7.06, shown as 11.06; a negative Value leaves a
            ' negative remainder and is clamped to 0.
            CurrentReading = CurrentConstant * (Value Mod Resolution)

            If CurrentReading < 0 Then
                CurrentReading = 0
            End If

            If CurrentReading > 16 Then
                CurrentReading = 16
            End If

        ElseIf Currentmode = 2 Then
            CurrentReading = CurrentConstant * Value

            ' Out-of-range readings are pinned to the end on Value's side of WrapPoint. With
            ' WrapPoint 18432 and scale 4096, Value 20000 scales to 78.1 and becomes 0 (shown
            ' 4.00), while Value 5000 scales to 19.5 and becomes 16 (shown 20.00).
            If CurrentReading < 0 And Value > WrapPoint Then
                CurrentReading = 0
            End If

            If CurrentReading < 0 And Value < WrapPoint Then
                CurrentReading = 16
            End If

            If CurrentReading > 16 And Value < WrapPoint Then
                CurrentReading = 16
            End If

            If CurrentReading > 16 And Value > WrapPoint Then
                CurrentReading = 0
            End If

        Else
            CurrentReading = -4

        End If

        ' Shifts the 0 to 16 span onto 4 to 20, so an unknown mode shows 0.00.
        CurrentReading = CurrentReading + 4

        ' Display Value
        txtcurrent.Content = CurrentReading.ToString("0.00")
    End Sub

    Private Sub PrepareCurrentConstant()
        ' Constant for this meter is 16 volts/CurrentScale or 4 to 20ma / current scale

        Dim TotalCount As Integer

        ' 2 ^ MaxTurns is a Double, and the product is converted back to Integer; 2 turns at 8192
        ' give 32768.
        TotalCount = (2 ^ MaxTurns) * Resolution

        If Currentmode = 0 Then
            CurrentConstant = 0
        ElseIf Currentmode = 1 Then
            CurrentConstant = 16 / CurrentScale
            ' Halfway through the counts above the scale: (32768 - 4096) / 2 + 4096 = 18432. Only
            ' mode 2 reads it.
            WrapPoint = ((TotalCount - CurrentScale) / 2) + CurrentScale
        ElseIf Currentmode = 2 Then
            CurrentConstant = 16 / CurrentScale
            WrapPoint = ((TotalCount - CurrentScale) / 2) + CurrentScale
        Else
            CurrentConstant = 0
        End If

    End Sub

    Private Sub MR430_MaxTurnsChanged(Turns As Integer) Handles MR430.MaxTurnsChanged

        MaxTurns = Turns
        PrepareCurrentConstant()

    End Sub

    Private Sub MR430_CurrentModeChanged(Mode As Integer) Handles MR430.CurrentModeChanged

        Currentmode = Mode
        PrepareCurrentConstant()
        lblMode.Content = "Mode: " + Currentmode.ToString

    End Sub

    Private Sub MR430_CurrentScaleChanged(Scale As Integer) Handles MR430.CurrentScaleChanged

        CurrentScale = Scale
        PrepareCurrentConstant()
        lblScale.Content = "Scale: " + CurrentScale.ToString

    End Sub

    Private Sub MR430_ResolutionChanged(CountResolution As Integer) Handles MR430.ResolutionChanged
        ' A reported 13 selects 8192, which is 2 ^ 13; any other value selects 13950.
        If CountResolution = 13 Then
            Resolution = 8192 ' assume high resolution
        Else
            Resolution = 13950
        End If

        PrepareCurrentConstant()
    End Sub

End Class
