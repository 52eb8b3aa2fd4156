Imports BraviLin
Imports Xunit

''' <summary>clsMR310ModBusUniversal as Zappy400 uses it, over its three links.</summary>
Public Class MR310UniversalTests

    Public Shared Function Connect(ByVal Mode As String, ByVal Unit As StandIn) As clsMR310ModBusUniversal
        Dim MR310 As New clsMR310ModBusUniversal
        MR310.DeviceAddress = 234
        Select Case Mode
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
            Assert.True(MR310.Connected, MR310.ConnectionString)
            Assert.Equal("MR320", MR310.DeviceName)
            Assert.Equal("2.21", MR310.Version)
            MR310.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ConnectWithNothingThereFails()
        Dim MR310 As clsMR310ModBusUniversal = Connect("tcp", Nothing)
        Assert.False(MR310.Connected)
        Assert.StartsWith("FAILED to connect", MR310.ConnectionString)
    End Sub
End Class
