' Draws a fixed, labelled bridge-profile sketch onto CanvasCh, rebuilding it on every call because
' the canvas is cleared first. Each shape is placed by passing diagram values through XCanvasCh
' and YCanvasCh. The results are written into the shared sData string as path-markup moves and
' lines, and Geometry.Parse turns that string into a new Path. Every block reuses the scratch
' fields MainMod.X1, Y1, X2 and Y2, and several blocks read a value that an earlier line left in
' them, so statements cannot be freely reordered. Children are added in drawing order, so a later
' shape paints over an earlier one wherever they overlap.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes


Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Canvas Geometry Diagrams"


    ''' <summary>
    ''' Takes no input and reads no model data. Every position, text and colour below is a literal,
    ''' so the picture is identical each time it is drawn.
    ''' </summary>
    Private Sub PlotBridgeProfDiagram()

        Dim l As Label
        Dim lp As System.Windows.Size
        Dim LSHead As Double = 14.0
        Dim p As Path = New Path

        ' Clearing first means repeated calls replace the picture rather than stacking a second
        ' copy on top of it.
        CanvasCh.Children.Clear()

        ' The bounds span 0 to 100 across and 0 to 65 up. Every literal coordinate below falls
        ' between 12 and 91 in x and between 3 and 56 in y, inside these ranges.
        yMaxS = 65.0
        yMinS = 0.0
        xMaxS = 100.0
        xMinS = 0.0

        p = New Path
        sData = ""
        p.Stroke = MainMod.HGLBrush
        p.StrokeThickness = 3.0
        ' This is the first of two identical three-part markers drawn in MainMod.HGLBrush. It has
        ' a thick horizontal bar from 13 to 22 at y 33, a filled arrow at the bar's midpoint x
        ' 17.5 running from y 34.25 to 44, and two thin bars 5 and 3 units wide at y 32 and 31.
        ' The second marker repeats the pattern with a bar from 73.25 to 86 at y 40.
        MainMod.X1 = XCanvasCh(13.0!)
        MainMod.Y1 = YCanvasCh(33.0!)
        MainMod.X2 = XCanvasCh(22.0!)
        MainMod.Y2 = YCanvasCh(33.0!)
        ' Invariant culture keeps the decimal separator a dot. Under a comma-decimal locale the
        ' comma between x and y would become ambiguous, and Geometry.Parse would reject or
        ' misplace points.
        sData = sData & " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        p = New Path
        sData = ""
        p.Stroke = MainMod.HGLBrush
        p.StrokeThickness = 4.0
        p.Fill = MainMod.HGLBrush
        MainMod.X1 = XCanvasCh(17.5!)
        MainMod.Y1 = YCanvasCh(34.25!)
        MainMod.X2 = MainMod.X1
        MainMod.Y2 = YCanvasCh(44.0!)
        ' The arguments go x1, x2, y1, y2, not point by point. Because sData was emptied just
        ' before, this path's geometry is whatever DrawLineArrow leaves in sData, and the Fill set
        ' above fills any closed figures it contains.
        DrawLineArrow(MainMod.X1, MainMod.X2, MainMod.Y1, MainMod.Y2)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        p = New Path
        sData = ""
        p.Stroke = MainMod.HGLBrush
        p.StrokeThickness = 1.0
        MainMod.X1 = XCanvasCh(15.0!)
        MainMod.Y1 = YCanvasCh(32.0!)
        MainMod.X2 = XCanvasCh(20.0!)
        MainMod.Y2 = MainMod.Y1
        sData = sData & " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        ' The second bar starts with its own M, so the two bars are separate figures in one path
        ' rather than being joined by a diagonal.
        MainMod.X1 = XCanvasCh(16.0!)
        MainMod.Y1 = YCanvasCh(31.0!)
        MainMod.X2 = XCanvasCh(19.0!)
        MainMod.Y2 = MainMod.Y1
        sData = sData & " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        p = New Path
        sData = ""
        p.Stroke = MainMod.HGLBrush
        p.StrokeThickness = 3.0
        MainMod.X1 = XCanvasCh(73.25!)
        MainMod.Y1 = YCanvasCh(40.0!)
        MainMod.X2 = XCanvasCh(86.0!)
        MainMod.Y2 = MainMod.Y1
        sData = sData & " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        p = New Path
        sData = ""
        p.Stroke = MainMod.HGLBrush
        p.StrokeThickness = 4.0
        p.Fill = MainMod.HGLBrush
        MainMod.X1 = XCanvasCh(81.5!)
        MainMod.Y1 = YCanvasCh(41.25!)
        MainMod.X2 = MainMod.X1
        MainMod.Y2 = YCanvasCh(44.0!)
        DrawLineArrow(MainMod.X1, MainMod.X2, MainMod.Y1, MainMod.Y2)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        p = New Path
        sData = ""
        p.Stroke = MainMod.HGLBrush
        p.StrokeThickness = 1.0
        MainMod.X1 = XCanvasCh(78.0!)
        MainMod.Y1 = YCanvasCh(39.0!)
        MainMod.X2 = XCanvasCh(85.0!)
        MainMod.Y2 = MainMod.Y1
        sData = sData & " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        MainMod.X1 = XCanvasCh(79.0!)
        MainMod.Y1 = YCanvasCh(38.0!)
        MainMod.X2 = XCanvasCh(84.0!)
        MainMod.Y2 = MainMod.Y1
        sData = sData & " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        p = New Path
        sData = ""
        p.Stroke = Brushes.Green
        p.StrokeThickness = 3.0
        ' The ground outline is one closed green polygon: (12,20) to (35,50) to (65,50) to
        ' (88,22), then back to (12,20) by an explicit L rather than a Z. Y2 changes to 22 before
        ' X2 moves to 88, so the fourth corner uses the new height.
        MainMod.X1 = XCanvasCh(12.0!)
        MainMod.Y1 = YCanvasCh(20.0!)
        MainMod.X2 = XCanvasCh(35.0!)
        MainMod.Y2 = YCanvasCh(50.0!)
        ' This is a plain assignment, not an append, so the path cannot pick up leftover text from
        ' the arrow blocks above. The later blocks reset sData the same way.
        sData = " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        MainMod.X2 = XCanvasCh(65.0!)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        MainMod.Y2 = YCanvasCh(22.0!)
        MainMod.X2 = XCanvasCh(88.0!)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        p = New Path
        p.Stroke = Brushes.Gray
        p.StrokeThickness = 2.0
        ' Draws a vertical station line at x 12 from y 22 to 56. The circle and label after it use
        ' the X1 and Y2 this block leaves, so they must stay right after it.
        MainMod.X1 = XCanvasCh(12.0!)
        MainMod.Y1 = YCanvasCh(22.0!)
        MainMod.X2 = MainMod.X1
        MainMod.Y2 = YCanvasCh(56.0!)
        sData = " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        Dim circ As Ellipse = New Ellipse
        circ.Stroke = p.Stroke
        circ.StrokeThickness = p.StrokeThickness
        ' The XCanvasCh result serves here as a diameter. Height copies Width so the marker stays
        ' a true circle regardless of the y scale.
        circ.Width = XCanvasCh(3.5!)
        circ.Height = circ.Width
        ' Subtracting half the width centres the circle on the line. The top is Y2 minus the full
        ' height, so the circle's box ends exactly at the line's y 56 end.
        Canvas.SetLeft(circ, MainMod.X1 - 0.5 * circ.Width)
        Canvas.SetTop(circ, MainMod.Y2 - 1.0 * circ.Height)
        CanvasCh.Children.Add(circ)

        l = New Label
        l.Content = "X-1"
        l.Foreground = Brushes.DarkSlateGray
        l.FontFamily = New FontFamily("Arial")
        l.FontSize = 14.0
        ' Measuring against infinite space gives the label's natural size before it is on screen,
        ' which the centring offsets below need.
        l.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lp = l.DesiredSize
        MainMod.Y1 = MainMod.Y2
        Canvas.SetLeft(l, MainMod.X1 - 0.5 * lp.Width)
        ' The top edge is Y2 minus half the label height minus half the circle size. The circle's
        ' centre is Y2 minus half its height, so the text centre lands on the circle centre.
        ' Example: with a circle 20 high, a label 30 high and Y2 at 300, the label top is 275 and
        ' its centre is 290, the same as the circle's.
        Canvas.SetTop(l, MainMod.Y1 - 0.5 * lp.Height - circ.Width * 0.5)
        CanvasCh.Children.Add(l)

        p = New Path
        p.Stroke = Brushes.Gray
        p.StrokeThickness = 2.0
        ' Repeats the station-line, circle and label pattern at x 50, starting from y 49 just
        ' above the deck. The next repeat is at x 88 from y 24, so all three markers end at y 56.
        MainMod.X1 = XCanvasCh(50.0!)
        MainMod.Y1 = YCanvasCh(49.0!)
        MainMod.X2 = MainMod.X1
        MainMod.Y2 = YCanvasCh(56.0!)
        sData = " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        circ = New Ellipse
        circ.Stroke = p.Stroke
        circ.StrokeThickness = p.StrokeThickness
        circ.Width = XCanvasCh(3.5!)
        circ.Height = circ.Width
        Canvas.SetLeft(circ, MainMod.X1 - 0.5 * circ.Width)
        Canvas.SetTop(circ, MainMod.Y2 - 1.0 * circ.Height)
        CanvasCh.Children.Add(circ)

        l = New Label
        l.Content = "X"
        l.Foreground = Brushes.DarkSlateGray
        l.FontFamily = New FontFamily("Arial")
        l.FontSize = 14.0
        l.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lp = l.DesiredSize
        MainMod.Y1 = MainMod.Y2
        Canvas.SetLeft(l, MainMod.X1 - 0.5 * lp.Width)
        Canvas.SetTop(l, MainMod.Y1 - 0.5 * lp.Height - circ.Width * 0.5)
        CanvasCh.Children.Add(l)

        p = New Path
        p.Stroke = Brushes.Gray
        p.StrokeThickness = 2.0
        MainMod.X1 = XCanvasCh(88.0!)
        MainMod.Y1 = YCanvasCh(24.0!)
        MainMod.X2 = MainMod.X1
        MainMod.Y2 = YCanvasCh(56.0!)
        sData = " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        circ = New Ellipse
        circ.Stroke = p.Stroke
        circ.StrokeThickness = p.StrokeThickness
        circ.Width = XCanvasCh(3.5!)
        circ.Height = circ.Width
        Canvas.SetLeft(circ, MainMod.X1 - 0.5 * circ.Width)
        Canvas.SetTop(circ, MainMod.Y2 - 1.0 * circ.Height)
        CanvasCh.Children.Add(circ)

        l = New Label
        l.Content = "X+1"
        l.Foreground = Brushes.DarkSlateGray
        l.FontFamily = New FontFamily("Arial")
        l.FontSize = 14.0
        l.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lp = l.DesiredSize
        MainMod.Y1 = MainMod.Y2
        Canvas.SetLeft(l, MainMod.X1 - 0.5 * lp.Width)
        Canvas.SetTop(l, MainMod.Y1 - 0.5 * lp.Height - circ.Width * 0.5)
        CanvasCh.Children.Add(l)

        ' Draws the deck rectangle from x 35 to 65 and from y 43 to 48, filled light gray, closed
        ' by an explicit return to its first corner.
        p = New Path
        p.Stroke = Brushes.Gray
        p.StrokeThickness = 2.0
        p.Fill = Brushes.LightGray
        MainMod.X1 = XCanvasCh(35.0!)
        MainMod.Y1 = YCanvasCh(48.0!)
        MainMod.X2 = XCanvasCh(65.0!)
        MainMod.Y2 = MainMod.Y1
        sData = " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        MainMod.Y2 = YCanvasCh(43.0!)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        MainMod.X2 = MainMod.X1
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        p = New Path
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1.0
        p.Fill = Brushes.DimGray
        ' Builds the width dimension: two ticks at x 35 and 65 from y 42 to 37, then a line at y
        ' 38 from 36 to 64, one unit inside each tick.
        MainMod.X1 = XCanvasCh(35.0!)
        MainMod.Y1 = YCanvasCh(42.0!)
        MainMod.X2 = MainMod.X1
        MainMod.Y2 = YCanvasCh(37.0!)
        sData = " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        MainMod.X1 = XCanvasCh(65.0!)
        MainMod.X2 = MainMod.X1
        sData = sData & " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        MainMod.X1 = XCanvasCh(36.0!)
        MainMod.Y1 = YCanvasCh(38.0!)
        MainMod.X2 = XCanvasCh(64.0!)
        MainMod.Y2 = MainMod.Y1
        sData = sData & " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        DrawLineArrow(MainMod.X1, MainMod.X2, MainMod.Y1, MainMod.Y2)
        ' Repeats the same call with the endpoints swapped, so both ends of the dimension line get
        ' the same arrow treatment.
        DrawLineArrow(MainMod.X2, MainMod.X1, MainMod.Y2, MainMod.Y1)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        l = New Label
        l.Content = "Deck Width"
        l.Foreground = Brushes.DimGray
        l.FontFamily = New FontFamily("Arial")
        l.FontSize = 12.0
        l.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lp = l.DesiredSize
        ' The centre of the x bounds is 0 + (100 - 0) * 0.5 = 50. This matches the deck's midpoint
        ' between 35 and 65 only while the bounds stay 0 to 100.
        MainMod.X1 = XCanvasCh(xMinS + (xMaxS - xMinS) * 0.5)
        MainMod.Y1 = YCanvasCh(38.0!)
        Canvas.SetLeft(l, MainMod.X1 - 0.5 * lp.Width)
        ' Multiplying the height by zero puts the label's top edge on the dimension line at y 38.
        Canvas.SetTop(l, MainMod.Y1 + 0.0 * lp.Height)
        CanvasCh.Children.Add(l)

        p = New Path
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1.0
        p.Fill = Brushes.DimGray

        l = New Label
        l.Content = "Embankment"
        l.Foreground = Brushes.DimGray
        l.FontFamily = New FontFamily("Arial")
        l.FontSize = 14.0
        l.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lp = l.DesiredSize
        ' Centres the label both ways at (50, 27), inside the green outline.
        MainMod.X1 = XCanvasCh(50.0!)
        MainMod.Y1 = YCanvasCh(27.0!)
        Canvas.SetLeft(l, MainMod.X1 - 0.5 * lp.Width)
        Canvas.SetTop(l, MainMod.Y1 - 0.5 * lp.Height)
        CanvasCh.Children.Add(l)

        p = New Path
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1.0
        p.Fill = Brushes.DimGray
        ' Draws a leader from the deck's left edge at 34.5 out to 32, at the deck-top height 48.
        ' The label after it is right-aligned to x 32 by subtracting its full width.
        MainMod.X1 = XCanvasCh(34.5!)
        MainMod.Y1 = YCanvasCh(48.0!)
        MainMod.X2 = XCanvasCh(32.0!)
        MainMod.Y2 = MainMod.Y1
        sData = sData & " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        DrawLineArrow(MainMod.X1, MainMod.X2, MainMod.Y1, MainMod.Y2)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        l = New Label
        l.Content = "High Chord Elev"
        l.Foreground = Brushes.DimGray
        l.FontFamily = New FontFamily("Arial")
        l.FontSize = 12.0
        l.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lp = l.DesiredSize
        MainMod.X1 = XCanvasCh(32.0!)
        MainMod.Y1 = YCanvasCh(48.0!)
        Canvas.SetLeft(l, MainMod.X1 - 1.0 * lp.Width)
        Canvas.SetTop(l, MainMod.Y1 - 0.5 * lp.Height)
        CanvasCh.Children.Add(l)

        p = New Path
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1.0
        p.Fill = Brushes.DimGray
        ' Draws a leader at y 22, the height of the outline's right-hand corner at (88,22), from x
        ' 89 to 91 where the label's left edge begins.
        MainMod.X1 = XCanvasCh(89.0!)
        MainMod.Y1 = YCanvasCh(22.0!)
        MainMod.X2 = XCanvasCh(91.0!)
        MainMod.Y2 = MainMod.Y1
        sData = sData & " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        DrawLineArrow(MainMod.X1, MainMod.X2, MainMod.Y1, MainMod.Y2)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        l = New Label
        l.Content = "Toe of Slope"
        l.Foreground = Brushes.DimGray
        l.FontFamily = New FontFamily("Arial")
        l.FontSize = 12.0
        l.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lp = l.DesiredSize
        MainMod.X1 = XCanvasCh(91.0!)
        Canvas.SetLeft(l, MainMod.X1 + 0.0 * lp.Width)
        ' Y1 still holds the y 22 set for the leader above, and only X1 was reset. Any code
        ' inserted between them that touches Y1 would move this label.
        Canvas.SetTop(l, MainMod.Y1 - 0.5 * lp.Height)
        CanvasCh.Children.Add(l)

        p = New Path
        sData = ""
        p.Stroke = Brushes.DimGray
        p.StrokeThickness = 1.0
        p.Fill = Brushes.DimGray
        ' Draws the distance dimension at y 38 from x 34 to 12.75, with arrows set up in both
        ' directions like the deck width.
        MainMod.X1 = XCanvasCh(34.0!)
        MainMod.Y1 = YCanvasCh(38.0!)
        MainMod.X2 = XCanvasCh(12.75!)
        MainMod.Y2 = MainMod.Y1
        sData = " M " & MainMod.X1.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y1.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & MainMod.X2.ToString(CultureInfo.InvariantCulture) & "," & MainMod.Y2.ToString(CultureInfo.InvariantCulture)
        DrawLineArrow(MainMod.X1, MainMod.X2, MainMod.Y1, MainMod.Y2)
        DrawLineArrow(MainMod.X2, MainMod.X1, MainMod.Y2, MainMod.Y1)
        p.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(p)

        l = New Label
        l.Content = "Downstream Distance"
        l.Foreground = Brushes.DimGray
        l.FontFamily = New FontFamily("Arial")
        l.FontSize = 12.0
        l.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lp = l.DesiredSize
        MainMod.X1 = XCanvasCh(16.0!)
        ' The label starts a fifth of its width left of x 16. It sits on top of the line, with its
        ' bottom edge on the Y1 kept from the block above.
        Canvas.SetLeft(l, MainMod.X1 - 0.2 * lp.Width)
        Canvas.SetTop(l, MainMod.Y1 - 1.0 * lp.Height)
        CanvasCh.Children.Add(l)

        l = New Label
        l.Content = "Bridge Profile"
        l.Foreground = Brushes.DimGray
        ' Bold is requested through the family name rather than through FontWeight.
        l.FontFamily = New FontFamily("Arial Bold")
        l.FontSize = 24.0
        l.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lp = l.DesiredSize
        MainMod.X1 = XCanvasCh(50.0!)
        MainMod.Y1 = YCanvasCh(3.0!)
        Canvas.SetLeft(l, MainMod.X1 - 0.5 * lp.Width)
        ' The top is Y1 minus the full height, so the title's bottom edge rests on y 3.
        Canvas.SetTop(l, MainMod.Y1 - 1.0 * lp.Height)
        CanvasCh.Children.Add(l)

    End Sub

#End Region


End Class
