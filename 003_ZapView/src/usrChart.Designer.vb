<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class usrChart
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Me.chartCode = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.txtCode = New System.Windows.Forms.TextBox()
        Me.txtCoarse = New System.Windows.Forms.TextBox()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtPosition = New System.Windows.Forms.TextBox()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.lblOffset = New System.Windows.Forms.Label()
        Me.lblCoarse = New System.Windows.Forms.Label()
        Me.lblPattern = New System.Windows.Forms.Label()
        Me.txtPattern = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.gbInfo = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblCode = New System.Windows.Forms.Label()
        Me.lblDemoMode = New System.Windows.Forms.Label()
        CType(Me.chartCode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'chartCode
        '
        Me.chartCode.BackColor = System.Drawing.Color.Transparent
        Me.chartCode.BorderlineColor = System.Drawing.Color.Black
        Me.chartCode.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chartCode.BorderlineWidth = 0
        ChartArea1.Name = "ChartArea1"
        Me.chartCode.ChartAreas.Add(ChartArea1)
        Me.chartCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartCode.Location = New System.Drawing.Point(0, 0)
        Me.chartCode.Margin = New System.Windows.Forms.Padding(0, 0, 20, 0)
        Me.chartCode.Name = "chartCode"
        Me.chartCode.Padding = New System.Windows.Forms.Padding(0, 0, 20, 0)
        Me.chartCode.Size = New System.Drawing.Size(448, 300)
        Me.chartCode.TabIndex = 0
        Me.chartCode.Text = "Optical Signal  "
        '
        'txtCode
        '
        Me.txtCode.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCode.Font = New System.Drawing.Font("Franklin Gothic Book", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCode.Location = New System.Drawing.Point(141, 32)
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(49, 24)
        Me.txtCode.TabIndex = 1
        Me.txtCode.Text = "1234"
        Me.txtCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtCoarse
        '
        Me.txtCoarse.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtCoarse.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCoarse.Font = New System.Drawing.Font("Franklin Gothic Book", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCoarse.Location = New System.Drawing.Point(185, 32)
        Me.txtCoarse.Name = "txtCoarse"
        Me.txtCoarse.Size = New System.Drawing.Size(54, 24)
        Me.txtCoarse.TabIndex = 2
        Me.txtCoarse.Text = "1234"
        Me.txtCoarse.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtOffset
        '
        Me.txtOffset.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtOffset.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOffset.Font = New System.Drawing.Font("Franklin Gothic Book", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOffset.Location = New System.Drawing.Point(237, 32)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.Size = New System.Drawing.Size(49, 24)
        Me.txtOffset.TabIndex = 3
        Me.txtOffset.Text = "1234"
        Me.txtOffset.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPosition
        '
        Me.txtPosition.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtPosition.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPosition.Font = New System.Drawing.Font("Franklin Gothic Book", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPosition.Location = New System.Drawing.Point(285, 32)
        Me.txtPosition.Name = "txtPosition"
        Me.txtPosition.Size = New System.Drawing.Size(68, 24)
        Me.txtPosition.TabIndex = 4
        Me.txtPosition.Text = "1234"
        Me.txtPosition.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPosition
        '
        Me.lblPosition.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblPosition.Font = New System.Drawing.Font("Franklin Gothic Book", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPosition.ForeColor = System.Drawing.Color.Black
        Me.lblPosition.Location = New System.Drawing.Point(297, 13)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(56, 16)
        Me.lblPosition.TabIndex = 6
        Me.lblPosition.Text = "Position"
        Me.lblPosition.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblOffset
        '
        Me.lblOffset.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblOffset.Font = New System.Drawing.Font("Franklin Gothic Book", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOffset.ForeColor = System.Drawing.Color.Black
        Me.lblOffset.Location = New System.Drawing.Point(239, 13)
        Me.lblOffset.Name = "lblOffset"
        Me.lblOffset.Size = New System.Drawing.Size(44, 16)
        Me.lblOffset.TabIndex = 7
        Me.lblOffset.Text = "Offset"
        Me.lblOffset.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblCoarse
        '
        Me.lblCoarse.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblCoarse.Font = New System.Drawing.Font("Franklin Gothic Book", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoarse.ForeColor = System.Drawing.Color.Black
        Me.lblCoarse.Location = New System.Drawing.Point(185, 13)
        Me.lblCoarse.Name = "lblCoarse"
        Me.lblCoarse.Size = New System.Drawing.Size(54, 16)
        Me.lblCoarse.TabIndex = 8
        Me.lblCoarse.Text = "Coarse"
        Me.lblCoarse.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblPattern
        '
        Me.lblPattern.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblPattern.Font = New System.Drawing.Font("Franklin Gothic Book", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPattern.ForeColor = System.Drawing.Color.Black
        Me.lblPattern.Location = New System.Drawing.Point(45, 13)
        Me.lblPattern.Name = "lblPattern"
        Me.lblPattern.Size = New System.Drawing.Size(68, 16)
        Me.lblPattern.TabIndex = 10
        Me.lblPattern.Text = "Binary"
        Me.lblPattern.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtPattern
        '
        Me.txtPattern.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtPattern.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPattern.Font = New System.Drawing.Font("Franklin Gothic Book", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPattern.Location = New System.Drawing.Point(19, 32)
        Me.txtPattern.Name = "txtPattern"
        Me.txtPattern.Size = New System.Drawing.Size(123, 24)
        Me.txtPattern.TabIndex = 9
        Me.txtPattern.Text = "1234"
        Me.txtPattern.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'gbInfo
        '
        Me.gbInfo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.gbInfo.BackColor = System.Drawing.Color.WhiteSmoke
        Me.gbInfo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.gbInfo.Controls.Add(Me.Label1)
        Me.gbInfo.Controls.Add(Me.lblPattern)
        Me.gbInfo.Controls.Add(Me.txtCode)
        Me.gbInfo.Controls.Add(Me.txtPattern)
        Me.gbInfo.Controls.Add(Me.lblPosition)
        Me.gbInfo.Controls.Add(Me.lblOffset)
        Me.gbInfo.Controls.Add(Me.txtPosition)
        Me.gbInfo.Controls.Add(Me.txtOffset)
        Me.gbInfo.Controls.Add(Me.lblCoarse)
        Me.gbInfo.Controls.Add(Me.txtCoarse)
        Me.gbInfo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbInfo.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.gbInfo.Location = New System.Drawing.Point(55, 24)
        Me.gbInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.gbInfo.Name = "gbInfo"
        Me.gbInfo.Padding = New System.Windows.Forms.Padding(0)
        Me.gbInfo.Size = New System.Drawing.Size(368, 62)
        Me.gbInfo.TabIndex = 11
        Me.gbInfo.TabStop = False
        Me.gbInfo.UseCompatibleTextRendering = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Label1.Font = New System.Drawing.Font("Franklin Gothic Book", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(138, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 16)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Code"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblCode
        '
        Me.lblCode.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblCode.Font = New System.Drawing.Font("Franklin Gothic Book", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCode.ForeColor = System.Drawing.Color.Black
        Me.lblCode.Location = New System.Drawing.Point(187, 148)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(51, 16)
        Me.lblCode.TabIndex = 5
        Me.lblCode.Text = "Code"
        Me.lblCode.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblDemoMode
        '
        Me.lblDemoMode.AutoSize = True
        Me.lblDemoMode.BackColor = System.Drawing.Color.Yellow
        Me.lblDemoMode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDemoMode.ForeColor = System.Drawing.Color.Red
        Me.lblDemoMode.Location = New System.Drawing.Point(117, 1)
        Me.lblDemoMode.Name = "lblDemoMode"
        Me.lblDemoMode.Size = New System.Drawing.Size(218, 14)
        Me.lblDemoMode.TabIndex = 12
        Me.lblDemoMode.Text = "SPECIAL MODE - READOUT NOT SCALED"
        '
        'usrChart
        '
        Me.Controls.Add(Me.lblDemoMode)
        Me.Controls.Add(Me.gbInfo)
        Me.Controls.Add(Me.chartCode)
        Me.Controls.Add(Me.lblCode)
        Me.Name = "usrChart"
        Me.Size = New System.Drawing.Size(448, 300)
        CType(Me.chartCode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbInfo.ResumeLayout(False)
        Me.gbInfo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chartCode As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents txtCode As System.Windows.Forms.TextBox
    Friend WithEvents txtCoarse As System.Windows.Forms.TextBox
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtPosition As System.Windows.Forms.TextBox
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents lblOffset As System.Windows.Forms.Label
    Friend WithEvents lblCoarse As System.Windows.Forms.Label
    Friend WithEvents lblPattern As System.Windows.Forms.Label
    Friend WithEvents txtPattern As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents gbInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblDemoMode As System.Windows.Forms.Label

End Class
