' Stand-in for the commercial chart control (C1.Win.C1Chart.C1Chart) that the Pattern Preview
' window uses. It has only the members the program calls. It keeps what it is given, draws the
' series of ChartGroups(0) as lines with the header and a simple legend, maps mouse points to data
' and to the nearest series from what it last drew, saves what it draws as an image, keeps its
' series in a plain XML chart file, and prints what it draws through the framework's dialogs.
' It does not zoom, rotate or move the data with the mouse, and it draws no symbols.

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Linq
Imports System.Windows.Forms
Imports System.Xml.Linq

Public Enum SymbolShapeEnum
    None
End Enum

Public Enum CompassEnum
    East
End Enum

Public Enum PlotElementEnum
    Lines
End Enum

''' <summary>ScaleToMax: as large as the page margins allow, same proportions. ScaleToFit: fills the margins.</summary>
Public Enum PrintScaleEnum
    ScaleToMax
    ScaleToFit
End Enum

Public Class C1Chart
    Inherits Control
    Implements ISupportInitialize

    ' What the last paint on screen drew: the plot rectangle and the axis ranges mapped onto it.
    Private _plot As Rectangle
    Private _x0, _x1, _y0, _y1 As Double
    Private _antiAlias As Boolean
    Private _printDoc As PrintDocument
    Private _printScale As Nullable(Of PrintScaleEnum)

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
        ChartGroups = New ChartGroupsCollection(Me)
        Interaction = New ChartInteraction()
        Legend = New ChartLegend(Me)
        Header = New ChartTitle(Me)
        ChartArea = New ChartArea(Me)
    End Sub

    ''' <summary>The serialized setup from the form's resources; kept, not read.</summary>
    Public Property PropBag As String
    ''' <summary>Kept, not read: the series come from ChartGroups(0).ChartData.SeriesList.</summary>
    Public Property DataSource As Object
    Public ReadOnly Property Interaction As ChartInteraction
    Public ReadOnly Property ChartGroups As ChartGroupsCollection
    Public ReadOnly Property Legend As ChartLegend
    Public ReadOnly Property Header As ChartTitle
    Public ReadOnly Property ChartArea As ChartArea

    Public Property UseAntiAlias As Boolean
        Get
            Return _antiAlias
        End Get
        Set(value As Boolean)
            _antiAlias = value
            Invalidate()
        End Set
    End Property

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
        Invalidate()
    End Sub

    Friend Function Series() As List(Of ChartDataSeries)
        Return ChartGroups(0).ChartData.SeriesList.Items
    End Function

    ''' <summary>Lowest and highest X (or Y) of all series; 0 to 1 when there is no data.</summary>
    Friend Function DataRange(isX As Boolean) As Double()
        Dim lo As Double = Double.MaxValue, hi As Double = Double.MinValue
        For Each s In Series()
            For Each v In If(isX, s.X, s.Y).Values
                lo = Math.Min(lo, v)
                hi = Math.Max(hi, v)
            Next
        Next
        If lo > hi Then lo = 0 : hi = 1
        If lo = hi Then lo -= 0.5 : hi += 0.5
        Return New Double() {lo, hi}
    End Function

    Private Shared Function ToPixel(plot As Rectangle, x0 As Double, x1 As Double, y0 As Double, y1 As Double, x As Double, y As Double) As PointF
        Return New PointF(CSng(plot.Left + (x - x0) / (x1 - x0) * plot.Width), CSng(plot.Bottom - (y - y0) / (y1 - y0) * plot.Height))
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Render(e.Graphics, ClientRectangle, True)
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>Draws header, legend (at the right), frame, axis values and the series lines into area.</summary>
    Private Sub Render(g As Graphics, area As Rectangle, onScreen As Boolean)
        Dim list = Series()
        If onScreen Then _plot = Rectangle.Empty
        Using back As New SolidBrush(BackColor), fore As New SolidBrush(ForeColor), frame As New Pen(ForeColor)
            g.FillRectangle(back, area)
            g.SmoothingMode = If(UseAntiAlias, SmoothingMode.AntiAlias, SmoothingMode.None)
            Dim lineH As Integer = Font.Height
            Dim top As Integer = area.Top + 5
            If Not String.IsNullOrEmpty(Header.Text) Then
                Using sf As New StringFormat With {.Alignment = StringAlignment.Center}
                    g.DrawString(Header.Text, Font, fore, New RectangleF(area.Left, top, area.Width, lineH), sf)
                End Using
                top += lineH + 5
            End If
            Dim right As Integer = area.Right - 10
            If Legend.Visible Then
                Dim w As Single = 0
                For Each s In list
                    w = Math.Max(w, g.MeasureString(s.Label, Font).Width)
                Next
                right -= CInt(w) + 30
                For i = 0 To list.Count - 1
                    Dim ly As Integer = top + 5 + i * lineH + lineH \ 2
                    Using p As New Pen(list(i).LineStyle.Color, list(i).LineStyle.Thickness)
                        g.DrawLine(p, right + 5, ly, right + 20, ly)
                    End Using
                    g.DrawString(list(i).Label, Font, fore, right + 25, ly - lineH \ 2)
                Next
            End If
            Dim plot As Rectangle = Rectangle.FromLTRB(area.Left + 60, top + 5, right - 5, area.Bottom - lineH - 10)
            Dim x0 As Double = ChartArea.AxisX.Min, x1 As Double = ChartArea.AxisX.Max
            Dim y0 As Double = ChartArea.AxisY.Min, y1 As Double = ChartArea.AxisY.Max
            If plot.Width < 2 OrElse plot.Height < 2 OrElse x1 <= x0 OrElse y1 <= y0 Then Return
            g.DrawRectangle(frame, plot)
            For k = 0 To 4
                Dim xs As String = (x0 + (x1 - x0) * k / 4).ToString("G6")
                Dim ys As String = (y0 + (y1 - y0) * k / 4).ToString("G6")
                g.DrawString(xs, Font, fore, plot.Left + plot.Width * k \ 4 - g.MeasureString(xs, Font).Width / 2, plot.Bottom + 3)
                g.DrawString(ys, Font, fore, plot.Left - 3 - g.MeasureString(ys, Font).Width, plot.Bottom - plot.Height * k \ 4 - lineH \ 2)
            Next
            g.SetClip(New Rectangle(plot.X, plot.Y, plot.Width + 1, plot.Height + 1)) ' frame lines included
            For Each s In list
                Dim n As Integer = Math.Min(s.X.Values.Length, s.Y.Values.Length)
                If n < 2 Then Continue For
                Dim pts(n - 1) As PointF
                For i = 0 To n - 1
                    pts(i) = ToPixel(plot, x0, x1, y0, y1, s.X.Values(i), s.Y.Values(i))
                Next
                Using p As New Pen(s.LineStyle.Color, s.LineStyle.Thickness)
                    g.DrawLines(p, pts)
                End Using
            Next
            g.ResetClip()
            If onScreen Then
                _plot = plot
                _x0 = x0 : _x1 = x1 : _y0 = y0 : _y1 = y1
            End If
        End Using
    End Sub

    ''' <summary>Data coordinates of a client point, from the last drawing; False before anything was drawn.</summary>
    Friend Function ToData(x As Integer, y As Integer, ByRef dataX As Single, ByRef dataY As Single) As Boolean
        If _plot.IsEmpty Then Return False
        dataX = CSng(_x0 + (x - _plot.Left) / _plot.Width * (_x1 - _x0))
        dataY = CSng(_y0 + (_plot.Bottom - y) / _plot.Height * (_y1 - _y0))
        Return True
    End Function

    ''' <summary>The drawn line nearest to (x, y) inside the plot, and its distance in pixels.</summary>
    Friend Function NearestSeries(x As Integer, y As Integer, ByRef seriesIndex As Integer, ByRef distance As Integer) As Boolean
        seriesIndex = -1 : distance = -1
        If _plot.IsEmpty OrElse x < _plot.Left OrElse x > _plot.Right OrElse y < _plot.Top OrElse y > _plot.Bottom Then Return False
        Dim best As Double = Double.MaxValue
        Dim list = Series()
        For si = 0 To list.Count - 1
            Dim s = list(si)
            Dim n As Integer = Math.Min(s.X.Values.Length, s.Y.Values.Length)
            For i = 0 To n - 1
                Dim a As PointF = ToPixel(_plot, _x0, _x1, _y0, _y1, s.X.Values(i), s.Y.Values(i))
                Dim b As PointF = If(i < n - 1, ToPixel(_plot, _x0, _x1, _y0, _y1, s.X.Values(i + 1), s.Y.Values(i + 1)), a)
                Dim dx As Double = b.X - a.X, dy As Double = b.Y - a.Y
                Dim t As Double = If(dx * dx + dy * dy > 0, ((x - a.X) * dx + (y - a.Y) * dy) / (dx * dx + dy * dy), 0)
                t = Math.Max(0, Math.Min(1, t))
                Dim d As Double = Math.Sqrt((a.X + t * dx - x) ^ 2 + (a.Y + t * dy - y) ^ 2)
                If d <= best Then
                    best = d
                    seriesIndex = si
                    distance = CInt(Math.Round(d))
                End If
            Next
        Next
        Return seriesIndex >= 0
    End Function

    ''' <summary>Saves the chart as drawn at its current size; Emf is recorded as a metafile.</summary>
    Public Sub SaveImage(fileName As String, format As ImageFormat)
        Dim area As New Rectangle(0, 0, Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height))
        If format.Equals(ImageFormat.Emf) Then
            Using screen As Graphics = CreateGraphics()
                Dim hdc As IntPtr = screen.GetHdc()
                Using mf As New Metafile(fileName, hdc, area, MetafileFrameUnit.Pixel)
                    screen.ReleaseHdc(hdc)
                    Using g As Graphics = Graphics.FromImage(mf)
                        Render(g, area, False)
                    End Using
                End Using
            End Using
            Return
        End If
        Using bmp As New Bitmap(area.Width, area.Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                Render(g, area, False)
            End Using
            bmp.Save(fileName, format)
        End Using
    End Sub

    ''' <summary>Writes header, legend visibility and every series (label, colour, thickness, X, Y) as XML.</summary>
    Public Sub SaveChartToFile(fileName As String)
        Dim doc = <Chart Header=<%= Header.Text %> LegendVisible=<%= Legend.Visible %>>
                      <%= From s In Series() Select
                          <Series Label=<%= s.Label %> Color=<%= ColorTranslator.ToHtml(s.LineStyle.Color) %> Thickness=<%= s.LineStyle.Thickness %>>
                              <X><%= s.X.ToText() %></X>
                              <Y><%= s.Y.ToText() %></Y>
                          </Series> %>
                  </Chart>
        doc.Save(fileName)
    End Sub

    ''' <summary>Replaces header, legend visibility and the series with those of a file SaveChartToFile wrote.</summary>
    Public Sub LoadChartFromFile(fileName As String)
        Dim doc = XElement.Load(fileName)
        Header.Text = doc.@Header
        Legend.Visible = CBool(doc.@LegendVisible)
        Dim seriesList = ChartGroups(0).ChartData.SeriesList
        seriesList.Clear()
        For Each e In doc.<Series>
            Dim s = seriesList.AddNewSeries()
            s.Label = e.@Label
            s.LineStyle.Color = ColorTranslator.FromHtml(e.@Color)
            s.LineStyle.Thickness = CInt(e.@Thickness)
            s.X.FromText(e.<X>.Value)
            s.Y.FromText(e.<Y>.Value)
        Next
    End Sub

    Private Function PrintDoc() As PrintDocument
        If _printDoc Is Nothing Then
            _printDoc = New PrintDocument()
            AddHandler _printDoc.PrintPage, AddressOf PrintPage
        End If
        Return _printDoc
    End Function

    Public Sub PageSetup()
        Using dlg As New PageSetupDialog()
            dlg.Document = PrintDoc()
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>Prints the chart at its size on screen (smaller where the page margins need it).</summary>
    Public Sub PrintChart()
        PrintScaled(Nothing)
    End Sub

    Public Sub PrintChart(scale As PrintScaleEnum)
        PrintScaled(scale)
    End Sub

    Private Sub PrintScaled(scale As Nullable(Of PrintScaleEnum))
        Using dlg As New PrintDialog()
            dlg.Document = PrintDoc()
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                _printScale = scale
                _printDoc.Print()
            End If
        End Using
    End Sub

    Private Sub PrintPage(sender As Object, e As PrintPageEventArgs)
        Dim m As Rectangle = e.MarginBounds
        Dim w As Integer = Math.Max(1, ClientSize.Width), h As Integer = Math.Max(1, ClientSize.Height)
        Dim f As Double = Math.Min(m.Width / w, m.Height / h)
        ' Without a scale: the size on screen, made smaller only where it does not fit the margins.
        If Not _printScale.HasValue Then f = Math.Min(1, f)
        Dim area As New Rectangle(m.Left, m.Top, CInt(w * f), CInt(h * f))
        If _printScale.HasValue AndAlso _printScale.Value = PrintScaleEnum.ScaleToFit Then area = m
        Render(e.Graphics, area, False)
    End Sub
End Class

''' <summary>The mouse settings are kept only; the stand-in does not act on them.</summary>
<TypeConverter(GetType(ExpandableObjectConverter))>
Public Class ChartInteraction
    Public Property Enabled As Boolean
    Public Property RotateData As String
    Public Property ScaleData As String
    Public Property TranslationData As String
    Public Property ZoomData As String
