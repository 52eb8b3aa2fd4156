' Test helpers that act on Windows Forms as a user would: pump messages, press a toolbar button,
' answer the next modal dialog (a file dialog or a message box).
Imports System.Reflection

Public Module Ui
    ''' <summary>Pumps messages until Done holds or 10 s have passed.</summary>
    Public Function Pump(ByVal Done As Func(Of Boolean)) As Boolean
        Dim deadline As DateTime = Now.AddSeconds(10)
        While Not Done() AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return Done()
    End Function

    ''' <summary>Presses the toolbar button with this text, as a click on it does.</summary>
    Public Sub ClickToolbar(ByVal Bar As ToolBar, ByVal Text As String)
        Dim b As ToolBarButton = Bar.Buttons.Cast(Of ToolBarButton).First(Function(x) x.Text = Text)
        GetType(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Bar, {New ToolBarButtonClickEventArgs(b)})
    End Sub

    ''' <summary>Clicks a control that has no PerformClick (a check box: it toggles, then raises Click).</summary>
    Public Sub Click(ByVal c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    Public Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(AllControls(k)))
    End Function

    ''' <summary>
    ''' When the next modal dialog shows, hands it to Answer (which closes it); Seen gets the texts
    ''' of its controls.
    ''' </summary>
    Public Sub AnswerNextDialog(ByVal Answer As Action(Of Form), Optional ByVal Seen As List(Of String) = Nothing)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim d As Form = Application.OpenForms.Cast(Of Form).ToList.LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                               If d Is Nothing Then Exit Sub
                               t.Stop()
                               If Seen IsNot Nothing Then Seen.AddRange(AllControls(d).Select(Function(c) c.Text))
                               Answer(d)
                           End Sub
        t.Start()
    End Sub

    ''' <summary>Answers a file dialog with this file name and its Save or Open button.</summary>
    Public Sub ChooseFile(ByVal FileName As String)
        AnswerNextDialog(Sub(d)
                             Dim controls As List(Of Control) = AllControls(d).ToList
                             controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                             controls.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                         End Sub)
    End Sub

    ''' <summary>Presses the first button of the next dialog (OK of a message box).</summary>
    Public Sub PressOK(Optional ByVal Seen As List(Of String) = Nothing)
        AnswerNextDialog(Sub(d) AllControls(d).OfType(Of Button).First.PerformClick(), Seen)
    End Sub
End Module
