Imports BraviLin
Imports Xunit

''' <summary>clsMR310ModBusUniversal as Zappy400 uses it, over its three links.</summary>
Public Class MR310UniversalTests

    ''' <summary>
    ''' Opens a driver at address 234 over the link named by Mode; Unit serves only the serial
    ''' links, so tcp may pass Nothing.
    ''' </summary>
    Public Shared Function Connect(ByVal Mode As String, ByVal Unit As StandIn) As clsMR310ModBusUniversal
        Dim MR310 As New clsMR310ModBusUniversal
        MR310.DeviceAddress = 234
        Select Case Mode
            ' StandIn's tcp mode listens on port 1312 at 127.0.0.1.
            Case "tcp" : MR310.InitPortTCP_IP("127.0.0.1")
            Case "rtu" : MR310.InitPortSerialRTU(Unit.PortName)
            Case "iso" : MR310.InitPortISO_Serial(Unit.PortName)
        End Select
        Return MR310
    End Function

    <Theory>
    <InlineData("tcp")>
    <InlineData("rtu")>
    <InlineData("iso")>
    Public Sub ConnectReadsNameAndVersion(ByVal Mode As String)
        Using unit As New StandIn("MR320.txt", Mode)
            Dim MR310 As clsMR310ModBusUniversal = Connect(Mode, unit)
            ' ConnectionString is the message shown if Connected is False.
            Assert.True(MR310.Connected, MR310.ConnectionString)
            Assert.Equal("MR320", MR310.DeviceName)
            Assert.Equal("2.21", MR310.Version)
            MR310.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AnMR310ConnectsOverRtu()
        Dim data As String = IO.Path.Combine(IO.Path.GetTempPath, "mr310-" & Guid.NewGuid.ToString("N") & ".txt")
        ' MR320.txt with every "MR320" turned into "MR310", in a temp file removed at the end.
        IO.File.WriteAllText(data, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MR320.txt")).Replace("MR320", "MR310"))
        Using unit As New StandIn(data, "rtu")
            Dim MR310 As clsMR310ModBusUniversal = Connect("rtu", unit)
            Assert.True(MR310.Connected, MR310.ConnectionString)
            Assert.Equal(2.21, MR310.GetVersion)
            MR310.Close()
        End Using
        IO.File.Delete(data)
    End Sub

    <Fact>
    Public Sub QuadRegistersCarryAll64BitsInOneRequest()
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim MR310 As clsMR310ModBusUniversal = Connect("tcp", unit)
            ' 4294967301 = 2^32 + 5, so registers 1000 to 1003 take the words 0, 1, 0, 5, high
            ' word first, and the 5 lands at 1003.
            MR310.SendCommand(clsMR310ModBusUniversal.DataID.WriteHoldingReg4, "1000", "4294967301")   ' &H1_0000_0005
            Assert.True(unit.Saw("reg 1003 = 5"))
            Assert.Single(unit.Output, Function(l) l.StartsWith("reg 1000 "))
            ' Reading four registers back rebuilds the same 64-bit value as text.
            Assert.Equal("4294967301", MR310.GetCommand(clsMR310ModBusUniversal.DataID.ReadHoldingReg4, "1000"))
            MR310.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ConnectWithNothingThereFails()
        ' With nothing listening on port 1312, Connected is False and ConnectionString starts with
        ' "FAILED to connect".
        Dim MR310 As clsMR310ModBusUniversal = Connect("tcp", Nothing)
        Assert.False(MR310.Connected)
        Assert.StartsWith("FAILED to connect", MR310.ConnectionString)
    End Sub
End Class
