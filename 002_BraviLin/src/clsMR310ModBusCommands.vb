' Talks to a device over a Modbus RTU serial link through a WSMBS control, exposing its holding
' registers and coils as properties and methods. Most getters call one of the private Get helpers,
' which read into the shared Registers, RegConv and CoilState buffers and leave the text of the
' value in RcvString for the getter to return. Most setters turn their text into a number with Val
' and Int and pass it to the Send helpers. Every transfer ends in ComAnalysis, which sets
' RcvString to "err" on failure and raises the AckNack, SendString and ReceiveString events.
' InitPort must run before any member that talks to the device, because it creates the control.
' All calls share the same buffers and Result, so one transfer has to finish before the next one
' starts.
Imports System.Runtime.InteropServices

Public Class clsMR310ModBusCommands
    ''' <summary>
    ''' Created by InitPort and used by every transfer and by Close, so it stays Nothing until
    ''' InitPort has run.
    ''' </summary>
    Dim WSMBS1 As WSMBS.WSMBSControl
    Dim iBaudrate As Integer = 9600
    Const CRLF As String = vbCrLf
    Dim ReturndDeviceAddress As Byte
    ''' <summary>
    ''' Modbus slave address sent in every request; SetComDeviceAddress and DevAddress change it.
    ''' </summary>
    Public DeviceAddress As Byte = 0
    ''' <summary>
    ''' Outcome of the most recent transfer, overwritten by every helper; IsUnitReady and Resolution
    ''' test it right after their own read.
    ''' </summary>
    Dim Result As WSMBS.Result
    Dim name As String

    'the default ADDRESS is 0 = broadcast mode
    'other values are 1-255



    Dim VersionLevel As Double

    Dim CmdString As String

    Dim RawRcvString As String
    Dim HumanReadableRCVString As String


    ''' <summary>
    ''' Text of the last value read, or "err" after any failed transfer; a successful write leaves
    ''' it unchanged, so a getter's return is only valid for its own read.
    ''' </summary>
    Dim RcvString As String
    Dim TimeExpired As String = "Nothing!"

    Dim TrimChars() As Char = New Char() {vbCr, vbLf, "<", ">", " "}
    Public OnTimeout As Boolean
    Public ok As Boolean

    Public Connected As Boolean
    Public RetryOnComLoss As Boolean

    Public EncPeriod As Double
    Public EncRPM As Double
    Public EncFrequency As Double
    ''' <summary>
    ''' Slits per revolution that EncoderPeriod uses to compute EncRPM; stays 360 until Resolution
    ''' is read successfully.
    ''' </summary>
    Dim NumSlits As Integer = 360


    Public Event SendString(ByVal SerialStrg As String)
    Public Event ReceiveString(ByVal SerialStrg As String)

    ''' <summary>
    ''' Raised after every transfer with the library's last error text and the numeric Result.
    ''' </summary>
    Public Event AckNack(ByVal AckstrgStrg As String, ByVal Errnum As Integer)
    Public Event Time_Out(ByVal Source As String)
    Public ReportErrors As Boolean = True
    ''' <summary>
    ''' Holding-register addresses for ReadHoldingRegisters and WriteMultipleRegisters; SourceA and
    ''' SourceB are coil addresses for ReadCoils and WriteSingleCoil. Members may share a value, as
    ''' DeviceReset and SourceA do, which the language allows.
    ''' </summary>
    Enum ModBus
        SysStatus = 0
        GetPosition = 1
        GetAngle = 3
        GetRPM = 5
        PositionSet = 256
        DeviceAddress = 260
        OperatingMode = 261
        EncoderSlits = 272
        CalInterval = 273
        VideoStart = 304
        TargetLevel = 305
        VoltageOffset = 306
        VoltGainPos = 307
        VoltGainNeg = 308
        CurrentGain = 309
        VoltageMode = 512
        VoltageScale = 513
        VoltageFilter = 515
        CurrentMode = 516
        CurrentScale = 517
        CurrentFilter = 519
        CounterResetMode = 520
        HardwareResValue = 521
        Direction = 523
        QuadDivider = 528
        CounterMultiplier = 529
        ResetOnCount = 530
        Output1ON = 560
        Output1OFF = 562
        Output2ON = 564
        Output2OFF = 566
        ADCREAD1 = 768
        ADCREAD2 = 769
        ADCREAD3 = 770
        ADCREAD4 = 771
        ADCREAD5 = 772
        ADCREAD6 = 773
        ADCREAD8 = 774
        ADCREAD9 = 775
        VoltageDAC = 776
        CurrentDAC = 777
        VoltageOutput = 778
        CurrentOutput = 779
        POTAState = 784
        POTBState = 785
        EncoderPeriod = 786
        DAC1CHAN1 = 816
        DAC1CHAN2 = 817
        DAC1CHAN3 = 818
        DAC1CHAN4 = 819
        DAC2CHAN1 = 820
        DAC2CHAN2 = 821
        DAC2CHAN3 = 822
        DAC2CHAN4 = 823
        DeviceName = 1024
        Version = 1028
        SerialNumber = 1032

        DeviceReset = &H10
        SaveEEPROM = &H20
        RestoreFromEEPROM = &H30

        SourceA = &H10
        SourceB = &H11
    End Enum
    ''' <summary>
    ''' Opens the port in RTU mode with no parity and one stop bit at the current Baudrate.
    ''' Connected is True only when Open returns zero; on failure the new control is kept but not
    ''' open.
    ''' </summary>
    Public Sub InitPort(ByVal PortName As String)

        ' A port opened by an earlier InitPort is closed first, so it can be opened again.
        If WSMBS1 IsNot Nothing Then WSMBS1.Close()
        WSMBS1 = New WSMBS.WSMBSControl
        WSMBS1.BaudRate = iBaudrate
        WSMBS1.PortName = PortName
        WSMBS1.Mode = WSMBS.Mode.RTU
        WSMBS1.Parity = WSMBS.Parity.None

        WSMBS1.ResponseTimeout = 200
        WSMBS1.StopBits = 1

        WSMBS1.LicenseKey("YOUR-WSMBS-LICENSE-KEY")

        Result = WSMBS1.Open

        If Result <> 0 Then
            Connected = False
            Exit Sub
        Else
            Connected = True
        End If

    End Sub

    ''' <summary>
    ''' Values outside 0 to 255 are dropped without notice and the address keeps its old value, so
    ''' 300 changes nothing.
    ''' </summary>
    Public Property SetComDeviceAddress() As Integer
        Get
            Return DeviceAddress
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 And Value < 256 Then DeviceAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' Reports only whether the status read succeeded, not what the status register holds.
    ''' </summary>
    Public Function IsUnitReady() As Boolean

        GetSingleRegister(ModBus.SysStatus)
        Return (Result = WSMBS.Result.SUCCESS)

    End Function

    ''' <summary>
    ''' Reads or writes the signed 32-bit position in the register pair starting at 1; an empty
    ''' string is written as 0.
    ''' </summary>
    Public Property EncoderCount() As String
        Get
            GetDoubleRegister(ModBus.GetPosition)
            Return RcvString

        End Get
        Set(ByVal value As String)
            If value = "" Then value = "0"
            ' Int floors the Val result, so "12.9" writes 12 and "-1.5" writes -2; text that does
            ' not start with a number gives 0.
            SendDoubleRegister(ModBus.GetPosition, Int(Val(value)))

        End Set
    End Property

    Public ReadOnly Property RPM() As Double
        Get
            GetDoubleRegister(ModBus.GetRPM)
            ' Val("err") is 0, so a failed read returns 0 instead of raising.
            Return Val(RcvString)

        End Get

    End Property

    Public Property Divider() As String
        Get
            GetSingleRegister(ModBus.QuadDivider)
            Return RcvString

        End Get
        Set(ByVal value As String)
            ' SendSingleRegister takes an Int16, so the Double from Int is narrowed on the call;
            ' in this and every other single-register setter, values outside -32768 to 32767 raise
            ' an overflow exception before anything is sent.
            SendSingleRegister(ModBus.QuadDivider, Int(Val(value)))

        End Set
    End Property

    Public Property VoltMode() As String
        Get
            GetSingleRegister(ModBus.VoltageMode)
            Return RcvString

        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.VoltageMode, Int(Val(value)))

        End Set
    End Property


    Public Property VoltScale() As String
        Get
            GetDoubleRegister(ModBus.VoltageScale)
            Return RcvString
        End Get
        Set(ByVal value As String)
            ' Sent as a signed 32-bit value split across two registers by SendDoubleRegister.
            SendDoubleRegister(ModBus.VoltageScale, Int(Val(value)))
        End Set
    End Property


    Public Property VoltFilter() As String
        Get
            GetSingleRegister(ModBus.VoltageFilter)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.VoltageFilter, Int(Val(value)))
        End Set
    End Property

    Public Property CurrentMode() As String
        Get
            GetSingleRegister(ModBus.CurrentMode)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.CurrentMode, Int(Val(value)))
        End Set
    End Property

    Public Property CurrentScale() As String
        Get
            GetDoubleRegister(ModBus.CurrentScale)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendDoubleRegister(ModBus.CurrentScale, Int(Val(value)))
        End Set
    End Property

    Public Property CurrentFilter() As String
        Get
            GetSingleRegister(ModBus.CurrentFilter)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.CurrentFilter, Int(Val(value)))
        End Set
    End Property

    Public Property CounterResetMode() As String
        Get
            GetSingleRegister(ModBus.CounterResetMode)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.CounterResetMode, Int(Val(value)))
        End Set
    End Property
    Public Property CounterPreset() As String
        Get
            GetDoubleRegister(ModBus.HardwareResValue)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendDoubleRegister(ModBus.HardwareResValue, Int(Val(value)))
        End Set
    End Property

    Public Property Direction() As String
        Get
            GetSingleRegister(ModBus.Direction)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.Direction, Int(Val(value)))
        End Set
    End Property

    Public Property QuadMultiplier() As String
        Get
            GetSingleRegister(ModBus.CounterMultiplier)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.CounterMultiplier, Int(Val(value)))
        End Set
    End Property
    Public Property AutoReset() As String
        Get
            GetDoubleRegister(ModBus.ResetOnCount)
            Return RcvString

        End Get
        Set(ByVal value As String)
            SendDoubleRegister(ModBus.ResetOnCount, Int(Val(value)))

        End Set
    End Property

    Public ReadOnly Property SystemStatus() As String
        Get
            GetSingleRegister(ModBus.SysStatus)
            Return RcvString
        End Get
    End Property
    Public ReadOnly Property CmdStatus() As String
        Get
            ' Register 1 is the first, high word of the pair that EncoderCount reads as one 32-bit
            ' value.
            GetSingleRegister(1)
            Return RcvString
        End Get
    End Property

    Public Property DevAddress() As String
        Get
            GetSingleRegister(ModBus.DeviceAddress)
            Return RcvString
        End Get
        Set(ByVal value As String)
            ' The write goes to the old address, so it has to come before DeviceAddress is
            ' switched; the switch happens whatever Result is.
            SendSingleRegister(ModBus.DeviceAddress, Int(Val(value)))
            ' The String-to-Byte conversion throws for text that is not a whole number from 0 to
            ' 255, and by then the write has already been sent.
            DeviceAddress = CType(value, Byte)

        End Set
    End Property


    ''' <summary>
    ''' Writes True to coil 1, as DeviceReset does; SaveEEPROM, RestoreEEPROM and
    ''' RestoreFactoyValues write True to coils 2, 3 and 4.
    ''' </summary>
    Public Sub DevReset()
        SendSingleAction(1, True)
    End Sub
    Public Sub SaveEEPROM()
        SendSingleAction(2, True)
    End Sub
    Public Sub RestoreEEPROM()
        SendSingleAction(3, True)
    End Sub
    Public Sub RestoreFactoyValues()
        SendSingleAction(4, True)
    End Sub
    ''' <summary>
    ''' Eight characters read through GetTextRegister from register 1024; Version does the same at
    ''' 1028.
    ''' </summary>
    Public ReadOnly Property DeviceName() As String
        Get
            GetTextRegister(ModBus.DeviceName)
            Return RcvString
        End Get
    End Property
    Public ReadOnly Property Version() As String
        Get
            GetTextRegister(ModBus.Version)
            Return RcvString
        End Get
    End Property

    Public Property SerialNumber() As String
        Get
            GetDoubleRegister(ModBus.SerialNumber)
            Return RcvString
        End Get
        Set(ByVal value As String)
            Dim sern As Integer = Val(value)
            ' Values below 15000 are shifted up one byte before sending, so 1234 becomes 315904;
            ' 15000 and above send 0. The Double from Val is rounded to Integer on assignment.
            If sern < 15000 Then sern = sern * 256 Else sern = 0
            SendDoubleRegister(ModBus.SerialNumber, sern)
        End Set
    End Property

    Public Sub DeviceReset()
        SendSingleAction(1, True)
    End Sub

    Public Property Resolution() As String
        Get
            GetSingleRegister(ModBus.EncoderSlits)
            ' Caches the slit count used for EncRPM in EncoderPeriod; a failed read keeps it.
            If Result = WSMBS.Result.SUCCESS Then NumSlits = Registers(0)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.EncoderSlits, Int(Val(value)))

        End Set
    End Property

    Public Property CalInterval() As String
        Get
            GetSingleRegister(ModBus.CalInterval)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.CalInterval, Int(Val(value)))

        End Set
    End Property

    ''' <summary>
    ''' Register 274 has no enum member and is read and written as one 16-bit value; OpParams uses
    ''' the same register.
    ''' </summary>
    Public Property DutyCycle() As String
        Get
            GetSingleRegister(274)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(274, Int(Val(value)))

        End Set
    End Property

    Public Property OpParams() As String
        Get
            GetSingleRegister(274)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(274, Int(Val(value)))

        End Set
    End Property
#Region "ADC"
    ''' <summary>
    ''' The channel is added to the first ADC register, so "0" reads 768 and "7" reads 775. A
    ''' channel that is not a whole number from 0 to 65535 makes the UInt16 conversion throw before
    ''' any transfer.
    ''' </summary>
    Public Function ADCRead(ByVal Channel As String) As String
        Dim reading As String = 0
        Dim ch As UInt16 = CType(Channel, UInt16)


        GetSingleRegister(CType(ModBus.ADCREAD1 + ch, UInt16))
        Threading.Thread.Sleep(1)

        reading = RcvString
        Return reading
    End Function
    ''' <summary>
    ''' Performs the same read as ADCRead("0"); ChannelB matches ADCRead("1").
    ''' </summary>
    Public ReadOnly Property ChannelA() As String
        Get
            GetSingleRegister(ModBus.ADCREAD1)
            Return RcvString
        End Get
    End Property

    Public ReadOnly Property ChannelB() As String
        Get
            GetSingleRegister(ModBus.ADCREAD2)
            Return RcvString
        End Get
    End Property
#End Region
#Region "POTS"

    Public Property PotMeterA() As String
        Get
            GetSingleRegister(ModBus.POTAState)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.POTAState, Int(Val(value)))

        End Set
    End Property
    Public Property PotMeterB() As String
        Get
            GetSingleRegister(ModBus.POTBState)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.POTBState, Int(Val(value)))

        End Set
    End Property

    ''' <summary>
    ''' PotMeterC to PotMeterF use the addresses after POTAState: 786, 787, 788 and 789.
    ''' </summary>
    Public Property PotMeterC() As String
        Get
            GetSingleRegister(ModBus.POTAState + 2)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.POTAState + 2, Int(Val(value)))
        End Set
    End Property
    Public Property PotMeterD() As String
        Get
            GetSingleRegister(ModBus.POTAState + 3)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.POTAState + 3, Int(Val(value)))
        End Set
    End Property
    Public Property PotMeterE() As String
        Get
            GetSingleRegister(ModBus.POTAState + 4)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.POTAState + 4, Int(Val(value)))
        End Set
    End Property
    Public Property PotMeterF() As String
        Get
            GetSingleRegister(ModBus.POTAState + 5)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.POTAState + 5, Int(Val(value)))
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Reads the 32-bit pair at 800. Its top byte b3, the high byte of the first register on a
    ''' little-endian machine, is a divisor, and the lower 24 bits are a count. With count 5000 and
    ''' divisor 1, EncPeriod is 5000 / 1 * 0.0002 = 1, EncFrequency is 1000, EncRPM is 60000 / 1 /
    ''' 360, about 166.67, and the text returned is "5000:1".
    ''' </summary>
    Public ReadOnly Property EncoderPeriod() As String
        Get
            GetDoubleRegister(800)
            Dim pp As Integer = RegConv.b3
            ' Clearing b3 leaves only the 24-bit count in Count.
            RegConv.b3 = 0
            ' Integer / Integer gives a Double here, so a zero divisor yields Infinity or NaN
            ' instead of an exception. After a failed read, RegConv still holds whatever the last
            ' 32-bit read or write put there.
            EncPeriod = RegConv.Count / pp * 0.0002
            ' The formatted string is converted back to Double, so EncFrequency keeps two
            ' decimals.
            EncFrequency = (1000 / EncPeriod).ToString("0.00")
            EncRPM = 60000 / EncPeriod / NumSlits
            Return RegConv.Count.ToString + ":" + pp.ToString
        End Get
    End Property
    ''' <summary>
    ''' Does a fresh EncoderPeriod read, takes the divisor from the text after the colon and formats
    ''' count / divisor * 0.0002 to three decimals; the example above gives "1.000".
    ''' </summary>
    Public ReadOnly Property EncoderPeriodMS() As String
        Get

            Dim s As String = Me.EncoderPeriod
            Dim pp As Integer = CInt(s.Split(":"c)(1))
            RegConv.b3 = 0
            Return ((RegConv.Count / pp) * 0.0002).ToString("0.000")

        End Get
    End Property
