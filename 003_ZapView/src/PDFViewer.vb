''' <summary>
''' Hosts a PDF viewer control that loads one fixed file path when constructed.
''' </summary>
Public Class PDFViewer

    '**************************************************************************
    '** Load the PDF file
    '**************************************************************************
    Public Sub New()
        InitializeComponent()
        Me.AxAcroPDF1.LoadFile("c:\Future_Efforts.pdf")
    End Sub

End Class
