' Draws a fixed, labelled profile sketch of a culvert through an embankment onto CanvasCu. The
' sketch has a sloping barrel outline, the embankment line, a water line with a flow arrow at each
' end, and dimension arrows for length, Tw, invert, top width, top elevation and Hw.
' PlotCulvProfDiagram clears the canvas and sets the chart bounds. It then builds each piece in
' one of two ways: it writes points into the shared sData string as path markup, turns that into a
' Path with Geometry.Parse and adds it, or it measures a Label and places it. Every position is a
' constant passed through XCanvas or YCanvas. Within this method only CuShape(CulvNo) changes what
' is drawn: when it equals 6, an embedment line with its own arrow and label is added.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the whole diagram on each call, because the canvas children are cleared first and
    ''' repeated calls therefore do not stack copies. The bounds must be set before the first
    ''' XCanvas or YCanvas call. sData must be emptied before each new path, or the earlier markup
    ''' would be parsed again into the next shape.
    ''' </summary>
    Private Sub PlotCulvProfDiagram()
        Dim lbel As Label
        Dim sz As Size
        Dim yc As Double = 12
        Dim MyPath As New Path

        'initial surface width and depth as percentage of total surface height & width
        Me.CanvasCu.Children.Clear()

        ' ActualHeight and ActualWidth stay at zero until the grid has been laid out. In that case
        ' the test leaves CanvasRatio at its previous value rather than taking a ratio of a zero
        ' size. Example: a grid 300 high and 600 wide gives 0.5.
        If CulvPlotgd.ActualHeight > 0 And CulvPlotgd.ActualWidth > 0 Then
            CanvasRatio = CulvPlotgd.ActualHeight / CulvPlotgd.ActualWidth
        End If

        ' Every coordinate written below lies inside these bounds: x runs from 5 to 93 and y from
        ' 2 to 56. A shape placed outside 0..100 by 0..65 would fall outside the range the rest of
        ' the drawing is laid out in.
        yMax = 65
        yMin = 0
        xMax = 100
        xMin = 0

        '======================================================================= 
        ' draw culvert length path 
        '======================================================================= 
        MyPath = New Path()
        ' sData is shared with DrawLineArrow and with every block below, so it is reset here
        ' before this path is built.
        sData = ""
        MyPath.Stroke = HGLBrush
        MyPath.StrokeThickness = 3

        ' The left water line ends at x 22.25, where the embankment slope from (20,30) to (35,50)
        ' reaches y 33: 20 + 15 * (33 - 30) / 20 = 22.25.
        ChartX1 = XCanvas(10)
        ChartY1 = YCanvas(33)
        ChartX2 = XCanvas(22.25)
        ChartY2 = YCanvas(33)

        ' InvariantCulture keeps a dot as the decimal separator. Under a comma culture 12.5 would
        ' come out as "12,5", and the path parser would read that as two separate numbers.
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ' Geometry.Parse reads the "M x,y L x,y" markup. Each M starts a new figure, so one Path
        ' can hold several unconnected lines.
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)
        '======================================================================= 
        'draw culvert flow arrow
        '======================================================================= 
        MyPath = New Path()
        ' sData is emptied before DrawLineArrow is called, so this Path's geometry is only
        ' whatever DrawLineArrow leaves in sData.
        sData = ""
        MyPath.Stroke = HGLBrush
        MyPath.StrokeThickness = 4
        MyPath.Fill = HGLBrush
        ' The vertical arrow starts 1.25 units clear of the water line at y 33 and runs to y 44 at
        ' a fixed x.
        ChartX1 = XCanvas(14.5)
        ChartY1 = YCanvas(34.25)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(44)
        ' DrawLineArrow takes both x values first and then both y values, not point by point.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)
        '======================================================================= 
        'draw culvert flow tails
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = HGLBrush
        MyPath.StrokeThickness = 1
        ' The two tails are centred under the arrow at x 14.5: (12 + 17) / 2 = 14.5 and (13 + 16)
        ' / 2 = 14.5. Each tail is shorter and one unit further from the water line than the one
        ' before.
        ChartX1 = XCanvas(12)
        ChartY1 = YCanvas(32)
        ChartX2 = XCanvas(17)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvas(13)
        ChartY1 = YCanvas(31)
        ChartX2 = XCanvas(16)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)
        '======================================================================= 
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = HGLBrush
        MyPath.StrokeThickness = 3

        ' The right water line sits at y 40. It starts near where the embankment's far slope from
        ' (65,50) to (80,32) crosses that level, about x 73.3.
        ChartX1 = XCanvas(73.25)
        ChartY1 = YCanvas(40)
        ChartX2 = XCanvas(93)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)

        '======================================================================= 
        'draw culvert flow arrow
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = HGLBrush
        MyPath.StrokeThickness = 4
        MyPath.Fill = HGLBrush
        ' This arrow copies the left one: it stands 1.25 units clear of its water line and reaches
        ' the same end height of 44.
        ChartX1 = XCanvas(83.5)
        ChartY1 = YCanvas(41.25)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(44)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)
        '======================================================================= 
        'draw culvert flow tails
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = HGLBrush
        MyPath.StrokeThickness = 1
        ' These tails are centred on x 83.5 under the right arrow: (80 + 87) / 2 = 83.5 and (81 +
        ' 86) / 2 = 83.5.
        ChartX1 = XCanvas(80)
        ChartY1 = YCanvas(39)
        ChartX2 = XCanvas(87)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvas(81)
        ChartY1 = YCanvas(38)
        ChartX2 = XCanvas(86)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)
        '======================================================================= 
        'draw embankment
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = Windows.Media.Brushes.Green
        MyPath.StrokeThickness = 3

        ' The embankment is one open polyline of four points: (20,30), (35,50), (65,50), (80,32).
        ' Its ends meet the top corners of the barrel outline drawn later.
        ChartX1 = XCanvas(20)
        ChartY1 = YCanvas(30)
        ChartX2 = XCanvas(35)
        ChartY2 = YCanvas(50)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' Only the x value changes here, so the crest runs level at y 50 from 35 to 65. These are
        ' the same x values the top width extension lines use.
        ChartX2 = XCanvas(65)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvas(32)
        ChartX2 = XCanvas(80)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)
        '======================================================================= 
        'draw culvert embedment
        '======================================================================= 
        If CuShape(CulvNo) = 6 Then
            MyPath = New Path()
            MyPath.Stroke = Windows.Media.Brushes.Green
            MyPath.StrokeThickness = 3

            ChartX1 = XCanvas(20)
            ChartY1 = YCanvas(23)
            ' sData is assigned here rather than appended to, which drops whatever the embankment
            ' block left in it.
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

            ' The embedment line from (20,23) to (80,25) sits 3 units above the barrel bottom,
            ' which runs from (20,20) to (80,22). It has the same rise of 2 over 60.
            ChartX2 = XCanvas(80)
            ChartY2 = YCanvas(25)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)


            MyPath.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(MyPath)
        End If

        '======================================================================= 
        ' draw culvert lining path
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = Windows.Media.Brushes.DarkSlateGray
        MyPath.StrokeThickness = 3
        ' Triangle caps on both ends make the stroke end in a point where the outline starts and
        ' stops.
        MyPath.StrokeEndLineCap = PenLineCap.Triangle
        MyPath.StrokeStartLineCap = PenLineCap.Triangle
        ' ChartX1 and ChartY1 keep the first corner (20,20) through the whole block, so the last
        ' segment can return to it.
        ChartX1 = XCanvas(20)
        ChartX2 = XCanvas(20)
        ChartY1 = YCanvas(20)
        ChartY2 = YCanvas(30)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The outline runs up the left end to (20,30), along the top to (80,32), and down the
        ' right end to (80,22). Both ends rise 2 units from left to right.
        ChartX2 = XCanvas(80)
        ChartY2 = YCanvas(32)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvas(22)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' Drawing a line back to the first corner closes the outline without a Z command.
        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)
        'Culvert Length Arrow 

        '======================================================================= 
        '  draw length arrows and errors
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = Windows.Media.Brushes.DimGray
        MyPath.StrokeThickness = 1
        MyPath.Fill = Windows.Media.Brushes.DimGray

        ' The extension lines mark the barrel ends. The left one starts at y 19, one unit off the
        ' bottom corner at 20. The right one starts at 21, one unit off the corner at 22, which
        ' keeps the same 2-unit rise.
        ChartX1 = XCanvas(20)
        ChartY1 = YCanvas(19)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(15)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartX1 = XCanvas(80)
        ChartY1 = YCanvas(21)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(17)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ' The length dimension line from (21,16) to (79,18) follows the barrel's slope and stops
        ' one unit short of each extension line.
        ChartX1 = XCanvas(21)
        ChartY1 = YCanvas(16)
        ChartX2 = XCanvas(79)
        ChartY2 = YCanvas(18)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ' Calling DrawLineArrow a second time with the ends swapped repeats at the (21,16) end
        ' whatever it draws at the (79,18) end.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)

        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)

        lbel = New Label
        lbel.Content = "Length"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        lbel.FontFamily = New FontFamily("Arial")
        lbel.FontSize = 12
        ' Measuring with unlimited space fills DesiredSize before the label is laid out, so its
        ' width and height can be used to position it now.
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ' xMin + (xMax - xMin) * 0.5 gives 50, the middle of the x range. Subtracting half the
        ' width centres the text: a label 40 wide at canvas x 300 gets Left 280. The zero factor
        ' on the height puts the label's top edge at the y point.
        ChartX1 = XCanvas(xMin + (xMax - xMin) * 0.5)
        ChartY1 = YCanvas(17)
        lbel.SetValue(Canvas.LeftProperty, ChartX1 - 0.5 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 + 0 * sz.Height)
        CanvasCu.Children.Add(lbel)

        'Culvert Down Arrow 
        lbel = New Label
        lbel.Content = "Down"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        lbel.FontFamily = New FontFamily("Arial")
        lbel.FontSize = 12
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ' The "Down" label is centred on the left extension line at x 20, one unit past that
        ' line's end at y 15.
        ChartX1 = XCanvas(20)
        ChartY1 = YCanvas(14)
        lbel.SetValue(Canvas.LeftProperty, ChartX1 - 0.5 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 + 0 * sz.Height)
        CanvasCu.Children.Add(lbel)
        'Culvert  Up Arrow 
        lbel = New Label
        lbel.Content = "Up"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        lbel.FontFamily = New FontFamily("Arial")
        lbel.FontSize = 12
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ' The "Up" label is centred on the right extension line at x 80, one unit past that line's
        ' end at y 17.
        ChartX1 = XCanvas(80)
        ChartY1 = YCanvas(16)
        lbel.SetValue(Canvas.LeftProperty, ChartX1 - 0.5 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 + 0 * sz.Height)
        CanvasCu.Children.Add(lbel)
        '=======================================================================
        'draw Tw arrow and errors
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = Windows.Media.Brushes.DimGray
        MyPath.StrokeThickness = 1
        MyPath.Fill = Windows.Media.Brushes.DimGray

        ' The Tw arrow runs from x 9 to 5 at y 33, starting one unit short of the left water line,
        ' which begins at x 10.
        ChartX1 = XCanvas(9)
        ChartY1 = YCanvas(33)
        ChartX2 = XCanvas(5)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)

        lbel = New Label
        lbel.Content = "Tw"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        lbel.FontFamily = New FontFamily("Arial")
        lbel.FontSize = 14
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ChartX1 = XCanvas(5)
        ChartY1 = YCanvas(33)
        ' Subtracting the full width right-aligns the label at x 5, where the arrow ends.
        ' Subtracting half the height centres it vertically on the arrow.
        lbel.SetValue(Canvas.LeftProperty, ChartX1 - 1 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 - 0.5 * sz.Height)
        CanvasCu.Children.Add(lbel)
        '=======================================================================
        'draw invert arrow and label
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = Windows.Media.Brushes.DimGray
        MyPath.StrokeThickness = 1
        MyPath.Fill = Windows.Media.Brushes.DimGray

        ' The invert arrow runs at y 20, the level of the barrel's bottom-left corner at (20,20),
        ' and stops one unit short of it.
        ChartX1 = XCanvas(19)
        ChartY1 = YCanvas(20)
        ChartX2 = XCanvas(15)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)

        lbel = New Label
        lbel.Content = "Invert"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        lbel.FontFamily = New FontFamily("Arial")
        lbel.FontSize = 12
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ChartX1 = XCanvas(14)
        ChartY1 = YCanvas(20)
        ' The label is right-aligned one unit beyond the arrow's end at x 15.
        lbel.SetValue(Canvas.LeftProperty, ChartX1 - 1 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 - 0.5 * sz.Height)
        CanvasCu.Children.Add(lbel)

        'draw embedment arrow and label
        If CuShape(CulvNo) = 6 Then
            '=======================================================================
            'draw embedment arrow
            '======================================================================= 
            MyPath = New Path()
            sData = ""
            MyPath.Stroke = Windows.Media.Brushes.DimGray
            MyPath.StrokeThickness = 1
            MyPath.Fill = Windows.Media.Brushes.DimGray

            ' The embedment arrow uses y 23, the height where the embedment line starts at x 20.
            ChartX1 = XCanvas(19)
            ChartY1 = YCanvas(23)
            ChartX2 = XCanvas(15)
            ChartY2 = ChartY1
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
            MyPath.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(MyPath)

            lbel = New Label
            lbel.Content = "Embedment"
            lbel.Foreground = Windows.Media.Brushes.DimGray
            lbel.FontFamily = New FontFamily("Arial")
            lbel.FontSize = 12
            lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbel.DesiredSize

            ChartX1 = XCanvas(14)
            ChartY1 = YCanvas(23)
            lbel.SetValue(Canvas.LeftProperty, ChartX1 - 1 * sz.Width)
            lbel.SetValue(Canvas.TopProperty, ChartY1 - 0.5 * sz.Height)
            CanvasCu.Children.Add(lbel)
        End If
        '=======================================================================
        'draw flow direction arrow
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = Windows.Media.Brushes.DimGray
        MyPath.StrokeThickness = 1
        MyPath.Fill = Windows.Media.Brushes.DimGray

        ' The flow arrow runs from x 25 to 30 at y 25, which is inside the barrel outline.
        ChartX1 = XCanvas(25)
        ChartY1 = YCanvas(25)
        ChartX2 = XCanvas(30)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)

        lbel = New Label
        lbel.Content = "Flow"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        lbel.FontFamily = New FontFamily("Arial")
        lbel.FontSize = 12
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ChartX1 = XCanvas(31)
        ChartY1 = YCanvas(25)
        ' A zero width factor makes x 31 the label's left edge, so the text starts one unit past
        ' the arrow's end at 30.
        lbel.SetValue(Canvas.LeftProperty, ChartX1 - 0 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 - 0.5 * sz.Height)
        CanvasCu.Children.Add(lbel)
        '=======================================================================
        'draw barrel label
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = Windows.Media.Brushes.DimGray
        MyPath.StrokeThickness = 1
        MyPath.Fill = Windows.Media.Brushes.DimGray
        lbel = New Label
        lbel.Content = "Culvert Barrel"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        lbel.FontFamily = New FontFamily("Arial")
        lbel.FontSize = 12
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ' The point (50,26) is midway between the barrel bottom at 21 and its top at 31 at x 50,
        ' since both edges rise 1 unit over the 30 units from x 20.
        ChartX1 = XCanvas(50)
        ChartY1 = YCanvas(26)
        lbel.SetValue(Canvas.LeftProperty, ChartX1 - 0.5 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 - 0.5 * sz.Height)
        CanvasCu.Children.Add(lbel)
        '=======================================================================
        'draw embankment label
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = Windows.Media.Brushes.DimGray
        MyPath.StrokeThickness = 1
        MyPath.Fill = Windows.Media.Brushes.DimGray

        lbel = New Label
        lbel.Content = "Embankment"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        lbel.FontFamily = New FontFamily("Arial")
        lbel.FontSize = 12
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ' The point (50,40) is midway between the barrel top (about 31 at x 50) and the embankment
        ' crest at 50. It is also at x 50, the crest's centre.
        ChartX1 = XCanvas(50)
        ChartY1 = YCanvas(40)
        lbel.SetValue(Canvas.LeftProperty, ChartX1 - 0.5 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 - 0.5 * sz.Height)
        CanvasCu.Children.Add(lbel)
        '=======================================================================
        'draw top width dimension
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = Windows.Media.Brushes.DimGray
        MyPath.StrokeThickness = 1
        MyPath.Fill = Windows.Media.Brushes.DimGray

        ' The extension lines at x 35 and 65 rise from y 51 to 55. They start one unit clear of
        ' the crest at 50, above its two corners.
        ChartX1 = XCanvas(35)
        ChartY1 = YCanvas(51)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(55)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvas(65)
        ChartX2 = ChartX1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The top width dimension line runs at y 54 and stops one unit inside each extension line.
        ChartX1 = XCanvas(36)
        ChartY1 = YCanvas(54)
        ChartX2 = XCanvas(64)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The swapped second call repeats at the x 36 end whatever the first call draws at the x
        ' 64 end.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)

        lbel = New Label
        lbel.Content = "Top Width"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        lbel.FontFamily = New FontFamily("Arial")
        lbel.FontSize = 12
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ChartX1 = XCanvas(50)
        ' The label is centred on x 50 at y 56, two units beyond the dimension line at 54.
        ChartY1 = YCanvas(56)
        lbel.SetValue(Canvas.LeftProperty, ChartX1 - 0.5 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 - 0.5 * sz.Height)
        CanvasCu.Children.Add(lbel)

        '=======================================================================
        'draw top elevation arrow and label
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = Windows.Media.Brushes.DimGray
        MyPath.StrokeThickness = 1
        MyPath.Fill = Windows.Media.Brushes.DimGray

        ' The arrow sits at the crest level y 50. It starts one unit short of the crest corner at
        ' x 35 and ends at x 30.
        ChartX1 = XCanvas(34)
        ChartY1 = YCanvas(50)
        ChartX2 = XCanvas(30)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)

        lbel = New Label
        lbel.Content = "Top Elevation"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        lbel.FontFamily = New FontFamily("Arial")
        lbel.FontSize = 12
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ChartX1 = XCanvas(29)
        ChartY1 = YCanvas(50)
        ' The label is right-aligned at x 29, one unit past the arrow's end, and centred on the
        ' crest level.
        lbel.SetValue(Canvas.LeftProperty, ChartX1 - 1 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 - 0.5 * sz.Height)
        CanvasCu.Children.Add(lbel)


        'draw Hw dimension and label
        '======================================================================= 
        MyPath = New Path()
        sData = ""
        MyPath.Stroke = Windows.Media.Brushes.DimGray
        MyPath.StrokeThickness = 1
        MyPath.Fill = Windows.Media.Brushes.DimGray
        ' The horizontal line extends the barrel's right bottom corner (80,22), starting one unit
        ' clear of it and running out to x 93.
        ChartX1 = XCanvas(81)
        ChartY1 = YCanvas(22)
        ChartX2 = XCanvas(93)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The vertical Hw line at x 92 runs from y 39, one unit short of the right water line at
        ' 40, to y 23, one unit above the extended invert at 22.
        ChartX1 = XCanvas(92)
        ChartY1 = YCanvas(39)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(23)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The swapped second call repeats at the y 23 end whatever is drawn at the y 39 end.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        MyPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(MyPath)

        lbel = New Label
        lbel.Content = "Hw"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        lbel.FontFamily = New FontFamily("Arial")
        lbel.FontSize = 14
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ' This relies on ChartY1 and ChartY2 still holding the canvas ends of the vertical Hw line
        ' set above. Half their difference added to ChartY1 gives the point midway between them.
        ' The label starts at x 93, just right of the line at 92.
        ChartX1 = XCanvas(93)
        ChartY1 = ChartY1 + (ChartY2 - ChartY1) * 0.5
        lbel.SetValue(Canvas.LeftProperty, ChartX1 + 0 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 - 0.5 * sz.Height)
        CanvasCu.Children.Add(lbel)

        '======================================================================= 
        'draw title label
        '======================================================================= 
        lbel = New Label
        lbel.Content = "Profile"
        lbel.Foreground = Windows.Media.Brushes.DimGray
        ' The bold face is chosen through the font family name "Arial Bold" rather than through
        ' FontWeight.
        lbel.FontFamily = New FontFamily("Arial Bold")
        lbel.FontSize = 24
        lbel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lbel.DesiredSize

        ChartX1 = XCanvas(50)
        ' Subtracting the full height places the title's bottom edge at YCanvas(2), and its left
        ' edge is shifted by half the width to centre it on x 50.
        ChartY1 = YCanvas(2)
        lbel.SetValue(Canvas.LeftProperty, ChartX1 - 0.5 * sz.Width)
        lbel.SetValue(Canvas.TopProperty, ChartY1 - 1 * sz.Height)
        CanvasCu.Children.Add(lbel)


    End Sub
End Class
