' Stand-in for the outside chart control C1Chart of C1.WPF.C1Chart.4 (not served). A chart
' is a renderer: this one keeps what the programs set and draws the XY series as plain
' lines on the axes' ranges, with the child elements (legends) laid over it.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.Windows.Markup

Namespace C1.WPF.C1Chart

    <ContentProperty("Children")>
    Public Class C1Chart
        Inherits Control

        Private ReadOnly _layer As New Grid
        Private _updating As Integer

        Public Event ActionEnter As EventHandler
        Public Event ActionLeave As EventHandler

        Public Sub New()
            AddVisualChild(_layer)
            AddHandler Children.CollectionChanged, AddressOf ChildrenChanged
            AddHandler Data.Children.CollectionChanged, Sub() Redraw()
        End Sub

        Public Property View As New ChartView
        Public Property Data As New ChartData
        Public ReadOnly Property Children As New ObservableCollection(Of UIElement)
        Public ReadOnly Property Actions As New ObservableCollection(Of ChartAction)
        Public Property Header As Object
        Public Property Footer As Object
        ''' <summary>
        ''' The palette is kept but never read, so a series without ConnectionStroke draws black in
        ''' this stub, whereas the library's C1Chart gives each series a colour from its palette.
        ''' </summary>
        Public Property Palette As ColorGeneration

        Private _legend As C1ChartLegend
        ''' <summary>The chart's legend, shown among its children.</summary>
        Public Property Legend As C1ChartLegend
            Get
                Return _legend
            End Get
            Set(value As C1ChartLegend)
                If _legend IsNot Nothing Then Children.Remove(_legend)
                _legend = value
                If value IsNot Nothing AndAlso Not Children.Contains(value) Then Children.Add(value)
            End Set
        End Property

        Private _chartType As ChartType = ChartType.Line
        ''' <summary>
        ''' Setting the type only triggers a redraw, and OnRender draws every type as plain line
        ''' segments, whereas the library's C1Chart fills areas, smooths splines and marks symbols
        ''' by type.
        ''' </summary>
        Public Property ChartType As ChartType
            Get
                Return _chartType
            End Get
            Set(value As ChartType)
                _chartType = value : Redraw()
            End Set
        End Property

        ''' <summary>Holds back drawing until the matching EndUpdate.</summary>
        Public Sub BeginUpdate()
            _updating += 1
        End Sub

        Public Sub EndUpdate()
            _updating = Math.Max(0, _updating - 1)
            Redraw()
        End Sub

        ''' <summary>Takes away the series and puts the view's axes back to automatic ranges.</summary>
        Public Sub Reset(clearData As Boolean)
            If clearData Then Data.Children.Clear()
            View = New ChartView
            Redraw()
        End Sub

        Private Sub Redraw()
            If _updating > 0 Then Return
            FillLegends()
            InvalidateVisual()
        End Sub

        Private Shared ReadOnly LegendTag As New Object

        ''' <summary>Lists each labelled series, in its line colour, in the legends that show no content of their own.</summary>
        Private Sub FillLegends()
            For Each lg In Children.OfType(Of C1ChartLegend)()
                If lg.Content IsNot Nothing AndAlso TryCast(lg.Content, FrameworkElement)?.Tag IsNot LegendTag Then Continue For
                If lg.ReadLocalValue(HorizontalAlignmentProperty) Is DependencyProperty.UnsetValue Then
                    lg.HorizontalAlignment = If(lg.Dock = Dock.Left, HorizontalAlignment.Left, If(lg.Dock = Dock.Right, HorizontalAlignment.Right, HorizontalAlignment.Center))
                    lg.VerticalAlignment = If(lg.Dock = Dock.Bottom, VerticalAlignment.Bottom, VerticalAlignment.Top)
                End If
                Dim list As New StackPanel With {.Orientation = lg.Orientation, .Tag = LegendTag}
                For Each series In Data.Children.Where(Function(x) Not String.IsNullOrEmpty(x.Label))
                    Dim entry As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(2)}
                    entry.Children.Add(New Shapes.Rectangle With {.Width = 14, .Height = 3, .Margin = New Thickness(0, 0, 4, 0),
                        .Fill = If(series.ConnectionStroke, Brushes.Black)})
                    entry.Children.Add(New TextBlock With {.Text = series.Label})
                    list.Children.Add(entry)
                Next
                lg.Content = list
            Next
        End Sub

        Private Sub ChildrenChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.OldItems IsNot Nothing Then
                For Each item As UIElement In e.OldItems
                    _layer.Children.Remove(item)
                Next
            End If
            If e.Action = NotifyCollectionChangedAction.Reset Then _layer.Children.Clear()
            If e.NewItems IsNot Nothing Then
                For Each item As UIElement In e.NewItems
                    _layer.Children.Add(item)
                Next
            End If
            Redraw()
        End Sub

        Protected Overrides ReadOnly Property VisualChildrenCount As Integer
            Get
                Return 1
            End Get
        End Property

        Protected Overrides Function GetVisualChild(index As Integer) As Visual
            Return _layer
        End Function

        Protected Overrides Function MeasureOverride(constraint As Size) As Size
            _layer.Measure(constraint)
            Return _layer.DesiredSize
        End Function

        Protected Overrides Function ArrangeOverride(arrangeBounds As Size) As Size
            _layer.Arrange(New Rect(arrangeBounds))
            Return arrangeBounds
        End Function

        Protected Overrides Sub OnMouseEnter(e As MouseEventArgs)
            MyBase.OnMouseEnter(e)
            If Actions.Count > 0 Then RaiseEvent ActionEnter(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As MouseEventArgs)
            MyBase.OnMouseLeave(e)
            If Actions.Count > 0 Then RaiseEvent ActionLeave(Me, EventArgs.Empty)
        End Sub

        Private Shared Function Numbers(source As IEnumerable) As List(Of Double)
            Dim list As New List(Of Double)
            If source Is Nothing Then Return list
            For Each v In source
                Dim d As Double
                list.Add(If(v IsNot Nothing AndAlso Double.TryParse(Convert.ToString(v, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, d), d, Double.NaN))
            Next
            Return list
        End Function

        Private Shared Function Range(axis As Axis, values As IEnumerable(Of Double)) As (Lo As Double, Hi As Double)
            Dim finite = values.Where(Function(v) Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v)).ToList()
            Dim lo = If(Not axis.AutoMin, axis.Min, If(finite.Count > 0, finite.Min(), 0))
            Dim hi = If(Not axis.AutoMax, axis.Max, If(finite.Count > 0, finite.Max(), 1))
            If hi <= lo Then hi = lo + 1
            Return (lo, hi)
        End Function

        ''' <summary>Draws the frame, the axis titles and each series as a polyline (a gap at NaN).</summary>
        Protected Overrides Sub OnRender(dc As DrawingContext)
            Dim w = ActualWidth, h = ActualHeight
            dc.DrawRectangle(If(Background, Brushes.Transparent), Nothing, New Rect(0, 0, w, h))
            Dim plot As New Rect(50, 20, Math.Max(1, w - 70), Math.Max(1, h - 60))
            dc.DrawRectangle(Nothing, New Pen(Brushes.Gray, 1), plot)
            Dim series = Data.Children.Select(Function(s) (S:=s, X:=Numbers(TryCast(s, XYDataSeries)?.XValuesSource), Y:=Numbers(s.ValuesSource))).ToList()
            For i = 0 To series.Count - 1
                If series(i).X.Count = 0 Then series(i) = (series(i).S, Enumerable.Range(0, series(i).Y.Count).Select(Function(k) CDbl(k)).ToList(), series(i).Y)
            Next
            ' Only AxisX and AxisY set the ranges here, and extra axes in View.Axes, LogBase and
            ' the major and minor units are never drawn, whereas the library's chart draws and
            ' scales by them.
            Dim xr = Range(View.AxisX, series.SelectMany(Function(s) s.X))
            Dim yr = Range(View.AxisY, series.SelectMany(Function(s) s.Y))
            Dim font As New Typeface("Segoe UI")
            Dim dpi = VisualTreeHelper.GetDpi(Me).PixelsPerDip
            If View.AxisX.Title IsNot Nothing Then
                dc.DrawText(New FormattedText(View.AxisX.Title.ToString(), CultureInfo.CurrentCulture, FlowDirection.LeftToRight, font, 11, Brushes.Black, dpi), New Point(plot.Left, plot.Bottom + 20))
            End If
            ' Only a Header that is a string is drawn; an element header such as ChartHeader, and
            ' any Footer, never appear in this stub, whereas the library's chart shows either as
            ' content.
            If TypeOf Header Is String Then
                Dim title As New FormattedText(CStr(Header), CultureInfo.CurrentCulture, FlowDirection.LeftToRight, font, 13, Brushes.Black, dpi)
                dc.DrawText(title, New Point(Math.Max(0, (w - title.Width) / 2), 2))
            End If
            If View.AxisY.Title IsNot Nothing Then
                dc.DrawText(New FormattedText(View.AxisY.Title.ToString(), CultureInfo.CurrentCulture, FlowDirection.LeftToRight, font, 11, Brushes.Black, dpi), New Point(2, 2))
            End If
            dc.PushClip(New RectangleGeometry(plot))
            For Each s In series
                Dim pen As New Pen(If(s.S.ConnectionStroke, Brushes.Black), s.S.ConnectionStrokeThickness)
                If s.S.ConnectionStrokeDashes IsNot Nothing Then pen.DashStyle = New DashStyle(s.S.ConnectionStrokeDashes, 0)
                Dim last As Point? = Nothing
                For k = 0 To Math.Min(s.X.Count, s.Y.Count) - 1
                    ' Any NaN breaks the line whatever the series' Display is, so SkipNaN leaves
                    ' the same gap as ShowNaNGap here, whereas the library joins the points on
                    ' either side.
                    If Double.IsNaN(s.X(k)) OrElse Double.IsNaN(s.Y(k)) Then
                        last = Nothing
                        Continue For
                    End If
                    Dim p As New Point(plot.Left + (s.X(k) - xr.Lo) / (xr.Hi - xr.Lo) * plot.Width,
                                       plot.Bottom - (s.Y(k) - yr.Lo) / (yr.Hi - yr.Lo) * plot.Height)
                    If last.HasValue Then dc.DrawLine(pen, last.Value, p)
                    last = p
                Next
            Next
            dc.Pop()
        End Sub
    End Class

End Namespace
