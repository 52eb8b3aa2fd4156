' Plots a CCD trace from an MR330 device as a red line and bit-test locations as blue triangles,
' and shows the device's latest readings in text boxes. Load builds the chart, seeds a test ramp
' and creates a stopped timer, and SetMR330 must be assigned before TimerStart or any read. Each
' read runs R800_GetRawCCD_Data through an asynchronous delegate call. Its completion callback
' hops onto the UI thread with Invoke and copies the device's trace, bit locations and values into
' CCDData, BitTestData, the chart and the text boxes.
Imports System.Threading


Public Class usrChart
    Private CCDSeries As System.Windows.Forms.DataVisualization.Charting.Series
    Private BittestSeries As System.Windows.Forms.DataVisualization.Charting.Series
    ''' <summary>
    ''' VB array bounds are upper indexes, so CCDData holds 250 values (0 to 249) and BitTestData
    ''' holds 13.
    ''' </summary>
    Private NumPixels As Integer = 249
    Private CCDData(NumPixels) As Integer
    Private BitTestData(12) As Integer
    Private MR330 As BraviLin.clsMR330ModBusCommands
    Event ReportPosition(ByVal Position As Integer, ByVal Amplitude As Integer)

    ''' <summary>
    ''' GetBitPattern uses indexes 0 to 9 of these powers of two.
    ''' </summary>
    Private EXP2() As Integer = {1, 2, 4, 8, 16, 32, 64, 128, 256, 512, 1024}

    Private Sub usrChart_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Initialize all the elements on the screen

        Call InitGraph()
        Call FillData()

        ' Binding replaces the 249 zero points seeded by InitGraph with the 250 ramp values.
        CCDSeries.Points.DataBindY(CCDData)

        ' Assigning the WithEvents field hooks TaskTimer_Elapsed; the timer stays disabled until
        ' TimerStart, which also replaces this interval.
        TaskTimer = New System.Timers.Timer
        TaskTimer.Interval = 200
    End Sub

    ' Sets mr330 object
    Public WriteOnly Property SetMR330 As BraviLin.clsMR330ModBusCommands
        Set(value As BraviLin.clsMR330ModBusCommands)
            MR330 = value
        End Set
    End Property

    Public Sub GetMR330Reading()
        ' Runs one read-and-display cycle outside the timer, on the same path as a timer tick.
        TaskGetCCD.BeginInvoke(TaskCCDReturn, Nothing)
    End Sub

    Public Sub RefreshTestData()
        Call FillData()
        CCDSeries.Points.DataBindY(CCDData)
    End Sub

    Public Sub TimerStart()
        ' Clears every element of CCDData, 0 to NumPixels.
        Array.Clear(CCDData, 0, NumPixels + 1)
        Array.Clear(BitTestData, 0, 12)

        ' The poll period grows as baud falls: 9600 baud gives 5760000 / 9600 + 100 = 700 ms, and
        ' 115200 baud gives 150 ms.
        TaskTimer.Interval = 5760000.0 / MR330.Baudrate + 100
        Thread.Sleep(50)
        TaskTimer.Enabled = True
    End Sub

    Public Sub TimerStop()
        Thread.Sleep(50)
        ' The timer only exists after Load, so a stop before then does nothing.
        If TaskTimer Is Nothing Then Return
        TaskTimer.Enabled = False
    End Sub

#Region "Private Durable Methods"
    ''' <summary>
    ''' Switches the timer directly, without the buffer clearing and baud-based interval that
    ''' TimerStart applies.
    ''' </summary>
    Public Property TimerEnabled() As Boolean
        Get
            Return TaskTimer.Enabled
        End Get
        Set(bEnabled As Boolean)
            TaskTimer.Enabled = bEnabled
        End Set
    End Property

    ''' <summary>
    ''' Waits until a wall-clock deadline while calling DoEvents, so the UI keeps pumping messages
    ''' and other event handlers can run during the wait.
    ''' </summary>
    Private Sub Delay(ByVal DelayInMs As Integer)
        Dim time As DateTime = New DateTime()
        time = Now.AddMilliseconds(DelayInMs)
        While Now < time
            System.Windows.Forms.Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Fixes the X axis to pixel indexes 0 to 249 with labels every 25, and the Y axis to 0 to
    ''' 1000. Series 0 is the CCD line and series 1 the bit-test markers, in the order they are
    ''' added.
    ''' </summary>
    Private Sub InitGraph()
        ' DISPLAY THE SCREEN FIRST
        chartCode.ChartAreas(0).AxisX.Maximum = NumPixels
        chartCode.ChartAreas(0).AxisX.Minimum = 0
        chartCode.ChartAreas(0).AxisX.MajorGrid.Interval = 25
        chartCode.ChartAreas(0).AxisX.IntervalOffset = 0
        chartCode.ChartAreas(0).AxisX.IsLabelAutoFit = False
        chartCode.ChartAreas(0).AxisX.IsStartedFromZero = False
        chartCode.ChartAreas(0).AxisX.IntervalAutoMode = DataVisualization.Charting.IntervalAutoMode.FixedCount
        chartCode.ChartAreas(0).AxisX.IntervalType = DataVisualization.Charting.DateTimeIntervalType.Number
        chartCode.ChartAreas(0).AxisX.LabelStyle.Interval = 25
        chartCode.ChartAreas(0).AxisX.MajorTickMark.Interval = 25

        chartCode.ChartAreas(0).BackColor = Color.FromArgb(192, 192, 255)
        chartCode.ChartAreas(0).BackGradientStyle = DataVisualization.Charting.GradientStyle.HorizontalCenter
        chartCode.ChartAreas(0).BorderColor = Color.Black
        chartCode.ChartAreas(0).BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
        ' Position values are percentages of the chart: 3% from the top, 96% wide, 94% high.
        chartCode.ChartAreas(0).Position = New DataVisualization.Charting.ElementPosition( _
            0, 3, 96, 94)

        chartCode.ChartAreas(0).AxisY.Maximum = 1000
        chartCode.ChartAreas(0).AxisY.Minimum = 0
        chartCode.ChartAreas(0).AxisY.MajorGrid.Interval = 100

        chartCode.Legends.Clear()

        ' Initialize series
        CCDSeries = New System.Windows.Forms.DataVisualization.Charting.Series
        chartCode.Series.Add(CCDSeries)
        CCDSeries.ChartType = DataVisualization.Charting.SeriesChartType.FastLine
        CCDSeries.Color = Color.Red
        CCDSeries.BorderWidth = 2


        ' BIT TEST PATTERN
        BittestSeries = New System.Windows.Forms.DataVisualization.Charting.Series
        chartCode.Series.Add(BittestSeries)
        BittestSeries.ChartType = DataVisualization.Charting.SeriesChartType.FastPoint
        BittestSeries.Color = Color.Blue
        BittestSeries.BorderWidth = 0
        BittestSeries.MarkerColor = Color.Blue
        BittestSeries.MarkerSize = 6
        BittestSeries.MarkerStyle = DataVisualization.Charting.MarkerStyle.Triangle
        BittestSeries.MarkerStep = 1

        CCDSeries.Points.Clear()
        BittestSeries.Points.Clear()

        For CurPt As Integer = 0 To NumPixels - 1 Step 1
            CCDSeries.Points.AddY(0)
        Next
    End Sub

    ''' <summary>
    ''' Writes the test ramp i * 3, from 0 up to 747, which stays inside the 0 to 1000 Y axis.
    ''' </summary>
    Private Sub FillData()
        For i As Integer = 0 To 249 Step 1
            CCDData(i) = i * 3
        Next
    End Sub

    ''' <summary>
    ''' Replots the first NumPixels entries of Data into the series at index PlotNum.
    ''' </summary>
    Private Sub ShowData(ByVal Data() As Integer, ByVal PlotNum As Integer)
        chartCode.Series(PlotNum).Points.Clear()

        For CurPt As Integer = 0 To NumPixels - 1 Step 1
            chartCode.Series(PlotNum).Points.AddY(Data(CurPt))
        Next
    End Sub

    Public Sub ShowTrace(ByVal TraceData() As Int16)
        If CCDSeries Is Nothing Then Return
        ' Widens Int16 to Integer and copies all NumPixels + 1 values; TraceData needs that many.
        Array.Copy(TraceData, CCDData, NumPixels + 1)
        CCDSeries.Points.DataBindY(CCDData)
    End Sub

    Public Sub ShowBitTest(ByVal BitTest() As Int16, ByVal Amplitude As Integer)
        Array.Copy(BitTest, BitTestData, 12)
        ' Places the markers below the peak: a peak of 600 gives 600 / 2 - 20 = 280.
        Amplitude = CInt(Amplitude / 2 - 20)

        BittestSeries.Points.Clear()
        For i As Integer = 0 To BitTestData.Length - 1
            ' Only locations from 1 to 499 are plotted, at half their value on X, so location 300
            ' lands at X 150.
            If BitTestData(i) > 0 And BitTestData(i) < 500 Then BittestSeries.Points.AddXY(BitTestData(i) / 2, Amplitude)
        Next
    End Sub

    ''' <summary>
    ''' Must run on the UI thread, because it writes to controls. It reads the MR330 fields that the
    ''' background read has just filled.
    ''' </summary>
    Private Sub DisplayCCDData()
        Dim CurCode As Integer

        ShowTrace(MR330.CCD_Raw_Data)
        ShowBitTest(MR330.Act_BitLocation, MR330.Act_Video_PeakY)
        txtPosition.Text = MR330.Act_Position.ToString
        CurCode = MR330.Act_BitCode
        txtPattern.Text = GetBitPattern(CurCode)
        txtCode.Text = CurCode.ToString
        txtCoarse.Text = MR330.Act_Coarse.ToString
        txtOffset.Text = MR330.Act_Pixel_Offset.ToString
    End Sub

    ''' <summary>
    ''' Builds ten characters with bit 0 leftmost, because each step prepends the next lower bit.
    ''' For example, 5 gives "1010000000". Code 1024 gives 1024 \ 512 = 2, so the last character is
    ''' "1".
    ''' </summary>
    Private Function GetBitPattern(ByVal Code As Integer) As String
        Dim CurBit As Integer
        Dim Pattern As String = ""

        For CurBitIndx As Integer = 9 To 0 Step -1
            CurBit = Code \ EXP2(CurBitIndx)
            If CurBit > 0 Then
                Pattern = "1" & Pattern
                Code = Code Mod EXP2(CurBitIndx)
            Else
                Pattern = "0" & Pattern
            End If
        Next
        Return Pattern
    End Function
#End Region

#Region "Async IO with PLC"

    ' DELAGATES
    Private Delegate Sub TaskDelegate()
    Public Delegate Sub UIDelegate()
    Private TaskGetCCD As New TaskDelegate(AddressOf GetCCDTrace)
    ''' <summary>
    ''' VB relaxed delegate conversion lets the parameterless ShowCCDTrace act as the AsyncCallback
    ''' and ignore its IAsyncResult.
    ''' </summary>
    Private TaskCCDReturn As AsyncCallback = AddressOf ShowCCDTrace

    ' Create and declare timer control variables
    Friend WithEvents TaskTimer As System.Timers.Timer
    Private Sub GetCCDTrace()
        MR330.R800_GetRawCCD_Data()
    End Sub

    Private Sub ShowCCDTrace()
        ' The callback runs on a thread-pool thread, so it re-enters itself through Invoke, which
        ' blocks until the UI thread has finished the display.
        If txtPosition.InvokeRequired Then
            Dim dWorker As New UIDelegate(AddressOf ShowCCDTrace)
            txtPosition.Invoke(dWorker)
        Else
            DisplayCCDData()
        End If
    End Sub

    Private Sub TaskTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TaskTimer.Elapsed
        ' Timer ticks arrive on a thread-pool thread. Each tick starts the same asynchronous read
        ' as GetMR330Reading.
        TaskGetCCD.BeginInvoke(TaskCCDReturn, Nothing)
    End Sub

#End Region

End Class
