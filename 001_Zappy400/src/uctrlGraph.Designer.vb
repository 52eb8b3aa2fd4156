<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uctrlGraph
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Chart1 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents btnStartLog As Button
    Friend WithEvents cbInterval As ComboBox
    Friend WithEvents gbGraphSettings As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents lblVerticalScale As Label
    Friend WithEvents lblSample As Label
    Friend WithEvents cbXScale As ComboBox
    Friend WithEvents cbYScale As ComboBox
    Friend WithEvents txtEncoderCount As TextBox
    Friend WithEvents btnReset As Button
    Friend WithEvents lblEncoderSet As Label
    Friend WithEvents lblSet As Label
    Friend WithEvents btnClear As Button

    Friend WithEvents lblUnitID As Label
    Friend WithEvents raSpeed As RadioButton
    Friend WithEvents raPosition As RadioButton
    Friend WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents TimerGraph As Timer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.TimerGraph = New System.Windows.Forms.Timer(Me.components)
        Me.Chart1 = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.btnStartLog = New System.Windows.Forms.Button()
        Me.cbInterval = New System.Windows.Forms.ComboBox()
        Me.gbGraphSettings = New System.Windows.Forms.GroupBox()
        Me.raSpeed = New System.Windows.Forms.RadioButton()
        Me.raPosition = New System.Windows.Forms.RadioButton()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblVerticalScale = New System.Windows.Forms.Label()
        Me.lblSample = New System.Windows.Forms.Label()
        Me.cbXScale = New System.Windows.Forms.ComboBox()
        Me.cbYScale = New System.Windows.Forms.ComboBox()
        Me.txtEncoderCount = New System.Windows.Forms.TextBox()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.lblEncoderSet = New System.Windows.Forms.Label()
        Me.lblSet = New System.Windows.Forms.Label()
        Me.lblUnitID = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbGraphSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'TimerGraph
        '
        '
        'Chart1
        '
        ChartArea1.Name = "ChartArea1"
        Me.Chart1.ChartAreas.Add(ChartArea1)
        Me.Chart1.Location = New System.Drawing.Point(29, 43)
        Me.Chart1.Name = "Chart1"
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
        Series1.Name = "Series1"
        Me.Chart1.Series.Add(Series1)
        Me.Chart1.Size = New System.Drawing.Size(807, 405)
        Me.Chart1.TabIndex = 0
        Me.Chart1.Text = ".."
        '
        'btnStartLog
        '
        Me.btnStartLog.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStartLog.Location = New System.Drawing.Point(29, 476)
        Me.btnStartLog.Name = "btnStartLog"
        Me.btnStartLog.Size = New System.Drawing.Size(119, 35)
        Me.btnStartLog.TabIndex = 1
        Me.btnStartLog.Text = "START"
        Me.btnStartLog.UseVisualStyleBackColor = True
        '
        'cbInterval
        '
        Me.cbInterval.Font = New System.Drawing.Font("Arial", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbInterval.FormattingEnabled = True
        Me.cbInterval.Items.AddRange(New Object() {"0.25", "0.50", "1.00", "2.00", "5.00", "10.0"})
        Me.cbInterval.Location = New System.Drawing.Point(298, 27)
        Me.cbInterval.Name = "cbInterval"
        Me.cbInterval.Size = New System.Drawing.Size(78, 27)
        Me.cbInterval.TabIndex = 2
        Me.cbInterval.Text = "1.00"
        '
        'gbGraphSettings
        '
        Me.gbGraphSettings.Controls.Add(Me.raSpeed)
        Me.gbGraphSettings.Controls.Add(Me.raPosition)
        Me.gbGraphSettings.Controls.Add(Me.btnClear)
        Me.gbGraphSettings.Controls.Add(Me.Label2)
        Me.gbGraphSettings.Controls.Add(Me.lblVerticalScale)
        Me.gbGraphSettings.Controls.Add(Me.lblSample)
        Me.gbGraphSettings.Controls.Add(Me.cbXScale)
        Me.gbGraphSettings.Controls.Add(Me.cbYScale)
        Me.gbGraphSettings.Controls.Add(Me.cbInterval)
        Me.gbGraphSettings.Location = New System.Drawing.Point(196, 472)
        Me.gbGraphSettings.Name = "gbGraphSettings"
        Me.gbGraphSettings.Size = New System.Drawing.Size(640, 96)
        Me.gbGraphSettings.TabIndex = 3
        Me.gbGraphSettings.TabStop = False
        Me.gbGraphSettings.Text = "Graph Settings"
        '
        'raSpeed
        '
        Me.raSpeed.AutoSize = True
        Me.raSpeed.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.raSpeed.Location = New System.Drawing.Point(7, 62)
        Me.raSpeed.Name = "raSpeed"
        Me.raSpeed.Size = New System.Drawing.Size(110, 26)
        Me.raSpeed.TabIndex = 10
        Me.raSpeed.Text = "Speed [rpm]"
        Me.raSpeed.UseVisualStyleBackColor = True
        '
        'raPosition
        '
        Me.raPosition.AutoSize = True
        Me.raPosition.Checked = True
        Me.raPosition.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.raPosition.Location = New System.Drawing.Point(7, 32)
        Me.raPosition.Name = "raPosition"
        Me.raPosition.Size = New System.Drawing.Size(126, 26)
        Me.raPosition.TabIndex = 9
        Me.raPosition.TabStop = True
        Me.raPosition.Text = "Position [count]"
        Me.raPosition.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClear.Location = New System.Drawing.Point(172, 62)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(204, 26)
        Me.btnClear.TabIndex = 8
        Me.btnClear.Text = "clear graph"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(386, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(129, 23)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "X-Scale  [sec]"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblVerticalScale
        '
        Me.lblVerticalScale.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVerticalScale.Location = New System.Drawing.Point(386, 23)
        Me.lblVerticalScale.Name = "lblVerticalScale"
        Me.lblVerticalScale.Size = New System.Drawing.Size(129, 23)
        Me.lblVerticalScale.TabIndex = 6
        Me.lblVerticalScale.Text = "Y-Scale"
        Me.lblVerticalScale.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSample
        '
        Me.lblSample.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSample.Location = New System.Drawing.Point(151, 29)
        Me.lblSample.Name = "lblSample"
        Me.lblSample.Size = New System.Drawing.Size(141, 23)
        Me.lblSample.TabIndex = 5
        Me.lblSample.Text = "Sample Interval [s]"
        Me.lblSample.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbXScale
        '
        Me.cbXScale.Font = New System.Drawing.Font("Arial", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbXScale.FormattingEnabled = True
        Me.cbXScale.Items.AddRange(New Object() {"    60", "  300", "  600", "1200", "3600"})
        Me.cbXScale.Location = New System.Drawing.Point(521, 54)
        Me.cbXScale.Name = "cbXScale"
        Me.cbXScale.Size = New System.Drawing.Size(82, 27)
        Me.cbXScale.TabIndex = 4
        Me.cbXScale.Text = "600"
        '
        'cbYScale
        '
        Me.cbYScale.Font = New System.Drawing.Font("Arial", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbYScale.FormattingEnabled = True
        Me.cbYScale.Items.AddRange(New Object() {"    500", "  1000", "  1500", "  5000", "10000"})
        Me.cbYScale.Location = New System.Drawing.Point(521, 21)
        Me.cbYScale.Name = "cbYScale"
        Me.cbYScale.Size = New System.Drawing.Size(82, 27)
        Me.cbYScale.TabIndex = 3
        Me.cbYScale.Text = "1000"
        '
        'txtEncoderCount
        '
        Me.txtEncoderCount.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEncoderCount.Location = New System.Drawing.Point(29, 541)
        Me.txtEncoderCount.Name = "txtEncoderCount"
        Me.txtEncoderCount.Size = New System.Drawing.Size(71, 27)
        Me.txtEncoderCount.TabIndex = 4
        Me.txtEncoderCount.Text = "0"
        Me.txtEncoderCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnReset
        '
        Me.btnReset.BackColor = System.Drawing.Color.SteelBlue
        Me.btnReset.FlatAppearance.BorderSize = 5
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReset.Font = New System.Drawing.Font("Arial Narrow", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReset.Location = New System.Drawing.Point(119, 543)
        Me.btnReset.Margin = New System.Windows.Forms.Padding(0)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(28, 24)
        Me.btnReset.TabIndex = 5
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'lblEncoderSet
        '
        Me.lblEncoderSet.AutoSize = True
        Me.lblEncoderSet.Font = New System.Drawing.Font("Arial", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEncoderSet.Location = New System.Drawing.Point(28, 521)
        Me.lblEncoderSet.Name = "lblEncoderSet"
        Me.lblEncoderSet.Size = New System.Drawing.Size(67, 19)
        Me.lblEncoderSet.TabIndex = 6
        Me.lblEncoderSet.Text = "Counter"
        '
        'lblSet
        '
        Me.lblSet.AutoSize = True
        Me.lblSet.Font = New System.Drawing.Font("Arial", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSet.Location = New System.Drawing.Point(117, 521)
        Me.lblSet.Name = "lblSet"
        Me.lblSet.Size = New System.Drawing.Size(33, 19)
        Me.lblSet.TabIndex = 7
        Me.lblSet.Text = "Set"
        '
        'lblUnitID
        '
        Me.lblUnitID.AutoSize = True
        Me.lblUnitID.Font = New System.Drawing.Font("Arial", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnitID.Location = New System.Drawing.Point(27, 0)
        Me.lblUnitID.Name = "lblUnitID"
        Me.lblUnitID.Size = New System.Drawing.Size(26, 27)
        Me.lblUnitID.TabIndex = 8
        Me.lblUnitID.Text = ".."
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.BackColor = System.Drawing.Color.White
        Me.LinkLabel1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(632, 47)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(191, 17)
        Me.LinkLabel1.TabIndex = 12
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "copy graph data to clipboard"
        '
        'uctrlGraph
        '
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.lblUnitID)
        Me.Controls.Add(Me.lblSet)
        Me.Controls.Add(Me.lblEncoderSet)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.txtEncoderCount)
        Me.Controls.Add(Me.gbGraphSettings)
        Me.Controls.Add(Me.btnStartLog)
        Me.Controls.Add(Me.Chart1)
        Me.Name = "uctrlGraph"
        Me.Size = New System.Drawing.Size(1011, 605)
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbGraphSettings.ResumeLayout(False)
        Me.gbGraphSettings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
