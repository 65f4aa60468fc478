' Draws a fixed, labelled orifice profile diagram on CanvasOr from literal positions only. The
' canvas is cleared and the drawing bounds are set first. Each feature is then built as a
' Shapes.Path whose geometry is a path-markup string collected in the shared sData field and
' parsed with Geometry.Parse, and Arial labels are placed using their measured size. Every
' position goes through XCanvasOr or YCanvasOr, with x arguments between 11.5 and 82 and y
' arguments between 3 and 52, inside the 0–100 by 0–60 bounds. The fields SpanStartX, SpanStartY,
' SpanEndX and SpanEndY are reused as scratch for every segment, so each block sets them before
' reading them.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Globalization


Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub PlotOrCirDiagram()

        Dim l As Controls.Label
        Dim sz As Size
        Dim iFontSize As Double = 12
        Dim pth As New Shapes.Path

        ' Clearing first means that calling the method again redraws the diagram instead of
        ' stacking a second copy of every shape and label on the canvas.
        Me.CanvasOr.Children.Clear()

        ' The bounds are assigned before any XCanvasOr or YCanvasOr call in this method. Because
        ' they are fields, the values remain set after the method returns.
        yMax = 60
        yMin = 0
        xMax = 100
        xMin = 0

        ' Horizontal grade line
        pth = New Shapes.Path
        ' sData is a field, not a local, so it must be emptied before each new path. Otherwise the
        ' previous feature's segments would be parsed into this one too.
        sData = ""
        pth.Stroke = HGLBrush
        pth.StrokeThickness = 2
        ' A single horizontal segment at y 38, running from x 18 to x 49, where the wall outlines
        ' below begin.
        SpanStartX = XCanvasOr(18) : SpanStartY = YCanvasOr(38) : SpanEndX = XCanvasOr(49) : SpanEndY = SpanStartY
        ' InvariantCulture keeps a period as the decimal separator. Under a culture that writes
        ' decimals with a comma, a value such as 12,5 would be read by the path-markup parser as
        ' two separate coordinates.
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        pth.Data = Geometry.Parse(sData)
        Me.CanvasOr.Children.Add(pth)

        ' Hydraulic jump
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = HGLBrush
        pth.StrokeThickness = 4
        pth.Fill = HGLBrush
        ' A vertical run at x 25 from y 39.25 to y 49. DrawLineArrow takes its arguments as start
        ' X, end X, start Y, end Y.
        SpanStartX = XCanvasOr(25) : SpanStartY = YCanvasOr(39.25) : SpanEndX = SpanStartX : SpanEndY = YCanvasOr(49)
        ' Nothing is appended to sData directly in this block, so this path's geometry is whatever
        ' sData holds after DrawLineArrow returns. The Fill and the thickness of 4 apply to that
        ' geometry.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        pth.Data = Geometry.Parse(sData)
        Me.CanvasOr.Children.Add(pth)

        pth = New Shapes.Path
        sData = ""
        pth.Stroke = HGLBrush
        pth.StrokeThickness = 1
        ' Two shorter segments, at y 37 (x 20–30) and y 36 (x 22–28), go into one path. Each
        ' starts with its own M, so they are not joined.
        SpanStartX = XCanvasOr(20) : SpanStartY = YCanvasOr(37) : SpanEndX = XCanvasOr(30) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasOr(22) : SpanStartY = YCanvasOr(36) : SpanEndX = XCanvasOr(28) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        pth.Data = Geometry.Parse(sData)
        Me.CanvasOr.Children.Add(pth)

        ' Rectangular Orifice
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = System.Windows.Media.Brushes.DimGray
        pth.StrokeThickness = 2
        pth.Fill = System.Windows.Media.Brushes.LightGray
        ' First closed outline, x 49 to 51 and y 15 to 23. It is traced around its four corners
        ' and back to the start, so the LightGray fill has an enclosed area.
        SpanStartX = XCanvasOr(49) : SpanStartY = YCanvasOr(15) : SpanEndX = SpanStartX : SpanEndY = YCanvasOr(23)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasOr(51)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndY = SpanStartY
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

        ' Second outline on the same x span, y 28 to 50. The space between y 23 and y 28 is the
        ' 5-unit gap that the Rise dimension further down marks with ticks at exactly 23 and 28.
        SpanStartX = XCanvasOr(49) : SpanStartY = YCanvasOr(28) : SpanEndX = SpanStartX : SpanEndY = YCanvasOr(50)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasOr(51)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndY = SpanStartY
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

        ' A line at y 15 from x 18 to x 82, the same level as the first outline's 15 edge and the
        ' Datum arrow. As an open line, the fill adds nothing to it.
        SpanStartX = XCanvasOr(18) : SpanStartY = YCanvasOr(15) : SpanEndX = XCanvasOr(82) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        pth.Data = Geometry.Parse(sData)
        Me.CanvasOr.Children.Add(pth)

        ' XSect
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = System.Windows.Media.Brushes.DimGray
        pth.StrokeThickness = 2
        ' Small unfilled rectangle, x 70 to 80 and y 45 to 50. The Rise, Span and Rectangular
        ' Orifice labels below are placed relative to its edges.
        SpanStartX = XCanvasOr(70) : SpanStartY = YCanvasOr(45) : SpanEndX = SpanStartX : SpanEndY = YCanvasOr(50)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasOr(80)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndY = SpanStartY
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

        pth.Data = Geometry.Parse(sData)
        Me.CanvasOr.Children.Add(pth)

        l = New Controls.Label
        l.Content = "Rise"
        l.Foreground = System.Windows.Media.Brushes.DimGray
        l.FontFamily = New System.Windows.Media.FontFamily("Arial")
        l.FontSize = 14
        ' Measuring with unlimited size fills DesiredSize before the label is in the visual tree,
        ' so the offsets below can use its width and height.
        l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = l.DesiredSize
        SpanStartX = XCanvasOr(80.5) : SpanStartY = YCanvasOr(47.5)
        ' A horizontal factor of 0 puts the left edge at the anchor, 0.5 centres the label on it,
        ' and 1.0 puts the right edge there. A vertical factor of 0.5 centres it. Here the text
        ' starts at x 80.5, half a unit past the rectangle's 80 side, at its mid-height of 47.5.
        Canvas.SetLeft(l, SpanStartX - 0 * sz.Width)
        Canvas.SetTop(l, SpanStartY - 0.5 * sz.Height)
        Me.CanvasOr.Children.Add(l)

        l = New Controls.Label
        l.Content = "Span"
        l.Foreground = System.Windows.Media.Brushes.DimGray
        l.FontFamily = New System.Windows.Media.FontFamily("Arial")
        l.FontSize = 14
        l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = l.DesiredSize
        ' x 75 is the middle of the 70–80 rectangle, and the label is centred there at y 52, two
        ' units beyond the rectangle's 50 edge.
        SpanStartX = XCanvasOr(75) : SpanStartY = YCanvasOr(52)
        Canvas.SetLeft(l, SpanStartX - 0.5 * sz.Width)
        Canvas.SetTop(l, SpanStartY - 0.5 * sz.Height)
        Me.CanvasOr.Children.Add(l)

        ' Rectangular Orifice
        l = New Controls.Label
        l.Content = "Rectangular Orifice"
        l.Foreground = System.Windows.Media.Brushes.DimGray
        l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        l.FontSize = 14
        l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = l.DesiredSize
        ' Centred on x 75 at y 42.5, 2.5 units beyond the rectangle's 45 edge, on the side
        ' opposite the Span label.
        SpanStartX = XCanvasOr(75) : SpanStartY = YCanvasOr(42.5)
        Canvas.SetLeft(l, SpanStartX - 0.5 * sz.Width)
        Canvas.SetTop(l, SpanStartY - 0.5 * sz.Height)
        Me.CanvasOr.Children.Add(l)

        ' Centroid elevation
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = System.Windows.Media.Brushes.DimGray
        pth.StrokeThickness = 1
        pth.Fill = System.Windows.Media.Brushes.DimGray
        ' y 25.5 is the midpoint of the 23–28 gap. The line runs to x 49.75, just inside the 49–51
        ' wall.
        SpanStartX = XCanvasOr(35) : SpanStartY = YCanvasOr(25.5) : SpanEndX = XCanvasOr(49.75) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        pth.Data = Geometry.Parse(sData)
        Me.CanvasOr.Children.Add(pth)

        l = New Controls.Label
        l.Content = "Centroid Elevation"
        l.Foreground = System.Windows.Media.Brushes.DimGray
        l.FontFamily = New System.Windows.Media.FontFamily("Arial")
        l.FontSize = 14
        l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = l.DesiredSize
        SpanStartX = XCanvasOr(34.5) : SpanStartY = YCanvasOr(25.5)
        ' A factor of 1.0 right-aligns the text so it ends at x 34.5, half a unit before the line
        ' starts at 35. For example, a label 120 wide anchored at 300 gets a left of 180.
        Canvas.SetLeft(l, SpanStartX - 1.0 * sz.Width)
        Canvas.SetTop(l, SpanStartY - 0.5 * sz.Height)
        Me.CanvasOr.Children.Add(l)

        ' Datum
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = System.Windows.Media.Brushes.DimGray
        pth.StrokeThickness = 1
        pth.Fill = System.Windows.Media.Brushes.DimGray
        SpanStartX = XCanvasOr(12) : SpanStartY = YCanvasOr(15) : SpanEndX = XCanvasOr(17) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' Endpoints are passed reversed, from x 17 back to x 12, the opposite of the order used
        ' for the segment appended just above.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        pth.Data = Geometry.Parse(sData)
        Me.CanvasOr.Children.Add(pth)

        l = New Controls.Label
        l.Content = "Datum"
        l.Foreground = System.Windows.Media.Brushes.DimGray
        l.FontFamily = New System.Windows.Media.FontFamily("Arial")
        l.FontSize = 14
        l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = l.DesiredSize
        SpanStartX = XCanvasOr(11.5) : SpanStartY = YCanvasOr(15)
        ' Right-aligned at x 11.5, so the text ends half a unit before the Datum line begins at
        ' 12.
        Canvas.SetLeft(l, SpanStartX - 1.0 * sz.Width)
        Canvas.SetTop(l, SpanStartY - 0.5 * sz.Height)
        Me.CanvasOr.Children.Add(l)

        ' Rise
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = System.Windows.Media.Brushes.DimGray
        pth.StrokeThickness = 1
        pth.Fill = System.Windows.Media.Brushes.DimGray
        ' Ticks at y 23 and y 28, from x 52 to 55, mark the two edges of the gap just beyond the
        ' wall's 51 side.
        SpanStartX = XCanvasOr(52) : SpanStartY = YCanvasOr(23) : SpanEndX = XCanvasOr(55) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasOr(52) : SpanStartY = YCanvasOr(28) : SpanEndX = XCanvasOr(55) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' The connecting line stops half a unit inside each tick (27.5 and 23.5). DrawLineArrow is
        ' then called once in each direction along it, with the endpoints swapped.
        SpanStartX = XCanvasOr(54) : SpanStartY = YCanvasOr(27.5) : SpanEndX = SpanStartX : SpanEndY = YCanvasOr(23.5)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        pth.Data = Geometry.Parse(sData)
        Me.CanvasOr.Children.Add(pth)

        l = New Controls.Label
        l.Content = "Diameter (Rise)"
        l.Foreground = System.Windows.Media.Brushes.DimGray
        l.FontFamily = New System.Windows.Media.FontFamily("Arial")
        l.FontSize = 14
        l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = l.DesiredSize
        ' Left-aligned at x 54.5 and centred on y 25.5, the same height as the centroid line.
        SpanStartX = XCanvasOr(54.5) : SpanStartY = YCanvasOr(25.5)
        Canvas.SetLeft(l, SpanStartX - 0 * sz.Width)
        Canvas.SetTop(l, SpanStartY - 0.5 * sz.Height)
        Me.CanvasOr.Children.Add(l)

        ' Max Headwater
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = System.Windows.Media.Brushes.DimGray
        pth.StrokeThickness = 1
        pth.Fill = System.Windows.Media.Brushes.DimGray
        ' A tick at y 50, the level of the upper outline's far edge, spans x 44 to 48. Then a
        ' vertical line at x 45 runs from y 49 to y 26.5, one unit short of the tick and one unit
        ' past the centroid at 25.5.
        SpanStartX = XCanvasOr(44) : SpanStartY = YCanvasOr(50) : SpanEndX = XCanvasOr(48) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasOr(45) : SpanStartY = YCanvasOr(49) : SpanEndX = SpanStartX : SpanEndY = YCanvasOr(26.5)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        pth.Data = Geometry.Parse(sData)
        Me.CanvasOr.Children.Add(pth)

        l = New Controls.Label
        l.Content = "Max. Headwater"
        l.Foreground = System.Windows.Media.Brushes.DimGray
        l.FontFamily = New System.Windows.Media.FontFamily("Arial")
        l.FontSize = 14
        l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = l.DesiredSize
        ' Right-aligned to end at x 44.5, half a unit before the vertical line at x 45, and
        ' centred at y 43 along that line's length.
        SpanStartX = XCanvasOr(44.5) : SpanStartY = YCanvasOr(43)
        Canvas.SetLeft(l, SpanStartX - 1.0 * sz.Width)
        Canvas.SetTop(l, SpanStartY - 0.5 * sz.Height)
        Me.CanvasOr.Children.Add(l)

        ' Head
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = System.Windows.Media.Brushes.DimGray
        pth.StrokeThickness = 1
        pth.Fill = System.Windows.Media.Brushes.DimGray
        ' At x 40 from y 37, the level of the first short segment drawn earlier, to the same 26.5
        ' end as the Max. Headwater line. Arrows are requested in both directions, as for Rise.
        SpanStartX = XCanvasOr(40) : SpanStartY = YCanvasOr(37) : SpanEndX = SpanStartX : SpanEndY = YCanvasOr(26.5)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        pth.Data = Geometry.Parse(sData)
        Me.CanvasOr.Children.Add(pth)

        l = New Controls.Label
        l.Content = "Head"
        l.Foreground = System.Windows.Media.Brushes.DimGray
        l.FontFamily = New System.Windows.Media.FontFamily("Arial")
        l.FontSize = 14
        l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = l.DesiredSize
        ' Right-aligned to end at x 39.5, half a unit before the Head line, and centred on y 32
        ' within its 26.5–37 run.
        SpanStartX = XCanvasOr(39.5) : SpanStartY = YCanvasOr(32)
        Canvas.SetLeft(l, SpanStartX - 1.0 * sz.Width)
        Canvas.SetTop(l, SpanStartY - 0.5 * sz.Height)
        Me.CanvasOr.Children.Add(l)

        l = New Controls.Label
        l.Content = "Orifice Profile"
        l.Foreground = System.Windows.Media.Brushes.DimGray
        l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        l.FontSize = 24
        l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = l.DesiredSize
        ' The title is centred on x 50, the middle of the 0–100 x range. Its vertical factor of
        ' 1.0 puts its bottom edge at y 3, unlike the vertically centred labels above.
        SpanStartX = XCanvasOr(50) : SpanStartY = YCanvasOr(3)
        Canvas.SetLeft(l, SpanStartX - 0.5 * sz.Width)
        Canvas.SetTop(l, SpanStartY - 1.0 * sz.Height)
        Me.CanvasOr.Children.Add(l)

    End Sub
End Class
