Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports WSMBS

''' <summary>
''' Drives one device over a serial Modbus RTU link through a WSMBSControl, exposing each device
''' register or coil as a property or method that reads or writes it on the spot. Register and coil
''' traffic passes through private helpers that probe the port with PortAvailable, wait on the
''' shared ComActive flag, call the library with the shared Registers buffer, leave text in
''' RcvString and then call ComAnalysis to raise the AckNack, SendString and ReceiveString events
''' and release the flag; GetMultiRegister skips the flag and ComAnalysis and raises AckNack itself.
''' Initport must run first so that WSMBS1 exists, and IsUnitReady then confirms the device by its
''' name. The nested clsCommands table lists the registers that ReadAll and WriteCmd walk
''' generically, and clsStatus entries hold the error counters that R040_ErrorCounts fills.
''' </summary>
Public Class clsMR330ModBusCommands
    ''' <summary>
    ''' Created by the first InitializePort call and reused afterwards; until then PortAvailable
    ''' fails and every helper returns without touching the device.
    ''' </summary>
    Private WithEvents WSMBS1 As WSMBSControl
    Dim iComPortName As String
    ''' <summary>
    ''' Used by the parameterless Initport unless the Baudrate property or the two-argument Initport
    ''' has changed it.
    ''' </summary>
    Dim iBaudrate As Integer = 57600
    Const CRLF As String = vbCrLf

    Private ReturndDeviceAddress As Byte
    ''' <summary>
    ''' Holds the outcome of the latest library call and is shared by all helpers; callers such as
    ''' IsUnitReady and R000_Pos_Stat_Async read it after a helper returns. A helper that exits
    ''' early because the port is unavailable or busy leaves the previous value in place.
    ''' </summary>
    Private Result As Result
    ''' <summary>
    ''' Last status word read from register 0; LastStatus keeps the one before it, and StatusChanged
    ''' is raised only when the two differ.
    ''' </summary>
    Dim Status As Short
    Dim LastStatus As Short = 0
    ''' <summary>
    ''' Set from register 5 by R000_Pos_Stat_Lvl_Async and from the video peak height by
    ''' R800_Raw_CCD_Data.
    ''' </summary>
    Public AmplitudeLevel As Short

    ''' <summary>
    ''' Modbus slave ID placed in every request through DeviceAddress; the default is 235 until a
    ''' caller sets the property.
    ''' </summary>
    Private iDeviceAddress As Byte = 235

    Private VersionLevel As Double

    ''' <summary>
    ''' Gates the ParameterChanged event that ReportRegisterWrite raises after register writes.
    ''' </summary>
    Private DoEventReport As Boolean

    ''' <summary>
    ''' Text result of the latest read; ComAnalysis replaces it with "err" when a call fails, and
    ''' most public getters return it as is.
    ''' </summary>
    Private RcvString As String
    Private TimeExpired As String = "Nothing!"
    Private TrimChars() As Char = New Char(4) {Chr(13), Chr(10), "<", ">", " "}
    Public OnTimeout As Boolean
    Public ok As Boolean
    ''' <summary>
    ''' Set only by IsUnitReady after a successful name check, and cleared by Close or by
    ''' AccessError when the control does not exist.
    ''' </summary>
    Private iIsConnected As Boolean
    ''' <summary>
    ''' Mirrors whether the last WSMBS1.Open returned SUCCESS; Close does not reset it.
    ''' </summary>
    Private iComPortOpen As Boolean
    Public ReportErrors As Boolean = True


    Public ReadOnly Property IsConnected As Boolean
        Get
            Return iIsConnected
        End Get
    End Property
    Public ReadOnly Property ComPortOpen As Boolean
        Get
            Return iComPortOpen
        End Get
    End Property

    ''' <summary>
    ''' Raised by AccessError whenever a library call throws.
    ''' </summary>
    Public Event Disconnected()
    Public Event Time_Out(ByVal Source As String)
    Public Event SendString(ByVal SerialStrg As String)
    Public Event ReceiveString(ByVal SerialStrg As String)
    ''' <summary>
    ''' Raised only when a freshly read status word differs from LastStatus, so repeated identical
    ''' readings stay silent.
    ''' </summary>
    Public Event StatusChanged(ByVal Status As Short)
    ''' <summary>
    ''' Raised after each helper call with the library's last error text, whether the call succeeded
    ''' or not.
    ''' </summary>
    Public Event AckNack(ByVal AckstrgStrg As String, ByVal Errnum As Integer)
    ''' <summary>
    ''' Raised after a register write only while EventReport is True; the argument is the register
    ''' address just written.
    ''' </summary>
    Public Event ParameterChanged(ByVal RegCmd As Integer)
    ''' <summary>
    ''' Raised at the end of R800_Raw_CCD_Data once the header fields and CCD_Data hold the new
    ''' trace.
    ''' </summary>
    Public Event ReadingReady()
    Public Event VoltageScaleChanged(ByVal Scale As Integer)
    Public Event VoltageModeChanged(ByVal Mode As Integer)
    Public Event CurrentScaleChanged(ByVal Scale As Integer)
    Public Event CurrentModeChanged(ByVal Mode As Integer)
    Public Event MaxTurnsChanged(ByVal Mode As Integer)
    Public Event ResolutionChanged(ByVal CountResolution As Integer)


    ''' <summary>
    ''' Set to True by ComAnalysis on any failed call; only IsUnitReady sets it back to False, so it
    ''' stays True across later successful calls.
    ''' </summary>
    Public Timeout As Boolean = False 'true, refresh not during another refresh
    ''' <summary>
    ''' Busy flag shared by the helpers: they set it before a library call and ComAnalysis clears it
    ''' afterwards; ComIsBusy waits on it so that a second access does not start while one is in
    ''' progress.
    ''' </summary>
    Public ComActive As Boolean = False
    Public Position As Integer
    Public Angle As Double
    'Setup
    Public CCD_Count As Integer = 250
    ''' <summary>
    ''' A Visual Basic array bound is the upper index, so these arrays hold CCD_Count + 1 = 251
    ''' elements. They are sized once when the object is built, so a later change to CCD_Count does
    ''' not resize them.
    ''' </summary>
    Public CCD_Data(CCD_Count) As Short
    Public Edge_Data(CCD_Count) As Integer
    Public Peaks_Data(CCD_Count) As Integer

    'Trace Header
    Public Act_BitCode As Short
    ''' <summary>
    ''' These trace header fields are filled by R800_Raw_CCD_Data from header registers 24 to 34.
    ''' The register order differs from the order declared here: the two video peak values come
    ''' last, at 33 and 34.
    ''' </summary>
    Public Act_Coarse As Short
    Public Act_Position As Short
    Public Act_Pixel_Offset As Short
    Public Act_Video_PeakY As Short
    Public Act_Video_PeakX As Short
    Public Act_Cal_Task As Short
    Public Act_Turns As Short
    Public Act_Baseline As Short
    Public Act_SmoothFact As Short
    Public Act_Sensor_Status As Short
    ''' <summary>
    ''' Twelve elements each (bound 11); header registers 0 to 11 go to Act_PeakPos and registers 12
    ''' to 23 go to Act_BitLocation.
    ''' </summary>
    Public Act_PeakPos(11) As Short
    Public Act_BitLocation(11) As Short

    ''' <summary>
    ''' Entry order matters: StatusRefreshList maps register i of the error-count block to the i-th
    ''' entry, so entries must stay in the order InitializeStatus adds them.
    ''' </summary>
    Private lstStatus As New List(Of clsStatus)
    ''' <summary>
    ''' Built once by the constructor from clsCommands.BuildList and handed out through
    ''' ListCommands; ReadAll fills the Value of each entry.
    ''' </summary>
    Private WithEvents lstCommands As ObservableCollection(Of clsCommands)

    ''' <summary>
    ''' Builds the status and command tables only; no port is opened until Initport is called.
    ''' </summary>
    Public Sub New()
        InitializeStatus()
        lstCommands = clsCommands.BuildList()
    End Sub

    Public ReadOnly Property ListCommands() As ObservableCollection(Of clsCommands)
        Get
            Return lstCommands
        End Get
    End Property

    ''' <summary>
    ''' Each status number is a group offset ORed with an index within the group, for example
    ''' &amp;H200 Or &amp;H3 gives &amp;H203, "Voltage Reference". The four groups hold 5, 7, 6 and
    ''' 6 entries, 24 in all, which matches the 24 registers that R040_ErrorCounts reads.
    ''' </summary>
    Private Sub InitializeStatus()
        Dim Offst As Short = &H100S

        lstStatus.Add(New clsStatus(&H1S Or Offst, "EEPROM Init", 0))
        lstStatus.Add(New clsStatus(&H2S Or Offst, "EEPROM Checksum", 0))
        lstStatus.Add(New clsStatus(&H3S Or Offst, "EEPROM CS Low Bank", 0))
        lstStatus.Add(New clsStatus(&H4S Or Offst, "EEPROM CS High Bank", 0))
        lstStatus.Add(New clsStatus(&H5S Or Offst, "EEPROM Bad Value", 0))

        Offst = &H200S
        lstStatus.Add(New clsStatus(&H1S Or Offst, "Bad Hardware", 0))
        lstStatus.Add(New clsStatus(&H2S Or Offst, "Bad Firmware", 0))
        lstStatus.Add(New clsStatus(&H3S Or Offst, "Voltage Reference", 0))
        lstStatus.Add(New clsStatus(&H4S Or Offst, "Voltage 5V", 0))
        lstStatus.Add(New clsStatus(&H5S Or Offst, "Voltage 12V", 0))
        lstStatus.Add(New clsStatus(&H6S Or Offst, "Voltage 24V", 0))
        lstStatus.Add(New clsStatus(&H7S Or Offst, "Voltage 24V too low", 0))

        Offst = &H300S
        lstStatus.Add(New clsStatus(&H1S Or Offst, "Sensor Not Paired", 0))
        lstStatus.Add(New clsStatus(&H2S Or Offst, "Sensor Disconnect", 0))
        lstStatus.Add(New clsStatus(&H3S Or Offst, "Sensor Read Error", 0))
        lstStatus.Add(New clsStatus(&H4S Or Offst, "Sensor 65000", 0))
        lstStatus.Add(New clsStatus(&H5S Or Offst, "Sensor 1024", 0))
        lstStatus.Add(New clsStatus(&H6S Or Offst, "Sensor Power Up", 0))

        Offst = &H400S
        lstStatus.Add(New clsStatus(&H1S Or Offst, "CMD Unknown Function", 0))
        lstStatus.Add(New clsStatus(&H2S Or Offst, "CMD Unknown Register", 0))
        lstStatus.Add(New clsStatus(&H3S Or Offst, "CMD Wrong Register Count", 0))
        lstStatus.Add(New clsStatus(&H4S Or Offst, "CMD Wrong Device Addr", 0))
        lstStatus.Add(New clsStatus(&H5S Or Offst, "CMD Wrong Value", 0))
        lstStatus.Add(New clsStatus(&H6S Or Offst, "CMD Checksum", 0))

    End Sub
    Public ReadOnly Property StatusList As List(Of clsStatus)
        Get
            Return lstStatus
        End Get
    End Property
    ''' <summary>
    ''' Copies counters from the Registers buffer into the status entries by position, so register i
    ''' pairs with the i-th entry added in InitializeStatus. With 24 registers read from &amp;H40,
    ''' Registers(5) lands on &amp;H201 "Bad Hardware", the first entry after the five EEPROM ones.
    ''' ErrorCount splits each value into an active flag and a count, and a NumRegs above 24 throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub StatusRefreshList(ByVal Regsiters() As Short, ByVal NumRegs As Short)
        Dim Loop1 As Integer
        For Loop1 = 0 To NumRegs - 1
            lstStatus(Loop1).ErrorCount = Registers(Loop1)
        Next

    End Sub
    ''' <summary>
    ''' Default property, so callers can write obj(ErrNum): a linear search by status number that
    ''' returns "" when no entry matches. For example obj(&amp;H402S) returns "CMD Unknown
    ''' Register".
    ''' </summary>
    Default Public ReadOnly Property StatusGetDescription(ByVal ErrNum As Short) As String
        Get
            For Each objStat As clsStatus In lstStatus
                If ErrNum = objStat.Number Then Return objStat.Description
            Next

            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Reuses an existing control by closing it first, because the line settings below are applied
    ''' before Open. The link is set to RTU framing, no parity, one stop bit and a 200 ms response
    ''' timeout. Only iComPortOpen reflects the Open result; the connected flag is left for
    ''' IsUnitReady to set.
    ''' </summary>
    Private Sub InitializePort()

        If WSMBS1 Is Nothing Then
            WSMBS1 = New WSMBSControl
        Else
            WSMBS1.Close()
        End If

        WSMBS1.BaudRate = iBaudrate
        WSMBS1.PortName = iComPortName
        WSMBS1.Mode = Mode.RTU
        WSMBS1.Parity = Parity.None
        WSMBS1.ResponseTimeout = 200
        WSMBS1.StopBits = 1

        WSMBS1.LicenseKey("YOUR-LICENSE-KEY")

        Result = WSMBS1.Open()

        If Result <> Result.SUCCESS Then
            iComPortOpen = False
        Else
            iComPortOpen = True
        End If

    End Sub
    ''' <summary>
    ''' Opens with the stored ComPortName and Baudrate, so ComPortName must be set beforehand.
    ''' </summary>
    Public Sub Initport()
        InitializePort()
    End Sub

    ''' <summary>
    ''' Stores the name and rate first so that later parameterless Initport calls reopen with the
    ''' same settings.
    ''' </summary>
    Public Sub Initport(ByVal PortName As String, ByVal Baudrate As Integer)
        iComPortName = PortName
        iBaudrate = Baudrate

        InitializePort()
    End Sub

    ''' <summary>
    ''' The connected flag is cleared before closing, so it is cleared even when WSMBS1 does not
    ''' exist yet and the Close call throws into the empty handler.
    ''' </summary>
    Public Sub Close()

        Try
            iIsConnected = False
            WSMBS1.Close()

        Catch ex As Exception

        End Try

    End Sub
    Private Sub SwitchPort()

        Close()

    End Sub

    ''' <summary>
    ''' Read on every request, so a new address takes effect on the next register access without
    ''' reopening the port.
    ''' </summary>
    Public Property DeviceAddress As Byte
        Get
            Return iDeviceAddress
        End Get
        Set(ByVal value As Byte)
            iDeviceAddress = value
        End Set
    End Property
    ''' <summary>
    ''' Takes effect only at the next Initport, which copies it into the control before Open.
    ''' </summary>
    Public Property ComPortName As String
        Get
            Return iComPortName
        End Get
        Set(ByVal value As String)
            iComPortName = value
        End Set
    End Property
    ''' <summary>
    ''' Takes effect only at the next Initport.
    ''' </summary>
    Public Property Baudrate As Integer
        Get
            Return iBaudrate
        End Get
        Set(ByVal value As Integer)
            iBaudrate = value
        End Set
    End Property

    Public Property EventReport As Boolean
        Get
            Return DoEventReport
        End Get
        Set(ByVal value As Boolean)
            DoEventReport = value
        End Set
    End Property

    ''' <summary>
    ''' Resets Timeout, reads register 0, then reads the device name text at &amp;H400 and accepts
    ''' the unit only when the name begins with "MR" and that name read returned SUCCESS. A failed
    ''' name read leaves "err" in RcvString, whose first two characters "er" fail the test.
    ''' </summary>
    Public Function IsUnitReady() As Boolean
        Timeout = False
        GetSingleRegister(0)
        ' Left evaluates the name property first, so Result checked here comes from the name read,
        ' not from the register 0 read above.
        If Left(R400_DeviceName, 2) = "MR" Then
            iIsConnected = Result = Result.SUCCESS
        Else
            iIsConnected = False
        End If
        Return IsConnected

    End Function

    ''' <summary>
    ''' Overlays a 32-bit integer and its two 16-bit halves at explicit byte offsets so that two
    ''' Modbus registers convert to one Integer without shifting. On a little-endian platform R1 at
    ''' offset 0 is the low word and R0 at offset 2 the high word, so the first register read goes
    ''' to R0. Example: registers &amp;H0001 then &amp;H0002 give Count = &amp;H00010002 = 65538.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit, Pack:=1)>
    Public Structure strucPacket
        <System.Runtime.InteropServices.FieldOffsetAttribute(0)> Public R1 As Short
        <System.Runtime.InteropServices.FieldOffsetAttribute(2)> Public R0 As Short
        <System.Runtime.InteropServices.FieldOffsetAttribute(0)> Public Count As Integer
        <System.Runtime.InteropServices.FieldOffsetAttribute(0)> Public CH0 As Short
        <System.Runtime.InteropServices.FieldOffsetAttribute(2)> Public CH1 As Short
        <System.Runtime.InteropServices.FieldOffsetAttribute(4)> Public CH2 As Short
        <System.Runtime.InteropServices.FieldOffsetAttribute(6)> Public CH3 As Short
        <System.Runtime.InteropServices.FieldOffsetAttribute(0)> Public CHH0 As Char
        <System.Runtime.InteropServices.FieldOffsetAttribute(1)> Public CHH1 As Char
        <System.Runtime.InteropServices.FieldOffsetAttribute(2)> Public CHH2 As Char
        <System.Runtime.InteropServices.FieldOffsetAttribute(3)> Public CHH3 As Char

    End Structure
    ''' <summary>
    ''' Shared conversion scratch used by the double-register read and write helpers and by the
    ''' multi-register position readers.
    ''' </summary>
    Dim RegConv As New strucPacket
    Dim RegisterValue As String
    ''' <summary>
    ''' Shared buffer of 126 Shorts for every register read and write. Each call overwrites it, so
    ''' properties that return Registers(0) rely on reading it directly after their own call. Reads
    ''' of up to 125 registers, the Modbus limit for one read, fit in it.
    ''' </summary>
    Dim Registers(125) As Short
    Dim RegValue As Integer
    ''' <summary>
    ''' Receives the coil state from GetSingleCoil in element 0.
    ''' </summary>
    Dim CoilState(7) As Boolean

    ''' <summary>
    ''' The values 0 to 3 match the numbers the R105 mode methods write to register &amp;H105.
    ''' </summary>
    Public Enum OpMode
        NORMAL = 0
        CAL
        ENG
        RAW
    End Enum

    ''' <summary>
    ''' Any exception from a library call ends up here; it raises Disconnected but clears
    ''' iIsConnected only when the control does not exist. The calling helper still runs ComAnalysis
    ''' afterwards, which sees the failure and sets "err".
    ''' </summary>
    Private Sub AccessError(ByVal ex As Exception)
        ' The call that threw never set Result, so it is set to a failure here.
        Result = Result.ISCLOSED
        If WSMBS1 Is Nothing Then iIsConnected = False
        RaiseEvent Disconnected()

    End Sub
    ''' <summary>
    ''' Runs after the write call returns without an exception, whatever Result it returned.
    ''' </summary>
    Private Sub ReportRegisterWrite(ByVal Register As Integer)
        If DoEventReport Then RaiseEvent ParameterChanged(Register)

    End Sub
    ''' <summary>
    ''' Reading WSMBS1.PortName serves as the probe: when the control has not been created the
    ''' access throws and the function returns False. On success the port name is also copied back
    ''' into ComPortName.
    ''' </summary>
    Private Function PortAvailable() As Boolean
        PortAvailable = True
        Try
            ComPortName = WSMBS1.PortName

        Catch ex As Exception
            PortAvailable = False
        End Try

    End Function

    ''' <summary>
    ''' Polls the busy flag up to 100 times at 5 ms intervals, roughly half a second in total. True
    ''' means the flag is still set, and the caller then abandons its access without changing Result
    ''' or RcvString.
    ''' </summary>
    Private Function ComIsBusy() As Boolean
        Dim Timer As Integer

        While ComActive And Timer < 100
            Threading.Thread.Sleep(5)
            Timer += 1
        End While
        If ComActive Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads four registers at RegAddress and turns them into up to eight characters, high byte
    ''' first within each register. For example a register holding &amp;H4D52 yields the characters
    ''' "M" then "R". Trailing zero bytes are trimmed, so a short name padded with zeros comes back
    ''' at its true length.
    ''' </summary>
    Private Sub GetTextRegister(ByVal RegAddress As UInt16)
        Dim RegisterBytes(7) As Byte
        Dim RegisterText(7) As Char
        Dim Reg As Integer

        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub
        ComActive = True


        ' Read Registers into member array (which is this able to process)
        Try

            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 4, Registers)

        Catch ex As Exception
            AccessError(ex)
        End Try

        If Result = Result.SUCCESS Then


            For Reg = 0 To 3
                ' And &HFFFF widens the Short to Integer and masks it to 0..65535 before
                ' splitting, so a register of -1 becomes &HFFFF and gives bytes 255 and 255
                ' instead of a negative quotient.
                RegisterBytes(Reg * 2) = (Registers(Reg) And &HFFFF) \ 256
                RegisterBytes(Reg * 2 + 1) = (Registers(Reg) And &HFFFF) Mod 256
            Next
            RegisterValue = ""
            For Reg = 0 To 7
                ' Convert.ToChar(Byte) gives the character with the same code, so each byte maps
                ' to one character in the range 0 to 255.
                RegisterValue = RegisterValue & Convert.ToChar(RegisterBytes(Reg))
            Next
            ' Only trailing zero characters are removed; zeros inside the text stay.
            RcvString = RegisterValue.TrimEnd(Chr(0))

        End If
        ' Runs even after an exception, because AccessError has already set Result to a failure
        ' code.
        ComAnalysis(Result)

    End Sub

    ''' <summary>
    ''' Reads two registers and combines them through RegConv, first register as the high word, into
    ''' a signed 32-bit value. Registers &amp;HFFFF and &amp;HFFFF therefore give "-1", and
    ''' &amp;H0001, &amp;H0000 give "65536".
    ''' </summary>
    Private Sub GetDoubleRegister(ByVal RegAddress As UInt16)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub
        ComActive = True

        Try

            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 2, Registers)

        Catch ex As Exception
            AccessError(ex)
        End Try
        If Result = Result.SUCCESS Then
            RegConv.R0 = Registers(0)
            RegConv.R1 = Registers(1)
            RegValue = RegConv.Count
            RcvString = RegValue.ToString
        End If
        ComAnalysis(Result)

    End Sub

    ''' <summary>
    ''' Convert.ToInt32 keeps the Short's sign, so a register holding &amp;HFFFF is reported as
    ''' "-1", not 65535.
    ''' </summary>
    Private Sub GetSingleRegister(ByVal RegAddress As UInt16)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub
        ComActive = True
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 1, Registers)

        Catch ex As Exception
            AccessError(ex)
        End Try
        If Result = Result.SUCCESS Then

            RegValue = Convert.ToInt32(Registers(0))
            RcvString = RegValue.ToString
        End If
        ComAnalysis(Result)

    End Sub
    ''' <summary>
    ''' Writes one register with the write-multiple function and a count of 1, placing the value in
    ''' Registers(0) first, which replaces whatever the last read left there. Arguments outside
    ''' -32768..32767 throw OverflowException while converting to Short, before this method runs.
    ''' </summary>
    Private Sub SendSingleRegister(ByVal RegAddress As UInt16, ByVal value As Short)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub

        ComActive = True
        Registers(0) = value
        Try


            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, 1, Registers)
            ReportRegisterWrite(RegAddress)

        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)

    End Sub

    ''' <summary>
    ''' Splits the Integer through RegConv so that the high word goes out first: 65538 is sent as
    ''' Registers(0) = 1 and Registers(1) = 2, the same order GetDoubleRegister expects when
    ''' reading.
    ''' </summary>
    Private Sub SendDoubleRegister(ByVal RegAddress As UInt16, ByVal value As Integer)

        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub
        ComActive = True

        RegConv.Count = value
        Registers(0) = RegConv.R0
        Registers(1) = RegConv.R1
        Try

            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, 2, Registers)
            ReportRegisterWrite(RegAddress)

        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)

    End Sub

    ''' <summary>
    ''' Sets one coil with the library's single-coil write; the coil numbers used here are separate
    ''' from the holding-register addresses of the same value.
    ''' </summary>
    Private Sub SendSingleCoil(ByVal RegAddress As UInt16, ByVal CoilState As Boolean)

        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub
        ComActive = True


        Try

            Result = WSMBS1.WriteSingleCoil(DeviceAddress, RegAddress, CoilState)

        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)

    End Sub

    ''' <summary>
    ''' Reads one coil into CoilState(0) and reports through ComAnalysis like the register reads.
    ''' </summary>
    Private Sub GetSingleCoil(ByVal RegAddress As UInt16)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub
        ComActive = True


        Try

            Result = WSMBS1.ReadCoils(DeviceAddress, RegAddress, 1, CoilState)

        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)

    End Sub

    ''' <summary>
    ''' Reads a block of registers into the shared buffer without waiting on or setting ComActive
    ''' and without calling ComAnalysis, so RcvString and Timeout are left unchanged on failure.
    ''' Callers check Result themselves. NumberRegisters must not exceed 126, the size of the
    ''' buffer.
    ''' </summary>
    Private Sub GetMultiRegister(ByVal RegAddress As UInt16, ByVal NumberRegisters As UInt16)
        If Not PortAvailable() Then Exit Sub

        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, NumberRegisters, Registers)

        Catch ex As Exception
            AccessError(ex)
        End Try
        RaiseEvent AckNack(WSMBS1.GetLastErrorString, Val(Result))

    End Sub

    ''' <summary>
    ''' Walks the given collection and fills each readable entry's Value. The two text registers
    ''' &amp;H400 and &amp;H404 have RegCount 4 and are handled first; otherwise they would fall
    ''' through the one- and two-register cases. Entries with other counts, such as the 24-register
    ''' error block, and write-only entries keep their current Value. Every read raises the usual
    ''' communication events.
    ''' </summary>
    Public Sub ReadAll(ByVal Commands As ObservableCollection(Of clsCommands))
        ' Reads all registers into the commands list
        For Each objCmd As clsCommands In Commands
            If objCmd.Regs = &H400S And objCmd.Access <> clsCommands.Mode.WrtOnly Then
                GetTextRegister(objCmd.Regs)
                objCmd.Value = RcvString
            ElseIf objCmd.Regs = &H404S And objCmd.Access <> clsCommands.Mode.WrtOnly Then
                GetTextRegister(objCmd.Regs)
                objCmd.Value = RcvString
            ElseIf objCmd.Access <> clsCommands.Mode.WrtOnly Then
                If objCmd.RegCount = 1 Then
                    GetSingleRegister(objCmd.Regs)
                    objCmd.Value = RcvString
                ElseIf objCmd.RegCount = 2 Then
                    GetDoubleRegister(objCmd.Regs)
                    objCmd.Value = RcvString
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Cmd holds the MoBs name given in BuildList, so entries named "FC5…" are sent as a coil set
    ''' to True at their coil number.
    ''' </summary>
    Public Sub WriteCmd(ByVal Cmd As clsCommands)
        ' The function commands (FC51 to FC57) set their coil; the other entries are registers.
        If Cmd.Cmd.StartsWith("FC5") Then
            ' Register is a string like "&H001"; Visual Basic's string conversion reads the &H
            ' prefix, so CUShort gives 1.
            SendSingleCoil(CUShort(Cmd.Register), True)
        ElseIf Cmd.Access = clsCommands.Mode.ReadWrite Or Cmd.Access = clsCommands.Mode.WrtOnly Then
            ' The string is compared numerically with &H400 = 1024: "&H104" converts to 260 and is
            ' written, while "&H408" converts to 1032 and is skipped, so nothing at or above the
            ' device name block is ever written. Value is converted implicitly, so a non-numeric
            ' Value throws InvalidCastException.
            If Cmd.Register < MoBs.R400_DeviceName Then
                If Cmd.RegCount = 1 Then
                    SendSingleRegister(CShort(Cmd.Register), Cmd.Value)
                ElseIf Cmd.RegCount = 2 Then
                    SendDoubleRegister(CShort(Cmd.Register), Cmd.Value)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The parameter shadows the Result field but carries the same value. On failure RcvString
    ''' becomes "err" and Timeout True. The busy flag is cleared only after the three events, so a
    ''' handler that starts another access from inside them finds the port busy and its call is
    ''' dropped after the half-second wait.
    ''' </summary>
    Private Sub ComAnalysis(ByVal Result As Result)

        If Result <> Result.SUCCESS Then
            RcvString = "err"
            Timeout = True
        End If
        RaiseEvent AckNack(WSMBS1.GetLastErrorString, Val(Result))
        RaiseEvent SendString(TXString)
        RaiseEvent ReceiveString(RXString)
        ComActive = False

    End Sub

    ''' <summary>
    ''' Copies the library's transmit buffer into 13 bytes and formats every slot as two hex digits
    ''' followed by a space, for example 10 becomes "0A ". The count returned by GetTxBuffer is not
    ''' used, so all 13 slots are shown whatever the frame length.
    ''' </summary>
    Private Function TXString() As String
        Dim txStrg(12) As Byte
        Dim i, X As Integer
        Dim Txbt As String = ""

        i = WSMBS1.GetTxBuffer(txStrg)

        For X = 0 To txStrg.Length - 1
            Txbt = Txbt & Hex(txStrg(X)).PadLeft(2, "0") & " "
        Next

        Return Txbt

    End Function

    ''' <summary>
    ''' Same formatting as TXString for the receive buffer, over 15 byte slots.
    ''' </summary>
    Private Function RXString() As String
        Dim txStrg(14) As Byte
        Dim i, X As Integer
        Dim Rxbt As String = ""

        i = WSMBS1.GetRxBuffer(txStrg)

        For X = 0 To txStrg.Length - 1
            Rxbt = Rxbt & Hex(txStrg(X)).PadLeft(2, "0") & " "
        Next

        Return Rxbt

    End Function

#Region "Modbus Function Commands"
    ''' <summary>
    ''' Describes one register or coil: its address, name, access mode, register count and minimum
    ''' version, plus a Value string. PropertyChanged lets bound views refresh when ReadAll assigns
    ''' Value.
    ''' </summary>
    Public Class clsCommands
        Implements INotifyPropertyChanged
        Private iCmd As String
        Private iRegister As Integer
        Private iRegCount As Integer
        ''' <summary>
        ''' ReadAll skips WrtOnly entries, and WriteCmd writes only ReadWrite and WrtOnly ones.
        ''' Special is used by the error-count block, which ReadAll skips through its register
        ''' count.
        ''' </summary>
        Public Enum Mode
            ReadWrite = 0
            RdOnly = 1
            WrtOnly = 2
            Special = 3
        End Enum
        Private iMode As Mode
        Private iUser As Boolean
        Public ReadOnly Property Cmd As String
            Get
                Return iCmd
            End Get
        End Property
        ''' <summary>
        ''' Raw numeric address used by ReadAll for its text-register checks; Register gives the
        ''' formatted form.
        ''' </summary>
        Friend ReadOnly Property Regs As Integer
            Get
                Return iRegister
            End Get
        End Property
        ''' <summary>
        ''' Formats the address as "&amp;H" plus at least three hex digits, so 1 becomes "&amp;H001"
        ''' and &amp;H104 becomes "&amp;H104". Visual Basic string conversion reads this form back
        ''' as a number, which FindItem and WriteCmd rely on.
        ''' </summary>
        Public ReadOnly Property Register As String
            Get
                Return "&H" & Hex(iRegister).PadLeft(3, "0").ToString
            End Get
        End Property
        Public ReadOnly Property RegCount As Integer
            Get
                Return iRegCount
            End Get
        End Property
        Public ReadOnly Property Access As Mode
            Get
                Return iMode
            End Get
        End Property
        Public ReadOnly Property User As Boolean
            Get
                Return iUser
            End Get
        End Property

        Dim iTag As Object
        ''' <summary>
        ''' Lowest firmware level that has this entry: BuildList gives 1013 to the user-variable
        ''' registers and FC57, and 1000 to all the others.
        ''' </summary>
        Dim iVersion As Integer
        ' New Commands warn if Version of firmware is not sufficient
        Friend iValue As String = "?"
        ' Data value as string representation
        Public Property Value As String
            Get
                Return iValue
            End Get
            Set(ByVal value As String)
                iValue = value
                ' Raises the change notice on every assignment, even when the text is unchanged.
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
            End Set
        End Property
        ''' <summary>
        ''' Returns the current value text so the entry shows its reading wherever it is displayed
        ''' as a string.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return iValue
        End Function

        Public Property Version As Integer
            Get
                Return iVersion
            End Get
            Set(value As Integer)
                iVersion = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Version"))
            End Set
        End Property
        Public Property Tag As Object
            Get
                Return iTag
            End Get
            Set(value As Object)
                iTag = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("SetTag"))
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Sub OnPropertyChanged(ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        Public Sub New()

        End Sub
        ''' <summary>
        ''' The Register string is compared numerically with the Integer argument, and the first
        ''' match is returned, or Nothing. Coils and registers share the numbers 1 to 7 in the
        ''' table, so FindItem(1) returns the position entry and FindItem(3) the angle entry, never
        ''' the FC51 or FC53 entries listed after them.
        ''' </summary>
        Public Shared Function FindItem(ByVal Register As Integer, ByRef lstCommands As ObservableCollection(Of clsCommands)) As clsCommands

            For Each objCmd In lstCommands
                If objCmd.Register = Register Then

                    Return objCmd
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Builds the fixed table in display order, which is also the order FindItem searches.
        ''' Fields are set directly through the private members because the code runs inside the
        ''' class. Names come from the MoBs names; only the temperature entry gets a unit suffix,
        ''' and only the first entry sets Tag.
        ''' </summary>
        Public Shared Function BuildList() As ObservableCollection(Of clsCommands)
            Dim lstCommands As New ObservableCollection(Of clsCommands)

            Dim objCmd As clsCommands

            objCmd = New clsCommands
            objCmd.iRegister = 0
            objCmd.iCmd = MoBs.R000_Status.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            objCmd.Tag = ""
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = 1
            objCmd.iCmd = MoBs.R001_Position.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = 3
            objCmd.iCmd = MoBs.R003_Angle.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = 5
            objCmd.iCmd = MoBs.R005_PosLast.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H40
            objCmd.iCmd = MoBs.R040_Errors.ToString
            objCmd.iMode = Mode.Special
            objCmd.iUser = True
            ' 24 registers, matching the 24 status entries that R040_ErrorCounts fills.
            objCmd.iRegCount = 24
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H1
            ' Coil entries use coil numbers 1 to 7 as addresses and names starting "FC5", which is
            ' how WriteCmd recognises them.
            objCmd.iCmd = MoBs.FC51_DeviceReset.ToString
            objCmd.iMode = Mode.WrtOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H2
            objCmd.iCmd = MoBs.FC52_SaveEEPROM.ToString
            objCmd.iMode = Mode.WrtOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H3
            objCmd.iCmd = MoBs.FC53_RestoreFromEEPROM.ToString
            objCmd.iMode = Mode.WrtOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H4
            objCmd.iCmd = MoBs.FC54_RestoreFactory.ToString
            objCmd.iMode = Mode.WrtOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H5
            objCmd.iCmd = MoBs.FC55_ClearStatus.ToString
            objCmd.iMode = Mode.WrtOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H6
            objCmd.iCmd = MoBs.FC56_ClearErrCount.ToString
            objCmd.iMode = Mode.WrtOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H7
            objCmd.iCmd = MoBs.FC57_SaveUserVars.ToString
            objCmd.iMode = Mode.WrtOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            ' First entry with version 1013; the user-variable registers below carry the same
            ' level.
            objCmd.iVersion = 1013
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H400
            objCmd.iCmd = MoBs.R400_DeviceName.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            ' Four registers hold eight text characters; ReadAll routes this entry and the version
            ' entry through GetTextRegister.
            objCmd.iRegCount = 4
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H404
            objCmd.iCmd = MoBs.R404_Version.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 4
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            ' At &H408 this lies above the &H400 limit in WriteCmd; writing it goes through the
            ' R408_SerialNumber setter instead.
            objCmd.iRegister = &H408
            objCmd.iCmd = MoBs.R408_SerialNumber.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H100S
            objCmd.iCmd = MoBs.R100_SetNewPos.ToString
            objCmd.iMode = Mode.WrtOnly
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H102S
            objCmd.iCmd = MoBs.R102_GetPosOfs.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H104S
            objCmd.iCmd = MoBs.R104_DevAddr.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H105S
            objCmd.iCmd = MoBs.R105_OperatingMode.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H106S
            ' The unit suffix becomes part of the displayed name only; the entry is read-only, so
            ' WriteCmd never inspects it.
            objCmd.iCmd = MoBs.R106_Temperature.ToString & " [C]"
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H130S
            objCmd.iCmd = MoBs.R130_ScanStart.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H132S
            objCmd.iCmd = MoBs.R132_VoltageOffset.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H133S
            objCmd.iCmd = MoBs.R133_VoltGainPos.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H134S
            objCmd.iCmd = MoBs.R134_VoltGainNeg.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H135S
            objCmd.iCmd = MoBs.R135_CurrentGain.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H136S
            objCmd.iCmd = MoBs.R136_MaxTurns.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H137S
            objCmd.iCmd = MoBs.R137_Resolution.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H138S
            objCmd.iCmd = MoBs.R138_SSIBaudRate.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H139S
            objCmd.iCmd = MoBs.R139_ComSetup.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H13AS
            objCmd.iCmd = MoBs.R13A_Amplitude.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H13BS
            objCmd.iCmd = MoBs.R13B_CalProgress.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H13CS
            objCmd.iCmd = MoBs.R13C_LED_Current.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H13DS
            objCmd.iCmd = MoBs.R13D_SerialMode.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H13ES
            objCmd.iCmd = MoBs.R13E_SSIMode.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H140S
            objCmd.iCmd = MoBs.R140_SW_Test.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H141S
            objCmd.iCmd = MoBs.R141_XScale.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H200S
            objCmd.iCmd = MoBs.R200_VoltageMode.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H201S
            objCmd.iCmd = MoBs.R201_VoltageScale.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H204S
            objCmd.iCmd = MoBs.R204_CurrentMode.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H205S
            objCmd.iCmd = MoBs.R205_CurrentScale.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H208S
            objCmd.iCmd = MoBs.R208_ResetMode.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H209S
            objCmd.iCmd = MoBs.R209_PresetValue.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H20BS
            objCmd.iCmd = MoBs.R20B_TurnDirection.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H20CS
            objCmd.iCmd = MoBs.R20C_PowerUpMode.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H230S
            objCmd.iCmd = MoBs.R230_SetPoint1ON.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H232S
            objCmd.iCmd = MoBs.R232_SetPoint1OFF.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H234S
            objCmd.iCmd = MoBs.R234_SetPoint2ON.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H236S
            objCmd.iCmd = MoBs.R236_SetPoint2OFF.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H237S
            objCmd.iCmd = MoBs.R237_RestoreRange.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H300S
            objCmd.iCmd = MoBs.R300_ADC_VREF.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H301S
            objCmd.iCmd = MoBs.R301_ADC_V5.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H302S
            objCmd.iCmd = MoBs.R302_ADC_V12.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H303S
            objCmd.iCmd = MoBs.R303_ADC_V24.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H330S
            objCmd.iCmd = MoBs.R330_DAC1CHAN1.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H331S
            objCmd.iCmd = MoBs.R331_DAC1CHAN2.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H332S
            objCmd.iCmd = MoBs.R332_DAC1CHAN3.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H333S
            objCmd.iCmd = MoBs.R333_DAC1CHAN4.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H334S
            objCmd.iCmd = MoBs.R334_BitField.ToString
            objCmd.iMode = Mode.RdOnly
            objCmd.iUser = True
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H339S
            objCmd.iCmd = MoBs.R339_OpticalPulse.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = False
            objCmd.iRegCount = 1
            objCmd.iVersion = 1000
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H380S
            objCmd.iCmd = MoBs.R380_USER0.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1013
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H384S
            objCmd.iCmd = MoBs.R384_USER1.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1013
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H388S
            objCmd.iCmd = MoBs.R388_USER2.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1013
            lstCommands.Add(objCmd)

            objCmd = New clsCommands
            objCmd.iRegister = &H38CS
            objCmd.iCmd = MoBs.R38C_USER3.ToString
            objCmd.iMode = Mode.ReadWrite
            objCmd.iUser = True
            objCmd.iRegCount = 2
            objCmd.iVersion = 1013
            lstCommands.Add(objCmd)

            Return lstCommands

        End Function
        ' End of CommandRegister Implementation
    End Class


    'Class for Status returned

    Public Class clsStatus
        Private iNumber As Short
        Private sDescription As String
        Private iCount As Short
        Private iSeverity As Short
        Private iActive As Boolean
        Private iHasCount As Boolean
        ''' <summary>
        ''' Arguments arrive as Integer and are stored as Short; InitializeStatus passes severity 0
        ''' for every entry.
        ''' </summary>
        Sub New(ByVal ENumber As Integer, ByVal EDescription As String, ByVal ESeverity As Integer)
            iNumber = ENumber
            sDescription = EDescription
            iSeverity = ESeverity
            iCount = 0

        End Sub
        Public ReadOnly Property Number As Short
            Get
                Return iNumber
            End Get
        End Property
        Public ReadOnly Property Description As String
            Get
                Return sDescription
            End Get
        End Property
        Public ReadOnly Property Severity As Short
            Get
                Return iSeverity
            End Get
        End Property
        ''' <summary>
        ''' Bit 15 of the stored value is a flag and bits 0 to 14 the count. Example: &amp;H8003
        ''' sets IsActive True, ErrorCount 3 and HasCount True; &amp;H8000 sets IsActive True but
        ''' count 0 and HasCount False.
        ''' </summary>
        Public Property ErrorCount As Short
            Get
                Return iCount
            End Get
            Set(ByVal value As Short)
                iCount = value
                If iCount And &H8000S Then
                    iCount = iCount And &H7FFFS
                    iActive = True
                Else
                    iActive = False
                End If
                If iCount = 0 Then
                    iHasCount = False
                Else
                    iHasCount = True
                End If

            End Set
        End Property
        Public ReadOnly Property IsActive As Boolean
            Get
                Return iActive
            End Get
        End Property
        Public ReadOnly Property HasCount As Boolean
            Get
                Return iHasCount
            End Get
        End Property

    End Class


