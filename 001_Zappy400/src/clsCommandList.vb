Imports BraviLin
Imports ID = BraviLin.clsMR310ModBusUniversal.DataID

''' <summary>
''' The encoder's parameter table, one row a register of the MR310 register list
''' (clsMR310ModBusUniversal.ModBus). ctlEncoder reads some columns by position: 0 Parameter,
''' 1 Register, 2 R/W, 3 Default, 4 Unit, 5 Min. Value, 6 Max. Value, 7 Value, then Read_ID,
''' Write_ID and Version (the lowest firmware for the row). The Modbus table writes the register
''' in decimal, the ISO table in hex.
''' </summary>
Public Class clsCommandList
    Enum cmdMode
        Read_Only = 0
        Read_Write = 1
    End Enum

    Public Version As Double
    Private ReadOnly Table As New DataTable("MR310Parameters")

    ' Name, register, mode, default, unit, min, max, size (1 or 2 registers, 0 text)
    Private Shared ReadOnly Rows As Object(,) = {
        {"Device Name", &H400, cmdMode.Read_Only, "MR320", "", 0, 0, 0},
        {"Version", &H404, cmdMode.Read_Only, "", "", 0, 0, 0},
        {"Serial Number", &H408, cmdMode.Read_Only, "", "", 0, 2147483647, 2},
        {"Device Address", &H104, cmdMode.Read_Only, "234", "", 1, 247, 1},
        {"Operating Mode", &H105, cmdMode.Read_Write, "0", "", 0, 3, 1},
        {"Encoder Slits", &H110, cmdMode.Read_Write, "360", "slits", 1, 10000, 1},
        {"Cal Interval", &H111, cmdMode.Read_Write, "10", "s", 1, 255, 1},
        {"Duty Cycle", &H112, cmdMode.Read_Write, "50", "%", 1, 100, 1},
        {"Voltage Mode", &H200, cmdMode.Read_Write, "1", "", 0, 3, 1},
        {"Voltage Scale", &H201, cmdMode.Read_Write, "1000", "RPM", 1, 1000000, 2},
        {"Voltage Filter", &H203, cmdMode.Read_Write, "4", "", 2, 64, 1},
        {"Current Mode", &H204, cmdMode.Read_Write, "1", "", 0, 5, 1},
        {"Current Scale", &H205, cmdMode.Read_Write, "1000", "RPM", 1, 1000000, 2},
        {"Current Filter", &H207, cmdMode.Read_Write, "4", "", 2, 64, 1},
        {"Counter Reset Mode", &H208, cmdMode.Read_Write, "0", "", 0, 3, 1},
        {"Counter Preset", &H209, cmdMode.Read_Write, "0", "counts", -1000000, 1000000, 2},
        {"Direction", &H20B, cmdMode.Read_Write, "0", "", 0, 1, 1},
        {"Quad Divider", &H210, cmdMode.Read_Write, "1", "", 1, 16, 1},
        {"Counter Multiplier", &H211, cmdMode.Read_Write, "1", "", 1, 4, 1},
        {"Reset On Count", &H212, cmdMode.Read_Write, "0", "counts", 0, 1000000, 2}}

    Public Sub New()
        Table.Columns.Add("Parameter", GetType(String))
        Table.Columns.Add("Register", GetType(String))
        Table.Columns.Add("R/W", GetType(cmdMode))
        Table.Columns.Add("Default", GetType(String))
        Table.Columns.Add("Unit", GetType(String))
        Table.Columns.Add("Min. Value", GetType(Double))
        Table.Columns.Add("Max. Value", GetType(Double))
        Table.Columns.Add("Value", GetType(Object))
        Table.Columns.Add("Read_ID", GetType(Integer))
        Table.Columns.Add("Write_ID", GetType(Integer))
        Table.Columns.Add("Version", GetType(Double))
        AddHandler Table.ColumnChanging, AddressOf ValueChanging
    End Sub

    ''' <summary>A value that is a number is kept as one; other text ("err", a name) and the text rows' values (name, version) stay text.</summary>
    Private Sub ValueChanging(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        Dim TextRow As Boolean = Not e.Row.IsNull(8) AndAlso (e.Row(8) = ID.ReadHoldingText OrElse e.Row(8) = ID.ISOReadHoldingText)
        If e.Column.Ordinal = 7 AndAlso Not TextRow AndAlso TypeOf e.ProposedValue Is String AndAlso IsNumeric(e.ProposedValue) Then e.ProposedValue = CDbl(e.ProposedValue)
    End Sub

    Public Sub LoadCmdTableModbus()
        Load(False)
    End Sub

    Public Sub LoadCmdTableISO()
        Load(True)
    End Sub

    Private Sub Load(ByVal ISO As Boolean)
        Dim reads As ID() = If(ISO, {ID.ISOReadHoldingText, ID.ISOReadHoldingReg1, ID.ISOReadHoldingReg2}, {ID.ReadHoldingText, ID.ReadHoldingReg1, ID.ReadHoldingReg2})
        Dim writes As ID() = If(ISO, {ID.ISOWriteHoldingReg4, ID.ISOWriteHoldingReg1, ID.ISOWriteHoldingReg2}, {ID.WriteHoldingReg4, ID.WriteHoldingReg1, ID.WriteHoldingReg2})
        Table.Rows.Clear()
        For i As Integer = 0 To Rows.GetUpperBound(0)
            Dim register As String = If(ISO, Hex(Rows(i, 1)), CStr(Rows(i, 1)))
            Table.Rows.Add(Rows(i, 0), register, Rows(i, 2), Rows(i, 3), Rows(i, 4), Rows(i, 5), Rows(i, 6), Rows(i, 3), reads(Rows(i, 7)), writes(Rows(i, 7)), 0)
        Next
        Table.AcceptChanges()
    End Sub

    Public Function GetCmdTable() As DataTable
        Return Table
    End Function

    Public Function GetTableName() As String
        Return Table.TableName
    End Function
End Class
