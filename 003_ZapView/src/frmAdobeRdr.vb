''' <summary>A window that shows a PDF file in the PDFViewer control.</summary>
Public Class frmAdobeRdr
    Inherits System.Windows.Forms.Form
    Private ReadOnly Viewer As New PDFViewer

    Public Sub New()
        ClientSize = New Size(800, 900)
        ' The viewer fills the form and its AxAcroPDF1 control fills the viewer, so the document
        ' takes the whole window.
        Viewer.Dock = DockStyle.Fill
        Viewer.AxAcroPDF1.Dock = DockStyle.Fill
        Controls.Add(Viewer)
    End Sub

    Public WriteOnly Property SetPathName As String
        Set(value As String)
            ' Backslashes become slashes first, so the title is the bare file name even where '/'
            ' is the only path separator.
            Text = IO.Path.GetFileName(value.Replace("\", "/"))
            Viewer.AxAcroPDF1.LoadFile(value)
        End Set
    End Property
End Class
