Imports BraviLin
Imports Xunit
Imports Zappy400

''' <summary>Zappy400's Diagnostics screen (uctrlDiagnostics_FA) against the MR320 stand-in.</summary>
Public Class Zappy400DiagnosticsTests

    ''' <summary>
    ''' Toolbar clicks go through ToolBar's OnButtonClick as a user's click does; the screen is then
    ''' taken from the form's controls.
    ''' </summary>
    Private Shared Function Diagnostics(ByVal f As frmZappy400) As uctrlDiagnostics_FA
        ' The screen's Load hides it on its first showing (its "start-up problem" line), so a user
        ' presses Diagnostics twice the first time.
        ClickToolbar(f.tbrMain, "Diagnostics")
        ClickToolbar(f.tbrMain, "Diagnostics")
        Return f.Controls.OfType(Of uctrlDiagnostics_FA).First
    End Function

    <Fact>
    Public Sub DoAllTestsFillsTheFieldsFromTheUnit()
        Using unit As New StandIn("MR320.txt", "tcp")
            ' Each test starts its own form against a fresh unit and disposes it before Using ends
            ' the unit.
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            Dim d As uctrlDiagnostics_FA = Diagnostics(f)
            ' Firmware 2.21: the receiver data come from the 10 diagnostic registers at 778.
            Assert.Equal("1.10", d.txtCHAAmpOut.Text)
            Assert.Equal("4.7", d.txtCHAGain.Text)
            Assert.Equal("-30.3", d.txtCHAPWR.Text)
            Assert.Equal("86.7", d.txtPowerLevelA.Text)
            Assert.Equal("12:30", d.txtLastMoved.Text)
            ' With firmware 2.21 the last-moved time shows and the slow-RPM label stays hidden.
            Assert.True(d.txtLastMoved.Visible)
            Assert.False(d.lblSLOWRPM.Visible)
            ' Voltages from the ADCs at 770-772, scaled by the 2.5 V reference.
            Assert.Equal("2.50", d.txtREF25V.Text)
            Assert.Equal("5.00", d.txtPWR5V.Text)
            Assert.Equal("12.00", d.txtPWR12V.Text)
            ' Period "5000:4" at 800-801, RPM from 5-6, the DACs at 776-777.
            Assert.Equal("4000.0", d.txtFrequency.Text)
            Assert.Equal("120.0", d.txtRPMDiag.Text)
            Assert.Equal("0.00", d.txtDACVoltage.Text)
            Assert.Equal("20.00", d.txtDACCurrent.Text)
            Assert.True(d.btnSaveReport.Enabled)
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub ReceiverCheckBelowFirmware22ReadsPotsAndAdcs()
        ' This file plays a unit below firmware 2.2, so the receiver check takes the pots and
        ' ADCs.
        Using unit As New StandIn("MR320-fw21.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            Dim d As uctrlDiagnostics_FA = Diagnostics(f)
            Assert.Equal("0.98", d.txtCHAAmpOut.Text)                    ' ADC 768 = 800
            Assert.Equal("1.00", d.txtCHBAmpOut.Text)                    ' ADC 769 = 820
            Assert.False(d.txtLastMoved.Visible)
            Assert.False(d.lblSLOWRPM.Visible)                           ' 120 RPM: turning
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub OutputButtonsDriveTheDacsUntilResetToNormal()
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            Dim d As uctrlDiagnostics_FA = Diagnostics(f)
            ' The 12 V button sets register 261 (&H105) to 2 and DAC register 776 to 3754, the
            ' shown DAC voltage becomes 10.00, and btnResetMode appears.
            d.btn12V.PerformClick()
            Assert.True(unit.Saw("reg 261 = 2"))
            Assert.True(unit.Saw("reg 776 = 3754"))
            Assert.Equal("10.00", d.txtDACVoltage.Text)
            Assert.True(d.btnResetMode.Visible)
            ' The 4 mA button writes 682 to DAC register 777, shown as 4.02.
            d.btn4mA.PerformClick()
            Assert.True(unit.Saw("reg 777 = 682"))
            Assert.Equal("4.02", d.txtDACCurrent.Text)
            ' Reset writes 0 to register 261 and hides the reset button again.
            d.btnResetMode.PerformClick()
            Assert.True(unit.Saw("reg 261 = 0"))
            Assert.False(d.btnResetMode.Visible)

            Click(d.cb850nm)                                     ' both are on from the start
            ' Unchecking 850 nm leaves 2 in register 780 and then unchecking 1300 nm leaves 0, so
            ' the 1300 nm box alone stands for the value 2.
            Assert.True(unit.Saw("reg 780 = 2"))
            Click(d.cb1300nm)
            Assert.True(unit.Saw("reg 780 = 0"))
            ' Setting the trackbar's Value writes at once: 100 on channel A becomes 27 in register
            ' 787.
            d.tbarCHA.Value = 100
            Assert.True(unit.Saw("reg 787 = 27"))
            ' Save and Restore Config set coils 5 and 6.
            d.btnSaveConfig.PerformClick()
            Assert.True(unit.Saw("coil 5 = True"))
            d.btnRestoreConfig.PerformClick()
            Assert.True(unit.Saw("coil 6 = True"))
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub CalibrationFieldShowsAfterFiveTimedClicksOrWithZappyPW()
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            Dim d As uctrlDiagnostics_FA = Diagnostics(f)
            Assert.False(d.tbarOffset.Visible)
            ' Five clicks within a second are too fast.
            For i As Integer = 1 To 6
                d.btn0V.PerformClick()
            Next
            Assert.False(d.tbarOffset.Visible)
            ' A current button starts the count again; the fifth voltage click 3 s after the first unlocks.
            d.btn0mA.PerformClick()
            ' The start is taken after the current button reset the count, so the sleep puts the
            ' fifth voltage click about 3.2 s after the first.
            Dim start As DateTime = Now
            For i As Integer = 1 To 4
                d.btn0V.PerformClick()
            Next
            Threading.Thread.Sleep(CInt(3200 - (Now - start).TotalMilliseconds))
            d.btn0V.PerformClick()
            Assert.True(d.tbarOffset.Visible)
            Assert.True(d.cbContinuous.Visible)

            ' Leaving and re-entering Diagnostics with ZappyPW set to "MR310" shows the continuous
            ' box; Finally clears the variable so later tests run without it.
            ClickToolbar(f.tbrMain, "Home")
            Environment.SetEnvironmentVariable("ZappyPW", "MR310")
            Try
                ClickToolbar(f.tbrMain, "Diagnostics")
                Assert.True(d.cbContinuous.Visible)
            Finally
                Environment.SetEnvironmentVariable("ZappyPW", Nothing)
            End Try
            ' Continuous Update reruns the receiver check every second.
            d.cbContinuous.Checked = True
            ' The field is cleared so only a rerun of the receiver check can refill it; Pump keeps
            ' messages flowing for up to 10 s so the timer can fire.
            d.txtCHAAmpOut.Clear()
            Assert.True(Pump(Function() d.txtCHAAmpOut.Text = "1.10"))
            d.cbContinuous.Checked = False
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub SaveReportWritesTheValuesAndTheParameterTableOfTheNewConnection()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath, "zappy-report-" & Guid.NewGuid.ToString("N") & ".TXT")
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            ' Two presses disconnect and reconnect; Pump waits until the button text shows the
            ' link is up again.
            f.btnConnect.PerformClick()
            f.btnConnect.PerformClick()
            Pump(Function() f.btnConnect.Text = "Disconnect !")
            ' The unit's slits change after the reconnect; the report must upload them anew.
            Dim other As New clsMR310ModBusUniversal
            other.DeviceAddress = 234
            other.InitPortTCP_IP("127.0.0.1")
            other.Resolution = "720"
            other.Close()

            Dim d As uctrlDiagnostics_FA = Diagnostics(f)
            ' The report first shows the project dialog; its answer sets the name, arms the
            ' file-dialog answer and then presses Continue, which opens that file dialog.
            AnswerNextDialog(Sub(p)
                                 CType(p, Project_Beschreibung).txtProjectName.Text = "Line 4"
                                 ChooseFile(file)
                                 CType(p, Project_Beschreibung).btnContinue.PerformClick()
                             End Sub)
            d.btnSaveReport.PerformClick()
            Dim report As String = IO.File.ReadAllText(file)
            Assert.Contains("Project:  Line 4", report)
            Assert.Contains("-30.3dB", report)
            Assert.Contains("12.00V", report)
            ' Register 0x272 must show 720, the value the second client wrote, not one read before
            ' the reconnect.
            Assert.Matches("Encoder Slits +\[0x272\] +720 slits", report)
            f.Dispose()
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub HelpShowsTheDiagnosticsHelpFile()
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            Diagnostics(f).btnHelp.PerformClick()
            Assert.True(helpdiag.Visible)
            Assert.Contains("The receiver check shows", helpdiag.TextBoxHelp.Text)
            helpdiag.Close()
            f.Dispose()
        End Using
    End Sub
End Class
