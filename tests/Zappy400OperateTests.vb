Imports System.Reflection
Imports System.Windows.Forms.DataVisualization.Charting
Imports Xunit
Imports Zappy400

''' <summary>Zappy400's Operate screen (uctrlGraph): the live count logged into the chart.</summary>
Public Class Zappy400OperateTests

    <Fact>
    Public Sub OperateLogsTheCountAndResetsIt()
        Using unit As New StandIn("MR320.txt", "tcp")
            Dim f As frmZappy400 = Zappy400Tests.StartConnected()
            ClickToolbar(f.tbrMain, "Operate")
            ' The graph is the form's first direct uctrlGraph child. Clicking Operate is expected
            ' to show it.
            Dim g As uctrlGraph = f.Controls.OfType(Of uctrlGraph).First
            Assert.Equal("Modbus Device Address: 234", g.lblUnitID.Text)
            Assert.Equal("12345", g.Chart1.Titles("Count").Text)

            g.cbInterval.SelectedIndex = 0                         ' 0.25 s: 600 s hold 2400 points
            Assert.Equal(2400.0, g.Chart1.ChartAreas(0).AxisX.Maximum)
            ' Index 3 of the Y-scale list is expected to give an axis maximum of 5000.
            g.cbYScale.SelectedIndex = 3
            Assert.Equal(5000.0, g.Chart1.ChartAreas(0).AxisY.Maximum)

            g.btnStartLog.PerformClick()
            Assert.Equal("STOP", g.btnStartLog.Text)
            Assert.False(g.gbGraphSettings.Enabled)
            Dim points As DataPointCollection = g.Chart1.Series(0).Points
            ' Here Pump is used only to let time pass, and its result is ignored.
            Dim started As DateTime = Now
            Pump(Function() Now > started.AddSeconds(1.7))               ' the first sample is due at 2 s
            Assert.Equal(1, points.Count)                              ' the readout between samples logs nothing
            ' Pump's result is asserted, so at least three points must arrive before it gives up.
            Assert.True(Pump(Function() points.Count >= 3))
            Assert.Equal(12345.0, points(points.Count - 1).YValues(0))
            g.btnStartLog.PerformClick()
            Assert.Equal("START", g.btnStartLog.Text)
            Assert.True(g.TimerGraph.Enabled)                          ' the readout goes on while visible

            ' LinkLabel has no public way to raise a click, so its protected OnLinkClicked is
            ' invoked through reflection with the control's first link.
            GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g.LinkLabel1, {New LinkLabelLinkClickedEventArgs(g.LinkLabel1.Links(0))})
            Assert.StartsWith("Position Measurement Data", Clipboard.GetText)
            ' The copied data is tab-separated, with the time written to two decimals before the
            ' count.
            Assert.Contains("0.50" & vbTab & "12345", Clipboard.GetText)

            g.btnClear.PerformClick()
            ' Clear leaves one point, not an empty series.
            Assert.Equal(1, points.Count)
            ' A full window drops one label step: 240 samples of 0.25 s.
            While points.Count < 2399
                points.AddY(0)
            End While
            g.btnStartLog.PerformClick()
            Assert.True(Pump(Function() points.Count < 2399))
            ' Filling to 2399 and then logging one sample reaches the 2400-point window, and
            ' dropping 240 samples leaves 2400 − 240 = 2160.
            Assert.Equal(2160, points.Count)
            g.btnStartLog.PerformClick()
            g.raSpeed.Checked = True
            Assert.Equal("Speed", g.Chart1.Titles("MainTitle").Text)

            g.txtEncoderCount.Text = ""
            g.btnReset.PerformClick()                                  ' an empty box sets 0
            Assert.Equal("0", g.Chart1.Titles("Count").Text)
            g.txtEncoderCount.Text = "500"
            g.btnReset.PerformClick()
            ' Reset with "500" must write 500 to register 2 and show it in the Count title.
            Assert.True(unit.Saw("reg 2 = 500"))
            Assert.Equal("500", g.Chart1.Titles("Count").Text)
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub OperateShowsWithNoUnitSet()
        Using host As New Form
            ' The control is created hidden so that making it visible after the host is shown is
            ' the change under test.
            Dim g As New uctrlGraph With {.Visible = False}
            host.Controls.Add(g)
            host.Show()
            g.Visible = True
            Assert.False(g.TimerGraph.Enabled)                         ' no unit to read
        End Using
    End Sub
End Class
