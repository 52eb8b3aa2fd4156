''' <summary>
''' Fills a rich text box with an instructions RTF file every time the control becomes visible and
''' empties it when hidden. The German or "EN" file name is settled once in Load, before the first
''' reload.
''' </summary>
Public Class uctrlInstructions

    Private HelpfileName00 As String = "\zappyhelp_00"  '00:Instructions

    Private Sub Instructions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Initializations
        If System.Windows.Forms.Application.CurrentInputLanguage.Culture.TwoLetterISOLanguageName <> "de" Then
            ' Non-German input languages read the file with the "EN" suffix.
            HelpfileName00 &= "EN"
        End If

    End Sub

    Private Sub Instructions_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            Try
                txtInstructions.LoadFile(Application.StartupPath & HelpfileName00 & ".rtf", RichTextBoxStreamType.RichText)
            Catch
                txtInstructions.Text = "The Helpfile could not be found.."
            End Try
        Else
            ' Hiding drops the text, and the next show reloads it from disk.
            txtInstructions.Clear()
        End If
    End Sub

End Class
