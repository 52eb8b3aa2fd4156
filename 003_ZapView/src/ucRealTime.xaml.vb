' WPF user control that shows a live chart for a device command object and runs a sensor pairing
' sequence on it. The device object arrives through SetMR330, which also hands it to chartCode.
' Pairing starts from the button, which sets operating mode 1. Each ReadingReady event copies the
' device's calibration task count and queues UI work through the dispatcher. The chart timer's
' Interval doubles as a phase marker: 500 means pairing is in progress, while 6000 or 2000 mean
' pairing has ended and the chart should resume.
Imports System.Threading
Imports System.Windows.Threading

Imports System.Windows.Markup
Public Class ucRealTime
    'RealTime Monitoring User Control

    'Delegates Here
    Public Delegate Sub UIDelegate()

    ''' <summary>
    ''' WithEvents wires MR330_ReadingReady to whichever object SetMR330 assigns.
    ''' </summary>
    Private WithEvents MR330 As BraviLin.clsMR330ModBusCommands
    ''' <summary>
    ''' Written in the reading handler and read by UpdateCalBar on the dispatcher thread; set back
    ''' to 0 once pairing ends either way.
    ''' </summary>
    Private Cal_Task As Integer 'Pairing Task Counter
    Private Cal_On As Boolean 'Pairing Task Flag


#Region "Control Load"

    Private Sub ucRealTime_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        pbPairing.Visibility = Windows.Visibility.Collapsed
        lblPairing.Visibility = Windows.Visibility.Collapsed

        fdOpticsAlign.Visibility = Windows.Visibility.Collapsed
        cbOpticAlign.IsChecked = False

        'Figure out who can access factory tab
        If My.Settings.FactoryAccess Then
            cbOpticAlign.Visibility = Windows.Visibility.Visible
            fdOpticsAlign.Visibility = Windows.Visibility.Visible
        Else
            cbOpticAlign.Visibility = Windows.Visibility.Collapsed
            fdOpticsAlign.Visibility = Windows.Visibility.Collapsed
        End If

        'If connection is live start the chart/DSP
        If (MR330 Is Nothing OrElse Not MR330.IsConnected) = False Then
            pbPairing.Value = -10
            pbPairing.IsIndeterminate = False

            ' Don't start till after on-startup count down
            If chartCode.TaskTimer IsNot Nothing Then

                Delay(300)
                chartCode.TimerStart()

            End If

        End If

    End Sub

#End Region


#Region "Control Properties"

    Public WriteOnly Property SetMR330 As BraviLin.clsMR330ModBusCommands
        Set(value As BraviLin.clsMR330ModBusCommands)

            MR330 = value

            ' A Nothing value clears the local field but leaves chartCode holding whatever device
            ' it was given before.
            If MR330 Is Nothing Then Exit Property


            chartCode.SetMR330 = MR330

        End Set
    End Property

#End Region


#Region "Control Functions"

    ''' <summary>
    ''' Blocks the calling thread (the UI thread when called from handlers), sleeping 1 ms per pass
    ''' until the wall-clock deadline passes.
    ''' </summary>
    Private Sub Delay(ByVal DelayInMs As Integer)
        ' Takes the current time and adds the delay value to it
        Dim futureTime As DateTime = Now.AddMilliseconds(DelayInMs)

        ' Loops until the time has elapsed
        Do While Now < futureTime
            Threading.Thread.Sleep(1)
        Loop

    End Sub

#End Region

#Region "Chart Subroutines"

    Private Sub ucRealTime_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged

        ' The chart is using CPU when inactive again, we pause this when not in use
        If e.OldValue = Windows.Visibility.Visible Then Exit Sub

        chartCode.TimerStop()

    End Sub

#End Region

#Region "Calibration Subs"

    Private Sub btnPairing_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnPairing.Click

        ' With no device there is nothing to pair, and the chart keeps running.
        If MR330 Is Nothing Then Exit Sub
        chartCode.TimerStop()
        ' An interval of 500 stays under the 1000 threshold in MR330_ReadingReady, so readings
        ' taken during pairing do not queue FinishPairing.
        chartCode.TaskTimer.Interval = 500

        If MsgBox("This operation will erase prior sensor calibration data." & vbCrLf & _
                  "While in pairing mode, the sensor must be rotated for approx 1 minute." & vbCrLf & _
                  "Do you want to continue ? ", MsgBoxStyle.YesNo, "Sensor Pairing") = vbYes Then

            MR330.R105_OperatingMode = 1
            pbPairing.Value = 5
            Cal_On = True
            pbPairing.Visibility = Windows.Visibility.Visible
            lblPairing.Visibility = Windows.Visibility.Visible
            cbOpticAlign.IsChecked = False
        Else
            pbPairing.Visibility = Windows.Visibility.Collapsed
            lblPairing.Visibility = Windows.Visibility.Collapsed
            cbOpticAlign.IsChecked = False
        End If

        ' The timer is re-enabled whether or not the user confirms, so a cancelled prompt still
        ' resumes polling.
        chartCode.TimerEnabled = True

    End Sub

    Private Sub UpdateCalBar()

        pbPairing.Value = Cal_Task
        lblPairing.Content = Cal_Task.ToString

        ' Example: a count of 12 shows "12 - Rotate Sensor"; 45 ends pairing with a 6000 interval;
        ' 120 reports failure with a 2000 interval. Counts of 5 or below only show the number.
        If Cal_Task > 5 And Cal_Task < 40 Then
            lblPairing.Content = Cal_Task.ToString + " - Rotate Sensor"
        ElseIf Cal_Task >= 40 And Cal_Task < 100 Then
            lblPairing.Content = "Pairing Complete - Wait for Init"
            chartCode.TimerStop()
            pbPairing.Value = 5
            pbPairing.IsIndeterminate = True
            ' This interval is above 1000, so the next ReadingReady queues FinishPairing, which
            ' restarts the chart.
            chartCode.TaskTimer.Interval = 6000
            chartCode.TaskTimer.Enabled = True
            Cal_Task = 0
        ElseIf Cal_Task >= 100 Then
            lblPairing.Content = "No Pairing - Check Connection"
            chartCode.TimerStop()
            pbPairing.Value = 5
            pbPairing.IsIndeterminate = True
            chartCode.TaskTimer.Interval = 2000
            chartCode.TaskTimer.Enabled = True
            Cal_Task = 0

        End If


    End Sub


#End Region


#Region "Graphing Subs"

    Private Sub FinishPairing()

        chartCode.TimerStart()
        pbPairing.Value = -10
        lblPairing.Content = " - "
        pbPairing.IsIndeterminate = False

        pbPairing.Visibility = Windows.Visibility.Collapsed
        lblPairing.Visibility = Windows.Visibility.Collapsed

    End Sub


    Private Sub MR330_ReadingReady() Handles MR330.ReadingReady

        If chartCode.TaskTimer Is Nothing Then Exit Sub

        Cal_Task = MR330.Act_Cal_Task


        ' An interval above 1000 is set only by UpdateCalBar when pairing ends, so this is the
        ' step that closes the progress display.
        If (chartCode.TaskTimer.Interval > 1000) Then pbPairing.Dispatcher.BeginInvoke(New UIDelegate(AddressOf FinishPairing))

        ' The bar is updated only after pairing has been confirmed in btnPairing_Click.
        If (Cal_On = False) Then Exit Sub

        pbPairing.Dispatcher.BeginInvoke(New UIDelegate(AddressOf UpdateCalBar))

    End Sub

#End Region


    Private Sub cbOpticAlign_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cbOpticAlign.Click

        ' The chart is paused and given time to settle before the operating mode is written, then
        ' restarted afterwards.
        chartCode.TimerStop()
        Delay(200)

        If MR330 Is Nothing Then Exit Sub

        ' Checked sets operating mode 2 along with a pulse-width register value; unchecked returns
        ' the device to mode 0.
        If cbOpticAlign.IsChecked = True Then
            MR330.R105_OperatingMode = "2"
            MR330.R339_Optical_Pulsewidth = "21"
        Else
            MR330.R105_OperatingMode = "0"
        End If
        Delay(50)
        chartCode.TimerStart()

    End Sub

End Class
