' Draws a fixed, labelled sketch of a culvert outlet apron on CanvasCu: a profile view at low
' diagram heights (about 5 to 21), a plan view higher up (30 to 60) and a title at the top. Every
' point is given in a 0–100 by 0–65 diagram frame, and its bounds are written to the shared xMin,
' xMax, yMin and yMax fields before any point passes through XCanvas and YCanvas, so those
' assignments must stay ahead of the drawing. Each outline is built as path-markup text in the
' shared sData field from the shared ChartX1, ChartY1, ChartX2 and ChartY2 fields, then parsed
' with Geometry.Parse and added as a Path. Text is added as measured Labels. Every coordinate is a
' literal in the method, so design inputs never move the shapes.
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32
Imports System.Windows.Media
Imports System.IO
Imports System.Xml.Serialization
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Rebuilds the diagram from nothing on each call. The class fields HGLBrush and CulvBrush
    ''' paint the flow line and the culvert blocks, so they must be set before the call, or in WPF
    ''' those strokes and fills draw nothing.
    ''' </summary>
    Private Sub PlotCulvApronDiagram()

        Dim LabelSize As Size

        Dim Zoom As Double = 12.0#

        Dim aPath As New System.Windows.Shapes.Path
        Dim Label As Label
        Dim G1, D1 As Single

        ' Without this clear, a second call would stack a full second copy of every shape and
        ' label on top of the first.
        CanvasCu.Children.Clear()

        ' Before layout, ActualHeight and ActualWidth are 0, and the division would give NaN or
        ' infinity, so in that case the ratio keeps its earlier value. Both sides of And are
        ' always evaluated here, which is harmless because neither has side effects.
        If CulvPlotgd.ActualHeight > 0 And CulvPlotgd.ActualWidth > 0 Then
            CanvasRatio = CulvPlotgd.ActualHeight / CulvPlotgd.ActualWidth
        End If

        ' The frame is fixed at 100 wide and 65 high. Every literal passed to XCanvas and YCanvas
        ' below is read against these bounds, so changing them moves or clips the whole drawing.
        xMax = 100
        xMin = 0
        yMax = 65
        yMin = 0

        Dim aPathfixed As New System.Windows.Shapes.Path

        aPathfixed.StrokeThickness = 3
        aPathfixed.Stroke = HGLBrush

        ' The flow line starts at the culvert face (x 30) at height 19, above the headwall top of
        ' 20.5 less a little.
        ChartX1 = XCanvas(30)
        ChartY1 = YCanvas(19)

        ' Path markup uses a period for decimals and a comma between x and y, so invariant
        ' formatting is needed. In a culture with decimal commas, "12,5" would be read as two
        ' numbers and Geometry.Parse would misplace or reject the points.
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

        ChartX2 = XCanvas(38)
        ChartY2 = YCanvas(16)
        ' The control point of the quadratic curve (Q) shares the start's height, so the curve
        ' leaves the culvert level. It then bends down to reach height 16 at x 38, eight units
        ' downstream of the start.
        D1 = XCanvas(34)
        G1 = ChartY1
        sData = sData & " Q " & Convert.ToString(D1, CultureInfo.InvariantCulture) & "," & Convert.ToString(G1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' From the end of the curve, the line runs level at height 16 to x 80, past the end of the
        ' apron at x 70.
        ChartX2 = XCanvas(80)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        aPathfixed.Data = Geometry.Parse(sData)

        CanvasCu.Children.Add(aPathfixed)


        Dim aPathBottom As New System.Windows.Shapes.Path
        aPathBottom.Stroke = Brushes.DarkGoldenrod
        aPathBottom.StrokeThickness = 3
        ChartX1 = XCanvas(70)
        ' This line sits on the slab's top edge at height 14, shifted by one canvas unit rather
        ' than one diagram unit, so it stays just off the gray slab outline from x 70 to 80. It
        ' also serves as the upper reference for the Depth dimension drawn later.
        ChartY1 = YCanvas(14) + 1
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ChartY2 = ChartY1
        ChartX2 = XCanvas(80)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        aPathBottom.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(aPathBottom)

        ' plot culvert slab outline
        Dim aPathTopSlab As New System.Windows.Shapes.Path
        aPathTopSlab.Stroke = Brushes.DimGray
        aPathTopSlab.Fill = Brushes.LightGray
        aPathTopSlab.StrokeThickness = 2
        ' The profile slab is a rectangle from x 30 to 70 and from height 14 down to 9, drawn as
        ' four corners in order.
        ChartX1 = XCanvas(30)
        ChartY1 = YCanvas(14)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

        ChartX2 = XCanvas(70)
        ChartY2 = ChartY1
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvas(9)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartX2 = ChartX1
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The outline returns to its start point with an explicit line instead of Z, so the left
        ' edge is stroked and the figure encloses the gray fill.
        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        aPathTopSlab.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(aPathTopSlab)

        Dim aPathHeadwall As New System.Windows.Shapes.Path

        ' With zero stroke the block is only its fill. The plan-view block later uses thickness 2
        ' in the same brush, which grows it by 1 unit on each side.
        aPathHeadwall.StrokeThickness = 0

        aPathHeadwall.Stroke = CulvBrush
        aPathHeadwall.Fill = CulvBrush
        ' The profile culvert block spans x 10 to 30 and heights 14 to 20.5, so its right bottom
        ' corner meets the slab's top left corner at (30, 14).
        ChartX1 = XCanvas(10)
        ChartY1 = YCanvas(20.5)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

        ChartY2 = ChartY1
        ChartX2 = XCanvas(30)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartY2 = YCanvas(14)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartX2 = ChartX1
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        aPathHeadwall.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(aPathHeadwall)


        ' plot culvert apron outline
        aPathTopSlab = New System.Windows.Shapes.Path
        aPathTopSlab.Stroke = Brushes.DimGray
        aPathTopSlab.Fill = Brushes.LightGray
        aPathTopSlab.StrokeThickness = 2
        ' The plan apron is a trapezoid that flares downstream. At x 30 it spans heights 38 to 52
        ' (14 units), and at x 70 it spans 30 to 60 (30 units).
        ChartX1 = XCanvas(30)
        ChartY1 = YCanvas(52)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

        ChartX2 = XCanvas(70)
        ChartY2 = YCanvas(60)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvas(30)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartX2 = ChartX1
        ChartY2 = YCanvas(38)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

        aPathTopSlab.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(aPathTopSlab)

        aPathHeadwall = New System.Windows.Shapes.Path

        aPathHeadwall.StrokeThickness = 2

        aPathHeadwall.Stroke = CulvBrush
        aPathHeadwall.Fill = CulvBrush
        ' The plan culvert spans heights 42 to 48, centred on 45, which is also the middle of the
        ' apron's 38–52 entrance, so the culvert sits centred on the apron mouth.
        ChartX1 = XCanvas(10)
        ChartY1 = YCanvas(48)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

        ChartY2 = ChartY1
        ChartX2 = XCanvas(30)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartY2 = YCanvas(42)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartX2 = ChartX1
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        aPathHeadwall.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(aPathHeadwall)

        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1

        ' This is a small slope triangle above the apron's upper edge, with a vertical leg from 57
        ' to 60 at x 50 and a horizontal leg from 50 to 58 at height 60. The legs are 3 and 8
        ' units long, so the ratio is carried by the "1" and "3" labels, not by the drawn
        ' proportions.
        ChartX1 = XCanvas(50)
        ChartY1 = YCanvas(57)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(60)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartX2 = XCanvas(58)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        aPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(aPath)

        Label = New Label
        Label.Content = "1"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 12
        ' Measuring with unlimited space before the label is on the canvas fills DesiredSize. The
        ' later offsets subtract fractions of that size to anchor the label: 0 puts the left or
        ' top edge on the point, 0.5 centres the label and 1 puts the right or bottom edge on it.
        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ChartX1 = XCanvas(50)
        ChartY1 = YCanvas(58.5)
        ' A width factor of 1 puts the label's right edge on x 50, just left of the vertical leg.
        ' A height factor of 0.5 centres it on 58.5, midway between 57 and 60.
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 1)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 0.5)
        CanvasCu.Children.Add(Label)
        Label = New Label
        Label.Content = "3"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 12


        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ChartX1 = XCanvas(54)
        ChartY1 = YCanvas(60)
        ' The label is centred on x 54, the middle of the 50–58 leg, and its bottom edge rests on
        ' the leg's height of 60.
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 0.5)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 1)
        CanvasCu.Children.Add(Label)

        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray
        ' Draw Apron length
        ChartX1 = XCanvas(30)
        ' Extension lines at both ends of the apron (x 30 and 70) run from height 29 to 23, so
        ' they cross the dimension line at 26. All three segments share one Path through separate
        ' M subpaths.
        ChartY1 = YCanvas(29)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(23)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvas(70)
        ChartX2 = ChartX1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY1 = YCanvas(26)
        ChartY2 = ChartY1
        ' The dimension line is inset half a unit from each extension line: 30.5 to 69.5 instead
        ' of 30 to 70.
        ChartX1 = XCanvas(30.5)
        ChartX2 = XCanvas(69.5)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The two calls pass the same segment in opposite directions, once from 30.5 to 69.5 and
        ' once back.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)

        aPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(aPath)

        Label = New Label
        Label.Content = "Length"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 12
        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ChartX1 = XCanvas(50)
        ' The label is centred on the apron midpoint at x 50, with its bottom edge at height 27,
        ' one unit above the dimension line at 26.
        ChartY1 = YCanvas(27)
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 0.5)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 1)
        CanvasCu.Children.Add(Label)

        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray
        ' The extension lines at heights 60 and 30 continue the trapezoid's downstream edge. They
        ' start at x 71, one unit clear of the apron outline at x 70, and end at 75.
        ChartX1 = XCanvas(71)
        ChartY1 = YCanvas(60)
        ChartX2 = XCanvas(75)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvas(71)
        ChartY1 = YCanvas(30)
        ChartX2 = XCanvas(75)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The vertical dimension runs from 59 to 31, one unit inside each extension line, at x 74
        ' between the lines' 71–75 span.
        ChartY1 = YCanvas(59)
        ChartY2 = YCanvas(31)
        ChartX1 = XCanvas(74)
        ChartX2 = ChartX1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)

        aPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(aPath)


        Label = New Label
        Label.Content = "Width"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 12
        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ChartX1 = XCanvas(74)
        ChartY1 = YCanvas(46)
        ' A width factor of 0 puts the label's left edge on the dimension line at x 74, so the
        ' text starts at the line instead of straddling it.
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 0)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 0.5)
        CanvasCu.Children.Add(Label)

        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray
        ChartX1 = XCanvas(71)
        ' Only the lower extension line at height 9, the slab bottom, is drawn here. The upper
        ' reference is the goldenrod line at height 14 drawn earlier across the same x 70–80
        ' range.
        ChartY1 = YCanvas(9)
        ChartX2 = XCanvas(75)
        ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The dimension runs from 13 down to 9.5, kept clear of both the top reference at 14 and
        ' the bottom extension line at 9.
        ChartY1 = YCanvas(13)
        ChartY2 = YCanvas(9.5)
        ChartX1 = XCanvas(74)
        ChartX2 = ChartX1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)

        aPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(aPath)

        Label = New Label
        Label.Content = " Depth"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 12
        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ChartX1 = XCanvas(74)
        ChartY1 = YCanvas(11.5)
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 0)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 0.5)
        CanvasCu.Children.Add(Label)


        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray
        ' This leader starts at height 8, one unit below the slab bottom at 9, and drops to 5 at
        ' the slab's midpoint, x 50.
        ChartY1 = YCanvas(8)
        ChartY2 = YCanvas(5)
        ChartX1 = XCanvas(50)
        ChartX2 = ChartX1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' Unlike the two-way dimensions above, the leader gets a single call for its vertical
        ' segment, from height 8 toward 5.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        ' A short horizontal shoulder from x 50 to 53 at height 5 leads the eye to the label. The
        ' new M starts a fresh subpath at the end of the vertical segment.
        ChartX2 = XCanvas(50)
        sData = sData & " M " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(53)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        aPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(aPath)

        Label = New Label
        Label.Content = "Riprap Apron (typ)"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 12
        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ' The label's left edge sits half a unit past the shoulder's end at x 53, and the label is
        ' centred vertically on the shoulder's height of 5.
        ChartX1 = XCanvas(53.5)
        ChartY1 = YCanvas(5)
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 0)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 0.5)
        CanvasCu.Children.Add(Label)

        aPath = New System.Windows.Shapes.Path
        sData = ""
        aPath.Stroke = Brushes.DimGray
        aPath.StrokeThickness = 1
        aPath.Fill = Brushes.DimGray
        ' At x 74 the flow line is already level at height 16, so this segment from 17 to 19 stays
        ' one unit above it and ends below the Yc label.
        ChartY1 = YCanvas(19)
        ChartY2 = YCanvas(17)
        ChartX1 = XCanvas(74)
        ChartX2 = ChartX1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The endpoints are passed in reverse, from 17 up to 19, and there is only one call,
        ' unlike the two-way dimension calls.
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)

        aPath.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(aPath)

        Label = New Label
        Label.Content = "Yc"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 12
        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ChartX1 = XCanvas(74)
        ChartY1 = YCanvas(20.5)
        ' The label is centred on (74, 20.5), 1.5 units above the top of the segment at 19.
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 0.5)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 0.5)
        CanvasCu.Children.Add(Label)

        ' Draw Culvert
        Label = New Label
        Label.Content = "Culvert"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 14
        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ' The label is centred in the profile culvert block, whose box runs from x 10 to 30 and
        ' from height 14 to 20.5. Its height of 17 is a quarter unit below the box's true middle
        ' of 17.25.
        ChartX1 = XCanvas(20)
        ChartY1 = YCanvas(17)
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 0.5)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 0.5)
        CanvasCu.Children.Add(Label)

        Label = New Label
        Label.Content = "Culvert"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 14
        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ' The label is centred on (20, 45), the exact middle of the plan culvert block (x 10 to
        ' 30, heights 42 to 48).
        ChartX1 = XCanvas(20)
        ChartY1 = YCanvas(45)
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 0.5)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 0.5)
        CanvasCu.Children.Add(Label)

        Label = New Label
        Label.Content = "Profile"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 20
        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ChartX1 = XCanvas(10)
        ChartY1 = YCanvas(10)
        ' Both factors are 0, so the label's top-left corner is placed on the mapped point (10,
        ' 10) rather than the label being centred there.
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 0)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 0)
        CanvasCu.Children.Add(Label)

        Label = New Label
        Label.Content = "Plan"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        Label.FontFamily = New FontFamily("Arial")
        Label.FontSize = 20
        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ' The Plan heading uses the same top-left anchoring at x 10, at height 36, between the
        ' profile shapes and the plan trapezoid's lowest corner at 30.
        ChartX1 = XCanvas(10)
        ChartY1 = YCanvas(36)
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 0)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 0)
        CanvasCu.Children.Add(Label)

        Label = New Label
        Label.Content = "Apron Design"
        Label.Foreground = System.Windows.Media.Brushes.DimGray
        ' The family is requested by the name "Arial Bold" instead of setting FontWeight. It is
        ' anchored by its top-left corner at (10, 60), level with the apron's upper downstream
        ' corner.
        Label.FontFamily = New FontFamily("Arial Bold")
        Label.FontSize = 24
        Label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LabelSize = Label.DesiredSize
        ChartX1 = XCanvas(10)
        ChartY1 = YCanvas(60)
        Canvas.SetLeft(Label, ChartX1 - LabelSize.Width * 0)
        Canvas.SetTop(Label, ChartY1 - LabelSize.Height * 0)
        CanvasCu.Children.Add(Label)

    End Sub

End Class
