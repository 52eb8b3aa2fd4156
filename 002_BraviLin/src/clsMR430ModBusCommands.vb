' Talks Modbus RTU, through the WSMBS control, to an MR-series device, exposing each device
' register as a property whose getter reads it and whose setter writes it. Every single, double
' and text access goes through a low-level helper that fills the shared Registers buffer, sets
' Result and RcvString, and ends in ComAnalysis, which raises AckNack, SendString and
' ReceiveString and clears ComActive. Initport must open the port before any register access, and
' IsUnitReady then confirms the device by its name text. clsCommands.BuildList builds the command
' table that ReadAll and WriteCmd walk in bulk, and clsStatus entries keep per-error counts taken
' from the error-count block. Registers, RcvString, Result and RegConv are shared by all members,
' so a value read through one property is valid only until the next transaction.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports WSMBS

''' <summary>
''' One instance drives one serial port and one device address. Every transaction targets
''' iDeviceAddress, which only GetAnySingle and GetAngle change for the length of a single read.
''' </summary>
Public Class clsMR430ModBusCommands

    'Commands, Data
    Private WithEvents WSMBS1 As WSMBSControl
    'BackEnd ComPort Varaibles
    Private iComPortName As String
    ''' <summary>
    ''' Initport() without arguments uses this baud rate. The port name has no default, so
    ''' iComPortName stays Nothing until ComPortName or Initport(PortName, Baudrate) sets it.
    ''' </summary>
    Private iBaudrate As Integer = 57600
    Private Const CRLF As String = vbCrLf
    Private ReturndDeviceAddress As Byte
    'Working Vars
    Private Result As Result
    ''' <summary>
    ''' This is the status word last taken from register 0 by the position/status readers. It is
    ''' compared with LastStatus so that StatusChanged fires only when the value differs.
    ''' </summary>
    Private Status As Short
    ''' <summary>
    ''' Starting at 0 means the first nonzero status read after construction raises StatusChanged.
    ''' </summary>
    Private LastStatus As Short = 0
    ''' <summary>
    ''' R000_Pos_Stat_Lvl_Async sets this from register 5, and R800_Raw_CCD_Data sets it from
    ''' Act_Video_PeakY.
    ''' </summary>
    Public AmplitudeLevel As Short
    Public HardwareTest As Integer = 0
    'BackEndCommunication
    Private iDeviceAddress As Byte = &HEB
    Private VersionLevel As Double
    ''' <summary>
    ''' The R404_Version getter sets this from the dotted version text, so "1.0.13" becomes 1013.
    ''' That number is on the same scale as clsCommands.Version, where &amp;H3F5 is 1013, which
    ''' makes it usable as the intFirmware argument of ReadAll.
    ''' </summary>
    Public iVersion As Integer
    ''' <summary>
    ''' Gates ParameterChanged: ReportRegisterWrite raises it only while this flag is True.
    ''' </summary>
    Private DoEventReport As Boolean
    'BackEnd Public Comm Properties
    Private RcvString As String
    Private TimeExpired As String = "Nothing!"
    Private TrimChars() As Char = {CChar(Chr(13)), CChar(Chr(10)), "<"c, ">"c, " "c}
    Public OnTimeout As Boolean
    Public ok As Boolean
    ''' <summary>
    ''' Only IsUnitReady sets this True. Close, a failed name check in IsUnitReady, and AccessError
    ''' (when no control exists) clear it.
    ''' </summary>
    Private iIsConnected As Boolean
    ''' <summary>
    ''' InitializePort sets this from the Result of Open. Nothing else in the class changes it.
    ''' </summary>
    Private iComPortOpen As Boolean
    Public ReportErrors As Boolean = True
    'Communication
    Public Timeout As Boolean = False
    ''' <summary>
    ''' The guarded helpers set this True before they touch the port, and ComAnalysis clears it
    ''' afterwards. ComIsBusy waits on it, and R800_Raw_CCD_Data also clears it after its block
    ''' reads.
    ''' </summary>
    Public ComActive As Boolean = False

    'CCD Values
    Public Position As Integer
    Public Angle As Double
    ''' <summary>
    ''' Only the P33_Edge_Data setter assigns this. The CCD arrays below keep their fixed size
    ''' whatever its value.
    ''' </summary>
    Public CCD_Count As Integer = 250
    ''' <summary>
    ''' Holds 251 elements, indices 0 to 250. R800_Raw_CCD_Data fills indices 0 to 249 in two
    ''' 125-register halves through CCD_Raw_Data, which returns this same array.
    ''' </summary>
    Public CCD_Data(250) As Short
    Public Edge_Data(250) As Integer
    Public Peaks_Data(250) As Integer
    Public Act_BitCode As Short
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
    ''' Registers 0 to 11 of the 0x800 header are copied here, and registers 12 to 23 go into
    ''' Act_BitLocation. Both arrays hold 12 entries.
    ''' </summary>
    Public Act_PeakPos(11) As Short
    Public Act_BitLocation(11) As Short

    'Registers
    'Error, Singal and Status Storage Classes
    Private lstStatus As New System.Collections.Generic.List(Of clsStatus)

    ''' <summary>
    ''' BuildList creates this once in the constructor. ListCommands hands out the same instance, so
    ''' values stored by ReadAll show up wherever the collection is bound.
    ''' </summary>
    Private WithEvents lstCommands As ObservableCollection(Of clsCommands)

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return iIsConnected
        End Get
    End Property
    Public ReadOnly Property ComPortOpen() As Boolean
        Get
            Return iComPortOpen
        End Get

    End Property
    'MoBS Encoder Control
    'Events
    Public Event Disconnected()
    Public Event Time_Out(ByVal Source As String)
    Public Event SendString(ByVal SerialStrg As String)
    Public Event ReceiveString(ByVal SerialStrg As String)
    ''' <summary>
    ''' Raised only when the status word differs from the previous one. It carries the raw 16-bit
    ''' status.
    ''' </summary>
    Public Event StatusChanged(ByVal Status As Short)
    ''' <summary>
    ''' Raised after every transaction, including failed ones. It carries the control's last error
    ''' text and the numeric Result, and GetMultiRegister also raises it.
    ''' </summary>
    Public Event AckNack(ByVal AckstrgStrg As String, ByVal Errnum As Integer)
    ''' <summary>
    ''' Raised after single and double register writes, only when EventReport is True. It carries
    ''' the register address that was written.
    ''' </summary>
    Public Event ParameterChanged(ByVal RegCmd As Integer)
    ''' <summary>
    ''' Raised by R800_Raw_CCD_Data after the header and both pixel blocks have been read and
    ''' ComActive has been cleared.
    ''' </summary>
    Public Event ReadingReady()
    Public Event VoltageScaleChanged(ByVal Scale As Integer)
    Public Event VoltageModeChanged(ByVal Mode As Integer)
    Public Event CurrentScaleChanged(ByVal Scale As Integer)
    Public Event CurrentModeChanged(ByVal Mode As Integer)
    Public Event MaxTurnsChanged(ByVal Mode As Integer)
    Public Event ResolutionChanged(ByVal CountResolution As Integer)
    'Udtaxp variables
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit, Pack:=1)> _
    Public Structure strucPacket
        <System.Runtime.InteropServices.FieldOffset(0)> _
       Public R1 As Short
        <System.Runtime.InteropServices.FieldOffset(2)> _
       Public R0 As Short
        <System.Runtime.InteropServices.FieldOffset(0)> _
       Public Count As Int32
        <System.Runtime.InteropServices.FieldOffset(0)> _
       Public CH0 As Short
        <System.Runtime.InteropServices.FieldOffset(2)> _
       Public CH1 As Short
        <System.Runtime.InteropServices.FieldOffset(4)> _
       Public CH2 As Short
        <System.Runtime.InteropServices.FieldOffset(6)> _
       Public CH3 As Short
        <System.Runtime.InteropServices.FieldOffset(0)> _
         Public CHH0 As Char
        <System.Runtime.InteropServices.FieldOffset(1)> _
         Public CHH1 As Char
        <System.Runtime.InteropServices.FieldOffset(2)> _
           Public CHH2 As Char
        <System.Runtime.InteropServices.FieldOffset(3)> _
           Public CHH3 As Char
        <System.Runtime.InteropServices.FieldOffset(0)> _
     Public SglNumber As Single
    End Structure
    ''' <summary>
    ''' This one overlay is shared by every double-register read and write. Its fields keep the last
    ''' pair converted until the next successful conversion.
    ''' </summary>
    Private RegConv As New strucPacket
    Private RegisterValue As String
    ''' <summary>
    ''' The shared transfer buffer, holding 126 shorts, for every read and write. Each transaction
    ''' overwrites it from index 0, so callers must copy what they need before the next transaction.
    ''' The largest transfer here is 125 registers.
    ''' </summary>
    Private Registers(125) As Short
    Private RegValue As Integer
    ''' <summary>
    ''' GetSingleCoil reads into this array, starting at index 0.
    ''' </summary>
    Private CoilState(7) As Boolean

    ''' <summary>
    ''' Builds the status table and the command table only. No port is opened until Initport is
    ''' called.
    ''' </summary>
    Sub New()
        'Registers
        InitializeStatus()
        'Commands
        lstCommands = clsCommands.BuildList
    End Sub

    Public ReadOnly Property ListCommands() As ObservableCollection(Of clsCommands)
        Get
            Return lstCommands
        End Get
    End Property

    ''' <summary>
    ''' Each number keeps the group in the high byte (&amp;H100 to &amp;H400) and the index in the
    ''' low byte, so "Voltage 12V" is &amp;H200 Or 5 = &amp;H205. The 24 entries are added in
    ''' error-count register order, because StatusRefreshList maps register n to list position n.
    ''' </summary>
    Private Sub InitializeStatus()
        Dim power As Short = &H100
        lstStatus.Add(New clsStatus(1 Or power, "EEPROM Init", 0))
        lstStatus.Add(New clsStatus(2 Or power, "EEPROM Checksum", 0))
        lstStatus.Add(New clsStatus(3 Or power, "EEPROM CS Low Bank", 0))
        lstStatus.Add(New clsStatus(4 Or power, "EEPROM CS High Bank", 0))
        lstStatus.Add(New clsStatus(5 Or power, "EEPROM Bad Value", 0))
        power = &H200
        lstStatus.Add(New clsStatus(1 Or power, "Bad Hardware", 0))
        lstStatus.Add(New clsStatus(2 Or power, "Bad Firmware", 0))
        lstStatus.Add(New clsStatus(3 Or power, "Voltage Reference", 0))
        lstStatus.Add(New clsStatus(4 Or power, "Voltage 5V", 0))
        lstStatus.Add(New clsStatus(5 Or power, "Voltage 12V", 0))
        lstStatus.Add(New clsStatus(6 Or power, "Voltage 24V", 0))
        lstStatus.Add(New clsStatus(7 Or power, "Voltage 24V too low", 0))
        power = &H300

        lstStatus.Add(New clsStatus(1 Or power, "Sensor Not Paired", 0))
        lstStatus.Add(New clsStatus(2 Or power, "Sensor Disconnect", 0))
        lstStatus.Add(New clsStatus(3 Or power, "Sensor Read Error", 0))
        lstStatus.Add(New clsStatus(4 Or power, "Sensor 65000", 0))
        lstStatus.Add(New clsStatus(5 Or power, "Sensor 1024", 0))
        lstStatus.Add(New clsStatus(6 Or power, "Sensor Power Up", 0))
        power = &H400
        lstStatus.Add(New clsStatus(1 Or power, "CMD Unknown Function", 0))
        lstStatus.Add(New clsStatus(2 Or power, "CMD Unknown Register", 0))
        lstStatus.Add(New clsStatus(3 Or power, "CMD Wrong Register Count", 0))
        lstStatus.Add(New clsStatus(4 Or power, "CMD Wrong Device Addr", 0))
        lstStatus.Add(New clsStatus(5 Or power, "CMD Wrong Value", 0))
        lstStatus.Add(New clsStatus(6 Or power, "CMD Checksum", 0))
    End Sub

    Public ReadOnly Property StatusList() As System.Collections.Generic.List(Of clsStatus)
        Get
            Return lstStatus
        End Get
    End Property

    ''' <summary>
    ''' Assigns counts by position: the nth value goes to lstStatus(n). The values come from the
    ''' class field Registers, and NumRegs must not exceed the 24 list entries or indexing throws.
    ''' </summary>
    Private Sub StatusRefreshList(ByVal Regsiters() As Short, ByVal NumRegs As Short)
        Dim cntr As Integer
        For cntr = 0 To NumRegs - 1
            ' The ErrorCount setter splits off the top bit as the active flag, so the stored count
            ' is at most 32767.
            lstStatus(cntr).ErrorCount = Registers(cntr)
        Next
    End Sub

    ''' <summary>
    ''' As the Default property, a lookup such as obj(&amp;H402) returns "CMD Unknown Register". It
    ''' searches the list linearly and returns "" for any number not in it.
    ''' </summary>
    Public Default ReadOnly Property StatusGetDescription(ByVal ErrNum As Short) As String
        Get
            For Each obj As clsStatus In lstStatus
                If ErrNum = obj.Number Then Return obj.Description
            Next
            Return ""
        End Get
    End Property


    ''' <summary>
    ''' The first call creates the control, and later calls close it first so that the new name and
    ''' baud rate apply to a freshly opened port. Mode, parity, stop bits and the response timeout
    ''' are fixed here and are not exposed as properties.
    ''' </summary>
    Private Sub InitializePort()
        If WSMBS1 Is Nothing Then
            WSMBS1 = New WSMBSControl
        Else
            WSMBS1.Close()
        End If
        WSMBS1.BaudRate = iBaudrate                   'Set the Baud rate
        WSMBS1.PortName = iComPortName                 ' Set the COM port 
        WSMBS1.Mode = WSMBS.Mode.RTU                 'Select the Mode (RTU or ASCII)
        WSMBS1.Parity = WSMBS.Parity.None           'Select the Parity
        WSMBS1.ResponseTimeout = 200        'Specify the ResponseTimeout in msec
        WSMBS1.StopBits = 1                           ' Specify the StopBits
        WSMBS1.LicenseKey("XXXX-XXXX-XXXX-XXXX-XXXX-XXXX")

        ' The outcome goes into both the shared Result and iComPortOpen, so a failed open is
        ' visible through ComPortOpen and leaves Result non-SUCCESS until the next transaction.
        Result = WSMBS1.Open            'Open the Serial Port
        If Result <> WSMBS.Result.SUCCESS Then
            iComPortOpen = False
        Else
            iComPortOpen = True
        End If

    End Sub

    ''' <summary>
    ''' Uses whatever ComPortName and Baudrate hold at the moment of the call, so the port name has
    ''' to be set first.
    ''' </summary>
    Public Sub Initport()               'Initialize Communication with defaults (from ini file)
        InitializePort()

    End Sub

    ''' <summary>
    ''' Stores the name and baud rate before opening, so later calls to Initport() with no arguments
    ''' reopen the same port.
    ''' </summary>
    Public Sub Initport(ByVal PortName As String, ByVal Baudrate As Integer)    'Initialized with other values
        iComPortName = PortName
        iBaudrate = Baudrate

        InitializePort()

    End Sub
    ''' <summary>
    ''' iIsConnected is cleared before Close is called, so it ends False even if Close throws or no
    ''' control exists yet. Any exception is swallowed.
    ''' </summary>
    Public Sub Close()                  ' Disconnect BackEnd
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
    ''' Every helper passes this byte as the Modbus slave address. Changing it redirects all later
    ''' transactions without reopening the port.
    ''' </summary>
    Public Property DeviceAddress() As Byte     ' introduced as essential element of new 040105 (Only)
        Get
            Return iDeviceAddress               ' Default is 235 (EB) that is 
        End Get
        Set(ByVal value As Byte)
            iDeviceAddress = value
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
    Public Property EventReport() As Boolean
        Get
            Return DoEventReport
        End Get
        Set(ByVal Value As Boolean)
            DoEventReport = Value
        End Set
    End Property
    ''' <summary>
    ''' Clears Timeout, reads status register 0 and discards the value, then reads the 8-character
    ''' name at 0x400. The unit counts as connected only if the name starts with "MR" and that name
    ''' read succeeded. A failed read leaves RcvString as "err", which fails the prefix test. A
    ''' skipped read, on an unavailable port or a busy link, leaves the earlier RcvString, which can
    ''' still pass the prefix test.
    ''' </summary>
    Public Function IsUnitReady() As Boolean

        Timeout = False
        GetSingleRegister(&H0)
        Dim DevName As String = R400_DeviceName
        ' AndAlso keeps Substring from being called on Nothing, which is what RcvString holds
        ' before any read has succeeded.
        If DevName IsNot Nothing AndAlso DevName.Substring(0, 2) = "MR" Then
            ' Result here comes from the name read inside R400_DeviceName, not from the status
            ' read above.
            iIsConnected = (Result = WSMBS.Result.SUCCESS)
            Return iIsConnected
        Else
            iIsConnected = False
            Return iIsConnected
        End If
    End Function
    '====================================================
    ' Control Command Functions
    '====================================================

    Public ReadOnly Property Sys_Stat() As Integer
        Get
            Return Status
        End Get
    End Property

    Public ReadOnly Property Sys_Level() As Integer
        Get
            Return AmplitudeLevel 'Max CCD peak in last scan
        End Get
    End Property

    ''' <summary>
    ''' Makes two transactions, a double read at register 1 and then a single read at register 0.
    ''' TryParse stores 0 when the text is "err", so a failed read gives Position 0 and Status 0,
    ''' and a status of 0 raises StatusChanged if the previous status was nonzero.
    ''' </summary>
    Public Sub R001_PositionAsync()             'Updates Statys and Position Not Angle
        Int32.TryParse(R001_PositionCount, Position)
        Int32.TryParse(R000_SystemStatus, Status)
        If Status <> LastStatus Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Status
    End Sub

    ''' <summary>
    ''' Val turns "err" into 0, so a failed read sets Position or Angle to 0. The angle text is
    ''' already in degrees with two decimals, because R003_PositionAngle has divided it by 100.
    ''' </summary>
    Public Sub R001_PositionAngleAsync()             'Updates Statys and Position
        Position = CInt(Int(Val(R001_PositionCount)))
        Angle = CDbl(Val(R003_PositionAngle))
    End Sub
    '============================================
    ' Navigation Variables
    '---------------------------------------
    Public ReadOnly Property R001_PositionCount() As String
        Get
            GetDoubleRegister(&H1)
            Return RcvString
        End Get
    End Property

    ''' <summary>
    ''' Reads registers 0 to 2 in one block: register 0 is status, and registers 1 and 2 are
    ''' position with register 1 as the high word. On failure it leaves Position and Status
    ''' unchanged. GetMultiRegister neither waits on nor sets ComActive.
    ''' </summary>
    Public Sub R000_Pos_Stat_Async()           'Reads status and position at one go
        GetMultiRegister(&H0, 3)
        If Result <> Result.SUCCESS Then Exit Sub
        ' With register 1 = 0 and register 2 = &H1234, Count is 4660.
        RegConv.R0 = Registers(1)               'Postion
        RegConv.R1 = Registers(2)
        RegValue = RegConv.Count
        Position = RegValue

        Status = Registers(0)                   'Status
        If Status <> LastStatus Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Status

    End Sub
    ''' <summary>
    ''' Reads registers 0 to 5 in one block: status, position as a high/low pair, angle as a
    ''' high/low pair in hundredths of a degree, and amplitude level.
    ''' </summary>
    Public Sub R000_Pos_Stat_Lvl_Async()           'Reads status and position at one go
        GetMultiRegister(&H0, 6)
        If Result <> Result.SUCCESS Then Exit Sub
        RegConv.R0 = Registers(1)               'Position
        RegConv.R1 = Registers(2)
        RegValue = RegConv.Count
        Position = RegValue

        RegConv.R0 = Registers(3)               'Angle
        RegConv.R1 = Registers(4)
        RegValue = RegConv.Count
        ' Integer division with / yields a Double in VB, so a pair of 0 and 9000 gives an Angle of
        ' 90.0.
        Angle = (RegValue) / 100

        Status = Registers(0)                   'Status
        AmplitudeLevel = Registers(5)           'Level
        If Status <> LastStatus Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Status
    End Sub
    ''' <summary>
    ''' Reads 24 consecutive counters starting at 0x40. Each counter lands on the status entry at
    ''' the same position in the list built by InitializeStatus.
    ''' </summary>
    Public Sub R040_ErrorCounts()           'Reads error counts 
        GetMultiRegister(&H40, 24)
        If Result <> Result.SUCCESS Then Exit Sub
        StatusRefreshList(Registers, 24)
    End Sub

    ''' <summary>
    ''' The getter returns the 32-bit value as decimal text. The setter converts with Val and then
    ''' Int, which rounds toward negative infinity, so "12.7" writes 12 and "-1.5" writes -2, and
    ''' non-numeric text writes 0.
    ''' </summary>
    Public Property R100_PositionSet() As String
        Get
            GetDoubleRegister(&H100)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendDoubleRegister(&H100, CInt(Int(Val(Value))))
        End Set
    End Property

    Public ReadOnly Property R102_PositionOffset() As String
        Get
            GetDoubleRegister(&H102)
            Return RcvString
        End Get
    End Property
    Public ReadOnly Property R003_PositionAngle() As String
        Get
            ' A busy port skips the read and leaves these two as set here.
            Result = Result.RESPONSE_TIMEOUT
            RcvString = "err"
            GetDoubleRegister(&H3)
            ' RegValue holds the pair just combined, in hundredths, so 9000 becomes "90.00". A
            ' failed or skipped read returns "err".
            If Result = Result.SUCCESS Then RcvString = (RegValue / 100).ToString("0.00")
            Return RcvString
        End Get
    End Property

    Public ReadOnly Property R005_PositionLast() As String
        Get
            GetDoubleRegister(&H5)
            Return RcvString
        End Get
    End Property


    '--------------------------------------------------------------
    'Voltage Control Parameters
    '--------------------------------------------------------------
    Public Property R200_VoltMode() As String
        Get
            ' The event carries Registers(0). After a failed or skipped read, that slot still
            ' holds whatever the previous transaction left there.
            GetSingleRegister(&H200)
            RaiseEvent VoltageModeChanged(Registers(0))
            Return RcvString
        End Get
        Set(ByVal Value As String)
            ' The event is raised with the requested value whatever the Result of the write.
            SendSingleRegister(&H200, CShort(Int(Val(Value))))
            RaiseEvent VoltageModeChanged(CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R201_VoltScale() As String
        Get
            GetDoubleRegister(&H201)
            ' Val("err") is 0, so a failed read raises VoltageScaleChanged(0).
            RaiseEvent VoltageScaleChanged(CInt(Int(Val(RcvString))))
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendDoubleRegister(&H201, CInt(Int(Val(Value))))
            RaiseEvent VoltageScaleChanged(CInt(Int(Val(Value))))
        End Set
    End Property

    '-------------------------------------------------------------
    'Current Control Parameters
    '--------------------------------------------------------------
    Public Property R204_CurrentMode() As String
        Get
            ' Same pattern as R200_VoltMode: the event carries Registers(0), which is stale if the
            ' read did not succeed.
            GetSingleRegister(&H204)
            RaiseEvent CurrentModeChanged(Registers(0))
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H204, CShort(Int(Val(Value))))
            RaiseEvent CurrentModeChanged(CInt(Int(Val(Value))))
        End Set
    End Property

    Public Property R205_CurrentScale() As String
        Get
            GetDoubleRegister(&H205)
            ' A failed read raises CurrentScaleChanged(0), because Val("err") is 0.
            RaiseEvent CurrentScaleChanged(CInt(Int(Val(RcvString))))
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendDoubleRegister(&H205, CInt(Int(Val(Value))))
            RaiseEvent CurrentScaleChanged(CInt(Int(Val(Value))))
        End Set
    End Property

    ''' <summary>
    ''' Returns the raw register as a number, and a failed read returns whatever Registers(0)
    ''' already held. The setter's CShort throws for values outside -32768 to 32767.
    ''' </summary>
    Public Property R208_Reset_Mode() As Integer
        Get
            GetSingleRegister(&H208)
            Return Registers(0)
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H208, CShort(Value))
        End Set
    End Property
    '=============================================================
    ' Control Power-Up Values HERE
    '=============================================================
    Public Property R209_ResetValue() As String
        Get
            ' Double register. The setter applies the same Val/Int conversion as R100_PositionSet.
            GetDoubleRegister(&H209)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendDoubleRegister(&H209, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R20B_Direction() As Integer
        Get
            ' Clamps the reading to 0 or 1 by rewriting the shared Registers(0), so a register
            ' value of 5 returns 1 and -3 returns 0.
            GetSingleRegister(&H20B)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return Registers(0)
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H20B, CShort(Value))
        End Set
    End Property

    Public Property R20C_PowerUpMode() As Integer
        Get
            ' Same 0/1 clamp as R20B_Direction.
            GetSingleRegister(&H20C)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return Registers(0)
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H20C, CShort(Value))
        End Set
    End Property
    Public Property R230_SetPoint1_ON() As String
        Get
            ' Each set point is a 32-bit pair, so the four addresses are spaced two apart.
            GetDoubleRegister(&H230)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendDoubleRegister(&H230, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R232_SetPoint1_OFF() As String
        Get
            GetDoubleRegister(&H232)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendDoubleRegister(&H232, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R234_SetPoint2_ON() As String
        Get
            GetDoubleRegister(&H234)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendDoubleRegister(&H234, CInt(Int(Val(Value))))
        End Set
    End Property
    Public Property R236_SetPoint2_OFF() As String
        Get
            GetDoubleRegister(&H236)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendDoubleRegister(&H236, CInt(Int(Val(Value))))
        End Set
    End Property
    ' Enum for Pos Hys and Talker 6-10-09
    Private Enum Reg334Mask
        ''' <summary>
        ''' One bit per flag of register 0x334. Values combine with And, so a register value of 6
        ''' has Direction (2) and Duplex (4) set.
        ''' </summary>
        Preset = 1
        Direction = 2
        Duplex = 4
        SSIMode = 8
        PowerDown = 16
    End Enum
    Public ReadOnly Property R334_EEBitFields() As Boolean
        Get
            GetSingleRegister(&H334)
            ' All bits are folded into one flag, so any nonzero register value gives True; a
            ' failed read ("err") gives False.
            Return Val(RcvString) <> 0
        End Get
    End Property

    Public Property R237_Position_Hysteresis() As Integer
        Get
            GetSingleRegister(&H237)
            Return Registers(0)
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H237, CShort(Value))
        End Set
    End Property

    Public Property R238_SetTalker() As Integer 'Single 16 bit storage applies
        Get
            ' A single 16-bit register. The setter's CShort throws for values outside the Short
            ' range.
            GetSingleRegister(&H238)
            Return Registers(0)
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H238, CShort(Value))
        End Set
    End Property
    '-------------------------------------------------------------
    'Unit BackEnd Control Parameters
    '--------------------------------------------------------------
    Public Property R104_DevAddress() As String
        Get
            ' Writing this register does not change iDeviceAddress, so later transactions still go
            ' to the old address until the DeviceAddress property is set to match.
            GetSingleRegister(&H104)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H104, CShort(Int(Val(Value))))
        End Set
    End Property
    ''' <summary>
    ''' The four values written to 0x105 are 0 to 3, the same numbers as the OpMode members NORMAL,
    ''' CAL, ENG and RAW.
    ''' </summary>
    Public Sub R105_SetNormalMode()
        SendSingleRegister(&H105, 0)
    End Sub
    Public Sub R105_SetCalMode()
        SendSingleRegister(&H105, 1)
    End Sub
    Public Sub R105_SetDdebugMode()
        SendSingleRegister(&H105, 2)
    End Sub
    Public Sub R105_SetRAWOutMode()
        SendSingleRegister(&H105, 3)
    End Sub

    ' All Commands using FC5x have no Value
    ' And should be referred to as Coils and not Registers
    Public Sub FC51_DeviceReset()
        ' Each FC5x command writes True to a single coil whose number is the command's last digit:
        ' reset is coil 1, through save user variables as coil 7.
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
    Public Sub FC57_SaveUserVars()
        SendSingleCoil(&H7, True)
    End Sub
    '------------------------------------------------------------
    'Unit Status Control Parameters
    '------------------------------------------------------------
    Public ReadOnly Property R000_SystemStatus() As String
        Get
            GetSingleRegister(&H0)
            Return RcvString
        End Get
    End Property

    Public ReadOnly Property R400_DeviceName() As String
        Get
            ' Four registers hold 8 characters, two per register, with the high byte first and
            ' trailing NULs trimmed.
            GetTextRegister(&H400)
            Return RcvString
        End Get
    End Property

    Public ReadOnly Property R404_Version() As String
        Get
            ' "1.0.13" splits into three parts, which join to "1013" and set iVersion to 1013.
            ' "err" or any text without exactly three parts sets iVersion to 0. The caller gets
            ' the unmodified text back.
            GetTextRegister(&H404)
            Dim TestString As String = RcvString
            Dim Parts() As String = TestString.Split("."c)
            If Parts.Length = 3 Then
                TestString = Parts(0) & Parts(1) & Parts(2)
                iVersion = CInt(TestString)
            Else
                iVersion = 0
            End If
            TestString = RcvString
            'Parse and set Version as integer
            Return TestString
        End Get
    End Property

    Public Property R408_SerialNumber() As String
        Get
            ' Read as a 32-bit pair in the same high/low order as the other double registers.
            GetDoubleRegister(&H408)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            ' Text longer than 9 characters is replaced with "0". Values below 100000 are shifted
            ' up one byte, so "1234" becomes 1234 * 256 = &H4D200, sent as registers &H0004 and
            ' &HD200. Values of 100000 or more are written as 0.
            If Value.Length > 9 Then Value = "0"                'Err check
            Dim SNCh As Integer = CInt(Val(Value))              'Set temp variable TO CHECK VALUE
            If SNCh < 100000 Then                               'Adjust value if required???
                SNCh = SNCh * &H100
            Else
                SNCh = 0
            End If
            SendDoubleRegister(&H408, SNCh)                     'Set Hi Register
        End Set
    End Property

    Public Property R130_ScanStart() As String
        Get
            GetSingleRegister(&H130)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H130, CShort(Int(Val(Value))))
        End Set
    End Property

    Public Property R132_VoltOutOffset() As String
        Get
            GetSingleRegister(&H132)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H132, CShort(Int(Val(Value))))
        End Set
    End Property
    Public Property R133_VoltGainPositive() As String
        Get
            GetSingleRegister(&H133)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H133, CShort(Int(Val(Value))))
        End Set
    End Property
    Public Property R134_VoltGainNegative() As String
        Get
            GetSingleRegister(&H134)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H134, CShort(Int(Val(Value))))
        End Set
    End Property

    Public Property R135_CurrentGain() As String
        Get
            GetSingleRegister(&H135)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H135, CShort(Int(Val(Value))))
        End Set
    End Property

    ''' <summary>
    ''' Like R200_VoltMode, the getter raises MaxTurnsChanged with Registers(0), and the setter
    ''' raises it with the requested value.
    ''' </summary>
    Public Property R136_MaximumTurns() As String
        Get
            GetSingleRegister(&H136)
            RaiseEvent MaxTurnsChanged(Registers(0))
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H136, CShort(Int(Val(Value))))
            RaiseEvent MaxTurnsChanged(CInt(Int(Val(Value))))
        End Set
    End Property

    Public Property R137_Resolution() As String
        Get
            GetSingleRegister(&H137)
            RaiseEvent ResolutionChanged(Registers(0))

            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H137, CShort(Int(Val(Value))))
            ' SendSingleRegister puts the value into Registers(0) before writing, so the event
            ' normally carries the value just written. If the port is unavailable or busy, it
            ' carries an older value instead.
            RaiseEvent ResolutionChanged(Registers(0))
        End Set
    End Property

    Public Property R138_SSIBaudRate() As String
        Get
            GetSingleRegister(&H138)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H138, CShort(Int(Val(Value))))
        End Set
    End Property
    Public Enum OpMode
        ''' <summary>
        ''' Values match the 0 to 3 written by the R105_Set...Mode methods.
        ''' </summary>
        NORMAL = 0
        CAL = 1
        ENG = 2
        RAW = 3
    End Enum
    'Hi byte is Image Properties, Low byte is BAUD/Parity/Stop
    Public Function ComBaudrateFromByte(ByVal ModComByte As Integer) As Integer
        Dim Result As Integer
        ' The baud code sits in the low nibble and is capped at 4, so &H97 gives 7, which is
        ' returned as 4.
        Result = ModComByte And 15
        If Result > 4 Then Result = 4
        Return Result

    End Function
    Public Function ComParityFromByte(ByVal ModComByte As Integer) As Integer
        ' The parity code sits in bits 4 and 5, so &HA3 And &H30 = &H20, shifted right 4, gives 2.
        Return (ModComByte And 48) >> 4
    End Function
    Public Function ComStopFromByte(ByVal ModComByte As Integer) As Integer
        ' The stop-bit flag sits in bit 7, so any value of &H80 or more within the byte gives 1.
        Return (ModComByte And 128) >> 7
    End Function

    ''' <summary>
    ''' Packs the three codes and writes the result to register 0x139 straight away. Baud 3, parity
    ''' 1 and stop 1 give 3 Or 16 Or 128 = &amp;H93. The masks drop higher bits, so parity 5 packs
    ''' as 1, and bit 6 is always 0.
    ''' </summary>
    Public Function ComParsToByte(ByVal Baudrate As Integer, ByVal Parity As Integer, ByVal StopBit As Integer) As Integer
        Dim Result As Integer
        Result = ((Baudrate) And 15) Or ((Parity << 4) And 48) Or ((StopBit << 7) And &H80)
        R139_ComBaudRate = Result
        Return Result
    End Function
    Public Property R139_ComBaudRate() As Integer
        Get
            GetSingleRegister(&H139)
            Return Registers(0)
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H139, CShort(Value))
        End Set

    End Property
    Public ReadOnly Property R13A_GetAmplitude() As String
        Get
            GetSingleRegister(&H13A)
            Return RcvString
        End Get
    End Property

    Public Property R13B_CalProgress() As String
        Get
            GetSingleRegister(&H13B)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H13B, CShort(Int(Val(Value))))
        End Set
    End Property
    Public Property R13C_LED_Current() As String
        Get
            GetSingleRegister(&H13C)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H13C, CShort(Int(Val(Value))))
        End Set
    End Property
    Public Property R13D_SerialMode() As Integer
        'User must ensure that commands are in the correct order 
        Get
            GetSingleRegister(&H13D)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return Registers(0)
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H13D, CShort(Value))
        End Set
    End Property

    Public Property R13E_SSIMode() As Integer
        'User must ensure that commands are in the correct order 
        Get
            GetSingleRegister(&H13E)
            Return Registers(0)
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H13E, CShort(Value))
        End Set
    End Property
    Public Property R141_XScale() As Integer
        Get
            GetSingleRegister(&H141)
            Return Registers(0)
        End Get
        Set(ByVal value As Integer)
            SendSingleRegister(&H141, CShort(value))
        End Set
    End Property
    ' Volt and Current return values by Floating pt operation on digital 
    Public Function GetVolts(ByVal CH As Integer) As String
        ' Reads the register at the channel offset, so CH 2 reads 0x14A. The value is in
        ' hundredths, so 1200 becomes "12.00". A failed read formats whatever Registers(0) held.
        GetSingleRegister(CUShort(&H148 + CH))    '&H148 + CH = 3.3V, 5V, 12V, 24V, M12V BLOCK
        Return ((Registers(0) / 100).ToString("0.00"))
    End Function
    Public Property R110_HardwareTest() As String
        Get
            GetSingleRegister(&H110)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H110, CShort(Int(Val(Value))))
        End Set
    End Property

    'Read analog Hardware vales
    Public Function R300_ADCRead(ByVal Channel As Integer) As Double
        ' Channel is an offset from 0x300, so channel 3 reads 0x303. The register is scaled by
        ' 1/100, and the thread pauses 2 ms after every read.
        Dim ComChan As Integer = &H300 + Channel
        GetSingleRegister(CUShort(ComChan))
        System.Threading.Thread.Sleep(2)
        Return CDbl(Registers(0) / 100)

    End Function

    'Read analog Hardware vales
    Public ReadOnly Property R330_DACRead(ByVal Channel As String) As String
        Get
            ' Channel is text converted with CDbl, so "2" addresses 0x332. Text that is not a
            ' number throws InvalidCastException before any transaction.
            Dim ComChan As Integer = &H330 + CDbl(Channel)
            GetSingleRegister(CUShort(ComChan))
            System.Threading.Thread.Sleep(2)
            Return RcvString
        End Get
    End Property

    Public WriteOnly Property R330_DACWrite(ByVal Channel As String) As String
        Set(ByVal value As String)
            ' Uses the same channel arithmetic as R330_DACRead. The value text must convert to a
            ' Short, otherwise CShort throws before anything is sent.
            Dim ComChan As Integer = &H330 + CDbl(Channel)
            Dim ValueSet As Short = CShort(value)
            SendSingleRegister(CUShort(ComChan), ValueSet)
            System.Threading.Thread.Sleep(1)

        End Set
    End Property

    '=========================================================================
    ' CCD Raw Data (PIXEL CONTROL REGISTERS PROTECTED BUT GET OKAY
    ' CCD_Data starts with Peaks at index 0-11 
    ' CCD_Count = CCD_Data(250) as short  Y axis (bigger the bit higher the pixel
    ' CCD holds the x axis (file bit count )
    '==========================================================================

    Public Sub R800_GetRawCCD_Data()
        ' Calls the R800_Raw_CCD_Data getter for its side effects: it fills the Act_ fields,
        ' Position, Angle and CCD_Data, and raises ReadingReady. The returned text is discarded.
        Dim RetVar As String = R800_Raw_CCD_Data
    End Sub
    ''' <summary>
    ''' Waits for any guarded transaction to finish and returns "NoData" if the link is still busy.
    ''' Otherwise it reads the 35-register header at 0x800 and two 125-register pixel blocks. None
    ''' of these block reads goes through ComAnalysis, so RcvString and Timeout are left unchanged.
    ''' </summary>
    Public ReadOnly Property R800_Raw_CCD_Data() As String
        Get
            If ComIsBusy() Then
                ComActive = False
                Return ("NoData")
            End If
            GetMultiRegister(&H800, 35)             'First group of 250 frame bytes
            ' Header layout: registers 0 to 11 are peak positions, 12 to 23 are bit locations, and
            ' 24 to 34 are the single values copied below.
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
            ' Rescales the raw position from a 9300 range to &H2000 (8192) counts: a raw 4650
            ' gives 4096, and Angle is then 360 * 4096 / 8192 = 180 degrees.
            Position = CInt(Act_Position * &H2000 / 9300)
            AmplitudeLevel = Act_Video_PeakY
            Angle = CDbl((360 * Position) / &H2000)

            'Reading the data from the sensor does not throw away the Peak values
            Array.Clear(CCD_Data, 0, 250)
            ' CCD_Raw_Data returns the CCD_Data array itself, so this copy fills CCD_Data indices
            ' 0 to 124. The next block fills 125 to 249, and index 250 stays 0 from the Clear
            ' above.
            GetMultiRegister(&H823, 125)             'Second group of 250 frame bytes
            'CCD_Data holds all raw data from CCD
            'Edge_Data holds only raw data at Edges
            'Peaks_Data holds only qualified data 
            Array.ConstrainedCopy(Registers, 0, CCD_Raw_Data, 0, 125)
            'CCD_Raw_Data represents the raw video as read form the CCD
            GetMultiRegister(&H8A0, 125)             'Second group of 250 frame bytes
            Array.ConstrainedCopy(Registers, 0, CCD_Raw_Data, 125, 125)
            ' THIS TRIGGERS THE FORM TO MAKE CALCULATIONS AND SHOW PLOT
            ComActive = False
            ' Raised after ComActive is cleared, so handlers can start new transactions without
            ' waiting for ComIsBusy.
            RaiseEvent ReadingReady()
            Return "Ok"

        End Get

    End Property
    Public ReadOnly Property R140_SW1Test() As String
        Get
            GetSingleRegister(&H140)
            Return RcvString
        End Get
    End Property

    Public Property R13F_Auxport() As String
        Get
            GetSingleRegister(&H13F)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H13F, CShort(Value))
        End Set
    End Property
    ''' <summary>
    ''' The getter only clears the first 250 elements of CCD_Data and returns "". The setter stores
    ''' Val of the text as CCD_Count, so non-numeric text gives 0.
    ''' </summary>
    Public Property P33_Edge_Data() As String
        Get
            Array.Clear(CCD_Data, 0, 250)
            Return ("")  'Needed to run Find Edge Data routine as platform
        End Get
        Set(ByVal Value As String)
            CCD_Count = CInt(Val(Value))
        End Set
    End Property
    ''' <summary>
    ''' Returns the CCD_Data array itself rather than a copy, so writes through this reference
    ''' change CCD_Data.
    ''' </summary>
    Public ReadOnly Property CCD_Raw_Data() As Short()
        Get
            Return (CCD_Data)
        End Get
    End Property

    Public Property R105_OperatingMode() As String
        'Should be phased out to better avoid RO registers
        Get
            GetSingleRegister(&H105)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            ' CShort on the text throws for non-numeric input, unlike the setters that go through
            ' Val, where such text becomes 0.
            SendSingleRegister(&H105, CShort(Value))

        End Set
    End Property

    Public Property R339_Optical_Pulsewidth() As String
        Get
            GetSingleRegister(&H339)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H339, CShort(Value))
        End Set
    End Property
    Public Property R33A_Oscilator_Tune() As String
        Get
            GetSingleRegister(&H33A)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendSingleRegister(&H33A, CShort(Value))
        End Set
    End Property

    'USER Registers 
    Public Property R380_USER0() As String
        Get
            GetDoubleRegister(&H380)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            ' CInt on the text rounds to even ("2.5" becomes 2) and throws for text that is not a
            ' number. The value is then split into a high/low register pair.
            SendDoubleRegister(&H380, CInt(Value))
        End Set
    End Property

    Public Property R384_USER1() As String
        Get
            GetDoubleRegister(&H384)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendDoubleRegister(&H384, CInt(Value))
        End Set
    End Property

    Public Property R388_USER2() As String
        Get
            GetDoubleRegister(&H388)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendDoubleRegister(&H388, CInt(Value))
        End Set
    End Property

    Public Property R38C_USER3() As String
        Get
            GetDoubleRegister(&H38C)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            SendDoubleRegister(&H38C, CInt(Value))
        End Set
    End Property
    ''' <summary>
    ''' Only loads the 35 header registers into Registers and returns "done" without parsing them.
    ''' The outcome reaches callers only through the AckNack event.
    ''' </summary>
    Public ReadOnly Property P80_Trace_Header() As String
        Get
            GetMultiRegister(&H800, 35)         'Get Data from MoBs
            Return "done"

        End Get

    End Property

    '===========================================
    ' Test Register Space (to figure out what this is)
    '===========================================
    Public Property R999_BadStuff(ByVal Bad As Integer) As String
        Get
            ' The selector picks the action: 0 reads register 0x999, 1 reads a double at address
            ' 0, and 2 writes coil &H1009. Any other value sends nothing and returns the previous
            ' RcvString. For case 2, RcvString changes only on failure, to "err".
            Select Case Bad
                Case 0
                    GetSingleRegister(&H999)
                Case 1
                    GetDoubleRegister(&H0)
                Case 2
                    SendSingleCoil(&H1009, True)
            End Select
            Return RcvString
        End Get
        Set(ByVal value As String)
            SendSingleRegister(&H999, CShort(value))
        End Set
    End Property


    '===========================
    ' ADMIN Methods to follow
    '===========================
    Public Function GetAnySingle(ByVal address As Short, ByVal Register As Short) As Integer

        ' Points the next transaction at the given address and then restores the previous one.
        ' CByte throws for addresses outside 0 to 255. The return value is Registers(0) whether or
        ' not the read succeeded.
        Dim TmpDeviceAddress As Short = iDeviceAddress
        iDeviceAddress = CByte(address)
        GetSingleRegister(CUShort(Register))
        GetAnySingle = Registers(0)
        iDeviceAddress = CByte(TmpDeviceAddress)

    End Function
    Public Function GetAngle() As Single

        Dim TmpDeviceAddress As Short = iDeviceAddress
        ' Reads the pair at 0x100 from address &H80 and returns those four bytes as a Single.
        ' RegConv is updated only when the read succeeds, so a failed or skipped read returns the
        ' previous overlay contents.
        iDeviceAddress = &H80
        GetDoubleRegister(&H100)
        GetAngle = RegConv.SglNumber
        iDeviceAddress = CByte(TmpDeviceAddress)

    End Function

    '===========================================================
    ' IO ROUTINES WITH EVENT RECALL
    '===========================================================
    Private Sub AccessError(ByVal ex As Exception)
        ' Disconnected is raised on any exception. IsConnected is cleared only when no control
        ' exists.
        ' The call that threw never set Result, so it is set to a failure here.
        Result = Result.ISCLOSED
        If WSMBS1 Is Nothing Then
            iIsConnected = False
        End If
        RaiseEvent Disconnected()

    End Sub
    Private Sub ReportRegisterWrite(ByVal Register As Integer)
        ' The register address is passed through unchanged. The event fires only while EventReport
        ' is True.
        Dim RegCmd As Integer = CInt(Register)
        If DoEventReport = True Then
            RaiseEvent ParameterChanged(RegCmd)
        End If
    End Sub
    ' ==========================================================
    ' LOW level ROUTINES THAT ACCESS LOW LEVEL COMMAND PORTS
    ' FUNCTION CODES INCLUDE THE FOLLOWING
    ' RO_CoilStatus !FC1  (NA)            | WO_ForceSingCoil !FC5  (Range 16, SC)
    ' RO_InputStatus !FC2  (NA)           |
    ' RO_HoldingReg !FC3 (Range EEPROM)  | WO_PresetSingleReg !FC6 (Range EEPROM)
    ' RO_InputReg !FC4 (Range EEPROM)    | WO_PreSetMultiReg !FC16 (Range EEPROM)
    ' ==========================================================
    Private Function PortAvailable() As Boolean
        ' Reading PortName throws a NullReferenceException when no control has been created, which
        ' makes this return False before Initport. As a side effect it copies the control's port
        ' name into ComPortName.
        Dim RetVal As Boolean = True
        Try
            ComPortName = WSMBS1.PortName
        Catch ex As Exception
            RetVal = False
        End Try
        Return RetVal


    End Function
    ''' <summary>
    ''' ComActive is the only guard against overlapping transactions. This polls every 5 ms, up to
    ''' 100 times (about 500 ms). It reports busy when the flag is still set after that.
    ''' </summary>
    Private Function ComIsBusy() As Boolean
        Dim Cntr As Integer = 0
        While ComActive And Cntr < 100
            Threading.Thread.Sleep(5)
            Cntr += 1
        End While
        If ComActive Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reads 4 registers and unpacks each one into two bytes, high byte first, so a register of
    ''' &amp;H4D52 contributes "M" then "R". Trailing NUL characters are trimmed, so a short name
    ''' padded with zeros comes back without padding.
    ''' </summary>
    Private Sub GetTextRegister(ByVal RegAddress As UShort)
        If Not PortAvailable() Then Exit Sub

        Dim buff(7) As Byte
        Dim Ch(7) As Char
        If ComIsBusy() Then Exit Sub            'Exit if Previous COM is not processed
        ComActive = True                        'Exit if Previous COM is not processed
        Try
            ' The ComActive flag raised above is lowered only in ComAnalysis, which runs after the
            ' Try whether the read succeeded, failed or threw.
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 4, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try

        If Result = WSMBS.Result.SUCCESS Then       'If Result is OK then display the 
            Dim cntr As Integer
            For cntr = 0 To 3
                buff(cntr * 2) = CByte(Registers(cntr) \ &H100)
                buff(cntr * 2 + 1) = CByte(Registers(cntr) Mod &H100)
            Next
            RegisterValue = ""
            For cntr = 0 To 7
                RegisterValue &= CChar(Convert.ToChar(buff(cntr)))
            Next
            RcvString = RegisterValue.TrimEnd(CChar(vbNullChar)) ' Note char 0 = Null terminator
        Else
        End If
        ComAnalysis(Result)
    End Sub
    ''' <summary>
    ''' Reads two registers and joins them through RegConv with the first register as the high word,
    ''' so &amp;H0001 and &amp;H86A0 give 100000. On success RegValue and RcvString hold that
    ''' number, and on failure ComAnalysis sets RcvString to "err".
    ''' </summary>
    Private Sub GetDoubleRegister(ByVal RegAddress As UShort)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub            'Exit if Previous COM is not processed
        ComActive = True
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 2, Registers)

        Catch ex As Exception
            AccessError(ex)
        End Try

        If Result = WSMBS.Result.SUCCESS Then       'If Result is OK then display the 

            RegConv.R0 = Registers(0)
            RegConv.R1 = Registers(1)
            RegValue = RegConv.Count
            RcvString = RegValue.ToString
        Else

        End If
        ComAnalysis(Result)

    End Sub
    ''' <summary>
    ''' On success RegValue holds the signed 16-bit value and RcvString holds its decimal text, so
    ''' &amp;HFFFF reads as "-1". On failure RcvString becomes "err".
    ''' </summary>
    Private Sub GetSingleRegister(ByVal RegAddress As UShort)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub            'Exit if Previous COM is not processed
        ComActive = True                        'Exit if Previous COM is not processed
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 1, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try
        If Result = WSMBS.Result.SUCCESS Then
            RegValue = Convert.ToInt32(Registers(0))
            RcvString = RegValue.ToString
        Else

        End If
        ComAnalysis(Result)
    End Sub
    ''' <summary>
    ''' Puts the value into Registers(0) and sends it with WriteMultipleRegisters and a count of 1.
    ''' ParameterChanged is reported once the write call returns, whatever its Result, and is
    ''' skipped only when the call throws.
    ''' </summary>
    Public Sub SendSingleRegister(ByVal RegAddress As UShort, ByVal value As Short)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub            'Exit if Previous COM is not processed
        ComActive = True                        'Exit if Previous COM is not processed
        Registers(0) = value
        Try
            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, 1, Registers)
            ReportRegisterWrite(RegAddress)
        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)
    End Sub

    Private Sub SendDoubleRegister(ByVal RegAddress As UShort, ByVal value As Integer)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub            'Exit if Previous COM is not processed
        ComActive = True                        'Exit if Previous COM is not processed

        ' Splits the Integer through RegConv into high word R0 and low word R1, so 70000 =
        ' &H00011170 is sent as registers 1 and &H1170.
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

    ' Control register at 1024 - 1100 for 16 registers
    ' For use by LIB - programs
    '-----------------------------------------------------
    Private Sub SendSingleCoil(ByVal RegAddress As UShort, ByVal CoilState As Boolean)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub            'Exit if Previous COM is not processed
        ComActive = True                        'Exit if Previous COM is not processed
        Try
            Result = WSMBS1.WriteSingleCoil(DeviceAddress, RegAddress, CoilState)
        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)
    End Sub
    '  Read command register at 1024 - 1100 for 16 commands
    Private Sub GetSingleCoil(ByVal RegAddress As UShort)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub            'Exit if Previous COM is not processed
        ComActive = True                        'Exit if Previous COM is not processed
        Try
            Result = WSMBS1.ReadCoils(DeviceAddress, RegAddress, 1, CoilState)
        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)
    End Sub
    '-------------------------------------------------------------------------------------------------
    Private Sub GetMultiRegister(ByVal RegAddress As UShort, ByVal NumberRegisters As UShort)
        If Not PortAvailable() Then Exit Sub
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, NumberRegisters, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try
        RaiseEvent AckNack(WSMBS1.GetLastErrorString(), CInt(Val(Result)))
    End Sub

    'Commands for multi input Register reads for Startup

    Public Sub ReadAll(ByVal Commands As ObservableCollection(Of clsCommands), ByVal intFirmware As Integer)
        ' Entries whose Version exceeds intFirmware are skipped: with firmware 1000, the USER
        ' registers (&H3F5 = 1013) and R33A_Oscillator (&H51E = 1310) are not read. Write-only
        ' entries are never read. Register counts other than 1 or 2 are read only for 0x400 and
        ' 0x404, so R040_Errors, which has 24 registers, is left at its default value. A failed
        ' read stores "err" in the entry.
        Threading.Thread.Sleep(20)
        Dim obj As clsCommands
        For Each obj In Commands

            If obj.Version <= intFirmware Then
                ' The name and version entries have a RegCount of 4, so they need the text path
                ' rather than the count-based branch below.
                If obj.Regs = &H400 And (obj.Access <> clsCommands.Mode.WrtOnly) Then
                    GetTextRegister(CType(obj.Regs, UInt16))
                    obj.Value = RcvString
                ElseIf obj.Regs = &H404 And (obj.Access <> clsCommands.Mode.WrtOnly) Then
                    GetTextRegister(CType(obj.Regs, UInt16))
                    obj.Value = RcvString
                ElseIf (obj.Access <> clsCommands.Mode.WrtOnly) Then
                    If obj.RegCount = 1 Then
                        GetSingleRegister(CType(obj.Regs, UInt16))
                        obj.Value = RcvString
                    ElseIf obj.RegCount = 2 Then
                        GetDoubleRegister(CType(obj.Regs, UInt16))
                        obj.Value = RcvString
                    End If
                End If
            End If
            Threading.Thread.Sleep(5)
        Next obj
    End Sub
    Public Sub WriteCmd(ByVal Cmd As clsCommands)
        ' The function commands (FC5x) set their coil; the other entries are registers.
        If Cmd.Cmd.StartsWith("FC5") Then
            ' Register is the "&H..." text form, which VB's conversions parse as hex, so the FC52
            ' entry "&H002" writes coil 2.
            SendSingleCoil(CUShort(Cmd.Register), True)
        ElseIf Cmd.Access = clsCommands.Mode.ReadWrite Or Cmd.Access = clsCommands.Mode.WrtOnly Then
            ' Only ReadWrite and WrtOnly entries below 0x400 are written, so the identity block is
            ' never written from here. Value is converted with CShort or CInt, which throws for
            ' the default "?" or any other non-numeric text.
            If Cmd.Register < &H400 Then
                If Cmd.RegCount = 1 Then
                    SendSingleRegister(CShort(Cmd.Register), CShort(Cmd.Value))

                ElseIf Cmd.RegCount = 2 Then
                    SendDoubleRegister(CShort(Cmd.Register), CInt(Cmd.Value))
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The parameter shadows the Result field, but callers always pass that field. On failure
    ''' RcvString becomes "err" and Timeout becomes True. ComActive is cleared last, after the
    ''' events have been raised.
    ''' </summary>
    Private Sub ComAnalysis(ByVal Result As Result)
        If Result <> WSMBS.Result.SUCCESS Then
            RcvString = "err"
            Timeout = True
        End If
        RaiseEvent AckNack(WSMBS1.GetLastErrorString(), CInt(Val(Result)))
        RaiseEvent SendString(TXString)
        RaiseEvent ReceiveString(RXString)

        ComActive = False                       'Exit if Previous COM is not processed
    End Sub
    ''' <summary>
    ''' Formats all 13 bytes of the buffer, not just the BuffSize bytes filled, so the text always
    ''' has 13 two-digit hex entries, each followed by a space, such as "EB 03 ".
    ''' </summary>
    Private Function TXString() As String
        Dim Buffer(12) As Byte
        Dim BuffSize As Integer
        Dim cntr As Integer
        TXString = ""
        BuffSize = WSMBS1.GetTxBuffer(Buffer)
        For cntr = 0 To Buffer.Length - 1
            TXString = TXString & Hex(Buffer(cntr)).PadLeft(2, "0"c) & " "
        Next
    End Function
    Private Function RXString() As String
        ' Same formatting as TXString, but with a 15-byte buffer, so the text always has 15
        ' entries.
        Dim Buffer(14) As Byte
        Dim BuffSize As Integer
        Dim cntr As Integer
        RXString = ""
        BuffSize = WSMBS1.GetRxBuffer(Buffer)
        For cntr = 0 To Buffer.Length - 1
            RXString = RXString & Hex(Buffer(cntr)).PadLeft(2, "0"c) & " "
        Next
    End Function

    ' COMMAND REGISTERS
    Enum MoBs
        'Register reads and writes
        R000_Status = &H0
        ''' <summary>
        ''' BuildList stores each member's ToString as an entry's Cmd, and WriteCmd recognizes
        ''' function commands by the "FC5" prefix of that text, so renaming a member changes how it
        ''' is handled.
        ''' </summary>
        R001_Position = &H1
        R003_Angle = &H3
        R005_PosLast = &H5
        R040_Errors = &H40

        'Function Commands
        FC51_DeviceReset = &H1001
        FC52_SaveEEPROM = &H1002
        FC53_RestoreFromEEPROM = &H1003
        FC54_RestoreFactory = &H1004
        FC55_ClearStatus = &H1005
        FC56_ClearErrCount = &H1006
        FC57_SaveUserVars = &H1007
        FC59_UnknownFunction = &H1009

        'Position group
        R100_SetNewPos = &H100
        R110_HardwareTest = &H110
        R102_GetPosOfs = &H102
        R104_DevAddr = &H104
        R105_OperatingMode = &H105
        R130_ScanStart = &H130
        R132_VoltageOffset = &H132
        R133_VoltGainPos = &H133
        R134_VoltGainNeg = &H134
        R135_CurrentGain = &H135
        R136_MaxTurns = &H136
        R137_Resolution = &H137
        R138_SSIBaudRate = &H138
        R139_ComSetup = &H139
        R13A_Amplitude = &H13A
        R13B_CalProgress = &H13B
        R13C_LED_Current = &H13C
        R13D_SerialMode = &H13D
        R13E_SSIMode = &H13E
        R13F_Port_Test = &H13F
        R140_SW_Test = &H140
        R141_XScale = &H141

        'Voltage Mode
        R148_3p3V = &H148
        R149_5V = &H149
        R14A_12V = &H14A
        R14B_24V = &H14B
        R14C_M12V = &H14C

        'Voltage Control
        R200_VoltageMode = &H200
        R201_VoltageScale = &H201

        'Current Control
        R204_CurrentMode = &H204
        R205_CurrentScale = &H205

        'Preset Control
        R208_ResetMode = &H208
        R209_PresetValue = &H209

        'Operational Control
        R20B_TurnDirection = &H20B
        R20C_PowerUpMode = &H20C

        'Set Point
        R230_SetPoint1ON = &H230
        R232_SetPoint1OFF = &H232
        R234_SetPoint2ON = &H234
        R236_SetPoint2OFF = &H236

        'Restore Range
        R237_RestoreRange = &H237
        R238_SetTalker = &H238

        R300_ADC_VREF = &H300
        R301_ADC_V5 = &H301
        R302_ADC_V12 = &H302
        R303_ADC_V24 = &H303
        R304_ADCREAD5 = &H304
        R305_ADCREAD6 = &H305
        R306_ADCREAD8 = &H306
        R307_ADCREAD9 = &H307

        'Ver 11 Additions--------------------------
        R330_DAC1CHAN1 = &H330
        R331_DAC1CHAN2 = &H331
        R332_DAC1CHAN3 = &H332
        R333_DAC1CHAN4 = &H333
        R334_BitField = &H334
        R339_OpticalPulse = &H339
        R33A_Oscillator = &H33A

        'USER Defined Registers
        R380_USER0 = &H380
        R384_USER1 = &H384
        R388_USER2 = &H388
        R38C_USER3 = &H38C

        'Manufacturing
        R999_BadReg = &H999
        'Device Identity
        R400_DeviceName = &H400
        R404_Version = &H404
        R408_SerialNumber = &H408

        'Pixel Data
        R800_GetPixHeader = &H800
        R823_GetPixel1 = &H823
        R8A0_GetPixel2 = &H8A0


    End Enum

    'Selection Flags
    Public Class clsCommands
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' ReadAll reads every mode except WrtOnly. WriteCmd writes only ReadWrite and WrtOnly
        ''' entries. Special entries are never written and are read only when their RegCount is 1 or
        ''' 2.
        ''' </summary>
        Enum Mode
            ReadWrite
            RdOnly
            WrtOnly
            Special
        End Enum

        'Some properties are New. RegCount, (has been added) is essential to write routine SEE comment
        Private iCmd As String
        Private iRegister As Integer
        ''' <summary>
        ''' Selects the transfer path: 1 for a single register, 2 for a high/low pair, and 4 for the
        ''' text blocks at 0x400 and 0x404.
        ''' </summary>
        Private iRegCount As Integer
        Private iMode As clsCommands.Mode
        Private iUser As Boolean
        Private iTag As Object
        ''' <summary>
        ''' Lowest firmware number at which the command applies, on the same scale as the iVersion
        ''' parsed from R404_Version, so &amp;H3E8 is 1000.
        ''' </summary>
        Private iVersion As Integer
        ''' <summary>
        ''' "?" marks an entry that has never been read. ReadAll overwrites it, with "err" when a
        ''' read fails.
        ''' </summary>
        Friend iValue As String = "?"

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Public ReadOnly Property Cmd() As String
            Get
                Return iCmd
            End Get
        End Property
        Friend ReadOnly Property Regs() As Integer
            Get
                Return iRegister
            End Get
        End Property
        Public ReadOnly Property Register() As String
            Get
                ' Pads the hex text to three digits, so 0x40 shows as "&H040", 1 as "&H001" and
                ' 0x408 as "&H408".
                Return "&H" & (Hex(iRegister)).PadLeft(3, "0"c)
            End Get
        End Property

        Public ReadOnly Property RegCount() As Integer
            Get
                Return iRegCount
            End Get
        End Property
        Public ReadOnly Property Access() As clsCommands.Mode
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
            Get
                Return iValue
            End Get
            Set(ByVal Value As String)
                iValue = Value
                Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
            End Set
        End Property
        Public Overrides Function ToString() As String
            ' Returns the stored value text, so list controls that show items by ToString show the
            ' value rather than the command name.
            Return iValue
        End Function
        Public Property Version() As Integer
            Get
                Return iVersion
            End Get
            Set(ByVal value As Integer)
                iVersion = value
                Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Version"))
            End Set
        End Property
        Public Property Tag() As Object
            Get
                Return iTag
            End Get
            Set(ByVal Value As Object)
                iTag = Value
                Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("SetTag"))
            End Set
        End Property

        Public Sub OnPropertyChanged(ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        ''' <summary>
        ''' Compares the "&amp;H..." text with the number after conversion, so FindItem(&amp;H104)
        ''' matches "&amp;H104". The first match wins: register 1 belongs to both R001_Position and
        ''' FC51_DeviceReset, and FindItem(1) returns R001_Position because it was added first. It
        ''' returns Nothing when no entry matches.
        ''' </summary>
        Public Shared Function FindItem(ByVal Register As Integer, ByRef lstCommands As ObservableCollection(Of clsCommands)) As clsCommands

            For Each found As clsCommands In lstCommands
                If found.Register = Register Then
                    Return found
                End If
            Next
            Return Nothing
        End Function

        Public Shared Function BuildList() As ObservableCollection(Of clsCommands)
            Dim Comm As New ObservableCollection(Of clsCommands)
            ' Entries are filled through their private fields, which the nested Shared function
            ' can reach, so Cmd, Register, RegCount, Access and User stay read-only for everyone
            ' else.
            Dim entry As New clsCommands

            entry.iRegister = &H0
            entry.iCmd = MoBs.R000_Status.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            ' Only this first entry sets Tag, and it does so through the property, which raises
            ' PropertyChanged before any handler can be attached.
            entry.Tag = ""
            Comm.Add(entry)
            entry = New clsCommands
            entry.iRegister = &H1
            entry.iCmd = MoBs.R001_Position.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H3
            entry.iCmd = MoBs.R003_Angle.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H5
            entry.iCmd = MoBs.R005_PosLast.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H40
            entry.iCmd = MoBs.R040_Errors.ToString
            entry.iMode = clsCommands.Mode.Special
            entry.iUser = True
            entry.iRegCount = 24
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H1
            entry.iCmd = MoBs.FC51_DeviceReset.ToString
            entry.iMode = clsCommands.Mode.WrtOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H2
            entry.iCmd = MoBs.FC52_SaveEEPROM.ToString
            entry.iMode = clsCommands.Mode.WrtOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H3
            entry.iCmd = MoBs.FC53_RestoreFromEEPROM.ToString
            entry.iMode = clsCommands.Mode.WrtOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H4
            entry.iCmd = MoBs.FC54_RestoreFactory.ToString
            entry.iMode = clsCommands.Mode.WrtOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H5
            entry.iCmd = MoBs.FC55_ClearStatus.ToString
            entry.iMode = clsCommands.Mode.WrtOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H6
            entry.iCmd = MoBs.FC56_ClearErrCount.ToString
            entry.iMode = clsCommands.Mode.WrtOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H7
            entry.iCmd = MoBs.FC57_SaveUserVars.ToString
            entry.iMode = clsCommands.Mode.WrtOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3F5       'takes affect with 1013
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H400
            entry.iCmd = MoBs.R400_DeviceName.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 4
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H404
            entry.iCmd = MoBs.R404_Version.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 4
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H408
            entry.iCmd = MoBs.R408_SerialNumber.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H100
            entry.iCmd = MoBs.R100_SetNewPos.ToString
            entry.iMode = clsCommands.Mode.WrtOnly
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H102
            entry.iCmd = MoBs.R102_GetPosOfs.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H104
            entry.iCmd = MoBs.R104_DevAddr.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H105
            entry.iCmd = MoBs.R105_OperatingMode.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H130
            entry.iCmd = MoBs.R130_ScanStart.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H132
            entry.iCmd = MoBs.R132_VoltageOffset.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H133
            entry.iCmd = MoBs.R133_VoltGainPos.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H134
            entry.iCmd = MoBs.R134_VoltGainNeg.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H135
            entry.iCmd = MoBs.R135_CurrentGain.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H136
            entry.iCmd = MoBs.R136_MaxTurns.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H137
            entry.iCmd = MoBs.R137_Resolution.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H138
            entry.iCmd = MoBs.R138_SSIBaudRate.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H139
            entry.iCmd = MoBs.R139_ComSetup.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H13A
            entry.iCmd = MoBs.R13A_Amplitude.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H13B
            entry.iCmd = MoBs.R13B_CalProgress.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H13C
            entry.iCmd = MoBs.R13C_LED_Current.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H13D
            entry.iCmd = MoBs.R13D_SerialMode.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H13E
            entry.iCmd = MoBs.R13E_SSIMode.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H13F
            entry.iCmd = MoBs.R13F_Port_Test.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H140
            entry.iCmd = MoBs.R140_SW_Test.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H141
            entry.iCmd = MoBs.R141_XScale.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H200
            entry.iCmd = MoBs.R200_VoltageMode.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H201
            entry.iCmd = MoBs.R201_VoltageScale.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H204
            entry.iCmd = MoBs.R204_CurrentMode.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H205
            entry.iCmd = MoBs.R205_CurrentScale.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H208
            entry.iCmd = MoBs.R208_ResetMode.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H209
            entry.iCmd = MoBs.R209_PresetValue.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H20B
            entry.iCmd = MoBs.R20B_TurnDirection.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H20C
            entry.iCmd = MoBs.R20C_PowerUpMode.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H230
            entry.iCmd = MoBs.R230_SetPoint1ON.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H232
            entry.iCmd = MoBs.R232_SetPoint1OFF.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H237
            entry.iCmd = MoBs.R237_RestoreRange.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H300
            entry.iCmd = MoBs.R300_ADC_VREF.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H301
            entry.iCmd = MoBs.R301_ADC_V5.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H302
            entry.iCmd = MoBs.R302_ADC_V12.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H303
            entry.iCmd = MoBs.R303_ADC_V24.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H330
            entry.iCmd = MoBs.R330_DAC1CHAN1.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H331
            entry.iCmd = MoBs.R331_DAC1CHAN2.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H332
            entry.iCmd = MoBs.R332_DAC1CHAN3.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H333
            entry.iCmd = MoBs.R333_DAC1CHAN4.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H334
            entry.iCmd = MoBs.R334_BitField.ToString
            entry.iMode = clsCommands.Mode.RdOnly
            entry.iUser = True
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H339
            entry.iCmd = MoBs.R339_OpticalPulse.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            entry.iVersion = &H3E8
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H33A
            entry.iCmd = MoBs.R33A_Oscillator.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = False
            entry.iRegCount = 1
            ' Requires firmware 1310 or later, so ReadAll with a lower firmware number skips this
            ' register.
            entry.iVersion = &H51E
            Comm.Add(entry)

            entry = New clsCommands
            entry.iRegister = &H380
            entry.iCmd = MoBs.R380_USER0.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3F5
            Comm.Add(entry)
            entry = New clsCommands
            entry.iRegister = &H384
            entry.iCmd = MoBs.R384_USER1.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3F5
            Comm.Add(entry)
            entry = New clsCommands
            entry.iRegister = &H388
            entry.iCmd = MoBs.R388_USER2.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3F5
            Comm.Add(entry)
            entry = New clsCommands
            entry.iRegister = &H38C
            entry.iCmd = MoBs.R38C_USER3.ToString
            entry.iMode = clsCommands.Mode.ReadWrite
            entry.iUser = True
            entry.iRegCount = 2
            entry.iVersion = &H3F5
            Comm.Add(entry)
            Return Comm
        End Function
    End Class

    ''' <summary>
    ''' One error category: a fixed number and description, plus a count that StatusRefreshList
    ''' updates.
    ''' </summary>
    Public Class clsStatus
        Private iNumber As Short
        Private sDescription As String
        Private iCount As Short
        Private iSeverity As Short
        Private iActive As Boolean
        Private iHasCount As Boolean

        ''' <summary>
        ''' The number and severity are stored as Short, and every number built in InitializeStatus
        ''' (&amp;H101 to &amp;H406) fits.
        ''' </summary>
        Public Sub New(ByVal ENumber As Integer, ByVal EDescription As String, ByVal ESeverity As Integer)
            iNumber = CShort(ENumber)
            sDescription = EDescription
            iSeverity = CShort(ESeverity)
            iCount = 0
        End Sub

        Public ReadOnly Property Number() As Short
            Get
                Return iNumber
            End Get
        End Property
        Public ReadOnly Property Description() As String
            Get
                Return sDescription
            End Get
        End Property
        Public ReadOnly Property Severity() As Short
            Get
                Return iSeverity
            End Get
        End Property
        ''' <summary>
        ''' The top bit of the raw counter marks the error as active. &amp;H8003 arrives as the
        ''' Short -32765, which leaves a count of 3 with IsActive and HasCount both True. A raw 0
        ''' clears both flags.
        ''' </summary>
        Public Property ErrorCount() As Short
            Get
                Return iCount
            End Get
            Set(ByVal value As Short)
                iCount = value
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
    End Class
End Class
