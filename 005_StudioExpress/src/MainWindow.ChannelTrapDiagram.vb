' Draws a fixed, labelled sketch of a trapezoidal channel cross-section on CanvasCh.
' PlotChTrapDiagram clears the canvas and sets the diagram range to 0–100 across and 0–60 up. Each
' feature is then built as its own Path, whose geometry is assembled as WPF path-markup text in
' the shared sData field and turned into a shape by Geometry.Parse. DrawLineArrow is always called
' after sData is reset and before it is parsed, so any markup it adds joins that same path. Text
' is added as Labels that are measured first so they can be placed relative to their own size;
' every position is a literal diagram coordinate, not channel data.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the whole diagram from scratch each call, so it can be re-run (for example after a
    ''' resize) without leaving duplicates, because the canvas is cleared first.
    ''' </summary>
    Private Sub PlotChTrapDiagram()

        Dim lbl As Label
        Dim lblSize As Size
        Dim FontHt As Double = 12
        Dim myPath As New Windows.Shapes.Path
        Dim dX, dY As Double
        Dim AngleZ As Double
        Dim ts As String

        CanvasCh.Children.Clear()

        ' The range is set before any XCanvasCh or YCanvasCh call below. All literal coordinates
        ' used in this method stay inside it: x runs from 10 to 90 and y from 3 to 52.
        yMax = 60 : yMin = 0
        xMax = 100 : xMin = 0

        '****** Draw Centerline ****************

        myPath = New Windows.Shapes.Path
        ' sData is a shared field, not a local, so it must be reset before each new path.
        ' Otherwise the previous feature's markup would be parsed again into this path.
        sData = ""
        myPath.Stroke = HGLBrush
        myPath.StrokeThickness = 3
        SpanStartX = XCanvasCh(26) : SpanStartY = YCanvasCh(41) : SpanEndX = XCanvasCh(74) : SpanEndY = SpanStartY
        ' Numbers are formatted with the invariant culture so the decimal separator is always a
        ' point. A culture that writes decimals with a comma would clash with the comma separating
        ' x and y in the path markup.
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        '****** Draw Crown ****************

        myPath = New Windows.Shapes.Path
        sData = ""
        myPath.Stroke = HGLBrush
        myPath.StrokeThickness = 4
        myPath.Fill = HGLBrush

        ' The crown path's geometry comes only from what DrawLineArrow leaves in sData, since
        ' sData was just emptied and nothing else appends to it before the parse. Fill is set so
        ' that any closed figure it adds is filled solid.
        SpanStartX = XCanvasCh(50) : SpanStartY = YCanvasCh(42.25) : SpanEndX = SpanStartX : SpanEndY = YCanvasCh(52)
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        '****** Draw Water Surface Marker ****************

        myPath = New Windows.Shapes.Path
        sData = ""
        myPath.Stroke = HGLBrush
        myPath.StrokeThickness = 1

        ' Two horizontal strokes centred on x = 50: 45–55 at y = 40 and a shorter 47–53 at y = 39.
        SpanStartX = XCanvasCh(45) : SpanStartY = YCanvasCh(40) : SpanEndX = XCanvasCh(55) : SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(47) : SpanStartY = YCanvasCh(39) : SpanEndX = XCanvasCh(53) : SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        '****** Draw L/Z Side Slope ****************

        myPath = New Windows.Shapes.Path
        sData = ""
        myPath.Stroke = Brushes.DarkSlateGray
        myPath.StrokeThickness = 3

        ' One continuous outline: bank from (10,50) to (20,50), left side down to (40,20), bed to
        ' (60,20), right side up to (80,50), then bank to (90,50). Each side therefore spans 20
        ' across for 30 up, and the bed is 20 wide.
        SpanStartX = XCanvasCh(10) : SpanStartY = YCanvasCh(50) : SpanEndX = XCanvasCh(20) : SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' Only the end point changes here. Each further L continues the same figure from the
        ' previous point, so the order of these lines fixes the outline's shape.
        SpanEndX = XCanvasCh(40) : SpanEndY = YCanvasCh(20) : sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(60) : sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(80) : SpanEndY = YCanvasCh(50) : sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(90) : sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        '****** Draw Invert Elevation ****************

        myPath = New Windows.Shapes.Path
        sData = ""
        myPath.Stroke = Brushes.DimGray
        myPath.StrokeThickness = 1
        myPath.Fill = Brushes.DimGray

        SpanStartX = XCanvasCh(20) : SpanStartY = YCanvasCh(20) : SpanEndX = XCanvasCh(38) : SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' The end points are passed in reverse, with the pair (38,20) first and (20,20) second.
        ' The argument order is both x values, then both y values, not start point then end point.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        lbl = New Label()  ' Add labels to canvas '
        lbl.Content = "Invert Elevation"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize

        SpanStartX = XCanvasCh(19) : SpanStartY = YCanvasCh(20)
        ' Subtracting the full measured width right-aligns the text so it ends at x = 19, one unit
        ' left of where the invert line starts. Subtracting half the height centres it vertically
        ' on that line.
        Canvas.SetLeft(lbl, SpanStartX - 1.0 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY - 0.5 * lblSize.Height)
        CanvasCh.Children.Add(lbl)

        '****** Draw Total Depth ****************

        myPath = New Windows.Shapes.Path
        sData = ""
        myPath.Stroke = Brushes.DimGray
        myPath.StrokeThickness = 1
        myPath.Fill = Brushes.DimGray

        ' A short horizontal stroke at bed level from 63 to 90 serves as the lower extension line
        ' for the vertical depth dimension drawn next at x = 89.
        SpanStartX = XCanvasCh(63) : SpanStartY = YCanvasCh(20) : SpanEndX = XCanvasCh(90) : SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(89) : SpanStartY = YCanvasCh(21) : SpanEndX = SpanStartX : SpanEndY = YCanvasCh(49)
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' DrawLineArrow is called once in each direction with the same segment, so both ends of
        ' the depth line get the same treatment.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        lbl = New Label()  ' Add labels to canvas '
        lbl.Content = "Total Depth"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize

        SpanStartX = XCanvasCh(89) : SpanStartY = YCanvasCh(35)
        ' The label is placed one text-height below y = 35 at x = 89 and then rotated by -90
        ' degrees. The rotation turns it counter-clockwise about its top-left corner, so the text
        ' reads bottom to top and sits to the right of the x = 89 line. RenderTransform does not
        ' affect layout, so this offset has to be set by hand.
        Canvas.SetLeft(lbl, SpanStartX - 0.0 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY + 1.0 * lblSize.Height)
        lbl.RenderTransform = New RotateTransform(-90)
        CanvasCh.Children.Add(lbl)

        '****** Draw Bottom Width & Elevation ****************

        myPath = New Windows.Shapes.Path
        sData = ""
        myPath.Stroke = Brushes.DimGray
        myPath.StrokeThickness = 1
        myPath.Fill = Brushes.DimGray

        ' Tick marks at x = 40 and x = 60 line up with the bed corners of the outline. The
        ' dimension line between them runs from 41 to 59, one unit inside each tick.
        SpanStartX = XCanvasCh(40) : SpanStartY = YCanvasCh(15) : SpanEndX = SpanStartX : SpanEndY = YCanvasCh(19)
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(60) : SpanStartY = YCanvasCh(15) : SpanEndX = SpanStartX : SpanEndY = YCanvasCh(19)
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(41) : SpanStartY = YCanvasCh(16) : SpanEndX = XCanvasCh(59) : SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        lbl = New Label()  ' Add labels to canvas '
        lbl.Content = "Bottom Width"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize

        SpanStartX = XCanvasCh(50) : SpanStartY = YCanvasCh(15.5)
        ' The label is centred horizontally on x = 50, with its top edge at y = 15.5, just below
        ' the dimension line at y = 16.
        Canvas.SetLeft(lbl, SpanStartX - 0.5 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY - 0.0 * lblSize.Height)
        CanvasCh.Children.Add(lbl)

        '****** Draw Slopes for 1 on Left & Right ****************

        myPath = New Windows.Shapes.Path
        sData = ""
        myPath.Stroke = Brushes.DimGray
        myPath.StrokeThickness = 1

        ' Each slope triangle is drawn as two legs: a vertical leg 6 units long (y 36 to 30) and a
        ' horizontal leg 4 units long. The left one is at x = 28 to 32 and the right one,
        ' mirrored, at x = 68 to 72.
        SpanStartX = XCanvasCh(28) : SpanStartY = YCanvasCh(36) : SpanEndX = SpanStartX : SpanEndY = YCanvasCh(30)
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(32) : sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(68) : SpanStartY = YCanvasCh(30) : SpanEndX = XCanvasCh(72) : SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanEndX = XCanvasCh(72) : SpanEndY = YCanvasCh(36) : sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        myPath.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(myPath)

        ' These are parallel arrays, one entry per label: a position (xA, yA) and its text (ss).
        ' The "1" labels sit at y = 33, the midpoint of the vertical legs, just outside them at x
        ' = 27 and 73. The "Z" labels sit near the horizontal legs at y = 28.25. All three arrays
        ' must stay the same length, because iMax is taken from xA alone.
        Dim xA() As Single = {20, 27, 30, 73, 70, 79}
        Dim yA() As Single = {35, 33, 28.25, 33, 28.25, 35}
        Dim ss() As String = {"Left", "1", "Z", "1", "Z", "Right"}
        Dim iMax As Integer = UBound(xA)
        For SharedIndex = 0 To iMax
            lbl = New Label()
            lbl.Foreground = Brushes.DimGray
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = ss(SharedIndex)
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize
            ' Subtracting half the measured height and half the width centres each label on its
            ' point, whatever the text's length.
            Canvas.SetTop(lbl, YCanvasCh(yA(SharedIndex)) - 0.5 * lblSize.Height)
            Canvas.SetLeft(lbl, XCanvasCh(xA(SharedIndex)) - 0.5 * lblSize.Width)
            CanvasCh.Children.Add(lbl)
        Next

        '****** Draw Title ****************

        lbl = New Label()  ' Add labels to canvas '

        lbl.Content = "Trapezoidal Channel"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial Bold")
        lbl.FontSize = 24
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize

        ' The title is centred on x = 50. Subtracting the full height makes its bottom edge sit at
        ' y = 3.
        SpanStartX = XCanvasCh(50) : SpanStartY = YCanvasCh(3)
        Canvas.SetLeft(lbl, SpanStartX - 0.5 * lblSize.Width)
        Canvas.SetTop(lbl, SpanStartY - 1.0 * lblSize.Height)
        CanvasCh.Children.Add(lbl)

    End Sub

End Class
