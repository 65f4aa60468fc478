' Draws a fixed, labelled cross-section of a parabolic channel on CanvasCh. The method clears the
' canvas and sets the diagram bounds to 0–100 by 0–60, then converts every position through
' XCanvasCh and YCanvasCh. Each figure is a WPF Path whose geometry is built as a path-markup
' string in sData and parsed with Geometry.Parse. Labels are measured first and then placed with
' Canvas.SetLeft and Canvas.SetTop. The curve follows h = a·w² with a top width of 40, so it spans
' x 30 to 70 and y 15 to 45; every other shape is placed at hand-picked coordinates around it.
Imports System.Math
Imports System.IO
Imports System.Type
Imports System.Convert
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports C1.C1Excel
Imports Microsoft.Office.Interop
Imports Microsoft.Office
Imports RibbonControlsLibrary
Imports Microsoft.Win32
Imports C1.WPF.C1Chart
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window


    'Parabolic Channel
    Private Sub PlotChParabolicDiagram()

        Dim label As Label
        ' This size is shared by the three dimension labels; the title sets its own size of 24.
        Dim activeFontSize As Double = 14

        Dim constructionPath As New System.Windows.Shapes.Path

        ' Clearing first means repeated calls redraw the diagram instead of stacking copies on top
        ' of the earlier children.
        CanvasCh.Children.Clear()

        ' The bounds are set before any XCanvasCh or YCanvasCh call, and every diagram coordinate
        ' used below stays within x 20–80 and y 3–53.
        yMax = 60
        yMin = 0
        xMax = 100
        xMin = 0

        'parable definition

        Dim a As Single
        Dim topWidth, widthAtH As Single
        Dim N As Single
        Dim dW, widthStep As Single

        Dim tmpSize As Size

        'PARABLE EQUATION: 
        '                   h = (c/W^2)*widthAtH^2
        '
        '               WHERE:
        '                   h = height    relative to top width
        '                   widthAtH = width at h       (halfWidth)
        '                   W = top width
        '                   c = 120 ft   (shown in flumes # of examples)
        '
        '
        '               IF a = (c/W^2)
        '                   h = a*widthAtH^2

        topWidth = 40
        ' a = 120 / 40² = 0.075, so at the half-width ±20 the curve rises 0.075·400 = 30 above its
        ' vertex; with the +15 offset used below, it runs from y 15 at the centre to y 45 at the
        ' banks.
        a = 120 / (topWidth ^ 2)

        'NUMBER OF DIVISIONS SHOWN IS AN INTENDED DEPENDANT PARAMETER WHEN OPTIONS COMPLETE AND LINKED.

        N = 30
        widthAtH = -0.5 * topWidth
        ' dW = 20 shifts w from −20..20 to 0..40, and the extra +30 used below places the channel
        ' between x 30 and x 70 with its vertex at x 50.
        dW = -1 * widthAtH    'Will be used to translate X values to origin 0,0 for simplification

        'ERROR FIX ---- MAY BE OBSOLETE AT COMPLETION

        widthStep = topWidth / (N - 1)
        ' widthStep = 40/29 ≈ 1.3793, so 30 points cover 29 intervals; stepping back one step
        ' first makes the first single-step addition land exactly on w = −20.
        widthAtH = widthAtH - widthStep

        N = 2
        ' N is reused here as a step count: −21.379 + 2·1.379 gives w ≈ −18.621, the second point
        ' of the curve, so x ≈ 31.38 and y ≈ 0.075·346.7 + 15 ≈ 41.0.
        widthAtH = widthAtH + widthStep * N

        SpanStartX = XCanvasCh((widthAtH + dW + 30))
        SpanStartY = YCanvasCh(a * widthAtH ^ 2 + 15)

        N = 27
        ' 27 more steps reach w ≈ +18.621, the mirror of the start point, so y is again ≈ 41.0 and
        ' the segment drawn is horizontal, ending just inside the banks.
        widthAtH = widthAtH + widthStep * N

        SpanEndX = XCanvasCh((widthAtH + dW + 30))
        SpanEndY = YCanvasCh(a * widthAtH ^ 2 + 15)

        'CALL LINE TO CREATE CHANNEL LINING

        'DRAWS CHANNEL BED


        'Code to draw channel line.
        constructionPath = New System.Windows.Shapes.Path
        ' sData is not declared in this method; it is cleared before each new path so the previous
        ' figure's segments are not parsed into the next one.
        sData = ""

        constructionPath.Stroke = HGLBrush
        constructionPath.StrokeThickness = 3

        ' Invariant culture keeps the decimal separator a dot, which path markup needs; under a
        ' comma-decimal culture the x,y pairs would be misread. M starts a figure and L draws a
        ' line to the next point.
        sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        constructionPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(constructionPath)

        constructionPath = New System.Windows.Shapes.Path
        sData = ""
        constructionPath.Stroke = HGLBrush
        constructionPath.StrokeThickness = 4
        constructionPath.Fill = HGLBrush

        'TOTAL DEPTH LINE.

        SpanStartX = XCanvasCh(50)
        ' This vertical leader at x 50 runs from y 42.25, just above the ≈41.0 line, up to y 52;
        ' these points go only to DrawLineArrow, and sData is not extended with them.
        SpanStartY = YCanvasCh(42.25)

        SpanEndX = SpanStartX
        SpanEndY = YCanvasCh(52)
        ' The arguments are start X, end X, start Y, end Y, in that order, as in every
        ' DrawLineArrow call in this method.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

        constructionPath.Data = System.Windows.Media.Geometry.Parse(sData)

        CanvasCh.Children.Add(constructionPath)
        constructionPath = New System.Windows.Shapes.Path
        sData = ""
        constructionPath.Stroke = HGLBrush
        constructionPath.StrokeThickness = 1

        'TOP WIDTH LINES

        SpanStartX = XCanvasCh(45)
        ' Two stacked short strokes centred on x 50 sit at y 40 and y 39, just below the ≈41.0
        ' line, and the lower one is narrower (47–53 against 45–55); each starts with its own M,
        ' so they are not joined.
        SpanStartY = YCanvasCh(40)
        SpanEndX = XCanvasCh(55)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(47)
        SpanStartY = YCanvasCh(39)
        SpanEndX = XCanvasCh(53)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        constructionPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(constructionPath)

        'CHANNEL BED & SIDES
        constructionPath = New System.Windows.Shapes.Path
        sData = ""
        constructionPath.Stroke = Brushes.DarkSlateGray
        constructionPath.StrokeThickness = 3

        SpanStartX = XCanvasCh(20)
        ' The outline starts with a flat left bank from (20,45) to (30,45); the end point is
        ' exactly the curve's first point, so the loop's first L continues without a gap.
        SpanStartY = YCanvasCh(45)
        SpanEndX = XCanvasCh(30)
        SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        'Code below is an extract from above, addapted here to draw out the sloped parabolic surface
        'Duplicated, so as to not remove  essential elements within for the active channel surface.

        topWidth = 40
        ' The parameters are recomputed so the loop starts from the same state as the horizontal
        ' line above; if the two sets differ, that line's ends no longer sit on this curve.
        a = 120 / (topWidth ^ 2)

        'NUMBER OF DIVISIONS SHOWN IS AN INTENDED DEPENDANT PARAMETER WHEN OPTIONS COMPLETE AND LINKED.

        N = 30
        widthAtH = -0.5 * topWidth
        dW = -1 * widthAtH    'Will be used to translate X values to origin 0,0 for simplification

        'ERROR FIX ---- MAY BE OBSOLETE AT COMPLETION

        widthStep = topWidth / (N - 1)
        widthAtH = widthAtH - widthStep

        ' SharedIndex is not local, so the loop changes it outside this method. The first pass
        ' gives w = −20 → (30,45) and the 30th gives w = 20 → (70,45). Because 29 intervals is
        ' odd, no point falls on w = 0; the lowest two sit at w ≈ ±0.69, y ≈ 15.04.
        For SharedIndex = 1 To N

            widthAtH = widthAtH + widthStep

            SpanEndX = XCanvasCh((widthAtH + dW + 30))
            SpanEndY = YCanvasCh(a * widthAtH ^ 2 + 15)

            'CALL LINE TO CREATE CHANNEL LINING

            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        Next

        'Close sloped channel sides

        SpanEndX = XCanvasCh(70)
        ' This repeats the curve's last point (70,45) and then runs on to (80,45), mirroring the
        ' flat on the left bank.
        SpanEndY = YCanvasCh(45)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        'vertical sides
        SpanEndX = XCanvasCh(80)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        constructionPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(constructionPath)

        'CHANNEL INVERT ELEVATION

        constructionPath = New System.Windows.Shapes.Path
        sData = ""
        constructionPath.Stroke = Brushes.DimGray
        constructionPath.StrokeThickness = 1
        constructionPath.Fill = Brushes.DimGray

        SpanStartX = XCanvasCh(30)
        ' The leader lies at the invert level y 15 and runs from x 30 to x 45, stopping 5 units
        ' short of the vertex at x 50.
        SpanStartY = YCanvasCh(15)
        SpanEndX = XCanvasCh(45)
        SpanEndY = SpanStartY

        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' Here the start and end pairs are swapped relative to the argument order, so this call
        ' runs from x 45 back to x 30.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        constructionPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(constructionPath)

        'NAME AND LABEL INVERT ELEVATION
        label = New Label()
        label.Content = "Invert Elevation"
        label.Foreground = Brushes.DimGray
        label.FontFamily = New FontFamily("Arial")
        label.FontSize = activeFontSize
        ' Measuring with an unbounded size fills DesiredSize before layout, so the label's width
        ' and height can be used to offset it.
        label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))

        tmpSize = label.DesiredSize
        SpanStartX = XCanvasCh(29)
        SpanStartY = YCanvasCh(15)
        ' Left = x − width puts the label's right edge at x 29, one unit left of the leader;
        ' subtracting half the height centres it on y 15.
        Canvas.SetLeft(label, SpanStartX - 1 * tmpSize.Width)
        Canvas.SetTop(label, SpanStartY - 0.5 * tmpSize.Height)
        CanvasCh.Children.Add(label)


        'CHANNEL DEPTH LINES 

        constructionPath = New System.Windows.Shapes.Path
        sData = ""
        constructionPath.Stroke = Brushes.DimGray
        constructionPath.StrokeThickness = 1
        constructionPath.Fill = Brushes.DimGray

        ' This extends the invert level to the right, from x 55 to x 80, as the base of the depth
        ' dimension.
        SpanStartX = XCanvasCh(55) : SpanStartY = YCanvasCh(15)
        SpanEndX = XCanvasCh(80) : SpanEndY = SpanStartY

        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(79) : SpanStartY = YCanvasCh(16)
        ' The vertical dimension at x 79 runs from y 16 to y 44, one unit inside the invert (15)
        ' and bank (45) levels; DrawLineArrow is called twice, once in each direction.
        SpanEndX = SpanStartX : SpanEndY = YCanvasCh(44)

        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        constructionPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(constructionPath)

        'NAME AND LABEL FLOW DEPTH

        label = New Label()
        label.Content = "Total Depth"
        label.Foreground = Brushes.DimGray
        label.FontFamily = New FontFamily("Arial")
        label.FontSize = activeFontSize
        label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))

        tmpSize = label.DesiredSize
        SpanStartX = XCanvasCh(79)
        SpanStartY = YCanvasCh(30)
        Canvas.SetLeft(label, SpanStartX - 0 * tmpSize.Width)
        Canvas.SetTop(label, SpanStartY + 1 * tmpSize.Height)
        ' By default the rotation turns about the label's top-left corner after layout, so the
        ' text reads bottom to top and extends upward from its Top offset, which was pushed down
        ' by one label height.
        label.RenderTransform = New RotateTransform(-90)
        CanvasCh.Children.Add(label)


        'DRAW TOP WIDTH LINES

        constructionPath = New System.Windows.Shapes.Path
        sData = ""
        constructionPath.Stroke = Brushes.DimGray
        constructionPath.StrokeThickness = 1
        constructionPath.Fill = Brushes.DimGray

        SpanStartX = XCanvasCh(30) : SpanStartY = YCanvasCh(48)
        ' The ticks stand at x 30 and x 70, the curve's end points, so the dimension between them
        ' spans the 40-unit top width.
        SpanEndX = SpanStartX : SpanEndY = YCanvasCh(52)

        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(70) : SpanStartY = YCanvasCh(48)
        SpanEndX = SpanStartX : SpanEndY = YCanvasCh(52)

        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(31) : SpanStartY = YCanvasCh(51)
        ' The dimension line at y 51 is inset one unit from each tick, running from x 31 to x 69,
        ' with DrawLineArrow called in both directions.
        SpanEndX = XCanvasCh(69) : SpanEndY = SpanStartY

        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        constructionPath.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(constructionPath)

        'NAME AND LABEL TOP WIDTH

        label = New Label()
        label.Content = "Top Width"
        label.Foreground = Brushes.DimGray
        label.FontFamily = New FontFamily("Arial")
        label.FontSize = activeFontSize
        label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))

        tmpSize = label.DesiredSize
        SpanStartX = XCanvasCh(50)
        SpanStartY = YCanvasCh(53)
        ' The label is centred horizontally on x 50 and vertically on y 53, just past the tick
        ' tops at y 52.
        Canvas.SetLeft(label, SpanStartX - 0.5 * tmpSize.Width)
        Canvas.SetTop(label, SpanStartY - 0.5 * tmpSize.Height)
        CanvasCh.Children.Add(label)

        'NAME AND LABEL ENTIRE CHANNEL

        label = New Label()
        label.Content = "Parabolic Channel"
        label.Foreground = Brushes.DimGray
        label.FontFamily = New FontFamily("Arial Bold")
        label.FontSize = 24
        label.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))

        tmpSize = label.DesiredSize
        SpanStartX = XCanvasCh(50)
        SpanStartY = YCanvasCh(3)
        ' The title is centred on x 50, with its bottom edge at diagram y 3.
        Canvas.SetLeft(label, SpanStartX - 0.5 * tmpSize.Width)
        Canvas.SetTop(label, SpanStartY - 1 * tmpSize.Height)
        CanvasCh.Children.Add(label)

    End Sub


End Class