End Class

Public Class ChartGroupsCollection
    Private ReadOnly _items As ChartGroup()

    Friend Sub New(owner As C1Chart)
        ' Only one group is created, so ChartGroups(1) throws IndexOutOfRangeException in this
        ' stub, whereas the library's chart offers two chart groups.
        _items = New ChartGroup() {New ChartGroup(owner)}
    End Sub

    Default Public ReadOnly Property Item(index As Integer) As ChartGroup
        Get
            Return _items(index)
        End Get
    End Property
End Class

Public Class ChartGroup
    Private ReadOnly _owner As C1Chart

    Friend Sub New(owner As C1Chart)
        _owner = owner
        ChartData = New ChartData(owner)
    End Sub

    Public ReadOnly Property ChartData As ChartData

    Public Function CoordToSeriesIndex(x As Integer, y As Integer, element As PlotElementEnum, ByRef seriesIndex As Integer, ByRef distance As Integer) As Boolean
        ' The element argument is ignored, so the distance is always measured to the drawn line
        ' segments; the library's chart measures to the plot element it is given.
        Return _owner.NearestSeries(x, y, seriesIndex, distance)
    End Function

    Public Function CoordToDataCoord(x As Integer, y As Integer, ByRef dataX As Single, ByRef dataY As Single) As Boolean
        Return _owner.ToData(x, y, dataX, dataY)
    End Function
