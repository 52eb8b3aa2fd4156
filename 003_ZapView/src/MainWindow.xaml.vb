' Runs the main window of a monitor for an MR330 unit reached over a serial port. It opens the
' port from saved settings, polls position, status and level on a timer, and paints them on this
' window and on the gauge, meter and SSI display windows. The System.Timers timers fire on pool
' threads, so each tick only queues work on the UI dispatcher: getPosition starts a read, and
' ShowPosition paints the latest values. The MR330 object is shared by reference with the tab
' controls, meters and SSI display, and EstablishCommunication replaces it and hands the new one
' out again. Parameter changes set a flag that drives the save buttons and the prompt on close,
' and closing writes the port settings back before the unit is released.
Imports BraviLin
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.Timers

Public Class MainWindow
    Inherits System.Windows.Window

#Region "Class Attributes"
    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses below follow whatever object is assigned here,
    ''' including the one EstablishCommunication takes back from the serial setup dialog.
    ''' </summary>
    Private WithEvents MR330 As clsMR330ModBusCommands
    ''' <summary>
    ''' Poll timer. It runs at ReadInterval normally, and some screens set a longer first interval
    ''' that the next tick cuts back to 180 ms.
    ''' </summary>
    Private WithEvents Tasktimer As Timer
    Private WithEvents wGauge As New AngleGauge
    Private WithEvents VoltMeter As New VoltMeter
    Private WithEvents CurrentMeter As New CurentMeter
    Private WithEvents SSIDisplay As New SSIDisplay
    ''' <summary>
    ''' Stays False until InitUserControls has run; until then the Save and Don't Save clicks do
    ''' nothing.
    ''' </summary>
    Dim SaveButtonEnable As Boolean
    ''' <summary>
    ''' Not Nothing only while the serial setup dialog is open, and Tasktimer_Elapsed skips polling
    ''' during that time.
    ''' </summary>
    Private SerialSetup As frmSerialPort
    Private FactoryAccess As frmFactoryAccess
    ''' <summary>
    ''' Brushes for the position display when connected, loaded from window resources; gray is used
    ''' instead while disconnected.
    ''' </summary>
    Private PosColorForGround As Brush
    Private PosColorBackGround As Brush
    Private BasePath As String
    Private ReadInterval As Integer
    ''' <summary>
    ''' True once the unit reports a parameter change while connected; it is cleared by saving, by a
    ''' new connection or by port setup.
    ''' </summary>
    Private MadeChanges As Boolean
    Private delTabChanged As SelectionChangedEventHandler
    ''' <summary>
    ''' One-shot timer that checks the connection shortly after startup and opens serial setup if
    ''' the unit is not reachable.
    ''' </summary>
    Private WithEvents StartUpTimer As Timer
    Public FactoryView As Boolean
    ''' <summary>
    ''' Time of the latest poll tick.
    ''' </summary>
    Private TaskTime As Date = Nothing

    ''' <summary>
    ''' Parameterless delegate used to marshal calls from timer threads onto the window's
    ''' dispatcher.
    ''' </summary>
    Delegate Sub UIDelegate()


#End Region

    ''' <summary>
    ''' Gives the SSI display its parent at initialization, before Loaded runs and before any
    ''' connection exists.
    ''' </summary>
    Private Sub frmZapViewInitialized(ByVal sender As Object, _
                                      ByVal e As EventArgs) _
                                      Handles Me.Initialized
        SSIDisplay.MyParent = Me
    End Sub
    ''' <summary>
    ''' Builds the startup state. It loads paths and port settings, tries to open the port, and
    ''' enables polling and the report menus only if the port is open and the unit answers as ready.
    ''' Without a connection the window is forced visible even when the SSI display is set to stay
    ''' on top, so the user is never left with no window. The tab handler is attached only after the
    ''' user controls have been given the MR330 object.
    ''' </summary>
    Private Sub frmZapView_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' With the SSI display set on top, the main window starts hidden and the SSI display
        ' becomes the visible window once connected.
        If My.Settings.SSIOnTop = True Then
            Me.Visibility = System.Windows.Visibility.Hidden
        Else
            Me.Visibility = System.Windows.Visibility.Visible
        End If

        GetBasePath()
        ' The poll interval is in milliseconds.
        ReadInterval = 180
        VoltMeter.Visibility = System.Windows.Visibility.Hidden
        CurrentMeter.Visibility = System.Windows.Visibility.Hidden
        btnSaveEEPROM.Visibility = System.Windows.Visibility.Hidden
        btnNoSave.Visibility = System.Windows.Visibility.Hidden
        lblTest.Content = ("starting...")
        ShowArrowOnZeroPoint(False)
        PosColorForGround = CType(Me.TryFindResource("LCDFontGreen"), Brush)
        PosColorBackGround = CType(Me.TryFindResource("backCDON"), Brush)
        txtPosition.Background = PosColorBackGround
        txtPosition.Foreground = Brushes.Gray
        lblSignal.Foreground = Brushes.Gray
        lblStatus.Foreground = Brushes.Gray

        lblTest.Content = ("starting...")
        ' Must exist before OpenSerialPort, which writes the port settings into it.
        MR330 = New clsMR330ModBusCommands
        OpenSerialPort()

        Tasktimer = New Timer(ReadInterval)
        ' Created stopped; only a working connection below starts polling.
        Tasktimer.Enabled = False

        If (MR330.ComPortOpen = True) AndAlso MR330.IsUnitReady = True Then
            imgLEDPWR.Visibility = Windows.Visibility.Visible
            txtPosition.Foreground = PosColorForGround
            MR330.EventReport = True
            lblTest.Content = ("serial connected ...")
            Tasktimer.Enabled = True
            mnuDiagReport.IsEnabled = True
            mnuSavePar.IsEnabled = True
            mnuLoadPar.IsEnabled = True
            SSIDisplay.MR330 = MR330
            If My.Settings.SSIOnTop = True Then
                SSIDisplay.Visible = True
            End If

        Else
            ' Loading parameters stays enabled without a connection, while saving and the report
            ' need the unit.
            mnuLoadPar.IsEnabled = True
            mnuSavePar.IsEnabled = False
            mnuDiagReport.IsEnabled = False
            lblTest.Content = ("serial not connected ...")
            Me.Visibility = System.Windows.Visibility.Visible

        End If

        InitUserControls()
        btnSaveEEPROM.Visibility = System.Windows.Visibility.Hidden
        btnNoSave.Visibility = System.Windows.Visibility.Hidden
        ' SetMenuSaveReminder flips the Tag, so the inverse of the setting is put here first.
        ' A True Tag means the Save and Don't Save buttons appear on parameter changes.
        mnuSaveReminder.Tag = Not My.Settings.ShowSave
        SetMenuSaveReminder()
        MR330.EventReport = True
        Me.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner
        Me.WindowState = WindowState.Maximized
        MadeChanges = False
        delTabChanged = New SelectionChangedEventHandler(AddressOf TabSelectionChanged)
        AddHandler tabCtrlZappy.SelectionChanged, delTabChanged

        ' The startup timer fires once after 1.5 s on a pool thread; its handler stops it and
        ' marshals any reconnect to the UI thread.
        StartUpTimer = New Timer(1500)
        StartUpTimer.Start()

        ' Set here as well as in EstablishCommunication, so the SSI display has the path whether
        ' or not a later reconnect happens.
        SSIDisplay.BasePath = BasePath


    End Sub
    ''' <summary>
    ''' Runs on a pool thread. It returns if the window has already released MR330, and otherwise
    ''' queues EstablishCommunication on the dispatcher when the port is closed or the unit is not
    ''' ready.
    ''' </summary>
    Private Sub StartUpTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles StartUpTimer.Elapsed
        ' Is called only to check MR330 connection and make connection if none
        StartUpTimer.Stop()
        If MR330 Is Nothing Then
            Return
        End If
        If Not MR330.ComPortOpen Or Not MR330.IsUnitReady Then
            Me.Dispatcher.BeginInvoke(New UIDelegate(AddressOf EstablishCommunication))
        End If
    End Sub

    ''' <summary>
    ''' Applies the saved baud rate, port and device address before opening the port, and resets the
    ''' change flag because nothing has been changed on a fresh connection.
    ''' </summary>
    Private Sub OpenSerialPort()

        GetSettings()
        MR330.Initport()
        MadeChanges = False


    End Sub
    Private Sub GetSettings()
        ' Reload discards settings changed in memory but not saved, so the port is opened with the
        ' values last stored on disk.
        My.Settings.Reload()
        MR330.Baudrate = My.Settings.Baudrate
        MR330.ComPortName = My.Settings.ComPort
        MR330.DeviceAddress = CType(My.Settings.Device, Byte)

    End Sub
    ''' <summary>
    ''' Stops polling and the chart first so no read runs during the close. If there are unsaved
    ''' changes, it asks whether to save, discard or cancel. Settings are read from MR330 and saved
    ''' before MR330 is closed and released, because the port values come from that object.
    ''' </summary>
    Private Sub frmZapViewClosing(ByVal sender As Object, _
                              ByVal e As System.ComponentModel.CancelEventArgs) _
                              Handles Me.Closing

        Tasktimer.Stop()
        UcRealTime.chartCode.TimerStop()
        ' Waits 100 ms while still processing window messages, so ticks already queued can finish
        ' before the dialog or shutdown.
        Delay(100)
        If MadeChanges = True Then
            Dim winSaveChanges As New StopMadeChanges
            winSaveChanges.Owner = Me
            Dim dr As Boolean? = winSaveChanges.ShowDialog
            Dim result As StopMadeChanges.StopResult = winSaveChanges.Result
            ' Cancelling restarts polling and the chart. The cancel only holds when the SSI
            ' display is not itself closing; otherwise the close goes ahead.
            If result = StopMadeChanges.StopResult.Cancel Then
                If SSIDisplay.IsClosing = False Then
                    Tasktimer.Start()
                    If UcRealTime.IsVisible Then UcRealTime.chartCode.TimerStart()
                    e.Cancel = True
                    Exit Sub
                End If
            ElseIf result = StopMadeChanges.StopResult.Save Then
                ' Writes the current parameters to the unit's EEPROM, then gives the unit 100 ms
                ' before the port is closed below.
                MR330.FC52_SaveEEPROM()
                System.Threading.Thread.Sleep(100)

            End If

        End If

        VoltMeter.ShutDown()
        CurrentMeter.ShutDown()
        wGauge.Close()
        ' The SSI display is closed here only when it did not start this close itself.
        If SSIDisplay.IsClosing = False Then SSIDisplay.Close()

        ' Factory access is always reset on exit, so it never carries over to the next session.
        My.Settings.FactoryAccess = False
        My.Settings.Baudrate = MR330.Baudrate
        My.Settings.ComPort = MR330.ComPortName
        My.Settings.Device = MR330.DeviceAddress
        ' Persists the reminder choice from the menu Tag, which SetMenuSaveReminder keeps as the
        ' current on/off state.
        My.Settings.ShowSave = CBool(mnuSaveReminder.Tag)
        My.Settings.Save()
        MR330.Close()
        MR330 = Nothing

    End Sub

    ''' <summary>
    ''' Hands the current MR330 object and base path to every tab control and meter. It also stores
    ''' in each tab's Tag the shortcut button that TabSelectionChanged highlights; the system tab
    ''' has no button. Called again after each reconnect so the controls use the new object.
    ''' </summary>
    Private Sub InitUserControls()
        UcSystemInfo.SetMR330 = MR330
        UcSystemInfo.SetBasePath = BasePath
        ucSetpoints.SetMR330 = MR330
        UcVoltOut.SetMR330 = MR330
        UcCurrentOut.SetMR330 = MR330
        UcSSI.SetMR330 = MR330
        UcSSI.SetBasePath = BasePath
        UcDiagnostics.SetMR330 = MR330
        UcDiagnostics.SetBasePath = BasePath
        UcRealTime.SetMR330 = MR330
        UcModBus.SetMR330 = MR330
        UcModBus.SetBasePath = BasePath
        VoltMeter.SetMR330 = MR330
        CurrentMeter.SetMR330 = MR330
        tabSystem.Tag = Nothing
        tabSetPoint1.Tag = btnSetpoint1
        tabCurrent.Tag = btnCurrent
        tabVoltage.Tag = btnVoltage
        tabSSI.Tag = btnSSI
        tabModBus.Tag = btnSerial

        ' Both terminator pictures return to the default image.
        ShowSSITermResistors(False)
        ShowRS422TermResistors(False)
        SaveButtonEnable = True

    End Sub
    ''' <summary>
    ''' When running from a build output folder, the path is cut back to the project folder so the
    ''' Documents paths resolve. For example, a base directory of C:\App\bin\Debug\ finds "\bin\" at
    ''' index 6 and keeps C:\App\. Otherwise the base directory is used as is.
    ''' </summary>
    Private Sub GetBasePath()
        BasePath = AppDomain.CurrentDomain.BaseDirectory   'debugging in IDE
        Dim pos As Integer = BasePath.IndexOf("\bin\", StringComparison.CurrentCultureIgnoreCase)
        If pos > 0 Then BasePath = BasePath.Substring(0, pos + 1)

    End Sub
    Private Sub LoadingAnImage()
        Dim bi As BitmapImage = New BitmapImage()
        bi.BeginInit()
        bi.UriSource = New Uri("LED_ON.TIF", UriKind.Relative)
        bi.EndInit()
    End Sub
    ''' <summary>
    ''' Flips the reminder state kept in the menu Tag. The header names what the next click will do,
    ''' so a True Tag shows "Disable Save Reminder".
    ''' </summary>
    Private Sub SetMenuSaveReminder()

        If CBool(mnuSaveReminder.Tag) = True Then
            mnuSaveReminder.Tag = False
            mnuSaveReminder.Header = "Enable Save Reminder"
        Else
            mnuSaveReminder.Tag = True
            mnuSaveReminder.Header = "Disable Save Reminder"
        End If

    End Sub
    Private Sub btnSetpoint1_Click(ByVal sender As System.Object, _
                                   ByVal e As System.Windows.RoutedEventArgs) _
                                  Handles btnSetpoint1.Click
        tabCtrlZappy.SelectedItem = tabSetPoint1
    End Sub
    Private Sub btnVoltage_Click(ByVal sender As System.Object, _
                                  ByVal e As System.Windows.RoutedEventArgs) _
                                 Handles btnVoltage.Click
        tabCtrlZappy.SelectedItem = tabVoltage
    End Sub
    Private Sub btnCurrent_Click(ByVal sender As System.Object, _
                                  ByVal e As System.Windows.RoutedEventArgs) _
                                Handles btnCurrent.Click
        tabCtrlZappy.SelectedItem = tabCurrent
    End Sub
    Private Sub btnSSI_Click(ByVal sender As System.Object, _
                                  ByVal e As System.Windows.RoutedEventArgs) _
                                 Handles btnSSI.Click
        tabCtrlZappy.SelectedItem = tabSSI
    End Sub
    Private Sub btnSerial_Click(ByVal sender As System.Object, _
                                  ByVal e As System.Windows.RoutedEventArgs) _
                                 Handles btnSerial.Click
        tabCtrlZappy.SelectedItem = tabModBus
    End Sub
    ''' <summary>
    ''' Keeps the shortcut buttons in step with the selected tab: every button is dimmed to white at
    ''' 0.1 opacity, and the one stored in the selected tab's Tag is raised to yellow at 0.5. It
    ''' also sets the poll rate and menu state for the tab, and resets the terminator and zero-point
    ''' pictures.
    ''' </summary>
    Private Sub TabSelectionChanged(ByVal sender As Object, _
                                    ByVal e As SelectionChangedEventArgs)
        Dim ShowButton As Button = CType(tabCtrlZappy.SelectedItem.Tag, Button)
        For Each tabPage As TabItem In tabCtrlZappy.Items
            ShowButton = CType(tabPage.Tag, Button)
            ' Tabs whose Tag holds no button, such as the system tab, are skipped.
            If Not ShowButton Is Nothing Then
                ShowButton.Background = Brushes.White
                ShowButton.Opacity = 0.1
                If tabPage.IsSelected Then
                    ShowButton.Background = Brushes.Yellow
                    ShowButton.Opacity = 0.5
                End If
            End If
        Next
        ' On the diagnostics tab, the next poll waits 1200 ms and Tasktimer_Elapsed then drops
        ' back to 180 ms.
        If tabCtrlZappy.SelectedItem Is tabDiagnostic Then
            If MR330.IsConnected = True Then
                Tasktimer.Interval = 1200
                Tasktimer.Start()
            End If
        End If
        ' The real-time tab disables the report and parameter menus and shows placeholder readings
        ' while it has the unit to itself. Every other tab enables those menus again.
        If tabCtrlZappy.SelectedItem Is tabRealTime Then
            mnuDiagReport.IsEnabled = False
            mnuSavePar.IsEnabled = False
            mnuLoadPar.IsEnabled = False
            If txtPosition.IsEnabled = True Then
                txtPosition.Text = "----"
                If Not VoltMeter Is Nothing AndAlso VoltMeter.Visibility = Windows.Visibility.Visible Then
                    VoltMeter.txtVolt.Text = "-.-"
                End If
                If Not CurrentMeter Is Nothing AndAlso CurrentMeter.Visibility = Windows.Visibility.Visible Then
                    CurrentMeter.txtCurrent.Text = "-.-"
                End If

            End If

        Else
            mnuDiagReport.IsEnabled = True
            mnuSavePar.IsEnabled = True
            mnuLoadPar.IsEnabled = True

        End If
        ShowSSITermResistors(False)
        ShowRS422TermResistors(False)
        ShowArrowOnZeroPoint(False)
    End Sub
    ''' <summary>
    ''' Raised by MR330 when a reading arrives, possibly off the UI thread, so painting is queued on
    ''' the dispatcher.
    ''' </summary>
    Private Sub MR330_ReadingReady() Handles MR330.ReadingReady
        Me.txtPosition.Dispatcher.BeginInvoke(New UIDelegate(AddressOf ShowPosition))
    End Sub
    ''' <summary>
    ''' Starts an asynchronous position, status and level read, then queues a repaint. That repaint
    ''' shows whatever values MR330 holds at that moment, and ReadingReady queues another one when
    ''' fresh data arrives.
    ''' </summary>
    Private Sub getPosition()
        MR330.R000_Pos_Stat_Lvl_Async()
        Me.txtPosition.Dispatcher.BeginInvoke(New UIDelegate(AddressOf ShowPosition))

    End Sub
    ''' <summary>
    ''' Runs on a pool thread. Any interval above 1000 ms, set by the diagnostics tab or the
    ''' real-time view, is a one-off delay and is cut back to 180 ms here. While the serial setup
    ''' dialog is open, no read is queued. Reads are queued at SystemIdle priority, so they never
    ''' take precedence over user input.
    ''' </summary>
    Private Sub Tasktimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Tasktimer.Elapsed
        TaskTime = Now

        If Tasktimer.Interval > 1000 Then
            Tasktimer.Interval = 180 ' Real
        End If
        If SerialSetup Is Nothing Then

            txtPosition.Dispatcher.BeginInvoke(New UIDelegate(AddressOf getPosition), System.Windows.Threading.DispatcherPriority.SystemIdle)
        End If


    End Sub
    ''' <summary>
    ''' Paints the latest values from MR330 on this window, the SSI display, the gauge and any
    ''' visible meter. It must run on the UI thread, which is why every caller goes through the
    ''' dispatcher.
    ''' </summary>
    Private Sub ShowPosition()
        ' Static, so it keeps the previous count between calls. It starts at 0, so the first
        ' reading lights the run LED unless the count is within 3 of zero.
        Static LastCount As Integer
        Dim LEDTesting As Integer
        Dim Count As Integer = MR330.Position
        ' Seven or more digits get a smaller font; for example, 1000000 is shown at 90 and 999999
        ' at 105.
        If Count > 999999 Then
            txtPosition.FontSize = 90
        Else
            txtPosition.FontSize = 105
        End If
        txtPosition.Text = CStr(Count)
        SSIDisplay.Counts = Count
        SSIDisplay.Status = MR330.Sys_Stat
        SSIDisplay.Level = MR330.Sys_Level

        ' Keeps the low 13 bits (0 to 8191). The zero LED lights within 30 counts above or 16
        ' counts below each multiple of 8192: 16390 gives 6 and lights it, and 8180 lights it as
        ' above 8175.
        LEDTesting = Count And 8191
        If LEDTesting < 30 Or LEDTesting > 8175 Then

            imgLEDZero.Visibility = Windows.Visibility.Visible
        Else
            imgLEDZero.Visibility = Windows.Visibility.Hidden
        End If
        ' The run LED shows movement of more than 3 counts since the last paint; a change from 100
        ' to 104 lights it, and 100 to 103 does not.
        If Math.Abs(LastCount - Count) > 3 Then
            imgLEDRun.Visibility = Windows.Visibility.Visible
        Else
            imgLEDRun.Visibility = Windows.Visibility.Hidden
        End If
        LastCount = Count

        pbHealth.Value = MR330.Sys_Level
        ' Levels from 350 to 520 keep the position text's color from before this paint. Below 250
        ' the bar is red, from 250 to 349 blue, and above 520 yellow.
        pbHealth.Foreground = txtPosition.Foreground
        If MR330.Sys_Level < 250 Then
            pbHealth.Foreground = Brushes.Red
        Else
            If MR330.Sys_Level < 350 Then
                pbHealth.Foreground = Brushes.Blue
            Else
                If MR330.Sys_Level > 520 Then
                    pbHealth.Foreground = Brushes.Yellow
                End If
            End If
        End If
        wGauge.Angle = CInt(MR330.Angle)

        ' Only positive status numbers get a description; zero and negative values show OK.
        If MR330.Sys_Stat > 0 Then
            lblStatus.Content = ("Status No:" & MR330.Sys_Stat.ToString & " - " & _
                                 MR330.StatusGetDescription(CType(MR330.Sys_Stat, Short)))
        Else
            lblStatus.Content = ("OK.")
        End If

        If MR330.IsConnected Then
            txtPosition.Foreground = PosColorForGround
            lblStatus.Foreground = PosColorForGround
            lblSignal.Foreground = PosColorForGround
        Else
            ' Replaces the count written above with OFF while the unit is not connected.
            txtPosition.Text = "OFF"
            txtPosition.Foreground = Brushes.Gray
            lblStatus.Foreground = Brushes.Gray
            lblSignal.Foreground = Brushes.Gray
        End If

        ' Visible meters receive the raw position count.
        If Not VoltMeter Is Nothing AndAlso VoltMeter.Visibility = Windows.Visibility.Visible Then
            ' This is it
            VoltMeter.SetVoltage = Count
        End If
        If Not CurrentMeter Is Nothing AndAlso CurrentMeter.Visibility = Windows.Visibility.Visible Then
            ' This is it
            CurrentMeter.SetCurrent = Count
        End If
        If Not CurrentMeter Is Nothing AndAlso CurrentMeter.Visibility = Windows.Visibility.Visible Then
            ' This is it
            CurrentMeter.SetCurrent = Count
        End If


    End Sub
    ''' <summary>
    ''' False always hides the arrow. True toggles it, so each True request shows it if hidden and
    ''' hides it if shown.
    ''' </summary>
    Private Sub ShowArrowOnZeroPoint(ByVal Visible As Boolean)
        If Visible = False Then
            Visible = False
        Else
            Visible = (imgArrow.Visibility = Windows.Visibility.Hidden)
        End If
        If Visible Then
            imgArrow.Visibility = Windows.Visibility.Visible
        Else
            imgArrow.Visibility = Windows.Visibility.Hidden
        End If

    End Sub

    ''' <summary>
    ''' The set-points control decides when the zero-point arrow should be toggled.
    ''' </summary>
    Private Sub UcSetPoints_ZeroPageChanged(ByVal ShowArrow As Boolean) _
        Handles ucSetpoints.SetPointsChanged

        ShowArrowOnZeroPoint(ShowArrow)

    End Sub
    ''' <summary>
    ''' False restores the default imgWAGO10 picture. True toggles between it and imgWAGout. It
    ''' shares imgWAGO10 with ShowRS422TermResistors, so calling either one with False restores that
    ''' picture.
    ''' </summary>
    Private Sub ShowSSITermResistors(ByVal Visible As Boolean)
        If Visible = False Then
            Visible = False
        Else
            Visible = (imgWAGout.Visibility = Windows.Visibility.Hidden)
        End If

        If Visible Then
            imgWAGO10.Visibility = Windows.Visibility.Hidden
            imgWAGout.Visibility = Windows.Visibility.Visible
        Else
            imgWAGO10.Visibility = Windows.Visibility.Visible
            imgWAGout.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
    ''' <summary>
    ''' Same toggle as ShowSSITermResistors, using imgRS422 in place of imgWAGout.
    ''' </summary>
    Private Sub ShowRS422TermResistors(ByVal Visible As Boolean)
        If Visible = False Then
            Visible = False
        Else
            Visible = (imgRS422.Visibility = Windows.Visibility.Hidden)
        End If

        If Visible Then
            imgWAGO10.Visibility = Windows.Visibility.Hidden
            imgRS422.Visibility = Windows.Visibility.Visible
        Else
            imgWAGO10.Visibility = Windows.Visibility.Visible
            imgRS422.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub UcSSI_ShowTerminators(ByVal Visible As Boolean) _
        Handles UcSSI.ShowTerminators
        ShowSSITermResistors(Visible)
    End Sub
    Private Sub UcModBus_ShowTerminators(ByVal Visible As Boolean) _
        Handles UcModBus.ShowTerminators
        ShowRS422TermResistors(Visible)
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, _
                               ByVal e As System.Windows.RoutedEventArgs) _
                              Handles mnuClose.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Changes count only while connected. They set the flag for the prompt on close and, if the
    ''' reminder is on, show the Save and Don't Save buttons.
    ''' </summary>
    Private Sub MR330_ParameterChanged(ByVal RegCmd As Integer) _
        Handles MR330.ParameterChanged
        If MR330.IsConnected Then
            MadeChanges = True
            If CBool(mnuSaveReminder.Tag) Then
                btnSaveEEPROM.Visibility = System.Windows.Visibility.Visible
                btnNoSave.Visibility = System.Windows.Visibility.Visible

            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes the unit's parameters to EEPROM and clears the change flag, so closing no longer
    ''' prompts.
    ''' </summary>
    Private Sub btnSaveEEPROM_Click(ByVal sender As System.Object, _
                         ByVal e As System.Windows.RoutedEventArgs) _
                         Handles btnSaveEEPROM.Click

        If SaveButtonEnable Then
            MR330.FC52_SaveEEPROM()
            btnSaveEEPROM.Visibility = System.Windows.Visibility.Hidden
            btnNoSave.Visibility = System.Windows.Visibility.Hidden
            MadeChanges = False
        End If

    End Sub
    ''' <summary>
    ''' Only hides the buttons; MadeChanges stays set, so closing still asks about saving.
    ''' </summary>
    Private Sub btnNoSave_Click(ByVal sender As System.Object, _
                        ByVal e As System.Windows.RoutedEventArgs) _
                        Handles btnNoSave.Click
        If SaveButtonEnable Then
            btnSaveEEPROM.Visibility = System.Windows.Visibility.Hidden
            btnNoSave.Visibility = System.Windows.Visibility.Hidden
        End If

    End Sub
    ''' <summary>
    ''' Opens the connector sheet from the Documents folder under the base path. Any failure to
    ''' create or show the viewer is swallowed, so a missing file leaves nothing on screen.
    ''' </summary>
    Private Sub btnJ1_Click(ByVal sender As System.Object, _
                            ByVal e As System.Windows.RoutedEventArgs) _
                            Handles btnJ1.Click
        Try
            Dim frmAdobeRrd As New frmAdobeRdr
            frmAdobeRrd.SetPathName = BasePath & "Documents\Connector-J1.pdf"
            frmAdobeRrd.Show()
        Catch ex As Exception
            'ignore
        End Try

    End Sub
    Private Sub btnJ2_Click(ByVal sender As System.Object, _
                           ByVal e As System.Windows.RoutedEventArgs) _
                           Handles btnJ2.Click
        Try

            Dim frmAdobeRrd As New frmAdobeRdr
            frmAdobeRrd.SetPathName = BasePath & "Documents\Connector-J2.pdf"
            frmAdobeRrd.Show()
        Catch ex As Exception
            'ignore
        End Try

    End Sub
    Private Sub BtnJ3_Click(ByVal sender As System.Object, _
                           ByVal e As System.Windows.RoutedEventArgs) _
                           Handles BtnJ3.Click
        Try

            Dim frmAdobeRrd As New frmAdobeRdr
            frmAdobeRrd.SetPathName = BasePath & "Documents\Connector-J3.pdf"
            frmAdobeRrd.Show()
        Catch ex As Exception
            'ignore
        End Try

    End Sub

    ''' <summary>
    ''' Returns if the window has already released MR330, and acts only while connected. One branch
    ''' stops polling; the other restarts it with an 1100 ms first interval, which the next tick
    ''' cuts back to 180 ms.
    ''' </summary>
    Private Sub UcRealTime_IsVisibleChanged(ByVal sender As Object, _
                                         ByVal e As System.Windows.DependencyPropertyChangedEventArgs) _
                                         Handles UcRealTime.IsVisibleChanged
        If MR330 Is Nothing Then
            Exit Sub
        End If

        If MR330.IsConnected Then

            If e.OldValue = Windows.Visibility.Visible Then
                Tasktimer.Enabled = False
            Else

                Tasktimer.Interval = 1100
                Tasktimer.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Busy-waits until the given number of milliseconds have passed, calling DoEvents on each pass
    ''' so window messages keep flowing. Other handlers may therefore run before it returns. lblTest
    ''' shows the start and end of the wait.
    ''' </summary>
    Private Sub Delay(ByVal DelayInMs As Integer)
        Dim expectedtime As Date
        expectedtime = Nothing
        expectedtime = Now.AddMilliseconds(DelayInMs)
        Me.lblTest.Content = ("Timer starting..")
        Do While Now < expectedtime
            System.Windows.Forms.Application.DoEvents()
        Loop
        Me.lblTest.Content = ("Timer ended..")
    End Sub

    ''' <summary>
    ''' Polling is stopped while parameters are saved or loaded, so poll reads do not interleave
    ''' with that traffic, and it is restarted afterwards.
    ''' </summary>
    Private Sub mnuSavePar_Click(ByVal sender As System.Object, _
                            ByVal e As System.Windows.RoutedEventArgs) _
                            Handles mnuSavePar.Click

        Tasktimer.Stop()

        Dim save As New clsSaveParameters
        save.SetMR330 = MR330
        save.SaveUserParameters()
        Tasktimer.Start()


    End Sub
    Private Sub mnuLoadPar_Click(ByVal sender As System.Object, _
                           ByVal e As System.Windows.RoutedEventArgs) _
                            Handles mnuLoadPar.Click
        Tasktimer.Stop()

        Dim getval As New clsGetParameters
        getval.SetMR330 = MR330
        getval.GetUserParameters()
        Tasktimer.Start()


    End Sub
    ''' <summary>
    ''' Stops polling and waits so a queued read can finish, switches to the system tab, builds the
    ''' report, then waits again before polling resumes.
    ''' </summary>
    Private Sub mnuDiagnostics_Click(ByVal sender As System.Object, _
                        ByVal e As System.Windows.RoutedEventArgs) _
                        Handles mnuDiagReport.Click


        Tasktimer.Stop()
        Delay(100)
        tabCtrlZappy.SelectedItem = tabSystem
        Dim diagnosticreport As New clsDiagnosticReport
        diagnosticreport.SetMR330 = MR330
        diagnosticreport.DiagosticReport()
        Delay(100)
        Tasktimer.Start()

    End Sub
    ''' <summary>
    ''' Runs on the UI thread from the menu or the startup check. It stops polling, switches to the
    ''' system tab and shows the modal serial setup dialog. While the dialog is open, SerialSetup is
    ''' not Nothing, which keeps timer ticks from queuing reads. The dialog's MR330 replaces the
    ''' current one, and because the field is WithEvents, the event handlers move to it. On success
    ''' the controls and the SSI display are rewired and polling resumes; on failure the window
    ''' shows OFF in gray. Either way, pending save prompts are cleared.
    ''' </summary>
    Private Sub EstablishCommunication()

        tabCtrlZappy.SelectedItem = tabSystem

        Tasktimer.Enabled = False
        SerialSetup = New frmSerialPort
        SerialSetup.SetMR330 = MR330
        SerialSetup.ShowDialog()
        ' Assigned even if the user only cancelled, so MR330 is whatever object the dialog holds
        ' when it closes.
        MR330 = SerialSetup.SetMR330
        If MR330.IsConnected Then
            MR330.EventReport = True
            imgLEDPWR.Visibility = Windows.Visibility.Visible
            InitUserControls()
            mnuLoadPar.IsEnabled = True
            mnuSavePar.IsEnabled = True
            mnuDiagReport.IsEnabled = True
            lblStatus.Foreground = PosColorForGround
            lblSignal.Foreground = PosColorForGround
            txtPosition.Foreground = PosColorForGround
            lblTest.Content = ("serial connected ...")

            SSIDisplay.MR330 = MR330
            SSIDisplay.BasePath = BasePath
            SSIDisplay.MyParent = Me
            Tasktimer.Start()

        Else
            mnuLoadPar.IsEnabled = False
            mnuSavePar.IsEnabled = False
            mnuDiagReport.IsEnabled = False
            imgLEDPWR.Visibility = Windows.Visibility.Hidden
            imgLEDZero.Visibility = Windows.Visibility.Hidden
            imgLEDRun.Visibility = Windows.Visibility.Hidden
            txtPosition.Text = "OFF"
            txtPosition.Foreground = Brushes.Gray
            lblStatus.Foreground = Brushes.Gray
            lblSignal.Foreground = Brushes.Gray
            pbHealth.Foreground = Brushes.Gray
            lblTest.Content = ("serial not connected ...")

        End If

        SerialSetup = Nothing ' We are done with GUI
        btnSaveEEPROM.Visibility = System.Windows.Visibility.Hidden
        btnNoSave.Visibility = System.Windows.Visibility.Hidden
        MadeChanges = False

    End Sub
    Private Sub mnuCom_Click(ByVal sender As System.Object, _
                       ByVal e As System.Windows.RoutedEventArgs) _
                       Handles mnuCom.Click
        EstablishCommunication()

    End Sub
    Private Sub mnuSaveReminder_Click(ByVal sender As System.Object, _
                       ByVal e As System.Windows.RoutedEventArgs) _
                       Handles mnuSaveReminder.Click

        SetMenuSaveReminder()

    End Sub
    Private Sub mnuGauge_Click(ByVal sender As System.Object, _
                                   ByVal e As System.Windows.RoutedEventArgs) _
                                  Handles mnuGauge.Click
        ' Toggles the gauge window on each click.
        wGauge.Visible = Not wGauge.Visible

    End Sub
    ''' <summary>
    ''' Before the SSI display is shown, the view moves to the system tab and the real-time tab is
    ''' disabled. When the display is already visible, the click only re-enables the real-time tab.
    ''' </summary>
    Private Sub mnuSSIDisp_Click(ByVal sender As System.Object, _
                                                ByVal e As System.Windows.RoutedEventArgs) _
                                               Handles mnuSSIDisplay.Click
        If SSIDisplay.Visible = False Then

            tabCtrlZappy.SelectedItem = tabSystem
            tabRealTime.IsEnabled = False
            ' wait for the tab change 
            System.Threading.Thread.Sleep(300)
            SSIDisplay.Visible = Not SSIDisplay.Visible
        Else
            tabRealTime.IsEnabled = True
        End If

    End Sub

    ''' <summary>
    ''' Re-enables the real-time tab however the SSI display gets hidden, including by its own
    ''' close.
    ''' </summary>
    Private Sub SSIDisplay_VisibleChanged(ByVal sender As Object, _
                                                         ByVal e As System.EventArgs) _
                                                     Handles SSIDisplay.VisibleChanged

        If SSIDisplay.Visible = False Then tabRealTime.IsEnabled = True

    End Sub

    ''' <summary>
    ''' Toggles the voltmeter. When it is shown, the view switches to the system tab and the meter
    ''' is placed 120 px from the window's left edge, with its bottom on the window's bottom edge.
    ''' Polling is paused around the scale, mode and turns reads so they do not overlap a poll.
    ''' </summary>
    Private Sub mnuVoltMeter_Click(ByVal sender As System.Object, _
                                                                                       ByVal e As System.Windows.RoutedEventArgs) _
                                                                                      Handles mnuVoltMeter.Click
        Dim ValueForMeter, ValueForMeter1, ValueForMeter2 As String
        If VoltMeter.Visibility = Windows.Visibility.Hidden Then
            tabCtrlZappy.SelectedItem = tabSystem
            VoltMeter.Visibility = Windows.Visibility.Visible
            VoltMeter.Left = Me.Left + 120
            VoltMeter.Top = Me.Top + Me.Height - VoltMeter.Height
            Tasktimer.Stop()
            Delay(150) ' slight delay making sure tasktimer stopped it's busy
            If MR330.IsConnected Then
                ValueForMeter1 = MR330.R201_VoltScale
                ValueForMeter2 = MR330.R200_VoltMode
                ValueForMeter = MR330.R136_MaximumTurns

            End If
            Tasktimer.Start()
        Else
            VoltMeter.Visibility = Windows.Visibility.Hidden
        End If

    End Sub
    ''' <summary>
    ''' Same pattern as the voltmeter, placed to its right: the voltmeter width plus 124 px from the
    ''' window's left edge. It uses the voltmeter height for the vertical position.
    ''' </summary>
    Private Sub mnuCurrentMeter_Click(ByVal sender As System.Object, _
                                              ByVal e As System.Windows.RoutedEventArgs) _
                                             Handles mnuCurentMeter.Click
        Dim ValueForMeter, ValueForMeter1, ValueForMeter2 As String

        If CurrentMeter.Visibility = Windows.Visibility.Hidden Then
            tabCtrlZappy.SelectedItem = tabSystem
            CurrentMeter.Visibility = Windows.Visibility.Visible
            CurrentMeter.Left = Me.Left + VoltMeter.Width + 124
            CurrentMeter.Top = Me.Top + Me.Height - VoltMeter.Height
            Tasktimer.Stop()
            Delay(150) ' slight delay making sure tasktimer stopped it's busy
            If MR330.IsConnected Then
                ' let's get the readings initializing the meter
                ValueForMeter1 = MR330.R205_CurrentScale
                ValueForMeter2 = MR330.R204_CurrentMode
                ValueForMeter = MR330.R136_MaximumTurns
            End If
            Tasktimer.Start()
        Else
            CurrentMeter.Visibility = Windows.Visibility.Hidden
        End If

    End Sub
    ''' <summary>
    ''' Manuals open the same way as the connector sheets, and any failure is ignored.
    ''' </summary>
    Private Sub mnuHelpMR330_Click(ByVal sender As System.Object, _
                                                             ByVal e As System.Windows.RoutedEventArgs) _
                                                            Handles mnuHelpMR330.Click
        Try
            Dim frmAdobeRrd As New frmAdobeRdr
            frmAdobeRrd.SetPathName = BasePath & "Documents\MR330Manual.pdf"
            frmAdobeRrd.Show()
        Catch ex As Exception
            'ignore
        End Try

    End Sub
    Private Sub mnuHelpZapView_Click(ByVal sender As System.Object, _
                                                               ByVal e As System.Windows.RoutedEventArgs) _
                                                              Handles mnuHelpZapView.Click

        Try
            Dim frmAdobeRrd As New frmAdobeRdr
            frmAdobeRrd.SetPathName = BasePath & "Documents\ZapViewManual.pdf"
            frmAdobeRrd.Show()
        Catch ex As Exception
            'ignore
        End Try

    End Sub

    ''' <summary>
    ''' Opens the factory access dialog modally; nothing here reads a result from it.
    ''' </summary>
    Private Sub mnuFactoryAccess_Click(ByVal sender As System.Object, _
                                             ByVal e As System.Windows.RoutedEventArgs) _
                                            Handles mnuFactory.Click
        FactoryAccess = New frmFactoryAccess
        FactoryAccess.ShowDialog()


    End Sub

    ''' <summary>
    ''' The About box receives the base path before it is shown modally.
    ''' </summary>
    Private Sub mnuAbout_Click(ByVal sender As System.Object, _
                                                                        ByVal e As System.Windows.RoutedEventArgs) _
                                                                       Handles mnuAbout.Click

        Dim AboutZapView As New AboutBox
        AboutZapView.SetBasePath = BasePath
        AboutZapView.ShowDialog()
    End Sub
End Class
