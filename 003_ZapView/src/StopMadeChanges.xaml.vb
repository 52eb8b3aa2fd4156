' Modal prompt asking whether to save changes: each button stores a StopResult and sets
' DialogResult, which closes the window, and the caller reads Result afterwards.
Imports System.Windows
Partial Public Class StopMadeChanges
    Enum StopResult
        Save
        DontSave
        Cancel
    End Enum

    Private iResult As StopResult
    Public ReadOnly Property Result() As StopResult
        Get
            Return iResult
        End Get
    End Property

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        iResult = StopResult.Save
        ' Save and DontSave both make ShowDialog return True, so only Result separates them.
        Me.DialogResult = True
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        iResult = StopResult.Cancel
        Me.DialogResult = False
    End Sub

    Private Sub btnDont_Click(sender As Object, e As RoutedEventArgs) Handles btnDont.Click
        iResult = StopResult.DontSave
        Me.DialogResult = True
    End Sub

End Class
