' Draws the drop-grate inlet diagram onto CanvasIn as either a plan view or a section view,
' depending on InletDropGrateView. Every shape comes from a path-data string built as " M x,y" and
' " L x,y" commands in sData, which Geometry.Parse turns into a Path that is added to the canvas.
' Positions are written as diagram coordinates and mapped through XCanvasIn and YCanvasIn after
' the xMin3/xMax3/yMin3/yMax3 bounds are set. Arrowheads come from DrawLineArrow, and each text
' label is measured before placement so it can be aligned against an anchor point. The method ends
' by adding two clickable "Plan"/"Section" text links, with the current view's link greyed out.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    '****************************************************************************************************************
    Private Sub PlotDropGrateDiagram()
        '****************************************************************************************************************

        Dim tmpDbl As Single
        Dim tmpPath As Path
        Dim tmpLabel As Label
        Dim tmpTxtBlk As TextBlock
        Dim newSize As Size
        Dim objSize As Double

        ' objSize is the font size used by every Label in both views; only the two view links at
        ' the end use a different size (24).
        objSize = 14

        IsEditingSurface = False 'Enables selecting inlet from design window

        tmpPath = New Path
        ' Clearing first means each call replaces the whole diagram. Without it, switching views
        ' would stack the new drawing on top of the old one.
        CanvasIn.Children.Clear()

        ' These bounds are set before the first XCanvasIn or YCanvasIn call in this method. The
        ' hard-coded positions below are written in a space of roughly 0-100 across and 0-65 down.
        yMax3 = 65
        yMin3 = 0
        xMax3 = 100
        xMin3 = 0

        ' InletDropGrateView 0 selects the plan drawing; any other value falls through to the
        ' section drawing. The same test later chooses which view link is greyed out.
        If InletDropGrateView = 0 Then
            '*************************************************************************************************************************************************************************
            '*************************************************************************************************************************************************************************
            'Plan Diagram
            '*************************************************************************************************************************************************************************
            '*************************************************************************************************************************************************************************
            'Draw the grate shape
            tmpPath = New Path
            ' sData and the Span* variables are not declared in this method, so they are shared
            ' state outside it. Each shape resets sData to an empty string before appending to it,
            ' so nothing from an earlier shape leaks into the next Path.
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.StrokeThickness = 3

            'Horizontal line
            SpanStartX = XCanvasIn(32) 'left line
            SpanStartY = YCanvasIn(15)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(56)
            ' Coordinates are formatted with InvariantCulture so the decimal separator is always a
            ' point. Under a culture that writes decimals with a comma, the "x,y" pairs would be
            ' ambiguous and Geometry.Parse would misread or reject them.
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndX = XCanvasIn(68) 'bottom
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndY = SpanStartY 'right line
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' The outline is an open figure with no Z command. Its last point stops 1.5 to the
            ' left of the start point, which is half the stroke thickness of 3, so the final edge
            ' runs over the starting corner instead of leaving an unjoined notch there.
            sData = sData & " L " & Convert.ToString(SpanStartX - 1.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) 'top back

            ' Geometry.Parse reads the accumulated M/L commands into a single geometry, so the
            ' whole outline is one Path element with one stroke style.
            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            'Vertical bar
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.StrokeThickness = 4
            ' The bar has a WhiteSmoke fill, and it is added to the canvas before the stripe path.
            ' Children added later paint on top, so the stripes stay visible over the fill;
            ' reversing the order would hide them.
            tmpPath.Fill = Brushes.WhiteSmoke

            SpanStartX = XCanvasIn(40) 'left line
            SpanStartY = YCanvasIn(20)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(50)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndX = XCanvasIn(60) 'bottom
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndY = YCanvasIn(20) 'right line
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndX = SpanStartX
            ' Same closing overshoot as the outline: it is 2 here because this stroke is 4 thick.
            ' The SpanEndX assignment just above does not affect the string, because the last
            ' point is written from SpanStartX.
            sData = sData & " L " & Convert.ToString(SpanStartX - 2, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) 'top back

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            'Vertical stripes
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.StrokeThickness = 4

            SpanStartY = YCanvasIn(20)
            SpanEndY = YCanvasIn(50)
            ' tmpDbl takes 42.5, 45, 47.5, 50, 52.5, 55 and 57.5, giving 7 vertical stripes
            ' strictly inside the bar's 40-60 span. A step of 2.5 is exact in Single, so the last
            ' value 57.5 is reached without rounding drift.
            For tmpDbl = 42.5 To 57.5 Step 2.5
                SpanStartX = XCanvasIn(tmpDbl)
                SpanEndX = SpanStartX
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next

            SpanStartX = XCanvasIn(40)
            SpanEndX = XCanvasIn(60)
            ' tmpDbl takes 22.5, 25, … 47.5, giving 11 horizontal stripes inside the bar's 20-50
            ' height. The x ends 40 and 60 match the bar edges exactly.
            For tmpDbl = 22.5 To 47.5 Step 2.5
                SpanStartY = YCanvasIn(tmpDbl)
                SpanEndY = SpanStartY
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next

            ' Each stripe begins with its own M command, so all 18 stripes become separate
            ' segments inside one Path rather than a connected zigzag.
            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            'Cross-slope Arrows
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.Fill = tmpPath.Stroke
            ' The cross-slope arrows use a heavier, semi-transparent stroke, and Fill is set to
            ' the stroke brush so that any closed shapes drawn in this path appear solid.
            tmpPath.StrokeThickness = 5
            tmpPath.Opacity = 0.6

            SpanStartX = XCanvasIn(25)
            SpanStartY = YCanvasIn(35)
            SpanEndX = XCanvasIn(30)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' DrawLineArrow takes both x values first and then both y values, not start and end
            ' points. Here it receives the inner end (30) before the outer end (25). The
            ' right-hand arrow follows the same inner-then-outer order, with 70 before 75.
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            tmpLabel = New Label
            tmpLabel.Content = "Cross Slope, Sx"
            tmpLabel.Foreground = Brushes.DimGray
            tmpLabel.FontFamily = New FontFamily("Arial")
            tmpLabel.FontSize = objSize
            ' Measuring with unlimited space fills DesiredSize before the label is on the canvas,
            ' so its width and height can be used to align it. The size includes the Label's own
            ' padding.
            tmpLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            newSize = tmpLabel.DesiredSize

            SpanStartX = XCanvasIn(24) 'UnslotTxt Loc Pt
            SpanStartY = YCanvasIn(35)
            ' Subtracting the full width right-aligns the label: its right edge sits at x 24, just
            ' left of the arrow that starts at 25. Subtracting half the height centres it
            ' vertically on y 35.
            Canvas.SetLeft(tmpLabel, SpanStartX - 1 * newSize.Width)
            Canvas.SetTop(tmpLabel, SpanStartY - 0.5 * newSize.Height)
            CanvasIn.Children.Add(tmpLabel)


            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.Fill = tmpPath.Stroke
            tmpPath.StrokeThickness = 5
            tmpPath.Opacity = 0.6

            SpanStartX = XCanvasIn(75)
            SpanStartY = YCanvasIn(35)
            SpanEndX = XCanvasIn(70)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            tmpLabel = New Label
            tmpLabel.Content = "Cross Slope, Sx"
            tmpLabel.Foreground = Brushes.DimGray
            tmpLabel.FontFamily = New FontFamily("Arial")
            tmpLabel.FontSize = objSize
            tmpLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            newSize = tmpLabel.DesiredSize

            SpanStartX = XCanvasIn(76) 'UnslotTxt Loc Pt
            SpanStartY = YCanvasIn(35)
            ' A zero width offset left-aligns the label so it starts at x 76, just past the right
            ' arrow's outer end at 75.
            Canvas.SetLeft(tmpLabel, SpanStartX - 0 * newSize.Width)
            Canvas.SetTop(tmpLabel, SpanStartY - 0.5 * newSize.Height)
            CanvasIn.Children.Add(tmpLabel)


            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.Fill = tmpPath.Stroke
            tmpPath.StrokeThickness = 5
            tmpPath.Opacity = 0.6

            SpanStartX = XCanvasIn(50)
            SpanStartY = YCanvasIn(63)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(58)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' When InlLoccmb is at index 0, the arrow is passed in start-to-end order and the
            ' label below reads longitudinal slope. Any other index reverses the argument order
            ' and labels it as cross slope, so the arrow's direction and its text change together.
            If InlLoccmb.SelectedIndex = 0 Then
                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            Else
                DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
            End If

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            tmpLabel = New Label
            If InlLoccmb.SelectedIndex = 0 Then
                tmpLabel.Content = "Long. Slope, So"
            Else
                tmpLabel.Content = "Cross Slope, Sx"
            End If
            tmpLabel.Foreground = Brushes.DimGray
            tmpLabel.FontFamily = New FontFamily("Arial")
            tmpLabel.FontSize = objSize
            tmpLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            newSize = tmpLabel.DesiredSize

            SpanStartX = XCanvasIn(51) 'UnslotTxt Loc Pt
            SpanStartY = YCanvasIn(61)
            ' The label is left-aligned at x 51, one unit right of the vertical arrow at x 50, and
            ' centred on y 61 between the arrow's ends at 58 and 63.
            Canvas.SetLeft(tmpLabel, SpanStartX - 0 * newSize.Width)
            Canvas.SetTop(tmpLabel, SpanStartY - 0.5 * newSize.Height)
            CanvasIn.Children.Add(tmpLabel)


            'gutter width arrow--top
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.StrokeThickness = 1
            tmpPath.Fill = tmpPath.Stroke

            ' These are the two extension lines for the gutter-width dimension. They sit at the
            ' outline's x positions, 32 and 68, and run from y 9 to 14, stopping one unit short of
            ' the outline edge at 15.
            SpanStartX = XCanvasIn(32)
            SpanStartY = YCanvasIn(9)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(14)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanStartX = XCanvasIn(68)
            SpanEndX = SpanStartX
            ' This starts a fresh M so the second extension line does not connect to the first.
            ' SpanStartY and SpanEndY carry over unchanged from the first line.
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' The dimension line is inset 0.5 from each extension line (32.5 to 67.5), so its
            ' arrow tips stop just inside them rather than on them.
            SpanStartX = XCanvasIn(32.5)
            SpanStartY = YCanvasIn(10)
            SpanEndX = XCanvasIn(67.5)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' DrawLineArrow is called once in each argument order so that both ends of the
            ' dimension line are treated alike.
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            tmpLabel = New Label
            tmpLabel.Content = "Gutter Width"
            tmpLabel.Foreground = Brushes.DimGray
            tmpLabel.FontFamily = New FontFamily("Arial")
            tmpLabel.FontSize = objSize
            tmpLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            newSize = tmpLabel.DesiredSize

            SpanStartX = XCanvasIn(50) 'UnslotTxt Loc Pt
            SpanStartY = YCanvasIn(12)
            ' Subtracting half the width and half the height centres the label on (50, 12), in the
            ' middle of the dimension line's span.
            Canvas.SetLeft(tmpLabel, SpanStartX - 0.5 * newSize.Width)
            Canvas.SetTop(tmpLabel, SpanStartY - 0.5 * newSize.Height)
            CanvasIn.Children.Add(tmpLabel)


            'grate width arrow--bottom
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.StrokeThickness = 1
            tmpPath.Fill = tmpPath.Stroke

            ' The grate-width extension lines sit at the bar edges, 40 and 60, and run from y 51
            ' to 54, just beyond the bar's lower edge at 50.
            SpanStartX = XCanvasIn(40)
            SpanStartY = YCanvasIn(51)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(54)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanStartX = XCanvasIn(60)
            SpanEndX = SpanStartX
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Unlike the other dimensions, this one is split into two pieces, 40.5-46 and 54-59.5.
            ' That leaves a gap from 46 to 54 where the centred "Grate Width" label sits on the
            ' same y 53 line.
            SpanStartX = XCanvasIn(40.5)
            SpanStartY = YCanvasIn(53)
            SpanEndX = XCanvasIn(46)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

            SpanStartX = XCanvasIn(54)
            SpanStartY = YCanvasIn(53)
            SpanEndX = XCanvasIn(59.5)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' The right piece passes its outer end first, matching the left piece, whose first
            ' argument is its outer end 40.5.
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            tmpLabel = New Label
            tmpLabel.Content = "Grate Width"
            tmpLabel.Foreground = Brushes.DimGray
            tmpLabel.FontFamily = New FontFamily("Arial")
            tmpLabel.FontSize = objSize
            tmpLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            newSize = tmpLabel.DesiredSize

            SpanStartX = XCanvasIn(50) 'UnslotTxt Loc Pt
            SpanStartY = YCanvasIn(53)
            Canvas.SetLeft(tmpLabel, SpanStartX - 0.5 * newSize.Width)
            Canvas.SetTop(tmpLabel, SpanStartY - 0.5 * newSize.Height)
            CanvasIn.Children.Add(tmpLabel)


            'gutter length arrow
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.StrokeThickness = 1
            tmpPath.Fill = tmpPath.Stroke

            ' These short horizontal ticks span x 35-39 at the bar's top and bottom, y 20 and 50,
            ' stopping one unit before the bar edge at x 40.
            SpanStartX = XCanvasIn(35)
            SpanStartY = YCanvasIn(20)
            SpanEndX = XCanvasIn(39)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanStartY = YCanvasIn(50)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' The vertical dimension at x 36 is inset 0.5 from each tick (20.5 to 49.5) and gets
            ' both ends treated by the paired DrawLineArrow calls.
            SpanStartX = XCanvasIn(36)
            SpanStartY = YCanvasIn(20.5)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(49.5)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)


            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            tmpLabel = New Label
            tmpLabel.Content = "Gutter Length"
            tmpLabel.Foreground = Brushes.DimGray
            tmpLabel.FontFamily = New FontFamily("Arial")
            tmpLabel.FontSize = objSize
            tmpLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            newSize = tmpLabel.DesiredSize

            SpanStartX = XCanvasIn(33.5) 'UnslotTxt Loc Pt
            SpanStartY = YCanvasIn(35)
            Canvas.SetLeft(tmpLabel, SpanStartX - 0 * newSize.Width)
            ' RenderTransform does not affect Canvas layout, and the rotation pivots on the
            ' label's top-left corner. After turning -90°, the text reads bottom to top and covers
            ' x from Left to Left+height and y from Top-width up to Top. The extra 1.5 heights of
            ' Top offset push that rotated block down around the y 35 anchor.
            Canvas.SetTop(tmpLabel, SpanStartY + 1.5 * newSize.Height)
            tmpLabel.RenderTransform = New RotateTransform(-90)
            CanvasIn.Children.Add(tmpLabel)

        Else
            '*************************************************************************************************************************************************************************
            '*************************************************************************************************************************************************************************
            'Section Diagram
            '*************************************************************************************************************************************************************************
            '*************************************************************************************************************************************************************************
            'Spread arrow
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.StrokeThickness = 1
            tmpPath.Fill = tmpPath.Stroke

            ' The section view begins with the spread dimension. Its extension lines sit at x 10
            ' and 90, matching the ends of the ground line drawn below, and run from y 31 to 36.
            SpanStartX = XCanvasIn(10)
            SpanStartY = YCanvasIn(31)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(36)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanStartX = XCanvasIn(90)
            SpanEndX = SpanStartX
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' The dimension line is inset 0.5 at each end (10.5 to 89.5) at y 35, with both ends
            ' passed to DrawLineArrow. The label is centred just below it, at y 37.
            SpanStartX = XCanvasIn(10.5)
            SpanStartY = YCanvasIn(35)
            SpanEndX = XCanvasIn(89.5)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            tmpLabel = New Label
            tmpLabel.Content = "Spread"
            tmpLabel.Foreground = Brushes.DimGray
            tmpLabel.FontFamily = New FontFamily("Arial")
            tmpLabel.FontSize = objSize
            tmpLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            newSize = tmpLabel.DesiredSize

            SpanStartX = XCanvasIn(50) 'UnslotTxt Loc Pt
            SpanStartY = YCanvasIn(37)
            Canvas.SetLeft(tmpLabel, SpanStartX - 0.5 * newSize.Width)
            Canvas.SetTop(tmpLabel, SpanStartY - 0.5 * newSize.Height)
            CanvasIn.Children.Add(tmpLabel)

            'Sx arrow left
            tmpLabel = New Label
            ' Only a text label is placed for each Sx marker; no path or DrawLineArrow call is
            ' made for it. The two labels mirror each other about x 50 (20.5 and 79.5) at y 22.5.
            tmpLabel.Content = "Sx"
            tmpLabel.Foreground = Brushes.DimGray
            tmpLabel.FontFamily = New FontFamily("Arial")
            tmpLabel.FontSize = objSize
            tmpLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            newSize = tmpLabel.DesiredSize

            SpanStartX = XCanvasIn(20.5) 'UnslotTxt Loc Pt
            SpanStartY = YCanvasIn(22.5)
            Canvas.SetLeft(tmpLabel, SpanStartX - 0.5 * newSize.Width)
            Canvas.SetTop(tmpLabel, SpanStartY - 0.5 * newSize.Height)
            CanvasIn.Children.Add(tmpLabel)

            'Sx arrow right
            tmpLabel = New Label
            tmpLabel.Content = "Sx"
            tmpLabel.Foreground = Brushes.DimGray
            tmpLabel.FontFamily = New FontFamily("Arial")
            tmpLabel.FontSize = objSize
            tmpLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            newSize = tmpLabel.DesiredSize

            SpanStartX = XCanvasIn(79.5) 'UnslotTxt Loc Pt
            SpanStartY = YCanvasIn(22.5)
            Canvas.SetLeft(tmpLabel, SpanStartX - 0.5 * newSize.Width)
            Canvas.SetTop(tmpLabel, SpanStartY - 0.5 * newSize.Height)
            CanvasIn.Children.Add(tmpLabel)

            'Ground line
            tmpPath = New Path
            sData = ""

            ' The ground line and the slope marks use HGLBrush instead of the DimGray used for
            ' dimensions, which sets them apart as a separate element.
            tmpPath.Stroke = HGLBrush
            tmpPath.StrokeThickness = 3

            SpanStartX = XCanvasIn(10)
            ' The 1.5 is added after mapping, so it is in canvas pixels. For this 3-thick stroke
            ' it shifts the line so one edge lies on the mapped y 30 and the whole stroke sits on
            ' one side of it.
            SpanStartY = YCanvasIn(30) + 1.5
            SpanEndX = XCanvasIn(90)
            SpanEndY = YCanvasIn(30) + 1.5
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            'longitudinal slope arrow
            tmpPath = New Path
            ' No M or L commands are appended to sData for this element, so the Path added below
            ' carries no segments. The only drawing here is whatever DrawLineArrow produces for
            ' the points x 75, y 30.75 to 80.
            sData = ""

            tmpPath.Stroke = HGLBrush
            tmpPath.StrokeThickness = 4
            tmpPath.Fill = HGLBrush

            SpanStartX = XCanvasIn(75)
            SpanStartY = YCanvasIn(30.75)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(80)
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            'Slope Label
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = HGLBrush
            tmpPath.StrokeThickness = 1

            ' These are two stacked horizontal strokes centred on x 75: the upper one spans 70-80
            ' at y 28.5 and the shorter one 72-78 at y 27.5. Both sit directly above the slope
            ' arrow's start at y 30.75.
            SpanStartX = XCanvasIn(70)
            SpanStartY = YCanvasIn(28.5)
            SpanEndX = XCanvasIn(80)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanStartX = XCanvasIn(72)
            SpanStartY = YCanvasIn(27.5)
            SpanEndX = XCanvasIn(78)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            'Draw the grate shape
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.LightGray
            tmpPath.StrokeThickness = 6


            SpanStartX = XCanvasIn(5)
            ' The grate profile is a four-point open polyline: (5, 32.5) down to (30, 20), across
            ' to (70, 20), and up to (95, 32.5). Every y is shifted by 3 pixels, half the stroke
            ' thickness of 6, so one edge of the thick stroke follows the mapped positions.
            SpanStartY = YCanvasIn(32.5) + 3
            SpanEndX = XCanvasIn(30)
            SpanEndY = YCanvasIn(20) + 3 'bottom left
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndX = XCanvasIn(70) 'bottom right
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' SpanEndY is reset to SpanStartY, so the right end returns to the same height as the
            ' left start and the profile stays symmetric about x 50.
            SpanEndY = SpanStartY 'top right
            SpanEndX = XCanvasIn(95)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            'Channel representation
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.StrokeThickness = 10

            SpanStartX = XCanvasIn(40)
            ' The channel bar spans the grate's x 40-60 at y 20. It is offset 5 pixels, half of
            ' its stroke thickness of 10, and is added after the profile so it paints over it.
            SpanStartY = YCanvasIn(20) + 5
            SpanEndX = XCanvasIn(60)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            'grate width arrow
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.StrokeThickness = 1
            tmpPath.Fill = tmpPath.Stroke

            SpanStartX = XCanvasIn(40)
            ' The grate-width dimension uses extension lines at x 40 and 60 from y 13 to 18, and
            ' the dimension line at y 14 is inset 0.5 at each end. Its label is centred at (50,
            ' 16), between the dimension line and the channel bar.
            SpanStartY = YCanvasIn(13)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(18)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanStartX = XCanvasIn(60)
            SpanEndX = SpanStartX
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanStartX = XCanvasIn(40.5)
            SpanStartY = YCanvasIn(14)
            SpanEndX = XCanvasIn(59.5)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            tmpLabel = New Label
            tmpLabel.Content = "Grate Width"
            tmpLabel.Foreground = Brushes.DimGray
            tmpLabel.FontFamily = New FontFamily("Arial")
            tmpLabel.FontSize = objSize
            tmpLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            newSize = tmpLabel.DesiredSize

            SpanStartX = XCanvasIn(50) 'UnslotTxt Loc Pt
            SpanStartY = YCanvasIn(16)
            Canvas.SetLeft(tmpLabel, SpanStartX - 0.5 * newSize.Width)
            Canvas.SetTop(tmpLabel, SpanStartY - 0.5 * newSize.Height)
            CanvasIn.Children.Add(tmpLabel)

            'gutter width arrow
            tmpPath = New Path
            sData = ""

            tmpPath.Stroke = Brushes.DimGray
            tmpPath.StrokeThickness = 1
            tmpPath.Fill = tmpPath.Stroke

            ' The gutter-width dimension uses extension lines at the profile's bend points, x 30
            ' and 70, from y 21 to 26. The dimension line is at y 25 and the label is centred at y
            ' 27.
            SpanStartX = XCanvasIn(30)
            SpanStartY = YCanvasIn(21)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(26)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanStartX = XCanvasIn(70)
            SpanEndX = SpanStartX
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanStartX = XCanvasIn(30.5)
            SpanStartY = YCanvasIn(25)
            SpanEndX = XCanvasIn(69.5)
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            tmpPath.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(tmpPath)

            tmpLabel = New Label
            tmpLabel.Content = "Gutter Width"
            tmpLabel.Foreground = Brushes.DimGray
            tmpLabel.FontFamily = New FontFamily("Arial")
            tmpLabel.FontSize = objSize
            tmpLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            newSize = tmpLabel.DesiredSize

            SpanStartX = XCanvasIn(50)
            SpanStartY = YCanvasIn(27)
            Canvas.SetLeft(tmpLabel, SpanStartX - 0.5 * newSize.Width)
            Canvas.SetTop(tmpLabel, SpanStartY - 0.5 * newSize.Height)
            CanvasIn.Children.Add(tmpLabel)

        End If


        'Now the view links
        tmpTxtBlk = New TextBlock
        ' The two view links are added after either branch, so both views always show them. They
        ' are placed from CanvasIn.Width and Height directly, not through XCanvasIn and YCanvasIn,
        ' so their position does not depend on the diagram bounds.
        tmpTxtBlk.Text = "Plan"
        tmpTxtBlk.Name = "DropGratePlan"
        tmpTxtBlk.ToolTip = "View Inlet Plan Diagram"
        tmpTxtBlk.Cursor = Cursors.Hand
        tmpTxtBlk.IsHitTestVisible = True
        ' The link for the view currently shown is LightGray and the other is DarkGray, so the
        ' current view's link is the faded one. The Section link below uses the opposite test.
        If InletDropGrateView = 0 Then
            tmpTxtBlk.Foreground = Brushes.LightGray
        Else
            tmpTxtBlk.Foreground = Brushes.DarkGray
        End If
        tmpTxtBlk.FontFamily = New FontFamily("Arial Bold")
        tmpTxtBlk.FontSize = 24
        tmpTxtBlk.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        newSize = tmpTxtBlk.DesiredSize
        ' Both links share a baseline at 90% of the canvas height. The Plan link's left edge is
        ' 1.2 of its own width left of the canvas centre, so its right edge ends 0.2 of its width
        ' short of the centre.
        SpanStartX = CanvasIn.Width * 0.5
        SpanStartY = CanvasIn.Height * 0.9
        Canvas.SetLeft(tmpTxtBlk, SpanStartX - 1.2 * newSize.Width)
        Canvas.SetTop(tmpTxtBlk, SpanStartY)
        CanvasIn.Children.Add(tmpTxtBlk)

        tmpTxtBlk = New TextBlock
        tmpTxtBlk.Text = "Section"
        tmpTxtBlk.Name = "DropGrateSection"
        tmpTxtBlk.ToolTip = "View Inlet Section Diagram"
        tmpTxtBlk.Cursor = Cursors.Hand
        tmpTxtBlk.IsHitTestVisible = True
        If InletDropGrateView = 0 Then
            tmpTxtBlk.Foreground = Brushes.DarkGray
        Else
            tmpTxtBlk.Foreground = Brushes.LightGray
        End If
        tmpTxtBlk.FontFamily = New FontFamily("Arial Bold")
        tmpTxtBlk.FontSize = 24
        tmpTxtBlk.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        newSize = tmpTxtBlk.DesiredSize
        ' SpanStartX and SpanStartY still hold the centre point and baseline computed for the Plan
        ' link. The Section link starts 0.2 of its own width right of centre, leaving a gap
        ' between the two links on either side of the midpoint.
        Canvas.SetLeft(tmpTxtBlk, SpanStartX + 0.2 * newSize.Width)
        Canvas.SetTop(tmpTxtBlk, SpanStartY)
        CanvasIn.Children.Add(tmpTxtBlk)

    End Sub


End Class
