''' <summary>
''' The Modbus TCP/IP link of clsMR310ModBusUniversal: WSMBT.WSMBTControl, the unit id
''' being the device address.
''' </summary>
Public Class clsWSMBT
    Inherits clsWsMBLink
    ''' <summary>
    ''' The WSMBT control owns the TCP connection and the Modbus TCP framing. Each override below
    ''' passes its arguments straight through and returns the control's result unchanged.
    ''' </summary>
    Private WithEvents WSMBT1 As New WSMBT.WSMBTControl

    ''' <summary>
    ''' Unlike the serial links, Port is the TCP port here and IPAddress a real address. PortName
    ''' and Baudrate are left untouched.
    ''' </summary>
    Public Overrides Function Connect(IPAddress As String, Port As Integer) As intfWsMB.Result
        Me.IpAddress = IPAddress
        ' Both timeouts are copied from the inherited properties only at this point, so they must
        ' be set before Connect to apply to this connection.
        WSMBT1.ConnectTimeout = ConnectTimeout
        WSMBT1.ResponseTimeout = ResponseTimeout
        Return WSMBT1.Connect(IPAddress, Port)
    End Function
    Public Overrides Sub close()
        ' Closing keeps the control, so the next Connect reuses it with fresh timeouts.
        WSMBT1.Close()
    End Sub
    Public Overrides Function GetLastErrorString() As String
        Return WSMBT1.GetLastErrorString
    End Function
    Public Overrides Function ReadHoldingRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Register() As Short) As intfWsMB.Result
        Return WSMBT1.ReadHoldingRegisters(UnitID, Address, Quantity, Register)
    End Function
    Public Overrides Function ReadInputRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Registers() As Short) As intfWsMB.Result
        Return WSMBT1.ReadInputRegisters(UnitID, Address, Quantity, Registers)
    End Function
    Public Overrides Function WriteMultipleRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, Register() As Short) As intfWsMB.Result
        Return WSMBT1.WriteMultipleRegisters(UnitID, Address, Quantity, Register)
    End Function
    Public Overrides Function WriteSingleCoil(UnitID As Byte, Address As UShort, Coil As Boolean) As intfWsMB.Result
        Return WSMBT1.WriteSingleCoil(UnitID, Address, Coil)
    End Function
    Public Overrides Function ReadCoils(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef DiscreteInputs() As Boolean) As intfWsMB.Result
        Return WSMBT1.ReadCoils(UnitID, Address, Quantity, DiscreteInputs)
    End Function
    Public Overrides Function GetRxBuffer(ByRef byteArray() As Byte) As Integer
        Return WSMBT1.GetRxBuffer(byteArray)
    End Function
    ''' <summary>
    ''' Fills byteArray with the last frame sent; the returned count comes from the control.
    ''' </summary>
    Public Overrides Function GetTxBuffer(ByRef byteArray() As Byte) As Integer
        Return WSMBT1.GetTxBuffer(byteArray)
    End Function
End Class
