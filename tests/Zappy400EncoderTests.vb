Imports Xunit
Imports Zappy400

''' <summary>The encoder parameter jobs of Zappy400's toolbar, through ctlEncoder and clsMR310ModBusUniversal.</summary>
Public Class Zappy400EncoderTests

    ''' <summary>
    ''' Searches only the form's direct child controls, and First throws if no ctlEncoder is there,
    ''' so a test that calls this too early fails at this point.
    ''' </summary>
    Private Shared Function Encoder(ByVal f As frmZappy400) As ctlEncoder
        Return f.Controls.OfType(Of ctlEncoder).First
    End Function

    ''' <summary>
    ''' Each call goes through cmdTable.GetCmdTable. The tests index its rows by parameter position
    ''' and use column 7 as the value they set and check.
    ''' </summary>
    Private Shared Function Table() As DataTable
        Return cmdTable.GetCmdTable
    End Function

    ''' <summary>The grid's error label while it shows, else Nothing.</summary>
    Private Shared Function ErrorShown(ByVal e As ctlEncoder) As Label
        ' The error label is found by visibility among the grid's child labels. FirstOrDefault
        ' gives Nothing when none is showing, so callers read Text only where an error is
        ' expected.
        Return e.dgParams.Controls.OfType(Of Label).FirstOrDefault(Function(l) l.Visible)
    End Function

    ''' <summary>Enters Value in Row's value cell, then moves to row 4; returns the error shown, or "".</summary>
    Private Shared Function Enter(ByVal e As ctlEncoder, ByVal Row As Integer, ByVal Value As Object) As String
        ' The cursor is put on the row's grid column 6 before the value goes straight into table
        ' column 7. The move to row 4 afterwards is the step the helper relies on to get the entry
        ' checked.
        e.dgParams.CurrentCell = New DataGridCell(Row, 6)
        Table.Rows(Row)(7) = Value
        e.dgParams.CurrentCell = New DataGridCell(4, 6)
        Dim l As Label = ErrorShown(e)
        If l Is Nothing Then Return ""
        ' On an error the cell is put back to that row's column 3 value and the cursor leaves the
        ' row again, so the next Enter call does not start with a pending error.
        Table.Rows(Row)(7) = Table.Rows(Row)(3)
        e.dgParams.CurrentCell = New DataGridCell(4, 6)
        Return l.Text
    End Function

    <Fact>
    Public Sub EncoderTableRefusesReadOnlyRowsAndOutOfRangeValues()
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            ClickToolbar(f.tbrMain, "Encoder")
            Dim e As ctlEncoder = Encoder(f)
            Assert.True(e.Visible)
            ' Opening the Encoder page is expected to fill the table with 20 rows.
            Assert.Equal(20, Table.Rows.Count)

            Assert.Equal(6, e.dgParams.CurrentCell.ColumnNumber)           ' the cursor starts in Value
            e.dgParams.CurrentCell = New DataGridCell(1, 6)
            Assert.Equal("This Field is Read Only!", ErrorShown(e).Text)
            ' The label's Top is the row index times 22 plus 30, so row 1 gives 52 and the label
            ' sits level with the refused row.
            Assert.Equal(1 * 22 + 30, ErrorShown(e).Top)

            Assert.Equal("", Enter(e, 5, "0"))                      ' 0 passes outside Min..Max
            Assert.Equal("", Enter(e, 10, "1"))                     ' so does 1 for a Filter
            ' Row 10 accepts 1 but refuses 0, so the exception for 0 seen on row 5 does not hold
            ' for this row.
            Assert.Equal("Number is outside legal range", Enter(e, 10, "0"))
            Assert.Equal("Number is outside legal range", Enter(e, 6, "999"))
            ' A non-numeric entry such as "5a" gets the same range message as 999.
            Assert.Equal("Number is outside legal range", Enter(e, 6, "5a"))

            ' Entering 2 in row 8 and 1 in row 11 is expected to change the unit text in column 4
            ' of rows 9 and 12.
            Enter(e, 8, "2")
            Enter(e, 11, "1")
            Assert.Equal("counts", Table.Rows(9)(4))
            Assert.Equal("RPM", Table.Rows(12)(4))
            f.Dispose()
        End Using
    End Sub

    <Theory>
    <InlineData("tcp")>
    <InlineData("rtu")>
    <InlineData("iso")>
    Public Sub UploadThenSaveToUnit(ByVal Mode As String)
        Using unit As New StandIn("MR320.txt", Mode)
            Dim f As frmZappy400 = Zappy400Tests.StartConnected(Mode, unit)
            Assert.Equal("Disconnect !", f.btnConnect.Text)
            ClickToolbar(f.tbrMain, "Upload to PC")
            Assert.Equal("MR320", Table.Rows(0)(7))
            Assert.Equal("2.21", Table.Rows(1)(7))
            ' Assert.Equal against 3160320.0 compares Doubles, so numeric rows must hold Double
            ' values after an upload, while rows 0 and 1 hold strings.
            Assert.Equal(3160320.0, Table.Rows(2)(7))
            Assert.Equal(360.0, Table.Rows(5)(7))
            Assert.Equal(1000.0, Table.Rows(9)(7))

            ' The edits are written as strings. The save must still send them as registers 272 and
            ' 274 and also set coil 2.
            Table.Rows(5)(7) = "720"
            Table.Rows(7)(7) = "60"
            ClickToolbar(f.tbrMain, "Save to Unit")
            Assert.True(unit.Saw("reg 272 = 720"))
            Assert.True(unit.Saw("reg 274 = 60"))
            Assert.True(unit.Saw("coil 2 = True"))
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub SaveToUnitStopsOnTheFirstBadRow()
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            ClickToolbar(f.tbrMain, "Upload to PC")
            Dim e As ctlEncoder = Encoder(f)
            ' Rows 6 and 9 are both bad. The error, its position (6 × 22 + 30 = 162) and the
            ' cursor all land on row 6, the first in table order.
            Table.Rows(6)(7) = "999"
            Table.Rows(9)(7) = "0"
            ClickToolbar(f.tbrMain, "Save to Unit")
            Assert.Equal("Number is outside range. No Download!!", ErrorShown(e).Text)
            Assert.Equal(6 * 22 + 30, ErrorShown(e).Top)
            Assert.Equal(6, e.dgParams.CurrentRowIndex)
            Threading.Thread.Sleep(300)
            Assert.DoesNotContain(unit.Output, Function(l) l.StartsWith("reg") OrElse l.StartsWith("coil"))
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub RestoreDefaultValuesSetsTheFactoryCoilAndUploads()
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            ClickToolbar(f.tbrMain, "Encoder")
            ' No upload happens first. After 5 is saved, the restore must bring row 5 back to 360,
            ' the value the uploads read from MR320.txt.
            Table.Rows(5)(7) = "5"
            ClickToolbar(f.tbrMain, "Save to Unit")
            Assert.True(unit.Saw("reg 272 = 5"))
            Encoder(f).btnRestoreDefault.PerformClick()
            Assert.True(unit.Saw("coil 4 = True"))
            Assert.Equal(360.0, Table.Rows(5)(7))
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub SaveParamAndLoadParamWriteAndReadAParFile()
        ' The GUID in "N" format adds 32 hex digits with no hyphens, so runs at the same time do
        ' not share a file.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath, "zappy-test-" & Guid.NewGuid.ToString("N") & ".PAR")
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            ClickToolbar(f.tbrMain, "Upload to PC")
            ChooseFile(file)
            ClickToolbar(f.tbrMain, "Save Param")
            Dim lines As String() = IO.File.ReadAllLines(file)
            Assert.Contains("Encoder Slits=360", lines)
            Assert.Contains("Device Name=MR320", lines)

            ' Slits is changed from 360 to 500 and a line with an unknown name is appended.
            ' Loading must apply 500 to row 5, ignore the unknown line and keep exactly 20 rows.
            IO.File.WriteAllLines(file, lines.Select(Function(l) l.Replace("Encoder Slits=360", "Encoder Slits=500")).Concat({"No Such Parameter=7"}))
            ChooseFile(file)
            ClickToolbar(f.tbrMain, "Load Param")
            Assert.Equal(500.0, Table.Rows(5)(7))
            Assert.Equal(20, Table.Rows.Count)
            f.Dispose()
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub HelpShowsTheEncoderHelpFile()
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            ClickToolbar(f.tbrMain, "Encoder")
            Encoder(f).btnHelp.PerformClick()
            Assert.True(helpenc.Visible)
            Assert.Contains("Upload to PC reads every parameter", helpenc.TextBoxHelp.Text)
            helpenc.Close()
            ' Closing the help window must hide it again.
            Assert.False(helpenc.Visible)
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub UploadEndsWhenTheUnitStopsAnswering()
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            ClickToolbar(f.tbrMain, "Encoder")
            Dim requests As Integer = 0
            ' The unit stops answering after the version and the first two rows.
            AddHandler Encoder(f).MR310.AckNack, Sub(a, n)
                                                     requests += 1
                                                     If requests = 3 Then unit.Dispose()
                                                 End Sub
            ClickToolbar(f.tbrMain, "Upload to PC")
            Assert.Equal("MR320", Table.Rows(0)(7))
            ' Row 2 shows "err" for the request that got no answer, and every later row holds 0.0,
            ' which shows the upload stops instead of going on row by row.
            Assert.Equal("err", Table.Rows(2)(7))
            Assert.All(Table.Rows.Cast(Of DataRow).Skip(3), Sub(r) Assert.Equal(0.0, r(7)))
            f.Dispose()
        End Using
    End Sub
End Class
