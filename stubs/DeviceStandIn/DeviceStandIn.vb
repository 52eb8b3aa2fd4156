' Stand-in for the hardware units (the fibre-optic encoders and sensors, and the Fluke meter)
' that the drivers talk to. It plays one unit from a plain data file of its initial registers and
' coils: a Modbus slave (functions 1, 3, 4, 5, 16) over TCP or serial RTU, the ISO 1745 text
' frames of BraviLin's clsSerialISO, or the meter's text commands. Reads answer from memory and
' writes change it.
'
'   DeviceStandIn <datafile> tcp <port>      (listens on 127.0.0.1)
'   DeviceStandIn <datafile> rtu <serialport>
'   DeviceStandIn <datafile> iso <serialport>
'   DeviceStandIn <datafile> fluke <serialport>
'
' Data file lines ('#' starts a comment):
'   unit <n>                   the unit address it answers (serial and TCP)
'   baud <n>                   the serial rate
'   text <register> <text>     two ASCII characters a register, high byte first, NUL padded
'   reg <register> <v> [<v>]   values of consecutive registers (decimal, or &H hex)
'   coil <coil> <0|1>
'   defaults <coil>            writing 1 to this coil puts back every register as the file gives it
'   reading <text>             meter: the answers to QM, in turn (the last one stays)
'   id <text>                  meter: the answer to ID
Imports System.IO.Ports
Imports System.Net
Imports System.Net.Sockets

