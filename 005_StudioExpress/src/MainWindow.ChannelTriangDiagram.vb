' Draws a fixed, labelled sketch of a triangular channel cross-section on CanvasCh: a V-shaped
' profile, a water-surface line with its marker, slope triangles, and dimension lines for invert
' elevation and total depth. Each shape is built by appending path markup to the shared sData
' string, with points converted by XCanvasCh and YCanvasCh, then parsed by Geometry.Parse into a
' new Path. Any path that calls DrawLineArrow is given whatever sData holds after that call
' returns. Labels are measured first so they can be centred on, or aligned to, an anchor point.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Shapes
Imports System.Math
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Clears CanvasCh and redraws everything from constants, so calling it again replaces the
    ''' drawing instead of stacking a second copy.
    ''' </summary>
    Private Sub PlotChTriangDiagram()

        Dim oLabel As Label, oSize As Size
        Dim Eps As Double = 14

        Dim oPth As New Path

        '-----------------------------------------------------------------------------


        CanvasCh.Children.Clear()

        ' The limits are assigned before the first XCanvasCh or YCanvasCh call, and every
        ' coordinate used below lies inside them (x 20 to 80, y 3 to 52).
        yMax = 60
        yMin = 0
        xMax = 100
        xMin = 0
        oPth = New Path

        sData = ""
        oPth.Stroke = HGLBrush
        oPth.StrokeThickness = 3
        ' Water-surface line at level 41 from x 36 to 64, between the bank level 50 and the vertex
        ' level 20 of the profile drawn further down.
        SpanStartX = XCanvasCh(36)
        SpanStartY = YCanvasCh(41)
        SpanEndX = XCanvasCh(64)
        SpanEndY = SpanStartY
        ' InvariantCulture keeps a point as the decimal separator; a culture that writes 12,5
        ' would collide with the comma separating x from y, and Geometry.Parse would fail or
        ' misread the point.
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        oPth.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(oPth)

        oPth = New Path

        sData = ""
        oPth.Stroke = HGLBrush
        oPth.StrokeThickness = 4
        oPth.Fill = HGLBrush
        SpanStartX = XCanvasCh(50)
        SpanStartY = YCanvasCh(42.25)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasCh(52)
        ' sData is emptied before this call and parsed right after it, so this path shows only
        ' what DrawLineArrow leaves in sData, with HGLBrush fill and the thicker stroke.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        oPth.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(oPth)

        oPth = New Path

        sData = ""
        oPth.Stroke = HGLBrush
        oPth.StrokeThickness = 1
        ' Two short parallel strokes, with the second one narrower (45 to 55 at level 40, then 47
        ' to 53 at level 39), written as separate M/L subpaths in one Path.
        SpanStartX = XCanvasCh(45)
        SpanStartY = YCanvasCh(40)
        SpanEndX = XCanvasCh(55)
        SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasCh(47)
        SpanStartY = YCanvasCh(39)
        SpanEndX = XCanvasCh(53)
        SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        oPth.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(oPth)

        oPth = New Path

        sData = ""
        oPth.Stroke = Brushes.DarkSlateGray
        oPth.StrokeThickness = 3
        ' Channel profile as one polyline: the bank from x 20 to 30 at level 50, down to the
        ' vertex at (50, 20), up to (70, 50), then out to 80. Each wall rises 30 over a run of 20.
        SpanStartX = XCanvasCh(20)
        SpanStartY = YCanvasCh(50)
        SpanEndX = XCanvasCh(30)
        SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasCh(50)
        SpanEndY = YCanvasCh(20)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasCh(70)
        SpanEndY = YCanvasCh(50)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasCh(80)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        oPth.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(oPth)

        oPth = New Path

        sData = ""
        oPth.Stroke = Brushes.DimGray
        oPth.StrokeThickness = 1
        oPth.Fill = Brushes.DimGray
        ' Leader for the invert label along level 20 from x 48 back to 30, stopping 2 units short
        ' of the vertex so it does not touch the profile.
        SpanStartX = XCanvasCh(30)
        SpanStartY = YCanvasCh(20)
        SpanEndX = XCanvasCh(48)
        SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' The points are passed in the reverse order of the segment just written, so DrawLineArrow
        ' receives the x 30 end as its second point.
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        oPth.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(oPth)

        oLabel = New Label
        oLabel.Content = "Invert Elevation"
        oLabel.Foreground = Brushes.DimGray
        oLabel.FontFamily = New FontFamily("Arial")
        oLabel.FontSize = 14
        oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        oSize = oLabel.DesiredSize
        SpanStartX = XCanvasCh(29)
        SpanStartY = YCanvasCh(20)
        ' Subtracting the full measured width puts the label's right edge at x 29, one unit left
        ' of the leader, and the half-height offset centres it on level 20.
        Canvas.SetLeft(oLabel, SpanStartX - 1 * oSize.Width)
        Canvas.SetTop(oLabel, SpanStartY - 0.5 * oSize.Height)
        CanvasCh.Children.Add(oLabel)

        oPth = New Path

        sData = ""
        oPth.Stroke = Brushes.DimGray
        oPth.StrokeThickness = 1
        oPth.Fill = Brushes.DimGray
        ' Extension line at vertex level from x 53 to 80, followed by a vertical dimension line at
        ' x 79 from 21 to 49, which is inset one unit from the levels 20 and 50 it measures.
        SpanStartX = XCanvasCh(53)
        SpanStartY = YCanvasCh(20)
        SpanEndX = XCanvasCh(80)
        SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanStartX = XCanvasCh(79)
        SpanStartY = YCanvasCh(21)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasCh(49)
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' Called once in each direction on the same vertical segment, one call per end.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
        oPth.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(oPth)

        oLabel = New Label
        oLabel.Content = "Total Depth"
        oLabel.Foreground = Brushes.DimGray
        oLabel.FontFamily = New FontFamily("Arial")
        oLabel.FontSize = 14
        oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        oSize = oLabel.DesiredSize
        SpanStartX = XCanvasCh(79)
        SpanStartY = YCanvasCh(35)
        ' RenderTransform rotates about the top-left corner and leaves the layout position
        ' unchanged, so the anchor is set for the unrotated box. After the -90 degree turn the
        ' text reads upward from Y(35) plus the label height and sits just right of x 79.
        Canvas.SetLeft(oLabel, SpanStartX - 0 * oSize.Width)
        Canvas.SetTop(oLabel, SpanStartY + 1 * oSize.Height)
        oLabel.RenderTransform = New RotateTransform(-90)
        CanvasCh.Children.Add(oLabel)

        oPth = New Path

        sData = ""
        oPth.Stroke = Brushes.DimGray
        oPth.StrokeThickness = 1
        ' Left slope triangle, drawn as two legs only: vertical at x 38 from 36 to 30, then
        ' horizontal to x 42. Legs of 6 and 4 keep the walls' 3-to-2 rise over run, so the absent
        ' third side would run parallel to the left wall.
        SpanStartX = XCanvasCh(38)
        SpanStartY = YCanvasCh(36)
        SpanEndX = SpanStartX
        SpanEndY = YCanvasCh(30)
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasCh(42)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ' Mirror triangle for the right wall, started with a new M: horizontal from x 58 to 62 at
        ' level 30, then vertical to 36.
        SpanStartX = XCanvasCh(58)
        SpanStartY = YCanvasCh(30)
        SpanEndX = XCanvasCh(62)
        SpanEndY = SpanStartY
        sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        SpanEndX = XCanvasCh(62)
        SpanEndY = YCanvasCh(36)
        sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        oPth.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(oPth)
        ' Parallel arrays, where entry i gives the centre point and text of one label. The digits
        ' sit beside the vertical legs, the letters at 28.25 just past the horizontal legs at 30,
        ' and Left and Right lie outside both triangles.
        Dim ax As Single() = New Single() {30, 37, 40, 63, 60, 69}
        Dim ay As Single() = New Single() {35, 33, 28.25, 33, 28.25, 35}
        Dim alabel As String() = New String() {"Left", "1", "Z", "1", "Z", "Right"}
        ' UBound is 5 for six entries, so the loop covers indices 0 to 5. ay and alabel need at
        ' least as many entries as ax, or indexing them throws.
        Dim zgL = UBound(ax)
        For SharedIndex = 0 To zgL
            oLabel = New Label
            oLabel.Foreground = Brushes.DimGray
            oLabel.FontFamily = New FontFamily("Arial")
            oLabel.FontSize = 14
            oLabel.Content = alabel(SharedIndex)
            oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            oSize = oLabel.DesiredSize
            Canvas.SetTop(oLabel, YCanvasCh(ay(SharedIndex)) - 0.5 * oSize.Height)
            Canvas.SetLeft(oLabel, XCanvasCh(ax(SharedIndex)) - 0.5 * oSize.Width)
            CanvasCh.Children.Add(oLabel)
        Next SharedIndex

        oLabel = New Label
        oLabel.Content = "Triangular Channel"
        oLabel.Foreground = Brushes.DimGray
        oLabel.FontFamily = New FontFamily("Arial Bold")
        oLabel.FontSize = 24
        oLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        oSize = oLabel.DesiredSize
        ' Title centred on x 50. Subtracting the full height puts its bottom edge on level 3.
        SpanStartX = XCanvasCh(50)
        SpanStartY = YCanvasCh(3)
        Canvas.SetLeft(oLabel, SpanStartX - 0.5 * oSize.Width)
        Canvas.SetTop(oLabel, SpanStartY - 1 * oSize.Height)
        CanvasCh.Children.Add(oLabel)

    End Sub

End Class
