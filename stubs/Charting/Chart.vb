' Stand-in for the chart renderer System.Windows.Forms.DataVisualization.Charting, which Mono 6.8
' ships as an empty shell (ChartAreas.Add and the rest throw NotImplementedException). A plain
' chart with only the members Zappy400's uctrlGraph uses: it keeps the series' points, the
' titles and the axis values, and draws each series as a line between the first area's axis
' limits, with the titles above. Each chart redraws when a title's text, a series' points or an
' axis limit changes.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace System.Windows.Forms.DataVisualization.Charting

    ''' <summary>
    ''' Holds the chart's areas, series, titles and annotations and paints them itself. A title's
    ''' text, an axis limit or a series' points changing raises the one shared ChartChanges event,
    ''' and every undisposed Chart then invalidates, so a change in one chart repaints all of them.
    ''' OnPaint lays titles left to right along the top and draws each series as a polyline in the
    ''' first area only.
    ''' </summary>
    Public Enum SeriesChartType : FastLine : Line : End Enum
    Public Enum AxisType : Primary : Secondary : End Enum
    Public Enum AntiAliasingStyles : None : All : End Enum
    Public Enum TextAntiAliasingQuality : Normal : High : End Enum
    Public Enum ChartDashStyle : NotSet : Solid : End Enum
    Public Enum AreaAlignmentStyles : None : Position : End Enum
    Public Enum GradientStyle : None : TopBottom : End Enum
    Public Enum IntervalAutoMode : FixedCount : VariableCount : End Enum
    Public Enum AxisEnabled : Auto : [True] : [False] : End Enum

    ''' <summary>Tells the charts that something they draw has changed.</summary>
    Friend Module ChartChanges
        Friend Event Changed()
        Friend Sub Notify()
            RaiseEvent Changed()
        End Sub
    End Module

    Public Class ChartNamedElement
        Public Property Name As String = ""
    End Class

    ''' <summary>A list whose items are found by index or by name.</summary>
    Public Class NamedCollection(Of T As ChartNamedElement)
        Inherits Collection(Of T)
        Default Public Overloads ReadOnly Property Item(ByVal Name As String) As T
            Get
                Return Me.First(Function(x) x.Name = Name)
            End Get
        End Property
    End Class

    Public Class ElementPosition
        Public Property X As Single
        Public Property Y As Single
        Public Property Width As Single
        Public Property Height As Single
    End Class

    Public Class Title
        Inherits ChartNamedElement
        Private TitleText As String
        Public Property Text As String
            Get
                Return TitleText
            End Get
            Set(ByVal value As String)
                TitleText = value
                ChartChanges.Notify()
            End Set
        End Property
        Public Property Font As Font = Control.DefaultFont
        Public Property Alignment As ContentAlignment
        Public ReadOnly Property Position As New ElementPosition
        Public Sub New(ByVal Text As String)
            Me.Text = Text
        End Sub
    End Class

    Public Class DataPoint
        Public YValues As Double() = {0}
        Public Sub SetValueY(ParamArray Values As Object())
            YValues = Values.Select(Function(v) CDbl(v)).ToArray
        End Sub
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)
        Public Sub AddY(ByVal Y As Double)
            Dim p As New DataPoint
            p.SetValueY(Y)
            Add(p)
        End Sub
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As DataPoint)
            MyBase.InsertItem(index, item)
            ChartChanges.Notify()
        End Sub
        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            ChartChanges.Notify()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            ChartChanges.Notify()
        End Sub
    End Class

    Public Class Series
        Inherits ChartNamedElement
        Public Property ChartArea As String
        Public Property ChartType As SeriesChartType
        Public Property XAxisType As AxisType
        Public Property YAxisType As AxisType
        Public Property Color As Color = Color.Blue
        Public Property BorderWidth As Integer = 1
        Public ReadOnly Property Points As New DataPointCollection
    End Class

    Public Class Grid
        Public Property Interval As Double
    End Class

    Public Class LabelStyle
        Public Property Angle As Integer
        Public Property Font As Font
        Public Property ForeColor As Color
        Public Property Interval As Double
    End Class

    Public Class CustomLabel
        Public FromPosition, ToPosition As Double
        Public Text As String
    End Class

    Public Class CustomLabelsCollection
        Inherits Collection(Of CustomLabel)
        Public Overloads Sub Add(ByVal FromPosition As Double, ByVal ToPosition As Double, ByVal Text As String)
            Add(New CustomLabel With {.FromPosition = FromPosition, .ToPosition = ToPosition, .Text = Text})
        End Sub
    End Class

    Public Class AxisScrollBar
        Public Property IsPositionedInside As Boolean
    End Class

    Public Class AxisScaleView
        ''' <summary>
        ''' The empty body leaves the view unchanged, whereas the library's ZoomReset undoes that
        ''' many zoom steps.
        ''' </summary>
        Public Sub ZoomReset(ByVal NumberOfViews As Integer)
        End Sub
    End Class

    Public Class Axis
        Public Property Title As String
        Public Property TitleAlignment As StringAlignment
        Public Property TitleFont As Font
        Private AxisMinimum As Double
        ''' <summary>
        ''' Unlike the library, where unset limits are NaN and the axis scales itself to the data,
        ''' this stub starts at a fixed 0 to 100 until a caller sets them.
        ''' </summary>
        Private AxisMaximum As Double = 100
        Public Property Minimum As Double
            Get
                Return AxisMinimum
            End Get
            Set(ByVal value As Double)
                AxisMinimum = value
                ChartChanges.Notify()
            End Set
        End Property
        Public Property Maximum As Double
            Get
                Return AxisMaximum
            End Get
            Set(ByVal value As Double)
                AxisMaximum = value
                ChartChanges.Notify()
            End Set
        End Property
        Public Property Interval As Double
        Public Property Crossing As Double
        Public Property IsLabelAutoFit As Boolean
        Public Property IntervalAutoMode As IntervalAutoMode
        Public Property Enabled As AxisEnabled
        Public ReadOnly Property MajorGrid As New Grid
        Public ReadOnly Property MajorTickMark As New Grid
        Public ReadOnly Property LabelStyle As New LabelStyle
        Public ReadOnly Property CustomLabels As New CustomLabelsCollection
        Public ReadOnly Property ScrollBar As New AxisScrollBar
        Public ReadOnly Property ScaleView As New AxisScaleView
    End Class

    Public Class Cursor
        Public Property AxisType As AxisType
        Public Property AutoScroll As Boolean
        Public Property IsUserEnabled As Boolean
        Public Property LineColor As Color
        Public Property LineDashStyle As ChartDashStyle
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement
        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
        Public ReadOnly Property AxisX2 As New Axis
        Public ReadOnly Property AxisY2 As New Axis
        Public ReadOnly Property CursorX As New Cursor
        Public ReadOnly Property Position As New ElementPosition
        Public Property AlignmentStyle As AreaAlignmentStyles
        Public Property BackColor As Color = Color.White
        Public Property BackGradientStyle As GradientStyle
    End Class

    Public Class Annotation
        Inherits ChartNamedElement
        Public Property AxisX As Axis
        Public Property AxisY As Axis
        Public Property X As Double
        Public Property Y As Double
        Public Property IsSizeAlwaysRelative As Boolean
        Public Property Text As String
        Public Property Alignment As ContentAlignment
        Public Property BackColor As Color
        Public Property Font As Font
    End Class

    Public Class TextAnnotation
        Inherits Annotation
    End Class

    Public Class PrintingManager
        ''' <summary>
        ''' A bare PrintDocument with nothing drawing the chart on its pages, unlike the library's,
        ''' which prints the chart.
        ''' </summary>
        Public ReadOnly Property PrintDocument As New Global.System.Drawing.Printing.PrintDocument
    End Class

    Public Class Chart
        Inherits Control
        Implements Global.System.ComponentModel.ISupportInitialize
        Public ReadOnly Property ChartAreas As New NamedCollection(Of ChartArea)
        Public ReadOnly Property Series As New NamedCollection(Of Series)
        Public ReadOnly Property Titles As New NamedCollection(Of Title)
        Public ReadOnly Property Annotations As New NamedCollection(Of Annotation)
        Public ReadOnly Property Printing As New PrintingManager
        Public Property AntiAliasing As AntiAliasingStyles
        Public Property TextAntiAliasingQuality As TextAntiAliasingQuality

        Public Sub New()
            DoubleBuffered = True
            AddHandler ChartChanges.Changed, AddressOf Redraw
        End Sub
        Private Sub Redraw()
            If Not IsDisposed Then Invalidate()
        End Sub
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            RemoveHandler ChartChanges.Changed, AddressOf Redraw
            MyBase.Dispose(disposing)
        End Sub
        Public Sub BeginInit() Implements Global.System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements Global.System.ComponentModel.ISupportInitialize.EndInit
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(Color.White)
            Dim x As Single = 10
            For Each t As Title In Titles
                g.DrawString(t.Text, t.Font, Brushes.Black, x, 4)
                x += g.MeasureString(t.Text, t.Font).Width + 10
            Next
            If ChartAreas.Count = 0 Then Return
            Dim a As ChartArea = ChartAreas(0)
            Dim r As New RectangleF(10, 40, Width - 20, Height - 50)
            g.FillRectangle(New SolidBrush(a.BackColor), r)
            g.DrawRectangle(Pens.Black, r.X, r.Y, r.Width, r.Height)
            Dim xs As Double = r.Width / Math.Max(1, a.AxisX.Maximum - a.AxisX.Minimum)
            Dim ys As Double = r.Height / Math.Max(1, a.AxisY.Maximum - a.AxisY.Minimum)
            For Each s As Series In Series
                ' Each point's x comes from its index, not an X value, and only YValues(0) is
                ' read; ChartType, axis types, grids, labels and annotations are never drawn,
                ' while the library renders them.
                Dim pts As PointF() = s.Points.Select(Function(p, i) New PointF(CSng(r.X + (i - a.AxisX.Minimum) * xs), CSng(r.Bottom - (p.YValues(0) - a.AxisY.Minimum) * ys))).ToArray
                If pts.Length > 1 Then g.DrawLines(New Pen(s.Color, s.BorderWidth), pts)
            Next
        End Sub
    End Class

End Namespace
