Imports System
Imports BraviLin
''' <summary>
''' Loads a saved parameter file and writes each numeric value to the instrument. SetMR330 must be
''' assigned before GetUserParameters is called.
''' </summary>
Public Class clsGetParameters


    Private MR330 As clsMR330ModBusCommands
    Public WriteOnly Property SetMR330 As clsMR330ModBusCommands
        Set(ByVal value As clsMR330ModBusCommands)
            MR330 = value
        End Set
    End Property

    Public Sub GetUserParameters()
        Dim DataString As String
        Dim Cmd As clsMR330ModBusCommands.clsCommands
        Dim DiaServerResult As DialogResult
        Dim FileDialogOpen As OpenFileDialog

        Dim FileName As String = "MR330.PAR"
        Dim Index As Integer
        Dim FileStream As System.IO.FileStream
        Dim StreamReader As System.IO.StreamReader


        FileDialogOpen = New OpenFileDialog()

        ' ==============================================================
        '   Read all commands, not only user accessible commands
        '   because if EEProm location is not loaded then the
        '   user accessible commands cant be found
        '---------------------------------------------------------------

        Dim frm As New frmReadingWait
        frm.Show()
        ' This read runs before the file dialog, so the instrument is read even when the user then
        ' cancels.
        MR330.ReadAll(MR330.ListCommands)
        frm.Close()


        ' ==============================================================
        '   Setup file browser
        '   Then call the file broswer
        '---------------------------------------------------------------

        FileName = FileDialogOpen.FileName
        FileDialogOpen.Filter = "MR330 Parameter (*.par)|*.par"
        FileDialogOpen.Multiselect = False
        FileDialogOpen.ReadOnlyChecked = False
        DiaServerResult = FileDialogOpen.ShowDialog()

        ' ==============================================================
        '   Open file and read lines
        '   Get the target command and value from line
        '   The format is CMD,VALUE,UNITS
        '   Then poke the value to the instrument
        '   Note than lines with any other text are ignored 
        '---------------------------------------------------------------

        If DiaServerResult = Windows.Forms.DialogResult.OK And FileDialogOpen.CheckPathExists Then
            FileName = FileDialogOpen.FileName

            If DiaServerResult = Windows.Forms.DialogResult.OK Then
                ' Open file stream
                Try
                    FileStream = New IO.FileStream(FileName, IO.FileMode.Open)
                    StreamReader = New IO.StreamReader(FileStream)

                    Dim Lines(2) As String

                    ' Find Begin Parameters
                    Do
                        DataString = StreamReader.ReadLine
                        ' Only the first seven characters are compared, ignoring case, so "<BEGIN>
                        ' list" also starts the section. Index is 0 on a match.
                        Index = String.Compare(DataString, 0, "<begin>", 0, 7, StringComparison.OrdinalIgnoreCase)
                    Loop Until DataString Is Nothing Or Index = 0

                    ' The file ended without a begin marker, so nothing has been written to the
                    ' instrument.
                    If DataString Is Nothing Then
                        MessageBox.Show("No Parameters loaded ", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        StreamReader.Close()
                        Exit Sub
                    End If

                    ' Read lines an apply acceptable parameters
                    Do
                        DataString = StreamReader.ReadLine
                        If DataString IsNot Nothing Then
                            Lines = DataString.Split(","c) ' Make CVS list
                            ' Lines without exactly two commas are skipped, such as "12,500" or
                            ' "12,500,mm,x", and so are lines whose first field is not a number.
                            ' The units field is never checked.
                            If Lines.Length = 3 AndAlso IsNumeric(Lines(0)) Then
                                Index = CInt(Lines(0)) ' Get command
                                Cmd = clsMR330ModBusCommands.clsCommands.FindItem(Index, MR330.ListCommands) ' See if command exists
                                If Not Cmd Is Nothing Then
                                    ' The value must parse as Int32. A value of "1.5" or "abc"
                                    ' leaves the command unchanged.
                                    If Int32.TryParse(Lines(1), Index) Then ' See if parameter is numeric
                                        ' Write value to the command
                                        Cmd.Value = Int32.Parse(Lines(1))
                                        ' Each accepted line is written at once, so values applied
                                        ' before a later error stay on the device.
                                        MR330.WriteCmd(Cmd)
                                    End If
                                End If
                            End If
                        End If
                    Loop Until DataString Is Nothing
                    StreamReader.Close()

                Catch
                    If FileStream IsNot Nothing Then FileStream.Close()
                    MessageBox.Show("No File by Name " & FileName & " found!", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
            End If
        Else
            MessageBox.Show("No Parameters loaded ", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If


    End Sub

End Class
