' Draws a fixed, schematic plan view of a skewed culvert on CanvasCu. It shows a filled barrel, a
' dashed base line with a copy rotated 20 degrees, an arrowed arc labelled as the skew angle, a
' translucent cross-section band with its limit lines, flow arrows, a crest-length dimension and a
' title. The only outside input PlotCulvPlanDiagram reads is the size of CulvPlotgd, which it
' turns into CanvasRatio. Each shape is laid out in diagram units passed through XCanvas and
' YCanvas, written as path markup into the shared field sData, and parsed with Geometry.Parse.
' Every block reuses sData and ChartX1, ChartY1, ChartX2 and ChartY2, so each one resets or
' reassigns them before use. DrawLineArrow runs between some resets and their parse, so whatever
' it leaves in sData becomes part of that block's path.
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization


Partial Public Class MainWindow
    Inherits Window
    
    'Draw the plan view of the culvert
    Private Sub PlotCulvPlanDiagram()
        
        ' DeltaY is a shared field set to zero here, before any XCanvas or YCanvas call in this
        ' drawing.
        DeltaY = 0
        
        Dim p As New Path
        Dim lbl As Label
        Dim SZ As Size
        Dim FntSize As Double = 12

        ' Clearing first means a redraw replaces the previous diagram instead of stacking a second
        ' copy on top of it.
        CanvasCu.Children.Clear()

        ' Before layout, ActualHeight and ActualWidth are 0, and a zero width would give a
        ' non-finite ratio. In that case CanvasRatio keeps whatever value it already had;
        ' otherwise, for example, 300 by 600 gives 0.5.
        If CulvPlotgd.ActualHeight > 0 And CulvPlotgd.ActualWidth > 0 Then
            CanvasRatio = CulvPlotgd.ActualHeight / CulvPlotgd.ActualWidth
        End If

        'Assign initial values to diagram bounding box
        yMax = 65
        ' These limits are constants rather than culvert data. Every coordinate below lies in this
        ' 0 to 100 by 0 to 65 box, except the cross-section band, which reaches 5 units past yMin
        ' and yMax.
        yMin = 0
        xMax = 100
        xMin = 0

        'Draw culvert shape
        p = New Path()
        sData = ""
        p.Stroke = Brushes.DarkSlateGray
        ' A zero stroke leaves only the CulvBrush fill visible. The outline runs 10 to 90 at y 34,
        ' down to y 26, back to x 10, then up to the start: an 80 by 8 unit rectangle centred on
        ' the base line at y 30.
        p.StrokeThickness = 0
        p.Fill = CulvBrush
        p.StrokeEndLineCap = PenLineCap.Triangle
        p.StrokeStartLineCap = PenLineCap.Triangle
        ChartX1 = XCanvas(10)
        ChartY1 = YCanvas(34)
        ChartX2 = XCanvas(90)
        ChartY2 = ChartY1
        ' InvariantCulture keeps the decimal point a dot. Under a culture that writes 12.5 as
        ' "12,5", Geometry.Parse would read the comma as a separator between two numbers.
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvas(26)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(10)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The figure ends with an L back to its start rather than Z. The fill still covers the
        ' enclosed area, because filling treats open figures as closed.
        sData = sData + " L " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(p)

        'Draw inside structure base
        p = New Path()
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1
        ' LineDashArray is a shared field, so this line and the rotated copy below use the same
        ' dash pattern.
        p.StrokeDashArray = LineDashArray
        ChartX1 = XCanvas(10)
        ChartY1 = YCanvas(30)
        ChartX2 = XCanvas(90)
        ChartY2 = YCanvas(30)
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(p)

        'Structure base
        p = New Path()
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1
        p.StrokeDashArray = LineDashArray
        ChartX1 = XCanvas(10)
        ChartY1 = YCanvas(30)
        ChartX2 = XCanvas(90)
        ChartY2 = YCanvas(30)
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The copy is rotated 20 degrees about the diagram point (50, 30), which is clockwise on
        ' screen because canvas y grows downward. The path has no Canvas.SetLeft or SetTop, so the
        ' centre given in canvas coordinates is the point on the base line.
        p.RenderTransform = New RotateTransform(20, XCanvas(50), YCanvas(30))
        p.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(p)

        'Draw the arrow to indicate skew angle
        p = New Path()
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1
        ChartX1 = XCanvas(50)
        ChartY1 = YCanvas(30)
        ChartX2 = XCanvas(31.2)
        ChartY2 = YCanvas(39)
        sData = " M " + Convert.ToString(XCanvas(30), CultureInfo.InvariantCulture) + "," + Convert.ToString(YCanvas(31), CultureInfo.InvariantCulture)
        ' The radius is the canvas distance from the pivot (50, 30) to the arc start (30, 31). In
        ' diagram units that is about 20.0, and the end point (31.2, 39) is about 20.8 from the
        ' pivot. WPF therefore chooses the centre itself, and it lies only near the pivot.
        Dim rArc As Double = Math.Sqrt((XCanvas(30) - ChartX1) ^ 2 + (YCanvas(31) - ChartY1) ^ 2)
        ' Large-arc flag 0 and sweep flag 1 select the shorter arc drawn in the positive-angle
        ' direction. With equal radii, the rotation value 20 does not change the shape.
        sData = sData + " A " + Convert.ToString(rArc, CultureInfo.InvariantCulture) + "," + Convert.ToString(rArc, CultureInfo.InvariantCulture) + ",20,0,1," + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(p)
        ' This path is filled so that what DrawLineArrow adds shows as solid heads rather than
        ' outlines.
        p = New Path()
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1
        p.Fill = Brushes.DimGray
        ChartX1 = XCanvas(30)
        ChartY1 = YCanvas(31)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(34)
        ' DrawLineArrow takes both x values first and then both y values, not two point pairs.
        ' Keep that order when adding calls.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        ChartX1 = XCanvas(31.2)
        ChartY1 = YCanvas(39)
        ChartX2 = XCanvas(30)
        ChartY2 = YCanvas(34)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        ' Nothing else writes sData between its reset and this parse, so this outline is only what
        ' the two DrawLineArrow calls appended.
        p.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(p)
        lbl = New Label
        lbl.Content = "Skew Angle"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
        lbl.FontSize = FntSize
        ' Measuring with unlimited space yields the label's natural size before it is in the tree,
        ' so SZ can be used to offset its position.
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        SZ = lbl.DesiredSize
        ChartX1 = XCanvas(21)
        ChartY1 = YCanvas(38)
        ' A zero width factor puts the left edge at the point, and minus half the height centres
        ' the text vertically on y 38.
        Canvas.SetLeft(lbl, ChartX1 - 0 * SZ.Width)
        Canvas.SetTop(lbl, ChartY1 - 0.5 * SZ.Height)
        ' With no centre given, the label turns 10 degrees about its own top-left corner.
        lbl.RenderTransform = New RotateTransform(10)
        CanvasCu.Children.Add(lbl)

        'Draw cross section
        p = New Path()
        sData = ""
        p.Stroke = Brushes.Green
        p.StrokeThickness = 0
        p.Fill = Brushes.White
        ' Added after the barrel, this white band at 0.4 opacity lightens the barrel where they
        ' overlap between x 35 and 65. Its fill closes the open figure automatically.
        p.Opacity = 0.4
        p.StrokeEndLineCap = PenLineCap.Triangle
        p.StrokeStartLineCap = PenLineCap.Triangle
        ChartX1 = XCanvas(35)
        ChartY1 = YCanvas(yMax + 5)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(yMin - 5)
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(65)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvas(yMax + 5)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(p)

        ' The same outline is stroked in green, but an open figure is not closed when stroked.
        ' Only the left, bottom and right edges are drawn, and the top edge at yMax + 5 is not.
        p = New Path()
        sData = ""
        p.Stroke = Brushes.Green
        p.StrokeThickness = 3
        ChartX1 = XCanvas(35)
        ChartY1 = YCanvas(yMax + 5)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(yMin - 5)
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(65)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvas(yMax + 5)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(p)

        p = New Path()
        sData = ""
        ' Both lines, at y 45 and y 15, are separate M subpaths in one Path, so they share the
        ' HGLBrush stroke.
        p.Stroke = HGLBrush
        p.StrokeThickness = 3
        ChartX1 = XCanvas(35)
        ChartY1 = YCanvas(45)
        ChartX2 = XCanvas(65)
        ChartY2 = ChartY1
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvas(35)
        ChartY1 = YCanvas(15)
        ChartX2 = XCanvas(65)
        ChartY2 = ChartY1
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(p)

        p = New Path()
        sData = ""
        ' These green lines sit one unit outside the HGLBrush lines, at y 46 and y 14.
        p.Stroke = Brushes.Green
        p.StrokeThickness = 3
        ChartX1 = XCanvas(35)
        ChartY1 = YCanvas(46)
        ChartX2 = XCanvas(65)
        ChartY2 = ChartY1
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvas(35)
        ChartY1 = YCanvas(14)
        ChartX2 = XCanvas(65)
        ChartY2 = ChartY1
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(p)

        'water
        p = New Path()
        sData = ""
        ' This path gathers four short flow segments: upstream from 3 to 9, downstream from 91 to
        ' 97, and two inside the band from 47 to 53 at y 41 and y 19. It is parsed once, after all
        ' four have been written.
        p.Stroke = HGLBrush
        p.StrokeThickness = 4
        p.Opacity = 0.7
        ChartX1 = XCanvas(3)
        ChartY1 = YCanvas(30)
        ChartX2 = XCanvas(9)
        ChartY2 = ChartY1
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' Each DrawLineArrow call comes after its segment is appended, so its additions follow
        ' that segment in sData.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        ChartX1 = XCanvas(91)
        ChartY1 = YCanvas(30)
        ChartX2 = XCanvas(97)
        ChartY2 = ChartY1
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        ChartX1 = XCanvas(47)
        ChartY1 = YCanvas(41)
        ChartX2 = XCanvas(53)
        ChartY2 = ChartY1
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        ChartX1 = XCanvas(47)
        ChartY1 = YCanvas(19)
        ChartX2 = XCanvas(53)
        ChartY2 = ChartY1
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        p.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(p)

        p = New Path()
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1
        p.Fill = Brushes.DimGray
        ' These are the extension ticks of the crest-length dimension, running from 66 to 71 at y
        ' 46 and y 14 to line up with the green lines. The dimension line itself runs at x 70
        ' between the HGLBrush levels, from y 45 to y 15.
        ChartX1 = XCanvas(66)
        ChartY1 = YCanvas(46)
        ChartX2 = XCanvas(71)
        ChartY2 = ChartY1
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY1 = YCanvas(14)
        ChartY2 = ChartY1
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvas(70)
        ChartY1 = YCanvas(45)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(15)
        sData = sData + " M " + Convert.ToString(ChartX1, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " + Convert.ToString(ChartX2, CultureInfo.InvariantCulture) + "," + Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        ' The call is repeated with start and end swapped, so whatever DrawLineArrow draws at one
        ' end also appears at the other end of the dimension line.
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        p.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(p)
        lbl = New Label
        lbl.Content = "Crest Length"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
        lbl.FontSize = FntSize
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        SZ = lbl.DesiredSize
        ChartX1 = XCanvas(70)
        ChartY1 = YCanvas(41)
        Canvas.SetLeft(lbl, ChartX1 - 0 * SZ.Width)
        ' Both offset factors are zero, so the label's top-left corner sits exactly at (70, 41),
        ' just right of the dimension line.
        Canvas.SetTop(lbl, ChartY1 + 0 * SZ.Height)
        CanvasCu.Children.Add(lbl)

        'Draw Plan label
        lbl = New Label
        lbl.Content = "Plan"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        ' The title is twice the base size: 2 × 12 = 24.
        lbl.FontSize = 2 * FntSize
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        SZ = lbl.DesiredSize
        ChartX1 = XCanvas(50)
        ChartY1 = YCanvas(2)
        ' The title is centred on x 50, and its bottom edge rests on y 2. For example, a label 60
        ' wide and 30 tall gets left = X(50) − 30 and top = Y(2) − 30.
        Canvas.SetLeft(lbl, ChartX1 - 0.5 * SZ.Width)
        Canvas.SetTop(lbl, ChartY1 - 1 * SZ.Height)
        CanvasCu.Children.Add(lbl)
    End Sub
End Class
