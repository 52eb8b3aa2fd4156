' Reads diagnostic values from a device through the MR310 object, converts raw ADC, potentiometer
' and DAC counts into volts, gain, dB power and currents, and shows them in text boxes that
' SaveToFile later copies into a fixed-column text report. DoAllTests runs the receiver check,
' voltage check, period read and DAC read in that order, and stops the chain as soon as MR310
' reports a timeout. The fields REF and VScale are set by whichever check ran last, and Version
' decides which firmware features and controls are used. The output buttons and trackbars switch
' the device to operating mode 2 and show btnResetMode, which returns it to mode 0.
Imports BraviLin

Public Class uctrlDiagnostics_FA

    ''' <summary>
    ''' REF holds the last raw reading of ADC channel 2, and VScale is derived from it as 5 / (2 *
    ''' REF). For example, REF = 512 gives VScale of about 0.00488 volts per count.
    ''' </summary>
    Dim REF As Single
    Dim VScale As Single

    Dim DefaultPath As String
    Dim Version As Double
    ''' <summary>
    ''' Set True only while btnReceiverCheck writes the trackbars, so that tbarCHA and tbarCHB skip
    ''' sending those values back to the device.
    ''' </summary>
    Dim UpdatePower As Boolean
    Public encoder As ctlEncoder
    ''' <summary>
    ''' Used only by SaveToFile for firmware below 2. When it is Nothing, the report says the
    ''' extended analysis was not run; otherwise indices 0 to 3 are printed.
    ''' </summary>
    Dim AnalyzeResults() As Double
    Dim ProjectDescription As New Project_Beschreibung
    Public WithEvents MR310 As clsMR310ModBusUniversal

    Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As BoundsSpecified)
        MyBase.SetBoundsCore(x, y, width, height, specified)
    End Sub


    ''' <summary>
    ''' PerformClick runs each handler synchronously on the UI thread. Each later step runs only if
    ''' the previous one left OnTimeout False, yet the toolbar and the save button are re-enabled in
    ''' every case once the chain ends.
    ''' </summary>
    Public Sub DoAllTests(ToolBar As ToolBar)                           'calles from ToolBar on Child MainWindow
        If MR310.ok = False Then                                        'Check Serial Port communication
            ' With no working port, the measurement groups are disabled and the toolbar is left
            ' unchanged.
            grbReport.Enabled = False
            grpDACS.Enabled = False
            grpRCVRTest.Enabled = False
            grpSpeed.Enabled = False
        Else
            EnableButtons(ToolBar, False)
            ToolBar.Refresh()
            ' The short sleep and the refreshes let the disabled toolbar and the control repaint
            ' before the blocking device calls start.
            System.Threading.Thread.Sleep(200)
            Me.Refresh()

            btnReceiverCheck.PerformClick()                             'write Diag data to the Report
            If Not MR310.OnTimeout Then

                btnVoltageCheck.PerformClick()                          'write Voltage data to the Report
                If Not MR310.OnTimeout Then

                    Get_Period()                                        'run Get_Period
                    If Not MR310.OnTimeout Then

                        Get_Dac()                                       'write analog output data to the Report

                    End If
                End If
            End If

            EnableButtons(ToolBar, True)
            btnSaveReport.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Disabling stores each button's current Enabled state in its Tag, and enabling restores it
    ''' from that Tag. Calls must therefore come in disable-then-enable pairs, or the Tag holds no
    ''' saved state to restore.
    ''' </summary>
    Private Sub EnableButtons(Toolbar As ToolBar, ByVal Enable As Boolean)
        For Each But As ToolBarButton In Toolbar.Buttons               'looks through toolBar buttons
            If Enable = True Then
                But.Enabled = But.Tag
            Else
                But.Tag = But.Enabled
                But.Enabled = False
            End If
        Next
    End Sub


    Private Sub Get_Period()
        Dim Zeit(1) As String
        Dim Speed As Double
        Dim PeriodString As String
        ' EncoderPeriod is expected to return two numbers separated by a colon.
        PeriodString = MR310.EncoderPeriod                              'retrieve frequency from encoder
        If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful
        If Zeit.Length < 1 Then Exit Sub

        Zeit = PeriodString.Split(":")                                  'split the resultant 2 numbers from the string
        If Zeit(0) = String.Empty Then Exit Sub
        ' Speed is the first field divided by the second, times 0.0002, and the displayed
        ' frequency is 1000 / Speed. For example, "100:50" gives 2 * 0.0002 = 0.0004, which shows
        ' as 2500.0.
        Speed = Val(Zeit(0) / Val(Zeit(1))) * 0.0002                    'Speed in slices/single period, * conversion factor for resulting period number

        txtFrequency.Text = (1000 / Speed).ToString("0.0")              'convert period to frequency
        txtRPMDiag.Text = MR310.RPM.ToString("0.0")
    End Sub

    ''' <summary>
    ''' Reads the period first and then the DACs, while btnGetDACS runs the same two steps in the
    ''' opposite order.
    ''' </summary>
    Private Sub btnGetPeriod_Click(sender As System.Object, e As System.EventArgs) Handles btnGetPeriod.Click
        Get_Period()                                                'run GetPeriod Sub
        Get_Dac()
    End Sub


    '      ====================  Receiver Diagnostic Routines ===========================

    Private Sub btnReceiverCheck_Click(sender As System.Object, e As System.EventArgs) Handles btnReceiverCheck.Click
        Dim CHA_AmpOut, CHA_Gain, CHA_PWR, CHB_AmpOut, CHB_Gain, CHB_PWR As Single
        Dim XMT_PowerA, XMT_PowerB, InputI, VinA, VinB, RPM, TimeMoved As Single
        Dim TimeCald As Integer
        Dim StandardR1 As Integer = 10000                                'Value of R1 in Circuit
        txtCHAAmpOut.Clear()
        txtCHAGain.Clear()
        txtCHAPWR.Clear()
        txtCHBAmpOut.Clear()
        txtCHBGain.Clear()
        txtCHBPWR.Clear()
        grpRCVRTest.Refresh()


        ' Firmware 2.2 and later return every receiver value in one comma-separated string, using
        ' fields 1 to 8 and ignoring field 0. Older firmware reads the pots and ADC channels one
        ' call at a time, checking for a timeout after each call.
        Version = Val(MR310.Version)
        If Version >= 2.2 Then                                          'securing backwards compatibility on firmware level
            Dim DiagString As String
            Dim Diagnostic As String()
            DiagString = MR310.Diagnostics
            If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful
            ' The string must contain at least nine fields, or the index lookups below fail.
            Diagnostic = DiagString.Split(",")
            CHA_Gain = Val(Diagnostic(1)) 'Pot Offset A
            CHB_Gain = Val(Diagnostic(2)) 'Pot Offset B
            VinA = Val(Diagnostic(5)) 'Voltage monitor A
            VinB = Val(Diagnostic(6)) 'Voltage monitor B
            CHA_AmpOut = Val(Diagnostic(3)) 'Pot Settings A
            CHB_AmpOut = Val(Diagnostic(4)) 'Pot Settings B
            TimeMoved = Val(Diagnostic(7)) 'Time Stamp (Encoder Movement)
            TimeCald = CInt(Val(Diagnostic(8)))

        Else

            CHA_Gain = MR310.PotMeterA                               'get CHA pot offset setting
            If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful
            CHB_Gain = MR310.PotMeterB                               'get CHB pot offset setting (old)
            If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful

            VinA = Val(MR310.ADCRead(0))                                     'Volts Amplifier 1
            If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful
            VinB = Val(MR310.ADCRead(1))                                     'Volts Amplifier 2
            If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful


            CHA_Gain = MR310.PotMeterA                               'get CHA pot offset setting
            If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful
            CHB_Gain = MR310.PotMeterB                               'get CHB pot offset setting
            If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful

        End If
        ' Both firmware paths need the reference reading, because VScale is derived from it.
        REF = Val(MR310.ADCRead(2))                                          'Read Ref Voltage

        If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful

        VScale = 5 / (REF * 2)                                          'Convert 1 Bit input to Voltage
        VinA = VinA * VScale                                            'Volts Amplifier 1
        ' R2 takes an Integer, so the Single pot value is rounded when it is passed. Pot 0 gives
        ' R2 = 1000 and a gain of (1 + 10) * 2 = 22, while pot 127 gives R2 = 21000 and a gain of
        ' about 2.95.
        CHA_Gain = (1 + StandardR1 / R2(CHA_Gain)) * 2                          'Datasheet
        ' InputCurrent divides the volts by 500000 * gain, and Inputpower takes 10 * log10(current
        ' * 2000). For example, 1.0 V at gain 22 gives about 9.09e-8, and 9.09e-8 * 2000 is about
        ' 1.82e-4, which shows as -37.4. Zero volts gives negative infinity from Math.Log10.
        InputI = InputCurrent(VinA, CHA_Gain)                           'Input current calculation
        CHA_PWR = Inputpower(InputI)                                        'Input power calculation
        txtCHAPWR.Text = CHA_PWR.ToString("0.0")                             'CHA Power Diagnostic Report
        txtCHAGain.Text = CHA_Gain.ToString("0.0")                          'CHA Gain Diagnostic Report
        txtCHAAmpOut.Text = VinA.ToString("0.00")                           'CHA Volts Diagnostic Report
        grpRCVRTest.Refresh()

        VinB = VinB * VScale                                            'Volts Amplifier 2
        CHB_Gain = (1 + StandardR1 / R2(CHB_Gain)) * 2                          'Datasheet
        InputI = InputCurrent(VinB, CHB_Gain)                           'Input current calculation
        CHB_PWR = Inputpower(InputI)                                        'Input power calculation
        txtCHBPWR.Text = CHB_PWR.ToString("0.0")                            'CHB Power Diagnostic Report
        txtCHBGain.Text = CHB_Gain.ToString("0.0")                          'CHB Gain Diagnostic Report
        txtCHBAmpOut.Text = VinB.ToString("0.00")                           'CHB Volts Diagnostic Report

        ' The trackbars show 127 minus the raw power pot value. UpdatePower stays True around
        ' those writes, so their ValueChanged handlers do not send the values back to the device.
        If Version >= 2 Then                                            'Securing Backwards Compatibility on firmware level
            XMT_PowerA = Val(MR310.PotMeterPowerA)                          'XMT Power Level A
            XMT_PowerB = Val(MR310.PotMeterPowerB)                          'XMT Power Level B
            UpdatePower = True
            tbarCHA.Value = 127 - XMT_PowerA
            tbarCHB.Value = 127 - XMT_PowerB
            UpdatePower = False
            ' The percentage is 100 - raw / 150 * 100. Raw 0 shows 100.0, raw 127 shows about
            ' 15.3, and raw 150 shows 0.0.
            XMT_PowerA = 100 - XMT_PowerA / 150 * 100                                   'Power level conversion based on linear regression with
            XMT_PowerB = 100 - XMT_PowerB / 150 * 100                                   'measurement samples (-15% to 100%)
            txtPowerLevelA.Text = XMT_PowerA.ToString("0.0")                            'Power Level A Diagnostic Report
            txtPowerLevelB.Text = XMT_PowerB.ToString("0.0")                            'Power Level B Diagnostic Report
        End If


        If Version >= 2 Then
            btnSaveConfig.Visible = True
            btnRestoreConfig.Visible = True
        End If

        If Version >= 2.2 Then
            TimerVisibility(True)
            ' The first field is TimeMoved divided by 6, rounded down, and the second is the
            ' remainder times ten. For example, 125 shows as "20:50".
            txtLastMoved.Text = (Int((TimeMoved) / 6)).ToString & ":" & ((TimeMoved Mod 6) * 10).ToString("00") 'write time since last encoder movement
            txtLastCald.Text = TimeCald.ToString
            ' Data counts as fresh only when TimeMoved is below 720 and the two amplifier voltages
            ' sum to more than 0.2. At six units per minute field, 720 units equal 120, which
            ' matches the two-hour caution in the report.
            If TimeMoved < 720 And VinA + VinB > 0.2 Then
                grpRCVRTest.BackColor = grpDACS.BackColor
                lblSLOWRPM.Visible = False
            Else
                lblSLOWRPM.Text = "Outdated Data - Move Encoder"
                grpRCVRTest.BackColor = Color.Salmon
                lblSLOWRPM.BackColor = Color.Salmon
                lblSLOWRPM.Visible = True
            End If

        Else                                                            'keep backward comaptibility with firmware 2.1
            TimerVisibility(False)

            ' Older firmware has no time stamp, so the live RPM is used instead, and anything
            ' under 10 in either direction counts as not turning.
            RPM = MR310.RPM
            If Math.Abs(RPM) >= 10 Then                           'Encoder will be seen as turning from +-10RPM and above
                grpRCVRTest.BackColor = grpDACS.BackColor
                lblSLOWRPM.Visible = False
            Else
                grpRCVRTest.BackColor = Color.Salmon
                lblSLOWRPM.BackColor = Color.Salmon
                lblSLOWRPM.Visible = True
            End If
        End If
        lblSLOWRPM.Refresh()
        grpRCVRTest.Refresh()

        txtRPMDiag.Text = RPM.ToString("0.0")
        txtFrequency.Clear()                                    'clear Frequency
    End Sub
    ''' <summary>
    ''' Maps pot steps linearly from 1000 at step 0 to 21000 at step 127.
    ''' </summary>
    Private Function R2(PotSetting As Integer) As Single
        R2 = (PotSetting * 20000 / 127) + 1000                          'Datasheet
    End Function

    Private Sub TimerVisibility(Visible As Boolean)
        lblLastMove.Visible = Visible
        lblLastCald.Visible = Visible
        lblsecsago.Visible = Visible
        lblminsago.Visible = Visible
        txtLastMoved.Visible = Visible
        txtLastCald.Visible = Visible
    End Sub

    '           ====================  End of Receiver Diagnostic Routines ===========================

    Private Sub btnVoltageCheck_Click(sender As System.Object, e As System.EventArgs) Handles btnVoltageCheck.Click
        ' The displays are cleared and repainted before the reads, so stale values do not stay
        ' visible while the device is busy.
        txtREF25V.Clear()
        txtPWR5V.Clear()
        txtPWR12V.Clear()
        grpRCVRTest.Refresh()
        System.Threading.Thread.Sleep(50)                               'This slows down routine so PC will display text

        REF = Val(MR310.ADCRead(2))                                          'Read Ref Voltage
        If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful

        ' Because VScale is 5 / (2 * REF), REF * VScale is 2.50 for any nonzero REF. A zero REF
        ' makes VScale infinite and the product NaN.
        VScale = 5 / (REF * 2)                                          'Convert 1 Bit input to Voltage
        txtREF25V.Text += (REF * VScale).ToString("0.00")                   'write REF value to Report

        txtREF25V.Refresh()
        If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful

        ' For example, with REF = 512 a raw reading of 512 gives 512 * 0.00488 * 2 = 5.00 V.
        txtPWR5V.Text += (Val(MR310.ADCRead(3)) * VScale * 2).ToString("0.00")
        'write 5V Value to Report (is scaled 2:1 in hardware)

        txtPWR5V.Refresh()
        ' This check catches a timeout from the 5 V read before the 12 V channel is requested.
        If MR310.OnTimeout Then Exit Sub                                'Exit if unsuccessful
        ' For example, with REF = 512 a raw reading of 266 gives 266 * 0.00488 * 9.25, which is
        ' about 12.01 V.
        txtPWR12V.Text += (Val(MR310.ADCRead(4)) * VScale * 9.25).ToString("0.00")
        'write 12V Value to Report
        txtPWR12V.Refresh()
    End Sub
    Private Sub Get_Dac()
        Dim AnalogData As Integer
        AnalogData = Val(MR310.VoltageDAC)                                       'retrieve voltage data from unit
        If MR310.OnTimeout Then Exit Sub 'Exit if unsuccessful
        ' A count of 2048 maps to 0 V, and each 2048 counts either side spans 12 V. For example,
        ' 3072 gives 6.00 and 0 gives -12.00.
        txtDACVoltage.Text = ((AnalogData - 2048) / 2048 * 12).ToString("0.00")  'convert data to voltage and display

        ' The raw current count is offset by 4 before scaling.
        AnalogData = CInt(Val(MR310.CurrentDac)) + 4                             'retrieve current data from unit
        If MR310.OnTimeout Then Exit Sub 'Exit if unsuccessful
        ' For example, a raw 2726 becomes 2730, and 2730 / 4095 * 24 gives 16.00.
        txtDACCurrent.Text = ((AnalogData) / 4095 * 24).ToString("0.00")        'convert data to current and display
        grpDACS.Refresh()
    End Sub
    Private Sub btnGetDACS_Click(sender As System.Object, e As System.EventArgs) Handles btnGetDACS.Click
        Get_Dac()
        Get_Period()
    End Sub
    ''' <summary>
    ''' Maps pot steps linearly from 1000 at step 0 to 21000 at step 128.
    ''' </summary>
    Private Function CalcPot(ByVal PotSetting As Integer) As Double
        Return 156.25 * PotSetting + 1000                               'Datasheet
    End Function
    Private Function InputCurrent(ByVal AmpOut As Single, ByVal Gain As Single) As Single
        InputCurrent = AmpOut / (50000 * 10 * Gain)                     'Datasheet
    End Function

    Private Function Inputpower(Iin As Double) As Double
        Inputpower = 10 * Math.Log10((Iin * 2 / 0.001))                 'Datasheet
    End Function


    Private Sub Diagnostics_VisibleChanged(sender As System.Object, e As System.EventArgs) Handles Me.VisibleChanged
        ' Without an MR310 object the handler exits before the calibration check as well.
        If Me.MR310 Is Nothing Then Exit Sub                        'verify MR310 exists
        If Me.Visible = True And MR310.ok = True Then               'Verify Comm Port is correct, show Version dependent Parameters
            ' The version-dependent controls are updated only when the port works, while the
            ' calibration field below is decided in every case.
            Version = Val(MR310.Version)
            If Version >= 2 Then
                lblPWRLevelA.Visible = True
                lblPWRLevelB.Visible = True
                lblXMTPowerA.Visible = True
                lblXMTPowerB.Visible = True
                txtPowerLevelA.Visible = True
                txtPowerLevelB.Visible = True
                tbarOffset.Visible = True
            Else
                lblPWRLevelA.Visible = False
                lblPWRLevelB.Visible = False
                lblXMTPowerA.Visible = False
                lblXMTPowerB.Visible = False
                txtPowerLevelA.Visible = False
                txtPowerLevelB.Visible = False
                tbarOffset.Visible = False
                btnSaveConfig.Visible = False
                btnRestoreConfig.Visible = False
            End If
            TimerVisibility(Version >= 2.2)
        End If

        ' The single space default keeps the comparison below valid when no command-line argument
        ' is given.
        Dim Tmp As String = " "                                     'zappy S3 can be in Test Mode without MR310 HW
        If My.Application.CommandLineArgs.Count > 0 Then            'If a CommandLine was sent to application
            Tmp = My.Application.CommandLineArgs(0)                 'test for test-mode entry
        End If
        ' The calibration field is shown when the environment variable holds "MR310" or when the
        ' first command-line argument is exactly "TeSt".
        If Environment.GetEnvironmentVariable("ZappyPW") = "MR310" Or Tmp = "TeSt" Then
            ShowCalfield(True)                                      'Activate setup field if "MR310" is set
            '				or for Zappy when in Test Mode...
        Else
            ShowCalfield(False)                                     'Deactivate setup field otherwise
        End If
    End Sub

    ''' <summary>
    ''' gbCalibration is made visible in both states, and only tbarOffset and cbContinuous are
    ''' toggled.
    ''' </summary>
    Private Sub ShowCalfield(ByVal State As Boolean)
        If State = True Then
            gbCalibration.Visible = True
            tbarOffset.Visible = True
            cbContinuous.Visible = True
        Else
            gbCalibration.Visible = True
            tbarOffset.Visible = False
            cbContinuous.Visible = False
        End If
    End Sub

    Public Sub SaveToFile()
        ' Cancelling the project description dialog aborts the save before any device call is
        ' made.
        If ProjectDescription.ShowDialog = DialogResult.Cancel Then
            Exit Sub
        End If

        Dim TmpStr, DefaultName, FileName, FileExt, ExeName, Seriennummer As String
        Dim MyFileWriter As IO.StreamWriter
        Dim fs As IO.FileStream
        Seriennummer = MR310.SerialNumber
        ExeName = MR310.DeviceName
        ' For example, device "X" with serial "123" proposes "X-DIAG-123.TXT".
        DefaultName = ExeName + "-DIAG-" + Seriennummer + ".TXT"
        SaveFileDialog1.FileName = DefaultName
        SaveFileDialog1.Filter = ExeName + " Diagnostic (*.txt)|*.txt"
        Dim res As DialogResult = SaveFileDialog1.ShowDialog
        If res = DialogResult.OK Then
            Me.Refresh()
            FileName = SaveFileDialog1.FileName
            FileExt = System.IO.Path.GetExtension(FileName)
            ' ".TXT" is appended only when the chosen name has no extension.
            If FileExt = String.Empty Then FileName += ".TXT"
            DefaultPath = System.IO.Path.GetDirectoryName(SaveFileDialog1.FileName)

            Try
                fs = New IO.FileStream(FileName, IO.FileMode.Create)
                MyFileWriter = New IO.StreamWriter(fs)

                ' Each report row puts the label left-aligned in 22 characters, the value with its
                ' unit right-aligned in 10, then a 5-space gap and the limits text.
                Dim Lwidth As Integer = 22
                Dim Dwidth As Integer = 10
                Dim ColGap As Integer = 5
                Dim secondCol As Integer = 20
                Dim Col3 As String = " ".PadRight(ColGap)


                MyFileWriter.WriteLine(ExeName + " Diagnostic Report - ZAPPY V4.02")
                MyFileWriter.WriteLine("Date: " + Now.ToShortDateString() + "  Time: " + Now.ToShortTimeString())
                MyFileWriter.WriteLine(" ")
                TmpStr = "Project:  " + ProjectDescription.txtProjectName.Text
                MyFileWriter.WriteLine(TmpStr)
                ' The underline is made as long as the project line above it.
                MyFileWriter.WriteLine(String.Empty.PadRight(TmpStr.Length, "="))
                MyFileWriter.WriteLine(" ")
                MyFileWriter.WriteLine("Serienummer: " + Seriennummer + "     SW: " + MR310.Version)
                MyFileWriter.WriteLine(ProjectDescription.txtEncoderFunction.Text)

                MyFileWriter.WriteLine(" ")
                MyFileWriter.WriteLine("Channel A [1300nm] Receiver Data")
                MyFileWriter.WriteLine("--------------------------------")
                MyFileWriter.WriteLine(lblCHAPwr.Text.PadRight(Lwidth) + (txtCHAPWR.Text + "dB").PadLeft(Dwidth) + Col3 + lblCHAPWRLimit.Text)
                MyFileWriter.WriteLine(lblCHAGain.Text.PadRight(Lwidth) + txtCHAGain.Text.PadLeft(Dwidth) + Col3 + lblCHAGainLimits.Text)
                MyFileWriter.WriteLine(lblCHAAmpOut.Text.PadRight(Lwidth) + (txtCHAAmpOut.Text + "V").PadLeft(Dwidth) + Col3 + lblCHAAmpOutLimits.Text)
                MyFileWriter.WriteLine(lblXMTPowerA.Text.PadRight(Lwidth) + (txtPowerLevelA.Text + "%").PadLeft(Dwidth) + Col3 + lblPWRLevelA.Text)


                MyFileWriter.WriteLine(" ")
                MyFileWriter.WriteLine("Channel B [850nm] Receiver Data")
                MyFileWriter.WriteLine("-------------------------------")
                MyFileWriter.WriteLine(lblCHBPwr.Text.PadRight(Lwidth) + (txtCHBPWR.Text + "dB").PadLeft(Dwidth) + Col3 + lblCHBPWRLimit.Text)
                MyFileWriter.WriteLine(lblCHBGain.Text.PadRight(Lwidth) + txtCHBGain.Text.PadLeft(Dwidth) + Col3 + lblCHBGainLimits.Text)
                MyFileWriter.WriteLine(lblCHBAmpOut.Text.PadRight(Lwidth) + (txtCHBAmpOut.Text + "V").PadLeft(Dwidth) + Col3 + lblCHBAmpOutLimits.Text)
                MyFileWriter.WriteLine(lblXMTPowerB.Text.PadRight(Lwidth) + (txtPowerLevelB.Text + "%").PadLeft(Dwidth) + Col3 + lblPWRLevelB.Text)
                MyFileWriter.WriteLine(" ")
                ' Below 2.2 the report prints the RPM line, and from 2.2 on it prints the
                ' last-moved and last-calibrated times, matching what btnReceiverCheck displayed.
                ' The caution is written only while lblSLOWRPM is visible.
                If Version < 2.2 Then
                    MyFileWriter.WriteLine("Speed [RPM]".PadRight(Lwidth) + txtRPMDiag.Text.PadLeft(Dwidth) + Col3 + "Encoder should be turning min with 60RPM")
                    If lblSLOWRPM.Visible = True Then MyFileWriter.WriteLine("Caution: Encoder is not turning. Measurement result maybe invalid.")
                Else
                    MyFileWriter.WriteLine(lblLastMove.Text.PadRight(Lwidth) + txtLastMoved.Text.PadLeft(Dwidth) + " " + lblminsago.Text)
                    MyFileWriter.WriteLine(lblLastCald.Text.PadRight(Lwidth) + txtLastCald.Text.PadLeft(Dwidth) + " " + lblminsago.Text)
                    If lblSLOWRPM.Visible = True Then MyFileWriter.WriteLine("Caution: Encoder was not rotated since 2 hours, data may not be valid.")
                End If
                MyFileWriter.WriteLine(" ")
                MyFileWriter.WriteLine("Power Supply Values")
                MyFileWriter.WriteLine("------------------")
                MyFileWriter.WriteLine(lblREF25V.Text.PadRight(Lwidth) + (txtREF25V.Text + "V").PadLeft(Dwidth) + Col3 + lblREF25VLimits.Text)
                MyFileWriter.WriteLine(lblPWR5V.Text.PadRight(Lwidth) + (txtPWR5V.Text + "V").PadLeft(Dwidth) + Col3 + lblPWR5VLimits.Text)
                MyFileWriter.WriteLine(lblPWR12V.Text.PadRight(Lwidth) + (txtPWR12V.Text + "V").PadLeft(Dwidth) + Col3 + lblPWR12VLimits.Text)

                MyFileWriter.WriteLine(" ")
                MyFileWriter.WriteLine("Analog Output Values")
                MyFileWriter.WriteLine("----------------------------------")
                MyFileWriter.WriteLine(lblVoltageDAC.Text.PadRight(Lwidth) + txtDACVoltage.Text.PadLeft(Dwidth) + "V " + Col3 + "no diagnostic limits")
                MyFileWriter.WriteLine(lblCurrentDac.Text.PadRight(Lwidth) + txtDACCurrent.Text.PadLeft(Dwidth) + "mA" + Col3 + "no diagnostic limits")

                MyFileWriter.WriteLine(" ")
                MyFileWriter.WriteLine(ProjectDescription.txtNotes.Text)
                If Version < 2 Then                                             'FW2.0 and higher don't use Analysis anymore
                    If AnalyzeResults Is Nothing Then
                        MyFileWriter.WriteLine(" ")
                        MyFileWriter.WriteLine("Extended analysis was not run. ")
                    Else
                        MyFileWriter.WriteLine(" ")
                        MyFileWriter.WriteLine("Extended System Analysis:")
                        MyFileWriter.WriteLine("Channel A: " + AnalyzeResults(0).ToString("0.00") + "V  /  " + AnalyzeResults(1).ToString("0.00") + "V")
                        MyFileWriter.WriteLine("Channel B: " + AnalyzeResults(2).ToString("0.00") + "V  /  " + AnalyzeResults(3).ToString("0.00") + "V")
                    End If
                End If
                ' Any failure in UpLoadParameters is swallowed, so the report is still written
                ' with whatever the command table currently holds.
                Try
                    encoder.UpLoadParameters()
                Catch ex As Exception

                End Try

                MyFileWriter.WriteLine(" ")
                MyFileWriter.WriteLine(" ")
                MyFileWriter.WriteLine("PARAMETER SETTINGS")
                MyFileWriter.WriteLine("------------------")
                MyFileWriter.WriteLine(" ")
                For Each commandRow As DataRow In ZappyCommon.cmdTable.GetCmdTable.Rows
                    ' Each row writes column 0, column 1 zero-padded to three characters inside
                    ' "[0x...]", column 7 right-aligned, then column 4.
                    MyFileWriter.WriteLine(commandRow.Item(0).ToString.PadRight(secondCol) + "[0x" + commandRow.Item(1).ToString.PadLeft(3, "0") + "]" + commandRow.Item(7).ToString.PadLeft(Dwidth) + " " + commandRow.Item(4).ToString)
                Next
                ' Closing the writer also closes the underlying FileStream, while the error path
                ' closes only the stream.
                MyFileWriter.Close()
            Catch ex As Exception
                If fs IsNot Nothing Then fs.Close()
                Call MessageBox.Show("File by Name " + FileName + " was not saved", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
    End Sub

    Private Sub btnSaveReport_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveReport.Click
        SaveToFile()
    End Sub

    Private Sub Diagnostics_FA_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The save button stays disabled until DoAllTests has finished.
        btnSaveReport.Enabled = False                                   'disable button until End-of-Test
        Me.Visible = False                                              'control start-up problem related to zoom and autosize
    End Sub

    Private Sub btnHelp_Click(sender As System.Object, e As System.EventArgs) Handles btnHelp.Click
        ZappyCommon.helpdiag.Show()
        ZappyCommon.helpdiag.Top = -1
    End Sub


    ''' <summary>
    ''' PassCounter starts at 10, so the first voltage click after loading only increments it.
    ''' Because PassTimer is still the default date, that first click then resets the counter, and
    ''' the next click starts timing.
    ''' </summary>
    Dim PassCounter As Integer = 10
    Dim PassTimer As Date
    ''' <summary>
    ''' For example, clicks at 0, 1, 2, 3 and 4 seconds reach a count of 5 at second 4 and unlock
    ''' the calibration field. Any current-button click sets the counter back to 0.
    ''' </summary>
    Private Sub btn0V_Click(sender As System.Object, e As System.EventArgs) Handles btn0V.Click, btnM12V.Click, btn12V.Click

        'SAFETY measure to avoid accidently opening calibration routine
        If PassCounter = 0 Then PassTimer = Now                 'check to make sure 5 clicks with last click 3..6 seconds after the first click and within 15 seconds of start.
        PassCounter += 1
        Dim sec As Double = Int(Now.Subtract(PassTimer).TotalSeconds)

        ' More than 15 seconds since the first counted click restarts the count, and the next
        ' click sets a new start time.
        If sec > 15 Then PassCounter = 0
        If PassCounter = 5 And sec >= 3 And sec <= 6 Then ShowCalfield(True)    'Unlocks calibration pot
        'END of Safety measure

        txtDACCurrent.Text = CType(sender, Button).Tag
        ' The device must be in mode 2 before the DAC write below takes effect. btnResetMode is
        ' then offered to return to mode 0.
        MR310.OperatingMode = 2                                                 'DAC Output Mode
        If MR310.OnTimeout Then Exit Sub
        MR310.VoltageDAC = CType(sender, Button).Tag
        If MR310.OnTimeout Then Exit Sub
        btnResetMode.Visible = True
        btnGetDACS.PerformClick()
    End Sub

    Private Sub btn0mA_Click(sender As System.Object, e As System.EventArgs) Handles btn0mA.Click, btn4mA.Click, btn12mA.Click, btn20mA.Click
        PassCounter = 0                                                         'SAFETY measure to avoid accidently opening calibration routine
        txtDACCurrent.Text = CType(sender, Button).Tag
        MR310.OperatingMode = 2                                                 'DAC Output Mode
        If MR310.OnTimeout Then Exit Sub
        MR310.CurrentDac = CType(sender, Button).Tag
        If MR310.OnTimeout Then Exit Sub
        btnResetMode.Visible = True
        btnGetDACS.PerformClick()
    End Sub


    Private Sub btnResetMode_Click(sender As System.Object, e As System.EventArgs) Handles btnResetMode.Click
        MR310.OperatingMode = 0
        ' The mode is read back, so the reset button stays visible if the device did not confirm
        ' mode 0.
        If MR310.OperatingMode = 0 Then btnResetMode.Visible = False Else btnResetMode.Visible = True 'Leave button visible if Diag. Command fails 
    End Sub



    Private Sub cb850nm_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cb850nm.Click, cb1300nm.Click
        If MR310 Is Nothing Then Exit Sub
        If Not MR310.ok Then Exit Sub
        MR310.OperatingMode = 2                                                 'DAC Output Mode
        Dim Value As Integer
        ' 850 nm sets bit value 1 and 1300 nm adds 2, so both checked sends "3" and neither sends
        ' "0".
        If cb850nm.Checked Then Value = 1
        If cb1300nm.Checked Then Value += 2
        MR310.OpticalSource = Value.ToString
        btnResetMode.Visible = True
    End Sub

    Private Sub tbarOffset_ValueChanged(sender As System.Object, e As System.EventArgs) Handles tbarOffset.ValueChanged
        If MR310 Is Nothing Then Exit Sub
        If Not MR310.ok Then Exit Sub
        ' Every change of the trackbar value is sent to the device at once.
        MR310.PotMeterSpare = tbarOffset.Value.ToString
    End Sub

    Private Sub cbContinuous_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbContinuous.CheckedChanged
        ' While checked, each timer tick repeats the full receiver check.
        Timer1.Enabled = cbContinuous.Checked
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        btnReceiverCheck.PerformClick()
    End Sub

    Private Sub btnSaveConfig_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveConfig.Click
        ' Save and restore differ only in the coil number written, with 5 for save and 6 for
        ' restore, each set to 1.
        MR310.SendCommand(clsMR310ModBusUniversal.DataID.WriteCoil, 5, 1)
    End Sub

    Private Sub btnRestoreConfig_Click(sender As System.Object, e As System.EventArgs) Handles btnRestoreConfig.Click
        MR310.SendCommand(clsMR310ModBusUniversal.DataID.WriteCoil, 6, 1)
    End Sub

    Private Sub tbarCHA_Scroll(sender As Object, e As System.EventArgs) Handles tbarCHA.ValueChanged
        If UpdatePower Then Exit Sub
        If MR310 Is Nothing Then Exit Sub
        If Not MR310.ok Then Exit Sub
        ' The visibility of btnResetMode records whether mode 2 was already set, so the mode is
        ' switched only on the first manual change.
        If btnResetMode.Visible = False Then
            btnResetMode.Visible = True
            MR310.OperatingMode = 2                                             'DAC Output Mode
        End If

        ' The trackbar is inverted here as 127 - Value, mirroring the inversion btnReceiverCheck
        ' applies when it loads the trackbar.
        MR310.PotMeterPowerA = (127 - tbarCHA.Value).ToString
    End Sub

    Private Sub tbarCHB_Scroll(sender As Object, e As System.EventArgs) Handles tbarCHB.ValueChanged
        If UpdatePower Then Exit Sub
        If MR310 Is Nothing Then Exit Sub
        If Not MR310.ok Then Exit Sub
        If btnResetMode.Visible = False Then
            btnResetMode.Visible = True
            MR310.OperatingMode = 2                                             'DAC Output Mode
        End If
        MR310.PotMeterPowerB = (127 - tbarCHB.Value).ToString
    End Sub
End Class