#Region ""

    Public Property VoltageDAC() As String
        Get
            GetSingleRegister(ModBus.VoltageDAC)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.VoltageDAC, Int(Val(value)))
        End Set
    End Property
    Public Property CurrentDac() As String
        Get
            GetSingleRegister(ModBus.CurrentDAC)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.CurrentDAC, Int(Val(value)))
        End Set
    End Property
    Public Property OperatingMode() As String
        Get
            GetSingleRegister(ModBus.OperatingMode)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.OperatingMode, Int(Val(value)))

        End Set
    End Property
    ''' <summary>
    ''' Returns the first element of CoilState after the read; if the read fails, CoilState keeps
    ''' the value from the last successful coil read.
    ''' </summary>
    Public Property OpticalSourceA() As Boolean
        Get
            GetSingleAction(ModBus.SourceA)

            Return CoilState(0)
        End Get
        Set(ByVal value As Boolean)
            SendSingleAction(ModBus.SourceA, value)

        End Set
    End Property
    Public Property OpticalSourceB() As Boolean
        Get
            GetSingleAction(ModBus.SourceB)
            Return CoilState(0)
        End Get
        Set(ByVal value As Boolean)
            SendSingleAction(ModBus.SourceB, value)

        End Set
    End Property
    Public Property OpticalSourceState() As String
        Get
            GetSingleRegister(780)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(780, Int(Val(value)))
        End Set
    End Property

    ''' <summary>
    ''' Reads the pair at 802 and converts each 16-bit register on its own with CVolt, not as one
    ''' 32-bit value.
    ''' </summary>
    Public ReadOnly Property PowerReading() As Double()
        Get
            GetDoubleRegister(802)
            Dim res(1) As Double
            res(0) = CVolt(CStr(Registers(0)))
            res(1) = CVolt(CStr(Registers(1)))
            Return res

        End Get
    End Property
    ''' <summary>
    ''' Reads four registers from 804; GetQuadRegister zeroes them on failure, so a failed read
    ''' gives four readings of 0.
    ''' </summary>
    Public ReadOnly Property minMaxReadings() As Double()
        Get
            GetQuadRegister(804)
            Dim res(3) As Double
            res(0) = CVolt(CStr(Registers(0)))
            res(1) = CVolt(CStr(Registers(1)))
            res(2) = CVolt(CStr(Registers(2)))
            res(3) = CVolt(CStr(Registers(3)))
            Return res

        End Get
    End Property

