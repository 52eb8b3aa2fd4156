''' <summary>
''' The serial Modbus RTU link of clsMR310ModBusUniversal: WSMBS.WSMBSControl set to RTU, no
''' parity, one stop bit.
''' </summary>
Public Class clsWSMBSRTU
    Inherits clsWsMBLink
    ''' <summary>
    ''' The WSMBS control does all of the RTU framing, checksum and timing. Every override below
    ''' forwards to it unchanged, so the results, error text and frame buffers that callers see are
    ''' the control's own.
    ''' </summary>
    Private WithEvents WSMBS1 As New WSMBS.WSMBSControl

    ''' <summary>
    ''' Here IPAddress carries the serial port name and Port the baud rate. Both are also stored in
    ''' the inherited PortName and Baudrate. They must be copied onto the control before Open,
    ''' because Open is the call that uses them.
    ''' </summary>
    Public Overrides Function Connect(IPAddress As String, Port As Integer) As intfWsMB.Result
        PortName = IPAddress
        Baudrate = Port
        WSMBS1.PortName = IPAddress
        WSMBS1.BaudRate = Port
        WSMBS1.Mode = WSMBS.Mode.RTU
        WSMBS1.Parity = WSMBS.Parity.None
        WSMBS1.StopBits = 1
        ' The inherited ResponseTimeout is read only here, so a change made to it after Connect
        ' takes effect only at the next Connect.
        WSMBS1.ResponseTimeout = ResponseTimeout
        Return WSMBS1.Open()
    End Function
    ''' <summary>
    ''' The control is closed but kept, so a later Connect reopens the same control with the new
    ''' settings.
    ''' </summary>
    Public Overrides Sub close()
        WSMBS1.Close()
    End Sub
    Public Overrides Function GetLastErrorString() As String
        Return WSMBS1.GetLastErrorString
    End Function
    Public Overrides Function ReadHoldingRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Register() As Short) As intfWsMB.Result
        Return WSMBS1.ReadHoldingRegisters(UnitID, Address, Quantity, Register)
    End Function
    Public Overrides Function ReadInputRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Registers() As Short) As intfWsMB.Result
        Return WSMBS1.ReadInputRegisters(UnitID, Address, Quantity, Registers)
    End Function
    Public Overrides Function WriteMultipleRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, Register() As Short) As intfWsMB.Result
        Return WSMBS1.WriteMultipleRegisters(UnitID, Address, Quantity, Register)
    End Function
    Public Overrides Function WriteSingleCoil(UnitID As Byte, Address As UShort, Coil As Boolean) As intfWsMB.Result
        Return WSMBS1.WriteSingleCoil(UnitID, Address, Coil)
    End Function
    Public Overrides Function ReadCoils(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef DiscreteInputs() As Boolean) As intfWsMB.Result
        Return WSMBS1.ReadCoils(UnitID, Address, Quantity, DiscreteInputs)
    End Function
    ''' <summary>
    ''' Fills byteArray with the last frame the control received; the count returned is the
    ''' control's.
    ''' </summary>
    Public Overrides Function GetRxBuffer(ByRef byteArray() As Byte) As Integer
        Return WSMBS1.GetRxBuffer(byteArray)
    End Function
    Public Overrides Function GetTxBuffer(ByRef byteArray() As Byte) As Integer
        Return WSMBS1.GetTxBuffer(byteArray)
    End Function
End Class
