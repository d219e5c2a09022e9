' Stand-in for System.Windows.Forms.DataVisualization.Charting, whose Mono build throws
' NotImplementedException: the members the main window uses, drawn with System.Drawing.
' It paints titles, axes with labels, grids, line and point series; converts pixels back to
' values; zooms by a dragged range; and prints the chart through a PrintDocument.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Namespace Global.System.Windows.Forms.DataVisualization.Charting

    Public Enum ChartColorPalette
        Bright
    End Enum

    Public Enum IntervalAutoMode
        FixedCount
    End Enum

    Public Enum ChartDashStyle
        Dash
        Solid
    End Enum

    Public Enum SeriesChartType
        Point = 0
        Line = 3
    End Enum

    Public Enum MarkerStyle
        None
        Triangle
    End Enum

    Public Class Grid
        Public Property Enabled As Boolean = True
        Public Property LineDashStyle As ChartDashStyle = ChartDashStyle.Solid
    End Class

    Public Class TickMark
        Public Property Enabled As Boolean = False
    End Class

    Public Class LabelStyle
        Public Property Format As String = ""
    End Class

    Public Class Cursor
        Public Property IsUserSelectionEnabled As Boolean
    End Class

    Public Class AxisScaleView
        Friend Owner As Axis
        Friend ReadOnly Zooms As New Stack(Of Double())
        Friend View As Double() = Nothing

        ''' <summary>Steps back one zoom; at the full view it does nothing.</summary>
        Public Sub ZoomReset()
            If Zooms.Count > 0 Then View = Zooms.Pop()
            Owner.Area.Chart?.Invalidate()
        End Sub

        Friend Sub Zoom(ByVal First As Double, ByVal Last As Double)
            Zooms.Push(View)
            View = New Double() {Math.Min(First, Last), Math.Max(First, Last)}
        End Sub
    End Class

    Public Class Axis
        Friend Area As ChartArea
        Friend ReadOnly Vertical As Boolean
        Private mMinimum As Double = Double.NaN
        Private mMaximum As Double = Double.NaN
        ''' <summary>
        ''' Only AxisY2 reads this, to repeat the Y labels on the right, so the X and Y axes are
        ''' drawn even when disabled; the library's Enabled is an AxisEnabled value, not a Boolean.
        ''' </summary>
        Public Property Enabled As Boolean = True
        Public Property IsReversed As Boolean
        ''' <summary>
        ''' Stored but never read: the stub always spaces grid lines by NiceInterval, whereas the
        ''' library's VariableCount mode changes the count with the chart's size.
        ''' </summary>
        Public Property IntervalAutoMode As IntervalAutoMode = IntervalAutoMode.FixedCount
        Public ReadOnly Property LabelStyle As New LabelStyle
        Public ReadOnly Property MajorGrid As New Grid
        Public ReadOnly Property MinorTickMark As New TickMark
        Public ReadOnly Property ScaleView As New AxisScaleView

        Friend Sub New(ByVal Vertical As Boolean)
            Me.Vertical = Vertical
            ScaleView.Owner = Me
        End Sub

        ''' <summary>The set minimum, else the one worked out from the data.</summary>
        Public Property Minimum As Double
            Get
                Return If(Double.IsNaN(mMinimum), AutoRange()(0), mMinimum)
            End Get
            Set(ByVal value As Double)
                mMinimum = value
                Area.Chart?.Invalidate()
            End Set
        End Property

        Public Property Maximum As Double
            Get
                Return If(Double.IsNaN(mMaximum), AutoRange()(1), mMaximum)
            End Get
            Set(ByVal value As Double)
                mMaximum = value
                Area.Chart?.Invalidate()
            End Set
        End Property

        ''' <summary>The data range widened to whole grid intervals.</summary>
        Private Function AutoRange() As Double()
            Dim low = Double.PositiveInfinity, high = Double.NegativeInfinity
            For Each s As Series In Area.Chart.Series
                For Each p As DataPoint In s.Points
                    Dim v = If(Vertical, p.YValues(0), p.XValue)
                    low = Math.Min(low, v)
                    high = Math.Max(high, v)
                Next
            Next
            If Not Double.IsNaN(mMinimum) Then low = mMinimum
            If Not Double.IsNaN(mMaximum) Then high = mMaximum
            If Double.IsInfinity(low) Then low = 0
            If Double.IsInfinity(high) OrElse high <= low Then high = low + 10
            Dim interval = NiceInterval(high - low)
            Return New Double() {If(Double.IsNaN(mMinimum), Math.Floor(low / interval) * interval, low),
                                 If(Double.IsNaN(mMaximum), Math.Ceiling(high / interval) * interval, high)}
        End Function

        Friend Shared Function NiceInterval(ByVal Span As Double) As Double
            Dim raw = Span / 6
            Dim power = Math.Pow(10, Math.Floor(Math.Log10(raw)))
            For Each f As Double In New Double() {1, 2, 2.5, 5, 10}
                If raw <= f * power Then Return f * power
            Next
            Return 10 * power
        End Function

        ''' <summary>The range shown: the zoomed range, else minimum to maximum.</summary>
        Friend Function ViewRange() As Double()
            If ScaleView.View IsNot Nothing Then Return ScaleView.View
            Return New Double() {Minimum, Maximum}
        End Function

        ''' <summary>The pixel of Value in the shown range View, which the caller works out once.</summary>
        Friend Function ValueToPixel(ByVal Value As Double, ByVal View As Double()) As Single
            Dim r = Area.PlotRectangle, v = View
            Dim f = (Value - v(0)) / (v(1) - v(0))
            ' A vertical axis returns here before IsReversed is checked, so it is never drawn
            ' reversed; the library reverses either axis.
            If Vertical Then Return CSng(r.Bottom - f * r.Height)
            If IsReversed Then Return CSng(r.Right - f * r.Width)
            Return CSng(r.Left + f * r.Width)
        End Function

        Public Function PixelPositionToValue(ByVal Position As Double) As Double
            Dim r = Area.PlotRectangle, v = ViewRange()
            Dim f As Double
            If Vertical Then
                f = (r.Bottom - Position) / r.Height
            ElseIf IsReversed Then
                f = (r.Right - Position) / r.Width
            Else
                f = (Position - r.Left) / r.Width
            End If
            Return v(0) + f * (v(1) - v(0))
        End Function
    End Class

    Public Class ChartArea
        Friend Chart As Chart
        Public Property Name As String
        Public Property BackColor As Color = Color.White
        Public ReadOnly Property AxisX As Axis
        Public ReadOnly Property AxisY As Axis
        Public ReadOnly Property AxisY2 As Axis
        Public ReadOnly Property CursorX As New Cursor
        Public ReadOnly Property CursorY As New Cursor

        Public Sub New()
            AxisX = New Axis(False) With {.Area = Me}
            AxisY = New Axis(True) With {.Area = Me}
            AxisY2 = New Axis(True) With {.Area = Me, .Enabled = False}
        End Sub

        Friend ReadOnly Property PlotRectangle As Rectangle
            Get
                Return Chart.PlotRectangle(Chart.ClientRectangle)
            End Get
        End Property
    End Class

    Public Class Legend
        Public Property Name As String
        Public Property Enabled As Boolean = True
    End Class

    Public Class Title
        Public Property Text As String
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double()
    End Class

    Public Class DataPointCollection
        Inherits List(Of DataPoint)

        ''' <summary>
        ''' Takes a single Y value and returns nothing, whereas the library's AddXY takes any number
        ''' of Y values and returns the new point's index.
        ''' </summary>
        Public Sub AddXY(ByVal X As Object, ByVal Y As Object)
            Add(New DataPoint With {.XValue = CDbl(X), .YValues = New Double() {CDbl(Y)}})
        End Sub
    End Class

    Public Class Series
        Public Property Name As String
        Public Property ChartType As SeriesChartType = SeriesChartType.Line
        Public Property Color As Color = Color.Empty
        Public Property BorderDashStyle As ChartDashStyle = ChartDashStyle.Solid
        Public Property MarkerStyle As MarkerStyle = MarkerStyle.None
        Public Property MarkerSize As Integer = 5
        Public Property MarkerColor As Color = Color.Empty
        Public ReadOnly Property Points As New DataPointCollection
    End Class

    Public Class ChartAreaCollection
        Inherits List(Of ChartArea)
        Friend Chart As Chart

        Public Overloads Sub Add(ByVal Area As ChartArea)
            Area.Chart = Chart
            MyBase.Add(Area)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal Name As String) As ChartArea
            Get
                ' A name that is not found gives Nothing here, whereas the library's indexer
                ' throws.
                Return Find(Function(a) a.Name = Name)
            End Get
        End Property
    End Class

    ''' <summary>A collection that repaints its chart when it changes.</summary>
    Public Class ChartElementCollection(Of T)
        Inherits ObjectModel.Collection(Of T)
        Friend Chart As Chart

        Protected Overrides Sub InsertItem(ByVal Index As Integer, ByVal Item As T)
            MyBase.InsertItem(Index, Item)
            Chart.Invalidate()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal Index As Integer)
            MyBase.RemoveItem(Index)
            Chart.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Chart.Invalidate()
        End Sub
    End Class

    Public Class SeriesCollection
        Inherits ChartElementCollection(Of Series)

        Public Function FindByName(ByVal Name As String) As Series
            Return Me.FirstOrDefault(Function(s) s.Name = Name)
        End Function
    End Class

    Public Class TitleCollection
        Inherits ChartElementCollection(Of Title)

        Public Overloads Function Add(ByVal Text As String) As Title
            Dim t As New Title With {.Text = Text}
            Add(t)
            Return t
        End Function
    End Class

    Public Class HitTestResult
        Public Property ChartArea As ChartArea
    End Class

    Public Class PrintingManager
        Private ReadOnly Chart As Chart
        ''' <summary>Holds the printer and the page settings chosen in Print Setup.</summary>
        Public ReadOnly Property PrintDocument As New PrintDocument

        Friend Sub New(ByVal Chart As Chart)
            Me.Chart = Chart
        End Sub

        ''' <summary>
        ''' A document for one Print or Print Preview, with the chosen settings: Mono keeps the
        ''' print controller of a document's last use, which blanks the next one.
        ''' </summary>
        Private Function NewDocument() As PrintDocument
            Dim document As New PrintDocument With {.PrinterSettings = PrintDocument.PrinterSettings, .DefaultPageSettings = PrintDocument.DefaultPageSettings}
            AddHandler document.PrintPage, Sub(sender, e) Chart.Draw(e.Graphics, e.MarginBounds, True)
            Return document
        End Function

        Public Sub Print(ByVal ShowPrintDialog As Boolean)
            Dim document = NewDocument()
            If ShowPrintDialog Then
                Using d As New PrintDialog With {.Document = document}
                    If d.ShowDialog() <> DialogResult.OK Then Return
                End Using
            End If
            document.Print()
        End Sub

        Public Sub PrintPreview()
            Using d As New PrintPreviewDialog With {.Document = NewDocument()}
                d.ShowDialog()
            End Using
        End Sub

        Public Sub PageSetup()
            Using d As New PageSetupDialog With {.Document = PrintDocument}
                d.ShowDialog()
            End Using
        End Sub
    End Class

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Private Shared ReadOnly BrightColors As Color() = {Color.Green, Color.Blue, Color.Purple, Color.Lime, Color.Fuchsia, Color.Teal, Color.Yellow, Color.Gray, Color.Aqua, Color.Navy, Color.Maroon, Color.Red, Color.Olive, Color.Silver, Color.Tomato, Color.Moccasin}
        Public ReadOnly Property ChartAreas As New ChartAreaCollection With {.Chart = Me}
        Public ReadOnly Property Series As New SeriesCollection With {.Chart = Me}
        Public ReadOnly Property Titles As New TitleCollection With {.Chart = Me}
        ''' <summary>
        ''' Legends are kept but never drawn, unlike the library, which draws each enabled legend
        ''' with the series names.
        ''' </summary>
        Public ReadOnly Property Legends As New List(Of Legend)
        ''' <summary>
        ''' Stored but never read: a series with no colour always takes the next of BrightColors,
        ''' whereas the library picks its colours from the chosen palette.
        ''' </summary>
        Public Property Palette As ChartColorPalette
        Public ReadOnly Property Printing As PrintingManager
        Private DragStart As Point? = Nothing
        Private DragEnd As Point

        Public Sub New()
            Printing = New PrintingManager(Me)
            DoubleBuffered = True
            BackColor = Color.White
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>
        ''' Only ChartArea is filled, and when areas overlap the last one containing the point wins;
        ''' IgnoreTransparent is ignored. The library's result also reports the element type, series
        ''' and point index under the pixel.
        ''' </summary>
        Public Function HitTest(ByVal X As Integer, ByVal Y As Integer, ByVal IgnoreTransparent As Boolean) As HitTestResult
            Dim result As New HitTestResult
            For Each a As ChartArea In ChartAreas
                If a.PlotRectangle.Contains(X, Y) Then result.ChartArea = a
            Next
            Return result
        End Function

        Friend Function PlotRectangle(ByVal Bounds As Rectangle) As Rectangle
            Dim top = 10 + Titles.Count * (Font.Height + 4)
            Dim r As New Rectangle(Bounds.Left + 60, Bounds.Top + top, Bounds.Width - 120, Bounds.Height - top - 30)
            If r.Width < 1 Then r.Width = 1
            If r.Height < 1 Then r.Height = 1
            Return r
        End Function

        Private Shared Function DashStyleOf(ByVal Style As ChartDashStyle) As DashStyle
            Select Case Style
                Case ChartDashStyle.Dash : Return DashStyle.Dash
                Case Else : Return DashStyle.Solid
            End Select
        End Function

        ''' <summary>Paints the chart into Bounds: on the screen, or on a printed page.</summary>
        Friend Sub Draw(ByVal g As Graphics, ByVal Bounds As Rectangle, Optional ByVal Printing As Boolean = False)
            Dim saved = ClientRectangleOverride
            ClientRectangleOverride = Bounds
            TextAsPaths = Printing
            Try
                g.FillRectangle(Brushes.White, Bounds)
                Dim y = Bounds.Top + 5
                For Each t As Title In Titles
                    Dim size = g.MeasureString(t.Text, Font)
                    DrawText(g, t.Text, Bounds.Left + (Bounds.Width - size.Width) / 2, y)
                    y += Font.Height + 4
                Next
                For Each a As ChartArea In ChartAreas
                    DrawArea(g, a)
                Next
            Finally
                ClientRectangleOverride = saved
            End Try
        End Sub

        Private ClientRectangleOverride As Rectangle? = Nothing
        Private TextAsPaths As Boolean

        ''' <summary>
        ''' Writes Text at X, Y. On a printed page it is filled as a path, because Mono's printing
        ''' sets DrawString's text 100/72 too far from the page's origin.
        ''' </summary>
        Private Sub DrawText(ByVal g As Graphics, ByVal Text As String, ByVal X As Single, ByVal Y As Single)
            If Not TextAsPaths Then
                g.DrawString(Text, Font, Brushes.Black, X, Y)
                Return
            End If
            Using path As New GraphicsPath
                Dim em = Font.GetHeight(g) * Font.FontFamily.GetEmHeight(Font.Style) / Font.FontFamily.GetLineSpacing(Font.Style)
                path.AddString(Text, Font.FontFamily, Font.Style, em, New PointF(X, Y), StringFormat.GenericDefault)
                g.FillPath(Brushes.Black, path)
            End Using
        End Sub

        Public Shadows ReadOnly Property ClientRectangle As Rectangle
            Get
                Return If(ClientRectangleOverride, MyBase.ClientRectangle)
            End Get
        End Property

        Private Sub DrawArea(ByVal g As Graphics, ByVal a As ChartArea)
            Dim r = a.PlotRectangle
            Using b As New SolidBrush(a.BackColor)
                g.FillRectangle(b, r)
            End Using
            DrawAxis(g, a.AxisX, r)
            DrawAxis(g, a.AxisY, r)
            Dim clip = g.Clip
            g.SetClip(r)
            Dim index = 0
            ' The shown ranges come from all the data, so they are worked out once per paint.
            Dim xView = a.AxisX.ViewRange(), yView = a.AxisY.ViewRange()
            For Each s As Series In Series
                Dim c = If(s.Color.IsEmpty, BrightColors(index Mod BrightColors.Length), s.Color)
                index += 1
                Dim pts = s.Points.Select(Function(p) New PointF(a.AxisX.ValueToPixel(p.XValue, xView), a.AxisY.ValueToPixel(p.YValues(0), yView))).ToArray()
                If s.ChartType = SeriesChartType.Line AndAlso pts.Length > 1 Then
                    Using pen As New Pen(c) With {.DashStyle = DashStyleOf(s.BorderDashStyle)}
                        g.DrawLines(pen, pts)
                    End Using
                End If
                If s.ChartType = SeriesChartType.Point OrElse s.MarkerStyle <> MarkerStyle.None Then
                    Using brush As New SolidBrush(If(s.MarkerColor.IsEmpty, c, s.MarkerColor))
                        For Each p In pts
                            DrawMarker(g, brush, s.MarkerStyle, s.MarkerSize, p)
                        Next
                    End Using
                End If
            Next
            g.Clip = clip
            g.DrawRectangle(Pens.Black, r)
            If DragStart.HasValue Then
                Using pen As New Pen(Color.White) With {.DashStyle = DashStyle.Dot}
                    g.DrawRectangle(pen, Math.Min(DragStart.Value.X, DragEnd.X), Math.Min(DragStart.Value.Y, DragEnd.Y),
                                    Math.Abs(DragEnd.X - DragStart.Value.X), Math.Abs(DragEnd.Y - DragStart.Value.Y))
                End Using
            End If
        End Sub

        Private Shared Sub DrawMarker(ByVal g As Graphics, ByVal Brush As Brush, ByVal Style As MarkerStyle, ByVal Size As Integer, ByVal P As PointF)
            Dim h = Size / 2.0F
            Select Case Style
                Case MarkerStyle.Triangle
                    g.FillPolygon(Brush, {New PointF(P.X, P.Y - h), New PointF(P.X - h, P.Y + h), New PointF(P.X + h, P.Y + h)})
                Case Else
                    g.FillRectangle(Brush, P.X - h, P.Y - h, Size, Size)
            End Select
        End Sub

        Private Sub DrawAxis(ByVal g As Graphics, ByVal Axis As Axis, ByVal r As Rectangle)
            Dim v = Axis.ViewRange()
            Dim interval = Axis.NiceInterval(v(1) - v(0))
            Dim first = Math.Ceiling(v(0) / interval) * interval
            Using grid As New Pen(Color.Black) With {.DashStyle = DashStyleOf(Axis.MajorGrid.LineDashStyle)}
                If Axis.MinorTickMark.Enabled Then
                    Dim minor = interval / 5
                    For value = Math.Ceiling(v(0) / minor) * minor To v(1) Step minor
                        Dim p = Axis.ValueToPixel(value, v)
                        If Axis.Vertical Then g.DrawLine(Pens.Black, r.Left - 3, p, r.Left, p) Else g.DrawLine(Pens.Black, p, r.Bottom, p, r.Bottom + 3)
                    Next
                End If
                For i = 0 To CInt(Math.Floor((v(1) - first) / interval + 0.000001))
                    Dim value = first + i * interval
                    Dim p = Axis.ValueToPixel(value, v)
                    Dim label = value.ToString(Axis.LabelStyle.Format)
                    Dim size = g.MeasureString(label, Font)
                    If Axis.Vertical Then
                        If Axis.MajorGrid.Enabled Then g.DrawLine(grid, r.Left, p, r.Right, p)
                        g.DrawLine(Pens.Black, r.Left - 6, p, r.Left, p)
                        DrawText(g, label, r.Left - 7 - size.Width, p - size.Height / 2)
                        If Axis.Area.AxisY2.Enabled Then
                            g.DrawLine(Pens.Black, r.Right, p, r.Right + 6, p)
                            DrawText(g, label, r.Right + 7, p - size.Height / 2)
                        End If
                    Else
                        If Axis.MajorGrid.Enabled Then g.DrawLine(grid, p, r.Top, p, r.Bottom)
                        g.DrawLine(Pens.Black, p, r.Bottom, p, r.Bottom + 6)
                        DrawText(g, label, p - size.Width / 2, r.Bottom + 7)
                    End If
                Next
            End Using
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Draw(e.Graphics, ClientRectangle)
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnResize(e)
        End Sub

        Private Function SelectingArea(ByVal P As Point) As ChartArea
            Dim a = HitTest(P.X, P.Y, True).ChartArea
            ' The library lets each cursor select and zoom its own axis; here both cursors must
            ' allow selection, and a drag then zooms both axes together.
            If a IsNot Nothing AndAlso a.CursorX.IsUserSelectionEnabled AndAlso a.CursorY.IsUserSelectionEnabled Then Return a
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left AndAlso SelectingArea(e.Location) IsNot Nothing Then
                DragStart = e.Location
                DragEnd = e.Location
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            If DragStart.HasValue Then
                DragEnd = e.Location
                Invalidate()
            End If
            MyBase.OnMouseMove(e)
        End Sub

        ''' <summary>A left drag zooms both axes of the area to the dragged range.</summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            If DragStart.HasValue Then
                Dim a = SelectingArea(DragStart.Value)
                Dim s = DragStart.Value
                DragStart = Nothing
                If a IsNot Nothing AndAlso Math.Abs(e.X - s.X) > 2 AndAlso Math.Abs(e.Y - s.Y) > 2 Then
                    Dim x1 = a.AxisX.PixelPositionToValue(s.X), x2 = a.AxisX.PixelPositionToValue(e.X)
                    Dim y1 = a.AxisY.PixelPositionToValue(s.Y), y2 = a.AxisY.PixelPositionToValue(e.Y)
                    a.AxisX.ScaleView.Zoom(x1, x2)
                    a.AxisY.ScaleView.Zoom(y1, y2)
                End If
                Invalidate()
            End If
            MyBase.OnMouseUp(e)
        End Sub
    End Class

End Namespace
