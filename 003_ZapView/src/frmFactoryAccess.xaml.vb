''' <summary>Confirms factory access: OK sets My.Settings.FactoryAccess, Cancel leaves it.</summary>
Public Class frmFactoryAccess
    Private Sub btnOK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        My.Settings.FactoryAccess = True
        DialogResult = True
    End Sub
End Class
