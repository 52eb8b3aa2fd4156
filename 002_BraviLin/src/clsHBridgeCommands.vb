' Talks to one Modbus RTU device through the WSMBS control, exposing holding registers and coils
' as properties and methods that run blocking transfers and return replies as text. Accessors call
' private transfer helpers, which fill the shared Registers buffer and set Result; reads also set
' RegValue and RcvString, and the accessor then returns RcvString or Registers(0). That state is
' overwritten by the next transfer, so one call must finish before the next starts. Most helpers
' wait on and set ComActive, and ComAnalysis clears it after raising AckNack, SendString and
' ReceiveString. Initport must open the port first, because until WSMBS1 exists every transfer
' returns without doing anything.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' One instance holds one port, one device address and one register buffer. ComActive is the only
''' guard between overlapping transfers, and it is a plain flag rather than a lock.
''' </summary>
Public Class clsHBridgeCommands

    ''' <summary>
    ''' Stays Nothing until InitializePort first runs. PortAvailable relies on this: reading
    ''' PortName from Nothing throws, and that makes every transfer helper exit early.
    ''' </summary>
    Private WithEvents WSMBS1 As WSMBS.WSMBSControl
    Private iComPortName As String
    ''' <summary>
    ''' Used by the parameterless Initport. Changing the Baudrate property only stores a new value
    ''' here, which takes effect at the next Initport.
    ''' </summary>
    Private iBaudrate As Integer = 57600

    ''' <summary>
    ''' Raised by AccessError whenever a transfer throws, whether or not the port object still
    ''' exists.
    ''' </summary>
    Public Event Disconnected()
    Public Event Time_Out(ByVal Source As String)
    ''' <summary>
    ''' Carries a hex dump of the last request frame, built by TXString after each transfer that
    ''' goes through ComAnalysis.
    ''' </summary>
    Public Event SendString(ByVal SerialStrg As String)
    ''' <summary>
    ''' Carries a hex dump of the receive buffer, built by RXString, raised right after SendString.
    ''' </summary>
    Public Event ReceiveString(ByVal SerialStrg As String)

    Private Const CRLF As String = vbCr & vbLf  ' Carriage return and linefeed characters

    Private ReturndDeviceAddress As Byte        ' Used to return Device Address after other commands pass.

    ''' <summary>
    ''' Outcome of the most recent transfer, shared by all helpers and checked by callers after a
    ''' helper returns. A helper that exits early, because the port is missing or busy, leaves the
    ''' previous outcome here.
    ''' </summary>
    Private Result As WSMBS.Result              ' Used to return status from a serial transfer command.
    Private Status As Short
    ''' <summary>
    ''' Filled from the third register by R000_Stat_Angle_Lvl_Async and
    ''' R000_Stat_Angle_Lvl_Pos_Async, and returned by Sys_Level.
    ''' </summary>
    Public AmplitudeLevel As Short
    ''' <summary>
    ''' Filled only by R000_Stat_Angle_Lvl_Pos_Async, from the fourth register read at address 0.
    ''' </summary>
    Public PosRaw As Short                      ' 0 to 32767 output of encoder

    ''' <summary>
    ''' Compared with each newly read Status, so StatusChanged fires only when the value differs.
    ''' Because it starts at 0, the first non-zero status read raises the event.
    ''' </summary>
    Private LastStatus As Short = 0
    ''' <summary>
    ''' Modbus address placed in every request through the DeviceAddress property. Writing
    ''' R104_DevAddress changes the device's register but does not change this field.
    ''' </summary>
    Private iDeviceAddress As Byte = 235
    Private VersionLevel As Double
    Private DoEventReport As Boolean

    ''' <summary>
    ''' Holds the text of the last successful read, or "err" after a failed one. A read skipped
    ''' because the port was missing or busy leaves it unchanged, so a getter can then return a
    ''' value from an earlier register.
    ''' </summary>
    Private RcvString As String                 ' The returned value from the Modbus register string.
    Private TimeExpired As String = "Nothing!"  ' Timeout source message.
    Private TrimChars() As Char = New Char() {vbCr, vbLf, "<", ">", " "}

    Public OnTimeout, ok As Boolean             ' Flag for checking in program if there was a time out or not.
    Private iIsConnected As Boolean             ' True if connected to the correct PSoC device.
    Private iComPortOpen As Boolean             ' True if COM port has been opened successfully.
    Public ReportErrors As Boolean = True       ' Determines whether to display timeout messages and connection errors.
    ''' <summary>
    ''' Set True by ComAnalysis on any failed transfer. Only IsUnitReady sets it back to False, so
    ''' it reports that some transfer failed since the last readiness check.
    ''' </summary>
    Public Timeout As Boolean = False           ' True if buffer returned empty.
    ''' <summary>
    ''' Set True by each helper just before its transfer and cleared at the end of ComAnalysis.
    ''' GetMultiRegister neither waits on it nor sets it.
    ''' </summary>
    Public ComActive As Boolean = False         ' Prevents register updates of the same register simultaneously.

    ''' <summary>
    ''' Stored as Double but filled from a 16-bit register, so it only ever holds whole numbers.
    ''' </summary>
    Public Angle As Double

    ''' <summary>
    ''' The ordinal values 0 to 3 match the codes that R105_SetNormalMode, R105_SetCalMode,
    ''' R105_SetDdebugMode and R105_SetRAWOutMode write to the operating-mode register.
    ''' </summary>
    Public Enum OpMode
        NORMAL
        CAL
        ENG
        RAW
    End Enum

    ''' <summary>
    ''' Order matters: StatusRefreshList assigns counts by position, so entry i takes register
    ''' R040_Errors + i. InitializeStatus adds exactly 16 entries, matching the 16 registers that
    ''' R040_ErrorCounts reads.
    ''' </summary>
    Private lstStatus As New List(Of clsStatus)
    ''' <summary>
    ''' Created once in the constructor and handed out by ListCommands, so a bound view and ReadAll
    ''' work on the same instances.
    ''' </summary>
    Private WithEvents lstCommands As ObservableCollection(Of clsCommands)
    ''' <summary>
    ''' Reused scratch union for joining two 16-bit registers into one Integer and for splitting an
    ''' Integer back into two registers.
    ''' </summary>
    Private RegConv As New strucPacket
    Private RegisterValue As String
    ''' <summary>
    ''' Holds 126 Shorts, the whole transfer buffer for every read and write. Reads place the first
    ''' register in element 0, and writes send from element 0, so each call overwrites what the
    ''' previous one left.
    ''' </summary>
    Private Registers(125) As Short
    ''' <summary>
    ''' The last single- or double-register read, converted to Integer. For a single register it is
    ''' signed, so a register holding &amp;H8000 reads as -32768.
    ''' </summary>
    Private RegValue As Integer
    ''' <summary>
    ''' Receives the coil read by GetSingleCoil in element 0.
    ''' </summary>
    Private CoilState(7) As Boolean

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return (iIsConnected)
        End Get
    End Property

    Public ReadOnly Property ComPortOpen() As Boolean
        Get
            Return (iComPortOpen)
        End Get
    End Property

    ''' <summary>
    ''' One device error condition. Its Number combines a category in the high byte with an index in
    ''' the low byte, for example &amp;H200 Or 3 = &amp;H203 for "Voltage Reference".
    ''' </summary>
    Public Class clsStatus
        Private iNumber As Short
        Private sDescription As String
        Private iCount As Short
        Private iSeverity As Short
        Private iActive, iHasCount As Boolean

        ''' <summary>
        ''' Number and Severity arrive as Integer and are stored as Short. The count starts at 0, so
        ''' IsActive and HasCount stay False until ErrorCount is first assigned.
        ''' </summary>
        Public Sub New(ByVal ENumber As Integer, ByVal EDescription As String, ByVal ESeverity As Integer)
            iNumber = ENumber
            sDescription = EDescription
            iSeverity = ESeverity
            iCount = 0
        End Sub

        Public ReadOnly Property Number() As Short
            Get
                Return iNumber
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return (sDescription)
            End Get
        End Property

        Public ReadOnly Property Severity() As Short
            Get
                Return (iSeverity)
            End Get
        End Property

        ''' <summary>
        ''' The raw register value packs an active flag into bit 15 and a count into bits 0 to 14.
        ''' </summary>
        Public Property ErrorCount() As Short
            Get
                Return (iCount)
            End Get
            Set(ByVal value As Short)
                iCount = value
                ' The Short is widened to Integer before the mask, so a raw &H8003 (-32765) tests
                ' non-zero. It then keeps count 3, with IsActive True and HasCount True.
                If (iCount And &H8000) Then
                    iCount = (iCount And &H7FFF)
                    iActive = True
                Else
                    iActive = False
                End If
                ' A raw &H8000 gives count 0, which leaves the entry active but with HasCount
                ' False.
                If iCount = 0 Then
                    iHasCount = False
                Else
                    iHasCount = True
                End If
            End Set
        End Property

        Public ReadOnly Property IsActive() As Boolean
            Get
                Return (iActive)
            End Get
        End Property

        Public ReadOnly Property HasCount() As Boolean
            Get
                Return (iHasCount)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Explicit offsets overlay the fields. On a little-endian machine R1 is the low half of Count
    ''' and R0 is the high half, so Count = R0 × 65536 + (R1 read as unsigned). For example, R0 = 1
    ''' and R1 = 2 give 65538.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit, Pack:=1)>
    Structure strucPacket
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
    End Structure

    ''' <summary>
    ''' Builds the status and command tables only. No port is opened, so Initport must be called
    ''' before any register access.
    ''' </summary>
    Public Sub New()
        InitializeStatus()
        lstCommands = clsCommands.BuildList()
    End Sub


    Public ReadOnly Property ListCommands() As ObservableCollection(Of clsCommands)
        Get
            Return (lstCommands)
        End Get
    End Property

    ''' <summary>
    ''' The Base values set the category byte: &amp;H100 for EEPROM, &amp;H200 for hardware,
    ''' &amp;H300 for sensor and &amp;H400 for command errors. The 16 entries in this order line up
    ''' with the error-count registers.
    ''' </summary>
    Private Sub InitializeStatus()
        Dim Base As Short
        Base = &H100
        lstStatus.Add(New clsStatus(1 Or Base, "EEPROM Init", 0))
        lstStatus.Add(New clsStatus(2 Or Base, "EEPROM Checksum", 0))
        lstStatus.Add(New clsStatus(3 Or Base, "EEPROM CS Low Bank", 0))
        lstStatus.Add(New clsStatus(4 Or Base, "EEPROM CS High Bank", 0))
        lstStatus.Add(New clsStatus(5 Or Base, "EEPROM Bad Value", 0))
        Base = &H200
        lstStatus.Add(New clsStatus(1 Or Base, "Bad Hardware", 0))
        lstStatus.Add(New clsStatus(2 Or Base, "Bad Firmware", 0))
        lstStatus.Add(New clsStatus(3 Or Base, "Voltage Reference", 0))
        lstStatus.Add(New clsStatus(4 Or Base, "Voltage 24V low", 0))
        Base = &H300
        lstStatus.Add(New clsStatus(2 Or Base, "Sensor Disconnect", 0))
        Base = &H400
        lstStatus.Add(New clsStatus(1 Or Base, "CMD Unknown Function", 0))
        lstStatus.Add(New clsStatus(2 Or Base, "CMD Unknown Register", 0))
        lstStatus.Add(New clsStatus(3 Or Base, "CMD Wrong Register Count", 0))
        lstStatus.Add(New clsStatus(4 Or Base, "CMD Wrong Device Addr", 0))
        lstStatus.Add(New clsStatus(5 Or Base, "CMD Wrong Value", 0))
        lstStatus.Add(New clsStatus(6 Or Base, "CMD Checksum", 0))
    End Sub

    Public ReadOnly Property StatusList() As List(Of clsStatus)
        Get
            Return (lstStatus)
        End Get
    End Property

    ''' <summary>
    ''' Copies the first NumRegs values of the shared Registers buffer into the status entries by
    ''' position. NumRegs above lstStatus.Count (16) would index past the list and throw.
    ''' </summary>
    Private Sub StatusRefreshList(ByVal Regsiters() As Short, ByVal NumRegs As Short)
        Dim i As Integer
        For i = 0 To NumRegs - 1
            lstStatus(i).ErrorCount = Registers(i)
        Next
    End Sub

    ''' <summary>
    ''' An indexed property that returns an error status description based on the error number.
    ''' </summary>
    ''' <param name="ErrNum">Error number corresponding to a status.</param>
    ''' <value>A text string associated with the error number.</value>
    ''' <returns>A text string associated with the error number.</returns>
    Default Public ReadOnly Property StatusGetDescription(ByVal ErrNum As Short) As String
        Get
            ' Linear search that returns the first description whose Number matches, for example
            ' &H204 gives "Voltage 24V low". Because it is the default property, it can be called
            ' as obj(&H204). An unknown number returns "".
            For Each Item As clsStatus In lstStatus
                If ErrNum = Item.Number Then
                    Return (Item.Description)
                End If
            Next
            Return ("")
        End Get
    End Property


    ''' <summary>
    ''' Initializes the serial communications port.
    ''' </summary>
    Private Sub InitializePort()
        ' The control is created once and reused. Calling Initport again closes the open port
        ' before applying the new settings, so the same object can move to another port.
        If WSMBS1 Is Nothing Then
            WSMBS1 = New WSMBS.WSMBSControl
        Else
            WSMBS1.Close()
        End If

        ' Settings come from iBaudrate and iComPortName, so Initport(PortName, Baudrate) must
        ' store them before this runs. Parity is none, stop bits 1, RTU framing, and a response
        ' timeout of 200.
        WSMBS1.BaudRate = iBaudrate
        WSMBS1.PortName = iComPortName
        WSMBS1.Mode = WSMBS.Mode.RTU
        WSMBS1.Parity = WSMBS.Parity.None
        WSMBS1.ResponseTimeout = 200
        WSMBS1.StopBits = 1
        WSMBS1.LicenseKey("YOUR-LICENSE-KEY")
        ' Only the open result is recorded here. iIsConnected is left alone; IsUnitReady must
        ' succeed before IsConnected reports True.
        Result = WSMBS1.Open
        If Result <> WSMBS.Result.Success Then
            iComPortOpen = False
        Else
            iComPortOpen = True
        End If

    End Sub

    ''' <summary>
    ''' Initializes the COM port.
    ''' </summary>
    Public Sub Initport()
        InitializePort()
    End Sub

    ''' <summary>
    ''' Overloaded version of Initport that is given the new PortName and BaudRate.
    ''' </summary>
    ''' <param name="PortName">Portname COM1, COM2, etc.</param>
    ''' <param name="Baudrate">Baudrate 9600, 57600, etc.</param>
    Public Sub Initport(ByVal PortName As String, ByVal Baudrate As Integer)
        ' The name and speed are stored before opening, so the properties show the requested
        ' values even when Open fails.
        iComPortName = PortName
        iBaudrate = Baudrate
        InitializePort()
    End Sub

    ''' <summary>
    ''' Closes the COM port.
    ''' </summary>
    Public Sub Close()
        ' The flags are cleared before the call, so the object reports closed even when WSMBS1 is
        ' Nothing and Close throws. That exception is swallowed.
        Try
            iIsConnected = False
            iComPortOpen = False
            WSMBS1.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Close the current COM port and declare it closed.
    ''' </summary>
    Private Sub SwitchPort()
        ' Closes the port only. A later Initport call is needed to open another.
        Close()
    End Sub

    ''' <summary>
    ''' Return the peripheral device's address.
    ''' </summary>
    Public Property DeviceAddress As Byte
        Get
            Return (iDeviceAddress)
        End Get
        Set(value As Byte)
            ' Takes effect from the next transfer. It does not write to the device.
            iDeviceAddress = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the COM port name.
    ''' </summary>
    ''' <value>Port Name</value>
    Public Property ComPortName As String
        Get
            Return (iComPortName)
        End Get
        Set(value As String)
            ' Stores the name only. PortAvailable copies WSMBS1.PortName back into this field at
            ' the start of every transfer, so a value set here without Initport is replaced at the
            ' next access.
            iComPortName = value
        End Set
    End Property

    ''' <summary>
    ''' Return the current baudrate.
    ''' </summary>
    Public Property Baudrate As Integer
        Get
            Return (iBaudrate)
        End Get
        Set(value As Integer)
            ' Stored only; the open port keeps its speed until Initport runs again.
            iBaudrate = value
        End Set
    End Property

    ''' <summary>
    ''' ParameterChanged event generation preference
    ''' </summary>
    ''' <value>True if event is to be generated, false if not.</value>
    Public Property EventReport As Boolean
        Get
            Return (DoEventReport)
        End Get
        Set(Value As Boolean)
            ' When True, ReportRegisterWrite raises ParameterChanged after each single- or
            ' double-register write. Coil writes and multi-register writes never report.
            DoEventReport = Value
        End Set
    End Property

    ''' <summary>
    ''' Verifies that the device answers on the port.
    ''' </summary>
    ''' <returns>Returns false if the device did not answer.</returns>
    Public Function IsUnitReady() As Boolean
        ' A successful read of the status register counts as connected; the value read is not
        ' checked. A read that is skipped (no port, or busy) leaves the failure set here.
        Timeout = False
        Result = WSMBS.Result.ISCLOSED
        ' Any read on an open port answers the question. Only the library result is used, not the
        ' status value.
        GetSingleRegister(MoBs.R000_Status)
        iIsConnected = (Result = WSMBS.Result.Success)
        Return (iIsConnected)
    End Function

    ''' <summary>
    ''' Returns the Status kept by the last status-reading call. No new transfer happens here.
    ''' </summary>
    Public ReadOnly Property Sys_Stat As Integer
        Get
            Return (Status)
        End Get
    End Property

    Public ReadOnly Property Sys_Level As Integer
        Get
            Return (AmplitudeLevel)
        End Get
    End Property

    ''' <summary>
    ''' Runs two blocking reads in turn, first the angle register, then the status register. A
    ''' failed read returns "err", TryParse then stores 0, and a status of 0 after a non-zero one
    ''' raises StatusChanged.
    ''' </summary>
    Public Sub R001_AngleAsync()
        Integer.TryParse(R001_Angle, Angle)
        Integer.TryParse(R000_SystemStatus, Status)
        If Status <> LastStatus Then RaiseEvent StatusChanged(Status)
        LastStatus = Status
    End Sub

    ''' <summary>
    ''' Returns RcvString. It is "err" after a failed read, and when the read is skipped it is
    ''' whatever an earlier read left.
    ''' </summary>
    Public ReadOnly Property R001_Angle() As String
        Get
            GetSingleRegister(MoBs.R001_Angle)
            Return (RcvString)
        End Get
    End Property

    Public ReadOnly Property R002_Amplitude() As String
        Get
            GetSingleRegister(MoBs.R002_Amplitude)
            Return (RcvString)
        End Get
    End Property

    ''' <summary>
    ''' The setter parses with Val and floors with Int, so "12.7" sends 12, "-3.5" sends -4 and
    ''' "abc" sends 0. Results outside the Short range throw OverflowException when passed to
    ''' SendSingleRegister.
    ''' </summary>
    Public Property R003_SetPosition() As String
        Get
            GetSingleRegister(MoBs.R003_Set_Pos)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R003_Set_Pos, Int(Val(value)))
        End Set
    End Property

    ''' <summary>
    ''' One request reads status and angle together from address 0. A failed read exits early and
    ''' leaves Status, Angle and LastStatus unchanged. GetMultiRegister skips the ComActive wait and
    ''' ComAnalysis, so RcvString and Timeout stay as they were.
    ''' </summary>
    Public Sub R000_Pos_Stat_Async()
        GetMultiRegister(&H0, 2)
        If Result <> WSMBS.Result.Success Then Exit Sub

        Status = Registers(0)
        Angle = Registers(1)

        If (Status <> LastStatus) Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Status
    End Sub

    ''' <summary>
    ''' The same single request as R000_Pos_Stat_Async, extended to three registers so the amplitude
    ''' arrives in the same reply.
    ''' </summary>
    Public Sub R000_Stat_Angle_Lvl_Async()
        GetMultiRegister(&H0, 3)
        If Result <> WSMBS.Result.Success Then Exit Sub

        Status = Registers(0)
        Angle = Registers(1)
        AmplitudeLevel = Registers(2)
        If (Status <> LastStatus) Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Status
    End Sub

    ''' <summary>
    ''' Four registers in one request; the fourth becomes PosRaw. Nothing changes on failure.
    ''' </summary>
    Public Sub R000_Stat_Angle_Lvl_Pos_Async()
        GetMultiRegister(&H0, 4)
        If Result <> WSMBS.Result.Success Then Exit Sub

        Status = Registers(0)
        Angle = Registers(1)
        AmplitudeLevel = Registers(2)
        PosRaw = Registers(3)
        If (Status <> LastStatus) Then
            RaiseEvent StatusChanged(Status)
        End If
        LastStatus = Status
    End Sub

    Public ReadOnly Property R002_PositionAngle() As String
        Get
            ' A busy port skips the read and leaves these two as set here.
            Result = WSMBS.Result.RESPONSE_TIMEOUT
            RcvString = "err"
            GetSingleRegister(MoBs.R001_Angle)
            ' A failed or skipped read returns "err" and leaves Angle as it was.
            If Result <> WSMBS.Result.Success Then Return (RcvString)
            ' RegValue comes from a signed Short, so a register holding &HFFFF reads as "-1" and
            ' sets Angle to -1.
            RcvString = RegValue.ToString("0")
            Angle = RegValue
            Return (RcvString)
        End Get
    End Property

    ''' <summary>
    ''' Reads registers 4 and 5 as one Integer, with register 4 as the high word (see
    ''' GetDoubleRegister).
    ''' </summary>
    Public ReadOnly Property R004_SpeedPeriod() As String
        Get
            GetDoubleRegister(MoBs.R004_Speed_Per)
            Return (RcvString)
        End Get
    End Property

    Public ReadOnly Property R006_SpeedTick() As String
        Get
            GetSingleRegister(MoBs.R006_Speed_Tick)
            Return (RcvString)
        End Get
    End Property

    Public ReadOnly Property R007_SpeedRPM() As String
        Get
            GetSingleRegister(MoBs.R007_Speed_Res)
            Return (RcvString)
        End Get
    End Property

    ''' <summary>
    ''' Reads the 16 counters starting at address 64 in one request and maps them onto the status
    ''' entries in order. After a failed read every entry keeps its previous count.
    ''' </summary>
    Public Sub R040_ErrorCounts()
        GetMultiRegister(MoBs.R040_Errors, 16)
        If Result <> WSMBS.Result.Success Then Exit Sub
        StatusRefreshList(Registers, 16)
    End Sub

    Public Property R100_PositionSet() As String
        Get
            GetSingleRegister(MoBs.R100_SetNewPos)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R100_SetNewPos, Int(Val(value)))
        End Set
    End Property

    Public Property R101_PositionOffset() As String
        Get
            GetSingleRegister(MoBs.R101_GetPosOfs)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R101_GetPosOfs, Int(Val(value)))
        End Set
    End Property

    Public Property R200_VoltMode() As String
        Get
            ' The event carries Registers(0) as it is after the call, without checking Result.
            GetSingleRegister(MoBs.R200_VoltageMode)
            RaiseEvent VoltageModeChanged(Registers(0))
            Return (RcvString)
        End Get
        Set(value As String)
            ' The event is raised with the requested value once the write call returns, whatever
            ' the write result.
            SendSingleRegister(MoBs.R200_VoltageMode, Int(Val(value)))
            RaiseEvent VoltageModeChanged(Int(Val(value)))
        End Set
    End Property

    Public Property R201_VoltScale() As String
        Get
            GetSingleRegister(MoBs.R201_VoltageScale)
            ' Val("err") is 0, so a failed read raises VoltageScaleChanged with 0.
            RaiseEvent VoltageScaleChanged(Int(Val(RcvString)))
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R201_VoltageScale, Int(Val(value)))
            RaiseEvent VoltageScaleChanged(Int(Val(value)))
        End Set
    End Property

    Public Property R202_CurrentMode() As String
        Get
            GetSingleRegister(MoBs.R202_CurrentMode)
            RaiseEvent CurrentModeChanged(Registers(0))
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R202_CurrentMode, Int(Val(value)))
            RaiseEvent CurrentModeChanged(Int(Val(value)))
        End Set
    End Property

    Public Property R203_CurrentScale() As String
        Get
            GetSingleRegister(MoBs.R203_CurrentScale)
            ' As with R201_VoltScale, a failed read reports 0 through the event.
            RaiseEvent CurrentScaleChanged(Int(Val(RcvString)))
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R203_CurrentScale, Int(Val(value)))
            RaiseEvent CurrentScaleChanged(Int(Val(value)))
        End Set
    End Property

    Public Property R204_Filter() As String
        Get
            GetSingleRegister(MoBs.R204_Filter)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R204_Filter, Int(Val(value)))
        End Set
    End Property

    ''' <summary>
    ''' The value read is clamped into 0..1 and the clamp is written back into Registers(0), so 5
    ''' returns 1 and -2 returns 0. CShort in the setter throws for values outside the Short range.
    ''' </summary>
    Public Property R205_Reset_Mode() As Integer
        Get
            GetSingleRegister(MoBs.R205_ResetMode)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return (Registers(0))
        End Get
        Set(value As Integer)
            SendSingleRegister(MoBs.R205_ResetMode, CShort(value))
        End Set
    End Property

    Public Property R206_ResetValue() As String
        Get
            GetSingleRegister(MoBs.R206_PresetValue)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R206_PresetValue, Int(Val(value)))
        End Set
    End Property

    Public Property R207_Direction() As Integer
        Get
            GetSingleRegister(MoBs.R207_TurnDirection)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return (Registers(0))
        End Get
        Set(value As Integer)
            SendSingleRegister(MoBs.R207_TurnDirection, CShort(value))
        End Set
    End Property

    ''' <summary>
    ''' The set points span two registers. The setter sends the value as a 32-bit Integer, high word
    ''' first, and Int(Val(value)) outside the Integer range throws.
    ''' </summary>
    Public Property R230_SetPoint1_ON() As String
        Get
            GetDoubleRegister(MoBs.R230_SetPoint1ON)
            Return (RcvString)
        End Get
        Set(value As String)
            SendDoubleRegister(MoBs.R230_SetPoint1ON, Int(Val(value)))
        End Set
    End Property

    Public Property R232_SetPoint1_OFF() As String
        Get
            GetDoubleRegister(MoBs.R232_SetPoint1OFF)
            Return (RcvString)
        End Get
        Set(value As String)
            SendDoubleRegister(MoBs.R232_SetPoint1OFF, Int(Val(value)))
        End Set
    End Property

    Public Property R234_SetPoint2_ON() As String
        Get
            GetDoubleRegister(MoBs.R234_SetPoint2ON)
            Return (RcvString)
        End Get
        Set(value As String)
            SendDoubleRegister(MoBs.R234_SetPoint2ON, Int(Val(value)))
        End Set
    End Property

    Public Property R236_SetPoint2_OFF() As String
        Get
            GetDoubleRegister(MoBs.R236_SetPoint2OFF)
            Return (RcvString)
        End Get
        Set(value As String)
            SendDoubleRegister(MoBs.R236_SetPoint2OFF, Int(Val(value)))
        End Set
    End Property

    ''' <summary>
    ''' The bit weights 1, 2, 4, 8 and 16 each mark one flag in the bit-field register.
    ''' </summary>
    Private Enum Reg334Mask As Integer
        Preset = 1
        Direction = 2
        Duplex = 4
        SSIMode = 8
        PowerDown = 16
    End Enum

    Public ReadOnly Property R334_EEBitFields() As Boolean
        Get
            GetSingleRegister(MoBs.R334_BitField)
            ' Reports only whether any bit is set. A failed read gives "err", which Val turns into
            ' 0, so it returns False just as for an all-clear register.
            Return (Val(RcvString) <> 0)
        End Get
    End Property

    Public Property R238_SetTalker() As Integer
        Get
            GetSingleRegister(MoBs.R238_SetTalker)
            Return (Registers(0))
        End Get
        Set(value As Integer)
            ' The Integer is narrowed to Short on the way into SendSingleRegister, so values
            ' outside -32768..32767 throw.
            SendSingleRegister(MoBs.R238_SetTalker, value)
        End Set
    End Property

    Public Property R104_DevAddress() As String
        Get
            GetSingleRegister(MoBs.R104_DevAddr)
            Return (RcvString)
        End Get
        Set(value As String)
            ' Writes the device's address register only. This class keeps sending to DeviceAddress
            ' until that property is changed.
            SendSingleRegister(MoBs.R104_DevAddr, Int(Val(value)))
        End Set
    End Property

    Public Sub R105_SetNormalMode()
        ' Codes 0 to 3 go to the same register, in the same order as the OpMode values.
        SendSingleRegister(MoBs.R105_OperatingMode, 0)
    End Sub

    Public Sub R105_SetCalMode()
        SendSingleRegister(MoBs.R105_OperatingMode, 1)
    End Sub

    Public Sub R105_SetDdebugMode()
        SendSingleRegister(MoBs.R105_OperatingMode, 2)
    End Sub

    Public Sub R105_SetRAWOutMode()
        SendSingleRegister(MoBs.R105_OperatingMode, 3)
    End Sub

    Public ReadOnly Property R106_Temperature() As String
        Get
            GetSingleRegister(MoBs.R106_Temperature)
            Return (RcvString)
        End Get
    End Property

    Public Sub FC51_DeviceReset()
        ' Coil commands write coil addresses 1 to 6 with True. Unlike register writes, they never
        ' raise ParameterChanged.
        SendSingleCoil(1, True)
    End Sub

    Public Sub FC52_SaveEEPROM()
        SendSingleCoil(2, True)
    End Sub

    Public Sub FC53_RestoreEEPROM()
        SendSingleCoil(3, True)
    End Sub

    Public Sub FC54_RestoreFactoyValues()
        SendSingleCoil(4, True)
    End Sub

    Public Sub FC55_ClearStatus()
        SendSingleCoil(5, True)
    End Sub

    Public Sub FC56_ClearErrorCount()
        SendSingleCoil(6, True)
    End Sub

    Public ReadOnly Property R000_SystemStatus() As String
        Get
            GetSingleRegister(MoBs.R000_Status)
            Return (RcvString)
        End Get
    End Property

    Public ReadOnly Property R400_DeviceName() As String
        Get
            ' Four registers are decoded as eight characters by GetTextRegister.
            GetTextRegister(MoBs.R400_DeviceName)
            Return (RcvString)
        End Get
    End Property

    Public ReadOnly Property R404_Version() As String
        Get
            GetTextRegister(MoBs.R404_Version)
            Return (RcvString)
        End Get
    End Property

    Public Property R408_SerialNumber() As String
        Get
            ' The getter returns the register pair as stored, with no division by 256.
            GetDoubleRegister(MoBs.R408_SerialNumber)
            Return (RcvString)
        End Get
        Set(value As String)
            Dim UnscaledValue As Integer

            ' Strings longer than nine characters become "0". Values below 100000 are multiplied
            ' by 256; anything else is sent as 0. For example "12345" sends 3160320, and "-5"
            ' sends -1280 because negatives also pass the test.
            If value.Length > 9 Then value = "0"
            UnscaledValue = CInt(Val(value))
            If UnscaledValue < 100000 Then
                UnscaledValue *= 256
            Else
                UnscaledValue = 0
            End If
            SendDoubleRegister(MoBs.R408_SerialNumber, UnscaledValue)
        End Set
    End Property

    Public Property R130_ScanStart() As String
        Get
            GetSingleRegister(MoBs.R130_ScanStart)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R130_ScanStart, Int(Val(value)))
        End Set
    End Property

    Public Property R132_VoltOutOffset() As String
        Get
            GetSingleRegister(MoBs.R132_VoltageOffset)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R132_VoltageOffset, Int(Val(value)))
        End Set
    End Property

    Public Property R133_VoltGainPositive() As String
        Get
            GetSingleRegister(MoBs.R133_VoltGainPos)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R133_VoltGainPos, Int(Val(value)))
        End Set
    End Property

    Public Property R134_VoltGainNegative() As String
        Get
            GetSingleRegister(MoBs.R134_VoltGainNeg)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R134_VoltGainNeg, Int(Val(value)))
        End Set
    End Property

    Public Property R135_CurrentGain() As String
        Get
            GetSingleRegister(MoBs.R135_CurrentGain)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R135_CurrentGain, Int(Val(value)))
        End Set
    End Property

    Public Property R136_MaximumTurns() As String
        Get
            GetSingleRegister(MoBs.R136_MaxTurns)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R136_MaxTurns, Int(Val(value)))
        End Set
    End Property

    Public Property R137_Resolution() As String
        Get
            GetSingleRegister(MoBs.R137_Resolution)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R137_Resolution, Int(Val(value)))
        End Set
    End Property

    Public Property R138_SSIBaudRate() As String
        Get
            GetSingleRegister(MoBs.R138_SSIBaudRate)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R138_SSIBaudRate, Int(Val(value)))
        End Set
    End Property

    ''' <summary>
    ''' Returns the low nibble capped at 4, so &amp;H93 gives 3 and &amp;H0F gives 4.
    ''' </summary>
    Public Function ComBaudrateFromByte(ByVal ModComByte As Integer) As Integer
        Dim Temp As Integer
        Temp = ModComByte And &HF
        If Temp > 4 Then Temp = 4
        Return (Temp)
    End Function

    ''' <summary>
    ''' Extracts bits 4 and 5, so &amp;H93 gives 1.
    ''' </summary>
    Public Function ComParityFromByte(ByVal ModComByte As Integer) As Integer
        Return (ModComByte And &H30) >> 4
    End Function

    ''' <summary>
    ''' Extracts bit 7, so &amp;H93 gives 1.
    ''' </summary>
    Public Function ComStopFromByte(ByVal ModComByte As Integer) As Integer
        Return (ModComByte And &H80) >> 7
    End Function

    ''' <summary>
    ''' Packs the baud code, parity and stop bit, then writes the result straight to the com-setup
    ''' register. For example (3, 1, 1) gives 3 Or &amp;H10 Or &amp;H80 = &amp;H93 = 147, the
    ''' inverse of the three decoders above.
    ''' </summary>
    Public Function ComParsToByte(ByVal Baudrate As Integer, ByVal Parity As Integer, ByVal StopBit As Integer) As Integer
        Dim Temp As Integer
        Temp = (Baudrate And &HF) Or (((Parity << 4) And &H30) Or ((StopBit << 7) And &H80))
        R139_ComBaudRate = Temp
        Return (Temp)
    End Function

    ''' <summary>
    ''' The getter returns the raw byte; ComBaudrateFromByte, ComParityFromByte and ComStopFromByte
    ''' split it.
    ''' </summary>
    Public Property R139_ComBaudRate As Integer
        Get
            GetSingleRegister(MoBs.R139_ComSetup)
            Return (Registers(0))
        End Get
        Set(value As Integer)
            SendSingleRegister(MoBs.R139_ComSetup, value)
        End Set
    End Property

    Public ReadOnly Property R13A_Get24V() As String
        Get
            GetSingleRegister(MoBs.R13A_Volt24)
            ' Divides Registers(0) by 100 and formats it in the current culture, so 2410 becomes
            ' "24.10". The buffer is used as it is after the call, without checking Result.
            Return ((Registers(0) / 100).ToString("0.00"))
        End Get
    End Property

    Public Property R13B_CalProgress() As String
        Get
            GetSingleRegister(MoBs.R13B_CalProgress)
            Return (RcvString)
        End Get
        Set(value As String)
            SendSingleRegister(MoBs.R13B_CalProgress, Int(Val(value)))
        End Set
    End Property

    Public Property R13D_SerialMode() As Integer
        Get
            GetSingleRegister(MoBs.R13D_SerialMode)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return (Registers(0))
        End Get
        Set(value As Integer)
            SendSingleRegister(MoBs.R13D_SerialMode, CShort(value))
        End Set
    End Property

    Public Property R13E_SSIMode() As Integer
        Get
            GetSingleRegister(MoBs.R13E_SSIMode)
            If Registers(0) > 1 Then Registers(0) = 1
            If Registers(0) < 0 Then Registers(0) = 0
            Return (Registers(0))
        End Get
        Set(value As Integer)
            SendSingleRegister(MoBs.R13E_SSIMode, CShort(value))
        End Set
    End Property

    Public Function R300_ADCRead(ByVal Channel As Integer) As Integer
        Dim RegLoc As Integer
        ' Channel is an offset from &H300, so channels 0 to 3 reach the four ADC registers in the
        ' command table. The thread then pauses 2 ms before returning the raw register value.
        RegLoc = MoBs.R300_ADC_RatioA + Channel
        GetSingleRegister(RegLoc)
        System.Threading.Thread.Sleep(2)
        Return (Registers(0))
    End Function

    Public ReadOnly Property R330_DACRead(ByVal Channel As String) As String
        Get
            Dim RegLoc As Integer
            ' The string Channel is converted to a number for the addition, so "2" reaches &H332.
            ' A non-numeric string throws InvalidCastException.
            RegLoc = MoBs.R330_DAC1CHAN1 + Channel
            GetSingleRegister(RegLoc)
            System.Threading.Thread.Sleep(2)
            Return (RcvString)
        End Get
    End Property

    Public WriteOnly Property R330_DACWrite(ByVal Channel As String) As String
        Set(value As String)
            Dim RegLoc As Integer
            RegLoc = MoBs.R330_DAC1CHAN1 + Channel
            ' The string value is converted to Short when passed. Non-numeric text throws
            ' InvalidCastException, and out-of-range numbers throw OverflowException.
            SendSingleRegister(RegLoc, value)
            System.Threading.Thread.Sleep(1)
        End Set
    End Property

    ''' <summary>
    ''' Sends 16 pages of 64 values, 1024 in all, each to the same register address. CalDat must
    ''' hold at least 1024 elements. A non-zero Result stops the loop before the next page.
    ''' </summary>
    Public Sub R800_SetCalData(ByVal CalDat() As Short)
        Dim i As Integer
        Dim Pag As Integer
        For Pag = 0 To 15
            For i = 0 To 63
                Registers(i) = CalDat(i + (64 * Pag))
            Next i
            SendMultiRegister(MoBs.R800_SendCalData, 64)
            If Result <> 0 Then Exit Sub
            ' DoEvents lets UI handlers run between pages, and they can start other transfers
            ' because ComActive is already clear at this point. CalDataWrite then reports the
            ' 1-based page number, and a 300 ms pause follows before the next page.
            Application.DoEvents()
            RaiseEvent CalDataWrite(Pag + 1)
            System.Threading.Thread.Sleep(300)
        Next Pag
    End Sub

    ''' <summary>
    ''' Sends only CalDat(0) to CalDat(63), as one page, with no progress event or pause.
    ''' </summary>
    Public Sub R800_SetCalDataSingle(ByVal CalDat() As Short)
        Dim i As Integer
        For i = 0 To 63
            Registers(i) = CalDat(i)
        Next i
        SendMultiRegister(MoBs.R800_SendCalData, 64)
    End Sub

    Public Property R105_OperatingMode() As String
        Get
            GetSingleRegister(MoBs.R105_OperatingMode)
            Return (RcvString)
        End Get
        Set(value As String)
            ' The string is converted to Short on the call, with the same exceptions as
            ' R330_DACWrite.
            SendSingleRegister(MoBs.R105_OperatingMode, value)
        End Set
    End Property

    Public Property R999_BadStuff(ByVal Bad As Integer) As String
        Get
            ' Values 0, 1 and 2 each pick one request. Any other value sends nothing and returns
            ' the previous RcvString.
            Select Case Bad
                Case 0
                    GetSingleRegister(MoBs.R999_BadReg)
                Case 1
                    GetDoubleRegister(0)
                Case 2
                    SendSingleCoil(MoBs.FC59_UnknownFunction, True)
            End Select
            Return (RcvString)
        End Get
        Set(Value As String)
            SendSingleRegister(MoBs.R999_BadReg, Value)
        End Set
    End Property

    ''' <summary>
    ''' Connects to the event handler so it can raise events when a COM issue has occurred and
    ''' aborts the current operation.
    ''' </summary>
    ''' <param name="ex">Exception due to error</param>
    ''' <remarks>This is not particularly useful, but allows the user
    ''' a way to handle a broken connexion situation.</remarks>
    Private Sub AccessError(ByVal ex As System.Exception)
        ' Any exception during a transfer raises Disconnected, but iIsConnected is cleared only
        ' when WSMBS1 is Nothing. The assignment that threw never completed, so Result is set to
        ' a failure here, and ComAnalysis then reports it.
        Result = WSMBS.Result.ISCLOSED
        If (WSMBS1 Is Nothing) Then iIsConnected = False
        RaiseEvent Disconnected()

    End Sub

    ''' <summary>
    ''' Called right after WriteMultipleRegisters returns, even if the write failed. It is skipped
    ''' only when the call throws.
    ''' </summary>
    Private Sub ReportRegisterWrite(ByVal Register As Integer)
        If DoEventReport Then
            RaiseEvent ParameterChanged(Register)
        End If
    End Sub

    ''' <summary>
    ''' OK to change com port if not NULL
    ''' </summary>
    ''' <returns>True if the COM port variable is not null.</returns>
    Private Function PortAvailable() As Boolean
        ' Returns False only when reading WSMBS1.PortName throws, which is the case while WSMBS1
        ' is Nothing. It also copies the live port name into ComPortName.
        PortAvailable = True
        Try
            ComPortName = WSMBS1.PortName
        Catch ex As Exception
            Return (False)
        End Try

    End Function

    ''' <summary>
    ''' Checks the comportbusy flag to see if it is free to access the serial
    ''' port or the timeout has been exceeded.
    ''' </summary>
    ''' <returns>True when the timeout has occured and false when the port is ready.</returns>
    Private Function ComIsBusy() As Boolean
        ' Polls the busy flag every 5 ms, up to 100 times, which is about 500 ms. It returns True
        ' when the flag is still set after that. Callers then exit without a transfer, without
        ' touching Result or RcvString, and without raising any event.
        Dim Counter As Integer
        While ComActive And Counter < 100
            System.Threading.Thread.Sleep(5)
            Counter += 1
        End While
        If (ComActive) Then
            Return (True)
        Else
            Return (False)
        End If
    End Function
    ''' <summary>
    ''' Returns the contents of the specified registers as a text string.
    ''' </summary>
    ''' <param name="RegAddress">Holding register start address.</param>
    Private Sub GetTextRegister(ByVal RegAddress As UShort)
        ' Eight bytes hold four registers and eight characters hold the decoded text.
        Dim RegArray(7) As Byte
        Dim StrArray(7) As Char
        Dim i As Integer
        If Not PortAvailable() Then Exit Sub
        If (ComIsBusy()) Then Exit Sub
        ComActive = True

        Try
            ' If the call throws, AccessError sets Result to a failure, so the decode below is
            ' skipped and ComAnalysis stores "err".
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 4, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try

        If Result = WSMBS.Result.Success Then
            For i = 0 To 3
                ' Masking the widened Short with &HFFFF gives 0..65535, so the high byte comes
                ' first. Registers &H4142 and &H4300 followed by zeros decode as "ABC" once the
                ' trailing NULs are trimmed. NULs inside the text are kept.
                RegArray(i * 2) = CInt((Registers(i) And &HFFFF) \ 256)
                RegArray((i * 2) + 1) = CInt((Registers(i) And &HFFFF) Mod 256)
            Next i
            RegisterValue = ""
            For i = 0 To 7
                RegisterValue &= Convert.ToChar(RegArray(i))
            Next i
            RcvString = RegisterValue.TrimEnd(Chr(0))
        End If
        ComAnalysis(Result)
    End Sub

    ''' <summary>
    ''' Overloaded function that returns 32 bit integers in two 16 bit registers.
    ''' </summary>
    ''' <param name="RegAddress">First holding register</param>
    ''' <remarks>RcvString contains the data value.</remarks>
    Private Sub GetDoubleRegister(ByVal RegAddress As UShort)
        If Not PortAvailable() Then Exit Sub
        If (ComIsBusy()) Then Exit Sub
        ComActive = True
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 2, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try

        If Result = WSMBS.Result.Success Then
            ' The first register becomes the high word. Registers 1 and -1 (&HFFFF) give
            ' &H0001FFFF = 131071, while -1 and -2 give -2.
            RegConv.R0 = Registers(0)
            RegConv.R1 = Registers(1)
            RegValue = RegConv.Count   ' create a 32 bit number from two 16 bit numbers.
            RcvString = RegValue.ToString()
        End If
        ComAnalysis(Result)
    End Sub

    ''' <summary>
    ''' Returns the contents of the specified register as a text string.
    ''' </summary>
    ''' <param name="RegAddress">Holding register start address.</param>
    Private Sub GetSingleRegister(ByVal RegAddress As UShort)
        If Not PortAvailable() Then Exit Sub
        If (ComIsBusy()) Then Exit Sub
        ComActive = True
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 1, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try

        If Result = WSMBS.Result.Success Then
            ' Widening keeps the sign, so RcvString can be negative.
            RegValue = Convert.ToInt32(Registers(0))
            RcvString = RegValue.ToString()
        End If
        ComAnalysis(Result)
    End Sub

    ''' <summary>
    ''' Sends a single register.
    ''' </summary>
    ''' <param name="RegAddress">Holding register address</param>
    ''' <param name="value">Number to send.</param>
    ''' <remarks>Register count: ONE (1)</remarks>
    Private Sub SendSingleRegister(ByVal RegAddress As UShort, ByVal value As Short)
        If Not PortAvailable() Then Exit Sub
        If (ComIsBusy()) Then Exit Sub
        ComActive = True

        ' The value is placed in the shared buffer first, so Registers(0) still holds it after the
        ' call.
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
    ''' Sends a 32 bit value to two 16 bit registers.
    ''' </summary>
    ''' <param name="RegAddress">First holding register to write to.</param>
    ''' <param name="value">32 bit number to be written</param>
    ''' <remarks>Register count: TWO (2)</remarks>
    Private Sub SendDoubleRegister(ByVal RegAddress As UShort, ByVal value As Integer)
        If Not PortAvailable() Then Exit Sub
        If (ComIsBusy()) Then Exit Sub
        ComActive = True
        ' The split is the reverse of GetDoubleRegister. 3160320 (&H303900) sends Registers(0) =
        ' 48 and Registers(1) = 14592.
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
    ''' Allows reading or writing to a single coil or discrete address.
    ''' </summary>
    ''' <param name="RegAddress">Coil register address.</param>
    ''' <param name="CoilState">Set or reset.</param>
    Private Sub SendSingleCoil(ByVal RegAddress As UShort, ByVal CoilState As Boolean)
        If Not PortAvailable() Then Exit Sub
        If (ComIsBusy()) Then Exit Sub
        ComActive = True
        Try
            ' Writes one coil on the device at DeviceAddress. The coil state comes from the
            ' caller.
            Result = WSMBS1.WriteSingleCoil(DeviceAddress, RegAddress, CoilState)
        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)

    End Sub

    ''' <summary>
    ''' Reports information regarding the one specified coil of a device.
    ''' </summary>
    ''' <param name="RegAddress">Address of the coil register.</param>
    Private Sub GetSingleCoil(ByVal RegAddress As UShort)
        If Not PortAvailable() Then Exit Sub
        If (ComIsBusy()) Then Exit Sub
        ComActive = True
        Try
            ' The single coil value lands in CoilState(0); nothing else receives it.
            Result = WSMBS1.ReadCoils(DeviceAddress, RegAddress, 1, CoilState)
        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)
    End Sub

    ''' <summary>
    ''' Unlike the other helpers it does not wait on or set ComActive and does not call ComAnalysis.
    ''' A failure therefore leaves RcvString and Timeout unchanged, raises only AckNack, and does
    ''' not fire SendString or ReceiveString.
    ''' </summary>
    Private Sub GetMultiRegister(ByVal RegAddress As UShort, ByVal NumberRegisters As UShort)

        If Not PortAvailable() Then Exit Sub

        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, NumberRegisters, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try

        ' Val turns the Result enum into its number for the event.
        RaiseEvent AckNack(WSMBS1.GetLastErrorString, Val(Result))

    End Sub

    ''' <summary>
    ''' Sends the first NumberRegisters entries of Registers, so callers must fill the buffer before
    ''' calling. No ParameterChanged is raised.
    ''' </summary>
    Private Sub SendMultiRegister(ByVal RegAddress As UShort, ByVal NumberRegisters As UShort)
        If Not PortAvailable() Then Exit Sub
        If (ComIsBusy()) Then Exit Sub
        ComActive = True
        Try
            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, NumberRegisters, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)
    End Sub


    ''' <summary>
    ''' Reads every entry that is not WrtOnly: the name and version entries as text, others by
    ''' RegCount 1 or 2. Entries with other counts, such as the 16-register error entry, are left
    ''' alone. A read skipped because the port is busy copies the previous RcvString into the item.
    ''' </summary>
    Public Sub ReadAll(ByVal Commands As ObservableCollection(Of clsCommands))
        For Each Item As clsCommands In Commands
            If Item.Regs = MoBs.R400_DeviceName And Item.Access <> clsCommands.Mode.WrtOnly Then
                GetTextRegister(Item.Regs)
                Item.Value = RcvString
            ElseIf Item.Regs = MoBs.R404_Version And Item.Access <> clsCommands.Mode.WrtOnly Then
                GetTextRegister(Item.Regs)
                Item.Value = RcvString
            ElseIf Item.Access <> clsCommands.Mode.WrtOnly Then
                If Item.RegCount = 1 Then
                    GetSingleRegister(Item.Regs)
                    Item.Value = RcvString
                ElseIf Item.RegCount = 2 Then
                    GetDoubleRegister(Item.Regs)
                    Item.Value = RcvString
                End If
            End If
        Next

    End Sub

    Public Sub WriteCmd(ByVal Cmd As clsCommands)
        ' Register is the "&H..." text, which converts to a number for the comparison and for
        ' CShort, so "&H104" becomes 260. Only writable entries below &H400 are sent. Value must
        ' be numeric text, or the conversion throws.
        If (Cmd.Access = clsCommands.Mode.ReadWrite Or Cmd.Access = clsCommands.Mode.WrtOnly) Then
            If (Cmd.Register < MoBs.R400_DeviceName) Then
                If (Cmd.RegCount = 1) Then
                    SendSingleRegister(CShort(Cmd.Register), Cmd.Value)
                ElseIf Cmd.RegCount = 2 Then
                    SendDoubleRegister(CShort(Cmd.Register), CInt(Cmd.Value))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' A register descriptor with a bindable Value. Setting Value, Version or Tag raises
    ''' PropertyChanged, so a list bound to ListCommands refreshes when ReadAll fills it.
    ''' </summary>
    Public Class clsCommands
        Implements INotifyPropertyChanged

