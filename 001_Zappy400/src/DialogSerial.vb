''' <summary>
''' Closes the dialog after setting its DialogResult to OK or Cancel, which ShowDialog returns to
''' the caller.
''' </summary>
Public Class DialogSerial

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Assigning DialogResult before Close makes the result OK rather than the Cancel a plain
        ' close would report.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
