' Builds a plain-text diagnostic report for an MR330 instrument through the command object
' supplied by SetMR330, which must be assigned before DiagosticReport runs. It first reads every
' command while a wait form is shown, then takes the serial number and firmware from registers
' 1032 and 1028. Once the user picks a file, it requests error counts and raw CCD data and writes
' a header, a parameter list, a status list and a 250-row graph table. Delay keeps the interface
' responsive during these waits.
Imports BraviLin
Public Class clsDiagnosticReport

    Private MR330 As clsMR330ModBusCommands
    Public WriteOnly Property SetMR330 As clsMR330ModBusCommands
        Set(ByVal value As clsMR330ModBusCommands)
            MR330 = value
        End Set
    End Property


    Private FileDialogSave As New SaveFileDialog
    ''' <summary>
    ''' Holds 13 elements, but only the first 12 are ever filled, so the last stays zero and the
    ''' graph loop skips it.
    ''' </summary>
    Private BitTestData(12) As Int32
    ''' <summary>
    ''' Busy-waits against the clock instead of sleeping, calling DoEvents so forms keep repainting
    ''' and handling input.
    ''' </summary>
    Private Sub Delay(ByVal DelayInMs As Int32)
        Dim EndDate As New Date

        EndDate = Now.AddMilliseconds(DelayInMs)
        Do Until Now >= EndDate
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub


    Public Sub DiagosticReport()
        Dim ReportDir As String
        Dim DataFile As String
        Dim Ext As String
        Dim DiaServerResult As DialogResult
        Dim SerialNumber, Firmware As String
        Dim Cmd As clsMR330ModBusCommands.clsCommands
        Dim DataString As String
        Dim Status As clsMR330ModBusCommands.clsStatus

        Dim FileStream As System.IO.FileStream
        Dim StreamWriter As System.IO.StreamWriter
        Dim Index, Index2 As Int32
        Dim ScaledGraph() As Int32
        Dim E As System.Exception


        ' ==============================================================
        '   Read all commands, not only user accessible commands
        '   because if EEProm location is not loaded then the
        '   user accessible commands cant be found
        '---------------------------------------------------------------
        Dim frm As New frmReadingWait
        frm.Show()
        ' Gives the wait form time to paint before the blocking read starts.
        Delay(300)
        MR330.ReadAll(MR330.ListCommands)
        frm.Close()


        ' ==============================================================
        '   Make sure the we do not use default values
        '---------------------------------------------------------------

        Cmd = clsMR330ModBusCommands.clsCommands.FindItem(1032, MR330.ListCommands)
        ' FindItem yields Nothing when the register is absent; the placeholder then appears in
        ' both the file name and the report header.
        If Cmd Is Nothing Then
            SerialNumber = "SSSSS"
        Else
            SerialNumber = Cmd.Value
        End If

        Cmd = clsMR330ModBusCommands.clsCommands.FindItem(1028, MR330.ListCommands)
        If Cmd Is Nothing Then
            Firmware = "VVVVV"
        Else
            Firmware = Cmd.Value
        End If





        ' For serial 12345 the suggested name is "MR330-12345_REPORT.TXT".
        Ext = "MR330-" & SerialNumber.ToString & "_REPORT.TXT"
        FileDialogSave.FileName = Ext
        FileDialogSave.Filter = "MR330 Diagnostic Report (*.TXT)|*.txt"
        DiaServerResult = FileDialogSave.ShowDialog()

        If DiaServerResult = Windows.Forms.DialogResult.OK Then
            ' Error counts and raw CCD data are requested only after a file is chosen, with a
            ' short pause between the two requests.
            MR330.R040_ErrorCounts()
            Delay(100)
            MR330.R800_GetRawCCD_Data()

            DataFile = FileDialogSave.FileName
            Ext = IO.Path.GetExtension(DataFile)
            ' A name typed without an extension gets ".PAR", so "report" becomes "report.PAR".
            If Ext = String.Empty Then
                DataFile += ".PAR"
            End If

            ReportDir = IO.Path.GetDirectoryName(FileDialogSave.FileName)

            ' Open file stream
            Try
                ' FileMode.Create overwrites any existing file with the same name.
                FileStream = New IO.FileStream(DataFile, IO.FileMode.Create)
                StreamWriter = New IO.StreamWriter(FileStream)

                StreamWriter.WriteLine("MR330 Diagnostic Report")
                StreamWriter.WriteLine("SYRAVEX INC, Sampletown, ST, 555 010 0100")
                StreamWriter.WriteLine("Date: " & Now.ToShortDateString & "  Time: " & Now.ToShortTimeString)
                StreamWriter.WriteLine("Serial Number: " & SerialNumber)
                StreamWriter.WriteLine("Firmware Version: " & Firmware)
                StreamWriter.WriteLine("------------------------------------------------------------------ ")
                StreamWriter.WriteLine("")

                StreamWriter.WriteLine("   Parameter List")
                StreamWriter.WriteLine("   --------------")
                For Each Cmd In MR330.ListCommands
                    ' Omits the coil commands, whose names begin with "FC5".
                    If Cmd.Cmd.Substring(0, 3) <> "FC5" Then
                        ' The register is right-aligned in 8 columns, the name is dot-padded to 24
                        ' and the value is dot-padded on the left to 10.
                        StreamWriter.WriteLine(Cmd.Register.PadLeft(8, " "c) & "  " & Cmd.Cmd.PadRight(24, "."c) & Cmd.Value.PadLeft(10, "."c))

                    End If
                Next

                StreamWriter.WriteLine("")
                StreamWriter.WriteLine("")
                StreamWriter.WriteLine("     Status List")
                StreamWriter.WriteLine("     -----------")
                For Each Status In MR330.StatusList
                    ' Status rows use the same layout, with the error count padded to 7.
                    StreamWriter.WriteLine(Status.Number.ToString.PadLeft(8, " "c) & "  " & Status.Description.PadRight(24, "."c) & Status.ErrorCount.ToString.PadLeft(7, "."c))

                Next

                StreamWriter.WriteLine("")
                StreamWriter.WriteLine("")
                StreamWriter.WriteLine("")
                StreamWriter.WriteLine("Graph Data")
                StreamWriter.WriteLine("----------")
                ' Takes the first 12 bit locations; the arrays are assumed to hold at least that
                ' many.
                Array.Copy(MR330.Act_BitLocation, BitTestData, 12)
                ReDim ScaledGraph(249)
                Array.Clear(ScaledGraph, 0, 250)

                ' Attempt to center center bits on sensor
                For Index = 0 To BitTestData.Length - 1
                    ' Sensor locations are halved into 250 graph bins, rounding down. For example,
                    ' location 300 marks bin 150, and a video peak of 200 gives a marker height of 80.
                    If BitTestData(Index) > 0 And BitTestData(Index) < 500 Then
                        ' Only locations 1 to 499 mark a bin, which keeps the index within 0 to
                        ' 249; two locations sharing a bin leave the later marker.
                        ScaledGraph(BitTestData(Index) \ 2) = (MR330.Act_Video_PeakY / 2) - 20

                    End If
                Next

                For Index = 0 To 249
                    Index2 = 0

                    ' Each row is bin index, raw CCD value and marker height, so CCD_Raw_Data
                    ' needs at least 250 entries.
                    StreamWriter.WriteLine(Index.ToString.PadLeft(4, " "c) & "," & MR330.CCD_Raw_Data(Index).ToString & "," & ScaledGraph(Index).ToString.PadLeft(4, " "c))
                Next

                StreamWriter.WriteLine("")
                StreamWriter.WriteLine("---End Report".PadRight(30, "-"c))
                ' Closing the writer flushes its buffer and closes the underlying file stream.
                StreamWriter.Close()

            Catch E
                ' Any failure closes only the stream, so buffered text is lost and a partly
                ' written file may remain.
                If FileStream IsNot Nothing Then FileStream.Close()
                MessageBox.Show("File by Name " & DataFile & " was not saved", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
            System.Threading.Thread.Sleep(200)


        End If

    End Sub








End Class
