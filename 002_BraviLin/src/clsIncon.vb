Imports WSMBS
' Status is based on key state variables:
'
' bit0: IsConnected. Software does not actively poll Inclinometer for its correct ID. This bit is
'       reflected to users. Its value is decided by WSMBS Result.
'       0 - connected (Result = Result_OK) or not connected (Result = Result_NOK)
'       1 - Result = Result_Error
' bit1: RES0 (reserved)
' bit2: Timeout. Not used
' bit3: Alarm (reserved)
' bit4: IsCalibrating
' bit5: Error. Result > Result_Timeout
' bit6: Command. New command ready for execution but has not been acted upon
'

Imports System.Threading

Public Class clsIncon

    'Incon object
    Private WithEvents WSMBS1 As WSMBS.WSMBSControl

    'ComPort
    Private iComPortName As String                              'clsIncon.InitPort writes to iComPortName then WSMBS reads it
    Private iBaudrate As Integer = 57600

    'Port results
    Private Result As Result

    'Key states
    Private Status As Short

    'Key properties
    Public Enum OpMode
        NORMAL 'outputs inclination angle referenced to starting position as “0” (I.e. relative angle and calibrated inclination angle, with laser triggering)    (1000)
        CAL    'outputs XY electric inclination angle (8200), uncalibrated angle (8198), inclination angle with calibration value and angle with filter function					      (2)
        ENG    'outputs XY electric inclination angle, uncalibrated angle and inclination angle with calibration value												(3)
        RAW    'outputs XY electric inclination angle and uncalibrated angle																						(4)
    End Enum
    Private iDeviceAddress As Byte = 128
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

    Private iIsConnected As Boolean

    Private iComPortOpen As Boolean

    Private DoEventReport As Boolean

    'Global variables
    Private RcvString As String 'contains received string

    Public OnTimeout As Boolean
    Public ok As Boolean
    Public ReportErrors As Boolean = True

    'Port Status Events
    Public Event Disconnected()
    Public Event Time_Out(ByVal Source As String)
    Public Event SendString(ByVal SerialStrg As String)
    Public Event ReceiveString(ByVal SerialStrg As String)
    Public Event StatusChanged(ByVal Status As Short)
    ' parameter
    Public Event AckNack(ByVal AckstrgStrg As String, ByVal Errnum As Integer)
    Public Event ParameterChanged(ByVal RegCmd As Integer)
    Public Event ReadingReady()

    Public Timeout As Boolean = False
    Public ComActive As Boolean = False

    Public Angle As Double 'Angle in radians
    'Tryks register conversion:
    'tryks reads long values in 2 bytes
    'Low byte = 9350, high byte = 6

    'Reads as:           R1    R0
    '    0        0        0   150      negative integers calculated as 2's complement of unsigned Integer with abs(value) = (2^16)-int value, ie -255 = 0xFF01 = 65281
    'I - 150 =  -150 =  65386  100
    'I - 100 =  -100 =  65436  100
    '   -50  =   -50  =  65486  50
    '     0  =     0  =      0  0
    '    50  =    50  =     50  50

    'R0R1        R0        R1
    '   150  =   256            = 65446 -65386 = 60
    '   156  =   256   50        = 65536 -65281 = 255A
    '   206  =   256  100      256
    '    44  =    42  100      255
    ' - 106  =  -256  150      255A
    ' - 56   =  -256   50      255-60 (65195)

    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit, Pack:=1)> _
    Structure strucPacket
        ''' <summary>
        ''' R1 at offset 0 and R0 at offset 2 overlay Count, so on little-endian .NET R1 is the low
        ''' word and R0 the high word. With R0 = 6 and R1 = 9350, Count = 6 * 65536 + 9350 = 402566.
        ''' </summary>
        <System.Runtime.InteropServices.FieldOffset(0)> _
        Public R1 As Short
        <System.Runtime.InteropServices.FieldOffset(2)> _
        Public R0 As Short

        <System.Runtime.InteropServices.FieldOffset(0)> _
        Public Count As Int32
        <System.Runtime.InteropServices.FieldOffset(0)> _
        Public CH0 As Int16
        <System.Runtime.InteropServices.FieldOffset(2)> _
        Public CH1 As Int16
        <System.Runtime.InteropServices.FieldOffset(4)> _
        Public CH2 As Int16
        <System.Runtime.InteropServices.FieldOffset(6)> _
        Public CH3 As Int16

        <System.Runtime.InteropServices.FieldOffset(0)> _
        Public CHH0 As Char
        <System.Runtime.InteropServices.FieldOffset(1)> _
        Public CHH1 As Char
        <System.Runtime.InteropServices.FieldOffset(2)> _
        Public CHH2 As Char
        <System.Runtime.InteropServices.FieldOffset(3)> _
        Public CHH3 As Char

        ''' <summary>
        ''' SglNumber reads the same four bytes as an IEEE single, with no scaling.
        ''' </summary>
        <System.Runtime.InteropServices.FieldOffset(0)> _
        Public SglNumber As Single

    End Structure
    Private RegConv As New strucPacket
    'Incon object methods
    Private RegisterValue As String

    Private Registers(125) As Short
    Private RegValue As Integer

    Private CoilState(7) As Boolean

#Region "Properties"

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

#End Region 'Properties

    Public Sub New()
    End Sub

#Region "Initialization"

    Private Sub InitializePort()
        'Dim Incon connection port

        If WSMBS1 Is Nothing Then
            WSMBS1 = New WSMBS.WSMBSControl
        Else
            WSMBS1.Close()
        End If

        WSMBS1.BaudRate = iBaudrate
        WSMBS1.PortName = iComPortName
        WSMBS1.Mode = WSMBS.Mode.RTU
        WSMBS1.Parity = WSMBS.Parity.None
        WSMBS1.ResponseTimeout = 200
        WSMBS1.StopBits = 1
        WSMBS1.LicenseKey("XXXX-XXXX-XXXX-XXXX-XXXX-XXXX")

        Result = WSMBS1.Open

        ' ComPortOpen follows the Open result only. No device request is made here.
        If Result <> WSMBS.Result.SUCCESS Then
            iComPortOpen = False
        Else
            iComPortOpen = True
        End If
    End Sub

    Public Sub Initport()
        InitializePort()
    End Sub

    ''' <summary>
    ''' Stores the settings before opening, so later Initport() calls reuse them.
    ''' </summary>
    Public Sub Initport(ByVal PortName As String, ByVal Baudrate As Integer)
        'This is called to open the connection to the Incon once the initial information has been gathered through the port initialization
        iComPortName = PortName
        iBaudrate = Baudrate
        InitializePort()
    End Sub

    Public Sub Close()
        Try
            ' Cleared before the call, so IsConnected is False even when Close throws, for example
            ' when Initport never ran.
            iIsConnected = False
            WSMBS1.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SwitchPort()
        Close()
    End Sub

