Imports WSMBS
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices


Public Class clsMR306ModBusCommands

    Private WithEvents WSMBS1 As WSMBSControl
    Private iComPortName As String
    Private iBaudrate As Integer = 57600
    Private Const CRLF As String = Chr(13) & Chr(10)
    Private ReturndDeviceAddress As Byte
    Private Result As Result
    Private Status As Short
    Private LastStatus As Short = 0
    Private AmplitudeLevel As Short

    Private iDeviceAddress As Byte = 235
    Private VersionLevel As Double            ' Major Version (in fraction of 100)
    Private DoEventReport As Boolean
    Private RcvString As String
    Private TimeExpired As String = "Nothing!"
    Private TrimChars() As Char = {Chr(13), Chr(10), "<"c, ">"c, " "c}
    Public OnTimeout As Boolean
    Public ok As Boolean
    Public ReportErrors As Boolean = True
    Private iIsConnected As Boolean
    Private iComPortOpen As Boolean
    Public Timeout As Boolean = False
    Public ComActive As Boolean = False
    '
    ' ================================
    ' Data allocation
    ' ================================
    Public Sens_Level As Integer
    Public Report_Level As Integer
    Public Temperature As Integer
    Public CCD_Count As Integer = 250
    ''' <summary>
    ''' Upper bound 250, so 251 elements, one more than CCD_Count.
    ''' </summary>
    Public CCD_Data(250) As Short

    ' ==============================
    '  Properties
    ' ==============================

    Public ReadOnly Property IsConnected As Boolean
        Get
            Return Me.iIsConnected
        End Get
    End Property

    Public ReadOnly Property ComPortOpen As Boolean
        Get
            Return Me.iComPortOpen
        End Get
    End Property


    ''' <summary>
    ''' Bit masks for register &amp;H334. Bits combine with Or, e.g. Direction Or SSIMode is 10.
    ''' </summary>
    Private Enum Reg334Mask
        Preset = 1
        Direction = 2
        Duplex = 4
        SSIMode = 8
        PowerDown = 16
    End Enum

    Public Enum OpMode
        NORMAL = 0
        CAL = 1
        ENG = 2
        RAW = 3
    End Enum

    '
    ' ==================================
    ' Device Settings
    ' ==================================
    Public Act_BitCode, Act_Coarse As Short
    Public Act_Position As Short
    Public Act_Pixel_Offset As Short
    Public Act_Video_PeakY, Act_Video_PeakX As Short
    Public Act_Cal_Task As Short
    Public Act_Turns As Short
    Public Act_Baseline, Act_SmoothFact As Short
    Public Act_Sensor_Status As Short
    Public Edge_Data(250) As Integer
    Public Peaks_Data(250) As Integer
    Public Act_PeakPos(11) As Short
    Public Act_BitLocation(11) As Short
    ' ------------------------------------------
    Dim lstStatus As New List(Of clsStatus)
    ''' <summary>
    ''' Built once in the constructor. ListCommands hands out this same collection, so ReadAll on it
    ''' updates the Values that bound views show through PropertyChanged.
    ''' </summary>
    Private WithEvents lstCommands As ObservableCollection(Of clsCommands)

    Dim RegConv As strucPacket
    Dim RegisterValue As String
    ''' <summary>
    ''' Shared transfer buffer of 126 words (upper bound 125), enough for the Modbus limit of 125
    ''' registers per read. Every transfer overwrites it from index 0, so a value must be taken from
    ''' it before the next bus call.
    ''' </summary>
    Dim Registers(125) As Short
    Dim RegValue As Integer
    Dim CoilState(7) As Boolean
    '
    ' =======================================
    ' Events
    ' =======================================
    Public Event Disconnected()
    Public Event Time_Out(ByVal Source As String)
    Public Event SendString(ByVal SerialStrg As String)
    Public Event ReceiveString(ByVal SerialStrg As String)
    Public Event StatusChanged(ByVal Status As Short)
    Public Event AckNack(ByVal AckstrgStrg As String, ByVal Errnum As Integer)
    Public Event ParameterChanged(ByVal RegCmd As Integer)
    Public Event ReadingReady()
    Public Event VoltageScaleChanged(ByVal Scale As Integer)
    Public Event VoltageModeChanged(ByVal Mode As Integer)
    Public Event CurrentScaleChanged(ByVal Scale As Integer)
    Public Event CurrentModeChanged(ByVal Mode As Integer)
    Public Event MaxTurnsChanged(ByVal Mode As Integer)

    '
    ' ==================================
    ' Methods
    ' ==================================
    '
    Public Sub New()
        '
        InitializeStatus()
        '
        lstCommands = clsMR306ModBusCommands.clsCommands.BuildList
        '
    End Sub
    '
    ' ========================================
    ' Access
    ' ========================================
    Public ReadOnly Property ListCommands() As ObservableCollection(Of clsCommands)
        Get
            Return Me.lstCommands
        End Get
    End Property
    '
    ' ========================================
    '
    Private Sub InitializeStatus()
        Dim _Offset As Short

        ' Each code carries the section in the high byte and the item in the low byte, e.g. &H203
        ' is "Voltage Reference". The list holds 5 + 7 + 6 + 6 = 24 entries, and R040_ErrorCounts
        ' maps 24 device counters onto them by position. Entries must not be added, removed or
        ' reordered without matching the device.
        _Offset = &H100 ' EEProm section
        lstStatus.Add(New clsStatus(1 Or _Offset, "EEPROM Init", 0))
        lstStatus.Add(New clsStatus(2 Or _Offset, "EEPROM Checksum", 0))
        lstStatus.Add(New clsStatus(3 Or _Offset, "EEPROM CS Low Bank", 0))
        lstStatus.Add(New clsStatus(4 Or _Offset, "EEPROM CS High Bank", 0))
        lstStatus.Add(New clsStatus(5 Or _Offset, "EEPROM Bad Value", 0))
        '
        _Offset = &H200 ' Electronic Section
        lstStatus.Add(New clsStatus(1 Or _Offset, "Bad Hardware", 0))
        lstStatus.Add(New clsStatus(2 Or _Offset, "Bad Firmware", 0))
        lstStatus.Add(New clsStatus(3 Or _Offset, "Voltage Reference", 0))
        lstStatus.Add(New clsStatus(4 Or _Offset, "Voltage 5V", 0))
        lstStatus.Add(New clsStatus(5 Or _Offset, "Voltage 12V", 0))
        lstStatus.Add(New clsStatus(6 Or _Offset, "Voltage 24V", 0))
        lstStatus.Add(New clsStatus(7 Or _Offset, "Voltage 24V too low", 0))
        '
        _Offset = &H300 ' Senson Section
        lstStatus.Add(New clsStatus(1 Or _Offset, "Sensor Not Paired", 0))
        lstStatus.Add(New clsStatus(2 Or _Offset, "Sensor Disconnect", 0))
        lstStatus.Add(New clsStatus(3 Or _Offset, "Sensor Read Error", 0))
        lstStatus.Add(New clsStatus(4 Or _Offset, "Sensor 65000", 0))
        lstStatus.Add(New clsStatus(5 Or _Offset, "Sensor 1024", 0))
        lstStatus.Add(New clsStatus(6 Or _Offset, "Sensor Power Up", 0))
        '
        _Offset = &H400 ' Command Section
        lstStatus.Add(New clsStatus(1 Or _Offset, "CMD Unknown Function", 0))
        lstStatus.Add(New clsStatus(2 Or _Offset, "CMD Unknown Register", 0))
        lstStatus.Add(New clsStatus(3 Or _Offset, "CMD Wrong Register Count", 0))
        lstStatus.Add(New clsStatus(4 Or _Offset, "CMD Wrong Device Addr", 0))
        lstStatus.Add(New clsStatus(5 Or _Offset, "CMD Wrong Value", 0))
        lstStatus.Add(New clsStatus(6 Or _Offset, "CMD Checksum", 0))
    End Sub
    '
    ' =========================================
    '
    Public ReadOnly Property StatusList() As List(Of clsStatus)
        Get
            Return Me.lstStatus
        End Get
    End Property
    '
    '
    ' =========================================
    '
    Private Sub StatusRefreshList(ByVal Regsiters() As Short, ByVal NumRegs As Short)
        '
        Dim I As Integer
        For I = 0 To NumRegs - 1
            Me.lstStatus.Item(I).ErrorCount = Me.Registers(I)
        Next

    End Sub
    '
    Default Public ReadOnly Property StatusGetDescription(ByVal ErrNum As Short) As String
        Get
            ' Linear search on the full code. An unknown code returns an empty string rather than
            ' throwing. This is the default property, so the class can be indexed as obj(&H203).
            For Each Stat As clsStatus In Me.lstStatus
                If ErrNum = Stat.Number Then
                    Return Stat.Description
                End If
            Next
            Return ""
        End Get
    End Property

    ' =================================
    '  Check port settings etc
    ' =================================
    Private Sub InitializePort()

        ' The control is reused: an existing one is closed before its settings change, then
        ' reopened below.
        If Me.WSMBS1 Is Nothing Then
            Me.WSMBS1 = New WSMBSControl
        Else
            Me.WSMBS1.Close()
        End If

        Me.WSMBS1.BaudRate = Me.iBaudrate
        Me.WSMBS1.PortName = Me.iComPortName
        Me.WSMBS1.Mode = WSMBS.Mode.RTU
        Me.WSMBS1.Parity = WSMBS.Parity.None
        Me.WSMBS1.ResponseTimeout = 200
        Me.WSMBS1.StopBits = 1
        Me.WSMBS1.LicenseKey("YOUR-WSMBS-LICENSE-KEY")
        '
        ' To open the port
        Me.Result = Me.WSMBS1.Open()
        ' Only ComPortOpen reflects the open result. IsConnected stays unchanged until IsUnitReady
        ' talks to the device.
        If Me.Result <> WSMBS.Result.SUCCESS Then
            Me.iComPortOpen = False
            Exit Sub
        End If
        Me.iComPortOpen = True
    End Sub
    '
    Public Sub Initport()
        Me.InitializePort()
    End Sub
    '
    Public Sub Initport(ByVal PortName As String, ByVal Baudrate As Integer)
        ' Stored before InitializePort so the new port opens with them. The parameterless overload
        ' uses whatever ComPortName and Baudrate hold, and the port name starts empty.
        Me.iComPortName = PortName
        Me.iBaudrate = Baudrate
        Me.InitializePort()
    End Sub
    '
    Public Sub Close()
        ' An exception is swallowed when the port was never initialised and WSMBS1 is Nothing.
        ' ComPortOpen is not cleared.
        Try
            Me.iIsConnected = False
            Me.WSMBS1.Close()
        Catch ex As Exception
        End Try
    End Sub
    '
    Public Property DeviceAddress() As Byte
        Get
            Return Me.iDeviceAddress
        End Get
        Set(ByVal Address As Byte)
            Me.iDeviceAddress = Address
        End Set
    End Property

    Public Property ComPortName() As String
        Get
            Return Me.iComPortName
        End Get
        Set(ByVal PortName As String)
            ' Only stored. The open port is not changed until Initport runs again.
            Me.iComPortName = PortName
        End Set
    End Property
    '
    Public Property Baudrate() As Integer
        Get
            Return Me.iBaudrate
        End Get
        Set(ByVal Baud As Integer)
            ' Only stored. The open port keeps its speed until Initport runs again.
            Me.iBaudrate = Baud
        End Set
    End Property
    '
    ' =====================================
    '  Event report property
    ' =====================================
    Public Property EventReport() As Boolean
        Get
            Return Me.DoEventReport
        End Get

        Set(ByVal value As Boolean)
            Me.DoEventReport = value
        End Set
    End Property
    '
    '
    ' =====================================
    '  Query if unit is ready
    ' =====================================
    '
    Public Function IsUnitReady() As Boolean

        ' This is the only place that clears Timeout; ComAnalysis sets it on any failed transfer.
        Me.Timeout = False
        '
        Me.GetSingleRegister(MoBs.R000_Status)
        '
        Me.iIsConnected = (Me.Result = WSMBS.Result.SUCCESS)
        ' IsConnected follows Result. If the read was skipped because there is no port or the bus
        ' is busy, the previous outcome is reported.
        Return Me.iIsConnected
    End Function
    '
    ' ================================================================
    '              System Report and Status
    ' ================================================================
    Public ReadOnly Property Sys_Stat() As Integer
        Get
            Return Me.Status
        End Get
    End Property
    '
    Public ReadOnly Property Sys_Level() As Integer
        Get
            Return Me.AmplitudeLevel
        End Get
    End Property
    '
    ' ===============================================
    '  Combined Reports
    ' ===============================================
    Public Sub R001_PositionAsync()
        ' Each property read here is a separate bus transfer. TryParse sets the target to 0 when
        ' parsing fails, so a failed read ("err") leaves Report_Level and Status at 0.
        Integer.TryParse(Me.R001_ReportLevel, Me.Report_Level)
        Integer.TryParse(Me.R000_SystemStatus, Me.Status)
        ' StatusChanged fires only when the status differs from the previous read. LastStatus
        ' starts at 0, so the first nonzero status raises it.
        If Me.Status <> Me.LastStatus Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Me.Status
    End Sub
    '
    ' ==============================================
    ' Combined Report
    '================================================
    Public Sub R001_PositionAngleAsync()
        ' Sens_Level comes from register 2 and Report_Level from register 1, through two separate
        ' transfers. Val("err") is 0, so a failed read sets them to 0.
        Me.Sens_Level = CInt(Int(Val(Me.R002_Senslevel)))
        Me.Report_Level = CInt(Val(Me.R001_ReportLevel))
    End Sub

    Public Sub R000_Stat_Sens_Async()
        ' Reads two registers in one request; register 0 is the status. If the read fails,
        ' nothing changes.
        Me.GetMultiRegister(0, 2)
        If Me.Result <> WSMBS.Result.SUCCESS Then Exit Sub
        Me.Report_Level = Me.Registers(1)
        Me.Status = Me.Registers(0)
        If Me.Status <> Me.LastStatus Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Me.Status
    End Sub
    '
    Public Sub R000_Stat_Sens_Rep_Async()
        Me.GetMultiRegister(0, 3)
        If Me.Result <> WSMBS.Result.SUCCESS Then Exit Sub
        Me.Sens_Level = Me.Registers(2)
        Me.Report_Level = Me.Registers(1)
        Me.Status = Me.Registers(0)
        If Me.Status <> Me.LastStatus Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Me.Status
    End Sub

    Public Sub R000_Stat_Sens_Rep_Temp_Async()
        ' Register layout: 0 status, 1 report level, 2 sensor level, 3 temperature.
        Me.GetMultiRegister(0, 4)
        If Me.Result <> WSMBS.Result.SUCCESS Then Exit Sub
        Me.Sens_Level = Me.Registers(2)
        Me.Report_Level = Me.Registers(1)
        Me.Temperature = Me.Registers(3)
        Me.Status = Me.Registers(0)
        If Me.Status <> Me.LastStatus Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Me.Status
    End Sub
    '
    Public Sub R040_ErrorCounts()
        '
        Me.GetMultiRegister(MoBs.R040_Errors, 24)
        If Me.Result <> WSMBS.Result.SUCCESS Then Exit Sub
        ' MoBs.R040_Errors is decimal 64, that is &H40. The 24 counters are read in one request,
        ' one per entry of lstStatus.
        StatusRefreshList(Me.Registers, 24)
    End Sub
    '
    ' ===============================================
    '            First Page Report
    ' ===============================================
    '
    ' ==================================================
    '       Revolution Report
    ' ==================================================
    '
    Public ReadOnly Property R001_ReportLevel() As String
        Get
            Me.GetSingleRegister(MoBs.R001_Report_Level)
            Return Me.RcvString
        End Get
    End Property
    '
    '
    Public ReadOnly Property R002_Senslevel() As String
        Get
            Me.GetSingleRegister(MoBs.R002_SensLevel)
            Return Me.RcvString
        End Get
    End Property
    '
    ' =================================================================
    '                  Last Position
    '==================================================================
    '
    Public ReadOnly Property R005_PositionLast() As String
        Get
            Me.GetDoubleRegister(MoBs.R005_PosLast)
            Return Me.RcvString
        End Get
    End Property
    '
    ' ===========================================================
    '              VOLTAGE OUTPUT 
    ' ===========================================================
    Public Property R200_VoltMode() As String
        Get
            Me.GetSingleRegister(MoBs.R200_VoltageMode)
            ' The event carries Registers(0) even when the read failed, and then repeats what the
            ' buffer last held. RcvString is returned after the event, so a handler that reads
            ' from the device changes the value this getter returns.
            RaiseEvent VoltageModeChanged(Me.Registers(0))
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            ' Val takes the leading number of the text and gives 0 when there is none; Int then
            ' rounds down, e.g. "2.7" sends 2. Values outside the Short range throw
            ' OverflowException in CShort. The other Val-based setters behave the same way.
            Me.SendSingleRegister(MoBs.R200_VoltageMode, CShort(Int(Val(value))))
            RaiseEvent VoltageModeChanged(CInt(Int(Val(value))))
        End Set
    End Property

    Public Property R201_VoltScale() As String
        Get
            Me.GetDoubleRegister(MoBs.R201_VoltageScale)
            ' Val("err") is 0, so a failed read raises the event with 0.
            RaiseEvent VoltageScaleChanged(CInt(Int(Val(Me.RcvString))))
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendDoubleRegister(MoBs.R201_VoltageScale, CInt(Int(Val(value))))
            ' The event is raised whether or not the write succeeded.
            RaiseEvent VoltageScaleChanged(CInt(Int(Val(value))))
        End Set
    End Property

    Public Property R204_CurrentMode() As String
        Get
            Me.GetSingleRegister(MoBs.R204_CurrentMode)
            RaiseEvent CurrentModeChanged(Me.Registers(0))
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R204_CurrentMode, CShort(Int(Val(value))))
            RaiseEvent CurrentModeChanged(CInt(Int(Val(value))))
        End Set
    End Property

    Public Property R205_CurrentScale() As String
        Get
            Me.GetDoubleRegister(MoBs.R205_CurrentScale)
            RaiseEvent CurrentScaleChanged(CInt(Int(Val(Me.RcvString))))
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendDoubleRegister(MoBs.R205_CurrentScale, CInt(Int(Val(value))))
            RaiseEvent CurrentScaleChanged(CInt(Int(Val(value))))
        End Set
    End Property

    ' =======================================================================
    '                           Set / Reset
    ' =======================================================================

    Public Property R208_Reset_Mode() As Integer
        '
        Get
            ' Make sure it is 0 or 1
            Me.GetSingleRegister(MoBs.R208_ResetMode)
            '
            If Me.Registers(0) > 1 Then Me.Registers(0) = 1
            ' The clamp writes into the shared buffer. After a failed read it clamps whatever the
            ' buffer last held.
            If Me.Registers(0) < 0 Then Me.Registers(0) = 0
            Return Me.Registers(0)
        End Get
        Set(ByVal value As Integer)

            Me.SendSingleRegister(MoBs.R208_ResetMode, CShort(value))

        End Set
    End Property

    Public Property R209_ResetValue() As String
        '
        ' Set the reset value (in 100 step)
        Get
            Me.GetDoubleRegister(MoBs.R209_PresetValue)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            ' CInt throws OverflowException for values outside the Integer range. The value is
            ' split into two words by SendDoubleRegister.
            Me.SendDoubleRegister(MoBs.R209_PresetValue, CInt(Int(Val(value))))
        End Set
    End Property

    Public Property R20B_Direction() As Integer
        Get
            ' Make sure it is 0 or 1
            Me.GetSingleRegister(MoBs.R20B_TurnDirection)
            If Me.Registers(0) > 1 Then Me.Registers(0) = 1
            If Me.Registers(0) < 0 Then Me.Registers(0) = 0
            Return Me.Registers(0)
        End Get
        Set(ByVal Value As Integer)
            Me.SendSingleRegister(MoBs.R20B_TurnDirection, CShort(Value))
        End Set
    End Property

    Public Property R20C_PowerUpMode() As Integer
        '
        Get
            ' Make sure it is 0 or 1
            Me.GetSingleRegister(MoBs.R20C_PowerUpMode)
            If Me.Registers(0) > 1 Then Me.Registers(0) = 1
            If Me.Registers(0) < 0 Then Me.Registers(0) = 0
            Return Me.Registers(0)
        End Get
        Set(ByVal Value As Integer)
            Me.SendSingleRegister(MoBs.R20C_PowerUpMode, CShort(Value))
        End Set
    End Property

    Public Property R230_SetPoint1_ON() As String
        '
        Get
            Me.GetSingleRegister(MoBs.R230_SetPoint1ON)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R230_SetPoint1ON, CShort(Int(Val(value))))
        End Set
    End Property

    Public Property R232_SetPoint1_OFF() As String
        '
        Get
            Me.GetSingleRegister(MoBs.R232_SetPoint1OFF)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R232_SetPoint1OFF, CShort(Int(Val(value))))
        End Set
    End Property

    Public Property R234_SetPoint2_ON() As String
        '
        Get
            Me.GetSingleRegister(MoBs.R234_SetPoint2ON)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R234_SetPoint2ON, CShort(Int(Val(value))))
        End Set
    End Property

    Public Property R236_SetPoint2_OFF() As String
        '
        Get
            Me.GetSingleRegister(MoBs.R236_SetPoint2OFF)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R236_SetPoint2OFF, CShort(Int(Val(value))))
        End Set
    End Property

    Public ReadOnly Property R334_EEBitFields() As Boolean
        Get
            Me.GetSingleRegister(MoBs.R334_BitField)
            ' 0 is False and any other number is True, so this only tells whether any bit is set;
            ' the bits are listed in Reg334Mask. After a failed read RcvString is "err", which
            ' gives False.
            Return Val(Me.RcvString) <> 0
        End Get
    End Property

    Public Property R237_Position_Hysteresis() As Integer
        '
        Get
            Me.GetSingleRegister(MoBs.R237_RestoreRange)
            Return Me.Registers(0)
        End Get
        Set(ByVal value As Integer)
            Me.SendSingleRegister(MoBs.R237_RestoreRange, CShort(value))
        End Set
    End Property

    '
    ' =========================================================================
    '
    Public Property R104_DevAddress() As String
        Get
            Me.GetSingleRegister(MoBs.R104_DevAddr)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            ' Changes the device's own bus address. DeviceAddress is not updated, so later
            ' requests still go to the old address.
            Me.SendSingleRegister(MoBs.R104_DevAddr, CShort(Int(Val(value))))
        End Set
    End Property

    Public Sub R105_SetNormalMode()
        ' OpMode values 0 to 3 are written to the register as they are.
        Me.SendSingleRegister(MoBs.R105_OperatingMode, CShort(OpMode.NORMAL))
    End Sub

    Public Sub R105_SetCalMode()
        Me.SendSingleRegister(MoBs.R105_OperatingMode, CShort(OpMode.CAL))
    End Sub

    Public Sub R105_SetDdebugMode()
        Me.SendSingleRegister(MoBs.R105_OperatingMode, CShort(OpMode.ENG))
    End Sub

    Public Sub R105_SetRAWOutMode()
        Me.SendSingleRegister(MoBs.R105_OperatingMode, CShort(OpMode.RAW))
    End Sub

    Public ReadOnly Property R106_Temperature() As String
        Get
            Me.GetSingleRegister(MoBs.R106_Temperature)
            Return Me.RcvString
        End Get
    End Property
    '
    Public Sub FC51_DeviceReset()
        ' The coil address sent is 1 to 6. In the shown code the MoBs FC51 to FC56 values (&H1001
        ' and up) serve only as names in the command list.
        Me.SendSingleCoil(1, True)

    End Sub

    Public Sub FC52_SaveEEPROM()
        Me.SendSingleCoil(2, True)
    End Sub

    Public Sub FC53_RestoreEEPROM()
        Me.SendSingleCoil(3, True)
    End Sub

    Public Sub FC54_RestoreFactoyValues()
        Me.SendSingleCoil(4, True)
    End Sub

    Public Sub FC55_ClearStatus()
        Me.SendSingleCoil(5, True)
    End Sub

    Public Sub FC56_ClearErrorCount()
        Me.SendSingleCoil(6, True)
    End Sub

    '
    '============================================================================
    '           Global Parameters
    '============================================================================
    '
    Public ReadOnly Property R000_SystemStatus() As String
        Get
            Me.GetSingleRegister(MoBs.R000_Status)
            Return Me.RcvString
        End Get
    End Property

    Public ReadOnly Property R400_DeviceName() As String
        Get
            Me.GetTextRegister(MoBs.R400_DeviceName)
            Return Me.RcvString
        End Get
    End Property

    Public ReadOnly Property R404_Version() As String
        Get
            Me.GetTextRegister(MoBs.R404_Version)
            Return Me.RcvString
        End Get
    End Property


    Public Property R408_SerialNumber() As String
        'Max 6 digits of length
        Get
            Me.GetDoubleRegister(MoBs.R408_SerialNumber)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Dim Serno As Integer
            '
            If value.Length > 9 Then value = "0"
            ' Text longer than nine characters was replaced by "0" above, and a Nothing value
            ' throws on Length. Only values below 100000 are kept. They are shifted up one byte
            ' (times 256) before the double write: 12345 becomes 3160320 (&H303900), so
            ' Registers(0) = &H30 and Registers(1) = &H3900. Values of 100000 and above are
            ' written as 0.
            Serno = CInt(Val(value))
            ' Is it valid
            If Serno < 100000 Then
                ' shift to Msb
                Serno = Serno * 256
            Else
                ' Not valid
                Serno = 0
            End If
            ' Write serial number
            Me.SendDoubleRegister(MoBs.R408_SerialNumber, Serno)
        End Set
    End Property

    '
    Public Property R130_ScanStart() As String
        Get
            Me.GetSingleRegister(MoBs.R130_ScanStart)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R130_ScanStart, CShort(Int(Val(value))))
        End Set
    End Property

    Public Property R132_VoltOutOffset() As String
        Get
            Me.GetSingleRegister(MoBs.R132_VoltageOffset)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R132_VoltageOffset, CShort(Int(Val(value))))
        End Set
    End Property

    Public Property R133_VoltGainPositive() As String
        Get
            Me.GetSingleRegister(MoBs.R133_VoltGainPos)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R133_VoltGainPos, CShort(Int(Val(value))))
        End Set
    End Property

    Public Property R134_VoltGainNegative() As String
        Get
            Me.GetSingleRegister(MoBs.R134_VoltGainNeg)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R134_VoltGainNeg, CShort(Int(Val(value))))
        End Set
    End Property

    Public Property R135_CurrentGain() As String
        Get
            Me.GetSingleRegister(MoBs.R135_CurrentGain)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R135_CurrentGain, CShort(Int(Val(value))))
        End Set
    End Property
    '
    Public Property R136_MaximumTurns() As String
        Get
            Me.GetSingleRegister(MoBs.R136_MaxTurns)
            RaiseEvent MaxTurnsChanged(Me.Registers(0))
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R136_MaxTurns, CShort(Int(Val(value))))
            RaiseEvent MaxTurnsChanged(CInt(Int(Val(value))))
        End Set
    End Property
    '
    Public Property R137_Resolution() As String
        Get
            Me.GetSingleRegister(MoBs.R137_Resolution)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R137_Resolution, CShort(Int(Val(value))))
        End Set
    End Property

    Public Property R138_SSIBaudRate() As String
        Get
            Me.GetSingleRegister(MoBs.R138_SSIBaudRate)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R138_SSIBaudRate, CShort(Int(Val(value))))
        End Set
    End Property

    Public Function ComBaudrateFromByte(ByVal ModComByte As Integer) As Integer
        ' Low nibble of the com setup byte, capped at 4, so codes 5 to 15 read as 4.
        Dim TmpLng As Integer = ModComByte And &HF
        If TmpLng > 4 Then TmpLng = 4

        Return TmpLng
    End Function

    Public Function ComParityFromByte(ByVal ModComByte As Integer) As Integer
        ' Bits 4 and 5, shifted down to a value of 0 to 3.
        Dim TmpLng As Integer = ModComByte And &H30
        TmpLng >>= 4

        Return TmpLng
    End Function

    Public Function ComStopFromByte(ByVal ModComByte As Integer) As Integer
        ' Bit 7, giving 0 or 1. Bit 6 is not used by these helpers.
        Dim TmpLng As Integer = ModComByte And &H80
        TmpLng >>= 7
        Return TmpLng
    End Function

    Public Function ComParsToByte(ByVal Baudrate As Integer, ByVal Parity As Integer,
                                  ByVal StopBit As Integer) As Integer

        ' Packs the baud code into bits 0-3, parity into bits 4-5 and the stop bit into bit 7,
        ' masking off excess bits. Example: 3, 1, 1 gives 3 Or &H10 Or &H80 = &H93 (147).
        Dim Tmplong As Integer = (Baudrate And &HF) Or ((Parity << 4) And &H30) Or ((StopBit << 7) And &H80)
        ' Writes the packed value to the device at once instead of only returning it.
        Me.R139_ComBaudRate = Tmplong
        Return Tmplong
    End Function

    Public Property R139_ComBaudRate() As Integer
        Get
            Me.GetSingleRegister(MoBs.R139_ComSetup)
            Return Me.Registers(0)
        End Get
        Set(ByVal value As Integer)
            ' This changes the device's serial settings. The open port here keeps its own settings
            ' until Initport runs again.
            Me.SendSingleRegister(MoBs.R139_ComSetup, CShort(value))
        End Set
    End Property

    Public ReadOnly Property R13A_GetAmplitude() As String
        Get
            Me.GetSingleRegister(MoBs.R13A_Amplitude)
            Return Me.RcvString
        End Get
    End Property

    Public Property R13B_CalProgress() As String
        Get
            Me.GetSingleRegister(MoBs.R13B_CalProgress)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R13B_CalProgress, CShort(Int(Val(value))))
        End Set
    End Property

    Public Property R13C_LED_Current() As String
        Get
            Me.GetSingleRegister(MoBs.R13C_LED_Current)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            Me.SendSingleRegister(MoBs.R13C_LED_Current, CShort(Int(Val(value))))
        End Set
    End Property

    Public Property R13D_SerialMode() As Integer
        '
        Get
            ' Make sure it is 0 or 1
            Me.GetSingleRegister(MoBs.R13D_SerialMode)
            If Me.Registers(0) > 1 Then Me.Registers(0) = 1
            If Me.Registers(0) < 0 Then Me.Registers(0) = 0
            Return Me.Registers(0)
        End Get
        Set(ByVal Value As Integer)
            Me.SendSingleRegister(MoBs.R13D_SerialMode, CShort(Value))
        End Set
    End Property

    Public Property R13E_SSIMode() As Integer
        '
        Get
            ' Make sure it is 0 or 1
            Me.GetSingleRegister(MoBs.R13E_SSIMode)
            If Me.Registers(0) > 1 Then Me.Registers(0) = 1
            If Me.Registers(0) < 0 Then Me.Registers(0) = 0
            Return Me.Registers(0)
        End Get
        Set(ByVal Value As Integer)
            Me.SendSingleRegister(MoBs.R13E_SSIMode, CShort(Value))
        End Set
    End Property

    Public Function R300_ADCRead(ByVal Channel As Integer) As Double
        Dim TmpS As Integer
        ' Channel is added to &H300 without a range check. Channels 0-3 hit VREF, V5, V12 and V24,
        ' and 4-7 reach &H304-&H307.
        TmpS = MoBs.R300_ADC_VREF + Channel
        Me.GetSingleRegister(CUShort(TmpS))
        Threading.Thread.Sleep(2)      ' needed
        ' The raw value is in hundredths, e.g. 330 returns 3.3. It is taken from Registers(0), so
        ' a failed read returns the last buffer value divided by 100.
        Return Me.Registers(0) / 100.0
    End Function

    Public ReadOnly Property R330_DACRead(ByVal Channel As String) As String
        Get
            Dim Tmplng As Integer

            ' Channel text is converted with CType to Double, so "1" addresses &H331, and
            ' non-numeric text throws InvalidCastException. The sum is a Double and is rounded
            ' when stored in the Integer.
            Tmplng = MoBs.R330_DAC1CHAN1 + CType(Channel, Double)
            Me.GetSingleRegister(CUShort(Tmplng))
            Threading.Thread.Sleep(2)      ' needed

            Return Me.RcvString
        End Get
    End Property

    Public WriteOnly Property R330_DACWrite(ByVal Channel As String) As String
        Set(ByVal value As String)
            Dim Tmplng As Integer

            Tmplng = MoBs.R330_DAC1CHAN1 + CType(Channel, Double)
            ' CType(value, Short) throws for non-numeric text or values outside the Short range.
            ' This differs from the Val-based setters, which send 0.
            Me.SendSingleRegister(CUShort(Tmplng), CType(value, Short))
            Threading.Thread.Sleep(1)      ' needed
        End Set
    End Property

    Public Property R105_OperatingMode() As String
        Get
            Me.GetSingleRegister(MoBs.R105_OperatingMode)
            Return Me.RcvString
        End Get
        Set(value As String)
            ' As with R330_DACWrite, non-numeric text throws here instead of sending 0.
            Me.SendSingleRegister(MoBs.R105_OperatingMode, CType(value, Short))
        End Set
    End Property
    '
    Public Property R339_Optical_Pulsewidth() As String
        Get
            Me.GetSingleRegister(MoBs.R339_OpticalPulse)
            Return Me.RcvString
        End Get
        Set(ByVal value As String)
            ' Same CType conversion: non-numeric or out-of-range text throws.
            Me.SendSingleRegister(MoBs.R339_OpticalPulse, CType(value, Short))
        End Set
    End Property
    '
    ' =======================================================================
    ' M80 block trace functions
    ' =======================================================================
    '
    Public ReadOnly Property P80_Trace_Header() As String
        Get
            ' Reads 35 registers from &H800 into the shared buffer; 35 matches the gap to the
            ' first pixel block, &H823 - &H800. The data is only left in Registers; the returned
            ' text is always "done".
            Me.GetMultiRegister(MoBs.R800_GetPixHeader, 35)
            Return "done"
        End Get
    End Property
    ' =======================================================================
    '
    ' =======================================================================
    Public Property R999_BadStuff(ByVal Bad As Integer) As String
        Get
            Select Case Bad
                Case 0
                    Me.GetSingleRegister(MoBs.R999_BadReg)
                Case 1
                    Me.GetDoubleRegister(0)
                Case 2
                    ' &H1009 equals MoBs.FC59_UnknownFunction. Together with register &H999, these
                    ' cases provoke error replies from the device. Any other Bad value sends
                    ' nothing and returns the previous RcvString.
                    Me.SendSingleCoil(&H1009S, True)
            End Select

            Return Me.RcvString
        End Get
        Set(ByVal Value As String)
            Me.SendSingleRegister(MoBs.R999_BadReg, CType(Value, Short))
        End Set
    End Property

    Private Sub AccessError(ByVal ex As Exception)
        ' The call that threw never set Result, so it is set to a failure here.
        Me.Result = WSMBS.Result.ISCLOSED
        If Me.WSMBS1 Is Nothing Then
            Me.iIsConnected = False
        End If
        RaiseEvent Disconnected()
    End Sub
    '
    Private Sub ReportRegisterWrite(ByVal Register As Integer)
        If Me.DoEventReport Then
            RaiseEvent ParameterChanged(Register)
        End If
    End Sub
    '
    '
    '
    Private Function PortAvailable() As Boolean
        ' Reading PortName throws while WSMBS1 is Nothing, so every transfer is skipped until
        ' InitializePort has created the control. The name read here is also stored in
        ' ComPortName, replacing the stored one.
        PortAvailable = True
        Try
            ComPortName = WSMBS1.PortName
        Catch ex As Exception
            PortAvailable = False
        End Try
    End Function
    '
    ' ==========================
    '
    Private Function ComIsBusy() As Boolean
        ' Polls ComActive every 5 ms for at most 100 rounds, about half a second. It reports busy
        ' when the flag is still set after that, and the caller drops its request.
        Dim I As Integer
        While Me.ComActive And I < 100
            I += 1
            Threading.Thread.Sleep(5)     ' Give some time
        End While
        '
        If Me.ComActive Then
            Return True
        End If
        Return False

    End Function
    '
    ' ===================================
    ' Modbus com functions
    ' ===================================
    Private Sub GetTextRegister(ByVal RegAddress As UShort)
        ' If the port is missing or the bus stays busy, the method returns before any transfer.
        ' RcvString keeps the previous reply, Result keeps the previous outcome, and no events are
        ' raised.
        If Not PortAvailable() Then Exit Sub  ' No port, don't report or timeout
        Dim RegList(7) As Byte
        Dim RegStr(7) As Char
        Dim k As Integer

        '
        ' Wait time (to avoid collision)
        If ComIsBusy() Then Exit Sub
        ' ComActive marks the bus as taken until ComAnalysis clears it. Every path that sets it
        ' must reach ComAnalysis; otherwise later calls wait out ComIsBusy and give up.
        ComActive = True
        '
        ' ==========================================
        '  Get Register Value (4 x 16-bit)
        ' ==========================================
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 4, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try
        If Result = WSMBS.Result.SUCCESS Then
            For k = 0 To 3
                ' Four registers give eight bytes, high byte first from each register. Example: a
                ' register holding &H4142 yields byte &H41, then &H42.
                RegList(k * 2) = (Registers(k) And &HFFFF) \ 256
                RegList(1 + k * 2) = (Registers(k) And &HFFFF) Mod 256
            Next
            '
            ' Convert to ASCIII
            RegisterValue = ""
            ' Each byte becomes one character. Trailing Chr(0) padding is trimmed afterwards, so
            ' shorter texts come back without nulls.
            For k = 0 To 7

                RegisterValue = RegisterValue & Convert.ToChar(RegList(k))
            Next
            ' Trim trailing null chars
            Me.RcvString = RegisterValue.TrimEnd(Chr(0))
        End If
        ComAnalysis(Result)
    End Sub
    '
    ' ========================================
    '

    Private Sub GetDoubleRegister(ByVal RegAddress As UShort)
        If Not PortAvailable() Then Exit Sub  ' No port, don't report or timeout
        '
        ' Wait time (to avoid collision)
        If ComIsBusy() Then Exit Sub
        ComActive = True
        '
        ' ==========================================
        '  Get Register Value (2 x 16-bit)
        ' ==========================================
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 2, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try
        '
        If Result = WSMBS.Result.SUCCESS Then
            ' The first register returned becomes the high word. Example: Registers(0) = 1 and
            ' Registers(1) = 2 give RegValue = 65538. A high word with bit 15 set yields a
            ' negative RegValue.
            Me.RegConv.R0 = Me.Registers(0)
            Me.RegConv.R1 = Me.Registers(1)
            RegValue = Me.RegConv.Count
            RcvString = RegValue.ToString
        End If
        '
        ComAnalysis(Result)
    End Sub
    '
    ' ========================================
    '
    Private Sub GetSingleRegister(ByVal RegAddress As UShort)
        If Not PortAvailable() Then Exit Sub  ' No port, don't report or timeout
        '
        ' Wait time (to avoid collision)
        If ComIsBusy() Then Exit Sub
        ComActive = True
        '
        ' ==========================================
        '  Get Register Value
        ' ==========================================
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 1, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try
        '
        If Result = WSMBS.Result.SUCCESS Then
            ' Get the result
            RegValue = Convert.ToInt32(Registers(0))
            ' Convert.ToInt32 keeps the sign of the Short, so a register holding &HFFFF reads as
            ' "-1".
            RcvString = RegValue.ToString
        End If
        '
        ComAnalysis(Result)
    End Sub
    '
    ' ========================================
    '
    Private Sub SendSingleRegister(ByVal RegAddress As UShort, ByVal value As Short)
        If Not PortAvailable() Then Exit Sub  ' No port, don't report or timeout
        '
        ' Wait time (to avoid collision)
        If ComIsBusy() Then Exit Sub
        ComActive = True
        '
        ' ==========================================
        '  Set Register Value
        ' ==========================================
        Registers(0) = value
        '
        Try
            Me.Result = WSMBS1.WriteMultipleRegisters(Me.DeviceAddress,
                                             RegAddress, 1, Me.Registers)
            ' Raised whenever the library call returns, even when the device rejected the write,
            ' and only while EventReport is on.
            ReportRegisterWrite(RegAddress)
        Catch ex As Exception
            AccessError(ex)
        End Try
        '
        ComAnalysis(Me.Result)
    End Sub
    '
    ' ========================================
    '
    Private Sub SendDoubleRegister(ByVal RegAddress As UShort, value As Integer)
        If Not PortAvailable() Then Exit Sub  ' No port, don't report or timeout
        '
        ' Wait time (to avoid collision)
        If ComIsBusy() Then Exit Sub
        ComActive = True
        '
        ' ==========================================
        '  Set Register Value
        ' ==========================================
        Me.RegConv.Count = value
        ' This is the reverse of GetDoubleRegister: Registers(0) gets the high word and
        ' Registers(1) the low word, so a value that is read and written back keeps its order.
        Me.Registers(0) = Me.RegConv.R0
        Me.Registers(1) = Me.RegConv.R1

        Try
            Me.Result = WSMBS1.WriteMultipleRegisters(Me.DeviceAddress,
                                             RegAddress, 2, Me.Registers)
            ReportRegisterWrite(RegAddress)
        Catch ex As Exception
            AccessError(ex)
        End Try
        '
        ComAnalysis(Me.Result)

    End Sub
    '
    ' =========================================
    '
    Private Sub SendSingleCoil(ByVal RegAddress As UShort, ByVal CoilState As Boolean)
        If Not PortAvailable() Then Exit Sub  ' No port, don't report or timeout
        '
        ' Wait time (to avoid collision)
        If ComIsBusy() Then Exit Sub
        ComActive = True
        '
        ' ==========================================
        '  Set Coil Value
        ' ==========================================
        Try
            Me.Result = WSMBS1.WriteSingleCoil(Me.DeviceAddress,
                                             RegAddress, CoilState)
        Catch ex As Exception
            AccessError(ex)
        End Try
        '
        ComAnalysis(Me.Result)
    End Sub
    '
    ' ====================================
    '
    Private Sub GetSingleCoil(ByVal RegAddress As UShort)
        If Not PortAvailable() Then Exit Sub  ' No port, don't report or timeout
        '
        ' Wait time (to avoid collision)
        If ComIsBusy() Then Exit Sub
        ComActive = True
        '
        ' ==========================================
        '  Get Coil Value
        ' ==========================================
        Try
            ' Me.CoilState is the eight-entry field array. In SendSingleCoil a parameter of the
            ' same name hides it.
            Me.Result = WSMBS1.ReadCoils(Me.DeviceAddress, RegAddress,
                                 1, Me.CoilState)
        Catch ex As Exception
            AccessError(ex)
        End Try
        '
        ComAnalysis(Me.Result)
    End Sub
    '
    ' =========================================================================
    ' Multi-register
    ' =========================================================================
    Private Sub GetMultiRegister(ByVal RegAddress As UShort, ByVal NumberRegisters As UShort)
        If Not PortAvailable() Then Exit Sub  ' No port, don't report or timeout
        ' While another transfer holds the bus, nothing is read and Result tells the callers so.
        If ComIsBusy() Then
            Me.Result = WSMBS.Result.RESPONSE_TIMEOUT
            Exit Sub
        End If
        '
        ' ==========================================
        '  Get Register Value
        ' ==========================================
        Try
            ' Unlike the other transfers, this does not set ComActive and never calls
            ' ComAnalysis. On failure RcvString and Timeout stay as they were, and no SendString
            ' or ReceiveString event fires; only AckNack reports the outcome, and the callers
            ' check Result. Data lands in the shared Registers buffer from index 0, so
            ' NumberRegisters must stay within its 126 slots.
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, NumberRegisters, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try
        '
        RaiseEvent AckNack(WSMBS1.GetLastErrorString, CInt(Val(Result)))
    End Sub
    '
    ' =========================================================================
    ' Read All
    ' =========================================================================
    '
    Public Sub ReadAll(ByVal Commands As ObservableCollection(Of clsCommands))
        ' Texts at &H400 and &H404 are read as four registers. Other readable entries are read
        ' only when RegCount is 1 or 2. Entries with other counts, such as the 48-register Special
        ' R040 entry, keep their previous Value. R408 has RegCount 2 and is read as a number.
        For Each Cmd As clsCommands In Commands
            '
            If (Cmd.Regs = MoBs.R400_DeviceName) And (Cmd.Access <> clsCommands.Mode.WrtOnly) Then

                Me.GetTextRegister(CType(Cmd.Regs, UShort))
                Cmd.Value = Me.RcvString

            ElseIf (Cmd.Regs = MoBs.R404_Version) And (Cmd.Access <> clsCommands.Mode.WrtOnly) Then

                Me.GetTextRegister(CType(Cmd.Regs, UShort))
                Cmd.Value = Me.RcvString

            ElseIf Cmd.Access <> clsCommands.Mode.WrtOnly Then
                ' Find out how many registers to read
                If Cmd.RegCount = 1 Then
                    Me.GetSingleRegister(CType(Cmd.Regs, UShort))
                    Cmd.Value = Me.RcvString
                ElseIf Cmd.RegCount = 2 Then
                    Me.GetDoubleRegister(CType(Cmd.Regs, UShort))
                    Cmd.Value = Me.RcvString
                End If

            End If
        Next
    End Sub
    ' =============================================
    '
    Public Sub WriteCmd(ByVal Cmd As clsCommands)
        '
        If Cmd.Cmd.StartsWith("FC5") Then
            ' The function commands (FC51 to FC56) set their coil.
            Me.SendSingleCoil(CUShort(Cmd.Register), True)
        ElseIf Cmd.Access = clsCommands.Mode.ReadWrite Or Cmd.Access = clsCommands.Mode.WrtOnly Then
            ' Find out how many registers to write
            ' Skip texts and versions (1024,1028, 1032)
            If CDbl(Cmd.Register) < MoBs.R400_DeviceName Then
                ' Register holds text such as "&H209"; the Visual Basic conversions read the &H
                ' prefix, giving 521. Everything from &H400 up is skipped, which includes R408.
                ' Value starts as "?", which CType cannot convert, so writing an entry whose Value
                ' was never set throws InvalidCastException.
                If Cmd.RegCount = 1 Then
                    Me.SendSingleRegister(CType(Cmd.Register, Short), CType(Cmd.Value, Short))
                ElseIf Cmd.RegCount = 2 Then
                    Me.SendDoubleRegister(CType(Cmd.Register, Short), CType(Cmd.Value, Integer))
                End If
            End If
        End If
    End Sub
    '
    ' ==========================================
    '  Com Analysis
    ' ==========================================
    Private Sub ComAnalysis(ByVal Result As WSMBS.Result)
        '
        If Result <> WSMBS.Result.SUCCESS Then
            ' On any failure RcvString becomes "err" and Timeout is set. Callers that parse
            ' RcvString then see Val("err") = 0, while CBool("err") and CType("err", Short) throw.
            ' Only IsUnitReady clears Timeout again.
            RcvString = "err"  ' Error
            Me.Timeout = True
        End If
        ' These three events fire for success and failure alike.
        RaiseEvent AckNack(WSMBS1.GetLastErrorString, CInt(Val(Result)))
        RaiseEvent SendString(TXString)
        RaiseEvent ReceiveString(Me.RXString)
        ' Cleared after the events are raised, so a handler of AckNack, SendString or
        ' ReceiveString that starts a transfer finds the bus still taken. It waits about half a
        ' second and then drops its request.
        Me.ComActive = False
        '
    End Sub
    ' ======================================================================
    '  Transmit to User
    ' ======================================================================
    Private Function TXString() As String
        ' Fixed 13-byte buffer. All 13 bytes are formatted whatever count GetTxBuffer returns, so
        ' bytes past the frame show as "00". Each byte becomes two hex digits and a space, e.g. 10
        ' becomes "0A ".
        Dim TXbuffer(12) As Byte
        Dim NumBytes, k As Integer
        Dim TmpStr As String = ""

        NumBytes = Me.WSMBS1.GetTxBuffer(TXbuffer)
        For k = 0 To TXbuffer.Length - 1
            TmpStr = TmpStr & Hex(TXbuffer(k)).PadLeft(2, "0"c) & " "
        Next
        Return TmpStr
    End Function
    ' ======================================================================
    '  Receive to User
    ' ======================================================================
    Private Function RXString() As String
        ' Fixed 15-byte buffer, formatted in full the same way as TXString regardless of the count
        ' returned.
        Dim RXbuffer(14) As Byte
        Dim NumBytes, k As Integer
        Dim TmpStr As String = ""

        NumBytes = Me.WSMBS1.GetRxBuffer(RXbuffer)
        For k = 0 To RXbuffer.Length - 1
            TmpStr = TmpStr & Hex(RXbuffer(k)).PadLeft(2, "0"c) & " "
        Next

        Return TmpStr
    End Function

    '
    Public Class clsCommands
        Implements INotifyPropertyChanged


        Public Event PropertyChanged As PropertyChangedEventHandler _
          Implements INotifyPropertyChanged.PropertyChanged

        Private iCmd As String
        Private iRegister As Integer
        Private iRegCount As Integer
        Private iMode As Mode
        Private iUser As Boolean
        Private iTag As Object
        Private iVersion As Integer
        ''' <summary>
        ''' Stays "?" until a read fills it, and WriteCmd cannot convert "?" to a number.
        ''' </summary>
        Friend iValue As String = "?"

        Public Enum Mode
            ReadWrite = 0
            RdOnly = 1
            WrtOnly = 2
            Special = 3


        End Enum
        '
        ' =================================
        '
        Public ReadOnly Property Cmd() As String
            Get
                Return Me.iCmd
            End Get
        End Property
        '
        ' =================================
        '
        Friend ReadOnly Property Regs() As Integer
            Get
                Return Me.iRegister
            End Get
        End Property
        '
        ' =================================
        '
        Public ReadOnly Property Register() As String
            Get
                ' Shows the address as hex padded to three digits, e.g. 260 gives "&H104" and 64
                ' gives "&H040". Addresses from &H1000 up get four digits.
                Return "&H" & Hex(Me.iRegister).PadLeft(3, "0"c)
            End Get
        End Property
        '
        ' =================================
        '
        Public ReadOnly Property RegCount() As Integer
            Get
                Return Me.iRegCount
            End Get
        End Property
        '
        ' =================================
        '
        Public ReadOnly Property Access() As Mode
            Get
                Return iMode
            End Get
        End Property
        '
        ' =================================
        '
        Public ReadOnly Property User() As Boolean
            Get
                Return iUser
            End Get
        End Property
        '
        ' =================================
        '
        Public Property Value() As String
            Get
                Return iValue
            End Get
            Set(ByVal value As String)
                iValue = value
                OnPropertyChanged(New PropertyChangedEventArgs("Value"))
            End Set
        End Property
        '
        ' ========================================
        '
        Public Overrides Function ToString() As String
            Return iValue
        End Function
        '
        ' ========================================
        Public Property Version() As Integer
            Get
                Return Me.iVersion
            End Get
            Set(ByVal value As Integer)
                Me.iVersion = value
                OnPropertyChanged(New PropertyChangedEventArgs("Version"))
            End Set
        End Property

        ' =====================================
        Public Property Tag() As Object
            Get
                Return Me.iTag
            End Get
            Set(ByVal value As Object)
                Me.iTag = value
                OnPropertyChanged(New PropertyChangedEventArgs("SetTag"))
            End Set
        End Property

        ' =====================================
        Public Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub
        '
        Public Shared Function FindItem(ByVal Register As Integer,
                                        ByRef lstCommands As ObservableCollection(Of clsCommands)) As clsCommands
            For Each cmd As clsCommands In lstCommands
                ' Compares the "&H" text with the integer, which Visual Basic does numerically.
                ' Registers 1, 2 and 5 each appear twice (a read entry plus FC51, FC52 or FC55).
                ' The first match is returned, which is the read entry because BuildList adds
                ' those first. Returns Nothing when no entry matches.
                If cmd.Register = Register Then
                    Return cmd
                End If
            Next
            Return Nothing
        End Function

        Public Shared Function BuildList() As ObservableCollection(Of clsCommands)
            ' Builds the fixed command list. ReadAll reads every entry that is not WrtOnly,
            ' including Special ones. WriteCmd writes only ReadWrite and WrtOnly entries.
            ' Insertion order decides which duplicate FindItem returns.
            Dim L As New ObservableCollection(Of clsCommands)
            '
            Dim C As clsCommands
            '
            ' General
            C = New clsCommands
            C.iRegister = 0
            C.iCmd = MoBs.R000_Status.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            C.Tag = ""
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 2
            C.iCmd = MoBs.R002_SensLevel.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 1
            C.iCmd = MoBs.R001_Report_Level.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 5
            C.iCmd = MoBs.R005_PosLast.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 2
            C.iVersion = 1000
            L.Add(C)
            '
            ' ==========================================
            '               Long Errors - read (Special)
            ' ==========================================
            C = New clsCommands
            C.iRegister = 64
            C.iCmd = MoBs.R040_Errors.ToString
            C.iMode = clsCommands.Mode.Special
            C.iUser = True
            C.iRegCount = 48
            C.iVersion = 1000
            L.Add(C)
            '
            ' ==========================================
            '               Function Codes - Write
            ' ==========================================
            C = New clsCommands
            C.iRegister = 1
            C.iCmd = MoBs.FC51_DeviceReset.ToString
            C.iMode = clsCommands.Mode.WrtOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 2
            C.iCmd = MoBs.FC52_SaveEEPROM.ToString
            C.iMode = clsCommands.Mode.WrtOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 3
            C.iCmd = MoBs.FC53_RestoreFromEEPROM.ToString
            C.iMode = clsCommands.Mode.WrtOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 4
            C.iCmd = MoBs.FC54_RestoreFactory.ToString
            C.iMode = clsCommands.Mode.WrtOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 5
            C.iCmd = MoBs.FC55_ClearStatus.ToString
            C.iMode = clsCommands.Mode.WrtOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 6
            C.iCmd = MoBs.FC56_ClearErrCount.ToString
            C.iMode = clsCommands.Mode.WrtOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            ' ===========================================
            '                Identification and Version (1024 --)
            ' ===========================================
            ' Normally no setting of these
            '
            C = New clsCommands
            C.iRegister = MoBs.R400_DeviceName
            C.iCmd = MoBs.R400_DeviceName.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 4
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = MoBs.R404_Version
            C.iCmd = MoBs.R404_Version.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 4
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = MoBs.R408_SerialNumber
            C.iCmd = MoBs.R408_SerialNumber.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 2
            C.iVersion = 1000
            L.Add(C)
            '
            ' ============================================================
            '       Settings parameters (260)
            ' ============================================================
            C = New clsCommands
            C.iRegister = 256
            C.iCmd = MoBs.R100_SetNewPos.ToString
            C.iMode = clsCommands.Mode.WrtOnly
            C.iUser = True
            C.iRegCount = 2
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 258
            C.iCmd = MoBs.R102_GetPosOfs.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 2
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 260
            C.iCmd = MoBs.R104_DevAddr.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = MoBs.R105_OperatingMode
            C.iCmd = MoBs.R105_OperatingMode.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False   ' Used for state machine only
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 262
            C.iCmd = MoBs.R106_Temperature.ToString & " [C]"
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            ' =============================================================
            '       Encoder Settings (304 ->)
            ' =============================================================
            C = New clsCommands
            C.iRegister = 304
            C.iCmd = MoBs.R130_ScanStart.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 306
            C.iCmd = MoBs.R132_VoltageOffset.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 307
            C.iCmd = MoBs.R133_VoltGainPos.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 308
            C.iCmd = MoBs.R134_VoltGainNeg.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 309
            C.iCmd = MoBs.R135_CurrentGain.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 310
            C.iCmd = MoBs.R136_MaxTurns.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 311
            C.iCmd = MoBs.R137_Resolution.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 312
            C.iCmd = MoBs.R138_SSIBaudRate.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 313
            C.iCmd = MoBs.R139_ComSetup.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 314
            C.iCmd = MoBs.R13A_Amplitude.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 315
            C.iCmd = MoBs.R13B_CalProgress.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 316
            C.iCmd = MoBs.R13C_LED_Current.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 317
            C.iCmd = MoBs.R13D_SerialMode.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 318
            C.iCmd = MoBs.R13E_SSIMode.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            ' ===========================================================
            '                     Voltage and current modes (512--)
            ' ===========================================================
            C = New clsCommands
            C.iRegister = 512
            C.iCmd = MoBs.R200_VoltageMode.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 513
            C.iCmd = MoBs.R201_VoltageScale.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 2
            C.iVersion = 1000
            L.Add(C)

            C = New clsCommands
            C.iRegister = 516
            C.iCmd = MoBs.R204_CurrentMode.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)

            C = New clsCommands
            C.iRegister = 517
            C.iCmd = MoBs.R205_CurrentScale.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 2
            C.iVersion = 1000
            L.Add(C)
            '
            ' =========================================================
            '                Position control (520 --)
            ' =========================================================
            C = New clsCommands
            C.iRegister = 520
            C.iCmd = MoBs.R208_ResetMode.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 521
            C.iCmd = MoBs.R209_PresetValue.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 2
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 523
            C.iCmd = MoBs.R20B_TurnDirection.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 524
            C.iCmd = MoBs.R20C_PowerUpMode.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            ' =========================================================
            '               Compare Setup (560 ->)
            ' =========================================================
            C = New clsCommands
            C.iRegister = 560
            C.iCmd = MoBs.R230_SetPoint1ON.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 2
            C.iVersion = 1000
            L.Add(C)

            C = New clsCommands
            C.iRegister = 562
            C.iCmd = MoBs.R232_SetPoint1OFF.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 2
            C.iVersion = 1000
            L.Add(C)

            C = New clsCommands
            C.iRegister = 564
            C.iCmd = MoBs.R234_SetPoint2ON.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 2
            C.iVersion = 1000
            L.Add(C)

            C = New clsCommands
            C.iRegister = 566
            C.iCmd = MoBs.R236_SetPoint2OFF.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 2
            C.iVersion = 1000
            L.Add(C)

            C = New clsCommands
            C.iRegister = 567
            C.iCmd = MoBs.R237_RestoreRange.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            ' ===========================================================
            '              Electronic Work    
            ' ============================================================
            '
            C = New clsCommands
            C.iRegister = 768
            C.iCmd = MoBs.R300_ADC_VREF.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 769
            C.iCmd = MoBs.R301_ADC_V5.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 770
            C.iCmd = MoBs.R302_ADC_V12.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = 771
            C.iCmd = MoBs.R303_ADC_V24.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            '
            ' =======================================================
            '                   DAC Setup (816-819)
            '========================================================
            '
            C = New clsCommands
            C.iRegister = 816
            C.iCmd = MoBs.R330_DAC1CHAN1.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)

            C = New clsCommands
            C.iRegister = 817
            C.iCmd = MoBs.R331_DAC1CHAN2.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)

            C = New clsCommands
            C.iRegister = 818
            C.iCmd = MoBs.R332_DAC1CHAN3.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)

            C = New clsCommands
            C.iRegister = 819
            C.iCmd = MoBs.R333_DAC1CHAN4.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = MoBs.R334_BitField
            C.iCmd = MoBs.R334_BitField.ToString
            C.iMode = clsCommands.Mode.RdOnly
            C.iUser = True
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            '
            C = New clsCommands
            C.iRegister = MoBs.R339_OpticalPulse
            C.iCmd = MoBs.R339_OpticalPulse.ToString
            C.iMode = clsCommands.Mode.ReadWrite
            C.iUser = False
            C.iRegCount = 1
            C.iVersion = 1000
            L.Add(C)
            Return L

        End Function

        '
    End Class
    '
    Public Class clsStatus
        '
        Private iNumber As Short           ' Item number
        Private sDescription As String     ' Status description
        Private iCount As Short            ' Error counter
        Private iSeverity As Short         ' Severity
        Private iActive As Boolean         ' Is the error active
        Private iHasCount As Boolean       ' Does it count (avoid clutter)
        '
        Public Sub New(ByVal ENumber As Integer, ByVal EDescription As String, ByVal ESeverity As Integer)
            ' Number and severity are narrowed with CShort, so values above 32767 throw
            ' OverflowException.
            Me.iNumber = CShort(ENumber)
            Me.sDescription = EDescription
            Me.iSeverity = CShort(ESeverity)
            Me.iCount = 0              ' No count
        End Sub
        '
        Public ReadOnly Property Number() As Short
            Get
                Return Me.iNumber
            End Get
        End Property
        '
        Public ReadOnly Property Description() As String
            Get
                Return Me.sDescription
            End Get
        End Property
        '
        Public ReadOnly Property Severity() As Short
            Get
                Return Me.iSeverity
            End Get
        End Property
        '
        Public Property ErrorCount() As Short
            Get
                Return Me.iCount
            End Get
            Set(ByVal value As Short)
                Me.iCount = value
                ' Bit 15 of a counter is the active flag and the low 15 bits are the count.
                ' Example: &H8003 gives ErrorCount 3 with IsActive True.
                If (Me.iCount And &H8000S) <> 0 Then
                    Me.iCount = CShort(Me.iCount And &H7FFFS)
                    Me.iActive = True
                Else
                    Me.iActive = False
                End If
                ' HasCount is True for any nonzero count once the flag bit is removed, e.g. &H8000
                ' gives count 0 and HasCount False while IsActive is True.
                If Me.iCount = 0 Then
                    Me.iHasCount = False
                Else
                    Me.iHasCount = True
                End If
            End Set
        End Property
        '
        Public ReadOnly Property IsActive() As Boolean
            Get
                Return Me.iActive
            End Get
        End Property
        '
        Public ReadOnly Property HasCount() As Boolean
            Get
                Return Me.iHasCount
            End Get
        End Property


    End Class

    ''' <summary>
    ''' Overlays one 32-bit integer on two 16-bit words, so a two-register Modbus value can be split
    ''' or joined without shifting. R1 sits at byte offset 0 and R0 at offset 2. On a little-endian
    ''' machine this makes R0 the high word of Count and R1 the low word. Example: Count = 70000
    ''' (&amp;H00011170) gives R0 = 1 and R1 = &amp;H1170 (4464).
    ''' </summary>
    <StructLayout(LayoutKind.Explicit, Pack:=1)>
    Public Structure strucPacket
        ''' <summary>
        ''' These offsets fix the word order of every double-register read and write; swapping them
        ''' would swap the halves of every 32-bit value on the bus.
        ''' </summary>
        <FieldOffset(0)> Public R1 As Short
        <FieldOffset(2)> Public R0 As Short
        <FieldOffset(0)> Public Count As Integer
        ''' <summary>
        ''' CH0 to CH3 reach byte offset 6, so the structure is 8 bytes long. The CH and CHH fields
        ''' overlay the same bytes as Count and R0/R1.
        ''' </summary>
        <FieldOffset(0)> Public CH0 As Short
        <FieldOffset(2)> Public CH1 As Short
        <FieldOffset(4)> Public CH2 As Short
        <FieldOffset(6)> Public CH3 As Short
        <FieldOffset(0)> Public CHH0 As Char
        <FieldOffset(1)> Public CHH1 As Char
        <FieldOffset(2)> Public CHH2 As Char
        <FieldOffset(3)> Public CHH3 As Char
    End Structure
   
    ''' <summary>
    ''' Register and coil addresses as sent to the device. Most are written in hex with the address
    ''' in the name; R040_Errors is the exception, at decimal 64.
    ''' </summary>
    Public Enum MoBs
        ' ==========================================
        '           General registers - Read only (0 -)
        ' ==========================================
        R000_Status = 0
        R001_Report_Level = 1
        R002_SensLevel = 2
        R005_PosLast = 5
        '
        ' ==========================================
        '               Long Errors - read (Special)
        ' ==========================================
        R040_Errors = 64
        '
        ' ==========================================
        '               Function Codes - Write
        ' ==========================================
        FC51_DeviceReset = &H1001
        FC52_SaveEEPROM = &H1002
        FC53_RestoreFromEEPROM = &H1003
        FC54_RestoreFactory = &H1004
        FC55_ClearStatus = &H1005
        FC56_ClearErrCount = &H1006
        FC59_UnknownFunction = &H1009    ' For Debugging
        '
        '===========================================
        '           Settings (Read/Write) 
        '===========================================
        '
        '
        ' =========================================
        '           Positional Functions   (100 --) 
        ' =========================================
        '
        R100_SetNewPos = &H100
        R102_GetPosOfs = &H102
        '
        ' =========================================
        '          Mode, power and LED functions   (&H10) 
        ' =========================================
        R104_DevAddr = &H104
        R105_OperatingMode = &H105
        'The normal mode is the absolute position and is enabled by default; 
        'the other modes are the calibration mode, the engineering mode 
        'and the raw output mode. If the normal mode is enabled, the sensor will give
        ' normal absolute position, amplitude,status error flags and error counter. 
        ' If the calibration mode is enabled, the sensor will generate the optical 
        ' intensity data that represent the reflectivity of the metal target. The amplitude 
        ' of the measured intensity distribution can be acquired by reading register 0x13A. 
        ' This mode is mostly used during the calibration. If the engineering mode is 
        'enabled, the sensor will establish the accurate intensity data and edge data. 
        ' This mode is mostly used for debugging.If the raw output mode is enabled, 
        ' the sensor will generate the raw absolute position data to register 0x002. 
        ' The sensor will skip all the calculation of the intensity. So it uses less time to
        ' update the position data. The raw value can be directly output through SSI 
        ' interface with a faster response time. This mode can be used for high 
        ' precision applications with a fast response time requirement. 
        R106_Temperature = &H106
        '
        ' ==========================================
        '   Encoder Settings (100 --)
        ' ==========================================
        R130_ScanStart = &H130          ' 0x130: CCD Scan Start Pixel. 
        ' Lower value can increase reliability Higher 
        'value can increase accuracy 
        R132_VoltageOffset = &H132      ' 0x132: Voltage Offset. Offset the voltage level of 
        ' the mark or the tag on the output disk.
        '
        R133_VoltGainPos = &H133        ' 0x133: Voltage Gain (positive). Increase the 
        ' voltage level of the mark or the tag on the output disk 
        R134_VoltGainNeg = &H134        ' 0x134: Voltage Gain (negative). Increase the voltage 
        ' level of the non-mark region or background on the output disk  
        R135_CurrentGain = &H135        '0x135: LED Current Gain. Increase the current by adding 
        '1 LSB to the LED current. One step can increase the current from 9 mA 
        ' to 15 mA. 
        R136_MaxTurns = &H136           ' 0x136: Maximum Turns. This allows the user to set the 
        ' maximum number of turns for linear encoders. Make sure that the maximum 
        ' represented by this number is less than 65520 for mathematic calculation purpose
        R137_Resolution = &H137         ' 0x137: Resolution. This shows how many bits are used 
        ' to represent one revolution in binary
        '
        R138_SSIBaudRate = &H138        ' 0x138: SSI Baud Rate. Increase the baud rate to 
        ' increase the communication speed of the SSI bus 
        R139_ComSetup = &H139           ' 0x139: Communication Baud and Parity. Make sure to 
        ' use the same baud rate and parity for all devices and for the sensor or test software. 
        ' The default parity setting is 8N1. When it is changed to N/A, it uses 2 stop bits. 
        '  Up to one stop bit is allowed when N/A parity is selected. Lower the Baud rate to 
        'increase reliability when a bad connection is detected.
        R13A_Amplitude = &H13A          ' 0x13A: Measured Amplitude of the intensity peak. Read 
        ' only. If this value is low, try to adjust the position of the sensor head. It is also 
        'useful to adjust the current gain of the LED 
        R13B_CalProgress = &H13B        '0x13B: Calibration Progress. The value range 0 - 100.
        R13C_LED_Current = &H13C        '0x13C: LED current. Can be manually adjusted between 7 and 31. 
        'This value changes in 0.2 mA increments.
        R13D_SerialMode = &H13D         ' 0x13D: Serial Communication Mode Indicator. It shows 
        ' the communication mode. 0 - SSI. 1 - Modbus 
        R13E_SSIMode = &H13E            ' Setting this value to 1 will cause SSI protocol not to double the MSB of SSI, so ignore return value.
        '
        ' =========================================================================
        '                       VOLTAGE OUTPUT SETTINGS
        ' =========================================================================
        R200_VoltageMode = &H200
        '
        R201_VoltageScale = &H201
        '
        ' ========================================================================
        '                   CURRENT OUTPUT SETTINGS
        '=========================================================================
        R204_CurrentMode = &H204
        R205_CurrentScale = &H205
        '
        ' =================================
        '                Position control
        ' =================================
        R208_ResetMode = &H208
        R209_PresetValue = &H209
        ' 1) 0x209: Reset Value/Preset Value. This value can be set to an arbitrary value
        ' somewhere between 0 and maximum value corresponding to the maximum 
        ' number of turns. 
        ' 2) In the relative reset mode (default reset mode), the reset button can be used to 
        ' set the current position to 0. 3) In the preset reset mode, the reset value can 
        ' be set through the serial bus. When the reset button is pressed, the position will 
        ' be set to the preset reset value. *** Note that the preset mode makes the original 
        ' home position unreachable by pressing the reset button. If the reset value is set to 
        ' a negative value which is outside of the outputting range, the position will be the 
        'reset value plus maximum value. 
        R20B_TurnDirection = &H20B           ' Direction for normal mode.  0x20B: Turn Direction. This

        ' sets the direction of rotation that corresponds to increasing count (default = 0).
        ' *** The turn direction can also be set through the hardware configuration. By 
        'grounding pin 3 on the 8-pin connector, the direction has been set to a counter 
        ' clockwise process(decreasing count). When pin 3 is hanging or connected to the 
        '3.3V reference, the direction has been set to a clock wise process (increasing count).
        '
        R20C_PowerUpMode = &H20C             ' 0x20C: Power Saving. This sets the power of the LED 
        ' to either a power saving setting or a standard setting. The power saving setting saves 
        ' 3 mA from the ordinary LED current. There is also a significant current savings in the 
        ' power down mode. The device is compatible with IEC 61131 standards when the power 
        ' saving setting is disabled. But the power current saving can be up to 6 mA when it is 
        ' enabled. For example, if the device is in sleeping mode set by the software powering
        ' down function, then there is a total current saving after a wake-up function is called. 
        '
        ' *** Note that: If the device is set to the power down mode by the hardware power down
        '    pin, then the software wake-up function cannot really bring it up until the hardware 
        '    power down pin stops being ignored. The software power down and wake up functions 
        '    are equivalent to the hardware power down and wake up pins, but the effect of the 
        '    hardware power down pin is stronger than the effect of the software. So the software
        '    and hardware power down mode may be in conflict and create an undesired result. 
        ' =========================================================================================
        '                       Compare Setup
        '===========================================================================================
        ' ================================
        '  Set-Point 1
        ' ================================
        R230_SetPoint1ON = &H230            ' 0x230: 1st Set Point ON. This value sets the position at 
        ' which the 1st set point relay switching function is in effect in the rising direction. 
        R232_SetPoint1OFF = &H232           ' 0x232: 1st Set Point OFF. This value sets the position at 
        ' which the 1st set point relay switching function is in effect in the falling direction.

        ' ================================
        '           Set-point 2
        ' ================================
        R234_SetPoint2ON = &H234             ' 0x234:2nd Set Point ON.This value sets the position at 
        ' which the 2nd set point relay switching function is in effect in the rising direction.

        R236_SetPoint2OFF = &H236            ' 0x236:2nd Set Point OFF. This value sets the position at 
        ' which the 2nd set point relay switching function is in effect in the falling direction.
        '
        ' *** Note that the set points can be defined to be discrete values and the sensor can
        '   hold its present output state in the gap of the two sets of points. When Setpoint 
        '   OFF is larger than Setpoint ON for a relay, the relay will turn on when the position 
        '   value is between Setpoint 2 OFF and Setpoint 2 ON. The relay will turn off when the 
        '   position value is between Setpoint 2 ON and Setpoint 2 OFF. The values of the relay 
        '   points can vary across the whole range of the turns. By writing the above registers 
        '   with the same value, the set points can be combined together. This allows manual 
        '   setting of the set points. The relay options are defined by the Relay Function setting in 
        '   the microEncoder software. 
        R237_RestoreRange = &H237                          'Position Hysteresis  0x237: Restore Data. Setting this register to 0xC001 restores 
        'all the data stored in the EEPROM. This retains all the settings before the last time 
        ' they were saved or a codes factory restore procedure was called. Setting this register 
        ' to 0xC002 will reset the settings to the factory settings. Make sure to save the 
        ' settings after using this function.
        '
        ' ==============================================================
        ' Electronics
        ' ==============================================================
        R300_ADC_VREF = &H300
        R301_ADC_V5 = &H301
        R302_ADC_V12 = &H302
        R303_ADC_V24 = &H303
        R304_ADCREAD5 = &H304
        R305_ADCREAD6 = &H305
        R306_ADCREAD8 = &H306
        R307_ADCREAD9 = &H307
        '
        ' ===========================================================
        '               DAC Read/Set
        ' ===========================================================
        ' 0-3 only one DAC device
        R330_DAC1CHAN1 = &H330
        R331_DAC1CHAN2 = &H331
        R332_DAC1CHAN3 = &H332
        R333_DAC1CHAN4 = &H333
        '
        ' ============================================================
        R334_BitField = &H334               ' Bit fields - see Reg334Mask
        '
        R339_OpticalPulse = &H339           ' Narrower pulse to decode
        '
        ' ============================================================
        '           Bad register (for exceptions)
        ' ============================================================
        R999_BadReg = &H999     ' Unknown register

        '
        ' ==========================================
        ' Identification and pixel data
        ' ==========================================
        '
        R400_DeviceName = &H400        '  &H400 - &H403
        R404_Version = &H404           '  &H404 - &H407
        R408_SerialNumber = &H408      '  &H408 - &H409
        '
        R800_GetPixHeader = &H800       ' Gets header
        ''' <summary>
        ''' &amp;H8A0 - &amp;H823 = &amp;H7D, that is 125 registers per pixel block, one per pixel.
        ''' </summary>
        R823_GetPixel1 = &H823          ' Pixel data 0 - 124
        R8A0_GetPixel2 = &H8A0          ' Pixel data 125 - 249

    End Enum
End Class
