' Talks to an MR310 or MR320 device over Modbus by wrapping an intfWsMB transport chosen at
' connect time: RTU serial, TCP, or an ISO serial variant. Device registers and coils are exposed
' as properties and commands. Every public member goes through a small set of private Get and Send
' helpers that share the Registers buffer, the RegConv overlay, the Result code and the RcvString
' text, and getters return that state right after the helper runs. Each helper ends in
' ComAnalysis, which flags failures, replaces RcvString with "err" and raises the traffic events.
' One of the InitPort methods must run before anything else, because every transaction uses the
' transport it creates.
Imports System.Runtime.InteropServices

Public Class clsMR310ModBusUniversal

#Region "class variables and structures"
    Enum DataID
        ReadCoil = 0
        ReadDiscrete = 1
        ReadSingleReg = 2
        ReadHoldingReg1 = 3
        ReadHoldingReg2 = 4
        ReadHoldingReg4 = 5
        ReadHoldingText = 6
        ReadInputRegister = 7
        WriteCoil = 8
        WriteDiscrete = 9
        WriteSingleReg = 10
        WriteHoldingReg1 = 11
        WriteHoldingReg2 = 12
        WriteHoldingReg4 = 13
        ISOReadCoil = 14
        ISOReadDiscrete = 15
        ISOReadSingleReg = 16
        ISOReadHoldingReg1 = 17
        ISOReadHoldingReg2 = 18
        ISOReadHoldingReg4 = 19
        ISOReadHoldingText = 20
        ISOWriteCoil = 21
        ISOWriteDiscrete = 22
        ISOWriteSingleReg = 23
        ISOWriteHoldingReg1 = 24
        ISOWriteHoldingReg2 = 25
        ISOWriteHoldingReg4 = 26
    End Enum

    ''' <summary>
    ''' Transport created by one of the InitPort methods; every read, write, Close and buffer dump
    ''' dereferences it, so an InitPort call must come first.
    ''' </summary>
    Private WSMBS1 As intfWsMB
    ''' <summary>
    ''' Baud rate read by the serial InitPort methods when they run; changing Baudrate afterwards
    ''' only affects the next InitPort call.
    ''' </summary>
    Dim iBaudrate As Integer = 9600
    Dim iIPAddress As String = "192.168.26"
    ''' <summary>
    ''' TCP port used by InitPortTCP_IP; the ISO serial method also prints it in its
    ''' ConnectionString.
    ''' </summary>
    Dim iPort As Integer = 1312
    Public ConnectionString As String = ""
    Const CRLF As String = vbCrLf

    Dim ReturndDeviceAddress As Byte
    ''' <summary>
    ''' Status of the last transaction, overwritten by every helper; IsUnitReady and the InitPort
    ''' methods test it right after a call.
    ''' </summary>
    Dim Result As WSMBS.Result
    Dim RegisterValue As String

    ''' <summary>
    ''' Shared 13-word buffer: reads fill it from index 0 and writes stage their words in it, so its
    ''' contents belong to whichever transaction ran last. PowerReading and minMaxReadings read it
    ''' directly after a read.
    ''' </summary>
    Dim Registers(12) As Int16
    Dim RegValue As Integer
    ''' <summary>
    ''' Receives the coil read by GetSingleAction; the optical source getters return only element 0.
    ''' </summary>
    Dim CoilState(3) As Boolean 'temp state holder
    Dim name As String
    ''' <summary>
    ''' Slave address sent with every transaction; changed through SetComDeviceAddress or the
    ''' DevAddress setter.
    ''' </summary>
    Public DeviceAddress As Byte = 0
    Dim VersionLevel As Double
    Dim CmdString As String
    Dim RawRcvString As String
    Dim HumanReadableRCVString As String
    ''' <summary>
    ''' Text result of the last read, or "err" after any failed transaction; most getters return it
    ''' as is, so a failed read yields "err" rather than an exception.
    ''' </summary>
    Dim RcvString As String
    Dim TimeExpired As String = "Nothing!"
    Dim TrimChars As Char() = {ControlChars.Cr, ControlChars.Lf, "<"c, ">"c, " "c}
    ''' <summary>
    ''' Set by ComAnalysis for any non-success result of the last transaction, not only a timeout.
    ''' </summary>
    Public OnTimeout As Boolean
    Public ok As Boolean
    Public Connected As Boolean
    Public RetryOnComLoss As Boolean
    ''' <summary>
    ''' When True, the helpers call transport overloads that take an extra trailing argument of 1;
    ''' SendCommand and GetCommand set it around one call and reset it afterwards.
    ''' </summary>
    Public IsISOCommand As Boolean = False

    'Encoder period outputs
    Public EncPeriod As Double
    Public EncRPM As Double
    Public EncFrequency As Double
    ''' <summary>
    ''' Slits per revolution used in EncoderPeriod's RPM formula; stays 360 until Resolution is
    ''' read.
    ''' </summary>
    Dim NumSlits As Integer = 360
    Public ReportErrors As Boolean = True

    ''' <summary>
    ''' Overlay shared by all word conversions; because it is a class field, bytes written by one
    ''' call persist into the next unless overwritten.
    ''' </summary>
    Private RegConv As strucPacket = New strucPacket  'class level structure
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised by ComAnalysis after every transaction with a hex dump of the transmit buffer;
    ''' ReceiveString likewise carries the receive buffer.
    ''' </summary>
    Public Event SendString(ByVal SerialStrg As String)
    Public Event ReceiveString(ByVal SerialStrg As String)
    ''' <summary>
    ''' Carries the transport's last error text and the numeric Result after each transaction.
    ''' </summary>
    Public Event AckNack(ByVal AckstrgStrg As String, ByVal Errnum As Integer)
    Public Event Time_Out(ByVal Source As String)