Module DeviceStandIn
    ReadOnly Registers(65535) As UShort
    ReadOnly Coils(65535) As Boolean
    ReadOnly Readings As New List(Of String)
    Dim Unit As Byte = 1
    Dim Baud As Integer = 9600
    Dim MeterId As String = ""
    Dim DefaultsCoil As Integer = -1
    Dim Initial As UShort()
    ReadOnly Lock As New Object

    Sub Main(ByVal args As String())
        LoadData(args(0))
        Select Case args(1).ToLower
            Case "tcp" : ServeTcp(CInt(args(2)))
            Case "rtu" : ServeSerial(args(2), AddressOf RtuFrame)
            Case "iso" : ServeSerial(args(2), AddressOf IsoFrame)
            Case "fluke" : ServeMeter(args(2))
        End Select
    End Sub

    Sub LoadData(ByVal Path As String)
        For Each raw As String In IO.File.ReadAllLines(Path)
            Dim line As String = raw.Split("#"c)(0).Trim
            If line = "" Then Continue For
            Dim w As String() = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim rest As String = line.Substring(w(0).Length).Trim
            Select Case w(0).ToLower
                Case "unit" : Unit = CByte(w(1))
                Case "baud" : Baud = CInt(w(1))
                Case "coil" : Coils(CInt(w(1))) = w(2) = "1"
                Case "defaults" : DefaultsCoil = CInt(w(1))
                Case "reg"
                    For i As Integer = 2 To w.Length - 1
                        Registers(CInt(w(1)) + i - 2) = CUShort(CInt(Val(w(i))) And &HFFFF)
                    Next
                Case "text"
                    Dim t As String = rest.Substring(w(1).Length).Trim
                    For i As Integer = 0 To 3
                        Dim hi As Integer = If(i * 2 < t.Length, AscW(t(i * 2)), 0)
                        Dim lo As Integer = If(i * 2 + 1 < t.Length, AscW(t(i * 2 + 1)), 0)
                        Registers(CInt(w(1)) + i) = CUShort(hi * 256 + lo)
                    Next
                Case "reading" : Readings.Add(rest)
                Case "id" : MeterId = rest
            End Select
        Next
        Initial = CType(Registers.Clone, UShort())
    End Sub

    ''' <summary>Answers one Modbus request PDU with the answer PDU (an exception reply on error).</summary>
    Function Process(ByVal p As Byte()) As Byte()
        Dim fc As Byte = p(0)
        Dim addr As Integer = p(1) * 256 + p(2)
        Dim qty As Integer = p(3) * 256 + p(4)
        Dim a As New List(Of Byte) From {fc}
        SyncLock Lock
            Select Case fc
                Case 3, 4
                    If qty < 1 OrElse qty > 125 OrElse addr + qty > 65536 Then Return New Byte() {CByte(fc Or &H80), 3}
                    a.Add(CByte(qty * 2))
                    For i As Integer = 0 To qty - 1
                        a.Add(CByte(Registers(addr + i) >> 8)) : a.Add(CByte(Registers(addr + i) And &HFF))
                    Next
                Case 1
                    If qty < 1 OrElse qty > 2000 OrElse addr + qty > 65536 Then Return New Byte() {CByte(fc Or &H80), 3}
                    Dim b((qty + 7) \ 8 - 1) As Byte
                    For i As Integer = 0 To qty - 1
                        If Coils(addr + i) Then b(i \ 8) = CByte(b(i \ 8) Or (1 << (i Mod 8)))
                    Next
                    a.Add(CByte(b.Length)) : a.AddRange(b)
                Case 5
                    Coils(addr) = qty = &HFF00
                    If addr = DefaultsCoil AndAlso Coils(addr) Then Array.Copy(Initial, Registers, Registers.Length)
                    Console.WriteLine("coil {0} = {1}", addr, Coils(addr))
                    a.AddRange(p.Skip(1).Take(4))
                Case 16
                    For i As Integer = 0 To qty - 1
                        Registers(addr + i) = CUShort(p(6 + i * 2) * 256 + p(7 + i * 2))
                        Console.WriteLine("reg {0} = {1}", addr + i, Registers(addr + i))
                    Next
                    a.AddRange(p.Skip(1).Take(4))
                Case Else
                    Return New Byte() {CByte(fc Or &H80), 1}
            End Select
        End SyncLock
        Return a.ToArray
    End Function

    Sub ServeTcp(ByVal Port As Integer)
        Dim listener As New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:{0}", Port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient
            Dim t As New Threading.Thread(Sub() TcpClientLoop(client))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Sub TcpClientLoop(ByVal Client As TcpClient)
        Using s As NetworkStream = Client.GetStream
            Try
                Do
                    Dim head As Byte() = ReadExactly(s, 7)
                    Dim pdu As Byte() = ReadExactly(s, head(4) * 256 + head(5) - 1)
                    If head(6) <> Unit Then Continue Do
                    Dim a As Byte() = Process(pdu)
                    Dim f(6 + a.Length) As Byte
                    Array.Copy(head, f, 4)
                    f(4) = CByte((a.Length + 1) >> 8) : f(5) = CByte((a.Length + 1) And &HFF) : f(6) = Unit
                    a.CopyTo(f, 7)
                    s.Write(f, 0, f.Length)
                Loop
            Catch ex As IO.IOException
            End Try
        End Using
    End Sub

    Function ReadExactly(ByVal s As IO.Stream, ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte, got As Integer
        While got < n
            Dim k As Integer = s.Read(b, got, n - got)
            If k = 0 Then Throw New IO.IOException("closed")
            got += k
        End While
        Return b
    End Function

    ''' <summary>
    ''' Collects bytes into a frame; the handler says whether the bytes so far make a whole frame and
    ''' returns the answer to send (Nothing for none). A pause of 100 ms drops an unfinished frame.
    ''' </summary>
    Delegate Function FrameHandler(ByVal rx As List(Of Byte), ByRef Answer As Byte()) As Boolean

    Sub ServeSerial(ByVal PortName As String, ByVal Handler As FrameHandler)
        Dim port As New SerialPort(PortName, Baud, Parity.None, 8, StopBits.One)
        port.Open()
        Console.WriteLine("serving on {0} at {1}", PortName, Baud)
        Dim rx As New List(Of Byte)
        Dim last As DateTime = Now
        Do
            If port.BytesToRead = 0 Then
                If rx.Count > 0 AndAlso (Now - last).TotalMilliseconds > 100 Then rx.Clear()
                Threading.Thread.Sleep(1)
                Continue Do
            End If
            rx.Add(CByte(port.ReadByte()))
            last = Now
            Dim answer As Byte() = Nothing
            If Handler(rx, answer) Then
                rx.Clear()
                If answer IsNot Nothing Then port.Write(answer, 0, answer.Length)
            End If
        Loop
    End Sub

    Function RtuFrame(ByVal rx As List(Of Byte), ByRef Answer As Byte()) As Boolean
        If rx.Count < 8 Then Return False
        If rx(1) = 16 AndAlso rx.Count < 9 + rx(6) Then Return False
        Dim f As Byte() = rx.ToArray
        Dim crc As UShort = WSMBS.WSMBSControl.CRC16(f, f.Length - 2)
        If f(f.Length - 2) <> (crc And &HFF) OrElse f(f.Length - 1) <> (crc >> 8) OrElse f(0) <> Unit Then Return True
        Dim a As Byte() = Process(f.Skip(1).Take(f.Length - 3).ToArray)
        Dim r(a.Length + 2) As Byte
        r(0) = Unit
        a.CopyTo(r, 1)
        crc = WSMBS.WSMBSControl.CRC16(r, a.Length + 1)
        r(a.Length + 1) = CByte(crc And &HFF) : r(a.Length + 2) = CByte(crc >> 8)
        Answer = r
        Return True
    End Function

    ''' <summary>The ISO 1745 frames that BraviLin's clsSerialISO describes in its header.</summary>
    Function IsoFrame(ByVal rx As List(Of Byte), ByRef Answer As Byte()) As Boolean
        If rx(0) <> 2 Then rx.Clear() : Return False
        If rx.Count < 3 OrElse rx(rx.Count - 2) <> 3 Then Return False
        Dim bcc As Byte = 0
        For i As Integer = 1 To rx.Count - 2
            bcc = bcc Xor rx(i)
        Next
        Answer = New Byte() {&H15}
        If bcc <> rx(rx.Count - 1) Then Return True
        Dim text As String = New String(rx.Skip(1).Take(rx.Count - 3).Select(Function(b) ChrW(b)).ToArray)
        If Convert.ToByte(text.Substring(0, 2), 16) <> Unit Then Answer = Nothing : Return True
        Dim f As String() = text.Substring(3).Split(","c)
        Dim n As Integer = f.Length - 1
        Dim pdu As New List(Of Byte)
        Dim addr As Integer = Convert.ToInt32(f(0), 16)
        Select Case text(2)
            Case "R"c, "I"c : pdu.AddRange(New Byte() {CByte(If(text(2) = "I"c, 4, 3)), CByte(addr >> 8), CByte(addr And &HFF), 0, CByte(Convert.ToInt32(f(1), 16))})
            Case "K"c : pdu.AddRange(New Byte() {1, CByte(addr >> 8), CByte(addr And &HFF), 0, CByte(Convert.ToInt32(f(1), 16))})
            Case "C"c : pdu.AddRange(New Byte() {5, CByte(addr >> 8), CByte(addr And &HFF), CByte(If(f(1) = "1", &HFF, 0)), 0})
            Case "W"c
                pdu.AddRange(New Byte() {16, CByte(addr >> 8), CByte(addr And &HFF), 0, CByte(n), CByte(n * 2)})
                For i As Integer = 1 To n
                    Dim v As Integer = Convert.ToInt32(f(i), 16)
                    pdu.Add(CByte(v >> 8)) : pdu.Add(CByte(v And &HFF))
                Next
            Case Else : Return True
        End Select
        Dim a As Byte() = Process(pdu.ToArray)
        If (a(0) And &H80) <> 0 Then Return True
        If a(0) = 5 OrElse a(0) = 16 Then Answer = New Byte() {6} : Return True
        Dim t As String
        If a(0) = 1 Then
            t = String.Concat(Enumerable.Range(0, pdu(4)).Select(Function(i) If(((a(2 + i \ 8) >> (i Mod 8)) And 1) = 1, "1", "0")))
        Else
            t = String.Join(",", Enumerable.Range(0, pdu(4)).Select(Function(i) (a(2 + i * 2) * 256 + a(3 + i * 2)).ToString("X4")))
        End If
        Dim r As New List(Of Byte) From {2}
        r.AddRange(t.Select(Function(c) CByte(AscW(c))))
        r.Add(3)
        bcc = 0
        For i As Integer = 1 To r.Count - 1
            bcc = bcc Xor r(i)
        Next
        r.Add(bcc)
        Answer = r.ToArray
        Return True
    End Function

    ''' <summary>The meter: each command ends with CR; it answers "0" CR, then the data line and CR.</summary>
    Sub ServeMeter(ByVal PortName As String)
        Dim port As New SerialPort(PortName, Baud, Parity.None, 8, StopBits.One)
        port.NewLine = vbCr
        port.ReadTimeout = SerialPort.InfiniteTimeout
        port.Open()
        Console.WriteLine("meter on {0} at {1}", PortName, Baud)
        Dim turn As Integer = 0
        Do
            Dim cmd As String = port.ReadLine.Trim
            Dim reading As String = Readings(Math.Min(turn, Readings.Count - 1))
            Select Case cmd.ToUpper
                Case "ID" : port.Write("0" & vbCr & MeterId & vbCr)
                Case "QM"
                    port.Write("0" & vbCr & reading & vbCr)
                    turn += 1
                Case "QDDA"
                    Dim r As String() = reading.Split(","c)
                    port.Write("0" & vbCr & String.Join(",", r(1), "NONE", "AUTO", r(1), r(0), r(1), r(2)) & vbCr)
                Case Else : port.Write("1" & vbCr)
            End Select
        Loop
    End Sub
End Module
