''' <summary>A small window shown while the unit's parameters are being read.</summary>
Public Class frmReadingWait
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Text = "ZapView"
        ClientSize = New Size(260, 60)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(New Label With {.Text = "Reading, please wait...", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub
End Class