End Class

Public Class ChartData
    Friend Sub New(owner As C1Chart)
        SeriesList = New ChartDataSeriesCollection(owner)
    End Sub

    Public ReadOnly Property SeriesList As ChartDataSeriesCollection

    Default Public ReadOnly Property Item(index As Integer) As ChartDataSeries
        Get
            Return SeriesList.Items(index)
        End Get
    End Property
End Class

Public Class ChartDataSeriesCollection
    ' Line colours of new series 0, 1, 2, 3 (then again), the ones the Pattern Preview restores.
    Private Shared ReadOnly Palette() As Color = {Color.Blue, Color.DarkGreen, Color.Brown, Color.BlueViolet}
    Private ReadOnly _owner As C1Chart
    Friend ReadOnly Items As New List(Of ChartDataSeries)

    Friend Sub New(owner As C1Chart)
        _owner = owner
    End Sub

    Public Function AddNewSeries() As ChartDataSeries
        Dim s As New ChartDataSeries(_owner)
        s.LineStyle.Color = Palette(Items.Count Mod Palette.Length)
        Items.Add(s)
        _owner.Invalidate()
        Return s
    End Function

    Public Sub Clear()
        Items.Clear()
        _owner.Invalidate()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property
End Class

Public Class ChartDataSeries
    Private ReadOnly _owner As C1Chart
    Private _label As String = ""

    Friend Sub New(owner As C1Chart)
        _owner = owner
        LineStyle = New ChartLineStyle(owner)
        SymbolStyle = New ChartSymbolStyle()
        X = New ChartDataArray(owner)
        Y = New ChartDataArray(owner)
    End Sub

    Public ReadOnly Property LineStyle As ChartLineStyle
    Public ReadOnly Property SymbolStyle As ChartSymbolStyle
    Public ReadOnly Property X As ChartDataArray
    Public ReadOnly Property Y As ChartDataArray

    Public Property Label As String
        Get
            Return _label
        End Get
        Set(value As String)
            _label = value
            _owner.Invalidate()
        End Set
    End Property