#End Region

    ''' <summary>
    ''' Connects over Modbus RTU and accepts the link only if the device name read back starts with
    ''' MR320 or MR310. A name shorter than five characters, such as "err" after a failed read,
    ''' makes Substring throw and lands in the Catch, which reports failure; a failing Version
    ''' conversion does the same. If the port opens but the name doesn't match, neither Connected
    ''' nor ConnectionString is changed.
    ''' </summary>
    Public Sub InitPortSerialRTU(ByVal PortName As String)
        WSMBS1 = New clsWSMBSRTU
        WSMBS1.Baudrate = iBaudrate
        WSMBS1.PortName = PortName
        Result = WSMBS1.Connect(PortName, iBaudrate)

        Try
            If Result = WSMBS.Result.SUCCESS Then
                ' DeviceName and Version each perform a text read through the new transport, so
                ' this check is itself a round trip to the device.
                If DeviceName.Substring(0, 5) = "MR320" Or DeviceName.Substring(0, 5) = "MR310" Then
                    VersionLevel = CDbl(Version)
                    Connected = True
                    ok = True
                    Connected = True
                    ConnectionString = "ModbusRTU Protocol using ComPort: " & PortName & " Baudrate: " & iBaudrate.ToString
                End If
            Else
                ConnectionString = "FAILED to connect at ComPort: " & PortName & " Baudrate: " & iBaudrate.ToString
                Connected = False
            End If
        Catch ex As Exception
            ConnectionString = "FAILED to connect at ComPort: " & PortName & " Baudrate: " & iBaudrate.ToString
            Connected = False
        End Try
    End Sub
    ''' <summary>
    ''' Connects over Modbus TCP to the given address on iPort; unlike the serial methods it reads
    ''' no device name or version, so VersionLevel keeps its previous value.
    ''' </summary>
    Public Sub InitPortTCP_IP(ByVal IPAddress As String)
        WSMBS1 = New clsWSMBT
        Result = WSMBS1.Connect(IPAddress, iPort)
        If Result = WSMBS.Result.SUCCESS Then
            Connected = True
            ok = True
            Connected = True
            ConnectionString = "ModbusTCP/IP Protocol using IP Address: " & IPAddress & " Port: " & iPort.ToString
        Else
            ConnectionString = "FAILED to connect at IP Address: " & IPAddress & " Port: " & iPort.ToString
            Connected = False
        End If
    End Sub
    ''' <summary>
    ''' Connects with the ISO serial transport; here the device name must equal MR320 or MR310
    ''' exactly, and with no Try an exception from the name or Version reads reaches the caller.
    ''' These reads run while IsISOCommand is False, so they use the plain transport overloads.
    ''' </summary>
    Public Sub InitPortISO_Serial(ByVal PortName As String)
        WSMBS1 = New clsSerialISO()
        WSMBS1.Baudrate = iBaudrate
        WSMBS1.PortName = PortName
        Result = WSMBS1.Connect(PortName, iBaudrate)
        If Result = WSMBS.Result.SUCCESS Then
            If DeviceName = "MR320" Or DeviceName = "MR310" Then
                VersionLevel = CDbl(Version)
                Connected = True
                ok = True
                Connected = True
                ConnectionString = "ISO Protocol usingSerial Port: " & PortName & " Port: " & iPort.ToString
            End If
        Else
            ConnectionString = "FAILED to connect at Serial Port " & PortName & " Port: " & iPort.ToString
            Connected = False
        End If

    End Sub
    ''' <summary>
    ''' Values outside 0 to 255 are ignored and the previous address is kept, so setting 300 changes
    ''' nothing.
    ''' </summary>
    Public Property SetComDeviceAddress() As Integer
        Get
            Return DeviceAddress
        End Get
        Set(ByVal value As Integer)
            If value >= 0 And value < 256 Then DeviceAddress = CByte(value)
        End Set
    End Property
    ''' <summary>
    ''' Reads the status register and reports only whether the transaction succeeded; the status
    ''' value itself is not inspected.
    ''' </summary>
    Public Function IsUnitReady() As Boolean
        GetSingleRegister(ModBus.R00_Status)
        If Result = WSMBS.Result.SUCCESS Then Return True Else Return False
    End Function
    ''' <summary>
    ''' The getter returns the 32-bit position joined from two registers; the setter treats an empty
    ''' string as 0.
    ''' </summary>
    Public Property EncoderCount() As String
        Get
            GetDoubleRegister(ModBus.R001_Position)
            Return RcvString
        End Get
        Set(ByVal value As String)
            If value = "" Then value = "0"
            ' Val takes the leading number and Int floors it, so "12.7" writes 12 and "-3.2"
            ' writes -4.
            SendDoubleRegister(ModBus.R001_Position, CInt(Int(Val(value))))
        End Set
    End Property
    Public ReadOnly Property RPM() As Double
        Get
            GetDoubleRegister(ModBus.R005_Speed)
            ' The register holds hundredths, so 12345 gives 123.45; after a failed read RcvString
            ' is "err", Val gives 0 and the result is 0.
            Return Val(RcvString) / 100.0
        End Get
    End Property
    Public Property Divider() As String
        Get
            GetSingleRegister(ModBus.R210_QuadDivider)
            Return RcvString
        End Get
        Set(ByVal value As String)
            ' All single-register setters use this conversion: a value outside the Int16 range
            ' makes CShort throw an OverflowException before anything is sent.
            SendSingleRegister(ModBus.R210_QuadDivider, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property VoltMode() As String
        Get
            GetSingleRegister(ModBus.R200_VoltageMode)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R200_VoltageMode, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property VoltScale() As String
        Get
            GetDoubleRegister(ModBus.R201_VoltageScale)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendDoubleRegister(ModBus.R201_VoltageScale, CInt(Int(Val(value))))
        End Set
    End Property

    Public Property VoltFilter() As String
        Get
            GetSingleRegister(ModBus.R203_VoltageFilter)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R203_VoltageFilter, CShort(Int(Val(value))))
        End Set
    End Property

    Public Property CurrentMode() As String
        Get
            GetSingleRegister(ModBus.R204_CurrentMode)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R204_CurrentMode, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property CurrentScale() As String
        Get
            GetDoubleRegister(ModBus.R205_CurrentScale)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendDoubleRegister(ModBus.R205_CurrentScale, CInt(Int(Val(value))))
        End Set
    End Property

    Public Property CurrentFilter() As String
        Get
            GetSingleRegister(ModBus.R207_CurrentFilter)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R207_CurrentFilter, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property CounterResetMode() As String
        Get
            GetSingleRegister(ModBus.R208_CounterResetMode)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R208_CounterResetMode, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property CounterPreset() As String
        Get
            GetDoubleRegister(ModBus.R209_CounterPresetValue)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendDoubleRegister(ModBus.R209_CounterPresetValue, CInt(Int(Val(value))))
        End Set
    End Property
    Public Property Direction() As String
        Get
            GetSingleRegister(ModBus.R20B_Direction)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R20B_Direction, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property QuadMultiplier() As String
        Get
            GetSingleRegister(ModBus.R211_CounterMultiplier)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R211_CounterMultiplier, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property AutoReset() As String
        Get
            GetDoubleRegister(ModBus.R212_ResetOnCount)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendDoubleRegister(ModBus.R212_ResetOnCount, CInt(Int(Val(value))))
        End Set
    End Property

    Public ReadOnly Property SystemStatus() As String
        Get
            GetSingleRegister(ModBus.R00_Status)
            Return RcvString
        End Get
    End Property
    Public ReadOnly Property CmdStatus() As String
        Get
            ' Reads holding register 1 as a single word, the same address that EncoderCount reads
            ' as the high word of two.
            GetSingleRegister(1)
            Return RcvString
        End Get
    End Property
    Public Property DevAddress() As String
        Get
            GetSingleRegister(ModBus.R104_DeviceAddress)
            Return RcvString
        End Get
        Set(ByVal value As String)
            ' The write still goes to the old address; only the next line switches DeviceAddress,
            ' so every later transaction targets the new one.
            SendSingleRegister(ModBus.R104_DeviceAddress, CShort(Int(Val(value))))
            DeviceAddress = CByte(value)
        End Set
    End Property
    ''' <summary>
    ''' Each of these action methods writes True to one command coil from the C entries of ModBus;
    ''' DeviceReset below sends the same coil as this one.
    ''' </summary>
    Public Sub DevReset()
        SendSingleAction(ModBus.C1_DeviceReset, True)
    End Sub
    Public Sub SaveEEPROM()
        SendSingleAction(ModBus.C2_SaveEEPROM, True)
    End Sub
    Public Sub RestoreEEPROM()
        SendSingleAction(ModBus.C3_RestoreFromEEPROM, True)
    End Sub
    Public Sub RestoreFactoyValues()
        SendSingleAction(ModBus.C4_RestoreFactory, True)
    End Sub
    Public Sub SetRestoreParams()
        SendSingleAction(ModBus.C5_Save_Gain_Params, True)
    End Sub
    Public Sub ExecRestoreParams()
        SendSingleAction(ModBus.C6_Restore_Gain_Params, True)
    End Sub

    Public ReadOnly Property DeviceName() As String
        Get
            GetTextRegister(ModBus.R400_DeviceName)
            Return RcvString
        End Get
    End Property

    ''' <summary>
    ''' Keeps only the first two dot-separated parts, so "1.2.3" becomes "1.2" before the InitPort
    ''' methods convert it with CDbl; text without a dot is returned unchanged.
    ''' </summary>
    Public ReadOnly Property Version() As String
        Get
            GetTextRegister(ModBus.R404_Version)
            Dim T As String = RcvString

            Dim v() As String = T.Split("."c)
            If v.Length > 1 Then T = v(0) & "." & v(1)
            Return T
        End Get
    End Property
    Public Property SerialNumber() As String
        Get
            GetDoubleRegister(ModBus.R408_SerialNumber)
            Return RcvString
        End Get
        Set(ByVal value As String)
            Dim s As Integer = CInt(Val(value))
            ' Values below 15000 are shifted up by one byte before writing, so 1234 becomes
            ' 315904; 15000 or more writes 0. Val stops at the first non-numeric character.
            If s < 15000 Then s = s * 256 Else s = 0
            SendDoubleRegister(ModBus.R408_SerialNumber, s)
        End Set
    End Property


    Public Sub DeviceReset()
        SendSingleAction(ModBus.C1_DeviceReset, True)
    End Sub
    Public Property Resolution() As String
        Get
            GetSingleRegister(ModBus.R110_EncoderSlits)
            ' Caches the slit count for EncoderPeriod's RPM formula; this assignment runs whether
            ' or not the read succeeded.
            NumSlits = Registers(0)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R110_EncoderSlits, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property CalInterval() As String
        Get
            GetSingleRegister(ModBus.R111_CalInterval)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R111_CalInterval, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property DutyCycle() As String
        Get
            GetSingleRegister(ModBus.R112_DutyCycle)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R112_DutyCycle, CShort(Int(Val(value))))
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the same R112 register as DutyCycle.
    ''' </summary>
    Public Property OpParams() As String
        Get
            GetSingleRegister(ModBus.R112_DutyCycle)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R112_DutyCycle, CShort(Int(Val(value))))
        End Set
    End Property
    ''' <summary>
    ''' Returns the version cached by a serial InitPort; no device read happens here.
    ''' </summary>
    Public ReadOnly Property GetVersion() As Double
        Get
            Return VersionLevel
        End Get
    End Property
    ''' <summary>
    ''' Channel is an offset from the first ADC register, so "0" reads 768 and "3" reads 771;
    ''' CUShort throws on text that isn't a number in the UInt16 range.
    ''' </summary>
    Public Function ADCRead(ByVal Channel As String) As String
        Dim C As UInt16 = CUShort(Channel)
        GetSingleRegister(CUShort(ModBus.R300_ADCREAD1 + C))
        Threading.Thread.Sleep(1)
        Return RcvString
    End Function
    Public ReadOnly Property ChannelA() As String
        Get
            GetSingleRegister(ModBus.R300_ADCREAD1)
            Return RcvString
        End Get
    End Property
    Public ReadOnly Property ChannelB() As String
        Get
            GetSingleRegister(ModBus.R301_ADCREAD2)
            Return RcvString
        End Get
    End Property
    Public Property PotMeterA() As String
        Get
            GetSingleRegister(ModBus.R310_POTGainA)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R310_POTGainA, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property PotMeterB() As String
        Get
            GetSingleRegister(ModBus.R311_POTGainB)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R311_POTGainB, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property PotMeterC() As String
        Get
            GetSingleRegister(ModBus.R312_POTDutyCycle)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R312_POTDutyCycle, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property PotMeterD() As String
        Get
            GetSingleRegister(ModBus.R313_POTPowerA)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R313_POTPowerA, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property PotMeterE() As String
        Get
            GetSingleRegister(ModBus.R314_POTPowerB)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R314_POTPowerB, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property PotMeterF() As String
        Get
            GetSingleRegister(ModBus.R315_POTSpare)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R315_POTSpare, CShort(Int(Val(value))))
        End Set
    End Property
    ''' <summary>
    ''' The two registers pack a 24-bit count in the low bytes and a divisor in the top byte, b3.
    ''' Example: Registers(0)=&amp;H0201 and Registers(1)=&amp;H86A0 give divisor 2 and count
    ''' 100000, so EncPeriod = 100000/2*0.0002 = 10, EncFrequency = 100.00, EncRPM = 60000/10/360 ≈
    ''' 16.67, and the result is "100000:2".
    ''' </summary>
    Public ReadOnly Property EncoderPeriod() As String
        Get
            GetDoubleRegister(ModBus.R320_EncoderPeriod)
            Dim divisor As Integer = RegConv.b3 'divisor was also loaded here
            RegConv.b3 = 0 ' make sure that it is reset so it doesn't mess up next func call
            ' Reading intCount after b3 is cleared leaves only the 24-bit count; the 1000 and
            ' 60000 factors below treat EncPeriod as milliseconds.
            EncPeriod = RegConv.intCount / divisor * 0.0002
            ' Formatting to "0.00" and converting back rounds the frequency to two decimals.
            EncFrequency = CDbl((1000 / EncPeriod).ToString("0.00"))
            EncRPM = (60000.0 / EncPeriod) / NumSlits
            Return RegConv.intCount.ToString & ":" & divisor.ToString
        End Get
    End Property
    Public ReadOnly Property AmplifierA_Output() As String
        Get
            GetSingleRegister(ModBus.R316_AmplifierA)
            Return RcvString
        End Get
    End Property
    Public ReadOnly Property AmplifierB_Output() As String
        Get
            GetSingleRegister(ModBus.R317_AmplifierB)
            Return RcvString
        End Get
    End Property
    Public ReadOnly Property Time_Calibrated() As String
        Get
            GetSingleRegister(ModBus.R318_Time_Cal)
            Return RcvString
        End Get
    End Property
    ''' <summary>
    ''' Reads EncoderPeriod only to refresh EncPeriod, then formats that to three decimals; the
    ''' "count:divisor" text is discarded.
    ''' </summary>
    Public ReadOnly Property EncoderPeriodMS() As String
        Get
            Dim s As String = EncoderPeriod
            Return EncPeriod.ToString("0.000")
        End Get
    End Property
    Public Property VoltageDAC() As String
        Get
            GetSingleRegister(ModBus.R308_VoltageDAC)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R308_VoltageDAC, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property CurrentDac() As String
        Get
            GetSingleRegister(ModBus.R309_CurrentDAC)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R309_CurrentDAC, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property OperatingMode() As String
        Get
            GetSingleRegister(ModBus.R105_OperatingMode)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R105_OperatingMode, CShort(Int(Val(value))))
        End Set
    End Property
    ''' <summary>
    ''' Reads coil &amp;H10 into CoilState(0) and returns it whether or not the read succeeded, so
    ''' callers must check OnTimeout; the setter writes the given state to the same coil.
    ''' </summary>
    Public Property OpticalSourceA() As Boolean
        Get
            GetSingleAction(&H10)
            Return CoilState(0)
        End Get
        Set(ByVal value As Boolean)
            SendSingleAction(&H10, value)
        End Set
    End Property
    Public Property OpticalSourceB() As Boolean
        Get
            GetSingleAction(&H11)
            Return CoilState(0)
        End Get
        Set(ByVal value As Boolean)
            SendSingleAction(&H11, value)
        End Set
    End Property

    Public Property OpticalSourceState() As String
        Get
            GetSingleRegister(ModBus.R30C_SourceState)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R30C_SourceState, CShort(Int(Val(value))))
        End Set
    End Property
    ''' <summary>
    ''' Reads two registers and converts each raw count to volts with CVolt, so 512 gives 2.55.
    ''' </summary>
    Public ReadOnly Property PowerReading() As Double()
        Get
            GetDoubleRegister(ModBus.R322_PowerRead)
            Dim PR(1) As Double
            PR(0) = CVolt(CStr(Registers(0)))
            PR(1) = CVolt(CStr(Registers(1)))
            Return PR
        End Get
    End Property
    ''' <summary>
    ''' Four raw counts converted to volts; after a failed read GetQuadRegister zeroes the buffer,
    ''' so all four come back as 0.
    ''' </summary>
    Public ReadOnly Property minMaxReadings() As Double()
        Get
            GetQuadRegister(ModBus.R324_MinMaxRead)
            Dim MI(3) As Double
            MI(0) = CVolt(CStr(Registers(0)))
            MI(1) = CVolt(CStr(Registers(1)))
            MI(2) = CVolt(CStr(Registers(2)))
            MI(3) = CVolt(CStr(Registers(3)))
            Return MI
        End Get
    End Property
    ''' <summary>
    ''' These four properties read and write the same registers as PotMeterC through PotMeterF.
    ''' </summary>
    Public Property PotMeterDutyCycle() As String
        Get
            GetSingleRegister(ModBus.R312_POTDutyCycle)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R312_POTDutyCycle, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property PotMeterPowerA() As String
        Get
            GetSingleRegister(ModBus.R313_POTPowerA)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R313_POTPowerA, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property PotMeterPowerB() As String
        Get
            GetSingleRegister(ModBus.R314_POTPowerB)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R314_POTPowerB, CShort(Int(Val(value))))
        End Set
    End Property
    Public Property PotMeterSpare() As String
        Get
            GetSingleRegister(ModBus.R315_POTSpare)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R315_POTSpare, CShort(Int(Val(value))))
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the same R30C register as OpticalSourceState.
    ''' </summary>
    Public Property OpticalSource() As String
        Get
            GetSingleRegister(ModBus.R30C_SourceState)
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(ModBus.R30C_SourceState, CShort(Int(Val(value))))
        End Set

    End Property
    ''' <summary>
    ''' Returns ten signed register values, each padded to four characters and separated by commas.
    ''' </summary>
    Public Function Diagnostics() As String
        GetDiagnostics(ModBus.R30A_Diag_String)
        Return RcvString
    End Function
    ''' <summary>
    ''' Both Request helpers ignore their argument and only set RcvString to "n/a".
    ''' </summary>
    Private Sub Request(ByVal S As String)
        RcvString = "n/a"
    End Sub
    Private Sub RequestHex(ByVal S As String)
        RcvString = "n/a"
    End Sub
    ''' <summary>
    ''' Delegates to the transport, so it throws NullReferenceException if no InitPort method has
    ''' run.
    ''' </summary>
    Public Sub Close()
        WSMBS1.close()
    End Sub
    Public Property Baudrate() As Integer
        Get
            Return iBaudrate
        End Get
        Set(ByVal value As Integer)
            iBaudrate = value
        End Set
    End Property
    ''' <summary>
    ''' Scales a raw count by 5.1/1024, so 1024 gives 5.1 and 200 gives about 0.996; Val turns "err"
    ''' into 0.
    ''' </summary>
    Private Function CVolt(ByVal s As String) As Double
        Return Val(s) * 5.1 / 1024.0
    End Function
    ''' <summary>
    ''' Generic write chosen by DataID. Plain IDs take RegAddr as decimal and ISO holding-register
    ''' IDs parse it as hex, so "10C" addresses 268; ISOWriteCoil still parses decimal. Coil writes
    ''' ignore Cmd and always send True, and the Discrete and SingleReg IDs send nothing.
    ''' </summary>
    Public Sub SendCommand(ByVal Id As DataID, ByVal RegAddr As String, ByVal Cmd As String)
        Select Case Id
            Case DataID.WriteCoil
                SendSingleAction(CUShort(RegAddr), True)
            Case DataID.WriteHoldingReg1
                SendSingleRegister(CUShort(Val(RegAddr)), CShort(Val(Cmd)))
            Case DataID.WriteHoldingReg2
                ' A write to the serial-number register is shifted up by 256 here too, as in the
                ' SerialNumber setter but without its 15000 limit.
                If Val(RegAddr) = ModBus.R408_SerialNumber Then Cmd = (Val(Cmd) * 256.0).ToString
                SendDoubleRegister(CUShort(Val(RegAddr)), CInt(Val(Cmd)))
            Case DataID.WriteHoldingReg4
                SendQuadRegister(CUShort(Val(RegAddr)), CLng(Val(Cmd)))
            Case DataID.ISOWriteCoil
                IsISOCommand = True
                SendSingleAction(CUShort(Val(RegAddr)), True)
            Case DataID.ISOWriteHoldingReg1
                IsISOCommand = True
                SendSingleRegister(Convert.ToUInt16(RegAddr, 16), CShort(Val(Cmd)))
            Case DataID.ISOWriteHoldingReg2
                IsISOCommand = True
                SendDoubleRegister(Convert.ToUInt16(RegAddr, 16), CInt(Val(Cmd)))
            Case DataID.ISOWriteHoldingReg4
                IsISOCommand = True
                SendQuadRegister(Convert.ToUInt16(RegAddr, 16), CLng(Val(Cmd)))
            Case DataID.WriteDiscrete
            Case DataID.WriteSingleReg
            Case DataID.ISOWriteDiscrete
            Case DataID.ISOWriteSingleReg
        End Select
        ' Resetting the flag here confines the ISO overloads to the one call made above.
        IsISOCommand = False

    End Sub
    ''' <summary>
    ''' Generic read chosen by DataID, returning RcvString. IDs without a case here (coils,
    ''' discretes, ReadSingleReg, ISOReadSingleReg and all write IDs) perform no read and return
    ''' whatever RcvString held from the previous transaction.
    ''' </summary>
    Public Function GetCommand(ByVal ID As DataID, ByVal RegAddr As String) As String
        Dim RegConv1(1) As Byte
        Select Case ID
            Case DataID.ReadInputRegister
                GetInputRegister(CUShort(RegAddr))
            Case DataID.ReadHoldingReg1
                GetSingleRegister(CUShort(RegAddr))
            Case DataID.ReadHoldingReg2
                GetDoubleRegister(CUShort(RegAddr))
            Case DataID.ReadHoldingReg4
                GetQuadRegister(CUShort(RegAddr))
            Case DataID.ReadHoldingText
                GetTextRegister(CUShort(RegAddr))
            Case DataID.ISOReadHoldingReg1
                IsISOCommand = True
                ' ISO reads parse RegAddr as hexadecimal; Convert.ToUInt16 throws FormatException
                ' on text that isn't hex.
                GetSingleRegister(Convert.ToUInt16(RegAddr, 16))
            Case DataID.ISOReadHoldingReg2
                IsISOCommand = True
                GetDoubleRegister(Convert.ToUInt16(RegAddr, 16))
            Case DataID.ISOReadHoldingReg4
                IsISOCommand = True
                GetQuadRegister(Convert.ToUInt16(RegAddr, 16))
            Case DataID.ISOReadHoldingText
                IsISOCommand = True
                GetTextRegister(Convert.ToUInt16(RegAddr, 16))
        End Select
        IsISOCommand = False
        Return RcvString
    End Function

#Region "Private Read Methods"
    ''' <summary>
    ''' Reads four registers as eight characters, one per byte, high byte first. Example:
    ''' &amp;H4D52, &amp;H3331, &amp;H3000 and 0 give "MR310" once the trailing zero bytes are
    ''' trimmed. On failure RcvString becomes "err" in ComAnalysis.
    ''' </summary>
    Private Sub GetTextRegister(ByVal RegAddress As UInt16)
        Dim RegConv(7) As Byte
        Dim RegText(7) As Char
        If IsISOCommand Then
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 4, Registers, 1)
        Else
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 4, Registers)
        End If
        If Result = WSMBS.Result.SUCCESS Then
            Dim i As Integer
            For i = 0 To 3
                ' Each register gives its high byte and then its low byte, so 4 registers make 8
                ' characters. A negative register is taken as its unsigned value.
                RegConv(i * 2) = CByte((Registers(i) And &HFFFF) \ 256)
                RegConv((i * 2) + 1) = CByte((Registers(i) And &HFFFF) Mod 256)
            Next
            RegisterValue = ""
            For i = 0 To 7
                RegisterValue = RegisterValue & Convert.ToChar(RegConv(i))
            Next
            ' New Char is the NUL character, so only trailing zero bytes are removed; embedded
            ' ones stay in the text.
            RcvString = RegisterValue.TrimEnd(New Char)
        End If
        ComAnalysis(Result)
    End Sub
    ''' <summary>
    ''' Reads ten consecutive registers, which fit in the 13-word shared buffer.
    ''' </summary>
    Private Sub GetDiagnostics(ByVal RegAddress As UInt16)
        If IsISOCommand = True Then
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 10, Registers, 1)
        Else
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 10, Registers)
        End If
        If Result = WSMBS.Result.SUCCESS Then
            RcvString = String.Empty
            For i As Integer = 0 To 9
                RcvString &= Registers(i).ToString.PadLeft(4, " "c)
                If i <> 9 Then RcvString &= ","
            Next
        End If
        ComAnalysis(Result)
    End Sub

    ''' <summary>
    ''' On failure the first four buffer words are zeroed, so callers that read Registers directly
    ''' see 0 while RcvString becomes "err".
    ''' </summary>
    Private Sub GetQuadRegister(ByVal RegAddress As UInt16)
        If IsISOCommand Then
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 4, Registers, 1)
        Else
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 4, Registers)
        End If
        If Result <> WSMBS.Result.SUCCESS Then
            Array.Clear(Registers, 0, 4)
        Else
            ' The four registers, high word first, make one 64-bit value.
            RegConv.RL0 = Registers(0)
            RegConv.RL1 = Registers(1)
            RegConv.RL2 = Registers(2)
            RegConv.RL3 = Registers(3)
            RcvString = RegConv.lngCount.ToString
        End If
        ComAnalysis(Result)
    End Sub
    ''' <summary>
    ''' R0 sits at offset 2 and R1 at offset 0 of the overlay, so Registers(0) becomes the high
    ''' word: 1 and 2 give 65538, and -1 and -1 give -1. On failure ComAnalysis sets RcvString to
    ''' "err".
    ''' </summary>
    Private Sub GetDoubleRegister(ByVal RegAddress As UInt16)
        If IsISOCommand = True Then
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 2, Registers, 1)
        Else
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 2, Registers)
        End If
        If Result = WSMBS.Result.SUCCESS Then
            'Do conversion of bytes here...
            RegConv.R0 = Registers(0)
            RegConv.R1 = Registers(1)

            RegValue = RegConv.intCount
            RcvString = RegValue.ToString
        End If
        ComAnalysis(Result)
    End Sub
    ''' <summary>
    ''' Uses the input-register read rather than holding registers, for a single word.
    ''' </summary>
    Private Sub GetInputRegister(ByVal RegAddress As UInt16)
        If IsISOCommand Then
            Result = WSMBS1.ReadInputRegisters(DeviceAddress, RegAddress, 1, Registers, 1)
        Else
            Result = WSMBS1.ReadInputRegisters(DeviceAddress, RegAddress, 1, Registers)
        End If
        If Result = WSMBS.Result.SUCCESS Then
            RegValue = Convert.ToInt32(Registers(0))
            RcvString = RegValue.ToString
        End If
        ComAnalysis(Result)
    End Sub
    ''' <summary>
    ''' The word is signed, so a register holding &amp;HFFFF reads as "-1".
    ''' </summary>
    Private Sub GetSingleRegister(ByVal RegAddress As UInt16)
        If IsISOCommand Then
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 1, Registers, 1)
        Else
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 1, Registers)
        End If
        If Result = WSMBS.Result.SUCCESS Then
            RegValue = Convert.ToInt32(Registers(0))
            RcvString = RegValue.ToString
        End If
        ComAnalysis(Result)
    End Sub
