' Stand-in for the commercial Modbus RTU master component (namespace WSMBS) that BraviLin's
' drivers use and that no registry serves. A small working replacement written from its callers:
' real RTU frames with CRC-16 on System.IO.Ports.SerialPort, errors returned as Result values.
' It has no licensing of its own: LicenseKey unlocks nothing.
Imports System.IO.Ports

Namespace WSMBS

    ''' <summary>
    ''' The same numbers as intfWsMB.Result, so a value keeps its meaning from one enum to the other.
    ''' </summary>
    Public Enum Result
        ''' <summary>
        ''' Each public read or write builds a Modbus request PDU, and Request sends it through the
        ''' transport's Transact. An exception reply, whose function code has bit 7 set, becomes the
        ''' Result carried in its second byte, and any other function code that does not match
        ''' becomes RESPONSE. The outcome is kept for GetLastErrorString. WSMBSControl's Transact
        ''' wraps the PDU in an RTU frame with the unit id and CRC-16 and keeps that frame as the Tx
        ''' buffer. It then polls the serial port until the answer reaches the length its function
        ''' code implies, or until ResponseTimeout runs out. Open must succeed before any request,
        ''' or each request returns ISCLOSED.
        ''' </summary>
        SUCCESS = 0
        ILLEGAL_FUNCTION = 1
        ILLEGAL_DATA_ADDRESS = 2
        ILLEGAL_DATA_VALUE = 3
        SLAVE_DEVICE_FAILURE = 4
        CONNECT_ERROR = 200
        RESPONSE_TIMEOUT = 300
        ISCLOSED = 301
        CRC = 302
        RESPONSE = 303
    End Enum

    Public Enum Mode
        RTU
        ASCII
    End Enum

    Public Enum Parity
        None
        Odd
        Even
    End Enum

    ''' <summary>
    ''' The Modbus application layer (function codes 1, 3, 4, 5 and 16) shared by the RTU and the
    ''' TCP master. A transport sends one request PDU and returns the answer PDU.
    ''' </summary>
    Public MustInherit Class ModbusMaster
        Public ResponseTimeout As Integer = 1000
        Protected TxBuffer As Byte() = New Byte() {}
        Protected RxBuffer As Byte() = New Byte() {}
        Private LastResult As Result = Result.SUCCESS

        Protected MustOverride Function Transact(ByVal UnitID As Byte, ByVal Pdu As Byte(), ByRef Answer As Byte()) As Result

        Private Function Request(ByVal UnitID As Byte, ByVal Pdu As Byte(), ByRef Answer As Byte()) As Result
            Dim r As Result = Transact(UnitID, Pdu, Answer)
            If r = Result.SUCCESS AndAlso Answer(0) = (Pdu(0) Or &H80) Then r = CType(Answer(1), Result)
            If r = Result.SUCCESS AndAlso Answer(0) <> Pdu(0) Then r = Result.RESPONSE
            LastResult = r
            Return r
        End Function

        Private Shared Function Header(ByVal Fc As Byte, ByVal Address As UShort, ByVal Quantity As UShort, ByVal Extra As Integer) As Byte()
            Dim p(4 + Extra) As Byte
            p(0) = Fc
            p(1) = CByte(Address >> 8) : p(2) = CByte(Address And &HFF)
            p(3) = CByte(Quantity >> 8) : p(4) = CByte(Quantity And &HFF)
            Return p
        End Function

        Private Function ReadRegisters(ByVal Fc As Byte, ByVal UnitID As Byte, ByVal Address As UShort, ByVal Quantity As UShort, ByRef Registers As Short()) As Result
            Dim a As Byte() = Nothing
            Dim r As Result = Request(UnitID, Header(Fc, Address, Quantity, 0), a)
            If r <> Result.SUCCESS Then Return r
            If a.Length < 2 + Quantity * 2 OrElse a(1) <> Quantity * 2 Then LastResult = Result.RESPONSE : Return LastResult
            If Registers Is Nothing OrElse Registers.Length < Quantity Then ReDim Preserve Registers(Quantity - 1)
            For i As Integer = 0 To Quantity - 1
                Registers(i) = CShort(((CInt(a(2 + i * 2)) << 8) Or a(3 + i * 2)) - If(a(2 + i * 2) >= &H80, 65536, 0))
            Next
            Return r
        End Function

        Public Function ReadHoldingRegisters(ByVal UnitID As Byte, ByVal Address As UShort, ByVal Quantity As UShort, ByRef Registers As Short()) As Result
            Return ReadRegisters(3, UnitID, Address, Quantity, Registers)
        End Function

        Public Function ReadInputRegisters(ByVal UnitID As Byte, ByVal Address As UShort, ByVal Quantity As UShort, ByRef Registers As Short()) As Result
            Return ReadRegisters(4, UnitID, Address, Quantity, Registers)
        End Function

        Public Function WriteMultipleRegisters(ByVal UnitID As Byte, ByVal Address As UShort, ByVal Quantity As UShort, ByVal Registers As Short()) As Result
            Dim p As Byte() = Header(16, Address, Quantity, 1 + Quantity * 2)
            p(5) = CByte(Quantity * 2)
            For i As Integer = 0 To Quantity - 1
                p(6 + i * 2) = CByte((Registers(i) >> 8) And &HFF)
                p(7 + i * 2) = CByte(Registers(i) And &HFF)
            Next
            Return Request(UnitID, p, Nothing)
        End Function

        Public Function WriteSingleCoil(ByVal UnitID As Byte, ByVal Address As UShort, ByVal Coil As Boolean) As Result
            Return Request(UnitID, Header(5, Address, If(Coil, &HFF00US, 0US), 0), Nothing)
        End Function

        Public Function ReadCoils(ByVal UnitID As Byte, ByVal Address As UShort, ByVal Quantity As UShort, ByRef Coils As Boolean()) As Result
            Dim a As Byte() = Nothing
            Dim r As Result = Request(UnitID, Header(1, Address, Quantity, 0), a)
            If r <> Result.SUCCESS Then Return r
            If Coils Is Nothing OrElse Coils.Length < Quantity Then ReDim Preserve Coils(Quantity - 1)
            For i As Integer = 0 To Quantity - 1
                Coils(i) = ((a(2 + i \ 8) >> (i Mod 8)) And 1) = 1
            Next
            Return r
        End Function

        Public Function GetLastErrorString() As String
            Return LastResult.ToString
        End Function

        ''' <summary>Copies the last frame sent into the caller's array, as far as it reaches.</summary>
        Public Function GetTxBuffer(ByRef byteArray As Byte()) As Integer
            Array.Copy(TxBuffer, byteArray, Math.Min(TxBuffer.Length, byteArray.Length))
            Return TxBuffer.Length
        End Function

        Public Function GetRxBuffer(ByRef byteArray As Byte()) As Integer
            Array.Copy(RxBuffer, byteArray, Math.Min(RxBuffer.Length, byteArray.Length))
            Return RxBuffer.Length
        End Function
    End Class

    ''' <summary>Modbus RTU master: unit id, PDU, CRC-16 (low byte first).</summary>
    Public Class WSMBSControl
        Inherits ModbusMaster
        Public BaudRate As Integer = 9600
        Public PortName As String = ""
        Public Mode As Mode = WSMBS.Mode.RTU
        Public Parity As Parity = WSMBS.Parity.None
        Public StopBits As Integer = 1
        Private Port As SerialPort

        Public Sub LicenseKey(ByVal Key As String)
        End Sub

        Public Function Open() As Result
            Close()
            Try
                Port = New SerialPort(PortName, BaudRate, CType(Parity, IO.Ports.Parity), 8, CType(StopBits, IO.Ports.StopBits))
                Port.Open()
                Return Result.SUCCESS
            Catch ex As Exception
                Port = Nothing
                Return Result.CONNECT_ERROR
            End Try
        End Function

        Public Sub Close()
            If Port IsNot Nothing Then Port.Close()
            Port = Nothing
        End Sub

        Public Shared Function CRC16(ByVal Data As Byte(), ByVal Count As Integer) As UShort
            Dim crc As Integer = &HFFFF
            For i As Integer = 0 To Count - 1
                crc = crc Xor Data(i)
                For b As Integer = 1 To 8
                    If (crc And 1) = 1 Then crc = (crc >> 1) Xor &HA001 Else crc = crc >> 1
                Next
            Next
            Return CUShort(crc)
        End Function

        Protected Overrides Function Transact(ByVal UnitID As Byte, ByVal Pdu As Byte(), ByRef Answer As Byte()) As Result
            If Port Is Nothing OrElse Not Port.IsOpen Then Return Result.ISCLOSED
            Dim f(Pdu.Length + 2) As Byte
            f(0) = UnitID
            Pdu.CopyTo(f, 1)
            Dim crc As UShort = CRC16(f, Pdu.Length + 1)
            f(Pdu.Length + 1) = CByte(crc And &HFF) : f(Pdu.Length + 2) = CByte(crc >> 8)
            TxBuffer = f
            Port.DiscardInBuffer()
            Port.Write(f, 0, f.Length)
            ' Read until the frame is complete: its length follows from the function code.
            Dim rx As New List(Of Byte)
            Dim deadline As DateTime = Now.AddMilliseconds(ResponseTimeout)
            Do
                While Port.BytesToRead > 0
                    rx.Add(CByte(Port.ReadByte()))
                End While
                If rx.Count >= 5 AndAlso rx.Count >= ExpectedLength(rx) Then Exit Do
                If Now > deadline Then RxBuffer = rx.ToArray : Return Result.RESPONSE_TIMEOUT
                Threading.Thread.Sleep(2)
            Loop
            RxBuffer = rx.ToArray
            Dim n As Integer = ExpectedLength(rx)
            Dim c As UShort = CRC16(RxBuffer, n - 2)
            If RxBuffer(n - 2) <> (c And &HFF) OrElse RxBuffer(n - 1) <> (c >> 8) Then Return Result.CRC
            If RxBuffer(0) <> UnitID Then Return Result.RESPONSE
            ReDim Answer(n - 4)
            Array.Copy(RxBuffer, 1, Answer, 0, n - 3)
            Return Result.SUCCESS
        End Function

        Private Shared Function ExpectedLength(ByVal rx As List(Of Byte)) As Integer
            If (rx(1) And &H80) <> 0 Then Return 5
            If rx(1) = 5 OrElse rx(1) = 16 Then Return 8
            Return rx(2) + 5
        End Function
    End Class

End Namespace
