Imports BraviLin
Imports Xunit

''' <summary>BraviLin's device drivers through their public members, against the device stand-in over the serial pair.</summary>
Public Class DriverTests

    ''' <summary>
    ''' Runs one MR330 driver through connecting, identity reads, the R000 read, a full list read,
    ''' single writes, function coils, error counts and the raw CCD read, checking each against
    ''' MR330.txt and the write lines the StandIn process prints.
    ''' </summary>
    <Fact>
    Public Sub MR330ConnectsReadsWritesAndScans()
        ' The "rtu" mode links a fresh /dev/ttyUSBn to the device process over a socat pty pair,
        ' so PortName is set only in the serial modes; leaving Using kills both processes.
        Using unit As New StandIn("MR330.txt", "rtu")
            Dim m As New clsMR330ModBusCommands
            m.Initport(unit.PortName, 57600)
            ' ComPortOpen only shows that the port opened; IsUnitReady below also needs an answer,
            ' and the next test shows an answering HBR01 unit still gives False.
            Assert.True(m.ComPortOpen)
            Assert.True(m.IsUnitReady)
            Assert.Equal("MR330", m.R400_DeviceName)
            Assert.Equal("1.10.3", m.R404_Version)
            Assert.Equal("4711", m.R408_SerialNumber)

            Dim statuses As New List(Of Short)
            ' The handler is attached before the R000 read, so the list proves that read raises
            ' StatusChanged exactly once, with &H302.
            AddHandler m.StatusChanged, Sub(s) statuses.Add(s)
            m.R000_Pos_Stat_Lvl_Async()
            Assert.Equal(123456, m.Position)
            Assert.Equal(45.0, m.Angle)
            Assert.Equal(480, m.Sys_Level)
            Assert.Equal({&H302S}, statuses)
            Assert.Equal("Sensor Disconnect", m.StatusGetDescription(CShort(m.Sys_Stat)))

            ' ListCommands builds the parameter list and ReadAll fills each entry's Value as text;
            ' FindItem then looks an entry up by register, so &H400 gives the name and &H201 gives
            ' "8192".
            Dim list = m.ListCommands
            m.ReadAll(list)
            Assert.Equal("MR330", clsMR330ModBusCommands.clsCommands.FindItem(&H400, list).Value)
            Assert.Equal("8192", clsMR330ModBusCommands.clsCommands.FindItem(&H201, list).Value)
            Dim mode As clsMR330ModBusCommands.clsCommands = clsMR330ModBusCommands.clsCommands.FindItem(&H200, list)
            ' Values are strings; WriteCmd sends the entry's Value to its Register, and the
            ' printed line uses the decimal number, &H200 being 512.
            mode.Value = "2"
            m.WriteCmd(mode)
            Assert.True(unit.Saw("reg 512 = 2"))

            Dim changed As New List(Of Integer), scales As New List(Of Integer)
            ' EventReport is switched on before the write whose ParameterChanged and
            ' VoltageScaleChanged events are counted.
            m.EventReport = True
            AddHandler m.ParameterChanged, Sub(r) changed.Add(r)
            AddHandler m.VoltageScaleChanged, Sub(s) scales.Add(s)
            ' A scale above 65535 goes to two registers, high word first: 70000 = 1 * 65536 +
            ' 4464, so 513 (&H201) gets 1 and 514 gets 4464, while the events report register
            ' &H201 once and the whole value 70000.
            m.R201_VoltScale = "70000"
            Assert.True(unit.Saw("reg 513 = 1"))
            Assert.True(unit.Saw("reg 514 = 4464"))
            Assert.Equal({&H201}, changed)
            Assert.Equal({70000}, scales)

            ' Each FC5n command sets coil n: FC52 coil 2, FC55 coil 5, FC56 coil 6, as the other
            ' tests show for FC53 and FC54.
            m.FC52_SaveEEPROM()
            m.FC55_ClearStatus()
            Assert.True(unit.Saw("coil 2 = True"))
            Assert.True(unit.Saw("coil 5 = True"))
            m.WriteCmd(list.First(Function(c) c.Cmd = "FC56_ClearErrCount"))   ' a function command from the list
            Assert.True(unit.Saw("coil 6 = True"))

            ' R040_ErrorCounts fills ErrorCount on the StatusList entries; the file gives entry 0
            ' three errors and entry 2 one.
            m.R040_ErrorCounts()
            Assert.Equal(3, m.StatusList(0).ErrorCount)
            Assert.Equal(1, m.StatusList(2).ErrorCount)
            Assert.Equal(24.0, m.R300_ADCRead(2))

            Dim ready As Integer
            ' ReadingReady is counted to prove that one R800_GetRawCCD_Data call raises it exactly
            ' once.
            AddHandler m.ReadingReady, Sub() ready += 1
            m.R800_GetRawCCD_Data()
            Assert.Equal(1, ready)
            ' The scan also updates Position and Sys_Level, replacing the 123456 and 480 read by
            ' R000 earlier.
            Assert.Equal(4096, m.Position)
            Assert.Equal(900, m.Sys_Level)
            Assert.Equal({10S, 20S, 30S}, m.CCD_Raw_Data.Take(3))
            m.Close()
            Assert.False(m.IsConnected)
        End Using
    End Sub

    <Fact>
    Public Sub UnitReadyNeedsANameBeginningWithMR()
        ' With no Initport call, IsUnitReady gives False on both drivers rather than throwing.
        Assert.False(New clsMR330ModBusCommands().IsUnitReady)          ' no port yet
        Assert.False(New clsHBridgeCommands().IsUnitReady)
        Using unit As New StandIn("HBridge.txt", "rtu")
            Dim m As New clsMR330ModBusCommands
            m.Initport(unit.PortName, 57600)
            Assert.True(m.ComPortOpen)
            Assert.False(m.IsUnitReady)                             ' "HBR01" answers, but is no MR unit
            Dim m4 As New clsMR430ModBusCommands
            ' The MR330 driver closes its port before the MR430 driver opens the same device name,
            ' so only one driver at a time exchanges frames with the unit.
            m.Close()
            m4.Initport(unit.PortName, 57600)
            Assert.False(m4.IsUnitReady)
            m4.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MR430ReadsItsListOnceAndAnyRegister()
        Using unit As New StandIn("MR430.txt", "rtu")
            Dim m As New clsMR430ModBusCommands
            m.Initport(unit.PortName, 57600)
            Assert.True(m.IsUnitReady)
            Assert.Equal("MR430", m.R400_DeviceName)
            m.R000_Pos_Stat_Lvl_Async()
            Assert.Equal(123456, m.Position)
            ' The list holds exactly one entry for register &H140.
            Assert.Single(m.ListCommands, Function(c) c.Register = &H140)
            m.ReadAll(m.ListCommands, 1000)
            Assert.Equal("3.01", clsMR430ModBusCommands.clsCommands.FindItem(&H404, m.ListCommands).Value)
            ' GetAnySingle returns one register's value: 235 for &H104 and 25 for &H106.
            Assert.Equal(235, m.GetAnySingle(235, &H104))
            Assert.Equal(25, m.GetAnySingle(235, &H106))
            ' The property setter writes at once: &H136 is 310, the register printed.
            m.R136_MaximumTurns = "6"
            Assert.True(unit.Saw("reg 310 = 6"))
            m.FC54_RestoreFactoyValues()
            Assert.True(unit.Saw("coil 4 = True"))
            m.WriteCmd(m.ListCommands.First(Function(c) c.Cmd = "FC55_ClearStatus"))
            Assert.True(unit.Saw("coil 5 = True"))
            ' From here requests go to address 5, which nobody answers, so R334_EEBitFields
            ' reports False.
            m.DeviceAddress = 5                                         ' no unit answers
            Assert.False(m.R334_EEBitFields)
            m.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MR306ReadsReportAndSensorLevelsFromTheirRegisters()
        Using unit As New StandIn("MR306.txt", "rtu")
            Dim m As New clsMR306ModBusCommands
            m.Initport(unit.PortName, 57600)
            Assert.True(m.IsUnitReady)
            Assert.Equal("MR306", m.R400_DeviceName)
            Assert.Equal("1.10", m.R404_Version)
            ' One R000_Stat_Sens_Rep_Temp_Async call sets Report_Level, Sens_Level and Temperature
            ' together.
            m.R000_Stat_Sens_Rep_Temp_Async()
            Assert.Equal(300, m.Report_Level)
            Assert.Equal(700, m.Sens_Level)
            Assert.Equal(25, m.Temperature)
            ' Report_Level is cleared so that the next assertion holds only if R001_PositionAsync
            ' reads it again.
            m.Report_Level = 0
            m.R001_PositionAsync()
            Assert.Equal(300, m.Report_Level)
            ' Likewise R001_PositionAngleAsync brings back Sens_Level 700.
            m.R001_PositionAngleAsync()
            Assert.Equal(700, m.Sens_Level)
            m.ReadAll(m.ListCommands)
            Assert.Equal("1000", clsMR306ModBusCommands.clsCommands.FindItem(&H201, m.ListCommands).Value)
            ' Register 2 carries the same 700 as a list entry.
            Assert.Equal("700", clsMR306ModBusCommands.clsCommands.FindItem(2, m.ListCommands).Value)
            m.R200_VoltMode = "3"
            Assert.True(unit.Saw("reg 512 = 3"))
            m.FC56_ClearErrorCount()
            Assert.True(unit.Saw("coil 6 = True"))
            m.R040_ErrorCounts()
            Assert.Equal(2, m.StatusList(1).ErrorCount)
            m.WriteCmd(m.ListCommands.First(Function(c) c.Cmd = "FC53_RestoreFromEEPROM"))
            Assert.True(unit.Saw("coil 3 = True"))
            ' The unanswered read changes nothing: Report_Level keeps the 300 read earlier.
            m.DeviceAddress = 5                                         ' no unit answers: nothing changes
            m.R000_Stat_Sens_Async()
            Assert.Equal(300, m.Report_Level)
            Assert.False(m.R334_EEBitFields)
            m.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MR341ReadsTheAngleAndUploadsCalibrationData()
        Using unit As New StandIn("MR341.txt", "rtu")
            Dim m As New clsMR341ModBusCommands
            m.Initport(unit.PortName, 57600)
            Assert.True(m.IsUnitReady)
            Assert.Equal("MR341", m.R400_DeviceName)
            ' One R000 call sets Angle, Sys_Level and PosRaw together.
            m.R000_Stat_Angle_Lvl_Pos_Async()
            Assert.Equal(1800.0, m.Angle)
            Assert.Equal(650, m.Sys_Level)
            Assert.Equal(1234, m.PosRaw)
            m.ReadAll(m.ListCommands)
            Assert.Equal("4714", clsMR341ModBusCommands.clsCommands.FindItem(&H408, m.ListCommands).Value)
            Dim pages As New List(Of Integer)
            AddHandler m.CalDataWrite, Sub(p) pages.Add(p)
            ' CalDataWrite reports pages 1 to 16, so each page carries 1024 / 16 = 64 values and
            ' the last page starts with value 15 * 64 = 960, at register 2048 (&H800).
            m.R800_SetCalData(Enumerable.Range(0, 1024).Select(Function(i) CShort(i)).ToArray)
            Assert.Equal(Enumerable.Range(1, 16), pages)
            Assert.True(unit.Saw("reg 2048 = 960"))                 ' the last page's first value
            m.FC52_SaveEEPROM()
            Assert.True(unit.Saw("coil 2 = True"))
            Dim statuses As New List(Of Short)
            AddHandler m.StatusChanged, Sub(s) statuses.Add(s)
            ' StatusChanged is hooked just before the reads to address 5, so an empty list proves
            ' unanswered reads raise no status and leave Angle at 1800.
            m.DeviceAddress = 5                                         ' no unit answers: nothing changes
            m.R000_Pos_Stat_Async()
            m.R001_AngleAsync()
            Assert.Equal(1800.0, m.Angle)
            Assert.Empty(statuses)
            m.Close()
        End Using
    End Sub

    <Fact>
    Public Sub HBridgeReadsSpeedAndUploadsOneCalibrationPage()
        Using unit As New StandIn("HBridge.txt", "rtu")
            Dim m As New clsHBridgeCommands
            m.Initport(unit.PortName, 57600)
            Assert.True(m.IsUnitReady)
            Assert.Equal("HBR01", m.R400_DeviceName)
            m.R000_Stat_Angle_Lvl_Pos_Async()
            Assert.Equal(1800.0, m.Angle)
            Assert.Equal("2000", m.R004_SpeedPeriod)
            Assert.Equal("1500", m.R007_SpeedRPM)
            ' One page of 64 values from 100 to 163 goes to registers 2048 onward, so the last
            ' value, 163, lands at 2048 + 63 = 2111.
            m.R800_SetCalDataSingle(Enumerable.Range(100, 64).Select(Function(i) CShort(i)).ToArray)
            Assert.True(unit.Saw("reg 2111 = 163"))
            ' Unlike the MR330 driver, this one writes the voltage scale to a single register:
            ' 1800 goes to 513 (&H201) alone.
            Assert.Equal("3600", m.R201_VoltScale)
            m.R201_VoltScale = "1800"
            Assert.True(unit.Saw("reg 513 = 1800"))
            m.FC53_RestoreEEPROM()
            Assert.True(unit.Saw("coil 3 = True"))
            m.DeviceAddress = 5                                         ' no unit answers
            Assert.False(m.R334_EEBitFields)
            m.Close()
        End Using
    End Sub

    <Fact>
    Public Sub InconReadsTheAngleAndAnyRegister()
        Using unit As New StandIn("Incon.txt", "rtu")
            Dim m As New clsIncon
            m.Initport(unit.PortName, 57600)
            Assert.True(m.ComPortOpen)
            Assert.True(m.IsUnitReady)
            Assert.Equal(12.5F, m.GetAngle)
            Assert.Equal(820, m.GetAnySingle(2))
            Assert.Equal(150, m.GetAnySingle(3))
            Assert.Equal(1, m.OperatingMode)
            ' OperatingMode goes to register &H1000 (4096), R003_SetPosition to register 3.
            m.OperatingMode = 2
            Assert.True(unit.Saw("reg 4096 = 2"))
            m.R003_SetPosition = "90"
            Assert.True(unit.Saw("reg 3 = 90"))
            Assert.Equal("820", m.R002_Amplitude)
            ' The handler and EventReport are set before the three reads below, which leave the
            ' statuses 1, 0 and &H21 in that order, and Sys_Stat keeps the last.
            Dim statuses As New List(Of Short)
            AddHandler m.StatusChanged, Sub(s) statuses.Add(s)
            m.EventReport = True
            m.DeviceAddress = 5                                         ' no unit answers: a timeout
            m.GetAnySingle(2)
            m.DeviceAddress = 128
            m.GetAnySingle(2)
            m.Close()
            m.GetAnySingle(2)                                           ' a closed port: an error
            Assert.Equal({1S, 0S, &H21S}, statuses)
            Assert.Equal(&H21, m.Sys_Stat)
        End Using
    End Sub

    <Fact>
    Public Sub MR310DriverReadsTheEncoderAndItsPeriod()
        ' The version's last register is erased (all ones).
        Dim data As String = IO.Path.Combine(IO.Path.GetTempPath, "mr320-erased-" & Guid.NewGuid.ToString("N") & ".txt")
        ' The copy goes to a unique temp file so MR320.txt stays untouched; it is deleted after
        ' Using.
        IO.File.WriteAllText(data, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MR320.txt")) & vbLf & "reg &H407 &HFFFF" & vbLf)
        Using unit As New StandIn(data, "rtu")
            Dim m As New clsMR310ModBusCommands
            ' The address is set before InitPort, as the MR320 data are read at address 234
            ' throughout these tests.
            m.DeviceAddress = 234
            m.InitPort(unit.PortName)
            Assert.True(m.Connected)
            Assert.True(m.IsUnitReady)
            Assert.Equal("MR320", m.DeviceName)
            ' StartsWith rather than Equal, since the erased register may add text after "2.21".
            Assert.StartsWith("2.21", m.Version)
            Assert.Equal("12345", m.EncoderCount)
            Assert.Equal("0.250", m.EncoderPeriodMS)                  ' 5000 / 4 * 0.0002
            Dim received As New List(Of String)
            AddHandler m.ReceiveString, Sub(t) received.Add(t)
            m.CounterPreset = "5"
            ' CounterPreset goes to register 522 (&H20A).
            Assert.True(unit.Saw("reg 522 = 5"))
            ' A Modbus RTU write-single-register reply is address, function, two register bytes,
            ' two value bytes and a two-byte CRC; ReceiveString gives them as space-separated
            ' text.
            Assert.Equal(8, received.Last.Trim.Split(" "c).Length)   ' the reply to a write is 8 bytes
            m.SaveEEPROM()
            Assert.True(unit.Saw("coil 2 = True"))
            m.DeviceAddress = 5                                         ' a failed read keeps the slits
            m.Resolution.ToString()
            m.DeviceAddress = 234
            m.EncoderPeriodMS.ToString()
            Assert.Equal(666.67, m.EncRPM, 2)                           ' 60000 / 0.25 s / 360
            m.Close()
        End Using
        IO.File.Delete(data)
    End Sub

    <Fact>
    Public Sub FlukeIdentifiesAndWaitsOutAnOverload()
        Using unit As New StandIn("Fluke.txt", "fluke")
            Dim meter As New clsFluke
            Dim results As New List(Of String)
            ' MeterResult is hooked before InitPort so every result text from connecting onward is
            ' collected.
            AddHandler meter.MeterResult, Sub(r) results.Add(r)
            meter.InitPort(unit.PortName)
            Assert.True(meter.Connected)
            Assert.StartsWith("FLUKE 45", meter.Identification)
            ' The culture is changed only around GetValue and restored in Finally, so later code
            ' runs with the previous culture.
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")   ' "," is its decimal point
            Try
                Assert.Equal(1.2345, meter.GetValue)                    ' the first answer is an overload
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Assert.Equal("VDC", meter.GetUnit)
            Assert.StartsWith("VDC,NONE,AUTO", meter.GetQDDA)
            Assert.Contains("Ok!", results)
            meter.Close()
        End Using
    End Sub

    <Fact>
    Public Sub FlukeGivesUpOnALastingOverloadAndOnSilence()
        Dim data As String = IO.Path.Combine(IO.Path.GetTempPath, "fluke-ol-" & Guid.NewGuid.ToString("N") & ".txt")
        ' The file's only reading, +9.9999E+9, carries the OL flag, so the meter never leaves
        ' overload.
        IO.File.WriteAllLines(data, {"baud 115200", "id FLUKE 45, V1.6, 1234567", "reading +9.9999E+9,VDC,OL"})
        Using unit As New StandIn(data, "fluke")
            Dim meter As New clsFluke
            meter.InitPort(unit.PortName)
            ' GetValue runs on a task so that a wait that never ended fails after 20 s instead of
            ' hanging the run.
            Dim value As Task(Of Double) = Task.Run(Function() meter.GetValue)
            Assert.True(value.Wait(20000))                              ' the meter stays in overload
            ' Giving up, the driver returns the overload reading itself: 9.9999E+9 = 9999900000.
            Assert.Equal(9999900000.0, value.Result)
            ' Silence kills the device process but keeps the pty pair, so the port stays open and
            ' requests time out.
            unit.Silence()
            Assert.Equal(0.0, meter.GetValue)                           ' a timeout reads as 0
            Assert.Equal("T", meter.Identification)
            meter.Close()
        End Using
        IO.File.Delete(data)
    End Sub
End Class
