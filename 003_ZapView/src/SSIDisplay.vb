' Shows an encoder position as scaled units on a form, using a multiplier M, divisor D, offset P
' and a number of decimal places dp. Counts arriving through Counts are unwrapped, smoothed,
' scaled and formatted by CalcDisplay. The scaling comes from the controller's user registers when
' its version number is 1103 or more, and otherwise from application settings. Assignvalues reads
' the text boxes back into the fields and the settings, and CommitValuesToController writes them
' to the controller's flash. PrepareRefCount, run whenever the form is activated or becomes
' visible, sets wrap from the controller's turn count and resolution.
Imports BraviLin

Public Class SSIDisplay

#Region " Variable declarations "
    Public MR330 As clsMR330ModBusCommands
    ''' <summary>
    ''' M, D, P and dp hold the scaling; these defaults last only until the form loads and
    ''' Assignvalues replaces them from the boxes.
    ''' </summary>
    Private M As Integer = 10000
    Private D As Integer = 22755
    Private P As Integer = 0
    Private R As Integer = 0
    Private dp As Integer = 1
    Private wrap As Integer
    ''' <summary>
    ''' Previous keeps the filtered count between calls, so every CalcDisplay call moves it,
    ''' including the one in PrepareRefCount.
    ''' </summary>
    Private Previous As Double
    ''' <summary>
    ''' Version is the controller's version string with its dots removed and read as a number, e.g.
    ''' "1.10.3" becomes 1103.
    ''' </summary>
    Private Version As Double
    Private sBasepath As String

    'Encoder resolution
    Private resolution As Integer
    Private sformat As String = "0"
    Public MyParent As MainWindow
    ''' <summary>
    ''' Set true only when this form closes the main window itself.
    ''' </summary>
    Public IsClosing As Boolean = False
#End Region
    Private Function CalcDisplay(
        ByVal value As Long) As String
        'Perform Old-to-new Unwrap
        If value > wrap Then value -= (2 * wrap)       'Unwrap check up
        ' A jump of more than 10 counts restarts the filter at the new count, so large moves show
        ' at once instead of creeping in.
        If Math.Abs(Previous - value) > 10 Then
            Previous = value
        End If
        ' Each call moves a fifth of the way toward the new count: from 100 to a reading of 110
        ' gives 102.
        Previous = (Previous * 4 + value) / 5          'Filter
        ' R is an Integer, so the scaled count is rounded before the decimal shift. With a count
        ' of 4551, M=10000, D=22755 and P=0, R is 2000, and dp=1 shows 200.0.
        R = Previous * M / D + P
        Dim cur As Double = R / 10 ^ dp                'Adjust for decimal point
        Return cur.ToString(sformat)
    End Function
    Public WriteOnly Property BasePath As String
        Set(value As String)
            sBasepath = value
            ' Setting the path also reloads the scaling boxes, from the controller or from
            ' settings.
            GetSSIParameters()
        End Set
    End Property
    Public WriteOnly Property Counts() As Long
        Set(ByVal value As Long)
            ' Every count passes through the filter before it is shown.
            txtDisplay.Text = CalcDisplay(value)
        End Set
    End Property
    Public WriteOnly Property Status() As Integer
        Set(value As Integer)
            If MR330 Is Nothing Then Exit Property
            ' The assigned value is not used; the text comes from the controller's Sys_Stat, with
            ' its description when nonzero.
            If MR330.Sys_Stat > 0 Then
                lblStatus.Text = "Status No:" & MR330.Sys_Stat.ToString &
                 " - " & MR330.StatusGetDescription(CShort(MR330.Sys_Stat))
            Else
                lblStatus.Text = "Status: OK."
            End If
        End Set
    End Property

    Public WriteOnly Property Level As Integer
        Set(ByVal value As Integer)
            'Value is in range from 10(0%) to 345(100%).
            'AVR divider voltage from 2 to 1660 mv
        End Set
    End Property
    Private Sub SSIDisplay_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        PrepareRefCount()
    End Sub
    Private Sub SSIDisplay_FormClosing(sender As Object,
         e As FormClosingEventArgs) Handles Me.FormClosing

        ' Closing never disposes this form: it is hidden and the close is cancelled so it can be
        ' shown again. If only this display is shown, the main window is closed too, with
        ' IsClosing marking where the close came from.
        If cbShow.Checked Then
            IsClosing = True
            MyParent.Close()
        Else
            ShowMainWindow(True)
        End If

        System.Threading.Thread.Sleep(2)
        Me.Visible = False
        e.Cancel = True
    End Sub

    Private Sub Assignvalues()
        Dim DpointChanged As Boolean

        ' Val reads empty or non-numeric text as 0. The divisor is kept at 1 or more, whichever box
        ' applied the values.
        M = CInt(Val(txtM.Text))
        If Val(txtD.Text) < 1 Then txtD.Text = "1"
        D = CInt(Val(txtD.Text))
        P = CInt(Val(txtP.Text))
        dp = CInt(Val(txtDecimal.Text))
        sformat = "0"
        If dp > 0 Then
            ' For dp=2, "0." is padded with zeros to a length of 4, giving "0.00".
            sformat = "0.".PadRight(dp + 2, "0"c)
        End If
        ' The comparison runs before the settings are overwritten below, so the save button
        ' appears only when a value differs from the last applied set.
        DpointChanged = My.Settings.Mfact <> M Or
                        My.Settings.Dfact <> D Or
                        My.Settings.Pfact <> P Or
                        My.Settings.DPoint <> dp
        If DpointChanged Then                    'Prompt for saving to controller
            If Version >= 1103 Then
                btnSaveParams.Visible = True     'Enable save to controller button.
            End If
        End If
        My.Settings.Mfact = M                    'Save values into settings file.
        My.Settings.Dfact = D
        My.Settings.Pfact = P
        My.Settings.DPoint = dp
        My.Settings.Units = TxtUnits.Text

    End Sub
    Private Sub CommitValuesToController()
        If MR330 Is Nothing Then Exit Sub
        If Version >= 1103 Then
            MR330.R380_USER0 = M
            MR330.R384_USER1 = D
            MR330.R388_USER2 = P
            MR330.R38C_USER3 = dp
            MR330.FC57_SaveUserVars()            'Commit to flash.
            System.Threading.Thread.SpinWait(5)
            btnSaveParams.Visible = False        'Don't need to show again.
        End If
    End Sub
    'SSI Display Resize.
    Private Sub btnMax_Click(sender As Object, e As EventArgs) Handles btnMax.Click
        If btnMax.Text = "][" Then
            Me.Size = Me.MaximumSize
            btnMax.Text = "[]"
        Else
            Me.Size = Me.MinimumSize
            btnMax.Text = "]["
            ' Shrinking back applies whatever was typed in the parameter boxes.
            Assignvalues()
        End If
    End Sub
    Private Sub ShowMainWindow(ByVal ShowIt As Boolean)
        Try
            ' Any exception from changing the main window's visibility is caught and ignored.
            If ShowIt Then
                MyParent.Visibility = System.Windows.Visibility.Visible
            Else
                MyParent.Visibility = System.Windows.Visibility.Hidden
            End If
        Catch ex As Exception

        End Try

    End Sub
    Private Sub GetSSIParameters()
        Dim Success As Boolean = False
        If MR330 IsNot Nothing Then
            Dim sVersion As String = MR330.R404_Version  'Version
            ' The version string is expected to have at least three dot-separated parts.
            Dim numbers() As String = sVersion.Split("."c)
            sVersion = numbers(0) & numbers(1)
            sVersion &= numbers(2)
            Version = Convert.ToDouble(sVersion)
            If Version >= 1103 Then Success = True
        End If

        ' Controller values are used only for version 1103 or more; otherwise, including when no
        ' controller is attached, the saved settings fill the boxes.
        If Success Then
            txtM.Text = MR330.R380_USER0
            txtD.Text = MR330.R384_USER1
            txtP.Text = MR330.R388_USER2
            txtDecimal.Text = MR330.R38C_USER3
        Else
            txtM.Text = My.Settings.Mfact
            txtD.Text = My.Settings.Dfact
            txtP.Text = My.Settings.Pfact
            txtDecimal.Text = My.Settings.DPoint
        End If
    End Sub
    Private Sub SSIDisplay_Load(ByVal sender As Object,
         ByVal e As System.EventArgs) Handles Me.Load
        Debug.WriteLine("SSI Loading...")
        Me.Size = MinimumSize       'Start small.
        GetSSIParameters()
        ' Runs after GetSSIParameters so that the fields, the format and the settings match the
        ' boxes just filled.
        Assignvalues()              'Get params from settings and save to settings as needed.
        TxtUnits.Text = My.Settings.Units
        cbShow.Checked = My.Settings.SSIOnTop
        ShowMainWindow(Not cbShow.Checked)      'Show SSI display only?
        Me.Focus()
    End Sub
    Private Function GetRefCount() As Integer
        Dim value As Double = Val(txtRefValue.Text)
        ' Turns a display value back into counts, the inverse of CalcDisplay: the decimal shift
        ' first, then the offset. With P=0, dp=1, M=10000, D=22755, a value of 200 gives 4551.
        Dim resetnew As Integer = (value * 10 ^ dp - P) / M * D
        Return resetnew
    End Function
    Public Sub PrepareRefCount()

        If MR330 Is Nothing Then Exit Sub
        ' The reset value is shown with the wrap left by the previous call, because wrap is only
        ' recomputed below.
        txtRefValue.Text = CalcDisplay(CLng(MR330.R209_ResetValue))
        wrap = CInt(MR330.R136_MaximumTurns)        'Measure Wrap Around
        resolution = CInt(MR330.R137_Resolution)    'Encoder Resolution 14 or 18.
        If resolution = 14 Then
            resolution = 13950
        Else
            resolution = 8192
        End If
        ' With a resolution code of 14 and a turn count of 4, wrap is 13950 * 16 / 2 = 111600.
        wrap = resolution * 2 ^ wrap / 2
    End Sub

    Private Sub cbShow_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbShow.CheckedChanged
        My.Settings.SSIOnTop = cbShow.Checked
        ShowMainWindow(Not cbShow.Checked)
    End Sub

    Private Sub btnZero_Click(sender As System.Object, e As System.EventArgs) Handles btnZero.Click
        If MR330 Is Nothing Then Exit Sub
        ' Both the position-set and reset-value registers get the same count, computed from the
        ' reference box.
        MR330.R100_PositionSet = GetRefCount()
        MR330.R209_ResetValue = GetRefCount()

    End Sub

    Private Sub SSIDisplay_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            PrepareRefCount()
        End If
    End Sub

    Private Sub ShowHelp()
        Dim pdfview As New frmAdobeRdr

        Try
            ' The relative path is appended directly, so sBasepath must already end with a
            ' separator; any error from opening the viewer is ignored.
            pdfview.SetPathName = sBasepath & "Documents\SSI_Display_Help.pdf"
            pdfview.Show()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub btnHelp_Click(sender As System.Object, e As System.EventArgs) Handles btnHelp.Click, PictureBox1.Click, lblParams.Click
        ShowHelp()
    End Sub
    Private Sub txtM_KeyDown(sender As Object, e As KeyEventArgs) Handles txtM.KeyDown
        If e.KeyCode = Keys.Enter Then
            Assignvalues()
            ' Pressing Enter in each parameter box applies all the boxes and moves focus on
            ' through M, D, P and the decimal places.
            txtD.Focus()        'Go to next box.
        End If
    End Sub
    Private Sub txtD_Keydown(sender As Object, e As KeyEventArgs) Handles txtD.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Empty text, letters, 0 and negative values are replaced.
            If Val(txtD.Text) < 1 Then txtD.Text = "1"
            Assignvalues()
            txtP.Focus()
        End If
    End Sub
    Private Sub txtP_Keydown(sender As Object, e As KeyEventArgs) Handles txtP.KeyDown
        If e.KeyCode = Keys.Enter Then
            Assignvalues()
            txtDecimal.Focus()
        End If
    End Sub
    Private Sub txtdecimal_Keydown(sender As Object, e As KeyEventArgs) Handles txtDecimal.KeyDown
        If e.KeyCode = Keys.Enter Then
            Assignvalues()
        End If
    End Sub

    Private Sub txtrefVal_Keydown(sender As Object, e As KeyEventArgs) Handles txtRefValue.KeyDown
        If e.KeyCode = Keys.Enter Then
            If MR330 Is Nothing Then Exit Sub
            ' Same writes as btnZero, triggered by Enter in the reference box.
            MR330.R100_PositionSet = GetRefCount()
            MR330.R209_ResetValue = GetRefCount()
        End If
    End Sub

    Private Sub btnSaveParams_Click(sender As Object, e As EventArgs) Handles btnSaveParams.Click
        ' The button is shown by Assignvalues only for version 1103 or more, and it is hidden
        ' again once the values are written.
        CommitValuesToController()          'Commit to flash.
    End Sub
End Class
