' Draws a fixed schematic of scour below a culvert outlet onto CanvasCu. It includes a filled
' culvert block, a bed profile with a curved scour hole, two HGLBrush curves with a short arrow,
' and dimension lines labelled drop height, scour length, location and maximum depth. Each shape
' is built as a path-markup string in the shared field sData from points in a 0–100 by 0–60 space
' passed through XCanvas and YCanvas, then parsed with Geometry.Parse. Points pass through the
' shared fields ChartX1, ChartY1, ChartX2 and ChartY2, and several segments reuse values left by
' the step before, so statement order matters. Labels are measured before placement so they can be
' centred or aligned on their anchor point.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.Windows.Markup
Imports C1.WPF
Imports System.Math
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' Every coordinate below is a literal, so the drawing does not depend on input values.
    ''' </summary>
    Private Sub PlotCulvScourDiagram()
        Dim ctrlX, ctrlY As Single
        Dim LBMPath As New Path
        Dim genLabel As Label
        Dim strokeWidth As Double = 12.0
        Dim tmpPath As Path
        Dim sizetext As Size
        ' Clearing first makes a repeated call replace the picture instead of stacking a second
        ' copy on top.
        CanvasCu.Children.Clear()
        ' CanvasRatio is refreshed only once the grid has a nonzero laid-out size; before layout
        ' both actual sizes are 0, the previous value is kept and no division by a zero width
        ' happens.
        If CulvPlotgd.ActualHeight > 0 And CulvPlotgd.ActualWidth > 0 Then
            CanvasRatio = CulvPlotgd.ActualHeight / CulvPlotgd.ActualWidth
        End If
        ' These bounds are set in shared fields before any XCanvas or YCanvas call; all literal
        ' points below lie inside them except one curve control point at y = -5.
        xMax = 100
        xMin = 0
        yMax = 60
        yMin = 0

        ' First HGLBrush curve runs from (30,45) down to level 35 at x=45, then straight on to
        ' x=90; its control point has the start's y, so the curve leaves the start horizontally.
        tmpPath = New Path
        tmpPath.StrokeThickness = 3.0
        tmpPath.Stroke = HGLBrush
        ChartX1 = XCanvas(30)
        ChartY1 = YCanvas(45)
        ' InvariantCulture keeps "." as the decimal mark; with a comma-decimal culture the numbers
        ' would run into the "," coordinate separator and Geometry.Parse would misread or reject
        ' the string.
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(45)
        ChartY2 = YCanvas(35)
        ctrlX = XCanvas(40)
        ctrlY = ChartY1
        ' In the Q command the control point comes first, then the end point.
        sData = sData & " Q " & Convert.ToString(ctrlX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ctrlY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(90)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        tmpPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(tmpPath)
        ' Second HGLBrush curve from (30,40) to (38,35), also starting horizontally, then a
        ' straight line back to x=30 at level 35.
        tmpPath = New Path
        tmpPath.StrokeThickness = 3.0
        tmpPath.Stroke = HGLBrush
        ChartX1 = XCanvas(30)
        ChartY1 = YCanvas(40)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(38)
        ChartY2 = YCanvas(35)
        ctrlX = XCanvas(35)
        ctrlY = ChartY1
        sData = sData & " Q " & Convert.ToString(ctrlX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ctrlY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(30)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        tmpPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(tmpPath)
        ' Horizontal line at level 32.5 from x=80 to x=87; DrawLineArrow takes both x values
        ' first, then both y values, here with the end point (87) given before the start (80).
        LBMPath = New Path
        sData = ""
        LBMPath.Stroke = HGLBrush
        LBMPath.StrokeThickness = 3.0
        ChartX1 = XCanvas(80)
        ChartY1 = YCanvas(32.5)
        ChartX2 = XCanvas(87)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        LBMPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(LBMPath)

        ' Bed profile: flat at level 40 under the culvert, a vertical drop at x=30 to level 30, a
        ' curved scour hole back up to level 30 at x=80, then flat to x=90.
        tmpPath = New Path
        tmpPath.Stroke = Brushes.DarkGoldenrod
        tmpPath.StrokeThickness = 3.0
        ChartX1 = XCanvas(10)
        ChartY1 = YCanvas(40)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ChartY2 = ChartY1
        ChartX2 = XCanvas(30)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvas(30)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(80)
        ' The control point lies below yMin. With both ends at y=30 and control y=-5, the lowest
        ' point is at t=0.5: y = 0.25·30 + 0.5·(-5) + 0.25·30 = 12.5 and x = 0.25·30 + 0.5·45 +
        ' 0.25·80 = 50. The Location and Max. Depth dimensions are drawn to this point.
        ctrlY = YCanvas(-5)
        ctrlX = XCanvas(45)
        sData = sData & " Q " & Convert.ToString(ctrlX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ctrlY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(90)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        tmpPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(tmpPath)

        ' Culvert block spanning x 10–30 and levels 40–50; its right edge at x=30 lines up with
        ' the bed drop and the start of both HGLBrush curves. The final L back to the start closes
        ' the outline, and the fill covers the rectangle.
        tmpPath = New Path
        tmpPath.StrokeThickness = 3.0
        tmpPath.Stroke = CulvBrush
        tmpPath.Fill = CulvBrush
        ChartX1 = XCanvas(10)
        ChartY1 = YCanvas(50)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ChartY2 = ChartY1
        ChartX2 = XCanvas(30)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvas(40)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = ChartX1
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        tmpPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(tmpPath)


        ' Fill has no visible effect on these straight segments, which enclose no area.
        LBMPath = New Path
        sData = ""
        LBMPath.Stroke = Brushes.DimGray
        LBMPath.StrokeThickness = 1.0
        LBMPath.Fill = Brushes.DimGray

        ChartX1 = XCanvas(30)
        ChartY1 = YCanvas(24)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(5)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The second extension line at x=80 reuses ChartY1 (24) and ChartY2 (5) from the first
        ' one, so those two must not change in between.
        ChartX1 = XCanvas(80)
        ChartX2 = ChartX1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The dimension line at level 6 is inset one unit from each extension line (31 to 79).
        ChartY1 = YCanvas(6)
        ChartY2 = ChartY1
        ChartX1 = XCanvas(31)
        ChartX2 = XCanvas(79)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' This is called once with each endpoint order, as for every two-ended dimension line
        ' here; the single leader at x=84 uses one call.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        LBMPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(LBMPath)
        genLabel = New Label
        genLabel.Content = "Scour Length"
        genLabel.Foreground = Brushes.DimGray
        genLabel.FontFamily = New FontFamily("Arial")
        genLabel.FontSize = 12
        ' Measuring with unbounded size fills DesiredSize before the label is laid out, when
        ' ActualWidth would still be 0; left = x − 0.5·width then centres it on x=55.
        genLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizetext = genLabel.DesiredSize
        ChartX1 = XCanvas(55)
        ChartY1 = YCanvas(6)
        Canvas.SetLeft(genLabel, ChartX1 - 0.5 * sizetext.Width)
        ' The width and height multipliers choose alignment: 0 puts the left or top edge on the
        ' point, 0.5 centres and 1 puts the right or bottom edge there. Here the top edge sits on
        ' level 6.
        Canvas.SetTop(genLabel, ChartY1 + 0 * sizetext.Height)
        CanvasCu.Children.Add(genLabel)

        LBMPath = New Path
        sData = ""
        LBMPath.Stroke = Brushes.DimGray
        LBMPath.StrokeThickness = 1.0
        LBMPath.Fill = Brushes.DimGray
        ' The tick at x=50 marks the deepest point of the scour curve. The horizontal line from 31
        ' to 49 measures from the drop face at x=30 to that point.
        ChartX1 = XCanvas(50)
        ChartX2 = ChartX1
        ChartY1 = YCanvas(11)
        ChartY2 = YCanvas(8)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY1 = YCanvas(9)
        ChartY2 = ChartY1
        ChartX1 = XCanvas(31)
        ChartX2 = XCanvas(49)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        LBMPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(LBMPath)
        genLabel = New Label
        genLabel.Content = "Location"
        genLabel.Foreground = Brushes.DimGray
        genLabel.FontFamily = New FontFamily("Arial")
        genLabel.FontSize = 12
        genLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizetext = genLabel.DesiredSize
        ChartX1 = XCanvas(40)
        ChartY1 = YCanvas(12)
        Canvas.SetLeft(genLabel, ChartX1 - 0.5 * sizetext.Width)
        Canvas.SetTop(genLabel, ChartY1 + 0 * sizetext.Height)
        CanvasCu.Children.Add(genLabel)

        LBMPath = New Path
        sData = ""
        LBMPath.Stroke = Brushes.DimGray
        LBMPath.StrokeThickness = 1.0
        LBMPath.Fill = Brushes.DimGray
        ' The reference line at level 30 matches the bed level on both sides of the hole. The
        ' vertical from 29 down to 13 stops just short of the curve bottom at 12.5.
        ChartY1 = YCanvas(30)
        ChartY2 = ChartY1
        ChartX1 = XCanvas(35)
        ChartX2 = XCanvas(75)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY1 = YCanvas(29)
        ChartY2 = YCanvas(13)
        ChartX1 = XCanvas(50)
        ChartX2 = ChartX1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        LBMPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(LBMPath)
        genLabel = New Label
        genLabel.Content = "Max. Depth"
        genLabel.Foreground = Brushes.DimGray
        genLabel.FontFamily = New FontFamily("Arial")
        genLabel.FontSize = 12
        genLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizetext = genLabel.DesiredSize
        ChartX1 = XCanvas(50)
        ChartY1 = YCanvas(21)
        ' Left edge on x=50 and vertical centre at 21, the midpoint of 29 and 13, so the label
        ' sits beside the depth arrow.
        Canvas.SetLeft(genLabel, ChartX1 - 0 * sizetext.Width)
        Canvas.SetTop(genLabel, ChartY1 - 0.5 * sizetext.Height)
        CanvasCu.Children.Add(genLabel)

        LBMPath = New Path
        sData = ""
        LBMPath.Stroke = Brushes.DimGray
        LBMPath.StrokeThickness = 1.0
        LBMPath.Fill = Brushes.DimGray
        ' The reference line at level 30 stops at x=29, just before the drop face. The vertical at
        ' x=20 spans from the culvert floor (40) to the bed (30), inset one unit at each end.
        ChartY1 = YCanvas(30)
        ChartY2 = ChartY1
        ChartX1 = XCanvas(19)
        ChartX2 = XCanvas(29)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY1 = YCanvas(39)
        ChartY2 = YCanvas(31)
        ChartX1 = XCanvas(20)
        ChartX2 = ChartX1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        LBMPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(LBMPath)
        genLabel = New Label
        genLabel.Content = "Drop Height"
        genLabel.Foreground = Brushes.DimGray
        genLabel.FontFamily = New FontFamily("Arial")
        genLabel.FontSize = 12
        genLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizetext = genLabel.DesiredSize
        ChartX1 = XCanvas(20)
        ChartY1 = YCanvas(35)
        ' Multiplier 1 right-aligns the label on x=20, so it ends at the arrow instead of
        ' overlapping it.
        Canvas.SetLeft(genLabel, ChartX1 - 1 * sizetext.Width)
        Canvas.SetTop(genLabel, ChartY1 - 0.5 * sizetext.Height)
        CanvasCu.Children.Add(genLabel)

        LBMPath = New Path
        sData = ""
        LBMPath.Stroke = Brushes.DimGray
        LBMPath.StrokeThickness = 1.0
        LBMPath.Fill = Brushes.DimGray
        ' Leader for the bed label: an arrowed vertical at x=84 from just below the bed level (30)
        ' to 25, then a short horizontal toward the label at 86.5.
        ChartY1 = YCanvas(29)
        ChartY2 = YCanvas(25)
        ChartX1 = XCanvas(84)
        ChartX2 = ChartX1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        ' The M command starts a separate figure at the top of the leader, so the horizontal stub
        ' is not joined into the arrowed segment.
        ChartX2 = XCanvas(84)
        sData = sData & " M " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(86)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        LBMPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(LBMPath)
        genLabel = New Label
        ' vbCr splits the text over two lines; DesiredSize then covers both, and the label is
        ' centred on level 25 using that height.
        genLabel.Content = "Orig. Ground /" & vbCr & "Channel Bottom"
        genLabel.Foreground = Brushes.DimGray
        genLabel.FontFamily = New FontFamily("Arial")
        genLabel.FontSize = 12
        genLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizetext = genLabel.DesiredSize
        ChartX1 = XCanvas(86.5)
        ChartY1 = YCanvas(25)
        Canvas.SetLeft(genLabel, ChartX1 - 0 * sizetext.Width)
        Canvas.SetTop(genLabel, ChartY1 - 0.5 * sizetext.Height)
        CanvasCu.Children.Add(genLabel)

        genLabel = New Label
        genLabel.Content = "Culvert"
        genLabel.Foreground = Brushes.DimGray
        genLabel.FontFamily = New FontFamily("Arial")
        genLabel.FontSize = 14
        genLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizetext = genLabel.DesiredSize
        ' Centred at (20,45), the middle of the culvert block drawn above.
        ChartX1 = XCanvas(20)
        ChartY1 = YCanvas(45)
        Canvas.SetLeft(genLabel, ChartX1 - 0.5 * sizetext.Width)
        Canvas.SetTop(genLabel, ChartY1 - 0.5 * sizetext.Height)
        CanvasCu.Children.Add(genLabel)


        genLabel = New Label
        genLabel.Content = "Scour Geometry Profile"
        genLabel.Foreground = Brushes.DimGray
        ' The title's top-left corner is placed at (55,55), since both multipliers below are 0.
        genLabel.FontFamily = New FontFamily("Arial Bold")
        genLabel.FontSize = 24
        genLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sizetext = genLabel.DesiredSize
        ChartX1 = XCanvas(55)
        ChartY1 = YCanvas(55)
        Canvas.SetLeft(genLabel, ChartX1 - 0 * sizetext.Width)
        Canvas.SetTop(genLabel, ChartY1 - 0 * sizetext.Height)
        CanvasCu.Children.Add(genLabel)

    End Sub

End Class