#End Region 'Initialization

#Region "Device Properties"
#Region "Status"
#Region "Read-only status registers"

    Public Property EventReport() As Boolean
        Get
            Return DoEventReport
        End Get
        Set(ByVal Value As Boolean)
            DoEventReport = Value
        End Set
    End Property

    'Sys_Stat
    Public Function IsUnitReady() As Boolean
        ' Resets the flag that ComAnalysis sets on a failed transfer. IsConnected then follows the
        ' outcome of reading register 0.
        Timeout = False
        GetSingleRegister(0)
        iIsConnected = Result = WSMBS.Result.SUCCESS
        Return iIsConnected
    End Function


    Public ReadOnly Property Sys_Stat() As Integer
        Get
            Return Status
        End Get
    End Property

    ''' <summary>
    ''' Register &amp;H100 and the next are read as one 32-bit value, and its bit pattern is
    ''' returned as a Single.
    ''' </summary>
    Public Function GetAngle() As Single
        GetDoubleRegister(&H100)
        Return RegConv.SglNumber
    End Function

    Public Function GetAnySingle(ByVal Register As Short) As Integer
        GetSingleRegister(Register)
        Return Registers(0)
    End Function
    Public Function GetAnyDouble(ByVal Register As Short) As Integer
        GetDoubleRegister(Register)
        Return RegConv.Count
    End Function

    Public Property OperatingMode() As Integer
        ' 0 = Cal
        ' 1 = Norm
        ' 2 = Raw
        ' 3 = Cal
        Get
            GetSingleRegister(&H1000)
            ' RcvString is converted to Integer. After a failed read it holds "err", which Val
            ' reads as 0.
            Return Val(RcvString)
        End Get
        Set(ByVal Value As Integer)
            SendSingleRegister(&H1000, Value)
        End Set
    End Property

