Imports System.IO.Ports

''' <summary>
''' The "Serial ISO 1745" link of clsMR310ModBusUniversal, for MR320 units with firmware before
''' 2.10. Each request is one ISO 1745 basic text message:
'''   STX (02h), text, ETX (03h), BCC = XOR of every text byte and ETX.
''' The text is the unit address as two hex digits, a command letter, the register (or coil)
''' address as hex text, as the ISO command table writes it ("400", "20A"), then comma-separated
''' hex fields:
'''   R  read holding registers   "01R400,4"        answer: text "4D52,3332,3000,0000"
'''   I  read input registers     "01I1,1"          answer: text "0005"
'''   W  write registers          "01W20A,0001"     answer: ACK (06h)
'''   C  write a coil             "01C2,1"          answer: ACK
'''   K  read coils               "01K10,1"         answer: text of "0"/"1", one a coil
''' A request with a bad BCC, or one the unit cannot serve, is answered NAK (15h). Plainest
''' choices where the callers leave it open: 8 data bits, no parity, one stop bit; register
''' values as four hex digits; NAK is reported as RESPONSE, a bad BCC in the answer as CRC and no
''' answer within ResponseTimeout as RESPONSE_TIMEOUT.
''' </summary>
Public Class clsSerialISO
    Inherits clsWsMBLink
    Const STX As Byte = 2, ETX As Byte = 3, ACK As Byte = 6, NAK As Byte = &H15
    Private Port As SerialPort
    Private TxBuffer As Byte() = New Byte() {}
    Private RxBuffer As Byte() = New Byte() {}
    Private LastResult As intfWsMB.Result

    Public Overrides Function Connect(IPAddress As String, Port As Integer) As intfWsMB.Result
        close()
        PortName = IPAddress
        Baudrate = Port
        Try
            Me.Port = New SerialPort(IPAddress, Port, IO.Ports.Parity.None, 8, StopBits.One)
            Me.Port.Open()
            Return intfWsMB.Result.SUCCESS
        Catch ex As Exception
            Me.Port = Nothing
            Return intfWsMB.Result.CONNECT_ERROR
        End Try
    End Function
    Public Overrides Sub close()
        If Port IsNot Nothing Then Port.Close()
        Port = Nothing
    End Sub
    Public Overrides Function GetLastErrorString() As String
        Return LastResult.ToString
    End Function

    Public Shared Function BCC(ByVal Frame As Byte(), ByVal First As Integer, ByVal Last As Integer) As Byte
        Dim b As Byte = 0
        For i As Integer = First To Last
            b = b Xor Frame(i)
        Next
        Return b
    End Function

    ''' <summary>Sends one text message; Answer is the answer's text, or "" for an ACK.</summary>
    Private Function Transact(ByVal UnitID As Byte, ByVal Text As String, ByRef Answer As String) As intfWsMB.Result
        LastResult = Exchange(UnitID.ToString("X2") & Text, Answer)
        Return LastResult
    End Function

    Private Function Exchange(ByVal Text As String, ByRef Answer As String) As intfWsMB.Result
        If Port Is Nothing OrElse Not Port.IsOpen Then Return intfWsMB.Result.ISCLOSED
        Dim t As Byte() = Text.Select(Function(c) CByte(AscW(c))).ToArray
        Dim f(t.Length + 2) As Byte
        f(0) = STX
        t.CopyTo(f, 1)
        f(t.Length + 1) = ETX
        f(t.Length + 2) = BCC(f, 1, t.Length + 1)
        TxBuffer = f
        Port.DiscardInBuffer()
        Port.Write(f, 0, f.Length)
        Dim rx As New List(Of Byte)
        Dim deadline As DateTime = Now.AddMilliseconds(ResponseTimeout)
        Do
            While Port.BytesToRead > 0
                rx.Add(CByte(Port.ReadByte()))
            End While
            If rx.Count > 0 AndAlso (rx(0) = ACK OrElse rx(0) = NAK) Then Exit Do
            If rx.Count > 2 AndAlso rx(rx.Count - 2) = ETX Then Exit Do
            If Now > deadline Then RxBuffer = rx.ToArray : Return intfWsMB.Result.RESPONSE_TIMEOUT
            Threading.Thread.Sleep(2)
        Loop
        RxBuffer = rx.ToArray
        Answer = ""
        If rx(0) = ACK Then Return intfWsMB.Result.SUCCESS
        If rx(0) <> STX Then Return intfWsMB.Result.RESPONSE
        If BCC(RxBuffer, 1, rx.Count - 2) <> rx(rx.Count - 1) Then Return intfWsMB.Result.CRC
        Answer = New String(rx.Skip(1).Take(rx.Count - 3).Select(Function(b) ChrW(b)).ToArray)
        Return intfWsMB.Result.SUCCESS
    End Function

    Private Function ReadWords(UnitID As Byte, Cmd As String, Address As UShort, Quantity As UShort, ByRef Registers() As Short) As intfWsMB.Result
        Dim a As String = Nothing
        Dim r As intfWsMB.Result = Transact(UnitID, Cmd & Hex(Address) & "," & Hex(Quantity), a)
        If r <> intfWsMB.Result.SUCCESS Then Return r
        Dim v As String() = a.Split(","c)
        If v.Length <> Quantity Then LastResult = intfWsMB.Result.RESPONSE : Return LastResult
        If Registers Is Nothing OrElse Registers.Length < Quantity Then ReDim Preserve Registers(Quantity - 1)
        For i As Integer = 0 To Quantity - 1
            Registers(i) = CShort(Convert.ToUInt16(v(i), 16) - If(Convert.ToUInt16(v(i), 16) >= &H8000, 65536, 0))
        Next
        Return r
    End Function

    Public Overrides Function ReadHoldingRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Register() As Short) As intfWsMB.Result
        Return ReadWords(UnitID, "R", Address, Quantity, Register)
    End Function
    Public Overrides Function ReadInputRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Registers() As Short) As intfWsMB.Result
        Return ReadWords(UnitID, "I", Address, Quantity, Registers)
    End Function
    Public Overrides Function WriteMultipleRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, Register() As Short) As intfWsMB.Result
        Dim t As String = "W" & Hex(Address)
        For i As Integer = 0 To Quantity - 1
            t &= "," & (Register(i) And &HFFFF).ToString("X4")
        Next
        Return Transact(UnitID, t, Nothing)
    End Function
    Public Overrides Function WriteSingleCoil(UnitID As Byte, Address As UShort, Coil As Boolean) As intfWsMB.Result
        Return Transact(UnitID, "C" & Hex(Address) & "," & If(Coil, "1", "0"), Nothing)
    End Function
    Public Overrides Function ReadCoils(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef DiscreteInputs() As Boolean) As intfWsMB.Result
        Dim a As String = Nothing
        Dim r As intfWsMB.Result = Transact(UnitID, "K" & Hex(Address) & "," & Hex(Quantity), a)
        If r <> intfWsMB.Result.SUCCESS Then Return r
        If a.Length <> Quantity Then LastResult = intfWsMB.Result.RESPONSE : Return LastResult
        If DiscreteInputs Is Nothing OrElse DiscreteInputs.Length < Quantity Then ReDim Preserve DiscreteInputs(Quantity - 1)
        For i As Integer = 0 To Quantity - 1
            DiscreteInputs(i) = a(i) = "1"c
        Next
        Return r
    End Function
    Public Overrides Function GetRxBuffer(ByRef byteArray() As Byte) As Integer
        Array.Copy(RxBuffer, byteArray, Math.Min(RxBuffer.Length, byteArray.Length))
        Return RxBuffer.Length
    End Function
    Public Overrides Function GetTxBuffer(ByRef byteArray() As Byte) As Integer
        Array.Copy(TxBuffer, byteArray, Math.Min(TxBuffer.Length, byteArray.Length))
        Return TxBuffer.Length
    End Function
End Class
