' Drives an encoder over ModBus RTU through the WSMBS control, turning reads and writes of its
' holding registers and command coils into properties, methods and events. Public members call
' private helpers that each check PortAvailable, wait in ComIsBusy, set ComActive, call the
' library with the shared Registers buffer and finish in ComAnalysis, which marks failures and
' raises AckNack, SendString and ReceiveString before clearing ComActive. Results come back
' through shared fields (Result, RcvString, RegValue, Registers), so the caller must read them
' right after the helper returns and before the next transfer. Initport must run first; until then
' every helper returns without a transfer. The nested clsCommands builds a register catalogue for
' ReadAll and WriteCmd, and clsStatus holds the error counters filled from the block at &H40.
Imports WSMBS
Public Class clsMR341ModBusCommands
    ''' <summary>
    ''' An identifier for constants to access specific registers in an actual device.
    ''' Not all of these Registers apply to any specific device
    ''' </summary>
    ''' <remarks>Since firmware versions change, the users must use caution not blindly
    ''' trust the numbers below to function across all versions.</remarks>
    Public Enum MoBs
        ''' <summary>
        ''' Register members carry their hex address in both the name and the value, e.g.
        ''' R13B_CalProgress is &amp;H130 + 11 = &amp;H13B. The FC members add &amp;H1000 to a coil
        ''' number so they stay apart from register numbers: FC53_RestoreFromEEPROM is &amp;H1003,
        ''' and the matching sub writes coil 3. In this file BuildList uses only the member names,
        ''' as command labels, and sets each address separately.
        ''' </summary>
        R000_Status = 0
        R001_Angle = 1
        R002_Amplitude = 2
        R003_Pos_Raw = 3
        R040_Errors = 64
        FC51_DeviceReset = &H1000 + 1
        FC52_SaveEEPROM = &H1000 + 2
        FC53_RestoreFromEEPROM = &H1000 + 3
        FC54_RestoreFactory = &H1000 + 4
        FC55_ClearStatus = &H1000 + 5
        FC56_ClearErrCount = &H1000 + 6
        FC59_UnknownFunction = &H1000 + 9
        R100_SetNewPos = &H100 + 0
        R101_GetPosOfs = &H100 + 1
        R104_DevAddr = &H100 + 4
        R105_OperatingMode = &H100 + 5
        R106_Temperature = &H100 + 6
        R130_ScanStart = &H130
        R132_VoltageOffset = &H130 + 2
        R133_VoltGainPos = &H130 + 3
        R134_VoltGainNeg = &H130 + 4
        R135_CurrentGain = &H130 + 5
        R136_MaxTurns = &H130 + 6
        R137_Resolution = &H130 + 7
        R138_SSIBaudRate = &H130 + 8
        R139_ComSetup = &H130 + 9
        R13A_Volt24 = &H130 + 10
        R13B_CalProgress = &H130 + 11
        R13D_SerialMode = &H130 + 13
        R13E_SSIMode = &H130 + 14
        R140_GainA = &H140 + 0
        R141_OfsA = &H140 + 1
        R142_GainB = &H140 + 2
        R143_OfsB = &H140 + 3
        R144_PWR1 = &H140 + 4
        R145_PWR2 = &H140 + 5
        R200_VoltageMode = &H200 + 0
        R201_VoltageScale = &H200 + 1
        R202_CurrentMode = &H200 + 2
        R203_CurrentScale = &H200 + 3
        R204_Filter = &H200 + 4
        R205_ResetMode = &H200 + 5
        R206_PresetValue = &H200 + 6
        R207_TurnDirection = &H200 + 7
        R230_SetPoint1ON = &H230 + 0
        R232_SetPoint1OFF = &H230 + 2
        R234_SetPoint2ON = &H230 + 4
        R236_SetPoint2OFF = &H230 + 6
        R237_SetPulseWidth = &H230 + 7
        R238_SetTalker = &H230 + 8
        R300_ADC_RatioA = &H300 + 0
        R301_ADC_RatioB = &H300 + 1
        R302_ADC_SRCPWR = &H300 + 2
        R303_ADC_V24 = &H300 + 3
        R330_DAC1CHAN1 = &H330 + 0
        R331_DAC1CHAN2 = &H330 + 1
        R332_DAC1CHAN3 = &H330 + 2
        R333_DAC1CHAN4 = &H330 + 3
        R334_BitField = &H330 + 4
        R339_OpticalPulse = &H330 + 9
        ''' <summary>
        ''' &amp;H999 is 2457 decimal and is the address R999_BadStuff reads and writes.
        ''' </summary>
        R999_BadReg = &H999
        R400_DeviceName = &H400 + 0
        R404_Version = &H400 + 4
        R408_SerialNumber = &H400 + 8
        R800_SendCalData = &H800
        R823_GetPixel1 = &H823
        R8A0_GetPixel2 = &H8A0
    End Enum
    ''' <summary>
    ''' An identifier for the operation modes of an encoder.
    ''' Only is CAL mode can EEPROM and configuration registers be written to.
    ''' </summary>
    Public Enum OpMode
        ''' <summary>
        ''' Members take 0 to 3 in declaration order, and these numbers are what the R105_Set...
        ''' subs write to register &amp;H105, so inserting or reordering members changes what is
        ''' sent to the unit.
        ''' </summary>
        NORMAL
        CAL
        ENG
        RAW
    End Enum
    ''' <summary>
    ''' Internal Structure for accesses to registers. This works on all
    ''' current .NET API. 
    ''' </summary>
    ''' <remarks>This allows writing from SPI or ModBus in a decoupled manner
    ''' that allow simultaneous I/O without much carefull software 
    ''' preparation or calculations</remarks>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Explicit, Pack:=1)> _
    Structure strucPacket
        ''' <summary>
        ''' 16 bit value in Big-Endian format
        ''' </summary>
        <Runtime.InteropServices.FieldOffset(0)> _
        Dim R1 As Int16
        ''' <summary>
        ''' 16 bit value in Big-Endian format
        ''' </summary>
        <Runtime.InteropServices.FieldOffset(2)> _
        Dim R0 As Int16
        ''' <summary>
        ''' 32 bit value in Big-Endian format
        ''' </summary>
        <Runtime.InteropServices.FieldOffset(0)> _
        Dim Count As Int32

        ''' <summary>
        ''' 16 bit channel value in Big-Endian format
        ''' </summary>
        <Runtime.InteropServices.FieldOffset(0)> _
        Dim CH0 As Int16
        ''' <summary>
        ''' 16 bit channel value in Big-Endian format
        ''' </summary>
        <Runtime.InteropServices.FieldOffset(2)> _
        Dim CH1 As Int16
        ''' <summary>
        ''' 16 bit channel value in Big-Endian format
        ''' </summary>
        <Runtime.InteropServices.FieldOffset(4)> _
        Dim CH2 As Int16
        ''' <summary>
        ''' 16 bit channel value in Big-Endian format
        ''' </summary>
        <Runtime.InteropServices.FieldOffset(6)> _
        Dim CH3 As Int16
        ''' <summary>
        ''' 8 bit HighByte
        ''' </summary>
        <Runtime.InteropServices.FieldOffset(0)> _
        Dim CHH0 As Char
        ''' <summary>
        ''' 8 bit LowByte
        ''' </summary>
        <Runtime.InteropServices.FieldOffset(1)> _
        Dim CHH1 As Char
        ''' <summary>
        ''' 8 bit HighByte
        ''' </summary>
        <Runtime.InteropServices.FieldOffset(2)> _
        Dim CHH2 As Char
        ''' <summary>
        ''' 8 bit LowByte
        ''' </summary>
        <Runtime.InteropServices.FieldOffset(3)> _
        Dim CHH3 As Char
    End Structure

    ''' <summary>
    ''' API 
    ''' </summary>
    Private Enum Reg334Mask
        ''' <summary>
        ''' Each member has exactly one bit set, from bit 0 (Preset, 1) up to bit 4 (PowerDown,
        ''' &amp;H10), so they can be combined with Or and tested with And against a register value.
        ''' </summary>
        Preset = &H1
        Direction = &H2
        Duplex = &H4
        SSIMode = &H8
        PowerDown = &H10
    End Enum

    ''' <summary>
    ''' Created by the first InitializePort call; while it is Nothing, PortAvailable returns False
    ''' and every transfer helper exits before touching the port.
    ''' </summary>
    Private WithEvents WSMBS1 As WSMBSControl

    Private iComPortName As String
    ''' <summary>
    ''' Read only by InitializePort, so changing it or ComPortName through the properties has no
    ''' effect on an open port until Initport runs again.
    ''' </summary>
    Private iBaudrate As Integer = 57600

    Private Const CRLF As String = vbCrLf
    ''' <summary>
    ''' &amp;HEB is 235. Every request is addressed to this value, so it has to match the unit's
    ''' address; R104_DevAddress reads or changes the unit's side only.
    ''' </summary>
    Private iDeviceAddress As Byte = &HEB ' Default adress
    Private ReturndDeviceAddress As Byte

    ''' <summary>
    ''' Outcome of the most recent library call, tested by the polls and getters right after a
    ''' helper returns; helpers that exit early leave it untouched, so it can still hold an older
    ''' outcome.
    ''' </summary>
    Private Result As WSMBS.Result
    ''' <summary>
    ''' LastStatus keeps the previous status word so StatusChanged fires only on a change; polls
    ''' that read 0, 0, then 4 raise the event once, with 4.
    ''' </summary>
    Private Status As Int16
    Private LastStatus As Int16 = 0
    Private VersionLevel As Double
    Private DoEventReport As Boolean
    ''' <summary>
    ''' Text of the last value read as signed decimal, or "err" after a failed transfer. Most
    ''' getters return it as is, so it must be taken before another transfer replaces it.
    ''' </summary>
    Private RcvString As String
    Private TimeExpired As String = "Nothing!"
    Private TrimChars As Char() = New Char() {Chr(&HD), Chr(&HA), "<", ">", " "}
    Public OnTimeout As Boolean
    Public ok As Boolean
    ''' <summary>
    ''' Set True only by IsUnitReady after a successful read of register 0 and cleared by Close;
    ''' AccessError clears it only when the control is Nothing.
    ''' </summary>
    Private iIsConnected As Boolean
    ''' <summary>
    ''' Mirrors the outcome of the last WSMBS1.Open in InitializePort; Close does not change it.
    ''' </summary>
    Private iComPortOpen As Boolean
    Public ReportErrors As Boolean = True

    ''' <summary>
    ''' Event that occures when communications "force" the device offline.
    ''' </summary>
    ''' <remarks>Communications by API functions can cause this event if the
    ''' Port is unavailable or not started. Devices must be re-INT after this event</remarks>
    Public Event Disconnected()

    Public Event Time_Out(ByVal Source As String)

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
    ''' Event that can be used to display the sent string.
    ''' </summary>
    Public Event SendString(ByVal SerialStrg As String)
    ''' <summary>
    ''' Event that can be used to display the received string.
    ''' </summary>
    Public Event ReceiveString(ByVal SerialStrg As String)
    ''' <summary>
    ''' Event that occures when the status changed.
    ''' </summary>
    Public Event StatusChanged(ByVal Status As Int16)
    ''' <summary>
    ''' Event that occures at completion of commands. Result is textual, Errnum is ususally ModBus Error Code
    ''' </summary>
    ''' <param name="AckstrgStrg">Result as text string</param>
    ''' <param name="Errnum">Numerical result in error code</param>
    Public Event AckNack(ByVal AckstrgStrg As String, ByVal Errnum As Integer)
    ''' <summary>
    ''' Event that occures when communications have modified any appropriate parameters.
    ''' </summary>
    Public Event ParameterChanged(ByVal RegCmd As Integer)
    ''' <summary>
    ''' Event that occures when readings are ready to be used. 
    ''' </summary>
    Public Event ReadingReady()
    ''' <summary>
    ''' Event that occures when the voltage scale has changed.
    ''' </summary>
    Public Event VoltageScaleChanged(ByVal Scale As Integer)
    ''' <summary>
    ''' Event that occures when the voltage mode has changed.
    ''' </summary>
    Public Event VoltageModeChanged(ByVal Mode As Integer)
    ''' <summary>
    ''' Event that occures when the current scale has changed by direct communications
    ''' </summary>
    Public Event CurrentScaleChanged(ByVal Scale As Integer)
    ''' <summary>
    ''' Event that occures when the current mode changed.
    ''' </summary>
    Public Event CurrentModeChanged(ByVal Mode As Integer)
    ''' <summary>
    ''' Event that occures when the Calibration data has been written.
    ''' </summary>
    ''' <param name="Page">Page number, up to 10</param>
    Public Event CalDataWrite(ByVal Page As Integer)
    ''' <summary>
    ''' Set by ComAnalysis after any failed transfer and cleared only in IsUnitReady, so once set it
    ''' stays True through later successful transfers.
    ''' </summary>
    Public Timeout As Boolean = False
    ''' <summary>
    ''' One-transfer-at-a-time flag: every helper except GetMultiRegister sets it before the library
    ''' call, ComAnalysis clears it afterwards, and ComIsBusy waits on it.
    ''' </summary>
    Public ComActive As Boolean = False

    ''' <summary>
    ''' Last angle reading, filled by the polls and by R002_PositionAngle; held as Double but each
    ''' assignment comes from an integer register value.
    ''' </summary>
    Public Angle As Double

    ''' <summary>
    ''' Sixteen entries in a fixed order. StatusRefreshList fills them by position from the block at
    ''' &amp;H40, so this order must follow the unit's counter register order.
    ''' </summary>
    Private lstStatus As New List(Of clsStatus)
    ''' <summary>
    ''' Catalogue built once in the constructor and exposed through ListCommands; ReadAll and
    ''' WriteCmd accept this list or any other of the same type.
    ''' </summary>
    Private WithEvents lstCommands As ObjectModel.ObservableCollection(Of clsCommands)
    ''' <summary>
    ''' Overlay that splits a 32-bit value into two 16-bit registers and joins them back; used by
    ''' GetDoubleRegister and SendDoubleRegister.
    ''' </summary>
    Private RegConv As New strucPacket
    Private RegisterValue As String
    ''' <summary>
    ''' Shared buffer for every transfer: reads land here from index 0 and writes are sent from
    ''' here, so each call overwrites what the previous one left. Its 126 entries cover the 64 of a
    ''' calibration page and the 16 error counters.
    ''' </summary>
    Private Registers(125) As Int16 ' Size 126
    ''' <summary>
    ''' Numeric form of the last single or double register read; set only when that read succeeds.
    ''' </summary>
    Private RegValue As Int32
    ''' <summary>
    ''' Receives coil states from GetSingleCoil; its one-coil read fills only index 0.
    ''' </summary>
    Private CoilState(7) As Boolean
    ''' <summary>
    ''' Builds the status table and command catalogue without touching the port; no transfer can
    ''' succeed until Initport is called.
    ''' </summary>
    Public Sub New()
        Me.InitializeStatus()
        Me.lstCommands = clsCommands.BuildList

    End Sub

    Public ReadOnly Property ListCommands As ObjectModel.ObservableCollection(Of clsCommands)
        Get
            Return Me.lstCommands
        End Get
    End Property

    ''' <summary>
    ''' Each number is a group in the high byte Or a code in the low byte: &amp;H100 EEPROM,
    ''' &amp;H200 hardware, &amp;H300 sensor, &amp;H400 command errors. For example 3 Or &amp;H200
    ''' gives &amp;H203, which StatusGetDescription maps to "Voltage Reference". The 5 + 4 + 1 + 6
    ''' entries make the 16 that R040_ErrorCounts reads, and every severity starts at 0.
    ''' </summary>
    Private Sub InitializeStatus()
        Dim iType As Int16 = &H100
        Me.lstStatus.Add(New clsStatus(1 Or iType, "EEPROM Init", 0))
        Me.lstStatus.Add(New clsStatus(2 Or iType, "EEPROM Checksum", 0))
        Me.lstStatus.Add(New clsStatus(3 Or iType, "EEPROM CS Low Bank", 0))
        Me.lstStatus.Add(New clsStatus(4 Or iType, "EEPROM CS High Bank", 0))
        Me.lstStatus.Add(New clsStatus(5 Or iType, "EEPROM Bad Value", 0))
        iType = &H200
        Me.lstStatus.Add(New clsStatus(1 Or iType, "Bad Hardware", 0))
        Me.lstStatus.Add(New clsStatus(2 Or iType, "Bad Firmware", 0))
        Me.lstStatus.Add(New clsStatus(3 Or iType, "Voltage Reference", 0))
        Me.lstStatus.Add(New clsStatus(4 Or iType, "Voltage 24V low", 0))
        iType = &H300
        Me.lstStatus.Add(New clsStatus(2 Or iType, "Sensor Disconnect", 0))
        iType = &H400
        Me.lstStatus.Add(New clsStatus(1 Or iType, "CMD Unknown Function", 0))
        Me.lstStatus.Add(New clsStatus(2 Or iType, "CMD Unknown Register", 0))
        Me.lstStatus.Add(New clsStatus(3 Or iType, "CMD Wrong Register Count", 0))
        Me.lstStatus.Add(New clsStatus(4 Or iType, "CMD Wrong Device Addr", 0))
        Me.lstStatus.Add(New clsStatus(5 Or iType, "CMD Wrong Value", 0))
        Me.lstStatus.Add(New clsStatus(6 Or iType, "CMD Checksum", 0))

    End Sub

    Public ReadOnly Property StatusList As List(Of clsStatus)
        Get
            Return Me.lstStatus
        End Get
    End Property

    ' Special case to extract status
    Private Sub StatusRefreshList(ByVal Regsiters As Int16(), ByVal NumRegs As Int16)
        ' Entry i receives Registers(i), which after R040_ErrorCounts holds register &H40 + i.
        ' Each assignment goes through clsStatus.ErrorCount, which splits off the active flag. A
        ' NumRegs larger than the list's 16 entries would index past its end and throw.
        Dim i As Integer
        For i = 0 To NumRegs - 1
            Me.lstStatus(i).ErrorCount = Me.Registers(i)
        Next
    End Sub

    ' Return text description of status code or ""
    Default Public ReadOnly Property StatusGetDescription(ByVal ErrNum As Int16) As String
        Get
            ' Linear search that returns the first entry with a matching number, or "" when none
            ' matches; e.g. Me(&H402) gives "CMD Unknown Register", while Me(&H301) gives ""
            ' because the sensor group only defines &H302.
            Dim Err As clsStatus
            For Each Err In lstStatus
                If ErrNum = Err.Number Then
                    Return Err.Description
                End If
            Next
            Return ""
        End Get
    End Property
    Private Sub InitializePort()

        ' Attempt to close, could come from a situation where the port is broken or busy
        If WSMBS1 Is Nothing Then
            WSMBS1 = New WSMBSControl
        Else
            WSMBS1.Close()
        End If

        ' RTU framing with no parity, one stop bit and a response timeout of 200, after which the
        ' library reports the request as failed instead of waiting further.
        WSMBS1.BaudRate = iBaudrate
        WSMBS1.PortName = iComPortName
        WSMBS1.Mode = WSMBS.Mode.RTU
        WSMBS1.Parity = WSMBS.Parity.None
        WSMBS1.ResponseTimeout = CUInt(200)
        WSMBS1.StopBits = 1
        WSMBS1.LicenseKey("XXXX-XXXX-XXXX-XXXX-XXXX-XXXX")

        ' Open's outcome is stored in Result and in iComPortOpen. A failed open still leaves the
        ' control assigned, so PortAvailable passes and later transfers reach the library.
        Result = WSMBS1.Open()
        If Result <> WSMBS.Result.Success Then
            iComPortOpen = False
        Else
            iComPortOpen = True
        End If
    End Sub
    ''' <summary>
    ''' To avoid opening a port when unused.
    ''' </summary>
    ''' <remarks>This does not allow the port to change; this must be done with 
    ''' another overload.</remarks>
    Public Sub Initport()
        ' Reopens with the stored ComPortName and Baudrate, as last set through the properties or
        ' the other overload.
        InitializePort()
    End Sub
    ''' <summary>
    ''' To initialize the target port to the encoder.
    ''' </summary>
    Public Sub Initport(ByVal PortName As String, ByVal Baudrate As Integer)
        ' The settings are stored before opening, so the properties report them even if the open
        ' fails.
        Me.iComPortName = PortName
        Me.iBaudrate = Baudrate
        Me.InitializePort()
    End Sub
    ''' <summary>
    ''' Close the comm device
    ''' </summary>
    Public Sub Close()
        ' iIsConnected is cleared before the close so it ends False even when the close throws;
        ' any exception is swallowed, including the one from a control that was never created.
        Try
            Me.iIsConnected = False
            WSMBS1.Close()
        Catch Ex As Exception

        End Try
    End Sub

    Private Sub SwitchPort()
        ' Only closes the port; nothing here reopens it.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Takes effect on the next transfer, since every helper reads it per call.
    ''' </summary>
    Public Property DeviceAddress() As Byte
        Get
            Return iDeviceAddress
        End Get
        Set(ByVal Value As Byte)
            iDeviceAddress = Value
        End Set
    End Property
    Public Property ComPortName() As String
        Get
            Return iComPortName
        End Get
        Set(ByVal Value As String)
            iComPortName = Value
        End Set
    End Property
    Public Property Baudrate() As Integer
        Get
            Return iBaudrate
        End Get
        Set(ByVal Value As Integer)
            iBaudrate = Value
        End Set
    End Property
    ''' <summary>
    ''' Gates ParameterChanged only: with False, writes still happen but raise no event.
    ''' </summary>
    Public Property EventReport() As Boolean
        Get
            Return DoEventReport
        End Get
        Set(ByVal Value As Boolean)
            DoEventReport = Value
        End Set
    End Property
    ''' <summary>
    ''' Probes the unit by reading register 0. Timeout is reset first, so a successful probe leaves
    ''' it False; iIsConnected then follows Result, which is this read's outcome unless the helper
    ''' left early.
    ''' </summary>
    Public Function IsUnitReady() As Boolean
        ' Return a boolean to show success
        Me.Timeout = False
        Me.GetSingleRegister(&H0)
        Me.iIsConnected = (Result = WSMBS.Result.Success)
        Return (Me.iIsConnected)
    End Function
    ''' <summary>
    ''' Returns the status cached by the last poll; no transfer is made.
    ''' </summary>
    Public ReadOnly Property Sys_Stat() As Int32
        Get
            Return (Status)
        End Get
    End Property
    ''' <summary>
    ''' Amplitude cached by R000_Stat_Angle_Lvl_Async or R000_Stat_Angle_Lvl_Pos_Async; 0 until one
    ''' of them succeeds.
    ''' </summary>
    Public ReadOnly Property Sys_Level() As Int32
        Get
            Return (AmplitudeLevel)
        End Get
    End Property


    ''' <summary>
    ''' Makes two separate transfers through the property getters, register 1 for the angle and then
    ''' register 0 for the status. Status is compared with LastStatus only after both, so
    ''' StatusChanged fires at most once per call.
    ''' </summary>
    Public Sub R001_AngleAsync()
        Dim Val As Int32 = CInt(Angle)
        ' A failed read ("err") keeps the previous value.
        If Not Int32.TryParse(R001_Angle, Val) Then Val = CInt(Angle)
        Angle = Val ' Tricky, we take double!
        Val = Status
        If Not Int32.TryParse(R000_SystemStatus, Val) Then Val = Status
        Status = Val
        If Status <> LastStatus Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Status
    End Sub


    ''' <summary>
    ''' Each Get makes a transfer and returns RcvString: the register as signed decimal, "err" on
    ''' failure, or the previous text when the port is missing or busy and the read is skipped.
    ''' </summary>
    Public ReadOnly Property R001_Angle() As String
        Get
            GetSingleRegister(1)
            Return (RcvString)
        End Get

    End Property
    Public ReadOnly Property R002_Amplitude() As String
        Get
            GetSingleRegister(2)
            Return (RcvString)
        End Get

    End Property
    ''' <summary>
    ''' For the setter, Val takes the leading number from the text and Int rounds it down, so "12.7"
    ''' sends 12, "-3.5" sends -4 and text with no number sends 0. Results outside -32768 to 32767
    ''' cannot be converted for the Int16 parameter and throw.
    ''' </summary>
    Public Property R003_PosRaw() As String
        Get
            GetSingleRegister(3)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(3, CInt(Int(Val(Value))))
        End Set
    End Property
    ''' <summary>
    ''' Both are filled only by the multi-register polls and only when their read succeeds.
    ''' </summary>
    Public AmplitudeLevel As Int16
    Public PosRaw As Int16

    ''' <summary>
    ''' Reads status and angle as one two-register request from address 0, so both come from the
    ''' same reply. On failure, Angle, Status and LastStatus keep their previous values.
    ''' </summary>
    Public Sub R000_Pos_Stat_Async()
        GetMultiRegister(0, 2)
        If Result <> WSMBS.Result.Success Then Exit Sub
        Status = Me.Registers(0)
        Angle = Me.Registers(1)
        If Status <> LastStatus Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Status
    End Sub
    ''' <summary>
    ''' Same as R000_Pos_Stat_Async with a third register, the amplitude, from address 2.
    ''' </summary>
    Public Sub R000_Stat_Angle_Lvl_Async()
        GetMultiRegister(0, 3)
        If Result <> WSMBS.Result.Success Then Exit Sub
        Status = Me.Registers(0)
        Angle = Me.Registers(1)
        AmplitudeLevel = Me.Registers(2)
        If Status <> LastStatus Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Status
    End Sub

    ''' <summary>
    ''' Four registers from address 0 arrive in Registers in the order status, angle, amplitude, raw
    ''' position.
    ''' </summary>
    Public Sub R000_Stat_Angle_Lvl_Pos_Async()
        GetMultiRegister(0, 4)
        If Result <> WSMBS.Result.Success Then Exit Sub
        Status = Me.Registers(0)
        Angle = Me.Registers(1)
        AmplitudeLevel = Me.Registers(2)
        PosRaw = Me.Registers(3)
        If Status <> LastStatus Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Status
    End Sub

    ''' <summary>
    ''' Reads the 16 counters &amp;H40 to &amp;H4F in one request and passes them to
    ''' StatusRefreshList, which fills StatusList by position; after a failed read the list keeps
    ''' its old counts.
    ''' </summary>
    Public Sub R040_ErrorCounts()
        GetMultiRegister(&H40, 16)
        If Result <> WSMBS.Result.Success Then Exit Sub
        Me.StatusRefreshList(Me.Registers, 16)

        'Cant parse a set of bits, however the array will have the info.
    End Sub
    ' System Registers
    ' Write only
    Public Property R100_PositionSet() As String
        Get
            ' Getter and setter both use register &H100; setter text is parsed the same way as in
            ' R003_PosRaw.
            GetSingleRegister(&H100)
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendSingleRegister(&H100, CInt(Int(Val(SetValue))))
        End Set
    End Property
    Public Property R101_PositionOffset() As String
        Get
            GetSingleRegister(&H101)
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendSingleRegister(&H101, CInt(Int(Val(SetValue))))
        End Set
    End Property
    Public ReadOnly Property R002_PositionAngle() As String
        Get
            ' Reads register 1 whatever the name says, formats RegValue, and also stores it in
            ' Angle. A failed or busy read returns "err" and leaves Angle as it was.
            Result = WSMBS.Result.RESPONSE_TIMEOUT
            RcvString = "err"
            ' Because Result and RcvString are preset just above, an early exit in
            ' GetSingleRegister for a missing or busy port ends in the failure branch.
            GetSingleRegister(1)
            If Result <> WSMBS.Result.Success Then Return (RcvString)
            ' The "0" format gives plain integer text, e.g. -15 becomes "-15".
            RcvString = RegValue.ToString("0")
            Angle = RegValue
            Return (RcvString)
        End Get

    End Property

    Public Property R200_VoltMode() As String
        Get
            GetSingleRegister(&H200)
            ' The event carries the raw Registers(0), while the getter returns RcvString; after a
            ' successful read both hold the same number.
            RaiseEvent VoltageModeChanged(Registers(0))
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendSingleRegister(&H200, CInt(Int(Val(SetValue))))
            ' The event fires with the parsed value right after the write, whatever Result the
            ' write returned.
            RaiseEvent VoltageModeChanged(CInt(Int(Val(SetValue))))
        End Set
    End Property
    Public Property R201_VoltScale() As String
        Get
            GetSingleRegister(&H201)
            ' Here the event value is parsed back from RcvString; Val("err") is 0, so a failed
            ' read reports scale 0 to listeners.
            RaiseEvent VoltageScaleChanged(CInt(Int(Val(RcvString))))
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendSingleRegister(&H201, CInt(Int(Val(SetValue))))
            RaiseEvent VoltageScaleChanged(CInt(Int(Val(SetValue))))
        End Set
    End Property
    Public Property R202_CurrentMode() As String
        Get
            GetSingleRegister(&H202)

            ' As in R200_VoltMode, the event carries Registers(0), not the returned text.
            RaiseEvent CurrentModeChanged(Registers(0))
            Return (RcvString)

        End Get
        Set(ByVal timer As String)
            SendSingleRegister(&H202, CInt(Int(Val(timer))))
            RaiseEvent CurrentModeChanged(CInt(Int(Val(timer))))
        End Set
    End Property
    Public Property R203_CurrentScale() As String
        Get
            GetSingleRegister(&H203)
            ' As in R201_VoltScale, a failed read reports 0 through the event, because Val("err")
            ' is 0.
            RaiseEvent CurrentScaleChanged(CInt(Int(Val(RcvString))))
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendSingleRegister(&H203, CInt(Int(Val(SetValue))))
            RaiseEvent CurrentScaleChanged(CInt(Int(Val(SetValue))))
        End Set
    End Property
    Public Property R204_Filter() As String
        Get
            GetSingleRegister(&H204)
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendSingleRegister(&H204, CInt(Int(Val(SetValue))))
        End Set
    End Property
    Public Property R205_Reset_Mode() As Integer
        Get
            GetSingleRegister(&H205)
            ' The reply is clamped to 0 or 1 inside the shared buffer before it is returned, e.g.
            ' 3 becomes 1 and -2 becomes 0; a skipped read clamps whatever Registers(0) held.
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return (Registers(0))
        End Get
        Set(ByVal NewMode As Integer)
            ' NewMode is sent without clamping; values outside the Int16 range cannot be converted
            ' for the write and throw.
            SendSingleRegister(&H205, CInt(NewMode))
        End Set
    End Property
    Public Property R206_ResetValue() As String
        Get
            GetSingleRegister(&H206)
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendSingleRegister(&H206, CInt(Int(Val(SetValue))))
        End Set
    End Property
    Public Property R207_Direction() As Integer
        Get
            GetSingleRegister(&H207)
            ' Clamped to 0 or 1, as in R205_Reset_Mode.
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return (Registers(0))
        End Get
        Set(ByVal NewDirection As Integer)
            SendSingleRegister(&H207, CInt(NewDirection))
        End Set
    End Property


    Public Property R230_SetPoint1_ON() As String
        Get
            ' Set points span two registers, here &H230 and &H231. The getter joins them into one
            ' 32-bit value and the setter splits the parsed text, e.g. 70000 goes out as 1 and
            ' 4464, since 65536 + 4464 is 70000.
            GetDoubleRegister(&H230)
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendDoubleRegister(&H230, CInt(Int(Val(SetValue))))
        End Set
    End Property
    Public Property R232_SetPoint1_OFF() As String
        Get
            ' Register pair &H232 and &H233, handled like R230_SetPoint1_ON.
            GetDoubleRegister(&H232)
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendDoubleRegister(&H232, CInt(Int(Val(SetValue))))
        End Set
    End Property
    Public Property R234_SetPoint2_ON() As String
        Get
            ' Register pair &H234 and &H235, handled like R230_SetPoint1_ON.
            GetDoubleRegister(&H234)
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendDoubleRegister(&H234, CInt(Int(Val(SetValue))))
        End Set
    End Property
    Public Property R236_SetPoint2_OFF() As String
        Get
            ' Register pair &H236 and &H237, handled like R230_SetPoint1_ON.
            GetDoubleRegister(&H236)
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendDoubleRegister(&H236, CInt(Int(Val(SetValue))))
        End Set
    End Property
    Public Property R237_SetPulswidth() As String
        Get
            ' A single register, unlike the set points before it.
            GetSingleRegister(&H237)
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            SendSingleRegister(&H237, CInt(Int(Val(SetValue))))
        End Set
    End Property

    Public ReadOnly Property R334_EEBitFields() As Boolean
        Get
            ' 820 is &H334 in decimal. CBool of the decimal text gives False for "0" and True for
            ' any other number, e.g. "5", so single bits are not separated; "err" after a failed
            ' read cannot be converted and throws.
            GetSingleRegister(820)
            Return (CBool(RcvString))
        End Get
    End Property

    Public Property R238_SetTalker() As Integer
        Get
            GetSingleRegister(&H238)
            ' Returns the raw buffer value without clamping, so after a skipped read it is
            ' whatever Registers(0) last held.
            Return (Registers(0))
        End Get
        Set(ByVal NewSetting As Integer)
            SendSingleRegister(&H238, CInt(NewSetting))
        End Set
    End Property

    Public Property R104_DevAddress() As String
        Get
            GetSingleRegister(&H104)
            Return (RcvString)
        End Get
        Set(ByVal SetValue As String)
            ' Writing this changes the unit's address but not DeviceAddress, so later requests
            ' still go to the old address until DeviceAddress is set to match.
            SendSingleRegister(&H104, CInt(Int(Val(SetValue))))
        End Set
    End Property

    Public Sub R105_SetNormalMode()
        ' A single write with no read-back; R105_OperatingMode can read the mode the unit holds
        ' afterwards.
        SendSingleRegister(&H105, CInt(OpMode.NORMAL))
    End Sub
    Public Sub R105_SetCalMode()
        SendSingleRegister(&H105, CInt(OpMode.CAL))
    End Sub
    Public Sub R105_SetDdebugMode()
        SendSingleRegister(&H105, CInt(OpMode.ENG))
    End Sub
    Public Sub R105_SetRAWOutMode()
        SendSingleRegister(&H105, CInt(OpMode.RAW))
    End Sub
    Public ReadOnly Property R106_Temperature() As String
        Get
            GetSingleRegister(&H106)
            Return (RcvString)
        End Get
    End Property
    Public Sub FC51_DeviceReset()
        ' The six FC subs each switch on one coil, 1 to 6, whose number is the low part of the
        ' matching MoBs FC value, e.g. FC55_ClearStatus writes coil 5 (MoBs &H1005).
        SendSingleCoil(&H1, True)
    End Sub
    Public Sub FC52_SaveEEPROM()
        SendSingleCoil(&H2, True)
    End Sub
    Public Sub FC53_RestoreEEPROM()
        SendSingleCoil(&H3, True)
    End Sub

    Public Sub FC54_RestoreFactoyValues()
        SendSingleCoil(&H4, True)
    End Sub
    Public Sub FC55_ClearStatus()
        SendSingleCoil(&H5, True)
    End Sub
    Public Sub FC56_ClearErrorCount()
        SendSingleCoil(&H6, True)
    End Sub
    Public ReadOnly Property R000_SystemStatus() As String
        Get
            ' The status is returned as signed decimal text, so a word with the top bit set shows
            ' as negative, e.g. &H8004 reads as -32764.
            GetSingleRegister(&H0) 'This contains all four sensor status & errors
            Return (RcvString)
        End Get
    End Property

    Public ReadOnly Property R400_DeviceName() As String
        Get
            ' Reads four registers from &H400 and returns up to 8 characters built by
            ' GetTextRegister.
            GetTextRegister(&H400)
            Return (RcvString)
        End Get
    End Property
    Public ReadOnly Property R404_Version() As String
        Get
            ' Same text read as R400_DeviceName, four registers from &H404.
            GetTextRegister(&H404)
            Return (RcvString)
        End Get

    End Property
    Public Property R408_SerialNumber() As String
        Get
            ' Two registers joined into one 32-bit number, as in GetDoubleRegister.
            GetDoubleRegister(&H408)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            Dim Val As Integer
            ' Text longer than 9 characters is replaced by "0". A number below 100000 is
            ' multiplied by 256 before the 32-bit write, and any larger one sends 0; e.g. "1234"
            ' sends 315904, which SendDoubleRegister splits into 4 and -11776.
            If Value.Length > 9 Then Value = "0"
            Val = CInt(Conversion.Val(Value))
            If Val < 100000 Then Val = Val * 256 Else Val = 0
            SendDoubleRegister(&H408, Val)

        End Set

    End Property

    Public Property R130_ScanStart() As String
        Get
            ' The registers from &H130 to &H138 below share one pattern: the getter returns
            ' RcvString and the setter parses text as in R003_PosRaw.
            GetSingleRegister(&H130)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H130, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R132_VoltOutOffset() As String
        Get
            GetSingleRegister(&H132)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H132, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R133_VoltGainPositive() As String
        Get
            GetSingleRegister(&H133)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H133, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R134_VoltGainNegative() As String
        Get
            GetSingleRegister(&H134)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H134, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R135_CurrentGain() As String
        Get
            GetSingleRegister(&H135)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H135, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R136_MaximumTurns() As String
        Get
            GetSingleRegister(&H136)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H136, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R137_Resolution() As String
        Get
            GetSingleRegister(&H137)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H137, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R138_SSIBaudRate() As String
        Get
            GetSingleRegister(&H138)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H138, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Function ComBaudrateFromByte(ByVal ModComByte As Integer) As Integer
        Dim iVal As Integer
        ' The baud code is the low nibble capped at 4, e.g. &H93 gives 3 and &H97 gives 7, which
        ' is capped to 4.
        iVal = (ModComByte And &HF)
        If iVal > 4 Then iVal = 4
        Return (iVal)
    End Function
    Public Function ComParityFromByte(ByVal ModComByte As Integer) As Integer
        ' Parity is bits 4 and 5, e.g. &H93 And &H30 is &H10, shifted right by 4 to 1.
        Return ((ModComByte And &H30) >> 4)
    End Function
    Public Function ComStopFromByte(ByVal ModComByte As Integer) As Integer
        ' The stop bit flag is bit 7, e.g. &H93 gives 1.
        Return ((ModComByte And &H80) >> 7)
    End Function
    Public Function ComParsToByte(ByVal Baudrate As Integer, ByVal Parity As Integer, ByVal StopBit As Integer) As Integer
        ' Fake, use miths and shift
        Dim iVal As Integer = (((Baudrate) And &HF) Or ((Parity << 4) And &H30) Or ((StopBit << 7) And &H80))
        ' Each code is masked to its field so an oversized one cannot spill into the next, e.g.
        ' (3, 1, 1) gives 3 Or &H10 Or &H80 = &H93 (147), and parity 5 still adds only &H10. The
        ' packed byte is also written to register &H139 here, before it is returned.
        Me.R139_ComBaudRate = iVal
        Return (iVal)
    End Function

    Public Property R139_ComBaudRate() As Integer
        Get
            GetSingleRegister(&H139)
            ' Returns the raw value, which the three From... functions decode.
            Return Registers(0)
        End Get
        Set(ByVal NewBaudrate As Integer)
            SendSingleRegister(&H139, CInt(NewBaudrate))
        End Set
    End Property

    Public ReadOnly Property R13A_Get24V() As String
        Get
            Dim Reading As Double
            GetSingleRegister(&H13A)
            ' The raw count is divided by 100 and shown with two decimals, e.g. 2412 becomes
            ' "24.12". It is taken from Registers(0), so a failed read shows a number from the
            ' buffer instead of "err".
            Reading = Registers(0) / 100
            Return (Reading.ToString("0.00"))
        End Get
    End Property
    Public Property R13B_CalProgress() As String        ' Not sure about that
        Get
            GetSingleRegister(&H13B)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H13B, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R13D_SerialMode() As Integer
        Get
            GetSingleRegister(&H13D)
            ' Clamped to 0 or 1 as in R205_Reset_Mode; R13E_SSIMode does the same.
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return (Registers(0))
        End Get
        Set(ByVal SerialMode As Integer)
            SendSingleRegister(&H13D, CInt(SerialMode))
        End Set
    End Property
    Public Property R13E_SSIMode() As Integer
        Get
            GetSingleRegister(&H13E)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return (Registers(0))
        End Get
        Set(ByVal SerialMode As Integer)
            SendSingleRegister(&H13E, CInt(SerialMode))
        End Set
    End Property
    Public Property R140_GainA() As Integer
        Get
            GetSingleRegister(&H140)
            ' CInt turns decimal text straight into a number, but "err" after a failed read cannot
            ' be converted and throws InvalidCastException; the other gain, offset and power
            ' getters up to R145_PWR2 do the same.
            Return (CInt(RcvString))
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H140, CInt(Value))
        End Set
    End Property
    Public Property R141_OfsA() As Integer
        Get
            GetSingleRegister(&H141)
            Return (CInt(RcvString))
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H141, CInt(Value))
        End Set
    End Property
    Public Property R142_GainB() As Integer
        Get
            GetSingleRegister(&H142)
            Return (CInt(RcvString))
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H142, CInt(Value))
        End Set
    End Property
    Public Property R143_OfsB() As Integer
        Get
            GetSingleRegister(&H143)
            Return (CInt(RcvString))
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H143, CInt(Value))
        End Set
    End Property
    Public Property R144_PWR1() As Integer
        Get
            GetSingleRegister(&H144)
            Return (CInt(RcvString))
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H144, CInt(Value))
        End Set
    End Property
    Public Property R145_PWR2() As Integer
        Get
            GetSingleRegister(&H145)
            Return (CInt(RcvString))
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H145, CInt(Value))
        End Set
    End Property
    Public Function R300_ADCRead(ByVal Channel As Integer) As Integer
        ' Channel is an offset from &H300, so 0 to 3 select RatioA, RatioB, SRCPWR and V24. The
        ' method waits 2 ms after the read and returns the raw buffer value.
        Dim iRegister As Integer = &H300 + Channel
        GetSingleRegister(iRegister)
        System.Threading.Thread.Sleep(2)
        Return (Registers(0))
    End Function
    Public ReadOnly Property R330_DACRead(ByVal Channel As String) As String
        Get
            ' Channel text is converted with CDbl and added to &H330, e.g. "2" reads &H332 and "4"
            ' reaches the bit-field register &H334.
            Dim iRegister As Integer = &H330 + CDbl(Channel)
            GetSingleRegister(iRegister)
            System.Threading.Thread.Sleep(2)
            Return (RcvString)
        End Get
    End Property
    Public WriteOnly Property R330_DACWrite(ByVal Channel As String) As String
        Set(ByVal value As String)
            Dim iRegister As Integer = &H330 + CDbl(Channel)
            ' CShort rounds text such as "12.6" to 13 and throws on non-numeric text or text
            ' outside the Int16 range.
            SendSingleRegister(iRegister, CShort(value))
            System.Threading.Thread.Sleep(1)
        End Set
    End Property

    Public Sub R800_SetCalData(ByVal CalDat As Int16())
        'Data is at least 1024 elements of 16 bit integer which must be split into 
        '      64 element calls with multi register settings. Count is 15, index must be 
        '      calculated
        '
        Dim i As Integer
        ' Sixteen pages of 64 values each are sent, all to start address &H800, so element i of
        ' page p is CalDat(i + 64 * p), e.g. page 5 with i 10 is CalDat(330). CalDat needs at
        ' least 1024 elements, or the copy throws at the first missing index.
        For Page = 0 To 15
            For i = 0 To 63
                Registers(i) = CalDat(i + 64 * Page)

            Next
            SendMultiRegister(&H800, 64)
            ' The loop stops at the first page whose write fails, without CalDataWrite for that
            ' page; earlier pages have already gone out.
            If Result <> WSMBS.Result.Success Then Exit For

            ' DoEvents lets the UI process messages between pages, because the whole transfer runs
            ' on the caller's thread and takes at least 16 × 300 ms.
            System.Windows.Forms.Application.DoEvents()

            ' Pages are reported 1-based, so listeners see 1 to 16.
            RaiseEvent CalDataWrite(Page + 1)
            System.Threading.Thread.Sleep(300)
        Next
    End Sub
    Public Sub R800_SetCalDataSingle(ByVal CalDat As Int16())
        'Data is at least 1024 elements of 16 bit integer which must be split into 
        '      64 element calls with multi register settings. Count is 15, index must be 
        '      calculated
        Dim i As Integer
        ' Sends only CalDat(0) to CalDat(63) as one page to &H800, with no delay and no
        ' CalDataWrite event.
        For i = 0 To 63
            Registers(i) = CalDat(i)
        Next
        SendMultiRegister(&H800, 64)
    End Sub
    Public Property R105_OperatingMode() As String
        Get
            GetSingleRegister(&H105)
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            ' The setter converts with CShort, so the text rules of R330_DACWrite apply.
            SendSingleRegister(&H105, CShort(Value))
        End Set

    End Property
    Public Property R999_BadStuff(ByVal Bad As Integer) As String
        Get
            ' Bad chooses the request: 0 reads register &H999, 1 reads two registers from address
            ' 0 as a 32-bit value, 2 writes coil &H1009 On. Any other number makes no transfer and
            ' returns the last RcvString.
            Select Case Bad
                Case 0
                    GetSingleRegister(&H999)
                Case 1
                    GetDoubleRegister(&H0)
                Case 2
                    SendSingleCoil(&H1009, True)
            End Select
            Return (RcvString)
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H999, CShort(Value))
        End Set

    End Property
    Private Sub AccessError(ByVal ex As System.Exception)
        ' The call that threw never set Result, so it is set to a failure here.
        Result = WSMBS.Result.ISCLOSED
        If WSMBS1 Is Nothing Then Me.iIsConnected = False
        ' Callers other than GetMultiRegister go on to ComAnalysis, which sees the ISCLOSED
        ' result, sets "err" and clears ComActive.
        RaiseEvent Disconnected()
    End Sub
    Private Sub ReportRegisterWrite(ByVal Register As Integer)
        ' Called right after each single or double write with its start address, whatever Result
        ' the write returned, unless the library call threw.
        If Me.DoEventReport Then
            RaiseEvent ParameterChanged(Register)
        End If

    End Sub
    Private Function PortAvailable() As Boolean
        Dim Avail As Boolean = True

        Try
            ' Reading PortName throws when WSMBS1 is Nothing, which is how a port never set up by
            ' Initport is detected; on success the control's name is copied back into ComPortName.
            Me.ComPortName = WSMBS1.PortName
        Catch ex As System.Exception
            Avail = False
        End Try
        Return Avail
    End Function
    ''' <summary>
    ''' Polls ComActive up to 100 times at 5 ms, so a new transfer waits about half a second for the
    ''' previous one. The result is True when the flag is still set after that. Callers then
    ''' return without any transfer, leaving Result, RcvString and Registers as the last transfer
    ''' left them.
    ''' </summary>
    Private Function ComIsBusy() As Boolean
        Dim i As Integer
        ' i starts at 0, so with the flag clear the loop is skipped and there is no delay.
        Do While Me.ComActive And (i < 100)
            i = i + 1
            System.Threading.Thread.Sleep(5)
        Loop
        If Me.ComActive Then
            Return (True) 'Coms eth timed out or was hung at last activity
        Else
            Return (False) ' Coms is allowed to proceed
        End If
    End Function
    ''' <summary>
    ''' Low level ModBus interface. Requests a single register. Text format String
    ''' </summary>
    ''' <param name="RegAddress">Register Address</param>
    Private Sub GetTextRegister(ByVal RegAddress As UInt16)
        ' Renders a string of 8 bytes into 16 bit register format

        If Me.PortAvailable = False Then Exit Sub
        Dim ModBusData(7) As Byte ' Make Register
        Dim MoClBuff(7) As Char
        If Me.ComIsBusy Then Exit Sub
        Me.ComActive = True
        Try
            Result = WSMBS1.ReadHoldingRegisters(Me.DeviceAddress, RegAddress, 4, Registers)
        Catch ex As System.Exception
            Me.AccessError(ex)
        End Try

        ' Each register gives its high byte and then its low byte, e.g. &H4142 yields &H41 then
        ' &H42, and each of the eight bytes becomes one character. A register with the top bit set
        ' is negative, so the byte split cannot pass through CByte and throws OverflowException
        ' outside the Try.
        If Result = WSMBS.Result.Success Then
            Dim i As Integer
            For i = 0 To 3
                ModBusData((i * 2)) = CByte(Registers(i) \ &H100)
                ModBusData((i * 2) + 1) = CByte(Registers(i) Mod &H100)
            Next
            Me.RegisterValue = ""
            For i = 0 To 7
                Me.RegisterValue = Me.RegisterValue & Convert.ToChar(ModBusData(i))
            Next
            ' Only trailing zero bytes are trimmed, so a 6-character name padded with two zeros
            ' returns 6 characters and any zero inside is kept.
            RcvString = Me.RegisterValue.TrimEnd(Chr(0))
        End If
        Me.ComAnalysis(Me.Result)

    End Sub
    ''' <summary>
    ''' Low level ModBus interface. Read from double register
    ''' </summary>
    ''' <param name="RegAddress">Register Address</param>
    Private Sub GetDoubleRegister(ByVal RegAddress As UInt16)
        If Me.PortAvailable = False Then Exit Sub
        If Me.ComIsBusy Then Exit Sub
        Me.ComActive = True
        Try
            Result = WSMBS1.ReadHoldingRegisters(Me.DeviceAddress, RegAddress, 2, Registers)
        Catch ex As System.Exception
            Me.AccessError(ex)
        End Try


        If Result = WSMBS.Result.Success Then
            ' The first register is the high half and the second the low half. Putting them into
            ' R0 and R1 of the overlay and reading Count joins them on a little-endian machine,
            ' e.g. 1 and 4464 give 70000, and 4 and -11776 give 315904 because the negative low
            ' half keeps its bits.
            Me.RegConv.R0 = Registers(0) ' High First
            Me.RegConv.R1 = Registers(1) ' Low second
            RegValue = Me.RegConv.Count
            RcvString = RegValue.ToString
        End If
        Me.ComAnalysis(Me.Result)

    End Sub
    ''' <summary>
    ''' Low level ModBus interface. Read from single register
    ''' </summary>
    ''' <param name="RegAddress">Register Address</param>
    Private Sub GetSingleRegister(ByVal RegAddress As UInt16)
        If Me.PortAvailable = False Then Exit Sub
        If Me.ComIsBusy Then Exit Sub
        Me.ComActive = True
        Try
            Result = WSMBS1.ReadHoldingRegisters(Me.DeviceAddress, RegAddress, 1, Registers)
        Catch ex As System.Exception
            Me.AccessError(ex)
        End Try


        If Result = WSMBS.Result.Success Then
            ' Convert.ToInt32 keeps the sign, so register &HFFFF becomes -1 in RegValue and "-1"
            ' in RcvString.
            RegValue = Convert.ToInt32(Registers(0))
            RcvString = RegValue.ToString
        End If
        Me.ComAnalysis(Me.Result)
    End Sub
    ''' <summary>
    ''' Low level ModBus interface. Write to single register
    ''' </summary>
    ''' <param name="RegAddress">Register Address</param>
    ''' <param name="value">16 bit integer</param>
    Private Sub SendSingleRegister(ByVal RegAddress As UInt16, ByVal value As Int16)
        If Me.PortAvailable = False Then Exit Sub
        If Me.ComIsBusy Then Exit Sub
        Me.ComActive = True

        ' The value goes into Registers(0) and is sent with the multiple-register call for a count
        ' of one, so this replaces the first buffer entry.
        Registers(0) = value
        Try
            Result = WSMBS1.WriteMultipleRegisters(Me.DeviceAddress, RegAddress, 1, Registers)
            Me.ReportRegisterWrite(RegAddress) ' Set event stack if needed
        Catch ex As System.Exception
            Me.AccessError(ex)
        End Try

        Me.ComAnalysis(Me.Result)

    End Sub
    ''' <summary>
    ''' Low level ModBus interface. Write to double register
    ''' </summary>
    ''' <param name="RegAddress">Register Address</param>
    ''' <param name="value">32 bit integer</param>
    Private Sub SendDoubleRegister(ByVal RegAddress As UInt16, ByVal value As Int32)
        If Me.PortAvailable = False Then Exit Sub
        If Me.ComIsBusy Then Exit Sub
        Me.ComActive = True

        ' The overlay splits value so R0, the high half, goes first to the lower address and R1
        ' second, which is the inverse of the join in GetDoubleRegister.
        Me.RegConv.Count = value
        Registers(0) = Me.RegConv.R0       ' High First
        Registers(1) = Me.RegConv.R1       ' Low Second
        Try
            Result = WSMBS1.WriteMultipleRegisters(Me.DeviceAddress, RegAddress, 2, Registers)
            Me.ReportRegisterWrite(RegAddress)
        Catch ex As System.Exception
            Me.AccessError(ex)
        End Try
        Me.ComAnalysis(Me.Result)
    End Sub
    ''' <summary>
    ''' Low level ModBus interface. Write to single coil (Function)
    ''' </summary>
    ''' <param name="RegAddress">Register Address</param>
    ''' <param name="CoilState">1 or 0 to turn on or off</param>
    Private Sub SendSingleCoil(ByVal RegAddress As UInt16, ByVal CoilState As Boolean)
        If Me.PortAvailable = False Then Exit Sub
        If Me.ComIsBusy Then Exit Sub
        Me.ComActive = True

        Try
            ' CoilState is sent as given; the FC subs pass True to trigger their command.
            Result = WSMBS1.WriteSingleCoil(Me.DeviceAddress, RegAddress, CoilState)
        Catch ex As System.Exception
            Me.AccessError(ex)
        End Try

        Me.ComAnalysis(Me.Result)
    End Sub
    ''' <summary>
    ''' Low level ModBus interface. Read from single coil (Function)
    ''' </summary>
    ''' <param name="RegAddress">Register Address</param>
    Private Sub GetSingleCoil(ByVal RegAddress As UInt16)
        If Me.PortAvailable = False Then Exit Sub
        If Me.ComIsBusy Then Exit Sub
        Me.ComActive = True

        Try
            ' One coil is read into CoilState(0); RcvString and RegValue are not updated by this
            ' read.
            Result = WSMBS1.ReadCoils(Me.DeviceAddress, RegAddress, 1, Me.CoilState)
        Catch ex As System.Exception
            Me.AccessError(ex)
        End Try

        Me.ComAnalysis(Me.Result)
    End Sub
    ''' <summary>
    ''' Low level ModBus interface. Request a sequential number of registers. These are
    ''' laid out in the Register array. Certain complex data framework are left as we got 
    ''' them. Simple values are rendered in Big_Endian (Intel) order.
    ''' </summary>
    ''' <param name="RegAddress">Start Register Address</param>
    ''' <param name="NumberRegisters">Number of registers</param>
    Private Sub GetMultiRegister(ByVal RegAddress As UInt16, ByVal NumberRegisters As UInt16)
        ' Does not do anything about the Register buffer, this has to be done by the caller
        Dim Ex As System.Exception

        ' This method neither waits on nor sets ComActive, and it does not call ComAnalysis.
        ' RcvString and Timeout stay unchanged and no SendString or ReceiveString event is raised.
        ' Its callers read Registers only when Result is Success.
        If Me.PortAvailable = False Then Exit Sub
        Try
            Result = WSMBS1.ReadHoldingRegisters(Me.DeviceAddress, RegAddress, NumberRegisters, Me.Registers)
        Catch Ex
            Me.AccessError(Ex)
        End Try
        ' AckNack is raised here directly with the library's last error text and the numeric
        ' Result, whether the read succeeded or not.
        RaiseEvent AckNack(Me.WSMBS1.GetLastErrorString, Val(Result))
    End Sub
    ''' <summary>
    ''' Low level ModBus interface. Write a number of sequential reigsters. The values
    ''' are expected to be in the Registers array.
    ''' </summary>
    ''' <param name="RegAddress">Start Register Address</param>
    ''' <param name="NumberRegisters">Number of registers</param>
    Private Sub SendMultiRegister(ByVal RegAddress As UInt16, ByVal NumberRegisters As UInt16)

        If Me.PortAvailable = False Then Exit Sub
        If Me.ComIsBusy Then Exit Sub
        Me.ComActive = True
        Try
            ' The caller must fill Registers(0) to NumberRegisters - 1 beforehand, as
            ' R800_SetCalData does with 64 values per page.
            Result = WSMBS1.WriteMultipleRegisters(Me.DeviceAddress, RegAddress, NumberRegisters, Me.Registers)
        Catch ex As System.Exception
            Me.AccessError(ex)
        End Try

        Me.ComAnalysis(Me.Result)
    End Sub


    Public Sub ReadAll(ByVal Commands As ObjectModel.ObservableCollection(Of clsCommands))
        ' Walks the list in order with one transfer per readable entry: &H400 and &H404 are read
        ' as text, the rest by RegCount, 1 as single and 2 as double. Write-only entries and
        ' entries with other counts, such as the 16-register entry at &H40, get no transfer.
        For Each Cmd In Commands
            If Cmd.Regs = &H400 And Cmd.Access <> clsCommands.Mode.WrtOnly Then

                Me.GetTextRegister(Cmd.Regs)
                ' Value takes RcvString as it stands after the call: "err" on failure, or the
                ' previous entry's text when the transfer was skipped; each assignment raises
                ' PropertyChanged.
                Cmd.Value = Me.RcvString

            ElseIf Cmd.Regs = &H404 And Cmd.Access <> clsCommands.Mode.WrtOnly Then
                Me.GetTextRegister(Cmd.Regs)
                Cmd.Value = Me.RcvString

            ElseIf Cmd.Access <> clsCommands.Mode.WrtOnly Then
                If Cmd.RegCount = 1 Then
                    Me.GetSingleRegister(Cmd.Regs)
                    Cmd.Value = Me.RcvString
                ElseIf Cmd.RegCount = 2 Then
                    Me.GetDoubleRegister(Cmd.Regs)
                    Cmd.Value = Me.RcvString

                End If

            End If

        Next
    End Sub

    Public Sub WriteCmd(ByVal Cmd As clsCommands)
        ' Only ReadWrite and WrtOnly entries below &H400 are written. Register is "&H..." text,
        ' which VB's numeric conversions accept, so "&H230" compares and converts as 560. Value
        ' passes through CShort or CInt, so non-numeric text throws InvalidCastException.
        If Cmd.Access = clsCommands.Mode.ReadWrite Or Cmd.Access = clsCommands.Mode.WrtOnly Then
            If Cmd.Register < &H400 Then
                If Cmd.RegCount = 1 Then
                    Me.SendSingleRegister(CUShort(Cmd.Register), CShort(Cmd.Value))
                ElseIf Cmd.RegCount = 2 Then
                    Me.SendDoubleRegister(CUShort(Cmd.Register), CInt(Cmd.Value))
                End If
            End If
        End If

    End Sub

    Private Sub ComAnalysis(ByVal Result As WSMBS.Result)
        ' Runs after every transfer except GetMultiRegister. On failure it overwrites RcvString
        ' with "err" and sets Timeout; on success both stay as the helper left them. The events
        ' fire before ComActive is cleared, so a handler that starts a transfer waits in ComIsBusy
        ' for about 500 ms and then gets no transfer.
        If Result <> WSMBS.Result.Success Then
            Me.RcvString = "err"
            Me.Timeout = True
        End If
        RaiseEvent AckNack(Me.WSMBS1.GetLastErrorString, Val(Result))

        RaiseEvent SendString(TXString)
        RaiseEvent ReceiveString(RXString)
        Me.ComActive = False
    End Sub
    Private Function TXString() As String
        Dim TxBuffer(176) As Byte
        Dim Count As Integer
        Dim TxStr As String = ""
        Dim j As Integer
        Count = WSMBS1.GetTxBuffer(TxBuffer)
        ' Min(177, 11) is 11 and the loop includes both ends, so the first 12 buffer bytes are
        ' shown as two-digit hex with a trailing space, e.g. 10 becomes "0A ", whatever count
        ' GetTxBuffer returns.
        Dim LinMax As Integer = Math.Min(TxBuffer.Length, 11)
        For j = 0 To LinMax
            TxStr = (TxStr & Hex(TxBuffer(j)).PadLeft(2, "0") & " ")
        Next
        Return (TxStr)
    End Function
    Private Function RXString() As String
        Dim RxBuffer(14) As Byte
        Dim Count As Integer
        Dim RxStr As String = ""
        Dim j As Integer
        Count = WSMBS1.GetRxBuffer(RxBuffer)
        ' All 15 bytes of the local buffer are formatted the same way as in TXString, whatever
        ' count GetRxBuffer returns.
        Dim LinMax As Integer = RxBuffer.Length - 1
        For j = 0 To LinMax
            RxStr = (RxStr & Hex(RxBuffer(j)).PadLeft(2, "0") & " ")
        Next
        Return (RxStr)
    End Function

    ''' <summary>
    ''' One catalogue entry per register or coil command: fixed fields set only by BuildList, plus
    ''' Value, Version and Tag, whose setters raise PropertyChanged for bound views.
    ''' </summary>
    Public Class clsCommands
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' ReadAll skips only WrtOnly, so RdOnly, ReadWrite and Special entries are all read;
        ''' WriteCmd writes only ReadWrite and WrtOnly.
        ''' </summary>
        Public Enum Mode
            ReadWrite
            RdOnly
            WrtOnly
            Special
        End Enum

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Public Sub OnPropertyChanged(ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        Private iCmd As String
        Private iRegister As Integer
        Private iRegCount As Integer
        Private iMode As Mode
        Private iUser As Boolean
        Private iTag As Object
        Private iVersion As Integer

        ''' <summary>
        ''' Friend, so code in this assembly can set it without raising PropertyChanged; it stays
        ''' "?" until the first read.
        ''' </summary>
        Friend iValue As String = "?"

        Public ReadOnly Property Cmd() As String
            Get
                Return iCmd
            End Get
        End Property

        ''' <summary>
        ''' Numeric address used by ReadAll; Register below is the display text of the same value.
        ''' </summary>
        Friend ReadOnly Property Regs() As Integer
            Get
                Return iRegister
            End Get
        End Property

        Public ReadOnly Property Register() As String
            Get
                ' Pads to at least three hex digits, e.g. &H40 gives "&H040" and &H13A gives
                ' "&H13A".
                Return "&H" & Hex(iRegister).PadLeft(3, "0")
            End Get
        End Property

        Public ReadOnly Property RegCount() As Integer
            Get
                Return iRegCount
            End Get
        End Property

        Public ReadOnly Property Access() As Mode
            Get
                Return iMode
            End Get
        End Property

        Public ReadOnly Property User() As Boolean
            Get
                Return iUser
            End Get
        End Property

        Public Property Value() As String
            ' Send straight through values
            Get
                Return (iValue)
            End Get
            Set(ByVal val As String)
                ' Raises PropertyChanged for Value after each assignment, even when the text is
                ' unchanged.
                iValue = val
                Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
            End Set
        End Property

        ' This should display the string value
        Public Overrides Function ToString() As String
            Return iValue
        End Function

        Public Property Version As Integer
            Get
                Return iVersion
            End Get
            Set(ByVal value As Integer)
                iVersion = value
                Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Version"))

            End Set
        End Property

        Public Property Tag As Object
            Get
                Return iTag

            End Get
            Set(ByVal value As Object)
                iTag = value
                Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("SetTag"))
            End Set
        End Property

        Public Shared Function FindItem(ByVal Register As Integer, ByRef lstCommands As ObjectModel.ObservableCollection(Of clsCommands)) As clsCommands
            ' Perform search on the collection of Commands
            Dim Cmd As clsCommands
            ' The numeric Register is compared with the text form, which VB converts to a number,
            ' and the first match or Nothing is returned. Register 1 matches both R001_Angle and
            ' FC51_DeviceReset, and the R001_Angle entry wins because BuildList adds it first.
            For Each Cmd In lstCommands
                If Cmd.Register = Register Then Return (Cmd)
            Next
            Return Nothing
        End Function

        Public Shared Function BuildList() As ObjectModel.ObservableCollection(Of clsCommands)
            ' Each entry's label is a MoBs member name while its address is set separately in
            ' iRegister, so both have to be kept in step when editing. Addresses 1 and 2 appear
            ' twice, once as readings and once as coil commands.
            Dim lstCmd As New ObjectModel.ObservableCollection(Of clsCommands)
            ' Read only
            Dim OMD As New clsCommands
            ' ******************* System Instructions ************************
            OMD.iRegister = &H0&
            OMD.iCmd = MoBs.R000_Status.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            OMD.Tag = ""
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H1&
            OMD.iCmd = MoBs.R001_Angle.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H2&
            OMD.iCmd = MoBs.R002_Amplitude.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H40&
            OMD.iCmd = MoBs.R040_Errors.ToString
            OMD.iMode = Mode.Special
            OMD.iUser = True
            ' Its count of 16 is neither 1 nor 2, so ReadAll makes no transfer for it;
            ' R040_ErrorCounts reads these counters instead.
            OMD.iRegCount = 16
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H1&
            OMD.iCmd = MoBs.FC51_DeviceReset.ToString
            ' The coil commands are WrtOnly, so ReadAll never reads them.
            OMD.iMode = Mode.WrtOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H2&
            OMD.iCmd = MoBs.FC52_SaveEEPROM.ToString
            OMD.iMode = Mode.WrtOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H3&
            OMD.iCmd = MoBs.FC53_RestoreFromEEPROM.ToString
            OMD.iMode = Mode.WrtOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H4&
            OMD.iCmd = MoBs.FC54_RestoreFactory.ToString
            OMD.iMode = Mode.WrtOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H5&
            OMD.iCmd = MoBs.FC55_ClearStatus.ToString
            OMD.iMode = Mode.WrtOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H6&
            OMD.iCmd = MoBs.FC56_ClearErrCount.ToString
            OMD.iMode = Mode.WrtOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            ' ************************************* System Registers *****************

            OMD = New clsCommands
            ' &H400 and &H404 each span four registers of text and are the two addresses ReadAll
            ' reads through GetTextRegister.
            OMD.iRegister = &H400&
            OMD.iCmd = MoBs.R400_DeviceName.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = True
            OMD.iRegCount = 4
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H404&
            OMD.iCmd = MoBs.R404_Version.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = True
            OMD.iRegCount = 4
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H408&
            OMD.iCmd = MoBs.R408_SerialNumber.ToString
            OMD.iMode = Mode.RdOnly
            ' Listed as RdOnly with two registers, so WriteCmd never writes it;
            ' R408_SerialNumber's setter is the only write path in this file.
            OMD.iUser = True
            OMD.iRegCount = 2
            OMD.iVersion = 1000
            lstCmd.Add(OMD)
            ' *********************** Special purpose setting registers ******************
            OMD = New clsCommands
            OMD.iRegister = &H100&
            OMD.iCmd = MoBs.R100_SetNewPos.ToString
            OMD.iMode = Mode.WrtOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)
            ' PosOFS should be read only by user
            OMD = New clsCommands
            OMD.iRegister = &H101&
            OMD.iCmd = MoBs.R101_GetPosOfs.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H104&
            OMD.iCmd = MoBs.R104_DevAddr.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H105&
            OMD.iCmd = MoBs.R105_OperatingMode.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H132&
            OMD.iCmd = MoBs.R132_VoltageOffset.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H133&
            OMD.iCmd = MoBs.R133_VoltGainPos.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H134&
            OMD.iCmd = MoBs.R134_VoltGainNeg.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H135&
            OMD.iCmd = MoBs.R135_CurrentGain.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H138&
            OMD.iCmd = MoBs.R138_SSIBaudRate.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H139&
            OMD.iCmd = MoBs.R139_ComSetup.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H13A
            OMD.iCmd = MoBs.R13A_Volt24.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H13B
            OMD.iCmd = MoBs.R13B_CalProgress.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H13D
            OMD.iCmd = MoBs.R13D_SerialMode.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H13E
            OMD.iCmd = MoBs.R13E_SSIMode.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)
            ' ************ Sensor A *****************************************
            OMD = New clsCommands
            OMD.iRegister = &H140
            OMD.iCmd = MoBs.R140_GainA.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            ' The six entries from &H140 to &H145 carry Version 2000; all other entries carry
            ' 1000.
            OMD.iVersion = 2000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H141
            OMD.iCmd = MoBs.R141_OfsA.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 2000
            lstCmd.Add(OMD)
            ' *************** Sensor B **************************************
            OMD = New clsCommands
            OMD.iRegister = &H142
            OMD.iCmd = MoBs.R142_GainB.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 2000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H143
            OMD.iCmd = MoBs.R143_OfsB.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 2000
            lstCmd.Add(OMD)
            ' *************** Sensor Power **********************************
            OMD = New clsCommands
            OMD.iRegister = &H144
            OMD.iCmd = MoBs.R144_PWR1.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 2000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H145
            OMD.iCmd = MoBs.R145_PWR2.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 2000
            lstCmd.Add(OMD)

            ' *********************** Scaling settings ***********************************
            OMD = New clsCommands
            OMD.iRegister = &H200&
            OMD.iCmd = MoBs.R200_VoltageMode.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H201&
            OMD.iCmd = MoBs.R201_VoltageScale.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H202&
            OMD.iCmd = MoBs.R202_CurrentMode.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H203&
            OMD.iCmd = MoBs.R203_CurrentScale.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H204&
            OMD.iCmd = MoBs.R204_Filter.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H205&
            OMD.iCmd = MoBs.R205_ResetMode.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H206&
            OMD.iCmd = MoBs.R206_PresetValue.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H207&
            OMD.iCmd = MoBs.R207_TurnDirection.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            ' SSI Only *********************** SetPoints *******************************
            OMD = New clsCommands
            OMD.iRegister = &H230&
            OMD.iCmd = MoBs.R230_SetPoint1ON.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            ' Each set point entry spans two registers, so ReadAll reads it through
            ' GetDoubleRegister.
            OMD.iRegCount = 2
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H232&
            OMD.iCmd = MoBs.R232_SetPoint1OFF.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 2
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H234&
            OMD.iCmd = MoBs.R234_SetPoint2ON.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 2
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H236&
            OMD.iCmd = MoBs.R236_SetPoint2OFF.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = True
            OMD.iRegCount = 2
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            ' ************************ Hardware status ***************************************
            OMD = New clsCommands
            OMD.iRegister = &H300&
            OMD.iCmd = MoBs.R300_ADC_RatioA.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H301&
            OMD.iCmd = MoBs.R301_ADC_RatioB.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H302&
            OMD.iCmd = MoBs.R302_ADC_SRCPWR.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H303&
            OMD.iCmd = MoBs.R303_ADC_V24.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H330&
            OMD.iCmd = MoBs.R330_DAC1CHAN1.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H331&
            OMD.iCmd = MoBs.R331_DAC1CHAN2.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H332&
            OMD.iCmd = MoBs.R332_DAC1CHAN3.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H333&
            OMD.iCmd = MoBs.R333_DAC1CHAN4.ToString
            OMD.iMode = Mode.ReadWrite
            OMD.iUser = False
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)

            OMD = New clsCommands
            OMD.iRegister = &H334&
            OMD.iCmd = MoBs.R334_BitField.ToString
            OMD.iMode = Mode.RdOnly
            OMD.iUser = True
            OMD.iRegCount = 1
            OMD.iVersion = 1000
            lstCmd.Add(OMD)
            ' Entries are returned in insertion order, which is the order ReadAll walks them and
            ' the order FindItem searches them.
            Return lstCmd
        End Function


    End Class

    ''' <summary>
    ''' One status code with its text and an error counter; the counter's top bit is split off as
    ''' the IsActive flag.
    ''' </summary>
    Public Class clsStatus
        Private iNumber As Int16
        Private sDescription As String
        Private iCount As Int16
        Private iSeverity As Int16
        Private iActive As Boolean
        Private iHasCount As Boolean

        Public ReadOnly Property Number() As Int16
            Get
                Return iNumber
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return sDescription
            End Get
        End Property

        Public ReadOnly Property Severity() As Int16
            Get
                Return iSeverity
            End Get
        End Property


        Public Property ErrorCount() As Int16
            Get
                Return iCount
            End Get
            Set(ByVal val As Int16)
                ' The top bit is the active flag and the lower 15 bits the count: &H8003 (read as
                ' -32765) gives count 3, active; &H8000 gives count 0, active, HasCount False; 5
                ' gives count 5, inactive.
                iCount = val
                If (iCount And &H8000) <> 0 Then
                    iCount = CShort(iCount And &H7FFF)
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

        Public ReadOnly Property IsActive() As Boolean
            Get
                Return iActive
            End Get

        End Property

        Public ReadOnly Property HasCount() As Boolean
            Get
                Return iHasCount
            End Get

        End Property


        Public Sub New(ByVal ENumber As Integer, ByVal EDescription As String, ByVal ESeverity As Integer)
            ' Number and severity are narrowed with CShort, so values above 32767 throw; the
            ' counter starts at 0, with IsActive and HasCount False by default.
            iNumber = CShort(ENumber)
            sDescription = EDescription
            iSeverity = CShort(ESeverity)
            iCount = 0
        End Sub
    End Class

End Class