#End Region

#Region "Private Send Methods"

    ''' <summary>
    ''' Stages the value in Registers(0), overwriting what the last read left there, then sends it
    ''' with the multiple-register write and a count of 1.
    ''' </summary>
    Private Sub SendSingleRegister(ByVal RegAddress As UInt16, ByVal value As Int16)
        Registers(0) = value
        If IsISOCommand Then
            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, 1, Registers, 1)
        Else
            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, 1, Registers)
        End If
        ComAnalysis(Result)
    End Sub
    Private Sub SendDoubleRegister(ByVal RegAddress As UInt16, ByVal value As Int32)
        ' ReDim without Preserve replaces the buffer with 13 zeroed words before staging. Example:
        ' 70000 (&H11170) is sent as Registers(0)=1 and Registers(1)=4464.
        ReDim Registers(12)
        RegConv.intCount = value
        Registers(0) = RegConv.R0
        Registers(1) = RegConv.R1
        If IsISOCommand Then
            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, 2, Registers, 1)
        Else
            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, 2, Registers)
        End If
        ComAnalysis(Result)
    End Sub
    Private Sub SendQuadRegister(ByVal RegAddress As UInt16, ByVal value As Long)
        ' Same staging for 64 bits, most significant word first, so 65536 is sent as 0, 0, 1, 0.
        ReDim Registers(12)
        RegConv.lngCount = value
        Registers(0) = RegConv.RL0
        Registers(1) = RegConv.RL1
        Registers(2) = RegConv.RL2
        Registers(3) = RegConv.RL3
        If IsISOCommand Then
            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, 4, Registers, 1)
        Else
            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, 4, Registers)
        End If
        ComAnalysis(Result)
    End Sub
    ''' <summary>
    ''' The parameter CoilState hides the CoilState field; a coil write leaves the field untouched.
    ''' </summary>
    Private Sub SendSingleAction(ByVal RegAddress As UInt16, ByVal CoilState As Boolean)
        Result = WSMBS1.WriteSingleCoil(DeviceAddress, RegAddress, CoilState)
        ComAnalysis(Result)
    End Sub
    ''' <summary>
    ''' Reads one coil into the CoilState field, where the optical source getters pick up element 0.
    ''' </summary>
    Private Sub GetSingleAction(ByVal RegAddress As UInt16)
        Result = WSMBS1.ReadCoils(DeviceAddress, RegAddress, 1, CoilState)
        ComAnalysis(Result)
    End Sub
    ''' <summary>
    ''' Runs after every transaction. A non-success result sets OnTimeout and replaces RcvString
    ''' with "err", which is why getters return "err" after a failure. The events then report the
    ''' error text, the transmit buffer and the receive buffer, in that order.
    ''' </summary>
    Private Sub ComAnalysis(ByVal Result As WSMBS.Result)
        OnTimeout = (Result <> WSMBS.Result.SUCCESS)
        If Result <> WSMBS.Result.SUCCESS Then
            RcvString = "err"
        End If
        RaiseEvent AckNack(WSMBS1.GetLastErrorString, CInt(Val(Result)))
        RaiseEvent SendString(TXString)
        RaiseEvent ReceiveString(RXString)
    End Sub
    ''' <summary>
    ''' Dumps all 13 bytes of a fixed-size buffer as two-digit hex followed by a space, for example
    ''' "01 03 00 00 "; the count returned by GetTxBuffer does not shorten the dump.
    ''' </summary>
    Private Function TXString() As String
        Dim A(12) As Byte, i As Integer
        Dim AStr As String = ""
        Dim n As Integer = WSMBS1.GetTxBuffer(A)
        For i = 0 To A.Length - 1
            AStr = AStr & Hex(A(i)).PadLeft(2, "0"c) & " "
        Next
        Return AStr
    End Function
    ''' <summary>
    ''' Same hex dump for the receive side, always 15 bytes long whatever count GetRxBuffer returns.
    ''' </summary>
    Private Function RXString() As String
        Dim A(14) As Byte, i As Integer
        Dim AStr As String = ""
        Dim n As Integer = WSMBS1.GetRxBuffer(A)
        For i = 0 To A.Length - 1
            AStr = AStr & Hex(A(i)).PadLeft(2, "0"c) & " "
        Next
        Return AStr
    End Function

