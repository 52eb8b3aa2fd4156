' Stand-in for the commercial Modbus TCP master component (namespace WSMBT) that no registry
' serves. A small working replacement written from its callers: the Modbus application layer of
' WSMBS.ModbusMaster sent over TCP with the MBAP header (transaction id, protocol 0, length,
' unit id). It has no licensing of its own.
Imports System.Net.Sockets

Namespace WSMBT

    Public Class WSMBTControl
        Inherits WSMBS.ModbusMaster
        Public ConnectTimeout As Integer = 1000
        Private Client As TcpClient
        Private Transaction As UShort

        Public Function Connect(ByVal IPAddress As String, ByVal Port As Integer) As WSMBS.Result
            Close()
            Client = New TcpClient
            Try
                If Not Client.ConnectAsync(IPAddress, Port).Wait(ConnectTimeout) Then Throw New TimeoutException
                Return WSMBS.Result.SUCCESS
            Catch ex As Exception
                Close()
                Return WSMBS.Result.CONNECT_ERROR
            End Try
        End Function

        Public Sub Close()
            If Client IsNot Nothing Then Client.Close()
            Client = Nothing
        End Sub

        Protected Overrides Function Transact(ByVal UnitID As Byte, ByVal Pdu As Byte(), ByRef Answer As Byte()) As WSMBS.Result
            If Client Is Nothing OrElse Not Client.Connected Then Return WSMBS.Result.ISCLOSED
            Transaction = CUShort((Transaction + 1) And &HFFFF)
            Dim f(Pdu.Length + 6) As Byte
            f(0) = CByte(Transaction >> 8) : f(1) = CByte(Transaction And &HFF)
            f(4) = CByte((Pdu.Length + 1) >> 8) : f(5) = CByte((Pdu.Length + 1) And &HFF)
            f(6) = UnitID
            Pdu.CopyTo(f, 7)
            TxBuffer = f
            Dim s As NetworkStream = Client.GetStream
            s.ReadTimeout = ResponseTimeout
            Try
                s.Write(f, 0, f.Length)
                Dim head As Byte() = ReadExactly(s, 7)
                Dim body As Byte() = ReadExactly(s, ((CInt(head(4)) << 8) Or head(5)) - 1)
                RxBuffer = head.Concat(body).ToArray
                If head(0) <> f(0) OrElse head(1) <> f(1) OrElse head(6) <> UnitID Then Return WSMBS.Result.RESPONSE
                Answer = body
                Return WSMBS.Result.SUCCESS
            Catch ex As IO.IOException
                RxBuffer = New Byte() {}
                Return WSMBS.Result.RESPONSE_TIMEOUT
            End Try
        End Function

        Private Shared Function ReadExactly(ByVal s As NetworkStream, ByVal n As Integer) As Byte()
            Dim b(n - 1) As Byte, got As Integer
            While got < n
                Dim k As Integer = s.Read(b, got, n - got)
                If k = 0 Then Throw New IO.IOException("closed")
                got += k
            End While
            Return b
        End Function
    End Class

End Namespace
