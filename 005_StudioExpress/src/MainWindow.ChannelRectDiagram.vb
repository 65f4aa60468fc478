' Draws a fixed schematic of a rectangular channel cross-section on CanvasCh, using only literal
' coordinates, so every call produces the same figure. The method clears the canvas and sets the
' plot extents. It then builds each feature as a WPF Path whose geometry is path-markup text
' collected in the shared sData field, with points converted by XCanvasCh and YCanvasCh. Measured
' Labels are added between the paths. The shared SpanStart/SpanEnd fields carry each point into
' the string and into DrawLineArrow, so they must be set before each append or call.
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Plot Cross Section"

    Private Sub PlotChRectDiagram()

        Dim nPenWidth As Double = 12
        Dim path As New System.Windows.Shapes.Path
        ' Clearing first keeps repeated calls from stacking copies of the diagram. Children added
        ' later are drawn over earlier ones at equal z-index.
        CanvasCh.Children.Clear()

        ' The extents are assigned before any XCanvasCh or YCanvasCh call below. Every literal
        ' coordinate used afterwards lies inside 0 to 100 by 0 to 60.
        yMax = 60.0
        yMin = 0.0
        xMax = 100.0
        xMin = 0.0

        'Water Prism
        path = New System.Windows.Shapes.Path
        ' Water surface: a single segment at height 35 between the channel walls at x 30 and 70.
        sData = ""
        path.Stroke = HGLBrush
        path.StrokeThickness = 3
        SpanStartX = XCanvasCh(30)
        SpanStartY = YCanvasCh(35)
        SpanEndX = XCanvasCh(70)
        SpanEndY = SpanStartY
        ' The invariant culture always writes '.' as the decimal separator. In a culture that uses
        ' ',', the comma between x and y would be misread by Geometry.Parse.
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        path.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(path)

        ' Draw D
        path = New System.Windows.Shapes.Path
        ' sData is reset and nothing is appended after DrawLineArrow, so this path's geometry is
        ' only what that call leaves in sData.
        sData = ""
        path.Stroke = HGLBrush
        path.StrokeThickness = 4
        path.Fill = HGLBrush
        ' The vertical arrow at x 50 starts at 36.25, just above the water line at 35, and ends at
        ' 46, above the bank tops at 40.
        SpanStartX = XCanvasCh(50)
        SpanStartY = YCanvasCh(36.25)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasCh(46)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        path.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(path)

        ' Draw hcrit
        path = New System.Windows.Shapes.Path
        sData = ""
        path.Stroke = HGLBrush
        path.StrokeThickness = 1
        ' Two stacked short strokes sit just under the water line: x 45 to 55 at height 34, and
        ' the narrower 47 to 53 at height 33.
        SpanStartX = XCanvasCh(45)
        SpanStartY = YCanvasCh(34)
        SpanEndX = XCanvasCh(55)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasCh(47)
        SpanStartY = YCanvasCh(33)
        SpanEndX = XCanvasCh(53)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        path.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(path)


        'Channel
        path = New System.Windows.Shapes.Path
        sData = ""
        path.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        path.StrokeThickness = 3
        ' Channel outline as one continuous polyline: left bank 20 to 30 at height 40, down the
        ' wall to 25, across the bed to x 70, up to 40, then the right bank out to 80.
        SpanStartX = XCanvasCh(20)
        SpanStartY = YCanvasCh(40)
        SpanEndX = XCanvasCh(30)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(30)
        SpanEndY = YCanvasCh(25)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(70)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(70)
        SpanEndY = YCanvasCh(40)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(80)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        path.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(path)

        ' Draw Depth D
        path = New System.Windows.Shapes.Path
        sData = ""
        path.Stroke = System.Windows.Media.Brushes.DimGray
        path.StrokeThickness = 1
        path.Fill = System.Windows.Media.Brushes.DimGray
        ' Leader for the invert ends at x 29, one unit short of the wall at 30, so it does not
        ' overlap the outline.
        SpanStartX = XCanvasCh(20)
        SpanStartY = YCanvasCh(25)
        SpanEndX = XCanvasCh(29)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' Arguments are passed end-first, so DrawLineArrow receives the segment running from x 29
        ' back to x 20.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        path.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(path)

        ' Draw Invert Elevation Label
        Dim ELabel As System.Windows.Controls.Label
        ELabel = New System.Windows.Controls.Label
        ELabel.Content = "Invert Elevation"
        ELabel.Foreground = System.Windows.Media.Brushes.DimGray
        ELabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
        ELabel.FontSize = 14
        ' Measuring with unbounded size gives DesiredSize its natural value before layout. The
        ' placement below needs that size, because Canvas.SetLeft and SetTop position the label's
        ' top-left corner.
        ELabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim XLabelSize As System.Windows.Size
        XLabelSize = ELabel.DesiredSize
        SpanStartX = XCanvasCh(19)
        SpanStartY = YCanvasCh(25)
        ' Subtracting the full width puts the label's right edge at x 19, just left of the leader.
        ' Subtracting half the height centres it on height 25.
        System.Windows.Controls.Canvas.SetLeft(ELabel, SpanStartX - 1 * XLabelSize.Width)
        System.Windows.Controls.Canvas.SetTop(ELabel, SpanStartY - 0.5 * XLabelSize.Height)
        CanvasCh.Children.Add(ELabel)


        path = New System.Windows.Shapes.Path
        sData = ""
        path.Stroke = System.Windows.Media.Brushes.DimGray
        path.StrokeThickness = 1
        path.Fill = System.Windows.Media.Brushes.DimGray
        ' Total-depth dimension: a tick from x 72 to 80 at the bed height of 25, and a vertical
        ' line at x 79 from 26 to 39. That spans the 15-unit wall height from 25 to 40, with a
        ' one-unit gap at each end.
        SpanStartX = XCanvasCh(72)
        SpanStartY = YCanvasCh(25)
        SpanEndX = XCanvasCh(80)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasCh(79)
        SpanStartY = YCanvasCh(26)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasCh(39)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' DrawLineArrow is called twice with start and end swapped, once for each direction along
        ' the same line.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        path.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(path)
        ' Draw Total Depth Label
        ELabel = New System.Windows.Controls.Label
        ELabel.Content = "Total Depth"
        ELabel.Foreground = System.Windows.Media.Brushes.DimGray
        ELabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
        ELabel.FontSize = 14
        ELabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        XLabelSize = ELabel.DesiredSize
        SpanStartX = XCanvasCh(79)
        SpanStartY = YCanvasCh(32.5)
        ' A factor of 0 puts the label's left edge on the dimension line at x 79, centred
        ' vertically at height 32.5.
        System.Windows.Controls.Canvas.SetLeft(ELabel, SpanStartX - 0 * XLabelSize.Width)
        System.Windows.Controls.Canvas.SetTop(ELabel, SpanStartY - 0.5 * XLabelSize.Height)
        CanvasCh.Children.Add(ELabel)

        'Bottom Width Path
        path = New System.Windows.Shapes.Path
        sData = ""
        path.Stroke = System.Windows.Media.Brushes.DimGray
        path.StrokeThickness = 1
        path.Fill = System.Windows.Media.Brushes.DimGray
        ' Bottom-width dimension: extension ticks at the walls (x 30 and 70) from height 20 to 24.
        ' A line between them runs from 31 to 69 at height 21, one unit inside each tick.
        SpanStartX = XCanvasCh(30)
        SpanStartY = YCanvasCh(20)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasCh(24)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(70)
        SpanStartY = YCanvasCh(20)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasCh(24)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(31)
        SpanStartY = YCanvasCh(21)

        SpanEndX = XCanvasCh(69)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        path.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(path)
        ' Draw Bottom Width Label
        ELabel = New System.Windows.Controls.Label
        ELabel.Content = "Bottom Width"
        ELabel.Foreground = System.Windows.Media.Brushes.DimGray
        ELabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
        ELabel.FontSize = 14
        ELabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        XLabelSize = ELabel.DesiredSize
        SpanStartX = XCanvasCh(50)
        SpanStartY = YCanvasCh(19)
        ' Half the measured width and height are subtracted, so the label is centred on the point
        ' (50, 19), below the dimension line.
        System.Windows.Controls.Canvas.SetLeft(ELabel, SpanStartX - 0.5 * XLabelSize.Width)
        System.Windows.Controls.Canvas.SetTop(ELabel, SpanStartY - 0.5 * XLabelSize.Height)
        CanvasCh.Children.Add(ELabel)

        ' Draw Lable Text
        ELabel = New System.Windows.Controls.Label
        ELabel.Content = "Rectangular Channel"
        ELabel.Foreground = System.Windows.Media.Brushes.DimGray
        ' This label has no Canvas.SetTop offset limit beyond its own height: the full height is
        ' subtracted so its bottom edge sits at height 3, centred horizontally at x 50.
        ELabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        ELabel.FontSize = 24
        ELabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        XLabelSize = ELabel.DesiredSize
        SpanStartX = XCanvasCh(50)
        SpanStartY = YCanvasCh(3)
        System.Windows.Controls.Canvas.SetLeft(ELabel, SpanStartX - 0.5 * XLabelSize.Width)
        System.Windows.Controls.Canvas.SetTop(ELabel, SpanStartY - 1 * XLabelSize.Height)
        CanvasCh.Children.Add(ELabel)


    End Sub

#End Region

End Class
