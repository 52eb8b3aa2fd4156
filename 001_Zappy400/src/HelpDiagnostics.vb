''' <summary>
''' Shows a help document in a rich text box, choosing a German or English RTF file from the input
''' language at load time. Closing only hides the form, which stays available to be shown again.
''' </summary>
Public Class HelpDiagnostics

    Private HelpfileName02 As String = "\zappyhelp_02"  '02:Diagnostics

    Private Sub HelpDiagnostics_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Diagnostics
        If System.Windows.Forms.Application.CurrentInputLanguage.Culture.TwoLetterISOLanguageName <> "de" Then
            ' Any input language other than German selects the English file, e.g.
            ' "\zappyhelp_02EN.rtf".
            HelpfileName02 &= "EN"
        End If
        Try
            TextBoxHelp.LoadFile(Application.StartupPath & HelpfileName02 & ".rtf", RichTextBoxStreamType.RichText)
        Catch
            ' Any load failure, such as a missing file, shows this message instead of raising an
            ' error.
            TextBoxHelp.Text = "The Helpfile could not be found.."
        End Try
    End Sub

    Private Sub HelpDiagnostics_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancelling the close keeps the form and its loaded text, and hiding it looks like a
        ' close to the user.
        e.Cancel = True
        Me.Visible = False
    End Sub

End Class
