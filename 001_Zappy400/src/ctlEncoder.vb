' A Windows Forms user control that shows a device parameter table in an editable grid, reads the
' table from and writes it to the device through MR310, and saves or loads it as Name=value text
' files. DefineDataGrid must run first: it builds the command table and the nested myGrid, which
' checks each edited row and raises RowChanged to flag edits not yet sent. UpLoadParameters fills
' the table from the device, and DownLoadParameters checks every read-write row through
' myGrid.TestRow before it sends any value. Both drive the statbar progress bar through MaxStatus.
' DefaultPath is shared by the file dialogs and is kept in a file next to the executable by
' GetDataPath and SaveDataPath.
Option Explicit On
Imports System
Imports System.Threading
Imports System.IO
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports System.Globalization
Imports BraviLin

Partial Public Class ctlEncoder

    ''' <summary>
    ''' Start folder for both file dialogs. It is updated after each save or load and persisted by
    ''' SaveDataPath.
    ''' </summary>
    Private DefaultPath As String
    ''' <summary>
    ''' Denominator for SetStatus, set to the table's row count before each upload or download loop.
    ''' </summary>
    Private MaxStatus As Integer
    Private Version As String
    ''' <summary>
    ''' Fixed en-US culture, so version strings parse with '.' as the decimal separator whatever the
    ''' machine's locale is.
    ''' </summary>
    Private myCulture As Globalization.CultureInfo = New CultureInfo("en-US")

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' DataGrid that keeps the cursor in the editable column, refuses read-only rows and checks the
    ''' last edited row against its min/max range each time the current cell moves.
    ''' </summary>
    Public Class myGrid
        Inherits DataGrid
        ''' <summary>
        ''' Grid column index of the Value style, the only style not marked ReadOnly in
        ''' DefineDataGrid.
        ''' </summary>
        Dim EditableCol As Integer = 6
        Public Event RowChanged(ByVal RowNumber As Integer)
        Dim GridInitialised As Boolean
        Dim cmdTable As DataTable
        Dim lblerr As Label = New Label
        ''' <summary>
        ''' X position of the error label; its Y is derived from the row number in ShowError.
        ''' </summary>
        Dim ColPos As Integer = 372
        ''' <summary>
        ''' Row that the next cell change validates; after each accepted move it becomes the new
        ''' current row.
        ''' </summary>
        Dim PreviousRow As Integer = 4
        ''' <summary>
        ''' When set, the next cell-change call only clears the flag and returns. This absorbs the
        ''' change caused by moving back from a read-only row.
        ''' </summary>
        Dim NoRowUpdate As Boolean = False
        Dim DispRowIndex As Integer = 0
        ''' <summary>
        ''' Any assignment turns checking on. Until then OnCurrentCellChanged returns at once, so
        ''' the setup in ctlEncoder_Load is not validated.
        ''' </summary>
        Public WriteOnly Property InitChecking() As Boolean
            Set(ByVal Value As Boolean)
                GridInitialised = True
            End Set
        End Property
        Sub New()
            lblerr.Visible = False
            lblerr.BackColor = Color.Red
            lblerr.ForeColor = Color.Yellow
            lblerr.Size = New Size(320, 20)
            lblerr.BorderStyle = BorderStyle.FixedSingle
            lblerr.Font = New Font("Arial", 12, FontStyle.Bold)
            Me.Controls.Add(lblerr)
        End Sub
        ''' <summary>
        ''' Per move: ends the pending edit, snaps to the Value column, rejects read-only rows,
        ''' reports edits, refreshes units and validates the row just left.
        ''' </summary>
        Protected Overrides Sub OnCurrentCellChanged(ByVal e As System.EventArgs)
            Dim myrow As DataRow
            If Not GridInitialised Then Exit Sub
            If NoRowUpdate Then
                NoRowUpdate = False
                Exit Sub
            End If

            lblerr.Visible = False
            Debug.WriteLine("Cell Changed")
            Dim AktRowNumber As Integer
            Dim AktColumNumber As Integer

            AktRowNumber = Me.CurrentCell.RowNumber
            AktColumNumber = Me.CurrentCell.ColumnNumber

            ' Commits the text typed into PreviousRow before its value is read and validated
            ' below.
            EndEdit(TableStyles(0).GridColumnStyles(AktColumNumber), PreviousRow, False)
            CurrentCell = New DataGridCell(AktRowNumber, EditableCol)
            cmdTable = CType(DataSource, DataView).Table


            ' Column 2 of the table holds the command mode. A read-only row sends the cursor back
            ' to PreviousRow, and the message is placed at the clicked row.
            If cmdTable.Rows(AktRowNumber).Item(2) = clsCommandList.cmdMode.Read_Only Then
                Debug.WriteLine("Can not write here")
                NoRowUpdate = True
                DispRowIndex = AktRowNumber
                CurrentRowIndex = PreviousRow
                ShowError("This Field is Read Only!", DispRowIndex)
                Exit Sub
            End If

            ' check if Row is changed
            For Each myrow In cmdTable.Rows
                If myrow.RowState = DataRowState.Modified Then
                    RaiseEvent RowChanged(CurrentRowIndex)
                End If
            Next

            AdjustTableUnits()


            myrow = cmdTable.Rows(PreviousRow)
            ' If the row just left is out of range, the cursor returns there and the message is
            ' placed beside it.
            If Not CheckValue(myrow, PreviousRow) Then

                Debug.WriteLine("Error!")
                CurrentRowIndex = PreviousRow
                ShowError("Number is outside legal range", CurrentRowIndex)
            End If

            PreviousRow = CurrentCell.RowNumber

        End Sub

        ''' <summary>
        ''' Stricter than CheckValue because an empty value also fails. Col is used as a row index
        ''' to place the message, so callers pass the row's position in the table.
        ''' </summary>
        Public Function TestRow(ByVal Row As DataRow, ByVal Col As Integer) As Boolean
            Dim mystring As String
            mystring = CStr(Row.Item(7)).Trim

            If mystring = String.Empty Or Not CheckValue(Row, Col) Then
                Debug.WriteLine("Error in Table!")
                CurrentRowIndex = Col
                ShowError("Number is outside range. No Download!!", Col)
                Return False
            End If

            Return True
        End Function
        ''' <summary>
        ''' Accepts empty text. Otherwise the text must start with a digit or '-' and parse to a
        ''' number within the bounds in columns 5 and 6. For example, with bounds 10..100, "50"
        ''' passes and "5" fails, and "+5" fails because of its first character.
        ''' </summary>
        Private Function CheckValue(ByVal Row As DataRow, ByVal Col As Integer) As Boolean
            Dim mystring As String
            Dim myMinValue As Double
            Dim myMaxValue As Double
            Dim myspecialvalue As Double

            mystring = CStr(Row.Item(7))
            myMinValue = CDbl(Row.Item(5))
            myMaxValue = CDbl(Row.Item(6))
            myspecialvalue = 0

            ' IndexOf > 0 only matches when "Filter" appears after the first character. For such
            ' rows 1 is accepted even outside the range; for all others 0 is.
            If CStr(Row.Item(0)).IndexOf("Filter") > 0 Then
                myspecialvalue = 1
            End If
            mystring = mystring.Trim
            If mystring.Length <= 0 Then
                Return True
            End If

            If Char.IsNumber(mystring.Chars(0)) Or mystring.Chars(0) = "-" Then
                Dim myvalue As Double
                ' Text such as "5a" is not a number and fails the check.
                If Not Double.TryParse(mystring, myvalue) Then Return False

                If (myvalue >= myMinValue And myvalue <= myMaxValue) Or myvalue = myspecialvalue Then

                    Return True
                End If
            End If

            Return False
        End Function
        Private Sub ShowError(ByVal ErrorMessage As String, ByVal RowNumber As Integer)
            lblerr.Text = ErrorMessage
            ' Each row is taken as 22 px tall, below a 30 px caption and header. Row 3, for
            ' example, puts the label at (372, 96).
            lblerr.Location = New Point(ColPos, RowNumber * 22 + 30)
            lblerr.Visible = True
        End Sub
        ''' <summary>
        ''' Sets the unit text of rows 9 and 12 from the values in rows 8 and 11. It returns early,
        ''' without AcceptChanges, while either value is still a string, for example just after
        ''' editing or loading.
        ''' </summary>
        Public Sub AdjustTableUnits()
            Dim table As DataTable = CType(DataSource, DataView).Table
            If table.Rows(8).Item(7).GetType Is GetType(String) Then Exit Sub
            ' Row 8 value 0 or 1 gives "RPM" for row 9; 2 or more gives "counts". Rows 11/12 use
            ' the threshold 3 in the same way.
            If CInt(table.Rows(8).Item(7)) < 2 Then
                table.Rows(9).Item(4) = "RPM"
            Else
                table.Rows(9).Item(4) = "counts"
            End If

            If table.Rows(11).Item(7).GetType Is GetType(String) Then Exit Sub
            If CInt(table.Rows(11).Item(7)) < 3 Then
                table.Rows(12).Item(4) = "RPM"
            Else
                table.Rows(12).Item(4) = "counts"
            End If
            ' Commits the unit changes, which also clears any Modified state on the other rows.
            table.AcceptChanges()

        End Sub
        Protected Overrides Sub OnDataSourceChanged(ByVal e As System.EventArgs)
            Debug.WriteLine("Datsource change")
        End Sub
    End Class


    Friend WithEvents dgParams As myGrid
    Public WithEvents MR310 As clsMR310ModBusUniversal
    ''' <summary>
    ''' Does nothing until MR310 is assigned. The first cell is set before InitChecking so this
    ''' programmatic move is not validated.
    ''' </summary>
    Private Sub ctlEncoder_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If MR310 Is Nothing Then
            Exit Sub
        End If
        If MR310.Connected Then
            Version = MR310.Version
        End If

        dgParams.CurrentCell = New DataGridCell(0, 6)
        dgParams.InitChecking = True
        statbar.Visible = False
        AutoScroll = False
        With OpenFileDialog1
            .InitialDirectory = DefaultPath
        End With

        With SaveFileDialog1
            .InitialDirectory = DefaultPath
        End With
    End Sub

    ''' <summary>
    ''' Scales the bar to 600 px. For example, MaxStatus 20 and Level 5 give CInt(600 / 20 * 5) =
    ''' 150 px.
    ''' </summary>
    Private Sub SetStatus(ByVal Level As Integer)
        Dim relsize As Integer
        statbar.Visible = True

        relsize = CInt(600 / MaxStatus * Level)
        statbar.Size = New Size(relsize, statbar.Size.Height)

    End Sub
    Private Sub ResetStatus()

        statbar.Size = New Size(0, statbar.Size.Height)
        statbar.Visible = False
    End Sub
    ''' <summary>
    ''' Writes a header and then one Name=value line per row, the same format LoadFile reads back.
    ''' The suggested name joins the device name and row 2's value, for example "X-12.PAR".
    ''' </summary>
    Public Sub SaveToFile()
        Dim FileName As String
        Dim Ext As String
        Dim EncoderName As String = MR310.DeviceName

        FileName = EncoderName & "-" & cmdTable.GetCmdTable.Rows(2).Item(7).ToString & ".PAR"
        SaveFileDialog1.FileName = FileName
        SaveFileDialog1.Filter = EncoderName & " Parameter (*.par)|*.par"
        Dim result As DialogResult
        Dim myCommand As clsCommandList.cmdMode
        result = SaveFileDialog1.ShowDialog()

        If result = DialogResult.OK Then
            FileName = SaveFileDialog1.FileName
            Ext = System.IO.Path.GetExtension(FileName)
            ' A name typed without an extension gets ".PAR" appended.
            If Ext = String.Empty Then
                FileName = FileName & ".PAR"
            End If
            DefaultPath = Path.GetDirectoryName(SaveFileDialog1.FileName)

            Try
                Dim mystream As New FileStream(FileName, FileMode.Create)
                Dim w As New StreamWriter(mystream)
                w.WriteLine(EncoderName & " Paramter Settings")
                w.WriteLine("Date: " & Now().ToShortDateString & "  Time: " & Now().ToShortTimeString)
                w.WriteLine(" ")

                Dim Row As DataRow
                ' Rows 0-2 are written without a mode check. They are written again in the loop
                ' below if their mode value is non-zero.
                Row = cmdTable.GetCmdTable.Rows(0)
                w.WriteLine(Row(0).ToString & "=" & Row(7))
                Row = cmdTable.GetCmdTable.Rows(1)
                w.WriteLine(Row(0).ToString & "=" & Row(7))
                Row = cmdTable.GetCmdTable.Rows(2)
                w.WriteLine(Row(0).ToString & "=" & Row(7))

                For Each Row In cmdTable.GetCmdTable.Rows
                    myCommand = CType(Row(2), clsCommandList.cmdMode)
                    ' The mode enum is used as a Boolean, so only rows whose mode value is
                    ' non-zero are written.
                    If myCommand Then
                        w.WriteLine(Row(0).ToString & "=" & Row(7).ToString)
                    End If
                Next

                w.Close()
            Catch ex As Exception
                MessageBox.Show("File by Name " & FileName & " was not saved", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Reads the chosen file line by line and copies each Name=value pair into the matching table
    ''' row, then redraws and recomputes the unit texts.
    ''' </summary>
    Public Sub LoadFile()
        Dim FileName As String
        Dim EncoderName As String = MR310.DeviceName
        FileName = EncoderName & ".PAR"

        OpenFileDialog1.Filter = EncoderName & " Parameter (*.par)|*.par"
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.ReadOnlyChecked = False
        Dim result As DialogResult
        result = OpenFileDialog1.ShowDialog()
        If result = DialogResult.OK And OpenFileDialog1.CheckPathExists Then
            FileName = OpenFileDialog1.FileName
            DefaultPath = Path.GetDirectoryName(OpenFileDialog1.FileName)

            If result = DialogResult.OK Then

                Try
                    Dim mystream As New FileStream(FileName, FileMode.Open)
                    Dim w As New StreamReader(mystream)
                    Dim s As String
                    Dim KeyValue(1) As String
                    Do
                        s = w.ReadLine
                        If Not s Is Nothing Then
                            ' Header lines such as "Date: ... Time: ..." contain no '=' and split
                            ' into one part, so they are skipped. A value that itself contains '='
                            ' splits into three parts and is skipped too.
                            KeyValue = s.Split("="c)
                            If KeyValue.Length = 2 Then
                                StuffTable(KeyValue(0).ToLower(), KeyValue(1))
                            End If
                        End If


                    Loop Until s Is Nothing
                    w.Close()
                    Refresh()
                    dgParams.AdjustTableUnits()
                Catch
                    MessageBox.Show("No File by Name " & FileName & " found!", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End If
        Else
            MessageBox.Show("No Parameters loaded ", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If


    End Sub
    ''' <summary>
    ''' Matches the parameter name in column 0 case-insensitively (the caller lowercases the key)
    ''' and stops at the first match. AcceptChanges runs for every line, so loaded values do not
    ''' count as edits and do not raise RowChanged.
    ''' </summary>
    Private Sub StuffTable(ByVal Par As String, ByVal value As String)

        For Each row As DataRow In cmdTable.GetCmdTable.Rows
            If CStr(row.Item(0)).ToLower = Par Then
                row.Item(7) = value

                Exit For
            End If

        Next
        cmdTable.GetCmdTable.AcceptChanges()

    End Sub
    ''' <summary>
    ''' Reads every row the device version supports into the table, driving the progress bar as it
    ''' goes.
    ''' </summary>
    Public Sub UpLoadParameters()
        Dim r As DataRow
        Dim i As Integer = 1
        Dim inID As Integer
        MaxStatus = cmdTable.GetCmdTable.Rows.Count
        Dim minversion As Double = Convert.ToDouble(MR310.Version, myCulture)
        ' With a device version below 1, row 1's maximum is lowered to 5 before any value is read.
        If minversion < 1 Then cmdTable.GetCmdTable.Rows(1).Item("Max. Value") = 5
        ' Every value is reset to "0" first, so rows skipped by the version check below show 0
        ' rather than stale data.
        For Each r In cmdTable.GetCmdTable.Rows
            r("value") = "0"
        Next

        For Each r In cmdTable.GetCmdTable.Rows
            ' now we need to get the value from MR310
            minversion = CDbl(r("Version"))

            ' A row is read only if the device version is at least the row's minimum version,
            ' using the row's Read_ID as the access type and its Register column.
            If (MR310.GetVersion >= minversion) Then
                inID = CInt(r("Read_ID"))

                r("value") = MR310.GetCommand(CType(inID, clsMR310ModBusUniversal.DataID), CStr(r("Register")))

                ' On a timeout the loop stops; values already read are kept and the rest stay "0".
                If MR310.OnTimeout Then
                    Exit For
                End If

                ' i starts at 1 and is increased before each update. With 20 rows, the third read
                ' sets the bar to 600 / 20 * 4 = 120 px.
                i = i + 1
                SetStatus(i)
                ' Repaints inside the blocking loop so the bar visibly grows.
                Me.Refresh()
            End If

        Next
        ResetStatus()
        ' Commits the read values so they do not count as user edits.
        cmdTable.GetCmdTable.AcceptChanges()
        dgParams.AdjustTableUnits()
    End Sub

    ''' <summary>
    ''' Checks all read-write rows first and sends nothing if any fails. Then it writes each
    ''' supported read-write row to the device and finally writes coil 2.
    ''' </summary>
    Public Sub DownLoadParameters()
        Dim row As DataRow
        Dim Loadvalue As String
        Dim myRegister As String
        Dim inID As Integer
        Dim i As Integer = 0
        Refresh()
        ' Commits pending edits so the value column read below holds what the user entered.
        cmdTable.GetCmdTable.AcceptChanges()
        MaxStatus = cmdTable.GetCmdTable.Rows.Count
        Dim myversion As Double

        For Each row In cmdTable.GetCmdTable.Rows

            If row("R/W") = clsCommandList.cmdMode.Read_Write Then
                ' i is the row's position in the table, which TestRow uses to place the error
                ' label beside the failing row.
                If Not dgParams.TestRow(row, i) Then
                    Exit Sub
                End If
            End If
            i = i + 1
        Next

        i = 2
        For Each row In cmdTable.GetCmdTable.Rows
            myversion = CDbl(row("version"))
            If (MR310.GetVersion >= myversion) Then

                If row("R/W") = clsCommandList.cmdMode.Read_Write Then
                    Loadvalue = CStr(row("value"))
                    myRegister = CStr(row("Register"))
                    inID = CInt(row("Write_ID"))
                    ' Each write waits 150 ms after the previous one before it is sent.
                    Thread.Sleep(150)
                    MR310.SendCommand(CType(inID, clsMR310ModBusUniversal.DataID), myRegister, Loadvalue)

                    ' A timeout stops the remaining writes; the coil write after the loop is still
                    ' sent.
                    If MR310.OnTimeout Then
                        Exit For
                    End If

                End If
                i = i + 1
                SetStatus(i)
                Me.Refresh()
            End If
        Next
        ResetStatus()
        LblDownload.Visible = False

        'download the Init commandos
        Thread.Sleep(200)
        ' After a 200 ms pause, coil "2" is written with "1" once all parameter writes are done.
        MR310.SendCommand(clsMR310ModBusUniversal.DataID.WriteCoil, "2", "1")

    End Sub


    ''' <summary>
    ''' Writes coil "4" with "1", waits one second and then reads every parameter back. The button
    ''' stays disabled until that upload returns.
    ''' </summary>
    Private Sub btnRestoreDefault_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles btnRestoreDefault.Click
        btnRestoreDefault.Enabled = False
        MR310.SendCommand(clsMR310ModBusUniversal.DataID.WriteCoil, "4", "1")
        Thread.Sleep(1000)
        UpLoadParameters()
        btnRestoreDefault.Enabled = True
    End Sub

    ''' <summary>
    ''' Shows LblDownload while there are edits not yet sent; DownLoadParameters hides it again.
    ''' </summary>
    Private Sub dgParams_RowChanged(ByVal RowNumber As Integer) Handles dgParams.RowChanged
        LblDownload.Visible = True
    End Sub


    ''' <summary>
    ''' Replaces any existing grid with a new one, loads the command set for the chosen protocol and
    ''' binds the grid through a table style that maps columns by name.
    ''' </summary>
    Public Sub DefineDataGrid(ByVal ISOProtocol As Boolean)
        Dim dgStyle As New DataGridTableStyle
        Dim WorkCol As System.Windows.Forms.DataGridTextBoxColumn

        If Not dgParams Is Nothing Then
            dgParams.Dispose()
            cmdTable = Nothing
            ' Pumps messages while the old grid is still disposing, before the reference is
            ' dropped.
            While dgParams.Disposing
                Application.DoEvents()
            End While
            dgParams = Nothing
        End If

        cmdTable = New clsCommandList

        ' The table is filled only when MR310 exists and reports ok; the protocol flag picks the
        ' ISO or the Modbus command set.
        If Not MR310 Is Nothing Then
            If MR310.ok Then
                Version = MR310.Version
                cmdTable.Version = Convert.ToDouble(Version, myCulture)
                If ISOProtocol Then
                    cmdTable.LoadCmdTableISO()
                Else
                    cmdTable.LoadCmdTableModbus()
                End If
            End If
        End If

        If dgParams Is Nothing Then
            dgParams = New myGrid

            Me.Controls.Add(dgParams)
            dgParams.Visible = True
            dgParams.BorderStyle = BorderStyle.FixedSingle
            dgParams.Location = New Point(14, 100)
            dgParams.Size = New Size(830, 476)
            dgParams.Dock = DockStyle.None
            dgParams.Font = New Font("Arial", 11.5!)
        End If

        dgParams.CaptionText = "Edit the Parameter Values in the Column titled Value".PadLeft(100)
        dgParams.CaptionBackColor = Color.White
        dgParams.CaptionForeColor = Color.Black
        dgParams.CaptionFont = New Font("Arial", 11.0!, FontStyle.Italic)

        dgStyle.AllowSorting = False
        dgStyle.AlternatingBackColor = Color.WhiteSmoke
        dgStyle.PreferredRowHeight = 2
        ' The style's MappingName must equal the bound table's name, or DataGrid ignores the style
        ' and shows default columns.
        dgStyle.MappingName = cmdTable.GetTableName


        WorkCol = New DataGridTextBoxColumn
        With WorkCol
            .MappingName = "Parameter"
            .HeaderText = "Parameter Name"
            .ReadOnly = True
            .Width = 140
            .Alignment = HorizontalAlignment.Left
        End With
        dgStyle.GridColumnStyles.Add(WorkCol)

        WorkCol = New DataGridTextBoxColumn
        With WorkCol
            .MappingName = "Register"
            .HeaderText = "Register"
            .ReadOnly = True
            .Width = 125
            .Alignment = HorizontalAlignment.Left
        End With
        dgStyle.GridColumnStyles.Add(WorkCol)

        WorkCol = New DataGridTextBoxColumn
        With WorkCol
            .MappingName = "R/W"
            .HeaderText = "Cmd Mode"
            .ReadOnly = True
            .Width = 100
            .Alignment = HorizontalAlignment.Center
        End With
        dgStyle.GridColumnStyles.Add(WorkCol)


        WorkCol = New DataGridTextBoxColumn
        With WorkCol
            .MappingName = "Unit"
            .HeaderText = "Unit"
            .ReadOnly = True
            .Width = 75
            .Alignment = HorizontalAlignment.Center
        End With
        dgStyle.GridColumnStyles.Add(WorkCol)

        WorkCol = New DataGridTextBoxColumn
        With WorkCol
            .MappingName = "Min. Value"
            .HeaderText = "Min."
            .ReadOnly = True
            .Width = 75
            .Alignment = HorizontalAlignment.Right
        End With
        dgStyle.GridColumnStyles.Add(WorkCol)

        WorkCol = New DataGridTextBoxColumn
        With WorkCol
            .MappingName = "Max. Value"
            .HeaderText = "Max."
            .ReadOnly = True
            .Width = 90
            .Alignment = HorizontalAlignment.Right
        End With
        dgStyle.GridColumnStyles.Add(WorkCol)

        WorkCol = New DataGridTextBoxColumn
        With WorkCol
            .MappingName = "Value"
            .HeaderText = "Value"
            .Width = 120
            .Alignment = HorizontalAlignment.Right
        End With
        dgStyle.GridColumnStyles.Add(WorkCol)

        WorkCol = New DataGridTextBoxColumn
        With WorkCol
            .MappingName = "Default"
            .HeaderText = "Default"
            .ReadOnly = True
            .Width = 100
            .Alignment = HorizontalAlignment.Right
        End With
        dgStyle.GridColumnStyles.Add(WorkCol)

        WorkCol = New DataGridTextBoxColumn
        With WorkCol
            .MappingName = "READ_ID"
            .HeaderText = ""
            .ReadOnly = True
            ' READ_ID and WRITE_ID have width 0, so they are part of the style but not visible.
            .Width = 0
            .Alignment = HorizontalAlignment.Right
        End With
        dgStyle.GridColumnStyles.Add(WorkCol)

        WorkCol = New DataGridTextBoxColumn
        With WorkCol
            .MappingName = "WRITE_ID"
            .HeaderText = ""
            .ReadOnly = True
            .Width = 0
            .Alignment = HorizontalAlignment.Right
        End With
        dgStyle.GridColumnStyles.Add(WorkCol)


        ' Stops the grid from offering an empty new row at the bottom.
        cmdTable.GetCmdTable.DefaultView.AllowNew = False
        dgStyle.RowHeadersVisible = False
        dgParams.TableStyles.Add(dgStyle)
        dgParams.DataSource = cmdTable.GetCmdTable.DefaultView

    End Sub


    ''' <summary>
    ''' Loads the saved dialog folder from MR310.INF beside the executable. On any read error it
    ''' falls back to the MR310Params subfolder there.
    ''' </summary>
    Public Sub GetDataPath()

        Dim FileName As String
        FileName = Path.GetDirectoryName(Application.ExecutablePath) & "\MR310.INF"

        Try
            Dim mystream As New FileStream(FileName, FileMode.Open)
            Dim w As New StreamReader(mystream)
            ' The whole file is taken as the path. SaveDataPath writes it with Write and no
            ' newline, so the text read back matches what was saved.
            DefaultPath = w.ReadToEnd()
            System.Diagnostics.Debug.WriteLine("Read File: " & DefaultPath)
            w.Close()

        Catch e As Exception
            DefaultPath = Path.GetDirectoryName(Application.ExecutablePath) & "\MR310Params\"
        End Try


    End Sub
    ''' <summary>
    ''' Stores DefaultPath in MR310.INF beside the executable. Any error is ignored and the folder
    ''' is simply not kept.
    ''' </summary>
    Public Sub SaveDataPath()

        Dim FileName As String
        FileName = Path.GetDirectoryName(Application.ExecutablePath) & "\MR310.INF"

        Try
            Dim mystream As New FileStream(FileName, FileMode.Create)
            Dim w As New StreamWriter(mystream)
            w.Write(DefaultPath)
            w.Close()
            System.Diagnostics.Debug.WriteLine("Saved File: " & DefaultPath)
        Catch e As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Shows helpenc and sets its Top to -1.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHelp.Click
        helpenc.Show()
        helpenc.Top = -1
    End Sub
End Class
