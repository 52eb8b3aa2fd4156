''' <summary>
''' What the three links of clsMR310ModBusUniversal (clsWSMBSRTU, clsWSMBT, clsSerialISO) share:
''' the settings, the overloads with the extra offset argument (the offset is not used: they do
''' what the plain call does) and the interface members that nothing calls, which answer
''' ILLEGAL_FUNCTION.
''' </summary>
Public MustInherit Class clsWsMBLink
    Implements intfWsMB

    ''' <summary>
    ''' Set by the serial links' Connect from its IPAddress argument; clsWSMBT leaves it unset.
    ''' </summary>
    Public Property PortName As String Implements intfWsMB.PortName
    ''' <summary>
    ''' Only clsWSMBT.Connect assigns this.
    ''' </summary>
    Public Property IpAddress As String Implements intfWsMB.IpAddress
    ''' <summary>
    ''' The serial links overwrite this default with the Port argument of Connect.
    ''' </summary>
    Public Property Baudrate As Integer = 9600 Implements intfWsMB.Baudrate
    ''' <summary>
    ''' In milliseconds. The RTU and TCP links copy it into their control at Connect, while
    ''' clsSerialISO reads it again on every exchange.
    ''' </summary>
    Public Property ResponseTimeout As Integer = 500 Implements intfWsMB.ResponseTimeout
    ''' <summary>
    ''' Only clsWSMBT passes this on, at Connect.
    ''' </summary>
    Public Property ConnectTimeout As Integer = 1000 Implements intfWsMB.ConnectTimeout

    ''' <summary>
    ''' IPAddress and Port are reused per link: port name and baud rate for the serial links,
    ''' address and TCP port for clsWSMBT.
    ''' </summary>
    Public MustOverride Function Connect(IPAddress As String, Port As Integer) As intfWsMB.Result Implements intfWsMB.Connect
    Public MustOverride Sub close() Implements intfWsMB.close
    Public MustOverride Function GetLastErrorString() As String Implements intfWsMB.GetLastErrorString
    Public MustOverride Function ReadHoldingRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Register() As Short) As intfWsMB.Result Implements intfWsMB.ReadHoldingRegisters
    Public MustOverride Function ReadInputRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Registers() As Short) As intfWsMB.Result Implements intfWsMB.ReadInputRegisters
    Public MustOverride Function WriteMultipleRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, Register() As Short) As intfWsMB.Result Implements intfWsMB.WriteMultipleRegisters
    Public MustOverride Function WriteSingleCoil(UnitID As Byte, Address As UShort, Coil As Boolean) As intfWsMB.Result Implements intfWsMB.WriteSingleCoil
    Public MustOverride Function ReadCoils(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef DiscreteInputs() As Boolean) As intfWsMB.Result Implements intfWsMB.ReadCoils
    ''' <summary>
    ''' Fills byteArray with the last received frame and returns its length. clsSerialISO copies at
    ''' most byteArray.Length bytes but still returns the full length.
    ''' </summary>
    Public MustOverride Function GetRxBuffer(ByRef byteArray() As Byte) As Integer Implements intfWsMB.GetRxBuffer
    Public MustOverride Function GetTxBuffer(ByRef byteArray() As Byte) As Integer Implements intfWsMB.GetTxBuffer

    ''' <summary>
    ''' The offset argument is dropped and the link's four-argument override runs, so reading always
    ''' starts at Address.
    ''' </summary>
    Public Function ReadHoldingRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Register() As Short, offset As Byte) As intfWsMB.Result Implements intfWsMB.ReadHoldingRegisters
        Return ReadHoldingRegisters(UnitID, Address, Quantity, Register)
    End Function
    Public Function ReadInputRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Registers() As Short, offset As Integer) As intfWsMB.Result Implements intfWsMB.ReadInputRegisters
        Return ReadInputRegisters(UnitID, Address, Quantity, Registers)
    End Function
    ''' <summary>
    ''' Same as the plain write: offset is ignored and Register is sent from index 0.
    ''' </summary>
    Public Function WriteMultipleRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, Register() As Short, offset As Byte) As intfWsMB.Result Implements intfWsMB.WriteMultipleRegisters
        Return WriteMultipleRegisters(UnitID, Address, Quantity, Register)
    End Function

    ''' <summary>
    ''' Answers without touching the link, so nothing is sent and the link's last error string still
    ''' describes the previous exchange.
    ''' </summary>
    Public Function ReadDiscreteInputs(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef DiscreteInputs() As Boolean) As intfWsMB.Result Implements intfWsMB.ReadDiscreteInputs
        Return intfWsMB.Result.ILLEGAL_FUNCTION
    End Function
    Public Function ReadUserDefinedCoils(UnitID As Byte, [function] As Byte, Address As UShort, Quantity As UShort, ByRef coils() As Boolean) As intfWsMB.Result Implements intfWsMB.ReadUserDefinedCoils
        Return intfWsMB.Result.ILLEGAL_FUNCTION
    End Function
    Public Function ReadUserDefinedRegisters(UnitID As Byte, [function] As Byte, Address As UShort, Quantity As UShort, ByRef Registers() As Short, offset As Integer) As intfWsMB.Result Implements intfWsMB.ReadUserDefinedRegisters
        Return intfWsMB.Result.ILLEGAL_FUNCTION
    End Function
    Public Function ReadWriteMultipleRegisters(UnitID As Byte, readAddress As UShort, readQuantity As UShort, ByRef readRegisters() As Short, writeAddress As UShort, writeQuantity As UShort, ByRef writeRegisters() As Short) As intfWsMB.Result Implements intfWsMB.ReadWriteMultipleRegisters
        Return intfWsMB.Result.ILLEGAL_FUNCTION
    End Function
    ''' <summary>
    ''' Reinterprets the 32 bits built by RegisterToInt32 as a single-precision float. For example,
    ''' hi &amp;H3F80 and lo 0 give &amp;H3F800000, which reads back as 1.0.
    ''' </summary>
    Public Function RegisterToFloat(hiReg As Short, loReg As Short) As Single Implements intfWsMB.RegisterToFloat
        Return BitConverter.ToSingle(BitConverter.GetBytes(RegisterToInt32(hiReg, loReg)), 0)
    End Function
    Public Function RegisterToInt32(hiReg As Short, loReg As Short) As Integer Implements intfWsMB.RegisterToInt32
        ' The shift discards the upper sign bits of hiReg. The mask keeps a negative loReg from
        ' filling the high half. For example, hi 1 and lo -1 give &H1FFFF = 131071, and hi -1 and
        ' lo 0 give -65536.
        Return (CInt(hiReg) << 16) Or (loReg And &HFFFF)
    End Function
    Public Function ReportSlaveID(UnitID As Byte, byteCount As Byte, deviceSpecific() As Byte) As intfWsMB.Result Implements intfWsMB.ReportSlaveID
        Return intfWsMB.Result.ILLEGAL_FUNCTION
    End Function
    Public Function WriteMultipleCoils(UnitID As Byte, Address As UShort, Quantity As UShort, Coils() As Boolean) As intfWsMB.Result Implements intfWsMB.WriteMultipleCoils
        Return intfWsMB.Result.ILLEGAL_FUNCTION
    End Function
    Public Function WriteMultipleCoils(UnitID As Byte, Address As UShort, Quantity As UShort, Coils() As Boolean, offset As Integer) As intfWsMB.Result Implements intfWsMB.WriteMultipleCoils
        Return intfWsMB.Result.ILLEGAL_FUNCTION
    End Function
    Public Function WriteSingleRegister(UnitID As Byte, Address As UShort, Register As Short) As intfWsMB.Result Implements intfWsMB.WriteSingleRegister
        ' Sent as a one-register multiple write. On the ISO link this becomes a "W" message with a
        ' single four-digit field.
        Return WriteMultipleRegisters(UnitID, Address, 1, New Short() {Register})
    End Function
    Public Function WriteUserDefinedCoils(UnitID As Byte, [function] As Byte, Address As UShort, Quantity As UShort, Coils() As Boolean) As intfWsMB.Result Implements intfWsMB.WriteUserDefinedCoils
        Return intfWsMB.Result.ILLEGAL_FUNCTION
    End Function
    Public Function WriteUserDefinedRegisters(UnitID As Byte, [function] As Byte, Address As UShort, Quantity As UShort, ByRef Registers() As Short, offset As Integer) As intfWsMB.Result Implements intfWsMB.WriteUserDefinedRegisters
        Return intfWsMB.Result.ILLEGAL_FUNCTION
    End Function
    Public Function GetDiagnostics() As String Implements intfWsMB.GetDiagnostics
        ' Diagnostics are only the link's last error text.
        Return GetLastErrorString()
    End Function
End Class