#End Region

#Region "Modbus Function Properties"
    Public ReadOnly Property Sys_Stat As Integer
        Get
            Return Status    ' Status is the result word returned and automatically interpreted

        End Get
    End Property
    Public ReadOnly Property Sys_Level As Integer
        Get
            Return AmplitudeLevel
        End Get
    End Property

    ''' <summary>
    ''' Reads the 32-bit position and then the status word as two separate requests. TryParse sets
    ''' its target to 0 when the text is "err", so a failed read yields position 0 and status 0, and
    ''' a status of 0 after a non-zero one raises StatusChanged.
    ''' </summary>
    Public Sub R001_PositionAsync()

        Int32.TryParse(R001_PositionCount, Position)
        Int32.TryParse(R000_SystemStatus, Status)
        If Status <> LastStatus Then RaiseEvent StatusChanged(Status)
        LastStatus = Status

    End Sub
    ''' <summary>
    ''' Val turns "err" into 0, so a failed read gives 0 for either value; the angle property
    ''' already divides by 100.
    ''' </summary>
    Public Sub R001_PositionAngleAsync()

        Position = Int(Val(R001_PositionCount))
        Angle = Val(R003_PositionAngle)
    End Sub

    ''' <summary>
    ''' Signed 32-bit count from registers 1 and 2, first register as high word.
    ''' </summary>
    Public ReadOnly Property R001_PositionCount As String
        Get
            GetDoubleRegister(&H1S)
            Return RcvString
        End Get
    End Property
    ''' <summary>
    ''' One three-register request: register 0 is the status word and registers 1 and 2 the
    ''' position, high word first. Nothing is updated when the read fails.
    ''' </summary>
    Public Sub R000_Pos_Stat_Async()
        GetMultiRegister(&H0S, 3)
        If Result <> Result.SUCCESS Then Exit Sub
        RegConv.R0 = Registers(1)
        RegConv.R1 = Registers(2)
        RegValue = RegConv.Count
        Position = RegValue
        Status = Registers(0)
        If Status <> LastStatus Then RaiseEvent StatusChanged(Status)
        LastStatus = Status

    End Sub

    ''' <summary>
    ''' One six-register request: status in 0, position in 1 and 2, angle in hundredths in 3 and 4,
    ''' amplitude in 5. Example: angle registers 0 and 9000 give 9000 / 100 = 90.0.
    ''' </summary>
    Public Sub R000_Pos_Stat_Lvl_Async()
        GetMultiRegister(&H0S, 6)
        If Result <> Result.SUCCESS Then Exit Sub
        RegConv.R0 = Registers(1)
        RegConv.R1 = Registers(2)
        RegValue = RegConv.Count
        Position = RegValue
        RegConv.R0 = Registers(3)
        RegConv.R1 = Registers(4)
        RegValue = RegConv.Count
        Angle = RegValue / 100
        Status = Registers(0)
        AmplitudeLevel = Registers(5)

        If Status <> LastStatus Then RaiseEvent StatusChanged(Status)
        LastStatus = Status

    End Sub

    ''' <summary>
    ''' Reads the 24 counters starting at &amp;H40 and hands them to the status list; the list stays
    ''' unchanged when the read fails.
    ''' </summary>
    Public Sub R040_ErrorCounts()
        GetMultiRegister(&H40S, 24)
        If Result <> Result.SUCCESS Then Exit Sub
        StatusRefreshList(Registers, 24)
    End Sub
    Public Property R100_PositionSet As String
        Get
            GetDoubleRegister(&H100S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            ' Val reads the leading number and ignores the rest, and Int rounds down: "12abc"
            ' gives 12, "" gives 0, "3.7" gives 3 and "-3.7" gives -4.
            SendDoubleRegister(&H100S, Int(Val(value)))
        End Set
    End Property
    Public ReadOnly Property R102_PositionOffset As String
        Get
            GetDoubleRegister(&H102S)
            Return RcvString
        End Get
    End Property
    ''' <summary>
    ''' Returns the angle in hundredths as text with two decimals: a register value of 12345 becomes
    ''' "123.45", written with the current culture's decimal separator.
    ''' </summary>
    Public ReadOnly Property R003_PositionAngle As String
        Get
            ' A busy port skips the read and leaves these two as set here.
            Result = Result.RESPONSE_TIMEOUT
            RcvString = "err"
            GetDoubleRegister(&H3S)
            If Result = Result.SUCCESS Then RcvString = (RegValue / 100).ToString("0.00")
            Return RcvString
        End Get
    End Property
    Public ReadOnly Property R005_PositionLast As String
        Get
            GetDoubleRegister(&H5S)
            Return RcvString
        End Get
    End Property

    ''' <summary>
    ''' The getter raises VoltageModeChanged with whatever Registers(0) holds after the read, and
    ''' the setter raises it with the requested value after the write.
    ''' </summary>
    Public Property R200_VoltMode As String
        Get
            GetSingleRegister(&H200S)
            RaiseEvent VoltageModeChanged(Registers(0))
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H200S, Int(Val(value)))
            RaiseEvent VoltageModeChanged(Int(Val(value)))
        End Set
    End Property
    ''' <summary>
    ''' Int(Val(RcvString)) turns "err" into 0, so a failed read raises VoltageScaleChanged with 0.
    ''' </summary>
    Public Property R201_VoltScale As String
        Get
            GetDoubleRegister(&H201S)
            RaiseEvent VoltageScaleChanged(Int(Val(RcvString)))
            Return RcvString

        End Get
        Set(ByVal value As String)
            SendDoubleRegister(&H201S, Int(Val(value)))
            RaiseEvent VoltageScaleChanged(Int(Val(value)))
        End Set
    End Property
    Public Property R204_CurrentMode As String
        Get
            GetSingleRegister(&H204S)
            RaiseEvent CurrentModeChanged(Registers(0))
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H204S, Int(Val(value)))
            RaiseEvent CurrentModeChanged(Int(Val(value)))

        End Set
    End Property
    Public Property R205_CurrentScale As String
        Get
            GetDoubleRegister(&H205S)
            RaiseEvent CurrentScaleChanged(Int(Val(RcvString)))
            Return RcvString

        End Get
        Set(ByVal value As String)
            SendDoubleRegister(&H205S, Int(Val(value)))
            RaiseEvent CurrentScaleChanged(Int(Val(value)))
        End Set
    End Property
    ''' <summary>
    ''' The raw value is clamped to 0..1 and the clamp is stored back into the shared buffer: a
    ''' device value of 5 returns 1 and -2 returns 0.
    ''' </summary>
    Public Property R208_Reset_Mode As Integer
        Get
            GetSingleRegister(&H208S)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return Registers(0)
        End Get
        Set(ByVal value As Integer)
            SendSingleRegister(&H208S, value)
        End Set
    End Property
    Public Property R209_ResetValue As String
        Get
            GetDoubleRegister(&H209S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendDoubleRegister(&H209S, Int(Val(value)))
        End Set
    End Property

    Public Property R20B_Direction As Integer
        Get
            GetSingleRegister(&H20BS)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return Registers(0)
        End Get
        Set(ByVal value As Integer)
            SendSingleRegister(&H20BS, value)
        End Set
    End Property
    Public Property R20C_PowerUpMode As Integer
        Get

            GetSingleRegister(&H20CS)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return Registers(0)
        End Get
        Set(ByVal value As Integer)
            SendSingleRegister(&H20CS, value)
        End Set
    End Property
    Public Property R230_SetPoint1_ON As String
        Get
            GetDoubleRegister(&H230S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendDoubleRegister(&H230S, Int(Val(value)))
        End Set
    End Property
    Public Property R232_SetPoint1_OFF As String
        Get
            GetDoubleRegister(&H232S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendDoubleRegister(&H232S, Int(Val(value)))
        End Set
    End Property
    Public Property R234_SetPoint2_ON As String
        Get
            GetDoubleRegister(&H234S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendDoubleRegister(&H234S, Int(Val(value)))
        End Set
    End Property
    Public Property R236_SetPoint2_OFF As String
        Get
            GetDoubleRegister(&H236S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendDoubleRegister(&H236S, Int(Val(value)))
        End Set
    End Property
    ''' <summary>
    ''' The text result is converted implicitly to Boolean: "0" gives False and any other number
    ''' True, while "err" after a failed read throws InvalidCastException.
    ''' </summary>
    Public ReadOnly Property R334_EEBitFields As Boolean
        Get
            GetSingleRegister(&H334S)
            Return RcvString
        End Get
    End Property
    ''' <summary>
    ''' Each value is one bit, so flags can be tested on the bit-field register with And.
    ''' </summary>
    Private Enum Reg334Mask
        Preset = 1
        Direction = 2
        Duplex = 4
        SSIMode = 8
        PowerDown = 16
    End Enum
    Public Property R237_Position_Hysteresis As Integer
        Get
            GetSingleRegister(&H237S)
            Return Registers(0)

        End Get
        Set(ByVal value As Integer)
            SendSingleRegister(&H237S, value)

        End Set
    End Property
    Public Property R238_SetTalker As Integer
        Get
            GetSingleRegister(&H238S)
            Return Registers(0)

        End Get
        Set(ByVal value As Integer)
            SendSingleRegister(&H238S, value)

        End Set
    End Property

    ''' <summary>
    ''' Writing a new address here does not change DeviceAddress, so later requests still go to the
    ''' old slave ID until the property is updated.
    ''' </summary>
    Public Property R104_DevAddress As String
        Get
            GetSingleRegister(&H104S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H104S, Int(Val(value)))
        End Set
    End Property
    ''' <summary>
    ''' Each mode method writes the number of the matching OpMode value to register &amp;H105.
    ''' </summary>
    Public Sub R105_SetNormalMode()
        SendSingleRegister(&H105S, 0)
    End Sub
    Public Sub R105_SetCalMode()
        SendSingleRegister(&H105S, 1)
    End Sub
    Public Sub R105_SetDdebugMode()
        SendSingleRegister(&H105S, 2)
    End Sub
    Public Sub R105_SetRAWOutMode()
        SendSingleRegister(&H105S, 3)
    End Sub
    Public ReadOnly Property R106_Temperature As String
        Get
            GetSingleRegister(&H106S)
            Return RcvString
        End Get
    End Property

    ''' <summary>
    ''' The coil numbers 1 to 7 used by these methods equal the coil addresses in BuildList, not the
    ''' &amp;H1000-based values in MoBs.
    ''' </summary>
    Public Sub FC51_DeviceReset()
        SendSingleCoil(&H1S, True)
    End Sub
    Public Sub FC52_SaveEEPROM()
        SendSingleCoil(&H2S, True)
    End Sub
    Public Sub FC53_RestoreEEPROM()
        SendSingleCoil(&H3S, True)
    End Sub
    Public Sub FC54_RestoreFactoyValues()
        SendSingleCoil(&H4S, True)
    End Sub
    Public Sub FC55_ClearStatus()
        SendSingleCoil(&H5S, True)
    End Sub
    Public Sub FC56_ClearErrorCount()
        SendSingleCoil(&H6S, True)
    End Sub
    Public Sub FC57_SaveUserVars()
        SendSingleCoil(&H7S, True)
    End Sub

    Public ReadOnly Property R000_SystemStatus As String
        Get
            GetSingleRegister(&H0S)
            Return RcvString
        End Get
    End Property
    Public ReadOnly Property R400_DeviceName As String
        Get
            GetTextRegister(&H400S)
            Return RcvString
        End Get
    End Property
    Public ReadOnly Property R404_Version As String
        Get
            GetTextRegister(&H404S)
            Return RcvString
        End Get
    End Property
    Public Property R408_SerialNumber As String
        Get
            GetDoubleRegister(&H408S)
            Return RcvString
        End Get
        Set(value As String)
            ' Text longer than nine characters is replaced by "0". Numbers below 100000 are
            ' multiplied by &H100, a shift of one byte, before the two-register write: "12345" is
            ' sent as 3160320. Larger numbers are sent as 0.
            If value.Length > 9 Then value = "0"
            Dim SNumber As Integer = Val(value)
            If SNumber < 100000 Then
                SNumber = SNumber * &H100S
            Else
                SNumber = 0
            End If
            SendDoubleRegister(&H408S, SNumber)
        End Set
    End Property

    Public Property R130_ScanStart As String
        Get
            GetSingleRegister(&H130S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H130S, Int(Val(value)))

        End Set
    End Property
    Public Property R132_VoltOutOffset As String
        Get
            GetSingleRegister(&H132S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H132S, Int(Val(value)))
        End Set
    End Property
    Public Property R133_VoltGainPositive As String
        Get
            GetSingleRegister(&H133S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H133S, Int(Val(value)))
        End Set
    End Property
    Public Property R134_VoltGainNegative As String
        Get
            GetSingleRegister(&H134S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H134S, Int(Val(value)))
        End Set
    End Property

    Public Property R135_CurrentGain As String
        Get
            GetSingleRegister(&H135S)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H135S, Int(Val(value)))
        End Set
    End Property


    Public Property R136_MaximumTurns As String
        Get
            GetSingleRegister(&H136S)
            RaiseEvent MaxTurnsChanged(Registers(0))
            Return RcvString

        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H136S, Int(Val(value)))
            RaiseEvent MaxTurnsChanged(Int(Val(value)))
        End Set
    End Property
    ''' <summary>
    ''' The setter raises ResolutionChanged with Registers(0), which holds the value just written
    ''' because SendSingleRegister places it there before the write.
    ''' </summary>
    Public Property R137_Resolution As String
        Get
            GetSingleRegister(&H137S)
            RaiseEvent ResolutionChanged(Registers(0))
            Return RcvString

        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H137S, Int(Val(value)))
            RaiseEvent ResolutionChanged(Registers(0))
        End Set
    End Property
    Public Property R138_SSIBaudRate As String
        Get
            GetSingleRegister(&H138S)
            Return RcvString

        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H138S, Int(Val(value)))
        End Set
    End Property
    ''' <summary>
    ''' The low four bits hold the baud index, capped at 4. Example: &amp;H95 gives index 5,
    ''' reported as 4.
    ''' </summary>
    Public Function ComBaudrateFromByte(ByVal ModComByte As Integer) As Integer

        ComBaudrateFromByte = ModComByte And 15
        If ComBaudrateFromByte > 4 Then ComBaudrateFromByte = 4
    End Function
    ''' <summary>
    ''' Bits 4 and 5 hold parity: &amp;H95 And &amp;H30 is &amp;H10, shifted to 1.
    ''' </summary>
    Public Function ComParityFromByte(ByVal ModComByte As Integer) As Integer

        ComParityFromByte = (ModComByte And &H30S) >> 4

    End Function
    ''' <summary>
    ''' Bit 7 holds the stop-bit flag: &amp;H95 gives 1.
    ''' </summary>
    Public Function ComStopFromByte(ByVal ModComByte As Integer) As Integer

        ComStopFromByte = (ModComByte And &H80S) >> 7

    End Function
    ''' <summary>
    ''' Shifts bind tighter than And, and And tighter than Or, so each field is masked into its own
    ''' bits. Example: baud 3, parity 2, stop 1 give 3 Or 32 Or 128 = 163 (&amp;HA3). The packed
    ''' byte is also written to register &amp;H139 as a side effect.
    ''' </summary>
    Public Function ComParsToByte(ByVal Baudrate As Integer, ByVal Parity As Integer, ByVal StopBit As Integer) As Integer

        ComParsToByte = (Baudrate And 15 Or (Parity << 4) And &H30S Or (StopBit << 7) And &H80S)
        R139_ComBaudRate = ComParsToByte
    End Function
    Public Property R139_ComBaudRate As Integer
        Get
            GetSingleRegister(&H139S)
            Return Registers(0)

        End Get
        Set(ByVal value As Integer)
            SendSingleRegister(&H139S, value)
        End Set
    End Property

    Public ReadOnly Property R13A_GetAmplitude As String
        Get
            GetSingleRegister(&H13AS)
            Return RcvString
        End Get
    End Property
    Public Property R13B_CalProgress As String
        Get
            GetSingleRegister(&H13BS)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H13BS, Int(Val(value)))
        End Set
    End Property
    Public Property R13C_LED_Current As String
        Get
            GetSingleRegister(&H13CS)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H13CS, Int(Val(value)))
        End Set
    End Property
    Public Property R13D_SerialMode As Integer
        Get
            GetSingleRegister(&H13DS)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return Registers(0)
        End Get
        Set(ByVal value As Integer)
            SendSingleRegister(&H13DS, value)
        End Set
    End Property
    Public Property R13E_SSIMode As Integer
        Get
            GetSingleRegister(&H13ES)
            Return Registers(0)

        End Get
        Set(ByVal value As Integer)
            SendSingleRegister(&H13ES, value)
        End Set
    End Property

    Public Property R141_XScale As Integer
        Get
            GetSingleRegister(&H141S)
            Return Registers(0)
        End Get
        Set(ByVal value As Integer)
            SendSingleRegister(&H141S, value)
        End Set
    End Property

    ''' <summary>
    ''' Reads register &amp;H300 plus Channel and returns it divided by 100, so 498 becomes 4.98;
    ''' the short sleep gives the port a moment before the next request.
    ''' </summary>
    Public Function R300_ADCRead(ByVal Channel As Integer) As Double
        ' Read one of the internal voltages into the controller CH 0 ...
        Dim Reg As Integer
        Reg = &H300S + Channel

        GetSingleRegister(Reg)
        Threading.Thread.Sleep(2)
        Return Registers(0) / 100
    End Function

    ''' <summary>
    ''' 816 is &amp;H330, and the Channel string is added numerically: "2" selects register 818,
    ''' &amp;H332.
    ''' </summary>
    Public ReadOnly Property R330_DACRead(ByVal Channel As String) As String
        Get
            Dim Reg As Integer
            Reg = 816 + Channel

            GetSingleRegister(Reg)
            Threading.Thread.Sleep(2)
            Return RcvString

        End Get
    End Property
    ''' <summary>
    ''' Same address rule as R330_DACRead; the value text is converted to Short when passed.
    ''' </summary>
    Public WriteOnly Property R330_DACWrite(ByVal Channel As String) As String
        Set(ByVal value As String)
            Dim Reg As Integer
            Reg = 816 + Channel

            SendSingleRegister(Reg, value)
            Threading.Thread.Sleep(1)

        End Set
    End Property
    ''' <summary>
    ''' Calls the property getter only for its side effects on the trace fields and CCD_Data; the
    ''' returned status text is dropped.
    ''' </summary>
    Public Sub R800_GetRawCCD_Data()
        Dim Read As String
        Read = R800_Raw_CCD_Data
    End Sub
    ''' <summary>
    ''' Reads a 35-register trace header from &amp;H800 into the Act_ fields, derives position,
    ''' amplitude and angle, then reads 250 pixels in two 125-register requests into CCD_Data.
    ''' Returns "NoData" and clears the busy flag when another access holds the port.
    ''' </summary>
    Public ReadOnly Property R800_Raw_CCD_Data As String
        ' Must be redone with better performance
        ' First clear array

        Get
            If ComIsBusy() Then
                ComActive = False
                Return "NoData"
            End If

            Dim Bcount As Integer
            ' Read Headers
            GetMultiRegister(2048, 35)

            ' Twelve values each, matching the twelve-element header arrays.
            Array.ConstrainedCopy(Registers, 0, Act_PeakPos, 0, 12)
            Array.ConstrainedCopy(Registers, 12, Act_BitLocation, 0, 12)
            Act_BitCode = Registers(24)
            Act_Coarse = Registers(25)
            Act_Position = Registers(26)
            Act_Pixel_Offset = Registers(27)
            Act_Cal_Task = Registers(28)
            Act_Turns = Registers(29)
            Act_Baseline = Registers(30)
            Act_SmoothFact = Registers(31)
            Act_Sensor_Status = Registers(32)
            Act_Video_PeakY = Registers(33)
            Act_Video_PeakX = Registers(34)

            ' Scales the raw position from 13950 counts to 8192: 6975 gives 4096, and the angle is
            ' then 360 * 4096 / 8192 = 180 degrees.
            Position = Act_Position * 8192 / 13950
            AmplitudeLevel = Act_Video_PeakY
            Angle = 360 * Position / (2 ^ 13)

            '  Now read the CCD
            Array.Clear(CCD_Data, 0, 250)  'Clear the data
            ' First read Front 125
            GetMultiRegister(2083, 125)  'PIX0       0x0823
            ' CCD_Raw_Data returns the CCD_Data array itself, so this copy lands in CCD_Data; the
            ' second block starts at 2208 = 2083 + 125 and fills elements 125 to 249, leaving the
            ' 251st slot untouched.
            Array.ConstrainedCopy(Registers, 0, CCD_Raw_Data, Bcount, 125)

            GetMultiRegister(2208, 125)  'PIX125
            Array.ConstrainedCopy(Registers, 0, CCD_Raw_Data, Bcount + 125, 125)
            ' The busy flag is cleared before ReadingReady so that handlers can query the device
            ' again at once.
            ComActive = False
            RaiseEvent ReadingReady()

            Return "Ok"

        End Get

    End Property
    Public ReadOnly Property R140_SW1Test As String
        Get
            GetSingleRegister(&H140S)
            Return RcvString
        End Get
    End Property
    Public Property R13F_Auxport As String
        Get
            GetSingleRegister(&H13FS)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H13FS, value)
        End Set
    End Property
    ''' <summary>
    ''' The getter clears the first 250 CCD samples; the setter only changes CCD_Count and does not
    ''' resize the arrays sized at construction.
    ''' </summary>
    Public Property P33_Edge_Data As String
        Get

            Array.Clear(CCD_Data, 0, 250)  'Clear the data
            Return ""
        End Get
        Set(ByVal Value As String)
            CCD_Count = Val(Value)

        End Set

    End Property
    ''' <summary>
    ''' Returns the array object itself, so callers see the next trace read without fetching again.
    ''' </summary>
    Public ReadOnly Property CCD_Raw_Data As Short()
        Get
            Return CCD_Data

        End Get
    End Property

    ''' <summary>
    ''' The value text is converted implicitly to Short when passed to the write.
    ''' </summary>
    Public Property R105_OperatingMode As String
        Get
            GetSingleRegister(&H105S)
            Return RcvString
        End Get
        Set(value As String)
            SendSingleRegister(&H105S, value)
        End Set
    End Property

    Public Property R339_Optical_Pulsewidth As String
        Get
            GetSingleRegister(&H339S)
            Return RcvString
        End Get
        Set(value As String)
            SendSingleRegister(&H339S, value)
        End Set
    End Property

    Public Property R380_USER0 As String
        Get
            GetDoubleRegister(&H380S)
            Return RcvString
        End Get
        Set(value As String)
            SendDoubleRegister(&H380S, value)
        End Set
    End Property
    Public Property R384_USER1 As String
        Get
            GetDoubleRegister(&H384S)
            Return RcvString
        End Get
        Set(value As String)
            SendDoubleRegister(&H384S, value)
        End Set
    End Property
    Public Property R388_USER2 As String
        Get
            GetDoubleRegister(&H388S)
            Return RcvString
        End Get
        Set(value As String)
            SendDoubleRegister(&H388S, value)
        End Set
    End Property
    Public Property R38C_USER3 As String
        Get
            GetDoubleRegister(&H38CS)
            Return RcvString
        End Get
        Set(value As String)
            SendDoubleRegister(&H38CS, value)
        End Set
    End Property

    ''' <summary>
    ''' Register addresses, plus the coil commands at &amp;H1000 plus their coil number. BuildList
    ''' uses these names as display labels through ToString, but the coil entries and FC methods
    ''' address coils 1 to 7 directly.
    ''' </summary>
    Enum MoBs As Integer
        '   Modbus Addresses (Registers)
        R000_Status = &H0S
        R001_Position = &H1S
        R003_Angle = &H3S
        R005_PosLast = &H5S
        R040_Errors = &H40S
        FC51_DeviceReset = &H1001S
        FC52_SaveEEPROM = &H1002S
        FC53_RestoreFromEEPROM = &H1003S
        FC54_RestoreFactory = &H1004S
        FC55_ClearStatus = &H1005S
        FC56_ClearErrCount = &H1006S
        FC57_SaveUserVars = &H1007S
        FC59_UnknownFunction = &H1009S
        R100_SetNewPos = &H100S
        R102_GetPosOfs = &H102S
        R104_DevAddr = &H104S
        R105_OperatingMode = &H105S
        R106_Temperature = &H106S
        R130_ScanStart = &H130S
        R132_VoltageOffset = &H132S
        R133_VoltGainPos = &H133S
        R134_VoltGainNeg = &H134S
        R135_CurrentGain = &H135S
        R136_MaxTurns = &H136S
        R137_Resolution = &H137S
        R138_SSIBaudRate = &H138S
        R139_ComSetup = &H139S
        R13A_Amplitude = &H13AS
        R13B_CalProgress = &H13BS
        R13C_LED_Current = &H13CS
        R13D_SerialMode = &H13DS
        R13E_SSIMode = &H13ES
        R13F_Port_Test = &H13FS
        R140_SW_Test = &H140S
        R141_XScale = &H141S
        R200_VoltageMode = &H200S
        R201_VoltageScale = &H201S
        R204_CurrentMode = &H204S
        R205_CurrentScale = &H205S
        R208_ResetMode = &H208S
        R209_PresetValue = &H209S
        R20B_TurnDirection = &H20BS
        R20C_PowerUpMode = &H20CS
        R230_SetPoint1ON = &H230S
        R232_SetPoint1OFF = &H232S
        R234_SetPoint2ON = &H234S
        R236_SetPoint2OFF = &H236S
        R237_RestoreRange = &H237S
        R238_SetTalker = &H238S
        R300_ADC_VREF = &H300S
        R301_ADC_V5 = &H301S
        R302_ADC_V12 = &H302S
        R303_ADC_V24 = &H303S
        R304_ADCREAD5 = &H304S
        R305_ADCREAD6 = &H305S
        R306_ADCREAD8 = &H306S
        R307_ADCREAD9 = &H307S
        R330_DAC1CHAN1 = &H330S
        R331_DAC1CHAN2 = &H331S
        R332_DAC1CHAN3 = &H332S
        R333_DAC1CHAN4 = &H333S
        R334_BitField = &H334S
        R339_OpticalPulse = &H339S
        R380_USER0 = &H380S
        R384_USER1 = &H384S
        R388_USER2 = &H388S
        R38C_USER3 = &H38CS
        R999_BadReg = &H999S
        R400_DeviceName = &H400S
        R404_Version = &H404S
        R408_SerialNumber = &H408S
        R800_GetPixHeader = &H800S
        R823_GetPixel1 = &H823S
        R8A0_GetPixel2 = &H8A0S

    End Enum

#End Region
    ' End of all functions
    ' Colection of Property Commands

#Region "Bad Test and Setup commands, do not use"
    ''' <summary>
    ''' Reads the 35-register trace header into the shared buffer only; the text "done" is returned
    ''' whether or not the read succeeded.
    ''' </summary>
    Public ReadOnly Property P80_Trace_Header As String
        Get

            GetMultiRegister(&H800S, 35)

            Return "done"

        End Get

    End Property

    ''' <summary>
    ''' Case 0 reads register &amp;H999, case 1 reads registers 0 and 1 as one 32-bit value, case 2
    ''' sets coil &amp;H1009. Any other number performs no access and returns the previous
    ''' RcvString.
    ''' </summary>
    Public Property R999_BadStuff(ByVal Bad As Integer) As String
        Get
            Select Case Bad
                Case 0
                    GetSingleRegister(&H999S)
                Case 1
                    GetDoubleRegister(&H0S)
                Case 2
                    SendSingleCoil(&H1009S, True)
            End Select
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H999S, value)
        End Set
    End Property

#End Region

End Class
