''' <summary>
''' A small window that shows the MR330's angle (MainWindow feeds it), as a needle on a dial and
''' as text. It has no close box: the View menu shows and hides it.
''' </summary>
Public Class AngleGauge
    Inherits System.Windows.Forms.Form
    Private iAngle As Integer

    Public Sub New()
        Text = "Angle"
        ClientSize = New Size(200, 220)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ControlBox = False
        DoubleBuffered = True
    End Sub

    Public Property Angle As Integer
        Get
            Return iAngle
        End Get
        Set(value As Integer)
            iAngle = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim c As New PointF(100, 100)
        g.DrawEllipse(Pens.Black, 10, 10, 180, 180)
        Dim a As Double = (iAngle - 90) * Math.PI / 180
        g.DrawLine(New Pen(Color.Red, 3), c, New PointF(CSng(c.X + 85 * Math.Cos(a)), CSng(c.Y + 85 * Math.Sin(a))))
        g.DrawString(iAngle.ToString & "°", Font, Brushes.Black, 85, 198)
    End Sub
End Class
