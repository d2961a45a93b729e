' Stand-in for System.Windows.Forms.DataVisualization.Charting (the .NET chart control).
' Mono's version throws NotImplementedException as soon as a chart area is added, so this small
' chart control takes its place with the members the program calls: a Chart with chart areas
' and series of X/Y points, drawn as points or lines against the axes of their area, with
' HitTest finding the point under the mouse and each point's ToolTip shown on hover.

Imports System.Collections.ObjectModel

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum SeriesChartType
        Point = 0
        Line = 3
    End Enum

    Public Enum MarkerStyle
        None = 0
        Circle = 2
    End Enum

    Public Enum ChartElementType
        [Nothing] = 0
        DataPoint = 16
    End Enum

    Public Class Chart
        Inherits Control

        ' The size of a marker in pixels.
        Friend Const MarkerSize As Integer = 5

        Private ReadOnly tip As New ToolTip()
        Private tipPoint As DataPoint

        Public ReadOnly Property Series As SeriesCollection
        Public ReadOnly Property ChartAreas As ChartAreaCollection

        Public Sub New()
            Series = New SeriesCollection(Me)
            ChartAreas = New ChartAreaCollection(Me)
            BackColor = Color.White
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        ''' <summary>The point under (x, y) in client pixels, nearest first, or ChartElementType.Nothing.</summary>
        Public Function HitTest(x As Integer, y As Integer) As HitTestResult
            Dim result As New HitTestResult()
            Dim best As Double = Double.MaxValue
            For Each s As Series In Series
                Dim area As ChartArea = AreaOf(s)
                If area Is Nothing Then Continue For
                Dim radius As Double = MarkerSize / 2 + 3
                For i As Integer = 0 To s.Points.Count - 1
                    Dim p As PointF = area.ToPixel(s.Points(i))
                    Dim d As Double = Math.Sqrt((p.X - x) ^ 2 + (p.Y - y) ^ 2)
                    If d <= radius AndAlso d < best Then
                        best = d
                        result.ChartElementType = ChartElementType.DataPoint
                        result.Series = s
                        result.PointIndex = i
                    End If
                Next
            Next
            Return result
        End Function

        ' The area a series is drawn in: the one it names, else the first.
        Private Function AreaOf(s As Series) As ChartArea
            For Each a As ChartArea In ChartAreas
                If a.Name = s.ChartArea Then Return a
            Next
            If ChartAreas.Count > 0 Then Return ChartAreas(0)
            Return Nothing
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            If ChartAreas.Count = 0 Then Return
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            ' Chart areas are stacked from top to bottom.
            Dim h As Integer = ClientSize.Height \ ChartAreas.Count
            For a As Integer = 0 To ChartAreas.Count - 1
                Dim area As ChartArea = ChartAreas(a)
                Dim members As New List(Of Series)
                For Each s As Series In Series
                    If AreaOf(s) Is area Then members.Add(s)
                Next
                area.Layout(New Rectangle(0, a * h, ClientSize.Width, h), members)
                area.DrawAxes(g, Font, ForeColor)
                For Each s As Series In members
                    Dim pts(s.Points.Count - 1) As PointF
                    For i As Integer = 0 To s.Points.Count - 1
                        pts(i) = area.ToPixel(s.Points(i))
                    Next
                    If s.ChartType = SeriesChartType.Line AndAlso pts.Length > 1 Then
                        Using pen As New Pen(s.Color)
                            g.DrawLines(pen, pts)
                        End Using
                    End If
                    If s.MarkerStyle = MarkerStyle.None Then Continue For
                    Dim m As Single = MarkerSize
                    For i As Integer = 0 To pts.Length - 1
                        Dim c As Color = s.Points(i).Color
                        If c.IsEmpty Then c = s.Color
                        Using b As New SolidBrush(c)
                            g.FillEllipse(b, pts(i).X - m / 2, pts(i).Y - m / 2, m, m)
                        End Using
                    Next
                Next
            Next
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim result As HitTestResult = HitTest(e.X, e.Y)
            Dim p As DataPoint = Nothing
            If result.ChartElementType = ChartElementType.DataPoint Then p = result.Series.Points(result.PointIndex)
            If p Is tipPoint Then Return
            tipPoint = p
            If p Is Nothing OrElse String.IsNullOrEmpty(p.ToolTip) Then
                tip.Hide(Me)
            Else
                tip.Show(p.ToolTip, Me, e.X + 12, e.Y + 12)
            End If
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class HitTestResult
        Public Property ChartElementType As ChartElementType = ChartElementType.Nothing
        Public Property PointIndex As Integer = -1
        Public Property Series As Series
    End Class

    Public Class Axis
        Public Property Minimum As Double = Double.NaN
    End Class

    Public Class ChartArea
        Public Property Name As String = ""
        ''' <summary>
        ''' Only AxisX exists here, and only its Minimum changes the drawing. The public ChartArea
        ''' also has AxisY, AxisX2 and AxisY2, each with many more settings.
        ''' </summary>
        Public ReadOnly Property AxisX As New Axis()

        ' Where the plot sits in the chart, and the axis ranges it shows, from the last Layout.
        Private plot As Rectangle
        Private xMin, xMax, yMin, yMax, yStep As Double

        ' Fits the axes to the points of the series, unless AxisX.Minimum is set. The Y axis
        ' starts at 0 and ends at a round number above the largest value.
        Friend Sub Layout(bounds As Rectangle, members As List(Of Series))
            Dim lowX As Double = Double.MaxValue, highX As Double = Double.MinValue
            Dim lowY As Double = 0, highY As Double = Double.MinValue
            For Each s As Series In members
                For Each p As DataPoint In s.Points
                    lowX = Math.Min(lowX, p.XValue)
                    highX = Math.Max(highX, p.XValue)
                    lowY = Math.Min(lowY, p.YValues(0))
                    highY = Math.Max(highY, p.YValues(0))
                Next
            Next
            If highX < lowX Then lowX = 0 : highX = 1
            If highY <= lowY Then highY = lowY + 1
            xMin = If(Double.IsNaN(AxisX.Minimum), Math.Floor(lowX) - 1, AxisX.Minimum)
            xMax = Math.Ceiling(highX) + 1
            If xMax <= xMin Then xMax = xMin + 1
            yStep = NiceStep(highY - lowY)
            yMin = Math.Floor(lowY / yStep) * yStep
            yMax = Math.Ceiling(highY / yStep) * yStep
            plot = Rectangle.FromLTRB(bounds.Left + 40, bounds.Top + 8, bounds.Right - 10, bounds.Bottom - 22)
        End Sub

        ' A step of 1, 2 or 5 times a power of ten that splits the span into about five parts.
        Private Shared Function NiceStep(span As Double) As Double
            Dim raw As Double = span / 5
            Dim p As Double = Math.Pow(10, Math.Floor(Math.Log10(raw)))
            For Each f As Double In New Double() {1, 2, 5}
                If f * p >= raw Then Return f * p
            Next
            Return 10 * p
        End Function

        Friend Function ToPixel(p As DataPoint) As PointF
            Return New PointF(CSng(plot.Left + (p.XValue - xMin) / (xMax - xMin) * plot.Width),
                              CSng(plot.Bottom - (p.YValues(0) - yMin) / (yMax - yMin) * plot.Height))
        End Function

        Friend Sub DrawAxes(g As Graphics, font As Font, foreColor As Color)
            If plot.Width <= 0 OrElse plot.Height <= 0 Then Return
            Using grid As New Pen(Color.Gainsboro), text As New SolidBrush(foreColor)
                Dim y As Double = yMin
                While y <= yMax + yStep / 1000
                    Dim py As Single = CSng(plot.Bottom - (y - yMin) / (yMax - yMin) * plot.Height)
                    g.DrawLine(grid, plot.Left, py, plot.Right, py)
                    Dim label As String = y.ToString("G6")
                    g.DrawString(label, font, text, plot.Left - 4 - g.MeasureString(label, font).Width, py - font.Height / 2.0F)
                    y += yStep
                End While
                Dim xStep As Double = Math.Max(1, NiceStep(xMax - xMin))
                Dim x As Double = Math.Ceiling(xMin / xStep) * xStep
                While x <= xMax
                    Dim px As Single = CSng(plot.Left + (x - xMin) / (xMax - xMin) * plot.Width)
                    g.DrawLine(Pens.Black, px, plot.Bottom, px, plot.Bottom + 3)
                    Dim label As String = x.ToString("G6")
                    g.DrawString(label, font, text, px - g.MeasureString(label, font).Width / 2, plot.Bottom + 4)
                    x += xStep
                End While
            End Using
            g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom)
            g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom)
        End Sub
    End Class

    Public Class Series
        ''' <summary>
        ''' A series whose Color is never set keeps Color.Empty here. Color.Empty has zero alpha, so
        ''' that series' lines and markers are drawn invisible. The public chart instead gives such
        ''' a series a colour from its palette.
        ''' </summary>
        Private _color As Color = Color.Empty
        Friend Owner As Chart

        Public Property Name As String = ""
        Public Property ChartArea As String = ""
        ''' <summary>
        ''' A new series here is a Line. In the public class a new series starts as
        ''' SeriesChartType.Column.
        ''' </summary>
        Public Property ChartType As SeriesChartType = SeriesChartType.Line
        Public Property MarkerStyle As MarkerStyle = MarkerStyle.None
        Public Property Tag As Object
        Public ReadOnly Property Points As DataPointCollection

        Public Sub New()
            Points = New DataPointCollection(Me)
        End Sub

        Public Property Color As Color
            Get
                Return _color
            End Get
            Set(value As Color)
                _color = value
                Changed()
            End Set
        End Property

        Friend Sub Changed()
            If Owner IsNot Nothing Then Owner.Invalidate()
        End Sub
    End Class

    Public Class DataPoint
        Private _color As Color = Color.Empty
        Friend Owner As Series

        Public Property XValue As Double
        Public ReadOnly Property YValues As Double()
        Public Property ToolTip As String = ""

        ''' <summary>
        ''' This constructor is Friend, so outside code can make points only through AddXY. The
        ''' public DataPoint has public constructors.
        ''' </summary>
        Friend Sub New(xValue As Double, yValue As Double)
            Me.XValue = xValue
            YValues = New Double() {yValue}
        End Sub

        ''' <summary>The point's own colour; Color.Empty draws it in its series' colour.</summary>
        Public Property Color As Color
            Get
                Return _color
            End Get
            Set(value As Color)
                _color = value
                If Owner IsNot Nothing Then Owner.Changed()
            End Set
        End Property
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)
        Private ReadOnly owner As Series

        Friend Sub New(owner As Series)
            Me.owner = owner
        End Sub

        ''' <summary>Adds the point (x, y) and returns its index.</summary>
        Public Function AddXY(xValue As Object, yValue As Object) As Integer
            ' This takes exactly one Y value and converts both values through CDbl. A DateTime X,
            ' which the public AddXY stores as an OLE Automation date, throws InvalidCastException
            ' here.
            Add(New DataPoint(CDbl(xValue), CDbl(yValue)))
            Return Count - 1
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As DataPoint)
            item.Owner = owner
            MyBase.InsertItem(index, item)
            owner.Changed()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            owner.Changed()
        End Sub
    End Class

    Public Class SeriesCollection
        Inherits Collection(Of Series)
        Private ReadOnly owner As Chart

        Friend Sub New(owner As Chart)
            Me.owner = owner
        End Sub

        ''' <summary>
        ''' There is no name check here: the public collection throws ArgumentException when a
        ''' second series with a name already present is added, while this one keeps both.
        ''' </summary>
        Protected Overrides Sub InsertItem(index As Integer, item As Series)
            item.Owner = owner
            MyBase.InsertItem(index, item)
            owner.Invalidate()
        End Sub
    End Class

    Public Class ChartAreaCollection
        Inherits Collection(Of ChartArea)
        Private ReadOnly owner As Chart

        Friend Sub New(owner As Chart)
            Me.owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As ChartArea)
            MyBase.InsertItem(index, item)
            owner.Invalidate()
        End Sub
    End Class

End Namespace