#End Region

#Region "Register Adresses and Bits"
    ''' <summary>
    ''' Register and coil addresses. Each R name's hex suffix is its value in hex, so
    ''' R30A_Diag_String = 778 = &amp;H30A. The C entries are coil addresses that reuse small
    ''' numbers also used by registers, and they go only to the coil methods.
    ''' </summary>
    Public Enum ModBus
        'Read Single Registers Groups
        R00_Status = 0
        R001_Position = 1
        R005_Speed = 5
        'Read Holding Registers Configuration Groups
        R104_DeviceAddress = 260
        R105_OperatingMode = 261
        R110_EncoderSlits = 272
        R111_CalInterval = 273
        R112_DutyCycle = 274
        R200_VoltageMode = 512
        R201_VoltageScale = 513
        R203_VoltageFilter = 515
        R204_CurrentMode = 516
        R205_CurrentScale = 517
        R207_CurrentFilter = 519
        R208_CounterResetMode = 520
        R209_CounterPresetValue = 521
        R20B_Direction = 523
        R210_QuadDivider = 528
        R211_CounterMultiplier = 529
        R212_ResetOnCount = 530
        R238_ContinuousReport = 568
        'Read  Registers Diagnosyics ADC Groups
        R300_ADCREAD1 = 768
        R301_ADCREAD2 = 769
        R302_ADCREAD3 = 770
        R303_ADCREAD4 = 771
        R305_ADCREAD6 = 773
        R306_ADCREAD7 = 774
        R304_ADCREAD5 = 772
        R307_ADCREAD8 = 775
        R308_VoltageDAC = 776
        R309_CurrentDAC = 777
        R30A_Diag_String = 778
        R30C_SourceState = 780
        R310_POTGainA = 784
        R311_POTGainB = 785
        R312_POTDutyCycle = 786
        R313_POTPowerA = 787
        R314_POTPowerB = 788
        R315_POTSpare = 789
        R316_AmplifierA = 790
        R317_AmplifierB = 791
        R318_Time_Cal = 792
        R320_EncoderPeriod = 800
        R322_PowerRead = 802
        R324_MinMaxRead = 804
        'String Info Groups Text Formatted
        R400_DeviceName = 1024
        R404_Version = 1028
        R408_SerialNumber = 1032
        'Command Bits Coils
        C1_DeviceReset = 1
        C2_SaveEEPROM = 2
        C3_RestoreFromEEPROM = 3
        C4_RestoreFactory = 4
        C5_Save_Gain_Params = 5
        C6_Restore_Gain_Params = 6
    End Enum
#End Region

#Region "Register Structure Conversion"
    ''' <summary>
    ''' Explicit-layout overlay of eight bytes used to split and join words. On little-endian
    ''' platforms intCount's low word is R1 and its high word R0, lngCount's words from least to
    ''' most significant are RL3, RL2, RL1 and RL0, and b3 is intCount's top byte. Assigning
    ''' intCount changes only bytes 0 to 3, so bytes 4 to 7 keep earlier values.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit, Pack:=1)>
    Private Structure strucPacket
        <FieldOffset(0)> Public R1 As Int16
        <FieldOffset(2)> Public R0 As Int16
        <FieldOffset(4)> Public R3 As Int16
        <FieldOffset(6)> Public R2 As Int16
        'Access to Registers from Most Significant Byte
        <FieldOffset(0)> Public RL3 As Int16
        <FieldOffset(2)> Public RL2 As Int16
        <FieldOffset(4)> Public RL1 As Int16
        <FieldOffset(6)> Public RL0 As Int16
        'Overlay a Dword access (zero based)
        <FieldOffset(0)> Public intCount As Integer
        'Overlay a Long access (zero based)
        <FieldOffset(0)> Public lngCount As Long
        'Overlay a QuadWord access
        <FieldOffset(0)> Public CH0 As Short
        <FieldOffset(2)> Public CH1 As Short
        <FieldOffset(4)> Public CH2 As Short
        <FieldOffset(6)> Public CH3 As Short
        'Overlay a single char strucStuct
        <FieldOffset(0)> Public CHH0 As Char
        <FieldOffset(1)> Public CHH1 As Char
        <FieldOffset(2)> Public CHH2 As Char
        <FieldOffset(3)> Public CHH3 As Char
        'Overlay a Byte Level Structure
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
