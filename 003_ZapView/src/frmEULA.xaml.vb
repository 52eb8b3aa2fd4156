' Shows a license text: when the window loads, the RTF file named by BasePath plus a fixed
' relative path is read into the rich text box, so SetBasePath must be set before the window is
' shown.
Imports System.IO
Imports System.Windows
Imports System.Windows.Documents
Public Class frmEULA
    Private Filename As String = "Documents\EULAZapView.rtf"
    Private BasePath As String

    Private Sub frmEULA_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        LoadXamlPackage()
    End Sub
    WriteOnly Property SetBasePath As String
        Set(value As String)
            BasePath = value
        End Set
    End Property
    Private Sub LoadXamlPackage()
        ' The two parts are joined by plain concatenation, so BasePath needs its own trailing
        ' separator.
        Dim FullFilename As String = BasePath & Filename
        If File.Exists(FullFilename) Then
            Dim TR As TextRange = New TextRange(Me.rtbEULA.Document.ContentStart, Me.rtbEULA.Document.ContentEnd)
            Dim FS As FileStream = New FileStream(FullFilename, FileMode.Open, FileAccess.Read)
            TR.Load(FS, System.Windows.DataFormats.Rtf)
            FS.Close()
        End If
    End Sub
    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
