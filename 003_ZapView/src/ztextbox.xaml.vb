''' <summary>
''' The class name must match x:Class in the paired XAML.
''' A number box: a value the user commits (Enter, or leaving the box) is reported through
''' ReportValue when it lies within MinValue..MaxValue. Text set by code is not reported.
''' </summary>
Public Class zTextBox
    Public Event ReportValue(ByVal Value As Integer)
    Public Property MinValue As Integer = Integer.MinValue
    Public Property MaxValue As Integer = Integer.MaxValue
    Private Reported As String = ""

    Public Property Text As String
        Get
            Return txtBox.Text
        End Get
        Set(value As String)
            txtBox.Text = value
            Reported = value
        End Set
    End Property

    Private Sub Commit()
        Dim v As Integer
        If txtBox.Text = Reported OrElse Not Integer.TryParse(txtBox.Text, v) Then Exit Sub
        If v < MinValue OrElse v > MaxValue Then Exit Sub
        Reported = txtBox.Text
        RaiseEvent ReportValue(v)
    End Sub

    Private Sub txtBox_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtBox.KeyDown
        If e.Key = System.Windows.Input.Key.Enter Then Commit()
    End Sub

    Private Sub txtBox_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles txtBox.LostFocus
        Commit()
    End Sub
End Class
