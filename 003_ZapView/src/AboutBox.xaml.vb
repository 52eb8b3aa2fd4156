''' <summary>The program's name and version, and the license agreement (frmEULA).</summary>
Public Class AboutBox
    ''' <summary>
    ''' Passed on to frmEULA; it stays Nothing unless SetBasePath was set before the button is
    ''' clicked.
    ''' </summary>
    Private BasePath As String

    WriteOnly Property SetBasePath As String
        Set(value As String)
            BasePath = value
        End Set
    End Property

    Private Sub AboutBox_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Name and version come from the assembly that holds AboutBox, so they follow that build's
        ' assembly attributes.
        Dim name As System.Reflection.AssemblyName = GetType(AboutBox).Assembly.GetName
        lblName.Content = name.Name
        lblVersion.Content = "Version " & name.Version.ToString
    End Sub

    Private Sub btnEULA_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnEULA.Click
        ' A new license window opens on each click and is shown modally, so the About box waits
        ' until it is closed.
        Dim EULA As New frmEULA
        EULA.SetBasePath = BasePath
        EULA.ShowDialog()
    End Sub
End Class