#Region "Laser"
    Public ReadOnly Property R002_Amplitude() As String
        Get
            GetSingleRegister(&H2)
            Return RcvString
        End Get
    End Property

    Public Property R003_SetPosition() As String
        Get
            GetSingleRegister(&H3)
            Return RcvString
        End Get
        Set(ByVal Value As String)
            ' Val gives 0 for non-numeric text and Int rounds down, so "12.7" writes 12 and "-2.5"
            ' writes -3. Results outside the Int16 range throw on conversion.
            SendSingleRegister(&H3, Int(Val(Value)))
        End Set
    End Property
#End Region 'Laser

#End Region 'Read-only status registers

#End Region 'Status

#Region "Calibration"


#End Region 'Calibration
#End Region 'Device Properties

#Region "Device communication"

    ''' <summary>
    ''' Disconnected is raised for every caught exception, but iIsConnected is cleared only when no
    ''' control exists.
    ''' </summary>
    Private Sub AccessError(ByVal ex As Exception)
        ' The call that threw never set Result, so it is set to a failure here.
        Result = WSMBS.Result.ISCLOSED
        If WSMBS1 Is Nothing Then
            iIsConnected = False
        End If
        RaiseEvent Disconnected()
    End Sub

    Private Sub ReportRegisterWrite(ByVal Register As Integer)
        If DoEventReport Then
            RaiseEvent ParameterChanged(Register)
        End If
    End Sub

    ''' <summary>
    ''' Reading WSMBS1.PortName throws when WSMBS1 is Nothing, that is, before Initport has run. The
    ''' assignment also copies the control's port name into iComPortName.
    ''' </summary>
    Private Function PortAvailable() As Boolean
        PortAvailable = True
        Try
            'Read property to trigger exception
            ComPortName = WSMBS1.PortName
        Catch e As Exception
            'Control was not initialized or port not accessible
            PortAvailable = False
        End Try
    End Function
    ''' <summary>
    ''' Waits up to 100 polls of 5 ms, about 0.5 s, for ComActive to clear. On True the caller
    ''' returns without calling ComAnalysis, so Result and RcvString keep their previous values and
    ''' no events are raised.
    ''' </summary>
    Private Function ComIsBusy() As Boolean
        Dim DelayCount As Integer

        'wait if comport is busy
        While ComActive And DelayCount < 100
            Thread.Sleep(5)
            DelayCount += 1
        End While
        If ComActive Then
            'still busy after 0.5 sec
            Return True
        End If
    End Function

    Private Sub GetTextRegister(ByVal RegAddress As UInt16)
        Dim Reg(7) As Byte
        Dim ch(7) As Char
        Dim i As Integer

        If Not PortAvailable() Then Exit Sub

        'Read holding (4x) registers

        If ComIsBusy() Then Exit Sub

        ComActive = True
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 4, Registers)

        Catch ex As Exception
            AccessError(ex)
        End Try
        If Result = WSMBS.Result.SUCCESS Then
            ' Each 16-bit register gives two characters, high byte first.
            For i = 0 To 3
                'assign higher byte to Reg(2*i)
                Reg(2 * i) = (Registers(i) And &HFFFF) \ 256
                'assign lower byte to Reg(2*i+1)
                Reg(2 * i + 1) = (Registers(i) And &HFFFF) Mod 256
            Next
            RegisterValue = ""
            For i = 0 To 7
                RegisterValue = RegisterValue & Convert.ToChar(Reg(i))
            Next
            ' ch holds eight null chars, so trailing null padding is trimmed. Registers &H4142,
            ' &H4300, 0, 0 give "ABC".
            RcvString = RegisterValue.TrimEnd(ch)
        End If
        ComAnalysis(Result)
    End Sub

    Private Sub GetDoubleRegister(ByVal RegAddress As UInt16)
        If Not PortAvailable() Then Exit Sub

        'Read holding (4x) registers
        Dim RegisterValue As String

        If ComIsBusy() Then Exit Sub

        ComActive = True
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 2, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try
        If Result = WSMBS.Result.SUCCESS Then
            ' The first register read is the high word and the second the low word.
            RegConv.R0 = Registers(0)
            RegConv.R1 = Registers(1)
            RegValue = RegConv.Count
            RegisterValue = RegValue.ToString
            RcvString = RegisterValue
        End If
        ComAnalysis(Result)
    End Sub

    Private Sub GetSingleRegister(ByVal RegAddress As UInt16)
        If Not PortAvailable() Then Exit Sub

        'Read holding (4x) registers
        Dim RegisterValue As String

        If ComIsBusy() Then Exit Sub

        ComActive = True
        Try
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, 1, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try
        If Result = WSMBS.Result.SUCCESS Then
            ' Registers holds signed Shorts, so register values above 32767 come back negative.
            ' For example, 65386 reads as -150.
            RegValue = Convert.ToInt32(Registers(0))
            RegisterValue = RegValue.ToString
            RcvString = RegisterValue
        End If
        ComAnalysis(Result)
    End Sub

    Private Sub SendSingleRegister(ByVal RegAddress As UInt16, ByVal value As Int16)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub

        ComActive = True
        Registers(0) = value
        Try
            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, 1, Registers)
            ' ParameterChanged fires whenever the write does not throw, whatever Result is.
            ReportRegisterWrite(RegAddress)
        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)
    End Sub

    Private Sub SendDoubleRegister(ByVal RegAddress As UInt16, ByVal value As Int32)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub

        ComActive = True
        RegConv.Count = value
        ' Written high word first, the same order GetDoubleRegister reads them.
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
    ''' Unlike the other transfers, this neither waits on nor sets ComActive, and it raises only
    ''' AckNack.
    ''' </summary>
    Private Sub GetMultiRegister(ByVal RegAddress As UInt16, ByVal NumberRegisters As UInt16)
        If Not PortAvailable() Then Exit Sub

        ' Read holding (4x) registers
        Try
            ' Registers holds 126 entries, so NumberRegisters must not exceed 126.
            Result = WSMBS1.ReadHoldingRegisters(DeviceAddress, RegAddress, NumberRegisters, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try
        RaiseEvent AckNack(WSMBS1.GetLastErrorString, Val(Result))
    End Sub

    Private Sub SendMultiRegister(ByVal RegAddress As UInt16, ByVal NumberRegisters As UInt16)
        If Not PortAvailable() Then Exit Sub
        If ComIsBusy() Then Exit Sub

        ComActive = True
        Try
            Result = WSMBS1.WriteMultipleRegisters(DeviceAddress, RegAddress, NumberRegisters, Registers)
        Catch ex As Exception
            AccessError(ex)
        End Try
        ComAnalysis(Result)
    End Sub

    Private Sub ComAnalysis(ByVal Result As WSMBS.Result)
        If Result <> WSMBS.Result.SUCCESS Then
            RcvString = "err"
            ' Timeout stays True until IsUnitReady resets it.
            Timeout = True
        End If
        ' bit0 and bit5 of Status follow each transfer's Result (see the header).
        Dim LastStatus As Short = Status
        Status = Status And Not &H21S
        If Result <> WSMBS.Result.SUCCESS Then Status = Status Or &H1S
        If Result <> WSMBS.Result.SUCCESS And Result <> WSMBS.Result.RESPONSE_TIMEOUT Then Status = Status Or &H20S
        If DoEventReport And Status <> LastStatus Then RaiseEvent StatusChanged(Status)
        RaiseEvent AckNack(WSMBS1.GetLastErrorString, Val(Result))
        RaiseEvent SendString(TXString)
        RaiseEvent ReceiveString(RXString)
        ' ComActive is cleared only here, so every transfer that sets it must reach this call. The
        ' Try blocks catch exceptions so the call is still reached.
        ComActive = False
    End Sub

#End Region 'Device communication

#Region "Serial string evaluation"

    Private Function TXString() As String
        Dim Bufferlen, optimum, i As Integer
        Dim Buffer(176) As Byte
        Dim TxStrg As String = ""

        Bufferlen = WSMBS1.GetTxBuffer(Buffer)

        optimum = Math.Min(Buffer.Length, 11)
        ' Always formats bytes 0 through 11, 12 bytes in all, as two-digit hex separated by
        ' spaces.
        For i = 0 To optimum
            TxStrg = TxStrg & Hex(Buffer(i)).PadLeft(2, "0"c) & " "
        Next

        Return TxStrg
    End Function

    Private Function RXString() As String
        Dim RXBufferlen, i As Integer

        Dim Buffer(14) As Byte
        Dim TxStrg As String = ""

        RXBufferlen = WSMBS1.GetRxBuffer(Buffer)

        ' All 15 bytes of Buffer are formatted as two-digit hex separated by spaces.
        For i = 0 To Buffer.Length - 1
            TxStrg = TxStrg & Hex(Buffer(i)).PadLeft(2, "0"c) & " "
        Next

        Return TxStrg
    End Function

#End Region 'Serial string evaluation
End Class
