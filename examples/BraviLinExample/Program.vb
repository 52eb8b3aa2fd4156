' BraviLin example: connects to an MR320 over Modbus TCP/IP (the device stand-in on this machine
' by default) and prints its name, version and position.
'   mono BraviLinExample.exe [IP address] [device address]
Imports BraviLin

Module Program
    Sub Main(ByVal args As String())
        Dim MR310 As New clsMR310ModBusUniversal
        MR310.DeviceAddress = CByte(If(args.Length > 1, args(1), "234"))
        MR310.InitPortTCP_IP(If(args.Length > 0, args(0), "127.0.0.1"))
        Console.WriteLine(MR310.ConnectionString)
        If Not MR310.Connected Then Environment.Exit(1)
        Console.WriteLine("Device name: " & MR310.DeviceName)
        Console.WriteLine("Version:     " & MR310.Version)
        Console.WriteLine("Position:    " & MR310.EncoderCount)
        MR310.Close()
    End Sub
End Module