End Class

Public Class ChartDataArray
    Private ReadOnly _owner As C1Chart
    Friend Values As Double() = New Double() {}

    Friend Sub New(owner As C1Chart)
        _owner = owner
    End Sub

    ''' <summary>Keeps a copy of the values, as Double.</summary>
    Public Sub CopyDataIn(data As Array)
        Dim v(data.Length - 1) As Double
        Dim i As Integer = 0
        For Each o In data
            v(i) = Convert.ToDouble(o)
            i += 1
        Next
        Values = v
        _owner.Invalidate()
    End Sub

    Friend Function ToText() As String
        Return String.Join(" ", Values.Select(Function(d) d.ToString("R", CultureInfo.InvariantCulture)))
    End Function

    Friend Sub FromText(text As String)
        CopyDataIn(text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(t) Double.Parse(t, CultureInfo.InvariantCulture)).ToArray())
    End Sub
End Class

Public Class ChartLineStyle
    Private ReadOnly _owner As C1Chart
    Private _color As Color = Color.Blue
    Private _thickness As Integer = 1

    Friend Sub New(owner As C1Chart)
        _owner = owner
    End Sub

    Public Property Color As Color
        Get
            Return _color
        End Get
        Set(value As Color)
            _color = value
            _owner.Invalidate()
        End Set
    End Property

    Public Property Thickness As Integer
        Get
            Return _thickness
        End Get
        Set(value As Integer)
            _thickness = value
            _owner.Invalidate()
        End Set
    End Property
End Class

''' <summary>Kept only: the stand-in draws no symbols.</summary>
Public Class ChartSymbolStyle
    Public Property Shape As SymbolShapeEnum