#Region "Properties"

        Public Enum Mode As Integer
            ReadWrite = 0
            RdOnly = 1
            WrtOnly = 2
            Special = 3
        End Enum

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private iCmd As String
        Private iRegister As Integer
        Private iRegCount As Integer
        Private iMode As Mode
        Private iUser As Boolean
        Private iTag As Object
        Private iVersion As Integer
        ''' <summary>
        ''' Shows "?" until a read fills it. It is Friend, so assigning it directly bypasses
        ''' PropertyChanged.
        ''' </summary>
        Friend iValue As String = "?"

        Public ReadOnly Property Cmd() As String
            Get
                Return (iCmd)
            End Get
        End Property

        Friend ReadOnly Property Regs() As Integer
            Get
                Return (iRegister)
            End Get
        End Property

        Public ReadOnly Property Register() As String
            Get
                ' Pads the hex form to three digits, so 1 gives "&H001" and 260 gives "&H104".
                ' Addresses above &HFFF produce more digits.
                Return ("&H" & Hex(iRegister).PadLeft(3, "0"))
            End Get
        End Property

        Public ReadOnly Property RegCount() As Integer
            Get
                Return (iRegCount)
            End Get
        End Property

        Public ReadOnly Property Access() As Mode
            Get
                Return (iMode)
            End Get
        End Property

        Public ReadOnly Property User() As Boolean
            Get
                Return (iUser)
            End Get
        End Property

        Public Property Value() As String
            Get
                Return (iValue)
            End Get
            Set(value As String)
                iValue = value
                OnPropertyChanged(New PropertyChangedEventArgs("Value"))
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' Returns Value, so a list control that calls ToString shows the last read.
            Return (iValue)
        End Function

        Public Property Version() As Integer
            Get
                Return (iVersion)
            End Get
            Set(value As Integer)
                iVersion = value
                OnPropertyChanged(New PropertyChangedEventArgs("Version"))
            End Set
        End Property

        Public Property Tag() As Object
            Get
                Return (iTag)
            End Get
            Set(value As Object)
                iTag = value
                OnPropertyChanged(New PropertyChangedEventArgs("Tag"))
            End Set
        End Property

        Public Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        Public Shared Function FindItem(ByVal Register As Integer, ByRef lstCommands As ObservableCollection(Of clsCommands)) As clsCommands
            For Each Item As clsCommands In lstCommands
                ' Compares the "&H..." string with an Integer, which converts the hex text to a
                ' number, so FindItem(260, list) matches "&H104". It returns Nothing when no entry
                ' matches.
                If (Item.Register = Register) Then
                    Return (Item)
                End If
            Next
            Return (Nothing)
        End Function

        ''' <summary>
        ''' The order of additions is the display order. The entries with registers 1 to 6 carry the
        ''' names of the coil commands; their numbers match the coil addresses used by the FC5x
        ''' methods.
        ''' </summary>
        Public Shared Function BuildList() As ObservableCollection(Of clsCommands)
            Dim lstComds As New ObservableCollection(Of clsCommands)
            Dim Cmds As clsCommands

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R000_Status
            Cmds.iCmd = MoBs.R000_Status.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            ' Only this first entry gets a Tag; the rest keep Nothing.
            Cmds.Tag = ""
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R001_Angle
            Cmds.iCmd = MoBs.R001_Angle.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R002_Amplitude
            Cmds.iCmd = MoBs.R002_Amplitude.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R003_Set_Pos
            Cmds.iCmd = MoBs.R003_Set_Pos.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R040_Errors
            Cmds.iCmd = MoBs.R040_Errors.ToString()
            Cmds.iMode = Mode.Special
            Cmds.iUser = True
            Cmds.iRegCount = 16
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = 1
            Cmds.iCmd = MoBs.FC51_DeviceReset.ToString()
            Cmds.iMode = Mode.WrtOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = 2
            Cmds.iCmd = MoBs.FC52_SaveEEPROM.ToString()
            Cmds.iMode = Mode.WrtOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = 3
            Cmds.iCmd = MoBs.FC53_RestoreFromEEPROM.ToString()
            Cmds.iMode = Mode.WrtOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = 4
            Cmds.iCmd = MoBs.FC54_RestoreFactory.ToString()
            Cmds.iMode = Mode.WrtOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = 5
            Cmds.iCmd = MoBs.FC55_ClearStatus.ToString()
            Cmds.iMode = Mode.WrtOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = 6
            Cmds.iCmd = MoBs.FC56_ClearErrCount.ToString()
            Cmds.iMode = Mode.WrtOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R400_DeviceName
            Cmds.iCmd = MoBs.R400_DeviceName.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 4
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R404_Version
            Cmds.iCmd = MoBs.R404_Version.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 4
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R408_SerialNumber
            Cmds.iCmd = MoBs.R408_SerialNumber.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 2
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R100_SetNewPos
            Cmds.iCmd = MoBs.R100_SetNewPos.ToString()
            Cmds.iMode = Mode.WrtOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R101_GetPosOfs
            Cmds.iCmd = MoBs.R101_GetPosOfs.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R104_DevAddr
            Cmds.iCmd = MoBs.R104_DevAddr.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R105_OperatingMode
            Cmds.iCmd = MoBs.R105_OperatingMode.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R132_VoltageOffset
            Cmds.iCmd = MoBs.R132_VoltageOffset.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R133_VoltGainPos
            Cmds.iCmd = MoBs.R133_VoltGainPos.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R134_VoltGainNeg
            Cmds.iCmd = MoBs.R134_VoltGainNeg.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R135_CurrentGain
            Cmds.iCmd = MoBs.R135_CurrentGain.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R138_SSIBaudRate
            Cmds.iCmd = MoBs.R138_SSIBaudRate.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R139_ComSetup
            Cmds.iCmd = MoBs.R139_ComSetup.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R13A_Volt24
            Cmds.iCmd = MoBs.R13A_Volt24.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R13B_CalProgress
            Cmds.iCmd = MoBs.R13B_CalProgress.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R13D_SerialMode
            Cmds.iCmd = MoBs.R13D_SerialMode.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R13E_SSIMode
            Cmds.iCmd = MoBs.R13E_SSIMode.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R200_VoltageMode
            Cmds.iCmd = MoBs.R200_VoltageMode.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R201_VoltageScale
            Cmds.iCmd = MoBs.R201_VoltageScale.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R202_CurrentMode
            Cmds.iCmd = MoBs.R202_CurrentMode.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R203_CurrentScale
            Cmds.iCmd = MoBs.R203_CurrentScale.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R204_Filter
            Cmds.iCmd = MoBs.R204_Filter.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R205_ResetMode
            Cmds.iCmd = MoBs.R205_ResetMode.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R206_PresetValue
            Cmds.iCmd = MoBs.R206_PresetValue.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R207_TurnDirection
            Cmds.iCmd = MoBs.R207_TurnDirection.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R230_SetPoint1ON
            Cmds.iCmd = MoBs.R230_SetPoint1ON.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 2
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R232_SetPoint1OFF
            Cmds.iCmd = MoBs.R232_SetPoint1OFF.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 2
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R234_SetPoint2ON
            Cmds.iCmd = MoBs.R234_SetPoint2ON.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 2
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R236_SetPoint2OFF
            Cmds.iCmd = MoBs.R236_SetPoint2OFF.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = True
            Cmds.iRegCount = 2
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R300_ADC_RatioA
            Cmds.iCmd = MoBs.R300_ADC_RatioA.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R301_ADC_RatioB
            Cmds.iCmd = MoBs.R301_ADC_RatioB.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R302_ADC_SRCPWR
            Cmds.iCmd = MoBs.R302_ADC_SRCPWR.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R303_ADC_V24
            Cmds.iCmd = MoBs.R303_ADC_V24.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R330_DAC1CHAN1
            Cmds.iCmd = MoBs.R330_DAC1CHAN1.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R331_DAC1CHAN2
            Cmds.iCmd = MoBs.R331_DAC1CHAN2.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R332_DAC1CHAN3
            Cmds.iCmd = MoBs.R332_DAC1CHAN3.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R333_DAC1CHAN4
            Cmds.iCmd = MoBs.R333_DAC1CHAN4.ToString()
            Cmds.iMode = Mode.ReadWrite
            Cmds.iUser = False
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Cmds = New clsCommands()
            Cmds.iRegister = MoBs.R334_BitField
            Cmds.iCmd = MoBs.R334_BitField.ToString()
            Cmds.iMode = Mode.RdOnly
            Cmds.iUser = True
            Cmds.iRegCount = 1
            Cmds.iVersion = 1000
            lstComds.Add(Cmds)

            Return (lstComds)
        End Function

#End Region
    End Class

#Region "Error Detection and Port Management"

    ''' <summary>
    ''' If the port is closed, then the error is sinmpy ignored as it would have
    ''' been reported in the first place when trying to detect the device
    ''' </summary>
    Private Sub ComAnalysis(ByVal Result As WSMBS.Result)
        ' The parameter shadows the Result field. Any non-zero result replaces RcvString with
        ' "err" and sets the sticky Timeout flag.
        If (Result <> 0) Then
            RcvString = "err"
            Timeout = True
        End If
        ' These events run while ComActive is still True, so a transfer started from one of their
        ' handlers waits about 500 ms in ComIsBusy and is then skipped.
        RaiseEvent AckNack(WSMBS1.GetLastErrorString, Val(Result))
        RaiseEvent SendString(TXString)
        RaiseEvent ReceiveString(RXString)
        ' Cleared last, which releases the port for the next helper call.
        ComActive = False
    End Sub

    ''' <summary>
    ''' Gets the send and receive buffer
    ''' </summary>
    ''' <returns>A string of Hex values</returns>
    Private Function TXString() As String
        ' The 177-byte array receives the transmit buffer, and b is 11, so bytes 0 to 11 are
        ' formatted, twelve in all. Each byte is two hex digits followed by a space, for example
        ' 10 becomes "0A ". Frames shorter than twelve bytes show the unused positions as they sit
        ' in the array.
        Dim lst(176) As Byte
        Dim i, a, b As Integer
        Dim strg As String = ""
        a = WSMBS1.GetTxBuffer(lst)
        b = Math.Min(lst.Length, 11)
        For i = 0 To b
            strg &= Hex(lst(i)).PadLeft(2, "0") & " "
        Next
        Return (strg)
    End Function
    Private Function RXString() As String
        ' Formats all 15 positions whatever the reply length. The array is new on each call, so
        ' positions the library leaves unfilled show as "00".
        Dim lst(14) As Byte
        Dim i, a As Integer
        Dim strg As String = ""
        a = WSMBS1.GetRxBuffer(lst)
        For i = 0 To lst.Length - 1
            strg &= Hex(lst(i)).PadLeft(2, "0") & " "
        Next
        Return (strg)
    End Function


#End Region

#Region "Register List"

    ''' <summary>
    ''' Apart from the FC entries, the digits after R give each hex address, for example R13A_Volt24
    ''' = 314 = &amp;H13A and R040_Errors = 64 = &amp;H40. The FC values name commands in BuildList,
    ''' while the coil methods write addresses 1 to 6.
    ''' </summary>
    Public Enum MoBs
        R000_Status = 0
        R001_Angle = 1
        R002_Amplitude = 2
        R003_Set_Pos = 3
        R004_Speed_Per = 4
        R006_Speed_Tick = 6
        R007_Speed_Res = 7
        R040_Errors = 64                ' Use when resetting an error, but do not store into an array.
        FC51_DeviceReset = &H1001
        FC52_SaveEEPROM = &H1002
        FC53_RestoreFromEEPROM = &H1003
        FC54_RestoreFactory = &H1004
        FC55_ClearStatus = &H1005
        FC56_ClearErrCount = &H1006
        FC59_UnknownFunction = &H1009
        R100_SetNewPos = 256
        R101_GetPosOfs = 257
        R104_DevAddr = 260
        R105_OperatingMode = 261
        R106_Temperature = 262
        R130_ScanStart = &H130
        R132_VoltageOffset = 306
        R133_VoltGainPos = 307
        R134_VoltGainNeg = 308
        R135_CurrentGain = 309
        R136_MaxTurns = 310
        R137_Resolution = 311
        R138_SSIBaudRate = 312
        R139_ComSetup = 313
        R13A_Volt24 = 314
        R13B_CalProgress = 315
        R13D_SerialMode = 317
        R13E_SSIMode = 318
        R200_VoltageMode = 512
        R201_VoltageScale = 513
        R202_CurrentMode = 514
        R203_CurrentScale = 515
        R204_Filter = 516
        R205_ResetMode = 517
        R206_PresetValue = 518
        R207_TurnDirection = 519
        R230_SetPoint1ON = &H230
        R232_SetPoint1OFF = &H232
        R234_SetPoint2ON = &H234
        R236_SetPoint2OFF = &H236
        R238_SetTalker = &H238
        R300_ADC_RatioA = &H300
        R301_ADC_RatioB = &H301
        R302_ADC_SRCPWR = &H302
        R303_ADC_V24 = &H303
        R330_DAC1CHAN1 = &H330
        R331_DAC1CHAN2 = &H331
        R332_DAC1CHAN3 = &H332
        R333_DAC1CHAN4 = &H333
        R334_BitField = &H334
        R339_OpticalPulse = &H339
        R999_BadReg = &H999
        R400_DeviceName = &H400         ' "POC " (PSOC)
        R404_Version = &H404            ' ###0 Firmware version in decimal
        R408_SerialNumber = &H408       ' 0 to 99999
        R800_SendCalData = &H800
        R823_GetPixel1 = &H823
        R8A0_GetPixel2 = &H8A0

    End Enum

#End Region

    ' Event handlers for encoder related stuff
    Public Event StatusChanged(ByVal Status As Short)
    ''' <summary>
    ''' Raised after each transfer with the library's last error text and the numeric result.
    ''' </summary>
    Public Event AckNack(ByVal AckstrgStrg As String, ByVal Errnum As Integer)
    ''' <summary>
    ''' Carries the register address of each single- or double-register write while EventReport is
    ''' True.
    ''' </summary>
    Public Event ParameterChanged(ByVal RegCmd As Integer)
    Public Event ReadingReady()

    ''' <summary>
    ''' These four events are raised by the R200 to R203 properties on both read and write.
    ''' </summary>
    Public Event VoltageScaleChanged(ByVal Scale As Integer)
    Public Event VoltageModeChanged(ByVal Mode As Integer)
    Public Event CurrentScaleChanged(ByVal Scale As Integer)
    Public Event CurrentModeChanged(ByVal Mode As Integer)
    ''' <summary>
    ''' Page numbers run from 1 to 16, one event after each page R800_SetCalData sends.
    ''' </summary>
    Public Event CalDataWrite(ByVal Page As Integer)

End Class