#End Region
    Private Sub Request(ByVal S As String)
        RcvString = "n/a"

    End Sub

    Private Sub RequestHex(ByVal S As String)
        RcvString = "n/a"

    End Sub


    ''' <summary>
    ''' Requires InitPort to have created the control.
    ''' </summary>
    Public Sub Close()
        WSMBS1.Close()
    End Sub

    ''' <summary>
    ''' Only stores the rate; InitPort applies it when it builds the control.
    ''' </summary>
    Public Property Baudrate() As Integer
        Get
            Return iBaudrate

        End Get
        Set(ByVal iBaud As Integer)
            iBaudrate = iBaud
        End Set
    End Property


    ''' <summary>
    ''' Scales a count by 5.1 / 1024, so 512 gives 2.55. Registers are Int16, so a negative register
    ''' gives a negative reading.
    ''' </summary>
    Private Function CVolt(ByVal s As String) As Double
        Return (5.1 * Val(s)) / 1024
    End Function
    Private Sub SendCommand(ByVal Register As String,
                            ByVal Cmd As String)

    End Sub


    ''' <summary>
    ''' Overlay that joins and splits 32-bit values and their two 16-bit registers; shared by
    ''' GetDoubleRegister, SendDoubleRegister and EncoderPeriod.
    ''' </summary>
    Dim RegConv As New strucPacket
    Dim RegisterValue As String
    ''' <summary>
    ''' Four-element buffer reused by every register read and write; after a transfer it holds that
    ''' transfer's registers from index 0.
    ''' </summary>
    Dim Registers(3) As Int16
    Dim RegValue As Integer

    ''' <summary>
    ''' Filled by GetSingleAction; only element 0 is ever read.
    ''' </summary>
    Dim CoilState(3) As Boolean

    ''' <summary>
    ''' Reads four registers as eight characters, each register giving its high byte and then its
    ''' low byte, so 0x1234 yields 0x12 then 0x34. Trailing NUL characters are trimmed; on failure
    ''' ComAnalysis sets RcvString to "err".
    ''' </summary>
    Private Sub GetTextRegister(ByVal RegAddress As UShort)
        Dim resultBytes(7) As Byte
        Dim resultc As Char() = New Char(7) {}

        Result = WSMBS1.ReadHoldingRegisters(DeviceAddress,
                                             RegAddress,
                                             4, Registers)

        If Result = WSMBS.Result.SUCCESS Then
            For x As Integer = 0 To 3
                ' And &HFFFF widens the signed Int16 to its unsigned value, so -1 becomes 65535
                ' and splits into 255 and 255 without a negative quotient.
                resultBytes(x * 2) = CType(((Registers(x) And &HFFFF) \ 256), Byte)
                resultBytes(x * 2 + 1) = CType(((Registers(x) And &HFFFF) Mod 256), Byte)
            Next

            RegisterValue = ""
            For x As Integer = 0 To 7
                RegisterValue &= Convert.ToChar(resultBytes(x))
            Next

            RcvString = (RegisterValue.TrimEnd(Chr(0)))
        End If

        ComAnalysis(Result)

    End Sub


    ''' <summary>
    ''' Sets no RcvString on success; callers take the values straight from Registers.
    ''' </summary>
    Private Sub GetQuadRegister(ByVal RegAddress As UShort)
        Result = WSMBS1.ReadHoldingRegisters(DeviceAddress,
                                             RegAddress,
                                             4, Registers)
        If Result <> WSMBS.Result.SUCCESS Then
            Array.Clear(Registers, 0, 4)
        End If
        ComAnalysis(Result)
    End Sub
    ''' <summary>
    ''' The first register becomes the high word, so registers 1 and 2 give Count = 1 * 65536 + 2 =
    ''' 65538. Because R1 and R0 overlay the bytes of Count, a negative low register is taken as its
    ''' unsigned bits.
    ''' </summary>
    Private Sub GetDoubleRegister(ByVal RegAddress As UShort)

        Result = WSMBS1.ReadHoldingRegisters(DeviceAddress,
                                             RegAddress,
                                             2, Registers)
        If Result = WSMBS.Result.SUCCESS Then
            RegConv.R0 = Registers(0)
            RegConv.R1 = Registers(1)
            RegValue = RegConv.Count
            ' RcvString shows the signed 32-bit value, so a first register of -1 gives a negative
            ' number.
            RcvString = RegValue.ToString()
        End If

        ComAnalysis(Result)

    End Sub

    ''' <summary>
    ''' Registers(0) is signed, so register contents above 32767 appear as negative numbers.
    ''' </summary>
    Private Sub GetSingleRegister(ByVal RegAddress As UShort)
        Result = WSMBS1.ReadHoldingRegisters(DeviceAddress,
                                             RegAddress,
                                             1, Registers)
        If Result = WSMBS.Result.SUCCESS Then
            RegValue = (Convert.ToInt32(Registers(0)))
            RcvString = RegValue.ToString()

        End If

        ComAnalysis(Result)
    End Sub

    ''' <summary>
    ''' Only Registers(0) is set and sent; the other buffer elements stay as they were.
    ''' </summary>
    Private Sub SendSingleRegister(ByVal RegAddress As UShort, ByVal value As Int16)
        Registers(0) = value
        Result = WSMBS1.WriteMultipleRegisters(DeviceAddress,
                                               RegAddress,
                                               1, Registers)

        ComAnalysis(Result)
    End Sub

    ''' <summary>
    ''' Splits the value high word first: 70000 (0x00011170) sends 1, then 4464.
    ''' </summary>
    Private Sub SendDoubleRegister(ByVal RegAddress As UShort, ByVal value As Int32)

        RegConv.Count = value
        Registers(0) = RegConv.R0
        Registers(1) = RegConv.R1

        Result = WSMBS1.WriteMultipleRegisters(DeviceAddress,
                                               RegAddress,
                                               2, Registers)

        ComAnalysis(Result)
    End Sub

    ''' <summary>
    ''' The CoilState parameter shadows the field of the same name, so a write never updates what
    ''' OpticalSourceA and OpticalSourceB return until the next read.
    ''' </summary>
    Private Sub SendSingleAction(ByVal RegAddress As UShort, ByVal CoilState As Boolean)

        Result = WSMBS1.WriteSingleCoil(DeviceAddress,
                                        RegAddress,
                                        CoilState)

        ComAnalysis(Result)
    End Sub
    ''' <summary>
    ''' Reads one coil into CoilState(0); unlike the register reads, it never sets RcvString on
    ''' success.
    ''' </summary>
    Private Sub GetSingleAction(ByVal RegAddress As UShort)

        Result = WSMBS1.ReadCoils(DeviceAddress,
                                  RegAddress,
                                  1, CoilState)

        ComAnalysis(Result)
    End Sub

    ''' <summary>
    ''' The Result parameter shadows the field of the same name, and callers pass that field. The
    ''' events fire after every transfer, success or failure, in the order AckNack, SendString,
    ''' ReceiveString, and run before the calling helper returns, so handlers see this transfer's
    ''' frames.
    ''' </summary>
    Private Sub ComAnalysis(ByVal Result As WSMBS.Result)

        If Result <> WSMBS.Result.SUCCESS Then
            RcvString = "err"
        End If

        RaiseEvent AckNack(WSMBS1.GetLastErrorString, Val(Result))
        RaiseEvent SendString(TXString())
        RaiseEvent ReceiveString(RXString())

    End Sub


    ''' <summary>
    ''' Dumps the last request frame as spaced two-digit hex, so byte 10 prints "0A ". Read and
    ''' write-coil requests are 8 bytes: address, function, two 2-byte fields and the CRC. A
    ''' write-multiple request adds a byte count at index 6 plus the data, so two registers give 4 +
    ''' 9 = 13 bytes, which fills the buffer. Any other function code leaves length at 0 and returns
    ''' an empty string.
    ''' </summary>
    Private Function TXString() As String
        Dim bytes(12) As Byte
        Dim nTotalBytes As Integer
        Dim cntr As Integer
        Dim length As Integer
        Dim frameText As String = ""


        nTotalBytes = WSMBS1.GetTxBuffer(bytes)

        Select Case bytes(1)     ' function code

            Case 3                     ' Read Multiple Registers
                length = 8


            Case 5                     ' Write Single Coil
                length = 8

            Case 16                    ' Write Multiple Registers

                length = bytes(6) + 9
        End Select

        ' Clamps to the 13-byte buffer so a large byte count cannot index past it.
        length = Math.Min(length, bytes.Length)

        For cntr = 0 To length - 1
            frameText += Hex(bytes(cntr)).PadLeft(2, "0"c) + " "
        Next

        Return frameText
    End Function

    ''' <summary>
    ''' A read reply is address, function, byte count, data and CRC, so four registers give 8 + 5 =
    ''' 13 bytes; write replies are 8 bytes. Any other function code, such as a coil-read reply,
    ''' prints the whole 15-byte buffer.
    ''' </summary>
    Private Function RXString() As String
        Dim frameText As String = ""

        Dim bytes(14) As Byte
        Dim nTotalBytes As Integer
        Dim cntr As Integer
        Dim length As Integer

        nTotalBytes = WSMBS1.GetRxBuffer(bytes)

        length = bytes.Length

        Select Case bytes(1)    ' function code
            Case 3                     ' Read Multiple Registers

                length = bytes(2) + 5

            Case 5                     ' Write Single Coil

                length = 8

            Case 16                    ' Write Multiple Registers

                length = 8
        End Select

        length = Math.Min(length, bytes.Length)

        For cntr = 0 To length - 1
            frameText += Hex(bytes(cntr)).PadLeft(2, "0"c) + " "
        Next

        Return frameText
    End Function

#Region "structs"
    <StructLayout(LayoutKind.Explicit, Pack:=1)>
    Public Structure strucPacket


        <FieldOffset(0)> Public R1 As Short
        <FieldOffset(2)> Public R0 As Short
        <FieldOffset(0)> Public Count As Integer
        <FieldOffset(0)> Public CH0 As Short
        <FieldOffset(2)> Public CH1 As Short
        <FieldOffset(4)> Public CH2 As Short
        <FieldOffset(6)> Public CH3 As Short

        <FieldOffset(0)> Public CHH0 As Char
        <FieldOffset(1)> Public CHH1 As Char
        <FieldOffset(2)> Public CHH2 As Char
        <FieldOffset(3)> Public CHH3 As Char

        <FieldOffset(0)> Public b0 As Byte
        <FieldOffset(1)> Public b1 As Byte
        <FieldOffset(2)> Public b2 As Byte
        <FieldOffset(3)> Public b3 As Byte
        <FieldOffset(4)> Public b4 As Byte
        <FieldOffset(5)> Public b5 As Byte
        <FieldOffset(6)> Public b6 As Byte
        <FieldOffset(7)> Public b7 As Byte

    End Structure
#End Region


End Class
