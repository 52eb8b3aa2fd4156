''' <summary>
''' Shows the help document in a rich text box, with the German or "EN" file chosen from the current
''' input language when the form loads. Closing the form is turned into hiding it.
''' </summary>
Public Class HelpEncoder

    Private HelpfileName01 As String = "\zappyhelp_01"  '01:Parameters

    Private Sub HelpEncoder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If System.Windows.Forms.Application.CurrentInputLanguage.Culture.TwoLetterISOLanguageName <> "de" Then
            ' A non-German input language selects "\zappyhelp_01EN.rtf".
            HelpfileName01 &= "EN"
        End If

        Try
            TextBoxHelp.LoadFile(Application.StartupPath & HelpfileName01 & ".rtf", RichTextBoxStreamType.RichText)
        Catch
            ' Any exception from LoadFile ends up here, leaving a message in place of the text.
            TextBoxHelp.Text = "The Helpfile could not be found.."
        End Try
    End Sub

    Private Sub HelpEncoder_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The close is cancelled so the same instance can be shown again.
        e.Cancel = True
        Me.Visible = False
    End Sub

End Class
