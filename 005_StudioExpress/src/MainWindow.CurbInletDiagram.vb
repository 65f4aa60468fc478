' Draws a fixed explanatory sketch of a curb-opening inlet on CanvasIn. It picks one of three
' layouts: a plan view plus a front view when InletCurbView is 0, or otherwise a cross-section
' with either a horizontal or an inclined throat. Each Path is built the same way. Points in a
' 0–100 by 0–65 diagram space go through XCanvasIn and YCanvasIn and are appended to the sData
' path-markup string, which Geometry.Parse turns into the Path's data before it is added.
' DrawLineArrow adds arrowheads to dimension lines, and each Label is measured first so it can be
' aligned to an anchor point. The canvas is cleared first, and the order of Children.Add decides
' which shapes paint over others. Two clickable text blocks, Inlet and Gutter, are added last,
' with colours that follow InletCurbView.
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Shapes
Imports System.Windows
Imports System.Deployment.Application
Imports System.Windows.Media
Imports C1.WPF.C1FlexGrid
Imports C1.WPF.C1Chart
Imports System.ComponentModel.TypeDescriptor
Imports System.Globalization


Partial Public Class MainWindow
    Inherits System.Windows.Window




    ''' <summary>
    ''' Rebuilds the whole inlet sketch on every call and takes no arguments. It reads
    ''' InletCurbView, DCurbOpening, Inltype(InNo), HGLBrush and LineDashArray. It writes
    ''' IsEditingSurface, the four extents, sData and the SpanStart/SpanEnd values, none of which
    ''' are declared in this sub, so they keep this diagram's last values after it returns. Every
    ''' callout uses the same recipe: a Path holding the dimension line, DrawLineArrow for its ends,
    ''' then a Label placed from its measured size.
    ''' </summary>
    Private Sub PlotCurbInletDiagram()
        'With this sub, plot new general Curb Opening Options diagram

        IsEditingSurface = False

        Dim Txtlbl As Label
        Dim tblk As TextBlock
        ' Size shared by every callout label. The view titles and the two toggle text blocks set
        ' their size of 24 directly instead.
        Dim TxtSize As Double = 14
        Dim Path As New Path
        ' Holds the DesiredSize of whichever element was measured last and is overwritten for each
        ' one, so it must be read right after that element's Measure call.
        Dim txtblksize As Size

        ' Removes everything from the previous call, including the Inlet and Gutter toggles, so
        ' repeated calls do not stack one diagram on another.
        CanvasIn.Children.Clear()
        ' The extents are assigned before any XCanvasIn or YCanvasIn call. Every coordinate passed
        ' below lies within them: x runs from 7 to 92 and y from 10 to 60.5.
        yMax3 = 65
        yMin3 = 0
        xMax3 = 100
        xMin3 = 0

        ' Only the value 0 selects the plan-and-front layout. Any other value, not just 1, falls
        ' through to the gutter cross-section.
        If InletCurbView = 0 Then 'Curb Face Diagram

            'use plan diagram instead of curb diagram
            '''---draw plan view---'''
            Path = New Path
            ' Reset before each new shape so the markup parsed for this Path holds only its own
            ' segments and not those of the shape before it.
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 2
            'roadway surface
            SpanStartX = XCanvasIn(10)
            SpanStartY = YCanvasIn(10)
            SpanEndX = XCanvasIn(90)
            SpanEndY = SpanStartY
            ' InvariantCulture keeps '.' as the decimal mark. Path markup uses ',' between x and
            ' y, so a culture with a decimal comma would turn 12.5,40 into 12,5,40, which
            ' Geometry.Parse would split into the wrong numbers.
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' Only the y values change for the second and third lines. SpanStartX and SpanEndX
            ' keep the 10 and 90 values set above.
            SpanStartY = YCanvasIn(25)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' The third line at y 30 sits 5 units past the y-25 line. The length dimension between
            ' them is drawn at y 28.
            SpanStartY = YCanvasIn(30)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Geometry.Parse reads the accumulated markup, using M to move, L for a straight line
            ' and Q for a quadratic curve. The Path is added at once, so anything added later
            ' paints over it.
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            'gutter
            Path = New Path
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 2
            ' The white fill is added before the curb opening, so the opening's WhiteSmoke fill
            ' and its ticks paint on top of it.
            Path.Fill = Brushes.White
            ' The gutter box spans x 35 to 65 and y 12.5 to 35. Its sides are pushed 1 unit out
            ' after conversion, so the shift is in canvas units, not diagram units. For example,
            ' if XCanvasIn(35) were 210, the left edge would be at 209.
            SpanStartX = XCanvasIn(35) - 1
            SpanStartY = YCanvasIn(12.5)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(35)
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' The right side gets the matching +1, so the box is 2 canvas units wider than the
            ' opening drawn next.
            SpanEndX = XCanvasIn(65) + 1
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanEndY = SpanStartY
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' The figure returns to its start point with L instead of Z. The outline looks closed,
            ' and WPF still fills the enclosed area of an open figure.
            sData &= " L " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            'curb opening
            Path = New Path
            sData = ""
            Path.Stroke = Brushes.DimGray
            ' Twice the gutter outline's thickness, so the opening reads as the heavier shape.
            Path.StrokeThickness = 4
            Path.Fill = Brushes.WhiteSmoke
            ' The opening spans the same x 35 to 65 as the gutter, without the 1-unit widening,
            ' and y from 12.5 down to 25, the middle roadway line.
            SpanStartX = XCanvasIn(35)
            SpanStartY = YCanvasIn(12.5)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(25)
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanEndX = XCanvasIn(65)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanEndY = SpanStartY
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' The last edge stops 2 canvas units left of the starting x instead of closing with Z.
            ' The top edge therefore runs past the first vertical edge and covers the corner where
            ' the open figure's ends meet.
            sData &= " L " & Convert.ToString(SpanStartX - 2, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            'ticks
            Path = New Path
            ' All tick lines share one Path with the opening's heavy stroke. Because it is added
            ' after the opening, the ticks paint over the WhiteSmoke fill.
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 4
            SpanStartY = YCanvasIn(12.5)
            SpanEndY = YCanvasIn(25)
            ' Vertical ticks run from 37.5 to 62.5 in steps of 2.5, which gives 11 lines, each 2.5
            ' inside the opening's sides at 35 and 65. The value 2.5 and its multiples are exact
            ' in Single, so the loop reaches 62.5 without rounding drift.
            For Xv As Single = 37.5 To 62.5 Step 2.5
                SpanStartX = XCanvasIn(Xv)
                SpanEndX = SpanStartX
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next
            ' The horizontal ticks span the full opening width, so these x values are fixed before
            ' the loop and only y changes inside it.
            SpanStartX = XCanvasIn(35)
            SpanEndX = XCanvasIn(65)
            ' The y values 15, 17.5, 20 and 22.5 give four lines between the opening's edges at
            ' 12.5 and 25, matching the 2.5 spacing of the vertical ticks.
            For Yv As Single = 15 To 22.5 Step 2.5
                SpanStartY = YCanvasIn(Yv)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            'view title
            Txtlbl = New Label
            Txtlbl.Content = "Plan"
            Txtlbl.Foreground = Brushes.DimGray
            Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
            Txtlbl.FontSize = 24
            ' Measuring with an infinite constraint gives the label's natural text size before it
            ' is on the canvas. The offsets below use that size to align the label to its anchor.
            Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            txtblksize = Txtlbl.DesiredSize
            ' A zero offset puts the label's top-left corner exactly on (10,10), the start of the
            ' first roadway line.
            SpanStartX = XCanvasIn(10) '10% up from left of plot
            SpanStartY = YCanvasIn(10)
            Canvas.SetLeft(Txtlbl, SpanStartX - 0 * txtblksize.Width) '0%
            Canvas.SetTop(Txtlbl, SpanStartY - 0 * txtblksize.Height) '0%
            CanvasIn.Children.Add(Txtlbl)

            'grate width arrow
            Path = New Path
            ' Grate width dimension. A short extension line at y 12.5 runs from x 66 to 71, just
            ' right of the opening. A vertical dimension line at x 70 runs from 13.5 to 24,
            ' stopping 1 unit short of the opening's edges at 12.5 and 25.
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 1
            Path.Fill = Path.Stroke
            ' The two numbers are diagram x values, so the 1-unit gap to the opening's right side
            ' at 65 scales with the canvas, unlike the fixed ±1 used for the gutter.
            SpanStartX = XCanvasIn(66)
            SpanStartY = YCanvasIn(12.5)
            SpanEndX = XCanvasIn(71)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' The extension line's end at 71 passes the dimension line at 70, so the vertical line
            ' meets it one unit in from the end.
            SpanStartX = XCanvasIn(70)
            SpanStartY = YCanvasIn(13.5)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(24)
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' DrawLineArrow takes x-start, x-end, y-start, y-end rather than two points. It is
            ' called twice with the ends swapped so both ends of the dimension are marked. The
            ' Path itself draws only the shaft.
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            Txtlbl = New Label
            Txtlbl.Content = "Grate Width"
            Txtlbl.Foreground = Brushes.DimGray
            Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Txtlbl.FontSize = TxtSize
            Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            txtblksize = Txtlbl.DesiredSize
            ' The label is left-aligned at 70.5, half a unit right of the dimension line. It is
            ' centred vertically on 18.75, the midpoint of 12.5 and 25.
            SpanStartX = XCanvasIn(70.5)
            SpanStartY = YCanvasIn(18.75)
            Canvas.SetLeft(Txtlbl, SpanStartX - 0 * txtblksize.Width)
            ' Subtracting half the measured height centres the text on the anchor. For a label 18
            ' high the top is placed 9 above YCanvasIn(18.75).
            Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
            CanvasIn.Children.Add(Txtlbl)

            'curb opening length arrow
            Path = New Path
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 1
            Path.Fill = Path.Stroke
            ' Length dimension from 35.5 to 64.5, half a unit inside the opening's ends at 35 and
            ' 65. It runs at y 28, between the roadway lines at 25 and 30.
            SpanStartX = XCanvasIn(35.5)
            SpanStartY = YCanvasIn(28)
            SpanEndX = XCanvasIn(64.5)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' Two calls with the ends swapped, as for the width dimension, mark both ends of the
            ' horizontal line.
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            Txtlbl = New Label
            Txtlbl.Content = "Grate Length"
            Txtlbl.Foreground = Brushes.DimGray
            Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Txtlbl.FontSize = TxtSize
            Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            txtblksize = Txtlbl.DesiredSize
            ' Horizontal centring subtracts half the measured width. A label 90 wide starts 45
            ' left of XCanvasIn(50), the midpoint of 35 and 65.
            SpanStartX = XCanvasIn(50)
            SpanStartY = YCanvasIn(30)
            ' The label is centred on y 30, so it straddles the outer roadway line just below the
            ' dimension at 28.
            Canvas.SetLeft(Txtlbl, SpanStartX - 0.5 * txtblksize.Width)
            Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
            CanvasIn.Children.Add(Txtlbl)


            'gutter width arrow
            Path = New Path
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 1
            Path.Fill = Path.Stroke
            ' Gutter width dimension on the left of the gutter at x 30. It runs from 10.5 to 24,
            ' measured from just past the top roadway line at 10.
            SpanStartX = XCanvasIn(30)
            SpanStartY = YCanvasIn(10.5)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(24)
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            Txtlbl = New Label
            Txtlbl.Content = "Gutter Width"
            Txtlbl.Foreground = Brushes.DimGray
            Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Txtlbl.FontSize = TxtSize
            Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            txtblksize = Txtlbl.DesiredSize
            ' A factor of 1 right-aligns the text so it ends at XCanvasIn(29), one unit left of
            ' the dimension line. It is centred on 17.5.
            SpanStartX = XCanvasIn(29)
            SpanStartY = YCanvasIn(17.5)
            ' The same half-height offset as the other callouts centres the text vertically on its
            ' anchor.
            Canvas.SetLeft(Txtlbl, SpanStartX - 1 * txtblksize.Width)
            Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
            CanvasIn.Children.Add(Txtlbl)


            'curb face arrow
            Path = New Path
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 1
            Path.Fill = Path.Stroke
            ' A one-sided pointer from x 7 to 9 on the y-25 roadway line. Its label sits to the
            ' left of the drawing area, which starts at x 10.
            SpanStartX = XCanvasIn(7)
            SpanStartY = YCanvasIn(25)
            SpanEndX = XCanvasIn(9)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' Only one DrawLineArrow call is made, with the ends given reversed (9 to 7), because
            ' this pointer marks one end only.
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            Txtlbl = New Label
            Txtlbl.Content = "Curb Face"
            Txtlbl.Foreground = Brushes.DimGray
            Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Txtlbl.FontSize = TxtSize
            Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            txtblksize = Txtlbl.DesiredSize
            ' Right-aligned so the text ends at x 7, where the pointer line begins, and centred on
            ' the same y as the pointer.
            SpanStartX = XCanvasIn(7)
            SpanStartY = YCanvasIn(25)
            Canvas.SetLeft(Txtlbl, SpanStartX - 1 * txtblksize.Width)
            Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
            CanvasIn.Children.Add(Txtlbl)


            ''''---draw section view---'''
            'highway slab
            Path = New Path
            ' Start of the front view, below the plan. The slab is a filled band from y 43 to 46
            ' across x 10 to 90. It is added before the outline so the outline's lines paint over
            ' its edges.
            sData = ""
            Path.Stroke = Brushes.LightGray
            ' A thickness of 0 leaves only the fill visible, so the band's borders come from the
            ' outline Path drawn next.
            Path.StrokeThickness = 0
            Path.Fill = Brushes.LightGray
            SpanStartX = XCanvasIn(10)
            SpanStartY = YCanvasIn(43)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(46)
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanEndX = XCanvasIn(90)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanEndY = SpanStartY
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' As with the gutter box, the band is closed by a line back to its first point instead
            ' of Z.
            sData &= " L " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            'outline
            Path = New Path
            ' One Path holds the three full-width lines at y 43, 46 and 59 and the three-sided
            ' curb face outline. They are separate subpaths, each opened with M.
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 2
            'road surface
            SpanStartX = XCanvasIn(10)
            SpanStartY = YCanvasIn(43)
            SpanEndX = XCanvasIn(90)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanStartY = YCanvasIn(46)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' The third line, at y 59, is the level the Top of Curb pointer marks further down.
            SpanStartY = YCanvasIn(59)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            'curb face
            SpanStartX = XCanvasIn(35)
            SpanStartY = YCanvasIn(46)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(56)
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanEndX = XCanvasIn(65)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            SpanEndY = SpanStartY
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            'curb opening arrow
            Path = New Path
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 1
            Path.Fill = Path.Stroke
            ' Throat height dimension, built like the plan's grate width. An extension line at y
            ' 56 runs from x 66 to 71, and a vertical line at x 70 runs from 47 to 55, 1 unit
            ' inside the face's edges at 46 and 56.
            SpanStartX = XCanvasIn(66)
            SpanStartY = YCanvasIn(56)
            SpanEndX = XCanvasIn(71)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' The dimension line sits at the same x as the plan's width dimension, so both
            ' callouts line up in one column.
            SpanStartX = XCanvasIn(70)
            SpanStartY = YCanvasIn(47)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasIn(55)
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            Txtlbl = New Label
            Txtlbl.Content = "Throat Height (See Gutter diagram)"
            Txtlbl.Foreground = Brushes.DimGray
            Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Txtlbl.FontSize = TxtSize
            Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            txtblksize = Txtlbl.DesiredSize
            ' Left-aligned half a unit right of the dimension line and centred on 51, the midpoint
            ' of 46 and 56.
            SpanStartX = XCanvasIn(70.5)
            SpanStartY = YCanvasIn(51)
            Canvas.SetLeft(Txtlbl, SpanStartX - 0 * txtblksize.Width)
            Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
            CanvasIn.Children.Add(Txtlbl)

            'curb opening length arrow
            Path = New Path
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 1
            Path.Fill = Path.Stroke
            ' Length dimension across the face at y 51, half a unit inside its ends at 35 and 65,
            ' matching the plan's length dimension.
            SpanStartX = XCanvasIn(35.5)
            SpanStartY = YCanvasIn(51)
            SpanEndX = XCanvasIn(64.5)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            Txtlbl = New Label
            Txtlbl.Content = "Curb Opening Length"
            Txtlbl.Foreground = Brushes.DimGray
            Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Txtlbl.FontSize = TxtSize
            Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            txtblksize = Txtlbl.DesiredSize
            ' The label is anchored at 52.5, 1.5 below the dimension line at 51, and centred
            ' across x 50.
            SpanStartX = XCanvasIn(50)
            SpanStartY = YCanvasIn(52.5)
            Canvas.SetLeft(Txtlbl, SpanStartX - 0.5 * txtblksize.Width)
            Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
            CanvasIn.Children.Add(Txtlbl)

            'top of curb arrow
            Path = New Path
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 1
            Path.Fill = Path.Stroke
            ' One-sided pointer at y 59 beside the top full-width line, drawn the same way as the
            ' Curb Face pointer.
            SpanStartX = XCanvasIn(7)
            SpanStartY = YCanvasIn(59)
            SpanEndX = XCanvasIn(9)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            Txtlbl = New Label
            Txtlbl.Content = "Top of Curb"
            Txtlbl.Foreground = Brushes.DimGray
            Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Txtlbl.FontSize = TxtSize
            Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            txtblksize = Txtlbl.DesiredSize
            SpanStartX = XCanvasIn(7)
            SpanStartY = YCanvasIn(59)
            Canvas.SetLeft(Txtlbl, SpanStartX - 1 * txtblksize.Width)
            Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
            CanvasIn.Children.Add(Txtlbl)

            'top of highway slab
            Path = New Path
            sData = ""
            Path.Stroke = Brushes.DimGray
            Path.StrokeThickness = 1
            Path.Fill = Path.Stroke
            ' The pointer sits at y 46, the top of the slab band and the top of the curb face, and
            ' is labelled Gutter.
            SpanStartX = XCanvasIn(7)
            SpanStartY = YCanvasIn(46)
            SpanEndX = XCanvasIn(9)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
            Path.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(Path)

            Txtlbl = New Label
            Txtlbl.Content = "Gutter"
            Txtlbl.Foreground = Brushes.DimGray
            Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
            Txtlbl.FontSize = TxtSize
            Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            txtblksize = Txtlbl.DesiredSize
            SpanStartX = XCanvasIn(7)
            SpanStartY = YCanvasIn(46)
            Canvas.SetLeft(Txtlbl, SpanStartX - 1 * txtblksize.Width)
            Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
            CanvasIn.Children.Add(Txtlbl)


            'view title
            Txtlbl = New Label
            Txtlbl.Content = "Front"
            Txtlbl.Foreground = Brushes.DimGray
            Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
            Txtlbl.FontSize = 24
            Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            txtblksize = Txtlbl.DesiredSize
            ' The Front title uses zero offsets, so its top-left corner is at (10, 42.5), just
            ' above the slab band that starts at 43.
            SpanStartX = XCanvasIn(10) '10% up from left of plot
            SpanStartY = YCanvasIn(42.5)
            Canvas.SetLeft(Txtlbl, SpanStartX - 0 * txtblksize.Width) '0%
            Canvas.SetTop(Txtlbl, SpanStartY - 0 * txtblksize.Height) '0%
            CanvasIn.Children.Add(Txtlbl)

        Else 'Sag or On Grade
            ' Or does not short-circuit, so Inltype(InNo) is read even when DCurbOpening is
            ' "Horiz", and InNo must be a valid index in every case. An Inltype of 2 or 3 forces
            ' the horizontal layout whatever DCurbOpening holds. Every other combination draws the
            ' inclined throat.
            If DCurbOpening = "Horiz" Or Inltype(InNo) = 2 Or Inltype(InNo) = 3 Then 'Horizontal throat
                'road surface
                Path = New Path
                sData = ""
                ' The surface line uses the shared HGLBrush and runs from x 40 to 84 at y 48.
                Path.Stroke = HGLBrush
                Path.StrokeThickness = 3
                SpanStartX = XCanvasIn(40)
                SpanStartY = YCanvasIn(48)
                SpanEndX = XCanvasIn(84)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                'flow
                Path = New Path
                ' No M or L segments are appended here, so sData stays empty. The downward arrow
                ' from (60,49.25) to (60,60) comes only from the DrawLineArrow call.
                sData = ""
                Path.Stroke = HGLBrush
                Path.StrokeThickness = 4
                Path.Fill = HGLBrush
                SpanStartX = XCanvasIn(60)
                SpanStartY = YCanvasIn(49.25)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(60)
                ' A single call marks the flow direction only, unlike the two-call dimension
                ' lines.
                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                Path = New Path
                sData = ""
                Path.Stroke = HGLBrush
                Path.StrokeThickness = 1
                ' Two short lines above the surface, at y 47 (x 55 to 65) and y 46 (x 57 to 63).
                ' The upper one is shorter by 2 units on each side.
                SpanStartX = XCanvasIn(55)
                SpanStartY = YCanvasIn(47)
                SpanEndX = XCanvasIn(65)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanStartX = XCanvasIn(57)
                SpanStartY = YCanvasIn(46)
                SpanEndX = XCanvasIn(63)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                'curb opening spread
                Path = New Path
                ' Spread dimension. Extension lines run at x 40 (52.5 to 57.5) and x 84 (49 to
                ' 57.5), the two ends of the surface. The dimension line at y 55 runs from 41 to
                ' 83, 1 unit inside each.
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 1
                Path.Fill = Path.Stroke
                SpanStartX = XCanvasIn(40)
                SpanStartY = YCanvasIn(52.5)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(57.5)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanStartX = XCanvasIn(84)
                SpanStartY = YCanvasIn(49)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(57.5)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                ' The dimension line sits inside the extension lines, at the y where both of them
                ' are drawn.
                SpanStartX = XCanvasIn(41)
                SpanStartY = YCanvasIn(55)
                SpanEndX = XCanvasIn(83)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                Txtlbl = New Label
                Txtlbl.Content = "Spread"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Txtlbl.FontSize = TxtSize
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' The label is centred at x 60, the flow arrow's x, and at y 57, just past the
                ' dimension line at 55.
                SpanStartX = XCanvasIn(60)
                SpanStartY = YCanvasIn(57)
                Canvas.SetLeft(Txtlbl, SpanStartX - 0.5 * txtblksize.Width)
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
                CanvasIn.Children.Add(Txtlbl)

                ' The profile polyline runs (10,45) → (10,10) → (40,10) → (40,30) → (60,40) →
                ' (90,50). The segment from 40 to 60 falls 10 over 20 (0.5) and the one from 60 to
                ' 90 falls 10 over 30 (about 0.33). The Sw and Sx labels are placed beside these
                ' two segments.
                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 3
                SpanStartX = XCanvasIn(10)
                SpanStartY = YCanvasIn(45)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(10)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(40)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndY = YCanvasIn(30)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                ' The break at (60,40) is where the steeper and gentler segments meet. Both dashed
                ' lines and the gutter width extension line below end at this point.
                SpanEndX = XCanvasIn(60)
                SpanEndY = YCanvasIn(40)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(90)
                SpanEndY = YCanvasIn(50)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                'ground
                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 3
                Path.Fill = Brushes.WhiteSmoke
                ' The ground polygon runs (10,52.5) → (10,45) → (40,45) → (40,50), curves to
                ' (37.5,52.5), then returns to the start. It is added after the profile.
                SpanStartX = XCanvasIn(10)
                SpanStartY = YCanvasIn(52.5)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(45)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(40)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndY = YCanvasIn(50)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                ' The corner point (x 40, the start's y 52.5) is copied before SpanEndX and
                ' SpanEndY move on, because it becomes the Q control point.
                Dim curveX As Single = SpanEndX
                Dim curveY As Single = SpanStartY
                SpanEndX = XCanvasIn(37.5)
                SpanEndY = SpanStartY
                ' The Q command bends from (40,50) to (37.5,52.5) using the corner (40,52.5) as
                ' its control point. This rounds the corner instead of making a right angle.
                sData &= " Q " & Convert.ToString(curveX, CultureInfo.InvariantCulture) & "," & Convert.ToString(curveY, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                ' A thin dashed line from (40,33.33) to the break at (60,40). It extends the
                ' gentler 1/3 slope back 20 units: 40 − 20/3 ≈ 33.33.
                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 1
                Path.StrokeDashArray = LineDashArray
                SpanStartX = XCanvasIn(40)
                SpanStartY = YCanvasIn(33.33)
                SpanEndX = XCanvasIn(60)
                SpanEndY = YCanvasIn(40)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                ' A heavier dashed line from (40,27.5) to the same break point. Its start height
                ' is the top tick of the Local Depression dimension below.
                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 2
                Path.StrokeDashArray = LineDashArray
                SpanStartX = XCanvasIn(40)
                SpanStartY = YCanvasIn(27.5)
                SpanEndX = XCanvasIn(60)
                SpanEndY = YCanvasIn(40)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                ' Gutter width dimension. A vertical extension line at x 60 runs from 20 down to
                ' 39, stopping 1 unit short of the break at y 40.
                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 1
                Path.Fill = Path.Stroke
                SpanStartX = XCanvasIn(60)
                SpanStartY = YCanvasIn(20)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(39)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                ' The dimension line at y 22.5 runs from x 41 to 59, 1 unit inside the profile's
                ' vertical step at 40 and the extension line at 60.
                SpanStartX = XCanvasIn(41)
                SpanStartY = YCanvasIn(22.5)
                SpanEndX = XCanvasIn(59)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                Txtlbl = New Label
                Txtlbl.Content = "Gutter Width"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Txtlbl.FontSize = TxtSize
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' The label is centred at (50,20), the midpoint of 40 and 60, slightly past the
                ' dimension line at 22.5.
                SpanStartX = XCanvasIn(50)
                SpanStartY = YCanvasIn(20)
                Canvas.SetLeft(Txtlbl, SpanStartX - 0.5 * txtblksize.Width)
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
                CanvasIn.Children.Add(Txtlbl)

                ' Throat height dimension. A tick at y 33.33 runs from x 30 to 39, level with the
                ' thin dashed line's start.
                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 1
                Path.Fill = Path.Stroke
                SpanStartX = XCanvasIn(30)
                SpanStartY = YCanvasIn(33.33)
                SpanEndX = XCanvasIn(39)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                ' The vertical line at x 31 runs from 34.25 to 44, inside the tick at 33.33 and
                ' the ground top at 45.
                SpanStartX = XCanvasIn(31)
                SpanStartY = YCanvasIn(34.25)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(44)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                Txtlbl = New Label
                Txtlbl.Content = "Throat Height"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Txtlbl.FontSize = TxtSize
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' Right-aligned so the text ends at x 30, left of the dimension line, and centred
                ' on y 39.
                SpanStartX = XCanvasIn(30)
                SpanStartY = YCanvasIn(39)
                Canvas.SetLeft(Txtlbl, SpanStartX - 1 * txtblksize.Width)
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
                CanvasIn.Children.Add(Txtlbl)


                ' Local depression dimension. A tick at y 27.5 runs from 30 to 39, level with the
                ' heavy dashed line's start.
                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 1
                Path.Fill = Path.Stroke
                SpanStartX = XCanvasIn(30)
                SpanStartY = YCanvasIn(27.5)
                SpanEndX = XCanvasIn(39)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                ' The vertical line runs from 28.25 to 32.5 at x 31, between the ticks at 27.5 and
                ' 33.33.
                SpanStartX = XCanvasIn(31)
                SpanStartY = YCanvasIn(28.25)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(32.5)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                Txtlbl = New Label
                Txtlbl.Content = "Local Depression, a"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Txtlbl.FontSize = TxtSize
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                SpanStartX = XCanvasIn(30)
                ' The label is centred on 30.38, the midpoint of the dimension line's ends 28.25
                ' and 32.5 (30.375), and right-aligned at x 30.
                SpanStartY = YCanvasIn(30.38)
                Canvas.SetLeft(Txtlbl, SpanStartX - 1 * txtblksize.Width)
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
                CanvasIn.Children.Add(Txtlbl)

                Txtlbl = New Label
                Txtlbl.Content = "Sx"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Txtlbl.FontSize = TxtSize
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' Centred at (75,43). The gentler segment passes y 45 at x 75, so the label sits
                ' just beside that slope.
                SpanStartX = XCanvasIn(75)
                SpanStartY = YCanvasIn(43)
                Canvas.SetLeft(Txtlbl, SpanStartX - 0.5 * txtblksize.Width)
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
                CanvasIn.Children.Add(Txtlbl)


                ' A one-sided pointer from (45,33.25) to (44,39) with a single DrawLineArrow. The
                ' steeper segment is at y 32.5 when x is 45, so the pointer starts 0.75 past it.
                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 1
                Path.Fill = Path.Stroke
                SpanStartX = XCanvasIn(45)
                SpanStartY = YCanvasIn(33.25)
                SpanEndX = XCanvasIn(44)
                SpanEndY = YCanvasIn(39)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                Txtlbl = New Label
                Txtlbl.Content = "Sw"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Txtlbl.FontSize = TxtSize
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' Centred at (43.5,40.5), just past the pointer's end at (44,39).
                SpanStartX = XCanvasIn(43.5)
                SpanStartY = YCanvasIn(40.5)
                Canvas.SetLeft(Txtlbl, SpanStartX - 0.5 * txtblksize.Width)
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
                CanvasIn.Children.Add(Txtlbl)

                'view title
                Txtlbl = New Label
                Txtlbl.Content = "Horizontal Throat"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
                Txtlbl.FontSize = 24
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' Left-aligned at x 68 and centred on 22.5, the same height as the gutter width
                ' dimension line.
                SpanStartX = XCanvasIn(68)
                SpanStartY = YCanvasIn(22.5)
                Canvas.SetLeft(Txtlbl, SpanStartX - 0 * txtblksize.Width) '0%
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height)
                CanvasIn.Children.Add(Txtlbl)

            Else 'Inclined throat
                'road surface
                Path = New Path
                ' The inclined layout shifts the water surface 5 right and 2 down compared with
                ' the horizontal one: x 45 to 89 at y 50.
                sData = ""
                Path.Stroke = HGLBrush
                Path.StrokeThickness = 3
                SpanStartX = XCanvasIn(45)
                SpanStartY = YCanvasIn(50)
                SpanEndX = XCanvasIn(89)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                'flow
                Path = New Path
                ' As in the horizontal layout, sData stays empty. The arrow from (60,51) to
                ' (60,60.5) comes only from DrawLineArrow.
                sData = ""
                Path.Stroke = HGLBrush
                Path.StrokeThickness = 4
                Path.Fill = HGLBrush
                SpanStartX = XCanvasIn(60)
                SpanStartY = YCanvasIn(51)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(60.5)
                ' A single call marks the flow direction only, as in the horizontal layout.
                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                Path = New Path
                sData = ""
                Path.Stroke = HGLBrush
                Path.StrokeThickness = 1
                ' The same two-line symbol as in the horizontal layout, moved down 2 to y 49 and
                ' 48.
                SpanStartX = XCanvasIn(55)
                SpanStartY = YCanvasIn(49)
                SpanEndX = XCanvasIn(65)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanStartX = XCanvasIn(57)
                SpanStartY = YCanvasIn(48)
                SpanEndX = XCanvasIn(63)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                'curb opening spread
                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 1
                Path.Fill = Path.Stroke
                ' Spread extension lines at x 45 (53.5 to 57.5) and x 89 (51 to 57.5), the ends of
                ' the surface line.
                SpanStartX = XCanvasIn(45)
                SpanStartY = YCanvasIn(53.5)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(57.5)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanStartX = XCanvasIn(89)
                SpanStartY = YCanvasIn(51)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(57.5)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                ' The dimension line at y 56 runs from 46 to 88, 1 unit inside each extension
                ' line.
                SpanStartX = XCanvasIn(46)
                SpanStartY = YCanvasIn(56)
                SpanEndX = XCanvasIn(88)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                Txtlbl = New Label
                Txtlbl.Content = "Spread"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Txtlbl.FontSize = TxtSize
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' Centred at x 67, the midpoint of the surface ends 45 and 89, at y 58.
                SpanStartX = XCanvasIn(67)
                SpanStartY = YCanvasIn(58)
                Canvas.SetLeft(Txtlbl, SpanStartX - 0.5 * txtblksize.Width)
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
                CanvasIn.Children.Add(Txtlbl)

                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 3
                ' The profile runs (10,42.5) → (10,10) → (40,10) → (40,30) → (47.5,37.5) →
                ' (70,47.5) → (92,50.3).
                SpanStartX = XCanvasIn(10)
                SpanStartY = YCanvasIn(42.5)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(10)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(40)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndY = YCanvasIn(30)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                ' The segment from (40,30) to (47.5,37.5) falls 7.5 over 7.5, a slope of 1. It is
                ' the inclined face that gives this layout its title.
                SpanEndX = XCanvasIn(47.5)
                SpanEndY = YCanvasIn(37.5)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(70)
                SpanEndY = YCanvasIn(47.5)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                ' The gutter segment from 47.5 to 70 falls 10 over 22.5 (about 0.44), and the
                ' final one to x 92 falls 2.8 over 22 (about 0.13). The profile ends 3 units past
                ' the surface line's end at 89.
                SpanEndX = XCanvasIn(92)
                SpanEndY = YCanvasIn(50.3)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                'ground
                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 3
                Path.Fill = Brushes.WhiteSmoke
                ' The ground polygon runs (10,52.5) → (10,42.5) → (37.5,42.5) → (45,50) →
                ' (45,52.5), then back to the start.
                SpanStartX = XCanvasIn(10)
                SpanStartY = YCanvasIn(52.5)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(42.5)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(37.5)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                ' The sloped edge from (37.5,42.5) to (45,50) also has slope 1, so it runs
                ' parallel to the profile's inclined face, 2.5 to the left and 12.5 further along
                ' y.
                SpanEndX = XCanvasIn(45)
                SpanEndY = YCanvasIn(50)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndY = YCanvasIn(52.5)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 1
                Path.Fill = Path.Stroke
                ' Gutter width extension lines at x 47.5 (30 to 36.5) and x 70 (30 to 46.5). Each
                ' stops 1 unit short of the profile points at y 37.5 and 47.5.
                SpanStartX = XCanvasIn(47.5)
                SpanStartY = YCanvasIn(30)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(36.5)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanStartX = XCanvasIn(70)
                SpanStartY = YCanvasIn(30)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(46.5)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)


                ' The dimension line at y 31 runs from 48.25 to 69, just inside the extension
                ' lines at 47.5 and 70.
                SpanStartX = XCanvasIn(48.25)
                SpanStartY = YCanvasIn(31)
                SpanEndX = XCanvasIn(69)
                SpanEndY = SpanStartY
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                Txtlbl = New Label
                Txtlbl.Content = "Gutter Width"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Txtlbl.FontSize = TxtSize
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' Centred at 58.75, the midpoint of 47.5 and 70, at y 33, just past the dimension
                ' line.
                SpanStartX = XCanvasIn(58.75)
                SpanStartY = YCanvasIn(33)
                Canvas.SetLeft(Txtlbl, SpanStartX - 0.5 * txtblksize.Width)
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
                CanvasIn.Children.Add(Txtlbl)

                Path = New Path
                sData = ""
                Path.Stroke = Brushes.DimGray
                Path.StrokeThickness = 1
                Path.Fill = Path.Stroke
                ' The throat height dimension is diagonal, from (44,35) to (40.25,44.5), with
                ' arrowheads at both ends from two swapped calls. It is the only slanted two-ended
                ' dimension in the sketch.
                SpanStartX = XCanvasIn(44)
                SpanStartY = YCanvasIn(35)
                SpanEndX = XCanvasIn(40.25)
                SpanEndY = YCanvasIn(44.5)
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
                Path.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(Path)

                Txtlbl = New Label
                Txtlbl.Content = "Throat Height"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Txtlbl.FontSize = TxtSize
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' Right-aligned so the text ends at x 41.75, left of the diagonal, and centred on
                ' 38.75.
                SpanStartX = XCanvasIn(41.75)
                SpanStartY = YCanvasIn(38.75)
                Canvas.SetLeft(Txtlbl, SpanStartX - 1 * txtblksize.Width)
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
                CanvasIn.Children.Add(Txtlbl)

                Txtlbl = New Label
                Txtlbl.Content = "Sx"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Txtlbl.FontSize = TxtSize
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' Centred at (80,46.75). The final profile segment is at about y 48.8 when x is
                ' 80, so the label sits just beside it.
                SpanStartX = XCanvasIn(80)
                SpanStartY = YCanvasIn(46.75)
                Canvas.SetLeft(Txtlbl, SpanStartX - 0.5 * txtblksize.Width)
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
                CanvasIn.Children.Add(Txtlbl)

                Txtlbl = New Label
                Txtlbl.Content = "Sw"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial")
                Txtlbl.FontSize = TxtSize
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' Centred at (59,40), beside the steeper gutter segment, which is at about y 42.6
                ' when x is 59.
                SpanStartX = XCanvasIn(59)
                SpanStartY = YCanvasIn(40)
                Canvas.SetLeft(Txtlbl, SpanStartX - 0.5 * txtblksize.Width)
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height) '50% down from text start 
                CanvasIn.Children.Add(Txtlbl)

                'view title
                Txtlbl = New Label
                Txtlbl.Content = "Inclined Throat"
                Txtlbl.Foreground = Brushes.DimGray
                Txtlbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
                Txtlbl.FontSize = 24
                Txtlbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                txtblksize = Txtlbl.DesiredSize
                ' Left-aligned at x 73, 5 right of where the horizontal-throat title starts, and
                ' at the same height of 22.5.
                SpanStartX = XCanvasIn(73)
                SpanStartY = YCanvasIn(22.5)
                Canvas.SetLeft(Txtlbl, SpanStartX - 0 * txtblksize.Width) '0%
                Canvas.SetTop(Txtlbl, SpanStartY - 0.5 * txtblksize.Height)
                CanvasIn.Children.Add(Txtlbl)

            End If
        End If

        ' Both toggles are added in every layout, after the diagram, so they paint over anything
        ' beneath them. The hand cursor, tooltip and explicit hit-testing mark them as clickable.
        tblk = New TextBlock
        tblk.Text = "Inlet"
        ' The two blocks get distinct Names, CurbDiagram and GutterDiagram, so they can be told
        ' apart by name.
        tblk.Name = "CurbDiagram"
        tblk.ToolTip = "View Inlet Diagram"
        tblk.Cursor = Input.Cursors.Hand
        tblk.IsHitTestVisible = True
        ' The label of the view currently shown is LightGray and the other is DarkGray. When
        ' InletCurbView is 0, Inlet is LightGray and Gutter is DarkGray; any other value reverses
        ' them.
        If InletCurbView = 0 Then
            tblk.Foreground = Brushes.LightGray
        Else
            tblk.Foreground = Brushes.DarkGray
        End If

        tblk.FontFamily = New Windows.Media.FontFamily("Arial Bold")
        tblk.FontSize = 24
        ' Measured with an infinite constraint so the side-by-side placement below can use each
        ' block's natural width.
        tblk.Measure(New Size(Double.PositiveInfinity,
                              Double.PositiveInfinity))
        txtblksize = tblk.DesiredSize
        ' The anchor is the canvas centre across and 90% down, computed directly from CanvasIn's
        ' size instead of through XCanvasIn or YCanvasIn. For a canvas 600 wide and 400 high, the
        ' anchor is (300,360).
        SpanStartX = CanvasIn.Width * 0.5
        SpanStartY = CanvasIn.Height * 0.9


        ' The Inlet block's right edge ends 0.2 of its own width left of centre. For a width of 60
        ' and a centre of 300, its left edge is 228 and its right edge 288.
        Canvas.SetLeft(tblk, SpanStartX - 1.2 * txtblksize.Width)
        Canvas.SetTop(tblk, SpanStartY)
        CanvasIn.Children.Add(tblk)

        ' SpanStartX and SpanStartY still hold the anchor computed above. Both blocks depend on
        ' them, so nothing may reassign them between the two placements.
        tblk = New TextBlock
        tblk.Text = "Gutter"
        tblk.Name = "GutterDiagram"
        tblk.ToolTip = "View Gutter Diagram"
        tblk.Cursor = Input.Cursors.Hand
        tblk.IsHitTestVisible = True
        ' The opposite shade from the Inlet block in each case.
        If InletCurbView = 0 Then
            tblk.Foreground = Brushes.DarkGray
        Else
            tblk.Foreground = Brushes.LightGray
        End If
        tblk.FontFamily = New Windows.Media.FontFamily("Arial Bold")
        tblk.FontSize = 24
        tblk.Measure(New Size(Double.PositiveInfinity,
                              Double.PositiveInfinity))
        txtblksize = tblk.DesiredSize

        ' The Gutter block starts 0.2 of its own width right of centre, so the gap between the
        ' blocks is 0.2 times the sum of both widths. With widths 60 and 80 around a centre of
        ' 300, Gutter starts at 316, leaving a gap of 28.
        Canvas.SetLeft(tblk, SpanStartX + 0.2 * txtblksize.Width)
        Canvas.SetTop(tblk, SpanStartY)
        CanvasIn.Children.Add(tblk)


    End Sub


End Class
