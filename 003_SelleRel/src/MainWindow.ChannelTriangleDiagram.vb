' Draws a fixed, labelled cross-section of a triangular channel onto CanvasCh, using no input
' data. The only method clears the canvas, sets the shared diagram extents and builds each shape
' in turn. It converts diagram coordinates to canvas positions with XCanvasCh and YCanvasCh,
' writes them into the shared sData path text, and parses that text into a Path. The shared
' ChartX1/ChartY1/ChartX2/ChartY2 fields are reused as scratch points by every shape. Text labels
' are measured first so they can be placed by their own size.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Windows.Media.Animation
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Every shape and label is rebuilt from constants on each call, so the drawing does not depend
    ''' on any earlier state of the canvas.
    ''' </summary>
    Private Sub PlotChTriangDiagram()
        'Plots the Channel Triangular Diagram
        Dim Font_Size As Double = 12
        Dim tb As Label
        Dim sz As Size
        Dim p As New System.Windows.Shapes.Path()

        ' Without this clear, repeated calls would stack duplicate shapes on the canvas.
        CanvasCh.Children.Clear()

        ' The extents are assigned before the first XCanvasCh/YCanvasCh call, so all coordinates
        ' below are in a 0–100 by 0–60 diagram space.
        yMax = 60
        yMin = 0
        xMax = 100
        xMin = 0

        p = New System.Windows.Shapes.Path()
        sData = ""

        p.Stroke = HGLBrush
        p.StrokeThickness = 3

        'slope
        ChartX1 = XCanvasCh(36)
        ' The endpoints lie exactly on the banks drawn later: the left bank runs from (30,50) to
        ' (50,20), so at y=41 x = 30 + (50−41)/30·20 = 36, and symmetrically the right bank gives
        ' 64.
        ChartY1 = YCanvasCh(41)
        ChartX2 = XCanvasCh(64)
        ChartY2 = ChartY1
        ' InvariantCulture keeps "." as the decimal separator; a culture using "," would produce
        ' text such as "12,5,30" that Geometry.Parse cannot read.
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        'arrow
        p = New System.Windows.Shapes.Path()
        ' sData is reset for each shape so each Path gets only its own commands.
        sData = ""
        p.Stroke = HGLBrush
        p.StrokeThickness = 4
        p.Fill = HGLBrush
        ChartX1 = XCanvasCh(50)
        ChartY1 = YCanvasCh(42.25)
        ChartX2 = ChartX1
        ChartY2 = YCanvasCh(52)
        ' DrawLineArrow takes both x values before the y values and runs before Geometry.Parse, so
        ' any path text it adds to the shared sData goes into this shape.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        'HG line
        p = New System.Windows.Shapes.Path()
        sData = ""
        p.Stroke = HGLBrush
        p.StrokeThickness = 1
        ChartX1 = XCanvasCh(45)
        ChartY1 = YCanvasCh(40)
        ChartX2 = XCanvasCh(55)
        ChartY2 = ChartY1
        ' Each " M " starts a new subpath, so both short lines of this group are stroked by one
        ' Path.
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvasCh(47)
        ChartY1 = YCanvasCh(39)
        ChartX2 = XCanvasCh(53)
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        'channel section -- ground
        p = New System.Windows.Shapes.Path()
        sData = ""
        p.Stroke = Brushes.DarkSlateGray
        p.StrokeThickness = 3
        ' A single polyline forms the ground: flat from x 20 to 30 at y 50, down to the vertex at
        ' (50,20), up to (70,50) and flat again to x 80.
        ChartX1 = XCanvasCh(20)
        ChartY1 = YCanvasCh(50)
        ChartX2 = XCanvasCh(30)
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(50)
        ChartY2 = YCanvasCh(20)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(70)
        ChartY2 = YCanvasCh(50)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(80)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        'Invert elevation line
        p = New System.Windows.Shapes.Path()
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1
        p.Fill = Brushes.DimGray
        ' The line sits at the vertex height (y 20) and stops at x 48, two units short of the
        ' vertex at x 50.
        ChartX1 = XCanvasCh(30)
        ChartY1 = YCanvasCh(20)
        ChartX2 = XCanvasCh(48)
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The endpoints are passed in reverse, from (48,20) back to (30,20), unlike the order used
        ' for the line itself.
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        'Invert elevation label
        tb = New Label
        tb.Content = "Invert Elevation"
        tb.Foreground = Brushes.DimGray
        tb.FontFamily = New Windows.Media.FontFamily("Arial")
        tb.FontSize = 12
        ' The label has not been laid out yet, so Measure with unlimited space is needed before
        ' DesiredSize holds its natural size.
        tb.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = tb.DesiredSize
        ChartX1 = XCanvasCh(29)
        ChartY1 = YCanvasCh(20)
        ' Subtracting the full width puts the label's right edge at x 29, just left of where the
        ' line starts; subtracting half the height centres it on y 20.
        Canvas.SetLeft(tb, ChartX1 - 1 * sz.Width)
        Canvas.SetTop(tb, ChartY1 - 0.5 * sz.Height)
        CanvasCh.Children.Add(tb)

        'Total Depth line
        p = New System.Windows.Shapes.Path()
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1
        p.Fill = Brushes.DimGray
        ' The horizontal leader starts at x 53, just past the vertex, and runs out to the
        ' dimension line at x 80.
        ChartX1 = XCanvasCh(53)
        ChartY1 = YCanvasCh(20)
        ChartX2 = XCanvasCh(80)
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The dimension line at x 79 runs from y 21 to y 49, one unit inside the invert (20) and
        ' the ground top (50).
        ChartX1 = XCanvasCh(79)
        ChartY1 = YCanvasCh(21)
        ChartX2 = ChartX1
        ChartY2 = YCanvasCh(49)
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        ' The second call swaps the endpoints of the first, so DrawLineArrow runs once in each
        ' direction along the same segment.
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        'Total Depth label
        tb = New Label
        tb.Content = "Total Depth"
        tb.Foreground = Brushes.DimGray
        tb.FontFamily = New Windows.Media.FontFamily("Arial")
        tb.FontSize = 12
        tb.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = tb.DesiredSize
        ChartX1 = XCanvasCh(79)
        ChartY1 = YCanvasCh(35)
        Canvas.SetLeft(tb, ChartX1 - 0 * sz.Width)
        ' RenderTransform does not change layout, so sz comes from the unrotated text. After the
        ' −90° turn about the top-left corner the width becomes the vertical extent, so offsetting
        ' Top by one height fixes where the rotated text starts.
        Canvas.SetTop(tb, ChartY1 + 1 * sz.Height)
        tb.RenderTransform = New RotateTransform(-90)
        CanvasCh.Children.Add(tb)

        'z1=1 lines
        p = New System.Windows.Shapes.Path()
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1
        ' Each bank gets a small right-angle mark: the left one drops from (38,36) to (38,30) and
        ' turns to (42,30); the right one mirrors it from (58,30) to (62,30) and up to (62,36).
        ChartX1 = XCanvasCh(38)
        ChartY1 = YCanvasCh(36)
        ChartX2 = ChartX1
        ChartY2 = YCanvasCh(30)
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(42)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvasCh(58)
        ChartY1 = YCanvasCh(30)
        ChartX2 = XCanvasCh(62)
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(62)
        ChartY2 = YCanvasCh(36)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        'z1=1 labels
        Dim x3(5) As Single
        Dim y3(5) As Single
        Dim s3(5) As String
        x3(0) = 30 : y3(0) = 35 : s3(0) = "Left"
        x3(1) = 37 : y3(1) = 33 : s3(1) = "1"
        x3(2) = 40 : y3(2) = 28.25 : s3(2) = "Z"
        x3(3) = 63 : y3(3) = 33 : s3(3) = "1"
        x3(4) = 60 : y3(4) = 28.25 : s3(4) = "Z"
        x3(5) = 69 : y3(5) = 35 : s3(5) = "Right"
        For ItemIndex = 0 To UBound(x3)
            tb = New Label
            tb.Foreground = Brushes.DimGray
            tb.FontFamily = New Windows.Media.FontFamily("Arial")
            tb.FontSize = 12
            tb.Content = s3(ItemIndex)
            tb.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = tb.DesiredSize
            ' Each label is centred on its point by subtracting half its measured height and
            ' width.
            Canvas.SetTop(tb, YCanvasCh(y3(ItemIndex)) - 0.5 * sz.Height)
            Canvas.SetLeft(tb, XCanvasCh(x3(ItemIndex)) - 0.5 * sz.Width)
            CanvasCh.Children.Add(tb)
        Next

        'Triangular Text
        tb = New Label
        tb.Content = "Triangular"
        tb.Foreground = Brushes.DimGray
        ' The weight and style are requested through the family name here, not through FontWeight
        ' or FontStyle.
        tb.FontFamily = New Windows.Media.FontFamily("Arial Bold")
        tb.FontSize = 24
        tb.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = tb.DesiredSize
        ChartX1 = XCanvasCh(50)
        ChartY1 = YCanvasCh(3)
        ' Top is set one full height above y 3, so the title's bottom edge sits at y 3 and is
        ' centred on x 50.
        Canvas.SetLeft(tb, ChartX1 - 0.5 * sz.Width)
        Canvas.SetTop(tb, ChartY1 - 1 * sz.Height)
        CanvasCh.Children.Add(tb)

        'Upstream Text
        tb = New Label
        tb.Content = "Looking upstream"
        tb.Foreground = Brushes.DimGray
        tb.FontFamily = New Windows.Media.FontFamily("Arial Italic")
        tb.FontSize = 10
        tb.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = tb.DesiredSize
        ChartX1 = XCanvasCh(50)
        ChartY1 = YCanvasCh(2)
        Canvas.SetLeft(tb, ChartX1 - 0.5 * sz.Width)
        ' This label is centred on (50,2), so it lies around the baseline of the title above.
        Canvas.SetTop(tb, ChartY1 - 0.5 * sz.Height)
        CanvasCh.Children.Add(tb)

    End Sub


End Class
