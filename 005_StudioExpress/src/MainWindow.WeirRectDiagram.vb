' Draws a fixed diagram of a rectangular weir opening onto CanvasWr and titles it as sharp- or
' broad-crested according to WrType(WrNo). PlotWrRectDiagram clears the canvas and sets the shared
' xMin/xMax and yMin/yMax fields. Each shape group maps literal diagram coordinates through
' XCanvasWr and YCanvasWr into the shared SpanStart/SpanEnd fields, then appends move and line
' commands to the shared sData string. DrawLineArrow is called on those same coordinates, and
' Geometry.Parse then turns sData into one Path per group. Labels are measured first so their size
' can anchor them beside the shapes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' All coordinates are literals, so only the title text depends on WrType(WrNo).
    ''' </summary>
    Private Sub PlotWrRectDiagram()
        Dim linePath As Path
        Dim myLabel As Label
        Dim labelSize As Size
        Dim labelFontSize As Double = 12

        linePath = New Path

        ' Clearing first keeps repeated calls from stacking duplicate shapes and labels.
        CanvasWr.Children.Clear()

        ' These are set before the first XCanvasWr or YCanvasWr call. Every literal coordinate
        ' below lies inside these ranges: x runs from 19 to 80 and y from 2 to 46.
        yMax = 60 : yMin = 0
        xMax = 100 : xMin = 0

        linePath = New Path
        sData = ""
        ' Draws a horizontal line across the opening at y 35, from x 30 to x 70, matching the
        ' inner walls of the outline drawn later.
        linePath.Stroke = HGLBrush
        linePath.StrokeThickness = 3
        SpanStartX = XCanvasWr(30) : SpanStartY = YCanvasWr(35)
        SpanEndX = XCanvasWr(70) : SpanEndY = SpanStartY
        ' Invariant culture keeps a period as the decimal separator. In a comma-decimal culture a
        ' value such as 12,5 would run into the comma between X and Y, and Geometry.Parse would
        ' read the wrong numbers.
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' Parse reads sData once, so it must come after every segment and arrow call for the
        ' group. Each group starts with a new Path and an emptied sData so strokes, fills and
        ' segments don't carry over.
        linePath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasWr.Children.Add(linePath)

        linePath = New Path
        sData = ""
        linePath.Stroke = HGLBrush
        linePath.StrokeThickness = 4
        linePath.Fill = HGLBrush
        ' Draws a vertical from y 36.25 to y 46 at x 50. No M or L text is appended for this path,
        ' so its geometry is whatever sData holds once DrawLineArrow returns.
        SpanStartX = XCanvasWr(50) : SpanStartY = YCanvasWr(36.25)
        SpanEndX = SpanStartX : SpanEndY = YCanvasWr(46)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        linePath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasWr.Children.Add(linePath)

        linePath = New Path
        sData = ""
        linePath.Stroke = HGLBrush
        linePath.StrokeThickness = 1
        ' Draws two short stacked strokes under the y 35 line: 45–55 at y 34, then a narrower
        ' 47–53 at y 33. Both sit in one path through a second M command.
        SpanStartX = XCanvasWr(45) : SpanStartY = YCanvasWr(34)
        SpanEndX = XCanvasWr(55) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasWr(47) : SpanStartY = YCanvasWr(33)
        SpanEndX = XCanvasWr(53) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        linePath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasWr.Children.Add(linePath)

        linePath = New Path
        sData = ""
        linePath.Stroke = Brushes.DarkSlateGray
        linePath.StrokeThickness = 3
        ' Draws one open polyline: (20,40) to (30,40), down to (30,25), along to (70,25), up to
        ' (70,40), out to (80,40). Each L continues from the previous end, so only the coordinate
        ' that changes is reassigned and SpanEndY carries over.
        SpanStartX = XCanvasWr(20) : SpanStartY = YCanvasWr(40)
        SpanEndX = XCanvasWr(30) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasWr(30) : SpanEndY = YCanvasWr(25)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasWr(70) : sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasWr(70) : SpanEndY = YCanvasWr(40) : sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasWr(80) : sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)


        linePath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasWr.Children.Add(linePath)

        linePath = New Path
        sData = ""
        linePath.Stroke = Brushes.DimGray
        linePath.StrokeThickness = 1
        linePath.Fill = Brushes.DimGray
        ' Draws a leader from x 20 to x 29 at crest level y 25. The arrow call swaps start and
        ' end, so it is given (29,25) as its first point and (20,25) as its second.
        SpanStartX = XCanvasWr(20) : SpanStartY = YCanvasWr(25)
        SpanEndX = XCanvasWr(29) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        linePath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasWr.Children.Add(linePath)

        myLabel = New Label
        myLabel.Content = "Crest Elevation"
        myLabel.Foreground = Brushes.DimGray
        myLabel.FontFamily = New FontFamily("Arial")
        myLabel.FontSize = 14

        ' Measuring with unbounded space fills DesiredSize before layout. Without it the size
        ' reads as zero and the offsets below would not move the label.
        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSize = myLabel.DesiredSize

        ' Subtracting the full width puts the label's right edge at x 19, just past the leader,
        ' and half the height centres it on y 25. For a label 100 by 26 pixels, Left is the anchor
        ' minus 100 and Top is the anchor minus 13.
        SpanStartX = XCanvasWr(19) : SpanStartY = YCanvasWr(25)
        Canvas.SetLeft(myLabel, SpanStartX - 1 * labelSize.Width)
        Canvas.SetTop(myLabel, SpanStartY - 0.5 * labelSize.Height)
        CanvasWr.Children.Add(myLabel)

        linePath = New Path
        sData = ""
        linePath.Stroke = Brushes.DimGray
        linePath.StrokeThickness = 1
        linePath.Fill = Brushes.DimGray
        ' Draws an extension line from x 72 to x 80 at crest level. In the same path it adds a
        ' vertical dimension line at x 79 from y 26 to y 39, one unit inside the crest at 25 and
        ' the wall top at 40.
        SpanStartX = XCanvasWr(72) : SpanStartY = YCanvasWr(25)
        SpanEndX = XCanvasWr(80) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasWr(79) : SpanStartY = YCanvasWr(26)
        SpanEndX = SpanStartX : SpanEndY = YCanvasWr(39)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' The same segment is passed twice, once as given and once with its ends swapped.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        linePath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasWr.Children.Add(linePath)

        myLabel = New Label
        myLabel.Content = "Total Depth"
        myLabel.Foreground = Brushes.DimGray
        myLabel.FontFamily = New FontFamily("Arial")
        myLabel.FontSize = 14

        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSize = myLabel.DesiredSize

        ' y 32.5 is the midpoint of 26 and 39. With a zero width factor, the label's left edge
        ' sits on the dimension line at x 79 and the text extends right.
        SpanStartX = XCanvasWr(79) : SpanStartY = YCanvasWr(32.5)
        Canvas.SetLeft(myLabel, SpanStartX - 0 * labelSize.Width)
        Canvas.SetTop(myLabel, SpanStartY - 0.5 * labelSize.Height)
        CanvasWr.Children.Add(myLabel)

        linePath = New Path
        sData = ""
        linePath.Stroke = Brushes.DimGray
        linePath.StrokeThickness = 1
        linePath.Fill = Brushes.DimGray
        ' Draws ticks at x 30 and x 70 from y 20 to 24, then a dimension line at y 21 from 31 to
        ' 69, inset one unit from each tick.
        SpanStartX = XCanvasWr(30) : SpanStartY = YCanvasWr(20)
        SpanEndX = SpanStartX : SpanEndY = YCanvasWr(24)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasWr(70) : SpanStartY = YCanvasWr(20)
        SpanEndX = SpanStartX : SpanEndY = YCanvasWr(24)
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasWr(31) : SpanStartY = YCanvasWr(21)
        SpanEndX = XCanvasWr(69) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' As with the depth line, the arrow helper gets this segment in both directions.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        linePath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasWr.Children.Add(linePath)

        myLabel = New Label
        myLabel.Content = "Crest Length"
        myLabel.Foreground = Brushes.DimGray
        myLabel.FontFamily = New FontFamily("Arial")
        myLabel.FontSize = 14

        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSize = myLabel.DesiredSize

        ' x 50 is midway between the ticks at 30 and 70. Half-width and half-height offsets centre
        ' the label on (50,19), just below the dimension line.
        SpanStartX = XCanvasWr(50) : SpanStartY = YCanvasWr(19)
        Canvas.SetLeft(myLabel, SpanStartX - 0.5 * labelSize.Width)
        Canvas.SetTop(myLabel, SpanStartY - 0.5 * labelSize.Height)
        CanvasWr.Children.Add(myLabel)

        myLabel = New Label
        ' Only types 1 and 2 set text. Any other value leaves Content unset, and the empty label
        ' is still measured and added.
        Select Case WrType(WrNo)
            Case 1
                myLabel.Content = "Rectangular Sharp-Crested Weir"
            Case 2
                myLabel.Content = "Rectangular Broad-Crested Weir"
        End Select
        myLabel.Foreground = Brushes.DimGray
        myLabel.FontFamily = New FontFamily("Arial Bold")
        myLabel.FontSize = 24

        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSize = myLabel.DesiredSize

        ' Subtracting the full height puts the title's bottom edge on y 3.
        SpanStartX = XCanvasWr(50) : SpanStartY = YCanvasWr(3)
        Canvas.SetLeft(myLabel, SpanStartX - 0.5 * labelSize.Width)
        Canvas.SetTop(myLabel, SpanStartY - 1 * labelSize.Height)
        CanvasWr.Children.Add(myLabel)

        myLabel = New Label
        myLabel.Content = "Looking upstream"
        myLabel.Foreground = Brushes.DimGray
        myLabel.FontFamily = New FontFamily("Arial Italic")
        myLabel.FontSize = 10

        myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSize = myLabel.DesiredSize

        ' This subtitle is centred on y 2, one unit from the title's bottom edge, so moving either
        ' anchor can make the two labels overlap.
        SpanStartX = XCanvasWr(50) : SpanStartY = YCanvasWr(2)
        Canvas.SetLeft(myLabel, SpanStartX - 0.5 * labelSize.Width)
        Canvas.SetTop(myLabel, SpanStartY - 0.5 * labelSize.Height)
        CanvasWr.Children.Add(myLabel)


    End Sub

End Class
