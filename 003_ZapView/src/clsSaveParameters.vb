''' <summary>
''' This class saves the read values of the 330 into a file 
''' </summary>
Public Class clsSaveParameters
    Private MR330 As BraviLin.clsMR330ModBusCommands
    Private FileDialogSave As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' Constructor just instantiates cls object
    ''' </summary>
    Public Sub New()
        FileDialogSave = New System.Windows.Forms.SaveFileDialog
    End Sub
    ''' <summary>
    ''' Sets the private variable for the MR330
    ''' </summary>
    WriteOnly Property SetMR330() As BraviLin.clsMR330ModBusCommands
        Set(ByVal value As BraviLin.clsMR330ModBusCommands)
            ' This must be set before SaveUserParameters is called, since that method uses MR330
            ' without a check.
            MR330 = value
        End Set
    End Property

    ''' <summary>
    ''' saves the read values of the 330 into a file 
    ''' </summary>
    Public Sub SaveUserParameters()
        Dim item As BraviLin.clsMR330ModBusCommands.clsCommands
        Dim result As System.Windows.Forms.DialogResult
        Dim strExtension, FileName, SerialNumber, DSPVersion As String
        Dim WaitUntilDone As New frmReadingWait
        WaitUntilDone.Show()
        ' Values are read fresh before the lookups below, so the header and the body reflect the
        ' device at save time.
        MR330.ReadAll(MR330.ListCommands)
        WaitUntilDone.Close()

        item = BraviLin.clsMR330ModBusCommands.clsCommands.FindItem(1032, MR330.ListCommands)
        ' If no item matches, a placeholder keeps the default file name and the header well
        ' formed.
        If item Is Nothing Then
            SerialNumber = "SSSSS"
        Else
            SerialNumber = item.Value
        End If
        item = BraviLin.clsMR330ModBusCommands.clsCommands.FindItem(1028, MR330.ListCommands)
        If item Is Nothing Then
            DSPVersion = "VVVVV"
        Else
            DSPVersion = item.Value
        End If

        ' Example: a serial number of 12345 gives the default name MR330-12345.PAR.
        FileName = "MR330-" & SerialNumber.ToString & ".PAR" 'File default name
        FileDialogSave.FileName = FileName
        FileDialogSave.Filter = "MR330 Parameter (*.par)|*.par"
        result = FileDialogSave.ShowDialog
        Dim Directory As String
        Dim sw As System.IO.StreamWriter
        Dim stream As System.IO.FileStream
        If result = System.Windows.Forms.DialogResult.OK Then
            FileName = FileDialogSave.FileName
            strExtension = System.IO.Path.GetExtension(FileName)
            ' .PAR is added only when the name has no extension, so a name like data.txt is kept
            ' as it is.
            If strExtension = String.Empty Then FileName = FileName & ".PAR"
            Directory = System.IO.Path.GetDirectoryName(FileDialogSave.FileName)
            'The SaveFileDialog box returns the correct name and selected directory

            Try
                ' FileMode.Create overwrites any existing file of the same name.
                stream = New System.IO.FileStream(FileName, System.IO.FileMode.Create)
                sw = New System.IO.StreamWriter(stream)

                sw.WriteLine("MR330 Parameter Settings")
                sw.WriteLine("SYRAVEX INC, Anytown, CA, 555 010 0199")
                sw.WriteLine("Date: " & Now.ToShortDateString & "  Time: " & Now.ToShortTimeString)
                sw.WriteLine("Serial Number: " & SerialNumber)
                sw.WriteLine("Firmware Version: " & DSPVersion)
                sw.WriteLine(" ")
                sw.WriteLine("<begin> ")

                For Each item In MR330.ListCommands
                    ' Only user items with Access 0 are written, one line each as register, value
                    ' and command. The value is right-aligned to six characters, so 42 becomes
                    ' four spaces then 42, and longer values are kept whole.
                    If item.User And item.Access = 0 Then
                        sw.WriteLine(item.Register & "," & item.Value.PadLeft(6, " ") & ",  " & item.Cmd)
                    End If
                Next
                sw.WriteLine("<end> ")


                sw.Close()
            Catch ex As Exception
                ' Any failure while writing ends here with a warning, and the method returns
                ' without rethrowing; the file is closed.
                If stream IsNot Nothing Then stream.Close()
                System.Windows.Forms.MessageBox.Show("File by Name " & FileName & " was not saved", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            End Try
        End If
    End Sub
End Class
