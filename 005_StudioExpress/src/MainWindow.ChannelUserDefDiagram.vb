' Draws a fixed cross-section sketch on CanvasCh: labelled axes, a water-surface line with a
' marker, a bed polyline with a dot at each vertex, and a title. Every position is a literal
' station/elevation pair that is converted to canvas units with XCanvasCh and YCanvasCh. Lines are
' built as WPF path-markup strings in the shared sData field, and each string is parsed into its
' own Path. DrawLineArrow is called between filling sData and parsing it.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window


    ' Draw user-defined CHANNEL diagram
    Private Sub PlotChUserDefDiagram()
        ' Text labels and position
        Dim tb As Label
        Dim sizeTb As Size
        Dim mag As Double
        mag = 12

        Dim ggpth As New Path()

        ' Clearing first means repeated calls redraw the canvas instead of stacking a second copy
        ' of every element.
        CanvasCh.Children.Clear()

        ' Plane surface
        yMax = 60
        ' The logical frame is set before the first XCanvasCh or YCanvasCh call. Every coordinate
        ' used below falls inside it: stations 9 to 90 and elevations 2 to 55.
        yMin = 0
        xMax = 100
        xMin = 0

        ggpth = New Path()
        ' sData is reset for each new Path, so each Path parses only its own markup.
        sData = ""
        ggpth.Stroke = Brushes.DimGray
        ggpth.StrokeThickness = 3

        ' Y-axis
        SpanStartX = XCanvasCh(10)
        ' The Y-axis runs down to elevation 14, one unit below the X-axis at 15. The X-axis starts
        ' at station 9, one unit left of the Y-axis at 10. The two lines therefore overshoot each
        ' other slightly at the corner.
        SpanStartY = YCanvasCh(55)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasCh(14)
        ' InvariantCulture keeps '.' as the decimal mark while ',' separates x from y. Under a
        ' comma-decimal culture, 12.5 would become "12,5" and Geometry.Parse would read an extra
        ' coordinate.
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' DrawLineArrow takes both X values first and then both Y values; here they are passed in
        ' start-then-end order.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

        ' X-axis
        SpanStartX = XCanvasCh(9)
        SpanStartY = YCanvasCh(15)
        SpanEndX = XCanvasCh(90)
        SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' Unlike the Y-axis call, this call passes the end point before the start point.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        ' Parsing happens after DrawLineArrow has run, so the Path draws whatever markup sData
        ' holds at this point.
        ggpth.Data = Geometry.Parse(sData) ' Arrow
        CanvasCh.Children.Add(ggpth)

        tb = New Label With {.Content = "Elev", .Foreground = Brushes.DimGray,
                .FontFamily = New FontFamily("Arial"), .FontSize = 14}
        ' Measuring with unbounded space yields the label's natural size, and the offsets below
        ' use that size. For example, a 34 by 26 label placed at canvas point (80, 50) gets left
        ' 80−34 = 46 and top 50−13 = 37. Its right edge touches the point and it is centred
        ' vertically on it.
        tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeTb = tb.DesiredSize
        SpanStartX = XCanvasCh(9)
        SpanStartY = YCanvasCh(55)
        Canvas.SetLeft(tb, SpanStartX - 1 * sizeTb.Width)
        Canvas.SetTop(tb, SpanStartY - 0.5 * sizeTb.Height)
        CanvasCh.Children.Add(tb)

        tb = New Label With {.Content = "0", .Foreground = Brushes.DimGray,
                .FontFamily = New FontFamily("Arial"), .FontSize = 14}
        tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeTb = tb.DesiredSize
        SpanStartX = XCanvasCh(9)
        SpanStartY = YCanvasCh(15)
        Canvas.SetLeft(tb, SpanStartX - 1 * sizeTb.Width)
        Canvas.SetTop(tb, SpanStartY - 0.5 * sizeTb.Height)
        CanvasCh.Children.Add(tb)

        tb = New Label With {.Content = "0", .Foreground = Brushes.DimGray,
                .FontFamily = New FontFamily("Arial"), .FontSize = 14}
        tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeTb = tb.DesiredSize
        SpanStartX = XCanvasCh(10)
        SpanStartY = YCanvasCh(14)
        ' This "0" is centred horizontally under the foot of the Y-axis, with its top edge at
        ' elevation 14.
        Canvas.SetLeft(tb, SpanStartX - 0.5 * sizeTb.Width)
        Canvas.SetTop(tb, SpanStartY + 0 * sizeTb.Height)
        CanvasCh.Children.Add(tb)

        tb = New Label With {.Content = "Station", .Foreground = Brushes.DimGray,
                .FontFamily = New FontFamily("Arial"), .FontSize = 14}
        tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeTb = tb.DesiredSize
        SpanStartX = XCanvasCh(90)
        SpanStartY = YCanvasCh(14)
        ' "Station" is centred on the end of the X-axis at 90 and hangs just below it.
        Canvas.SetLeft(tb, SpanStartX - 0.5 * sizeTb.Width)
        Canvas.SetTop(tb, SpanStartY - 0 * sizeTb.Height)
        CanvasCh.Children.Add(tb)

        ' Water surface
        ggpth = New Path()
        sData = ""
        ggpth.Stroke = HGLBrush
        ggpth.StrokeThickness = 3

        ' The water line at elevation 35 spans stations 30 to 70. Those are the two bed walls,
        ' which cover elevations 30–40 and 25–40 and so both cross 35.
        SpanStartX = XCanvasCh(30)
        SpanStartY = YCanvasCh(35)
        SpanEndX = XCanvasCh(70)
        SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ggpth.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ggpth)

        ggpth = New Path()
        sData = ""
        ggpth.Stroke = HGLBrush
        ggpth.StrokeThickness = 4
        ' Fill is set here, so any closed figure in sData is filled with HGLBrush as well as
        ' stroked.
        ggpth.Fill = HGLBrush

        SpanStartX = XCanvasCh(50)
        ' The marker starts 1.25 units above the water surface at 35 and ends at 46.
        SpanStartY = YCanvasCh(36.25)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasCh(46)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

        ggpth.Data = Geometry.Parse(sData) ' Arrow
        CanvasCh.Children.Add(ggpth)

        ggpth = New Path()
        sData = ""
        ggpth.Stroke = HGLBrush
        ggpth.StrokeThickness = 1

        ' Two short lines sit below the water surface, both centred on station 50. One is 10 units
        ' wide at elevation 34; the other is 6 units wide at 33.
        SpanStartX = XCanvasCh(45)
        SpanStartY = YCanvasCh(34)
        SpanEndX = XCanvasCh(55)
        SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(47)
        SpanStartY = YCanvasCh(33)
        SpanEndX = XCanvasCh(53)
        SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ggpth.Data = Geometry.Parse(sData) ' Lines below the water surface
        CanvasCh.Children.Add(ggpth)

        ' Bed profile
        ggpth = New Path()
        sData = ""
        ggpth.Stroke = Brushes.DarkSlateGray
        ggpth.StrokeThickness = 3

        ' Between L commands only the coordinate that changes is reassigned, and the other is
        ' carried over. For example, after (30,40), setting SpanEndY to 30 yields the vertical
        ' drop to (30,30).
        SpanStartX = XCanvasCh(20)
        SpanStartY = YCanvasCh(40)
        SpanEndX = XCanvasCh(30)
        SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndY = YCanvasCh(30)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(40)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(45)
        SpanEndY = YCanvasCh(20)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(60)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndY = YCanvasCh(25)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(70)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndY = YCanvasCh(40)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(80)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ggpth.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ggpth)

        ' Point Data
        Dim uu() As Single = {20, 30, 30, 40, 45, 60, 60, 70, 70, 80}
        Dim vv() As Single = {40, 40, 30, 30, 20, 20, 25, 25, 40, 40}
        Dim el As New Ellipse
        ' UBound(uu) is 9, so ten markers are drawn. vv must hold at least as many entries.
        For SharedIndex = 0 To UBound(uu)
            el.Stroke = Brushes.DarkRed
            el.StrokeThickness = 1
            el.Fill = Brushes.DarkRed
            ' The marker diameter is XCanvasCh(1), and subtracting half of it centres the dot on
            ' the vertex.
            el.Height = XCanvasCh(1)
            el.Width = el.Height
            SpanStartX = XCanvasCh(uu(SharedIndex))
            SpanStartY = YCanvasCh(vv(SharedIndex))
            Canvas.SetLeft(el, SpanStartX - el.Width * 0.5)
            Canvas.SetTop(el, SpanStartY - el.Height * 0.5)
            CanvasCh.Children.Add(el)
            ' A new Ellipse is created for each pass because a WPF element can have only one
            ' parent. Adding the same instance to Children twice throws.
            el = New Ellipse
        Next SharedIndex

        tb = New Label With {.Content = "(Sta, Elev)", .Foreground = Brushes.DimGray,
                .FontFamily = New FontFamily("Arial"), .FontSize = 14}
        tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeTb = tb.DesiredSize
        ' The label's left edge sits at station 71, just right of the wall at 70, and it is
        ' centred vertically on elevation 25.
        SpanStartX = XCanvasCh(71)
        SpanStartY = YCanvasCh(25)
        Canvas.SetLeft(tb, SpanStartX - 0 * sizeTb.Width)
        Canvas.SetTop(tb, SpanStartY - 0.5 * sizeTb.Height)
        CanvasCh.Children.Add(tb)

        ' Title
        tb = New Label With {.Content = "User-defined Channel", .Foreground = Brushes.DimGray,
                .FontFamily = New FontFamily("Arial Bold"), .FontSize = 24}
        tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeTb = tb.DesiredSize
        SpanStartX = XCanvasCh(50)
        SpanStartY = YCanvasCh(3)
        Canvas.SetLeft(tb, SpanStartX - 0.5 * sizeTb.Width)
        ' Top = y − height puts the title's bottom edge at elevation 3, centred on station 50.
        Canvas.SetTop(tb, SpanStartY - 1 * sizeTb.Height)
        CanvasCh.Children.Add(tb)

        ' Subtitle
        tb = New Label With {.Content = "Looking upstream", .Foreground = Brushes.DimGray,
                .FontFamily = New FontFamily("Arial Italic"), .FontSize = 10}
        tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizeTb = tb.DesiredSize
        SpanStartX = XCanvasCh(50)
        SpanStartY = YCanvasCh(2)
        Canvas.SetLeft(tb, SpanStartX - 0.5 * sizeTb.Width)
        ' The subtitle is centred both ways on (50, 2).
        Canvas.SetTop(tb, SpanStartY - 0.5 * sizeTb.Height)
        CanvasCh.Children.Add(tb)
    End Sub

End Class
