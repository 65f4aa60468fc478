Imports C1.WPF
Imports C1.WPF.C1Chart

Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Rebuilds the inlet diagram on CanvasIn from scratch each time it runs. InletDropCurbView
    ''' chooses which of two fixed drawings is built, and the Plan and Section captions are added
    ''' under both. Every shape is a Path whose Data is parsed from a markup string collected in the
    ''' shared field sData, with each point passed through XCanvasIn or YCanvasIn. Labels are
    ''' measured and then offset by fractions of their own size. All coordinates are literal
    ''' constants, so nothing but the view flag changes what is drawn.
    ''' </summary>
    Private Sub PlotDropCurbDiagram()

        ' The flag is cleared before anything is drawn, whichever view is chosen, so it is always
        ' False once this method has run.
        IsEditingSurface = False

        ' aLabel is reused for every label, but each label gets a fresh Label instance. A WPF
        ' element can have only one parent, so adding the same instance to CanvasIn twice would
        ' throw.
        Dim aLabel As Label
        ' Holds the size of whichever label or caption was measured last. It must be read again
        ' after every Measure call, because each new element overwrites it.
        Dim aDesiredSize As System.Windows.Size

        ' This local shadows the window's own FontSize property inside this method. All ordinary
        ' labels use 14, while the Top label and the two captions set 24 directly.
        Dim FontSize As Double = 14.0
        Dim aPath As System.Windows.Shapes.Path = New System.Windows.Shapes.Path


        ' Each call rebuilds the whole diagram. Clearing first keeps the previous view's shapes
        ' and captions from stacking under the new ones.
        CanvasIn.Children.Clear()

        ' Every diagram coordinate below lies within 0 to 100 across and 0 to 65 up. These bounds
        ' are set before the first XCanvasIn or YCanvasIn call.
        yMax3 = 65
        yMin3 = 0.0#
        xMax3 = 100.0#
        xMin3 = 0.0#

        ' A value of 0 draws the top view: outline, corner blocks, total length and three
        ' cross-slope arrows. Any other value draws the section view.
        If (InletDropCurbView = 0) Then
            ' Each drawing block follows the same order: new Path, reset sData, set brushes,
            ' append M/L commands, parse, then add to CanvasIn. Making a new Path each time is
            ' required, since one Path cannot be added to the canvas twice.
            aPath = New System.Windows.Shapes.Path
            ' sData is rebuilt for every path. Reset it before each one, or the previous path's
            ' figures carry into the next Geometry.Parse.
            sData = ""
            ' The corner blocks get a DimGray 2.0 edge over a LightGray fill. The outline added
            ' later draws its 3.0 stroke over their outer sides.
            aPath.Stroke = Brushes.DimGray
            aPath.StrokeThickness = 2.0
            aPath.Fill = Brushes.LightGray

            ' Four filled corner blocks, 3 wide and 5 high, sit at the corners of the outline.
            ' They are added before the outline so the 3.0 frame paints over their outer edges.
            SpanStartX = XCanvasIn(32)
            SpanStartY = YCanvasIn(15)
            ' Bottom-left block walk: start (32,15), up to (32,20), across to (35,20), down to
            ' (35,15), back to (32,15). The final L returns to the start instead of using Z, and
            ' Fill still paints the enclosed area.
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(20)
            ' InvariantCulture keeps the decimal separator a period. In a culture that uses a
            ' comma, 12.5 would be written as "12,5", and Geometry.Parse would read it as two
            ' numbers, shifting every point after it.
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' x 35 is the inner edge of the left blocks, and the dashed inner rectangle starts at
            ' the same x. Change the two together, or the dashed corners will no longer meet the
            ' blocks.
            SpanEndX = XCanvasIn(35)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Setting SpanEndY back to the start's Y turns the walk back down, drawing the third
            ' side at the far edge of the block.
            SpanEndY = SpanStartY
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

            ' Malformed markup makes Geometry.Parse throw. That would leave the method with
            ' CanvasIn already cleared and only partly redrawn.
            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.StrokeThickness = 2.0
            aPath.Fill = Brushes.LightGray

            ' Top-left block, the same 3 by 5 size, from y 50 to 55. Its inner corner (35,50)
            ' meets the top edge of the dashed rectangle.
            SpanStartX = XCanvasIn(32)
            SpanStartY = YCanvasIn(50)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(55)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndX = XCanvasIn(35)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndY = SpanStartY
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.StrokeThickness = 2.0
            aPath.Fill = Brushes.LightGray

            ' Top-right block, 65 to 68 across. It mirrors the top-left block about x 50 (50 - 15
            ' = 35 and 50 + 15 = 65 for the inner edges).
            SpanStartX = XCanvasIn(65)
            SpanStartY = YCanvasIn(50)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(55)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndX = XCanvasIn(68)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndY = SpanStartY
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.StrokeThickness = 2.0
            aPath.Fill = Brushes.LightGray

            ' Bottom-right block, 65 to 68 by 15 to 20. With it, the four blocks sit at every
            ' corner of the 32 to 68 by 15 to 55 outline.
            SpanStartX = XCanvasIn(65)
            SpanStartY = YCanvasIn(15)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(20)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndX = XCanvasIn(68)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndY = SpanStartY
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            ' Outer outline of the inlet, 32 to 68 across and 15 to 55 up.
            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            ' No Fill is set here, so the outline's interior stays transparent and the blocks
            ' added before it remain visible inside it.
            aPath.StrokeThickness = 3.0

            ' Walk: (32,15) up to (32,55), across to (68,55), down to (68,15), then left back
            ' along the bottom edge.
            SpanStartX = XCanvasIn(32)
            SpanStartY = YCanvasIn(15)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(55)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndX = XCanvasIn(68)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' The 1.5 on the next segment is subtracted after XCanvasIn, so it is a canvas-unit
            ' offset tied to the 3.0 stroke width, not a diagram distance, and it does not change
            ' with the diagram scale.
            SpanEndY = SpanStartY
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' The outline is left open, not closed with Z. The last segment runs 1.5 past the
            ' start, half the 3.0 stroke, so it covers the gap at that corner.
            sData = sData + " L " + Convert.ToString(SpanStartX - 1.5, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            ' One path with four separate M-L segments draws the dashed inner rectangle, 35 to 65
            ' by 20 to 50, joining the inner corners of the blocks.
            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.StrokeThickness = 2.0
            ' WPF counts dash and gap lengths in multiples of StrokeThickness, so thickening this
            ' 2.0 line also stretches its dashes.
            aPath.StrokeDashArray = LineDashArray

            ' Left side at x 35 from 20 to 50. Each later M starts a new figure, so the four sides
            ' are not joined at the corners, and with no Fill they draw only as strokes.
            SpanStartX = XCanvasIn(35)
            SpanStartY = YCanvasIn(20)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(50)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Right side at x 65, over the same 20 to 50 range as the left side.
            SpanStartX = XCanvasIn(65)
            SpanStartY = YCanvasIn(20)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(50)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Bottom edge at y 20 from x 35 to 65, joining the inner corners of the two bottom
            ' blocks.
            SpanStartX = XCanvasIn(35)
            SpanStartY = YCanvasIn(20)
            SpanEndX = XCanvasIn(65)
            SpanEndY = SpanStartY
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)


            ' Top edge at y 50, joining the inner corners of the two top blocks.
            SpanStartX = XCanvasIn(35)
            SpanStartY = YCanvasIn(50)
            SpanEndX = XCanvasIn(65)
            SpanEndY = SpanStartY
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.Fill = aPath.Stroke
            aPath.StrokeThickness = 1.0

            ' Horizontal line at y 22, two units above the dashed bottom edge, running left from
            ' 45 to 36.
            SpanStartX = XCanvasIn(45)
            SpanStartY = YCanvasIn(22)
            SpanEndX = XCanvasIn(36)
            SpanEndY = SpanStartY
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' Arguments go as both X values, then both Y values, not point by point as in the path
            ' string. The arrow runs from 45 to 36, leaving 45 to 55 clear for the label centered
            ' at 50.
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

            ' aPath is local, so DrawLineArrow cannot reach it. The line itself appears only once
            ' this Parse and Add run.
            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            ' Open bracket from (36, 22) up to 48, across to 64 and back down to 22. It ends at
            ' (64, 22), which the next path starts from.
            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.StrokeThickness = 1.0

            ' The bracket starts at (36,22), exactly where the first arrow ends, so the length
            ' dimension reads as one continuous line from 45 around to 55.
            SpanStartX = XCanvasIn(36)
            SpanStartY = YCanvasIn(22)
            SpanEndX = XCanvasIn(36)
            SpanEndY = YCanvasIn(48)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Across the top at y 48 to x 64, two units below the dashed top edge at 50.
            SpanEndX = XCanvasIn(64)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Back down to y 22. SpanEndX and SpanEndY now hold the canvas point for (64,22),
            ' which the next block depends on.
            SpanEndY = SpanStartY
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.Fill = aPath.Stroke
            aPath.StrokeThickness = 1.0

            ' Starts where the previous path ended, at the right end of the bracket (64, 22). That
            ' block must stay directly before this one, and moving its end moves this arrow too.
            SpanStartX = SpanEndX
            SpanStartY = SpanEndY
            ' Runs from 64 left to 55. Together with the first arrow (45 to 36), this leaves a gap
            ' from 45 to 55 centered on x 50.
            SpanEndX = XCanvasIn(55)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' The call passes 55 then 64, matching the first arrow's 45 then 36. Both give the
            ' inner end first and the outer end second, so the two calls are mirror images about x
            ' 50.
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aLabel = New Label()
            ' Centered at (50,22) by the 0.5 factors below, inside the gap between the two arrows.
            aLabel.Content = "Total Inlet Length"
            aLabel.Foreground = Brushes.DimGray
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontSize
            ' DesiredSize stays zero until Measure runs, so the label is measured with unbounded
            ' space first. The factor on its width then anchors it, and 0.5 centers it on the
            ' point.
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aDesiredSize = aLabel.DesiredSize

            SpanStartX = XCanvasIn(50)
            SpanStartY = YCanvasIn(22)
            ' Worked case: a label 120 wide and 30 high gets Left = X - 60 and Top = Y - 15, so
            ' its center falls on the point.
            Canvas.SetLeft(aLabel, SpanStartX - 0.5 * aDesiredSize.Width)
            Canvas.SetTop(aLabel, SpanStartY - 0.5 * aDesiredSize.Height)
            CanvasIn.Children.Add(aLabel)

            ' Wide, semi-transparent strokes set the cross-slope arrows apart from the thin
            ' dimension lines.
            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.Fill = aPath.Stroke
            aPath.StrokeThickness = 5.0
            aPath.Opacity = 0.6

            ' Left cross-slope arrow from x 25 to 30 at y 35. It stops two units short of the
            ' outline at 32, level with the middle of the dashed rectangle.
            SpanStartX = XCanvasIn(25)
            SpanStartY = YCanvasIn(35)
            SpanEndX = XCanvasIn(30)
            SpanEndY = SpanStartY
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' The pairs are passed end-first here, the reverse of the path's own direction, as in
            ' the other two cross-slope arrows.
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aLabel = New Label()
            aLabel.Content = "Cross Slope, Sx"
            aLabel.Foreground = Brushes.DimGray
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontSize
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aDesiredSize = aLabel.DesiredSize

            SpanStartX = XCanvasIn(24)
            SpanStartY = YCanvasIn(35)
            ' A factor of 1.0 puts the label's right edge at x 24, one unit left of the arrow at
            ' 25. A 110-wide label gets Left = X - 110.
            Canvas.SetLeft(aLabel, SpanStartX - 1.0 * aDesiredSize.Width)
            Canvas.SetTop(aLabel, SpanStartY - 0.5 * aDesiredSize.Height)
            CanvasIn.Children.Add(aLabel)


            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.Fill = aPath.Stroke
            aPath.StrokeThickness = 5.0
            aPath.Opacity = 0.6

            ' Right cross-slope arrow from 75 to 70. It mirrors the left one about x 50 and stops
            ' two units short of the outline at 68.
            SpanStartX = XCanvasIn(75)
            SpanStartY = YCanvasIn(35)
            SpanEndX = XCanvasIn(70)
            SpanEndY = SpanStartY
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aLabel = New Label()
            aLabel.Content = "Cross Slope, Sx"
            aLabel.Foreground = Brushes.DimGray
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontSize
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aDesiredSize = aLabel.DesiredSize

            SpanStartX = XCanvasIn(76)
            SpanStartY = YCanvasIn(35)
            ' A factor of 0.0 puts the label's left edge at x 76, one unit right of the arrow at
            ' 75, mirroring the left label.
            Canvas.SetLeft(aLabel, SpanStartX - 0.0 * aDesiredSize.Width)
            Canvas.SetTop(aLabel, SpanStartY - 0.5 * aDesiredSize.Height)
            CanvasIn.Children.Add(aLabel)

            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.Fill = aPath.Stroke
            aPath.StrokeThickness = 5.0
            aPath.Opacity = 0.6

            ' Vertical arrow at x 50 from 63 down to 57. It stops two units above the outline's
            ' top at 55.
            SpanStartX = XCanvasIn(50)
            SpanStartY = YCanvasIn(63)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(57)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aLabel = New Label()
            aLabel.Content = "Cross Slope, Sx"
            aLabel.Foreground = Brushes.DimGray
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontSize
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aDesiredSize = aLabel.DesiredSize

            ' The label's left edge sits at x 51, one unit right of the vertical arrow. It is
            ' centered on y 61, inside the arrow's 57 to 63 span.
            SpanStartX = XCanvasIn(51)
            SpanStartY = YCanvasIn(61)
            Canvas.SetLeft(aLabel, SpanStartX - 0.0 * aDesiredSize.Width)
            Canvas.SetTop(aLabel, SpanStartY - 0.5 * aDesiredSize.Height)
            CanvasIn.Children.Add(aLabel)

            aLabel = New Label()
            aLabel.Content = "Top"
            aLabel.Foreground = Brushes.DimGray
            aLabel.FontFamily = New FontFamily("Arial Bold")
            aLabel.FontSize = 24
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aDesiredSize = aLabel.DesiredSize

            ' (50,35) is the center of the dashed rectangle (35 to 65 across, 20 to 50 up), so the
            ' Top label sits in the middle of the inlet.
            SpanStartX = XCanvasIn(50)
            SpanStartY = YCanvasIn(35)
            Canvas.SetLeft(aLabel, SpanStartX - 0.5 * aDesiredSize.Width)
            Canvas.SetTop(aLabel, SpanStartY - 0.5 * aDesiredSize.Height)
            CanvasIn.Children.Add(aLabel)
        Else
            ' Rounded curb outline. It goes up from 27.5 to 32.5 at x 30, curves to (32.5, 35),
            ' runs flat to 67.5, curves down to (70, 32.5) and returns to 27.5.
            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.StrokeThickness = 2.0
            aPath.Fill = Brushes.WhiteSmoke

            SpanStartX = XCanvasIn(30)
            SpanStartY = YCanvasIn(27.5)
            SpanEndX = XCanvasIn(30)
            SpanEndY = YCanvasIn(32.5)

            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Control point (30,35) is the corner this curve rounds off. A quadratic curve leaves
            ' its start heading toward the control point and arrives from it, so it starts along
            ' the vertical side and ends along the flat top.
            Dim ControlX As Single = SpanEndX
            Dim ControlY As Single = YCanvasIn(35)
            SpanEndY = ControlY
            SpanEndX = XCanvasIn(32.5)
            ' A Q command takes the control point and then the end point, four numbers in all. The
            ' current point from the previous L is the curve's start.
            sData = sData + " Q " + Convert.ToString(ControlX, CultureInfo.InvariantCulture) + "," + Convert.ToString(ControlY, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndX = XCanvasIn(67.5)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' The second control point is the top-right corner (70,35), so this curve mirrors the
            ' first about x 50.
            ControlX = XCanvasIn(70)
            SpanEndX = ControlX
            SpanEndY = YCanvasIn(32.5)
            ' ControlY still holds YCanvasIn(35) from the first curve, so both rounded corners
            ' share one control height. Set it again here if the first curve changes.
            sData = sData + " Q " + Convert.ToString(ControlX, CultureInfo.InvariantCulture) + "," + Convert.ToString(ControlY, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Down the right side at x 70 to 27.5, then back along the bottom to (30,27.5). This
            ' closes the shape so WhiteSmoke fills the whole curb profile.
            SpanEndY = SpanStartY
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.StrokeThickness = 2.0
            aPath.Fill = Brushes.WhiteSmoke

            ' Left block under the curb, 30 to 35 across and 20 to 27.5 up. Its top at 27.5 meets
            ' the bottom of the curb outline.
            SpanStartX = XCanvasIn(30)
            SpanStartY = YCanvasIn(20)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(27.5)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndX = XCanvasIn(35)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndY = SpanStartY
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.StrokeThickness = 2.0
            aPath.Fill = Brushes.WhiteSmoke

            ' Right block, 65 to 70 across, mirroring the left block about x 50. The gap between
            ' them, 35 to 65, is what the dimension at y 40 measures.
            SpanStartX = XCanvasIn(65)
            SpanStartY = YCanvasIn(20)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(27.5)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndX = XCanvasIn(70)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            SpanEndY = SpanStartY
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.StrokeThickness = 1.0
            aPath.Fill = aPath.Stroke


            ' The throat-height line runs from 20.5 to 27, half a unit inside the 20 to 27.5
            ' blocks at each end, with an arrow drawn in each direction.
            SpanStartX = XCanvasIn(50)
            SpanStartY = YCanvasIn(20.5)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(27)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aLabel = New Label()
            aLabel.Content = "Throat Height"
            aLabel.Foreground = Brushes.DimGray
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontSize
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aDesiredSize = aLabel.DesiredSize

            ' The label's right edge sits at x 49, one unit left of the throat-height line at 50.
            SpanStartX = XCanvasIn(49)
            ' 23.75 is the midpoint of 20.5 and 27, so the right-aligned label lines up with the
            ' middle of the throat-height line.
            SpanStartY = YCanvasIn(23.75)
            Canvas.SetLeft(aLabel, SpanStartX - 1.0 * aDesiredSize.Width)
            Canvas.SetTop(aLabel, SpanStartY - 0.5 * aDesiredSize.Height)
            CanvasIn.Children.Add(aLabel)

            aPath = New System.Windows.Shapes.Path
            sData = ""
            aPath.Stroke = Brushes.DimGray
            aPath.StrokeThickness = 1.0
            aPath.Fill = aPath.Stroke

            ' Extension lines at x 35 and 65 run from 36 to 42.5. The dimension line at 40 stops
            ' half a unit inside each of them.
            SpanStartX = XCanvasIn(35)
            SpanStartY = YCanvasIn(36)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(42.5)
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' SpanStartY and SpanEndY are kept from the first extension line, so the second one at
            ' x 65 spans the same 36 to 42.5.
            SpanStartX = XCanvasIn(65)
            SpanEndX = SpanStartX
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Dimension line at y 40 from 35.5 to 64.5, with arrows drawn at both ends by the two
            ' calls below.
            SpanStartX = XCanvasIn(35.5)
            SpanStartY = YCanvasIn(40)

            SpanEndX = XCanvasIn(64.5)

            SpanEndY = SpanStartY

            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)

            aLabel = New Label()
            aLabel.Content = "Partial Inlet Length (See Plan)"
            aLabel.Foreground = Brushes.DimGray
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontSize
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aDesiredSize = aLabel.DesiredSize

            ' Centered two units above the dimension line at 40, between the extension lines,
            ' which reach up to 42.5.
            SpanStartX = XCanvasIn(50)
            SpanStartY = YCanvasIn(42)
            Canvas.SetLeft(aLabel, SpanStartX - 0.5 * aDesiredSize.Width)
            Canvas.SetTop(aLabel, SpanStartY - 0.5 * aDesiredSize.Height)
            CanvasIn.Children.Add(aLabel)

            aLabel = New Label()
            aLabel.Content = "Sx"
            aLabel.Foreground = Brushes.DimGray
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontSize
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aDesiredSize = aLabel.DesiredSize

            ' The two Sx labels are mirrored about x 50 (50 - 29.5 and 50 + 29.5), beside the
            ' sloped legs of the channel line.
            SpanStartX = XCanvasIn(20.5)
            SpanStartY = YCanvasIn(26.5)
            Canvas.SetLeft(aLabel, SpanStartX - 0.5 * aDesiredSize.Width)
            Canvas.SetTop(aLabel, SpanStartY - 0.5 * aDesiredSize.Height)
            CanvasIn.Children.Add(aLabel)

            aLabel = New Label()
            aLabel.Content = "Sx"
            aLabel.Foreground = Brushes.DimGray
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontSize
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aDesiredSize = aLabel.DesiredSize

            SpanStartX = XCanvasIn(79.5)
            SpanStartY = YCanvasIn(26.5)
            Canvas.SetLeft(aLabel, SpanStartX - 0.5 * aDesiredSize.Width)
            Canvas.SetTop(aLabel, SpanStartY - 0.5 * aDesiredSize.Height)
            CanvasIn.Children.Add(aLabel)


            ' Added last so it draws over the curb shapes. YOffset is added after YCanvasIn, so
            ' the shift is 3 canvas units whatever the diagram scale. Each sloped leg changes 10
            ' units in height over 20 across.
            aPath = New System.Windows.Shapes.Path
            sData = ""
            ' Drawn in ChannelBrush at 6.0, the widest stroke in either view, so the channel line
            ' stands out over the curb drawing.
            aPath.Stroke = ChannelBrush
            aPath.StrokeThickness = 6.0
            ' The 3 is added to canvas values returned by YCanvasIn, so every point of the channel
            ' line moves by the same canvas distance.
            Dim YOffset As Integer = 3
            ' Walk, before the offset: (10,30) to (30,20), along to (70,20), then to (90,30).
            SpanStartX = XCanvasIn(10)
            SpanStartY = YCanvasIn(30) + YOffset
            SpanEndX = XCanvasIn(30)
            SpanEndY = YCanvasIn(20) + YOffset
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' The flat middle runs 30 to 70, the same span as the curb outline and its two blocks.
            SpanEndX = XCanvasIn(70)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Resetting SpanEndY to the start's Y makes the right leg end at the same height as
            ' the left leg began, so the two legs mirror each other about x 50.
            SpanEndY = SpanStartY
            SpanEndX = XCanvasIn(90)
            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            aPath.Data = Media.Geometry.Parse(sData)
            CanvasIn.Children.Add(aPath)
        End If


        ' The captions are built after the If, so they appear in both views. They are distinct
        ' TextBlocks told apart by their Name values, and no handler is attached to them in this
        ' method.
        Dim TextPlan As TextBlock
        TextPlan = New TextBlock()
        TextPlan.Text = "Plan"
        TextPlan.Name = "DropCurbPlan"
        TextPlan.ToolTip = "View Inlet Plan Diagram"
        TextPlan.Cursor = System.Windows.Input.Cursors.Hand
        TextPlan.IsHitTestVisible = True
        ' The caption of the view now shown is drawn LightGray and the other DarkGray. The Section
        ' caption below uses the opposite test.
        If (InletDropCurbView = 0) Then
            TextPlan.Foreground = Brushes.LightGray
        Else
            TextPlan.Foreground = Brushes.DarkGray
        End If

        TextPlan.FontFamily = New FontFamily("Arial Bold")
        TextPlan.FontSize = 24
        ' Measure must run before DesiredSize is read; otherwise the width used for placement
        ' would be zero.
        TextPlan.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aDesiredSize = TextPlan.DesiredSize
        ' Placed from the canvas's own Width and Height rather than XCanvasIn/YCanvasIn, so the
        ' captions stay at bottom center whatever the diagram bounds are.
        SpanStartX = CanvasIn.Width * 0.5
        ' These are CanvasIn's set Width and Height, not its rendered size, so both must be set
        ' for the captions to land where intended. Top is set straight to the 0.9 point, not
        ' centered: on a 300-high canvas, a caption's top edge sits at 270.
        SpanStartY = CanvasIn.Height * 0.9
        ' Plan's right edge sits 0.2 of its own width left of center, and Section's left edge sits
        ' 0.2 of its own width right of it. With Plan 50 wide and Section 90 wide on a 400-wide
        ' canvas, Plan spans 140 to 190 and Section starts at 218.
        Canvas.SetLeft(TextPlan, SpanStartX - 1.2 * aDesiredSize.Width)
        Canvas.SetTop(TextPlan, SpanStartY)
        CanvasIn.Children.Add(TextPlan)

        Dim TextSection = New TextBlock()
        TextSection.Text = "Section"
        TextSection.Name = "DropCurbSection"
        TextSection.ToolTip = "View Inlet Section Diagram"
        TextSection.Cursor = System.Windows.Input.Cursors.Hand
        TextSection.IsHitTestVisible = True
        If (InletDropCurbView = 0) Then
            TextSection.Foreground = Brushes.DarkGray
        Else
            TextSection.Foreground = Brushes.LightGray
        End If

        TextSection.FontFamily = New FontFamily("Arial Bold")
        TextSection.FontSize = 24
        TextSection.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ' aDesiredSize now holds the Section caption's size. The Plan caption was already placed
        ' using its own measurement, so reusing the variable here is harmless.
        aDesiredSize = TextSection.DesiredSize

        ' Reuses SpanStartX and SpanStartY from the Plan caption, so both captions share one
        ' baseline split about the canvas center.
        Canvas.SetLeft(TextSection, SpanStartX + 0.2 * aDesiredSize.Width)
        Canvas.SetTop(TextSection, SpanStartY)
        CanvasIn.Children.Add(TextSection)

    End Sub
End Class
