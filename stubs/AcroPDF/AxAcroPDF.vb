' Stand-in for Adobe Reader's ActiveX control (AxAcroPDFLib.AxAcroPDF), a host program that cannot
' be had here. A plain control with the members ZapView's PDFViewer uses: LoadFile shows the
' file's name (and whether it exists) instead of rendering the document.
Imports System.Drawing
Imports System.Windows.Forms

Namespace AxAcroPDFLib

    Public Class AxAcroPDF
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Public Property OcxState As AxHost.State

        Public Function LoadFile(ByVal fileName As String) As Boolean
            Dim found As Boolean = IO.File.Exists(fileName)
            Text = fileName & If(found, "", " (not found)")
            Invalidate()
            Return found
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.Clear(Color.White)
            e.Graphics.DrawString(Text, Font, Brushes.Black, 8, 8)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