End Class

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Class ChartLegend
    Private ReadOnly _owner As C1Chart
    Private _visible As Boolean

    Friend Sub New(owner As C1Chart)
        _owner = owner
    End Sub

    ''' <summary>Kept; the legend is drawn at the right (East), the only side the program asks for.</summary>
    Public Property Compass As CompassEnum

    Public Property Visible As Boolean
        Get
            Return _visible
        End Get
        Set(value As Boolean)
            _visible = value
            _owner.Invalidate()
        End Set
    End Property
End Class

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Class ChartTitle
    Private ReadOnly _owner As C1Chart
    Private _text As String = ""

    Friend Sub New(owner As C1Chart)
        _owner = owner
    End Sub

    Public Property Text As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
            _owner.Invalidate()
        End Set
    End Property
End Class

<TypeConverter(GetType(ExpandableObjectConverter))>
Public Class ChartArea
    Friend Sub New(owner As C1Chart)
        AxisX = New ChartAxis(owner, True)
        AxisY = New ChartAxis(owner, False)
    End Sub

    Public ReadOnly Property AxisX As ChartAxis
    Public ReadOnly Property AxisY As ChartAxis
End Class

''' <summary>Min and Max follow the data: the stand-in does not zoom, so both axes always scale
''' automatically, and turning AutoMin / AutoMax back on (all the program does) changes nothing.</summary>
<TypeConverter(GetType(ExpandableObjectConverter))>
Public Class ChartAxis
    Private ReadOnly _owner As C1Chart
    Private ReadOnly _isX As Boolean

    Friend Sub New(owner As C1Chart, isX As Boolean)
        _owner = owner
        _isX = isX
    End Sub

    ''' <summary>
    ''' Min and Max are read-only in this stub, whereas in the library's chart they can also be
    ''' assigned to set an axis range by hand.
    ''' </summary>
    Public ReadOnly Property Min As Double
        Get
            Return _owner.DataRange(_isX)(0)
        End Get
    End Property

    Public ReadOnly Property Max As Double
        Get
            Return _owner.DataRange(_isX)(1)
        End Get
    End Property

    Public WriteOnly Property AutoMin As Boolean
        Set(value As Boolean)
        End Set
    End Property

    Public WriteOnly Property AutoMax As Boolean
        Set(value As Boolean)
        End Set
    End Property
End Class
