''' <summary>
''' The class name must match x:Class in the paired XAML.
''' </summary>
Public Class UserControl1

End Class
