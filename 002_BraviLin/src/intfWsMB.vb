''' <summary>
''' Defines the contract for a Modbus master client. Callers connect to an address and port, then
''' read or write coils, discrete inputs and registers, each addressed by unit ID, start address and
''' quantity, and each call returns a Result code. Read data comes back through ByRef arrays, so an
''' implementation can supply or resize them, while most writes take their data by value. Timeouts,
''' port, address and baud rate are exposed as properties. Raw transmit and receive buffers and
''' diagnostics text can also be fetched.
''' </summary>
Public Interface intfWsMB
    ''' <summary>
    ''' Framing choices for network transports, numbered 0 to 3 in declaration order.
    ''' </summary>
    Enum modeTCP
        TCP_IP
        RTU_OVER_TCP_IP
        ASCII_OVER_TCP_IP
        UDP_IP
    End Enum
    Enum ModeRTU
        RTU
        ASCII
    End Enum
    Enum Parity
        None
        Odd
        Even
    End Enum
    ''' <summary>
    ''' SUCCESS is 0, and codes 1 to 11 mirror the Modbus exception codes a slave returns. Nine is
    ''' skipped, so GATEWAY_PATH_UNAVAILABLE is pinned to 10 and GATEWAY_DEVICE_FAILED follows as
    ''' 11.
    ''' </summary>
    Enum Result
        SUCCESS                         '=0

        '********************************************'
        '    MODBUS SLAVE EXCEPTION CODE'S'           '
        '********************************************'
        ILLEGAL_FUNCTION                '=1
        ILLEGAL_DATA_ADDRESS            '=2
        ILLEGAL_DATA_VALUE              '=3
        SLAVE_DEVICE_FAILURE            '=4
        ACKNOWLEDGE                     '=5
        SLAVE_DEVICE_BUSY               '=6
        NEGATIVE_ACKNOWLEDGE            '=7
        MEMORY_PARITY_ERROR             '=8
        GATEWAY_PATH_UNAVAILABLE = 10   '=10
        GATEWAY_DEVICE_FAILED           '=11
        '********************************************'
        '*********************************************
        '    MODBUS MASTER - INTERFACE : EXCEPTION CODES
        '***********************************************
        CONNECT_ERROR = 200
        ''' <summary>
        ''' Counts on from CONNECT_ERROR = 200, so this is 201, WRITE is 202 and READ is 203.
        ''' </summary>
        CONNECT_TIMEOUT
        WRITE
        READ
        '********************************************'
        'MODBUS MASTER - PROTOCOL : ERROR RESPONSE CODES
        '********************************************'
        RESPONSE_TIMEOUT = 300
        ''' <summary>
        ''' Counting from RESPONSE_TIMEOUT = 300, ISCLOSED is 301 and so on up to TRANSACTIONID at
        ''' 307, so inserting or reordering members here renumbers every code after them.
        ''' </summary>
        ISCLOSED
        CRC
        RESPONSE
        BYTECOUNT
        QUANTITY
        [FUNCTION]
        TRANSACTIONID 'msg was not successfully delivered
        '********************************************'
        'DEMO ERROR CODE
        '********************************************'
        DEMO_TIMEOUT = 1000

    End Enum

    Function Connect(IPAddress As String, Port As Integer) As Result

    Function GetLastErrorString() As String

    Sub close()

    Function ReadCoils(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef DiscreteInputs() As Boolean) As Result

    Function ReadDiscreteInputs(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef DiscreteInputs() As Boolean) As Result

    Function ReadHoldingRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Register() As Short) As Result

    ''' <summary>
    ''' The offset here is a Byte, so it can only reach 0 to 255, unlike the Integer offsets of
    ''' other overloads.
    ''' </summary>
    Function ReadHoldingRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Register() As Short, offset As Byte) As Result


    Function ReadInputRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Registers() As Short) As Result

    Function ReadInputRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, ByRef Registers() As Short, offset As Integer) As Result

    Property ResponseTimeout As Integer

    Property ConnectTimeout As Integer

    Function ReadUserDefinedCoils(UnitID As Byte, [function] As Byte, Address As UShort, Quantity As UShort, ByRef coils() As Boolean) As Result

    Function ReadUserDefinedRegisters(UnitID As Byte, [function] As Byte, Address As UShort, Quantity As UShort, ByRef Registers() As Short, offset As Integer) As Result

    Function ReadWriteMultipleRegisters(UnitID As Byte, readAddress As UShort, readQuantity As UShort, ByRef readRegisters() As Short, writeAddress As UShort, writeQuantity As UShort, ByRef writeRegisters() As Short) As Result

    ''' <summary>
    ''' Combines two 16-bit registers into one 32-bit value, taking the parameters in high, low
    ''' order.
    ''' </summary>
    Function RegisterToFloat(hiReg As Short, loReg As Short) As Single

    Function RegisterToInt32(hiReg As Short, loReg As Short) As Integer

    ''' <summary>
    ''' deviceSpecific is passed by value, so an implementation can fill the caller's array but
    ''' cannot replace or resize it.
    ''' </summary>
    Function ReportSlaveID(UnitID As Byte, byteCount As Byte, deviceSpecific() As Byte) As Result

    Function WriteMultipleCoils(UnitID As Byte, Address As UShort, Quantity As UShort, Coils() As Boolean) As Result

    Function WriteMultipleCoils(UnitID As Byte, Address As UShort, Quantity As UShort, Coils() As Boolean, offset As Integer) As Result

    Function WriteMultipleRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, Register() As Short) As Result

    Function WriteMultipleRegisters(UnitID As Byte, Address As UShort, Quantity As UShort, Register() As Short, offset As Byte) As Result

    Function WriteSingleCoil(UnitID As Byte, Address As UShort, Coil As Boolean) As Result

    Function WriteSingleRegister(UnitID As Byte, Address As UShort, Register As Short) As Result

    Function WriteUserDefinedCoils(UnitID As Byte, [function] As Byte, Address As UShort, Quantity As UShort, Coils() As Boolean) As Result

    Function WriteUserDefinedRegisters(UnitID As Byte, [function] As Byte, Address As UShort, Quantity As UShort, ByRef Registers() As Short, offset As Integer) As Result


    ''' <summary>
    ''' ByRef lets an implementation hand back a newly allocated array rather than filling one the
    ''' caller sized.
    ''' </summary>
    Function GetRxBuffer(ByRef byteArray() As Byte) As Integer

    Function GetTxBuffer(ByRef byteArray() As Byte) As Integer

    Function GetDiagnostics() As String

    Property PortName As String
    Property IpAddress As String
    Property Baudrate As Integer
End Interface
