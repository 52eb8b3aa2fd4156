' Converts raw counts given to SetVoltage into a voltage shown in txtVolt. The result is 0 to 10
' in modes 1 and 2 and -10 to 10 in mode 3. Mode, scale, turn count and resolution come as events
' from the MR430 object set through SetMR330. Each handler stores its value and reruns
' PrepareVoltageConstant, so VoltConstant and WrapPoint track the latest settings. Readings are
' converted only while enabled, and SetState both sets that flag and recolours the labels.
Imports System.Windows.Media
Imports System.Windows

Imports BraviLin

Partial Public Class ucVoltMeter

    Dim VolColorForGroundEnabled As Brush
    Dim VolColorForGroundDisabled As Brush

    Private WithEvents MR430 As clsMR430ModBusCommands
    Dim VoltageScale As Integer
    Dim Voltagemode As Integer
    Dim VoltReading As Single
    Dim VoltConstant As Single
    Dim Resolution As Integer = 8192 ' assume high resolution
    Dim WrapPoint As Integer
    Dim MaxTurns As Integer
    Dim OkToClose As Boolean

    Dim iEnabled As Boolean

    Private Sub VoltMeter_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        iEnabled = False
        SetState(iEnabled)

    End Sub

    WriteOnly Property SetMR330 As clsMR430ModBusCommands
        Set(value As clsMR430ModBusCommands)
            MR430 = value
        End Set
    End Property

    ''' <summary>
    ''' Ignored while disabled, so readings appear only after Enabled or SetState(True).
    ''' </summary>
    WriteOnly Property SetVoltage As Integer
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
    ''' Brushes come from resources; disabling also blanks the reading to "-.-".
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
            txtVolt.Content = "-.-"
        End If

        txtVolt.Foreground = TextColor
        lblV.Foreground = MarkingColor
        lblScale.Foreground = MarkingColor
        lblMode.Foreground = MarkingColor

    End Sub

    Private Sub CalculateOutput(Value As Integer)
        ' change value to Voltage based on the mode, number of turns, 
        ' and scale that shat been set.

        ' MODE does matter in this control. So lets get to work.
        If Voltagemode = 0 Then
            ' Mode 0 we just disable the meter.
            VoltReading = 0
            ' Clears iEnabled, so later SetVoltage values are dropped until the meter is
            ' re-enabled; the display is then overwritten with 0.00 below.
            SetState(False)

        ElseIf Voltagemode = 1 Then
            'Second scale portion RESOLUTION.
            VoltReading = VoltConstant * (Value Mod Resolution)

            ' Value Mod Resolution keeps the sign of Value, so negative counts land here and read
            ' 0. Example: Resolution 8192 and scale 4096 turn Value 9000 into 808 * 0.00244 =
            ' 1.97.
            If VoltReading < 0 Then
                VoltReading = 0
            End If

            ' Readings up to 10.002 pass unchanged; above that they are pinned to 10.
            If VoltReading > 10.002 Then
                VoltReading = 10
            End If

        ElseIf Voltagemode = 2 Then
            VoltReading = VoltConstant * Value

            ' Values past either end are pinned according to Value's side of WrapPoint. With 2
            ' turns, 8192 counts and scale 4096, WrapPoint is 18432: Value 20000 reads 0 and Value
            ' 5000 reads 10.
            If VoltReading < 0 And Value > WrapPoint Then
                VoltReading = 0
            End If

            If VoltReading < 0 And Value < WrapPoint Then
                VoltReading = 10
            End If

            If VoltReading > 10 And Value < WrapPoint Then
                VoltReading = 10
            End If

            If VoltReading > 10 And Value > WrapPoint Then
                VoltReading = 0
            End If

        ElseIf Voltagemode = 3 Then
            ' Offsets by -10 so the scale spans -10 to 10. At scale 4096, Value 4096 reads 0.00
            ' and Value 8192 reads 10.00.
            VoltReading = VoltConstant * Value - 10
            ' With WrapPoint 20480, Value 12000 scales to 19.3 and is held at 10, while Value
            ' 25000 scales to 51 and flips to -10.
            If VoltReading < -10 And Value > WrapPoint Then
                VoltReading = -10
            End If

            If VoltReading < -10 And Value < WrapPoint Then
                VoltReading = 10
            End If

            If VoltReading > 10 And Value < WrapPoint Then
                VoltReading = 10
            End If

            If VoltReading > 10 And Value > WrapPoint Then
                VoltReading = -10
            End If
        Else
            VoltReading = 0

        End If

        ' Display Value
        txtVolt.Content = VoltReading.ToString("0.00")
    End Sub

    Private Sub PrepareVoltageConstant()

        Dim TotalCount As Integer

        ' 2 to the number of turns times counts per turn; the clamp in MR430_MaxTurnsChanged
        ' limits the exponent to 0 to 12.
        TotalCount = (2 ^ MaxTurns) * Resolution

        If Voltagemode = 0 Then
            VoltConstant = 0
        ElseIf Voltagemode = 1 Then
            VoltConstant = 10 / VoltageScale
            ' Midpoint of the counts above the scale: (32768 - 4096) / 2 + 4096 = 18432. This is
            ' computed in mode 1, but only modes 2 and 3 read WrapPoint.
            WrapPoint = ((TotalCount - VoltageScale) / 2) + VoltageScale
        ElseIf Voltagemode = 2 Then
            VoltConstant = 10 / VoltageScale
            WrapPoint = ((TotalCount - VoltageScale) / 2) + VoltageScale
        ElseIf Voltagemode = 3 Then
            VoltConstant = 10 / VoltageScale
            ' Mode 3 uses half of all counts plus the scale: 32768 / 2 + 4096 = 20480.
            WrapPoint = (TotalCount / 2) + VoltageScale
        Else
            VoltConstant = 0
        End If

    End Sub

    Private Sub MR430_MaxTurnsChanged(Turns As Integer) Handles MR430.MaxTurnsChanged
        ' Clamps the turn count to 0 to 12 before it becomes the exponent in TotalCount.
        If Turns > 12 Then
            Turns = 12
        End If

        If Turns < 0 Then
            Turns = 0
        End If

        MaxTurns = Turns
        PrepareVoltageConstant()

    End Sub

    Private Sub MR430_VoltageModeChanged(Mode As Integer) Handles MR430.VoltageModeChanged

        Voltagemode = Mode
        PrepareVoltageConstant()
        lblMode.Content = "Mode: " + Voltagemode.ToString

    End Sub

    Private Sub MR430_VoltageScaleChanged(Scale As Integer) Handles MR430.VoltageScaleChanged

        VoltageScale = Scale
        PrepareVoltageConstant()
        lblScale.Content = "Scale: " + VoltageScale.ToString

    End Sub

    Private Sub MR430_ResolutionChanged(CountResolution As Integer) Handles MR430.ResolutionChanged
        ' 13 selects 8192, which is 2 ^ 13; any other reported value selects 13950.
        If CountResolution = 13 Then
            Resolution = 8192
        Else
            Resolution = 13950
        End If

        PrepareVoltageConstant()
    End Sub

End Class
