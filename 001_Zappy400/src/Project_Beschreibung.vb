''' <summary>
''' Asks for project details and closes with DialogResult OK or Cancel depending on the button
''' pressed, so a caller can read the choice from the dialog result. The project name box gets focus
''' on load.
''' </summary>
Public Class Project_Beschreibung

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancelled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelled.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Project_Beschreibung_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtProjectName.Focus()
    End Sub

End Class
