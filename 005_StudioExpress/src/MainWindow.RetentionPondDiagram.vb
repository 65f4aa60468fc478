' Draws a fixed, labelled cross-section diagram onto CanvasGw: a trapezoidal pond outline, a
' dashed treatment water level, a curved mound above a dashed water table, a translucent
' impervious band, and dimension, leader and slope markers with text. Every shape is written as
' WPF path-markup text in the shared sData string, using points passed through XCanvasGw and
' YCanvasGw, then parsed into a new Path. Each Path or Label is added to CanvasGw in turn, so
' later children are drawn over earlier ones. DrawLineArrow is called between building sData and
' parsing it, and it works through the same shared SpanStart and SpanEnd fields.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window


#Region " Engineering Graphics "

    ''' <summary>
    ''' Rebuilds the whole diagram on every call. Nothing here depends on user input; only the
    ''' canvas size changes the pixel result.
    ''' </summary>
    Private Sub PlotRetPondDiagram()

        ' ActualWidth and ActualHeight are 0 until CanvasCh has been laid out, so calling this
        ' earlier gives CanvasGw a zero size.
        CanvasGw.Width = CanvasCh.ActualWidth
        CanvasGw.Height = CanvasCh.ActualHeight

        Dim lbl As Label, lblSize As Size

        Dim FntSize As Double = 12
        Dim pa As New Path
        ' Removing the old children first keeps repeated calls from stacking a second copy of
        ' every shape and label.
        CanvasGw.Children.Clear()

        ' Control point of each quadratic curve below, kept in drawing units and converted only
        ' when it is written into sData.
        Dim AstRadiusX As Single
        Dim AstRadiusY As Single

        ' Every coordinate literal used below falls inside these bounds: x from 4.6 to 95, y from
        ' 0 to 55.
        yMax = 60
        yMin = 0
        xMax = 100
        xMin = 0

        ' Mound curve: it starts at (5,20) and rises by a quadratic Bézier to the flat crest at
        ' y=41. It runs straight from x=31 to x=69, then falls symmetrically back to (95,20). The
        ' control points at x=23 and x=77 mirror each other about x=50.
        pa = New Path
        sData = ""
        pa.Stroke = HGLBrush
        pa.StrokeThickness = 3

        SpanStartX = XCanvasGw(5) : SpanStartY = YCanvasGw(20)
        ' InvariantCulture makes the decimal separator always '.', because path markup uses ','
        ' between coordinates. A culture that writes "12,5" would make Geometry.Parse misread the
        ' pair.
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasGw(31) : SpanEndY = YCanvasGw(41)
        AstRadiusX = 23
        AstRadiusY = 25.25
        ' "Q" takes the control point first and the end point second. The curve starts from the
        ' current point, which here is the M point (5,20).
        sData += " Q " & Convert.ToString(XCanvasGw(AstRadiusX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(AstRadiusY), CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' SpanEndY is left at the crest height from the previous step, so the "L" segment is
        ' horizontal.
        SpanEndX = XCanvasGw(69)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasGw(95) : SpanEndY = YCanvasGw(20)
        AstRadiusX = 77
        AstRadiusY = 25.25
        sData += " Q " & Convert.ToString(XCanvasGw(AstRadiusX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(AstRadiusY), CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        pa.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(pa)

        ' Thick, filled vertical marker at x=50 from the crest (42.25) up to 52. sData gets no
        ' segments from this method before it is parsed. The path's geometry therefore rests on
        ' what DrawLineArrow leaves in sData.
        pa = New Path
        sData = ""
        pa.Stroke = HGLBrush
        pa.StrokeThickness = 4
        pa.Fill = HGLBrush
        SpanStartX = XCanvasGw(50) : SpanStartY = YCanvasGw(42.25)
        SpanEndX = SpanStartX : SpanEndY = YCanvasGw(52)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        pa.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(pa)

        ' Two short horizontal strokes centred on x=50, at y=40 (width 10) and y=39 (width 6),
        ' each started with its own "M" so they are separate figures in one Path.
        pa = New Path
        sData = ""
        pa.Stroke = HGLBrush
        pa.StrokeThickness = 1
        SpanStartX = XCanvasGw(45) : SpanStartY = YCanvasGw(40)
        SpanEndX = XCanvasGw(55) : SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasGw(47) : SpanStartY = YCanvasGw(39)
        SpanEndX = XCanvasGw(53) : SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        pa.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(pa)

        ' Dashed treatment level from x=21.5 to 78.5 at y=53. These ends sit almost on the pond's
        ' side slopes. For example, the left slope runs from (20,55) to (40,30), so at y=53 it is
        ' at x = 20 + 20·(2/25) = 21.6.
        pa = New Path
        sData = ""
        pa.Stroke = HGLBrush
        pa.StrokeThickness = 2
        pa.StrokeDashArray = LineDashArray
        SpanStartX = XCanvasGw(21.5) : SpanStartY = YCanvasGw(53)
        SpanEndX = XCanvasGw(78.5) : SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        pa.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(pa)

        lbl = New Label
        lbl.Content = "Water Level at Treatment Volume"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        ' Measuring with unlimited space gives the label's natural DesiredSize, which the
        ' positioning below needs. An unmeasured label reports a zero size.
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize
        SpanStartX = XCanvasGw(50) : SpanStartY = YCanvasGw(53)
        ' Subtracting half the width centres the label on x=50. Subtracting the full height puts
        ' its bottom edge on the dashed line, so the text sits just above the line at 53.
        Canvas.SetLeft(lbl, SpanStartX - 0.5 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY - 1 * lblSize.Height)
        CanvasGw.Children.Add(lbl)

        pa = New Path
        sData = ""
        pa.Stroke = HGLBrush
        pa.StrokeThickness = 3
        pa.StrokeDashArray = LineDashArray
        SpanStartX = XCanvasGw(5) : SpanStartY = YCanvasGw(17)
        SpanEndX = XCanvasGw(95) : SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        pa.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(pa)

        ' A stroke 25 pixels wide at 40% opacity turns this single line at y=7 into a translucent
        ' band for the impervious layer.
        pa = New Path
        sData = ""
        pa.Stroke = Brushes.DarkSlateGray
        pa.StrokeThickness = 25
        pa.Opacity = 0.4

        SpanStartX = XCanvasGw(5) : SpanStartY = YCanvasGw(7)
        SpanEndX = XCanvasGw(95) : SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        pa.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(pa)

        ' Pond outline: ground at y=55 from x=5 to 20, down the left slope to the bottom at y=30
        ' between x=40 and 60, up the right slope and along the ground to x=95. It is a single
        ' connected figure of "L" segments.
        pa = New Path
        sData = ""
        pa.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        pa.StrokeThickness = 3

        SpanStartX = XCanvasGw(5) : SpanStartY = YCanvasGw(55)
        SpanEndX = XCanvasGw(20) : SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasGw(40) : SpanEndY = YCanvasGw(30)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasGw(60)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasGw(80) : SpanEndY = YCanvasGw(55)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasGw(95)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        pa.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(pa)

        lbl = New Label
        lbl.Content = "Impervious Layer"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize
        ' The label is left-aligned at x=4.6 and vertically centred at y=10, three units from the
        ' band's centre line at 7.
        SpanStartX = XCanvasGw(4.6) : SpanStartY = YCanvasGw(10)
        Canvas.SetLeft(lbl, SpanStartX - 0 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY - 0.5 * lblSize.Height)
        CanvasGw.Children.Add(lbl)

        lbl = New Label
        lbl.Content = "Water Table"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize
        ' Centred on x=50 and vertically on y=18.5, 1.5 units from the dashed water table at 17.
        SpanStartX = XCanvasGw(50) : SpanStartY = YCanvasGw(18.5)
        Canvas.SetLeft(lbl, SpanStartX - 0.5 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY - 0.5 * lblSize.Height)
        CanvasGw.Children.Add(lbl)

        lbl = New Label
        lbl.Content = "Bottom Elevation"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize
        ' Left edge at x=86.5, just past the leader that ends at x=86, and vertically centred on
        ' the pond bottom at y=30.
        SpanStartX = XCanvasGw(86.5) : SpanStartY = YCanvasGw(30)
        Canvas.SetLeft(lbl, SpanStartX - 0 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY - 0.5 * lblSize.Height)
        CanvasGw.Children.Add(lbl)

        pa = New Path
        sData = ""
        pa.Stroke = Brushes.DimGray
        pa.StrokeThickness = 1
        pa.Fill = Brushes.DimGray

        ' Leader from the pond's right bottom corner area (62,30) out to x=86, with DrawLineArrow
        ' applied after the line is added to sData.
        SpanStartX = XCanvasGw(62) : SpanStartY = YCanvasGw(30)
        SpanEndX = XCanvasGw(86) : SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

        ' Vertical dimension from y=31 to 54, which is one unit inside the bottom (30) and the
        ' ground (55). Calling DrawLineArrow once in each direction gives both ends the same end
        ' treatment.
        SpanStartX = XCanvasGw(85) : SpanStartY = YCanvasGw(31)
        SpanEndX = SpanStartX : SpanEndY = YCanvasGw(54)
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        pa.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(pa)

        lbl = New Label
        lbl.Content = "Total Depth"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize
        ' The RenderTransform does not change layout, and it rotates about the label's top-left
        ' corner. After -90°, the text reads bottom to top and occupies the space above that
        ' corner and to its right. Setting Top one label-height below y=42 shifts the rotated text
        ' down along the x=85 dimension line.
        SpanStartX = XCanvasGw(85) : SpanStartY = YCanvasGw(42)
        Canvas.SetLeft(lbl, SpanStartX - 0 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY + 1 * lblSize.Height)
        lbl.RenderTransform = New RotateTransform(-90)
        CanvasGw.Children.Add(lbl)

        pa = New Path
        sData = ""
        pa.Stroke = Brushes.DimGray
        pa.StrokeThickness = 1
        pa.Fill = Brushes.DimGray

        ' Two extension ticks at the bottom corners x=40 and x=60, spanning y=25 to 29, so they
        ' stop one unit short of the bottom at 30.
        SpanStartX = XCanvasGw(40) : SpanStartY = YCanvasGw(25)
        SpanEndX = SpanStartX : SpanEndY = YCanvasGw(29)
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasGw(60) : SpanStartY = YCanvasGw(25)
        SpanEndX = SpanStartX : SpanEndY = YCanvasGw(29)
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' The dimension line runs from x=41 to 59, inside the ticks, and gets DrawLineArrow in
        ' both directions like the total-depth line.
        SpanStartX = XCanvasGw(41) : SpanStartY = YCanvasGw(26)
        SpanEndX = XCanvasGw(59) : SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        pa.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(pa)

        lbl = New Label
        lbl.Content = "Bottom Width"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize
        ' The label is centred on x=50 with its top edge at y=25.5, half a unit from the dimension
        ' line at 26.
        SpanStartX = XCanvasGw(50) : SpanStartY = YCanvasGw(25.5)
        Canvas.SetLeft(lbl, SpanStartX - 0.5 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY - 0 * lblSize.Height)
        CanvasGw.Children.Add(lbl)

        pa = New Path
        sData = ""
        pa.Stroke = Brushes.DimGray
        pa.StrokeThickness = 1
        pa.Fill = Brushes.DimGray

        ' Leader for the mounding label: a horizontal stub from x=14 to 20 at y=40, then a slanted
        ' segment to (24,32).
        SpanStartX = XCanvasGw(14) : SpanStartY = YCanvasGw(40)
        SpanEndX = XCanvasGw(20) : SpanEndY = SpanStartY
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = SpanEndX : SpanStartY = SpanEndY
        SpanEndX = XCanvasGw(24) : SpanEndY = YCanvasGw(32)
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' The slanted segment is passed end-first, (24,32) then (20,40). This is the reverse of
        ' the start-to-end order used for the other leaders.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        pa.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(pa)

        lbl = New Label
        lbl.Content = "Mounding"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize
        SpanStartX = XCanvasGw(13.5) : SpanStartY = YCanvasGw(40)
        ' Subtracting the full width right-aligns the text at x=13.5, just left of where the stub
        ' starts at x=14.
        Canvas.SetLeft(lbl, SpanStartX - 1 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY - 0.5 * lblSize.Height)
        CanvasGw.Children.Add(lbl)

        pa = New Path
        sData = ""
        pa.Stroke = Brushes.DimGray
        pa.StrokeThickness = 1

        ' Slope triangle: a vertical leg from (34,36) down to (34,30), then a horizontal leg to
        ' (38,30), drawn as one open polyline.
        SpanStartX = XCanvasGw(34) : SpanStartY = YCanvasGw(36)
        SpanEndX = SpanStartX : SpanEndY = YCanvasGw(30)
        sData += " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasGw(38)
        sData += " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        pa.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(pa)

        ' Parallel arrays place "1" beside the vertical leg at (33,33) and "h" under the
        ' horizontal leg at (36,28.25). The loop bound comes from myX only, so myY and myText must
        ' be at least as long.
        Dim myX() As Single = {33, 36}
        Dim myY() As Single = {33, 28.25}
        Dim myText() As String = {"1", "h"}
        For SharedIndex = 0 To UBound(myX)
            lbl = New Label
            lbl.Foreground = Brushes.DimGray
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = myText(SharedIndex)
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            ' Both offsets are half the measured size, so each character is centred on its point.
            Canvas.SetTop(lbl, YCanvasGw(myY(SharedIndex)) - 0.5 * lblSize.Height)
            Canvas.SetLeft(lbl, XCanvasGw(myX(SharedIndex)) - 0.5 * lblSize.Width)
            CanvasGw.Children.Add(lbl)
        Next


        lbl = New Label
        lbl.Content = "Retention Pond Recovery Analysis"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial Bold")
        lbl.FontSize = 24
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize
        ' The title's bottom edge is placed on y=0 and the subtitle's top edge on the same line
        ' below, so the two stack on either side of it, both centred on x=50.
        SpanStartX = XCanvasGw(50) : SpanStartY = YCanvasGw(0)
        Canvas.SetLeft(lbl, SpanStartX - 0.5 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY - 1 * lblSize.Height)
        CanvasGw.Children.Add(lbl)

        lbl = New Label
        lbl.Content = "Simplified Analytical Method"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial Italic")
        lbl.FontSize = 10
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize
        SpanStartX = XCanvasGw(50) : SpanStartY = YCanvasGw(0)
        Canvas.SetLeft(lbl, SpanStartX - 0.5 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY - 0 * lblSize.Height)
        CanvasGw.Children.Add(lbl)

    End Sub

#End Region


End Class
