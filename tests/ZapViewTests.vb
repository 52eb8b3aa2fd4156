Imports BraviLin
Imports Xunit
Imports ZapView

''' <summary>ZapView's classes that run without WPF: the parameter file and the diagnostic report, against the MR330 stand-in.</summary>
Public Class ZapViewTests

    ''' <summary>
    ''' Opens the MR330 driver on the unit's pty at 57600 baud and requires an answering MR unit
    ''' before the test goes on.
    ''' </summary>
    Private Shared Function Connect(ByVal Unit As StandIn) As clsMR330ModBusCommands
        Dim m As New clsMR330ModBusCommands
        m.Initport(Unit.PortName, 57600)
        Assert.True(m.IsUnitReady)
        Return m
    End Function

    <Fact>
    Public Sub ParameterFileIsSavedAndLoadedBackIntoTheUnit()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath, "zapview-test-" & Guid.NewGuid.ToString("N") & ".PAR")
        Using unit As New StandIn("MR330.txt", "rtu")
            Dim m As clsMR330ModBusCommands = Connect(unit)
            Dim save As New clsSaveParameters
            save.SetMR330 = m
            ' ChooseFile arms a timer before the call, because SaveUserParameters blocks in its
            ' modal file dialog; the timer fills in the name and presses Save or Open.
            ChooseFile(file)
            save.SaveUserParameters()
            Dim lines As String() = IO.File.ReadAllLines(file)
            Assert.Contains("Serial Number: 4711", lines)
            ' Parameter lines are register, value padded to six places, then the command name.
            Assert.Contains("&H200,     1,  R200_VoltageMode", lines)

            ' A changed value is written; a heading, an unknown register and a value that is no
            ' number are not.
            IO.File.WriteAllLines(file, lines.Select(Function(l) l.Replace("<begin> ", "<begin> " & vbCrLf & "Register,Value,Command").Replace("&H200,     1,", "&H200,     3,").Replace("&H204,     1,", "&H204,   abc,")).Concat({"&H7FF,     9,  none"}))
            ' The rewritten file adds a heading after "<begin> ", turns &H200 from 1 to 3, sets
            ' &H204 to "abc" and appends an &H7FF line.
            Dim load As New clsGetParameters
            load.SetMR330 = m
            ChooseFile(file)
            load.GetUserParameters()
            ' &H200 is 512; &H204 is 516 and &H7FF is 2047, and neither may appear as a write.
            Assert.True(unit.Saw("reg 512 = 3"))
            Assert.DoesNotContain(unit.Output, Function(l) l.StartsWith("reg 516 ") OrElse l.StartsWith("reg 2047 "))
            m.Close()
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub DiagnosticReportListsParametersStatusCountsAndTheScan()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath, "zapview-report-" & Guid.NewGuid.ToString("N") & ".TXT")
        Using unit As New StandIn("MR330.txt", "rtu")
            Dim m As clsMR330ModBusCommands = Connect(unit)
            Dim report As New clsDiagnosticReport
            report.SetMR330 = m
            ChooseFile(file)
            report.DiagosticReport()
            Dim text As String = IO.File.ReadAllText(file)
            Assert.Contains("Serial Number: 4711", text)
            Assert.Matches("&H400  R400_DeviceName\.+MR330", text)
            ' Function commands such as FC52_SaveEEPROM are left out of the report.
            Assert.DoesNotContain("FC52_SaveEEPROM", text)
            Assert.Matches("EEPROM Init\.+3", text)
            Assert.Contains("   0,10,   0", text)
            Assert.Contains(" 249,0, 430", text)                       ' a bit at location 499 marks the last bin
            m.Close()
        End Using
        IO.File.Delete(file)
    End Sub
    <Fact>
    Public Sub SerialDialogOpensThePortAndFindsTheUnit()
        Using unit As New StandIn("MR330.txt", "rtu")
            Dim m As New clsMR330ModBusCommands
            m.Initport("/dev/ttyUSB-none", 57600)                ' as MainWindow starts it, from settings
            Dim d As New frmSerialPort
            d.SetMR330 = m
            Dim shown As String = Nothing
            ' ShowDialog blocks, so the answer is armed first; it records the label as the dialog
            ' first shows, then picks the pty, opens the port and presses OK.
            AnswerNextDialog(Sub(f)
                                 shown = d.lblConnection.Text
                                 d.cbComPort.SelectedItem = unit.PortName
                                 d.txtDeviceAddr.Text = "300"          ' no address: the unit's stays
                                 d.btnOpen.PerformClick()
                                 d.OK_Button.PerformClick()
                             End Sub)
            d.ShowDialog()
            Assert.Equal("Disconnected !", shown)
            Assert.Equal("Ready !", d.lblConnection.Text)
            ' The dialog hands back the driver it was given, now connected.
            Assert.Same(m, d.SetMR330)
            Assert.True(m.IsConnected)
            m.Close()
        End Using
    End Sub
End Class
