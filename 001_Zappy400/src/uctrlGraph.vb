''' <summary>
''' A user control that plots encoder position or speed from an MR310 unit against time and copies
''' the plotted data to the clipboard. Load restores the saved scale choices and builds the chart,
''' and each combo box change stores the choices and rebuilds it. A 250 ms timer drives everything:
''' while logging, each due tick reads one value, appends it and moves the next due time forward by
''' the sample interval; otherwise the timer only refreshes the large readout. When the series fills
''' the X axis, the oldest label step of points is dropped and the time labels shift, so the chart
''' scrolls.
''' </summary>
Public Class uctrlGraph
    Private LastTime As Date
    Private DeltaTime As Double
    Private TimeNow As Date
    Private Acquiring As Boolean
    Dim Series1 As New DataVisualization.Charting.Series()
    Dim SampleInterval As Double = 1
    Dim LogTime As Integer = 600
    Dim GraphY1Max As Integer = 1000
    Dim GraphY1Min As Integer = -1000
    ''' <summary>
    ''' Wall-clock time when the next logged sample is due; only compared against Now while
    ''' Acquiring is true.
    ''' </summary>
    Dim PointTimer As Date = Nothing
    ''' <summary>
    ''' Seconds added to every X label after scrolling, grown by XAxisLabelInterval each time points
    ''' are dropped and reset to 0 when the scales are redefined.
    ''' </summary>
    Dim XAxisOffset As Integer = 0
    Dim XAxisLabelInterval As Integer
    Public WithEvents MR310 As BraviLin.clsMR310ModBusUniversal
    Dim YScale As Integer
    Dim XScale As Integer
    Dim Y3axis As New DataVisualization.Charting.Axis
    Private Delegate Sub dlDisplayCount(ByVal Count As Integer)
    Private Delegate Sub dlDisplaySpeed(ByVal Speed As Double)

    Private Sub Operate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Puts the button into its START state before anything else, but only when a unit is set.
        StopOperate()
        ' Without a unit the chart, timer interval and combo handlers are never set up.
        If MR310 Is Nothing Then
            Exit Sub
        End If
        TimerGraph.Interval = 250
        TimerGraph.Enabled = False
        ChartSetup()

        ' Indexes are restored before the handlers are attached, so restoring them does not
        ' rebuild the chart three times; DefineGraphUnits then applies them once.
        cbInterval.SelectedIndex = My.Settings.SampleInterval
        cbYScale.SelectedIndex = My.Settings.YScale
        cbXScale.SelectedIndex = My.Settings.XScale
        AddHandler cbInterval.SelectedIndexChanged, AddressOf cbInterval_SelectedIndexChanged
        AddHandler cbYScale.SelectedIndexChanged, AddressOf cbInterval_SelectedIndexChanged
        AddHandler cbXScale.SelectedIndexChanged, AddressOf cbInterval_SelectedIndexChanged
        AddHandler raPosition.CheckedChanged, AddressOf raPosition_CheckedChanged
        DefineGraphUnits()

    End Sub

    Private Sub DisplayPosition(Count As Double)
        ' Marshals the call onto the control's thread, so it can be called from threads other than
        ' the UI thread.
        If Me.InvokeRequired Then
            Dim d As New dlDisplayCount(AddressOf DisplayPosition)
            Me.Invoke(d, New Object() {Count})
        Else
            Chart1.SuspendLayout()
            Chart1.Titles("Count").Text = Count.ToString.PadLeft(4)
            If Acquiring Then
                Series1.Points.AddY(Count)
                ' Example: LogTime 600 s at a 2 s interval gives an axis of 300 points with a
                ' label step of 30. At 300 points, 30 points (60 s) are removed and the labels
                ' move on by 60 s.
                If Series1.Points.Count >= Chart1.ChartAreas(0).AxisX.Maximum Then
                    ' Interval points, one label step, are removed.
                    For I As Integer = 1 To CInt(Chart1.ChartAreas(0).AxisX.Interval)
                        Series1.Points.RemoveAt(0)
                    Next
                    XAxisOffset += XAxisLabelInterval
                    MakeXAxisLabels(XAxisOffset)
                End If
            End If
            Chart1.ResumeLayout()
        End If
    End Sub

    Private Sub StartOperate()
        ' The first sample is taken two seconds after START.
        PointTimer = Now.AddSeconds(2)
        TimerGraph.Enabled = True
        MR310.ReportErrors = False
        btnStartLog.Text = "STOP"
        btnStartLog.BackColor = Color.Red
        btnStartLog.ForeColor = Color.White
        ' Scale changes rebuild the chart and clear the series, so the settings are locked while
        ' logging.
        gbGraphSettings.Enabled = False
        Acquiring = True
    End Sub

    Private Sub StopOperate()
        If MR310 Is Nothing Then
            Exit Sub
        End If
        ' The timer keeps the readout going while the control is visible.
        TimerGraph.Enabled = Visible
        MR310.ReportErrors = True
        btnStartLog.Text = "START"
        btnStartLog.BackColor = Color.Green
        btnStartLog.ForeColor = Color.LightGray
        gbGraphSettings.Enabled = True
        Acquiring = False
    End Sub

    Private Sub OperateScreen_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            If MR310 IsNot Nothing Then
                lblUnitID.Text = "Modbus Device Address: " & MR310.DeviceAddress
                Dim Count As Integer = MR310.EncoderCount
                Chart1.Titles("Count").Text = Count.ToString
            End If
            ' The timer runs whenever the control is visible with a unit set, so the readout
            ' refreshes even when not logging.
            If MR310 IsNot Nothing Then TimerGraph.Start()
        Else
            ' Hiding the control ends any logging and stops the readout refresh.
            StopOperate()
            TimerGraph.Stop()
        End If
    End Sub


    Private Sub TimerGraph_Tick(sender As Object, e As EventArgs) Handles TimerGraph.Tick
        If Acquiring = True And Now >= PointTimer Then
            Dim PositionCount As Double
            If raPosition.Checked Then
                ' Val takes the leading number of the count text, so a non-numeric reply gives 0.
                PositionCount = Val(MR310.EncoderCount)
            ElseIf raSpeed.Checked Then
                PositionCount = MR310.RPM
            End If
            DisplayPosition(PositionCount)
            ' The next due time is counted from the previous one, not from Now, so samples keep a
            ' fixed schedule. If ticks fall behind, each later tick takes one sample until the
            ' schedule is met again.
            PointTimer = PointTimer.AddSeconds(SampleInterval)
        Else
            ' Static keeps the counter across ticks. The branch reads the device on every fifth
            ' 250 ms tick, about every 1.25 s. It runs whenever no sample is due, including
            ' between samples while logging, and then only updates the readout.
            Static TimerBelow4sec As Integer
            If TimerBelow4sec >= 4 Then
                Dim PositionCount As Double
                If raPosition.Checked Then
                    ' A unit that does not answer gives "err", read as 0.
                    PositionCount = Val(MR310.EncoderCount)
                ElseIf raSpeed.Checked Then
                    PositionCount = MR310.RPM
                End If
                Chart1.Titles("Count").Text = PositionCount.ToString.PadLeft(4)
                TimerBelow4sec = 0
            Else
                TimerBelow4sec += 1
            End If
        End If
    End Sub

    Private Sub btnStartLog_Click(sender As Object, e As EventArgs) Handles btnStartLog.Click
        ' The button caption doubles as the logging state.
        If btnStartLog.Text = "START" Then
            StartOperate()
        Else
            StopOperate()
        End If
    End Sub

    ''' <summary>
    ''' The series is configured in place and the same object is returned; its points are emptied.
    ''' </summary>
    Private Function DefinePosSeries(SeriesIn As DataVisualization.Charting.Series,
                                        ByVal Name As String,
                                        ByVal TraceColor As System.Drawing.Color) As DataVisualization.Charting.Series
        With SeriesIn
            .Name = Name
            .YAxisType = DataVisualization.Charting.AxisType.Primary
            .XAxisType = DataVisualization.Charting.AxisType.Primary
            .ChartType = DataVisualization.Charting.SeriesChartType.FastLine
            .Color = TraceColor
            .BorderWidth = 2
            .Points.Clear()
        End With
        Return SeriesIn
    End Function

    Private Sub ChartSetup()
        Chart1.BeginInit()
        '******************************************************************************************
        ' Define all chart area graph items
        '******************************************************************************************
        Chart1.Series.Clear()
        ' Series1 is added before it is configured; it is the same object configured further down,
        ' so the chart sees those settings.
        Chart1.Series.Add(Series1)

        '******************************************************************************************
        ' Define overall chart properties
        '******************************************************************************************
        While Chart1.ChartAreas.Count > 1
            Chart1.ChartAreas.RemoveAt(1)
        End While
        Chart1.AntiAliasing = DataVisualization.Charting.AntiAliasingStyles.None
        Chart1.TextAntiAliasingQuality = DataVisualization.Charting.TextAntiAliasingQuality.Normal
        Chart1.Titles.Clear()
        Dim title As New DataVisualization.Charting.Title("Position")
        title.Name = "MainTitle"
        Chart1.Titles.Clear()
        Chart1.Titles.Add(title)
        Chart1.Titles("MainTitle").Font = New Font("arial", 20)
        Chart1.Titles("MainTitle").Alignment = Drawing.ContentAlignment.MiddleRight
        Chart1.Titles("MainTitle").Position.X = 30
        Chart1.Titles("MainTitle").Position.Y = 5

        Dim title2 As New DataVisualization.Charting.Title("123")
        title2.Name = "Count"
        Chart1.Titles.Add(title2)
        Chart1.Titles("Count").Font = Chart1.Titles("MainTitle").Font
        Chart1.Titles("Count").Alignment = Drawing.ContentAlignment.MiddleLeft
        ' The main title is right-aligned and the count is left-aligned just beside it, so they
        ' read as one line, such as "Position 123".
        Chart1.Titles("Count").Position.X = Chart1.Titles("MainTitle").Position.X + 0.5
        Chart1.Titles("Count").Position.Y = Chart1.Titles("MainTitle").Position.Y
        Chart1.Printing.PrintDocument.DefaultPageSettings.Landscape = True
        Chart1.Printing.PrintDocument.DefaultPageSettings.Margins = New Printing.Margins(50, 50, 100, 100)

        '******************************************************************************************
        '       Define the ChartArea Properties
        '******************************************************************************************
        Chart1.ChartAreas(0).AxisX.ScrollBar.IsPositionedInside = True
        Chart1.ChartAreas(0).AxisX.ScaleView.ZoomReset(10)
        Chart1.ChartAreas(0).AxisY.ScrollBar.IsPositionedInside = True
        Chart1.ChartAreas(0).AxisY.ScaleView.ZoomReset(10)

        With Chart1.ChartAreas(0)
            .CursorX.AxisType = DataVisualization.Charting.AxisType.Primary
            .CursorX.AutoScroll = False
            .CursorX.IsUserEnabled = True
            .CursorX.LineColor = Color.Magenta
            .CursorX.LineDashStyle = DataVisualization.Charting.ChartDashStyle.Solid

            .Position.X = 0
            .Position.Y = 11
            .Position.Width = 98
            .Position.Height = 89
            .AlignmentStyle = DataVisualization.Charting.AreaAlignmentStyles.Position

            .AxisX.Title = "Time [s]"
            .AxisX.TitleAlignment = StringAlignment.Far
            .AxisX.TitleFont = New Drawing.Font("Arial", 12)
            .BackColor = Color.LightSkyBlue
            .BackGradientStyle = DataVisualization.Charting.GradientStyle.TopBottom

            .AxisX.Minimum = 0
            ' One X unit is one sample. Example: 600 s at 1 s gives 600 points with a grid and
            ' label step of 60; at 0.5 s it gives 1200 points with a step of 120.
            .AxisX.Maximum = LogTime / SampleInterval
            .AxisX.Interval = .AxisX.Maximum / 10
            .AxisX.IntervalAutoMode = DataVisualization.Charting.IntervalAutoMode.FixedCount

            .AxisX.MajorGrid.Interval = .AxisX.Interval
            .AxisX.MajorTickMark.Interval = .AxisX.MajorGrid.Interval
            .AxisX.Crossing = 0
            .AxisX.IsLabelAutoFit = False
            .AxisX.LabelStyle.Angle = -90
            .AxisX.LabelStyle.Font = New Drawing.Font("arial", 14)
            .AxisX.LabelStyle.ForeColor = Drawing.Color.Black

            .AxisX2.Maximum = 1000
            .AxisX2.Minimum = 0

            MakeXAxisLabels(XAxisOffset)

            ' Keeps the Y span at least 10 so the interval below is not zero. With the symmetric
            ' range from DefineGraphUnits this only applies when the maximum is below 5.
            If GraphY1Max - GraphY1Min < 10 Then
                GraphY1Max += 10
            End If
            .AxisY.Minimum = GraphY1Min
            .AxisY.Maximum = GraphY1Max
            .AxisY.Interval = (GraphY1Max - GraphY1Min) / 10

            .AxisY.MajorTickMark.Interval = .AxisY.Interval
            .AxisY.MajorGrid.Interval = .AxisY.Interval
            .AxisY.LabelStyle.Interval = .AxisY.Interval
            .AxisY.LabelStyle.Font = New Drawing.Font("arial", 12)

            ' The X axis crosses at the bottom of the Y range rather than at zero.
            .AxisY.Crossing = GraphY1Min
            .AxisY2.Maximum = 100
            .AxisY2.Minimum = 0
            .AxisY2.LabelStyle.Font = New Drawing.Font("arial", 16)
            .AxisY2.LabelStyle.ForeColor = Drawing.Color.Green
            .AxisY2.Enabled = DataVisualization.Charting.AxisEnabled.Auto

        End With

        Chart1.Annotations.Clear()
        With Chart1.ChartAreas(0)
            ' Set the Vertical annotation
            Dim anNote As New DataVisualization.Charting.TextAnnotation
            anNote.AxisX = .AxisX2
            anNote.AxisY = .AxisY
            anNote.X = -70
            ' The annotation sits above the top of the Y axis, at 1.25 times its maximum.
            anNote.Y = .AxisY.Maximum * 1.25
            anNote.IsSizeAlwaysRelative = True
            anNote.Name = "yTitle"
            anNote.Text = "Count"
            anNote.Alignment = Drawing.ContentAlignment.MiddleLeft
            anNote.BackColor = Color.White
            anNote.Font = New Drawing.Font("ARIAL", 12)
            Chart1.Annotations.Add(anNote)

            '******************************************************************************************
            '       Define all data series properties
            '******************************************************************************************
            Series1 = DefinePosSeries(Series1, "Position1", Color.Red)
            Series1.Points.Clear()
            ' A single zero point starts every fresh series, so the logged data begins at index 1.
            Series1.Points.AddY(0)
        End With
        Chart1.EndInit()
    End Sub

    Private Sub ClearSeries()
        ' Every value is set to zero while the number of points stays the same, so the axis
        ' position of each point is kept.
        For I = 0 To Series1.Points.Count - 1
            Series1.Points(I).SetValueY(New Object() {0})
        Next
    End Sub

    Private Sub MakeXAxisLabels(ByVal LabelOffset As Integer)
        ' Removes and redefines the labels on the X-axis
        With Chart1.ChartAreas(0)
            ' The labels are placed as ranges around each notch. Example: a maximum of 600 gives
            ' 67 points to the left and 60 to the right, so the label at 60 spans -7 to 120.
            Dim BlankNotchesLeft As Integer = .AxisX.Maximum / 9
            Dim BlankNotchesRight As Integer = .AxisX.Maximum / 10
            .AxisX.CustomLabels.Clear()
            Dim OffsetAmount As Integer = 0
            ' The +5 margin keeps the last notch at the axis maximum inside the loop.
            For I As Integer = 0 To CInt(.AxisX.Maximum + 5) Step CInt(.AxisX.Interval)
                Dim LabelText As String
                If I > 0 Then
                    ' Labels count seconds rather than points. Example: LogTime 600 gives 60, 120,
                    ' ... 600, plus LabelOffset, whatever the sample interval.
                    OffsetAmount += LogTime / 10
                    LabelText = (OffsetAmount + LabelOffset).ToString("0")
                Else
                    LabelText = "0"
                End If
                .AxisX.CustomLabels.Add(I - BlankNotchesLeft, I + BlankNotchesRight, LabelText)
            Next
        End With
    End Sub

    Private Sub DefineGraphUnits()
        My.Settings.SampleInterval = cbInterval.SelectedIndex
        My.Settings.YScale = cbYScale.SelectedIndex
        My.Settings.XScale = cbXScale.SelectedIndex

        ' The selected items are converted implicitly, so every combo item must be numeric text.
        SampleInterval = cbInterval.SelectedItem
        LogTime = cbXScale.SelectedItem
        GraphY1Max = cbYScale.SelectedItem
        ' The Y range is always symmetric around zero.
        GraphY1Min = 0 - GraphY1Max
        XAxisLabelInterval = LogTime / 10
        ' The rebuilt chart starts a new series, so the label offset starts again from 0.
        XAxisOffset = 0

        ChartSetup()
    End Sub

    ''' <summary>
    ''' Shared by all three combo boxes; any change stores all three settings and rebuilds the
    ''' chart.
    ''' </summary>
    Private Sub cbInterval_SelectedIndexChanged(sender As Object, e As EventArgs)
        DefineGraphUnits()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        If MR310 IsNot Nothing Then
            ' Empty text sends 0, and other text goes through Val. The count is then read back so
            ' the title shows the device's value.
            MR310.EncoderCount = txtEncoderCount.Text
            Dim Count As Integer = MR310.EncoderCount
            Chart1.Titles("Count").Text = Count.ToString
        End If
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        Series1.Points.Clear()
        Series1.Points.AddY(0)
    End Sub

    Private Sub raPosition_CheckedChanged(sender As Object, e As EventArgs)
        If Chart1 Is Nothing Then
            Exit Sub
        End If
        If raPosition.Checked Then
            Chart1.Titles("MainTitle").Text = "Position"
            Chart1.ChartAreas(0).AxisY.Title = "Count"
        ElseIf raSpeed.Checked Then
            Chart1.Titles("MainTitle").Text = "Speed"
            Chart1.ChartAreas(0).AxisY.Title = "RPM"
        End If
        ' The old points are in different units, so they are discarded and the series starts again
        ' from one zero point.
        Series1.Points.Clear()
        Series1.Points.AddY(0)
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' The copied data is a heading, the interval, then one tab-separated line per point with
        ' elapsed time and value; counts are written with no decimals and speeds with two.
        Dim Data As String = "Position Measurement Data" & vbCrLf & vbCrLf
        Dim Format As String = "0"
        Dim TMax As Double = 0
        If raSpeed.Checked Then
            Format = "0.00"
            Data = "Speed Measurement Data" & vbCrLf & vbCrLf
        End If
        TMax = cbInterval.SelectedItem
        Data &= "Interval: " & cbInterval.SelectedItem & "sec" & vbCrLf
        Dim IntColumn As Double
        For Each DataPoint As System.Windows.Forms.DataVisualization.Charting.DataPoint In Series1.Points
            ' The time for the nth point is n times the interval. Example: at 2 s the points get
            ' 2.00, 4.00, 6.00; the leading zero point is also counted.
            IntColumn += TMax
            Data &= IntColumn.ToString("0.00") & Chr(9) & DataPoint.YValues(0).ToString(Format) & vbCrLf
        Next
        Clipboard.SetText(Data)
    End Sub
End Class
