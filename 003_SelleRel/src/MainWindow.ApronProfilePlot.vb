' Draws a side elevation of one culvert outlet and its riprap apron onto CanvasCu, using WPF Path
' shapes built from path-markup strings plus measured Labels and TextBlocks. PlotScourApronProf
' reads the per-culvert arrays at index CulvNo and first works out the elevation and distance
' extents. It then chooses round tick spacings and writes the final plot window into shared fields
' (xMin, xMax, yMin, yMax, BottomY, TopY, ScaleX, ScaleY, XTicks, YTicks) before any drawing
' passes points through XCanvas and YCanvas. After that it draws, in order: the minor grid, the
' major grid with its labels, the optional water-surface fill, the embankment, the apron, a depth
' dimension, the barrel, the Section/Plan toggles and the riprap class note. With no flow, a stale
' calculation, a non-positive floor elevation or a non-positive apron length, it shows
' NothingToPlot instead and returns.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the whole drawing on every call, because the canvas is cleared before anything is
    ''' drawn. Later elements are added after earlier ones, so they paint over them: the embankment
    ''' and apron cover the water fill, and the barrel covers the embankment edge.
    ''' </summary>
    Private Sub PlotScourApronProf()
        StatusBar.Visibility = Visibility.Visible

        Dim yTW As Single
        Dim ytext As Single
        Dim xtext As Integer
        Dim yScaleDiv As Single
        Dim t As System.Windows.Controls.Label
        Dim Path1 As System.Windows.Shapes.Path
        Dim Path12 As Object
        Dim BankElev As Single
        Dim C, B As Single

        Dim TextSize As Double = 12
        ' Only shape 6 is treated as embedded. For it, the embed depth is span minus rise, so a
        ' span of 10 with a rise of 7 gives 3. That depth is added to most invert-based elevations
        ' below, which raises the drawn bed and apron surface.
        If CuShape(CulvNo) = 6 Then
            DepthOfEmbed = PSpan(CulvNo) - PRise(CulvNo)
        Else
            DepthOfEmbed = 0
        End If

        'Clear the canvas
        CanvasCu.Children.Clear()

        'CanvasRatio is the canvasHeight / canvasWidth ratio
        If CanvasCu.ActualHeight > 0 And CanvasCu.ActualWidth > 0 Then _
            CanvasRatio = CanvasCu.ActualHeight / CanvasCu.ActualWidth

        'Fix the canvas size to its actual size
        CanvasCu.Width = CanvasCu.ActualWidth
        ' Width and Height are pinned to the laid-out size, so the later offsets such as 0.01 *
        ' CanvasCu.Width and CanvasCu.Height - 15 work from real pixel dimensions.
        CanvasCu.Height = CanvasCu.ActualHeight

        ' Zero flow, or a culvert whose results are not current, gets the placeholder instead of a
        ' plot.
        If ChannelFlow(CulvNo) = 0 Or CuCurrentCalc(CulvNo) = False Then
            NothingToPlot("Culvert")
            Exit Sub
        Else

            'Width of the stream
            Dim BWd As Single
            ' BWd is the height added above each invert when looking for the top elevation. A zero
            ' rise falls back to MinPipeSlope / InchesPerFt, so the top still comes out above the
            ' invert.
            If PRise(CulvNo) = 0 Then
                BWd = MinPipeSlope / InchesPerFt
            Else
                BWd = PRise(CulvNo)
            End If
            ' The sentinels are chosen so that the first comparison below always replaces them.
            yMax = -10000
            yMin = 10000

            'first calculate yMax from the invert elevs and the downstream HGL
            If InvD(CulvNo) + BWd > yMax Then yMax = InvD(CulvNo) + BWd
            If InvU(CulvNo) + BWd > yMax Then yMax = InvU(CulvNo) + BWd
            If HglDown(CulvNo) > yMax Then yMax = HglDown(CulvNo)
            'Only Fix to next round number so ymax an integer value for metric
            If GoMetric Then
                ' Metric truncates and then adds 1, while imperial rounds to nearest with CInt and
                ' then adds 1. For 102.6, metric gives 103 and imperial gives CInt(102.6) + 1 =
                ' 104. For 102.4, both give 103.
                yMax = Fix(yMax) + 1
            Else
                yMax = CInt(yMax) + 1
            End If

            'now find yMin = DStrInvEl less the scour drop ht and scour hole depth
            For ItemIndex = 1 To NPoints(CulvNo)
                If InvD(CulvNo) - ScourDropHt(CulvNo) - Scourhs(CulvNo, ItemIndex) < yMin Then
                    yMin = InvD(CulvNo) - ScourDropHt(CulvNo) - Scourhs(CulvNo, ItemIndex)
                End If
            Next
        End If
        ' The floor is the downstream invert less the drop to the apron and the apron thickness.
        ' For example, invert 100, drop 1.5 and apron depth 2 give 96.5, which Fix then truncates
        ' to 96.
        yMin = InvD(CulvNo) - ScourDropHt(CulvNo) - ScourApronD(CulvNo)

        'only round down y ticks to next whole number so it is an int value
        yMin = Fix(yMin)

        'If the start HG point is a channel then find YMin simply enough
        If StartHG(CulvNo).StartsWith("Channel") Then
            ' The last two characters of StartHG are parsed with Val as the channel index into
            ' ChInvEl. Val skips a leading space, so a two-character tail such as " 3" yields 3.
            ZCoord = Val(Right(StartHG(CulvNo), 2))
            ' A channel invert can only lower the floor, and only when it is positive.
            If ChInvEl(ZCoord) < yMin And ChInvEl(ZCoord) > 0 Then yMin = ChInvEl(ZCoord)
        End If
        ' The plot needs a positive floor elevation; zero or below aborts the drawing.
        If yMin <= 0 Then
            NothingToPlot("Culvert")
            Exit Sub
        End If

        xMin = 0
        ' The horizontal extent starts from the apron length alone. A missing or zero length
        ' leaves nothing to draw.
        xMax = ScourApronL(CulvNo)

        If xMax <= 0 Then
            NothingToPlot("Culvert")
            Exit Sub
        Else

            'Now add the distance out from the pipe to the total xMax
            xMax = xMax + PRise(CulvNo) + DepthOfEmbed

            'Now get the horizontal scale division
            GetScx()

            ' Rounds the extent to whole ScaleX divisions plus one extra, using the ScaleX set by
            ' the GetScx call just above. With xMax 37 and ScaleX 10, this gives (3 + 2) * 10 =
            ' 50. XTicks then becomes 5 + 2 = 7, and because 70 >= 50, xMax grows to 60.
            xMax = (Fix(xMax / ScaleX) + 2) * ScaleX

            'Number of x ticks from the xMax value.
            XTicks = CInt(Int(xMax / ScaleX) + 2)

            'Make sure the xMax will be displayed in the canvas
            If XTicks * ScaleX >= xMax Then xMax = xMax + ScaleX

            'The 6 is the base YTicks.
            YTicks = 6

            'Now get the y gradation (yScaleDiv)
            'this way we always get a nice round number for the Vertical tick divisions for the first scy=25 down to .5 ft
            'at each iteration, if the bottom of the graphic area changes we MUST use the same yGraduation. This is the 
            'only way to ensure that the ticks display in the correct ycanvas location.

            If GoMetric Then
                'BottomY must be a "round" number
                BottomY = CInt(Fix(yMin) - 1)
            Else
                BottomY = CInt(Fix(yMin) - 1)
            End If
            ' Adds headroom of a quarter of the elevation range above the top. With yMax 104 and
            ' yMin 96, TopY is 106, and BottomY is one unit under the truncated floor (95).
            TopY = yMax + (yMax - yMin) * 0.25

            ' Raw division for the base 6 ticks, truncated. (106 - 95) / 6 = 1.83 gives 1, and any
            ' range under 6 gives 0.
            ScaleY = Fix((TopY - BottomY) / YTicks)

            yScaleDiv = ScaleY
            ' The cascade tries multiples of 25, then 20, 10, 5, 2 and 1, and keeps the first that
            ' is nonzero; 0.5 is the last resort. A raw 60 becomes 50, 37 becomes 25, 7 becomes 5,
            ' 1 stays 1, and 0 becomes 0.5.
            yScaleDiv = Fix(ScaleY / 25) * 25

            If yScaleDiv = 0 Then
                yScaleDiv = Fix(ScaleY / 20) * 20

                If yScaleDiv = 0 Then
                    yScaleDiv = Fix(ScaleY / 10) * 10

                    If yScaleDiv = 0 Then
                        yScaleDiv = Fix(ScaleY / 5) * 5

                        If yScaleDiv = 0 Then
                            yScaleDiv = Fix(ScaleY / 2) * 2

                            If yScaleDiv = 0 Then
                                yScaleDiv = Fix(ScaleY)

                                If yScaleDiv = 0 Then yScaleDiv = 0.5
                            End If
                        End If
                    End If
                End If
            End If

            'Now recalculate YTicks with returned yScaleDiv
            YTicks = CInt((TopY - BottomY) / yScaleDiv)
            'and make sure the top of the highest tick is higher than the CulvHD.
            If BottomY + yScaleDiv * YTicks < TopY Then
                ' YTicks came from CInt of range / division, which can round down or up. One tick
                ' is added when the top tick falls short of TopY, and one is dropped when the
                ' second-to-last already reaches it. With a range of 10.4 and division 1, CInt
                ' gives 10; 95 + 10 < 105.4, so YTicks becomes 11.
                YTicks = YTicks + 1
            ElseIf BottomY + yScaleDiv * (YTicks - 1) >= TopY Then
                YTicks = YTicks - 1
            End If

            ' From here on, ScaleY holds the rounded division that every grid line and label uses.
            ScaleY = yScaleDiv

            'Next, make sure that the yMin is within the bottom (lowest) division

            'retest this to make sure that there is a full division(2) below the river bottom
            If BottomY + 2 * ScaleY <= yMin Then
                ' If two whole divisions fit between BottomY and the floor, the grid moves up one
                ' division and loses a tick. If BottomY is at or above the floor, it moves down
                ' one division and gains a tick. For divisions under 1, the expression 1 / ScaleY
                ' * ScaleY comes out as 1, so BottomY shifts by one whole unit. CInt keeps BottomY
                ' an integer either way.
                If ScaleY < 1 Then
                    BottomY = CInt(BottomY + 1 / ScaleY * ScaleY)
                Else
                    BottomY = CInt(BottomY + ScaleY)
                End If
                YTicks = YTicks - 1
                'test this to make sure that there is at least a full division(2) above the river bottom
            ElseIf BottomY >= yMin Then
                If ScaleY < 1 Then
                    BottomY = CInt(BottomY - 1 / ScaleY * ScaleY)
                Else
                    BottomY = CInt(BottomY - ScaleY)
                End If
                YTicks = YTicks + 1
            End If


            ' TopY is rebuilt from the final integer grid, so the top gridline falls exactly on a
            ' tick.
            TopY = BottomY + ScaleY * YTicks
            ' The visible window is widened beyond the grid: 15% of the grid span above it, and
            ' 0.11 of twice the span (22%) below it. With BottomY 95 and a span of 11, yMax is
            ' 107.65 and yMin is 92.58. This leaves room for the heading and the distance labels.
            yMax = BottomY + 1.15 * (ScaleY * YTicks)
            yMin = BottomY - 0.11 * (BottomY + 2 * (ScaleY * YTicks) - BottomY)
            'Now add an indent on each end of the plot which assumes xMin = 0
            xMin = 0 - 0.125 * (ScaleX * XTicks)
            xMax = 0 + 1.125 * (ScaleX * XTicks)

            'First draw an horizontal grid
            BeginX = 0
            'Draw the horizotal gridlines for each xtick line and yCanvas(y) as the value of the conveyance 
            Path1 = New System.Windows.Shapes.Path
            sData = ""
            Path1.Stroke = Brushes.LightGray
            Path1.StrokeThickness = 1
            Path1.IsHitTestVisible = False
            'Number of minor divisions per y tick
            ytext = CInt(ScaleY * 2)
            ' Minor lines per division are CInt(2 * ScaleY), halved above 10 and then capped at 5
            ' from 10 up. A division of 1 gives 2 (half steps), 0.5 gives 1, and 5, 10 and 25 all
            ' end at 5.
            If ytext > 10 Then ytext /= 2
            If ytext >= 10 Then _
                ytext = 5

            ChartX1 = XCanvas(BeginX)
            ChartX2 = XCanvas(BeginX + XTicks * ScaleX)
            For ItemIndex = 0 To YTicks - 1
                yTW = ItemIndex
                ' yTW climbs from the tick index in steps of 1 / ytext. The last minor line of
                ' each division lands on the next major tick, where the major grid is later drawn
                ' over it.
                For QIndex = 1 To CInt(ytext)
                    yTW += 1 / ytext
                    ChartY1 = YCanvas(BottomY + yTW * ScaleY)
                    ChartY2 = ChartY1
                    ' InvariantCulture keeps "." as the decimal separator and "," as the pair
                    ' separator, which Geometry.Parse needs whatever the user's locale is.
                    sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                Next
            Next
            ' All the segments are parsed into one Path, so each grid layer is a single shape on
            ' the canvas.
            Path1.Data = System.Windows.Media.Geometry.Parse(sData)
            CanvasCu.Children.Add(Path1)

            'Next, draw the vertical grid with vertical labels
            Path1 = New System.Windows.Shapes.Path
            ' xtext, two divisions in from the left edge, is the outlet face. The barrel is drawn
            ' to its left and the apron starts there. Distance labels subtract it, so the outlet
            ' reads 0; with ScaleX 10, the first tick reads -20.
            xtext = CInt(BeginX + ScaleX * 2)
            CenterXx = xtext
            CenterYy = 0
            sData = ""
            Path1.Stroke = Brushes.DarkSlateGray
            Path1.StrokeThickness = 1
            Path1.IsHitTestVisible = False
            'Draw vertical gridlines
            For ItemIndex = 0 To XTicks
                ChartX1 = XCanvas(BeginX + ItemIndex * ScaleX)
                ' Vertical lines start 1% of the canvas height below the bottom gridline. The
                ' distance label is placed from that lower point.
                ChartY1 = YCanvas(BottomY) + 0.01 * CanvasCu.Height
                ChartX2 = ChartX1
                ChartY2 = YCanvas(TopY)
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                t = New System.Windows.Controls.Label
                t.IsHitTestVisible = False
                t.Content = Format(BeginX + ItemIndex * ScaleX - xtext, "0")
                t.Foreground = Brushes.Black
                t.FontFamily = New FontFamily("Arial")
                t.FontSize = TextSize
                ' Measuring with unbounded space fills DesiredSize, which is used to centre the
                ' label on its tick.
                t.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim size1 = t.DesiredSize
                'Now, find the Y1 value of the horiz axis
                Canvas.SetLeft(t, ChartX1 - 0.5 * size1.Width)
                Canvas.SetTop(t, ChartY1)
                CanvasCu.Children.Add(t)
            Next
            Path1.Data = System.Windows.Media.Geometry.Parse(sData)
            CanvasCu.Children.Add(Path1)

            'Label the Horizontal Axis
            t = New System.Windows.Controls.Label
            t.IsHitTestVisible = False
            t.Content = "Distance (" & UnitFeet & ")"
            t.Foreground = Brushes.Black
            t.FontFamily = New FontFamily("Arial")
            t.FontSize = TextSize
            t.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim size2 = t.DesiredSize
            ' The distance-axis title sits under the rightmost tick, 1.1 label heights below the
            ' grid bottom, which clears the tick labels.
            ChartX1 = XCanvas(BeginX + XTicks * ScaleX)
            ChartY1 = YCanvas(BottomY)
            Canvas.SetLeft(t, ChartX1 - 0.5 * size2.Width)
            Canvas.SetTop(t, ChartY1 + 1.1 * size2.Height)
            CanvasCu.Children.Add(t)

            'Next, draw the vertical(y) grid and Labels for the crossings and the top width of the stream
            'vertical gridlines on right axis
            Path1 = New System.Windows.Shapes.Path
            sData = ""
            Path1.Stroke = Brushes.DarkSlateGray
            Path1.StrokeThickness = 1
            Path1.IsHitTestVisible = False
            ' Major horizontal lines run 1% of the canvas width past both grid edges, and each
            ' carries an elevation label at both ends.
            For TickNo As Integer = 0 To YTicks
                'Make the ticks extend beyond the left and right edge by a little
                ChartX1 = XCanvas(BeginX) - 0.01 * CanvasCu.Width
                ChartX2 = XCanvas(BeginX + XTicks * ScaleX) + 0.01 * CanvasCu.Width
                ChartY1 = YCanvas(BottomY + TickNo * ScaleY)
                ChartY2 = ChartY1
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'Draw the left scale label
                t = New System.Windows.Controls.Label
                ' The elevation is truncated to two decimals before UnitFormat is applied, so
                ' 95.678 prints from 95.67.
                t.Content = Format(Fix((BottomY + TickNo * ScaleY) * 100) / 100, UnitFormat)
                t.Foreground = Brushes.Black
                t.FontFamily = New FontFamily("Arial")
                t.FontSize = TextSize
                t.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim sizeLeft = t.DesiredSize
                Canvas.SetLeft(t, ChartX1 - 1.2 * sizeLeft.Width)
                Canvas.SetTop(t, ChartY1 - 0.5 * sizeLeft.Height)
                CanvasCu.Children.Add(t)

                'Draw the right scale label
                t = New System.Windows.Controls.Label
                t.IsHitTestVisible = False
                t.Content = Format(Fix((BottomY + TickNo * ScaleY) * 100) / 100, UnitFormat)
                t.Foreground = Brushes.Black
                t.FontFamily = New FontFamily("Arial")
                t.FontSize = TextSize
                t.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim sizeRight = t.DesiredSize
                Canvas.SetLeft(t, ChartX2 + 0.01 * CanvasCu.Width)
                Canvas.SetTop(t, ChartY1 - 0.5 * sizeRight.Height)
                CanvasCu.Children.Add(t)
            Next
            Path1.Data = System.Windows.Media.Geometry.Parse(sData)
            CanvasCu.Children.Add(Path1)

            'Label the left side (vertical - v) Vert Elevation Axis
            t = New System.Windows.Controls.Label
            t.IsHitTestVisible = False
            t.Content = "Elev (" & UnitFeet & ")"
            t.Foreground = Brushes.Black
            t.FontFamily = New FontFamily("Arial")
            t.FontSize = TextSize
            t.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim size3 = t.DesiredSize
            ' Both elevation-axis titles sit 1.5 label heights above the top gridline, just
            ' outside the grid edges.
            ChartX1 = XCanvas(BeginX) - 0.01 * CanvasCu.Width
            ChartY1 = YCanvas(TopY)
            Canvas.SetLeft(t, ChartX1 - 1.1 * size3.Width)
            Canvas.SetTop(t, ChartY1 - 1.5 * size3.Height)
            CanvasCu.Children.Add(t)

            'Label the right side (vertical - v) Vert Elevation Axis
            t = New System.Windows.Controls.Label
            t.IsHitTestVisible = False
            t.Content = "Elev (" & UnitFeet & ")"
            t.Foreground = Brushes.Black
            t.FontFamily = New FontFamily("Arial")
            t.FontSize = TextSize
            t.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim size4 = t.DesiredSize
            ChartX1 = XCanvas(BeginX + XTicks * ScaleX) + 0.01 * CanvasCu.Width
            ChartY1 = YCanvas(TopY)
            Canvas.SetLeft(t, ChartX1 - 0.5 * size4.Width)
            Canvas.SetTop(t, ChartY1 - 1.5 * size4.Height)
            CanvasCu.Children.Add(t)


            'Next, enter Headings inside of the plot
            t = New System.Windows.Controls.Label
            t.IsHitTestVisible = False
            t.Content = CulvId(CulvNo) & " - Riprap Apron Section"
            t.Foreground = Brushes.Gray
            t.FontFamily = New FontFamily("Arial Bold")
            t.FontSize = 18
            t.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim size5 = t.DesiredSize
            ' The heading is centred on the grid's horizontal midpoint, above the top gridline.
            ChartX1 = XCanvas(BeginX + XTicks * ScaleX * 0.5)
            ChartY1 = YCanvas(TopY)
            Canvas.SetLeft(t, ChartX1 - 0.5 * size5.Width)
            Canvas.SetTop(t, ChartY1 - 1.25 * size5.Height)
            CanvasCu.Children.Add(t)

            ' The water fill is drawn only when the HGL checkbox is ticked, no HGL error is
            ' flagged and the results are current.
            If CheckHGLCulv.IsChecked Then
                Dim Path2 = New System.Windows.Shapes.Path
                Dim z As Double = 0.6
                Dim SF As Single
                Dim SoftW As Single
                Dim HydGrXWd As Single
                Dim HydGrXHt As Single
                Dim ShiftX As Single = 0
                Dim skewAlpha As Single
                If Not ErrorHGL And CuCurrentCalc(CulvNo) Then

                    ' By default, the drop for the upper water edge is the apron drop plus the
                    ' downstream depth, and the drop for the lower edge is the apron drop alone. A
                    ' channel or known-elevation start measures both drops from the outlet down to
                    ' that tailwater level instead.
                    HydGrXHt = ScourDropHt(CulvNo) + DepthDown(CulvNo)
                    HydGrXWd = ScourDropHt(CulvNo)
                    If StartHG(CulvNo).StartsWith("Channel") Then
                        HydGrXHt = InvD(CulvNo) + DepthOfEmbed + DepthDown(CulvNo) - ChannelHgl(CulvNo)
                        HydGrXWd = InvD(CulvNo) - ChannelHgl(CulvNo)
                    ElseIf StartHG(CulvNo).Contains("Known Elevation") Then
                        HydGrXHt = InvD(CulvNo) + DepthOfEmbed + DepthDown(CulvNo) - KnownElev(CulvNo)
                        HydGrXWd = InvD(CulvNo) - KnownElev(CulvNo)
                    End If
                    ' Negative drops are clamped to 0 before the square root, so a tailwater above
                    ' the outlet gives a zero-length jet rather than NaN.
                    If HydGrXHt < 0 Then HydGrXHt = 0
                    If HydGrXWd < 0 Then HydGrXWd = 0
                    ' sqrt(2h / g) is the time to fall a height h, and times the outlet velocity
                    ' it gives the horizontal throw. With v = 10, h = 1.61 and g = 32.2, the throw
                    ' is 10 * 0.316 = 3.16. SF is the throw of the upper edge and SoftW that of
                    ' the lower edge.
                    skewAlpha = (2 / Gravity * HydGrXHt) ^ 0.5
                    SF = VelocityDown(CulvNo) * skewAlpha
                    skewAlpha = (2 / Gravity * HydGrXWd) ^ 0.5
                    SoftW = VelocityDown(CulvNo) * skewAlpha

                    Path2 = New System.Windows.Shapes.Path
                    Path2.Stroke = HGLBrush
                    Path2.StrokeThickness = 0
                    Path2.Fill = HGLBrush
                    Path2.Opacity = z
                    Dim XCanv2, XCanv3 As Single
                    Dim YCanv1, YCanv2 As Single

                    'HydraulicGrade line in feet
                    ChartX1 = XCanvas(BeginX)
                    ' The fill outline starts at the left edge at the downstream HGL. A quadratic
                    ' curve, with its control point at 75% of the throw and level with the start,
                    ' drops to the tailwater at the throw point. The outline then runs right along
                    ' the tailwater and down to the apron surface, then back left to the outlet.
                    ChartY1 = YCanvas(HglDown(CulvNo))
                    sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(xtext + SF)
                    If StartHG(CulvNo).StartsWith("Channel") Then
                        ChartY2 = ChannelHgl(CulvNo)
                    ElseIf StartHG(CulvNo).Contains("Known Elevation") Then
                        ChartY2 = KnownElev(CulvNo)
                    Else
                        ' Without a channel or known elevation, the tailwater above the apron
                        ' comes from flow per unit apron width raised to 0.67. The coefficient
                        ' changes with the unit system, and the result is stored in the shared
                        ' ScourApronWd.
                        If GoMetric Then
                            ScourApronWd = 0.467 * (ChannelFlow(CulvNo) / ScourApronW(CulvNo)) ^ 0.67
                        Else
                            ScourApronWd = 0.314 * (ChannelFlow(CulvNo) / ScourApronW(CulvNo)) ^ 0.67
                        End If
                        ChartY2 = InvD(CulvNo) - ScourDropHt(CulvNo) + ScourApronWd + DepthOfEmbed
                    End If

                    'The height of the water left bank above the standard pipe invert
                    YCanv1 = ChartY2

                    'Convert the downstream Flow depth to y Screen coordinates      
                    ChartY2 = YCanvas(ChartY2)
                    'Define the 4 Quadradic control points in the geometry with the following X,Y pairs:
                    XCanv2 = XCanvas(xtext + SF * 0.75)
                    YCanv2 = ChartY1
                    sData = sData & " Q " & Convert.ToString(XCanv2, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanv2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    'Draw the Bottom Hatch and add to the DstrWaterSf
                    ChartX2 = XCanvas(BeginX + XTicks * ScaleX)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartY2 = YCanvas(InvD(CulvNo) - ScourDropHt(CulvNo))
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(xtext)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    ' Draw the upstream v line
                    If YCanv1 > InvD(CulvNo) + DepthOfEmbed Then YCanv1 = InvD(CulvNo) + DepthOfEmbed
                    ' YCanv1 has just been capped at the embedded invert, so the outline climbs
                    ' the outlet face no higher than the barrel floor. It then runs out to the
                    ' lower-edge throw point.
                    ChartY2 = YCanvas(YCanv1)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    ChartX2 = XCanvas(xtext + SoftW)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
                    ChartX2 = XCanvas(xtext)
                    XCanv3 = XCanvas(xtext + SoftW * 0.75)
                    YCanv2 = ChartY2
                    ' A second quadratic curve, with its control point level with the embedded
                    ' invert, returns from the lower throw point to the outlet floor. The final
                    ' line back to the start closes the polygon.
                    sData = sData & " Q " & Convert.ToString(XCanv3, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanv2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    'Go to the left upstream edge of the water surface and close the polygon      
                    sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                    Path2.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Path2)
                End If
            End If

            'Now draw the remaining "embankment" from the DstrWsSF to the WetPerimeter to show how much freeboard is below the dam top
            Path12 = New System.Windows.Shapes.Path
            ' Path12 is typed Object, so these member settings are late-bound.
            Path12.Stroke = EmbankBrush
            Path12.StrokeThickness = 0
            Path12.Fill = EmbankBrush
            Path12.IsHitTestVisible = False
            ChartX1 = XCanvas(0)
            ' The left top corner is the invert carried upstream at slope SLInv over the xtext
            ' distance, plus the embed depth. With SLInv 0.01 and xtext 20, it is 0.2 above InvD.
            ChartY1 = InvD(CulvNo) + SLInv(CulvNo) * xtext + DepthOfEmbed
            ChartY1 = YCanvas(ChartY1)
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ChartX2 = ChartX1
            ChartY2 = YCanvas(BottomY)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartX2 = XCanvas(BeginX + XTicks * ScaleX)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            If StartHG(CulvNo).StartsWith("Channel") Then
                ZCoord = Val(Right(StartHG(CulvNo), 2))
                ChartY2 = ChInvEl(ZCoord)
                ' A channel bank below the grid bottom is raised to BottomY, so the polygon stays
                ' inside the grid.
                If ChartY2 < BottomY Then ChartY2 = BottomY
                BankElev = ChartY2
                ChartY2 = YCanvas(ChartY2)
            Else
                ' Without a channel start, the bank to the right is the apron surface itself.
                BankElev = InvD(CulvNo) - ScourDropHt(CulvNo) + DepthOfEmbed
                ChartY2 = YCanvas(BankElev)
            End If
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            'Draw the line below the culvert apron
            ChartX2 = XCanvas(xtext)
            ' The polygon steps left to the outlet face and up to the embedded invert before
            ' closing back to the upstream corner, so it outlines the ground under the barrel and
            ' beside the apron.
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            'New the second half of the form to close
            sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            Path12.Data = System.Windows.Media.Geometry.Parse(sData)
            CanvasCu.Children.Add(Path12)

            'Draw the apron by itself
            Path1 = New System.Windows.Shapes.Path
            Path1.Stroke = Brushes.Gray
            Path1.StrokeThickness = 2
            Path1.Fill = Brushes.LightGray
            ' The apron rectangle starts one pixel left of the outlet face, so it overlaps the
            ' embankment edge without a gap. It spans ScourApronL from its surface down through
            ' ScourApronD.
            ChartX1 = XCanvas(xtext) - 1
            ChartY1 = YCanvas(InvD(CulvNo) - ScourDropHt(CulvNo) + DepthOfEmbed)
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ChartX2 = XCanvas(xtext + ScourApronL(CulvNo))
            ChartY2 = ChartY1
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartY2 = YCanvas(InvD(CulvNo) - ScourDropHt(CulvNo) - ScourApronD(CulvNo) + DepthOfEmbed)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartX2 = ChartX1
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            Path1.Data = System.Windows.Media.Geometry.Parse(sData)
            CanvasCu.Children.Add(Path1)

            'Draw the apron depth dimension
            Path12 = New System.Windows.Shapes.Path
            Path12.Stroke = Brushes.Black
            Path12.Fill = Brushes.Black
            Path12.StrokeThickness = 1
            sData = ""
            ChartY1 = YCanvas(InvD(CulvNo) - ScourDropHt(CulvNo) - ScourApronD(CulvNo) + DepthOfEmbed)
            ChartY2 = ChartY1
            ' A leader line runs from 20 px right of the apron end to halfway between the apron
            ' end and the grid's right edge, at the apron bottom.
            ChartX1 = XCanvas(xtext + ScourApronL(CulvNo)) + 20
            C = BeginX + XTicks * ScaleX
            B = xtext + ScourApronL(CulvNo)
            ChartX2 = XCanvas(B + (C - B) * 0.5)
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ' The vertical dimension line sits 20 px left of that midpoint and is inset 6 px at
            ' each end, so the arrowheads touch the apron top and bottom lines.
            ChartY1 = ChartY1 - 6
            ChartY2 = YCanvas(InvD(CulvNo) - ScourDropHt(CulvNo) + DepthOfEmbed) + 6
            ChartX1 = ChartX2 - 20
            ChartX2 = ChartX1
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            'Add Arrow heads
            DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
            DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
            Path12.Data = System.Windows.Media.Geometry.Parse(sData)
            CanvasCu.Children.Add(Path12)

            t = New System.Windows.Controls.Label
            t.Content = Format(ScourApronD(CulvNo), UnitFormat) & " " & UnitFeet
            t.Foreground = Brushes.Black
            t.FontFamily = New FontFamily("Arial")
            t.FontSize = 12
            t.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim size6 = t.DesiredSize
            'Now, find the Y1 value of the horiz axis
            ChartY1 = CSng(ChartY2 + (ChartY1 - ChartY2) * 0.5)
            Canvas.SetLeft(t, ChartX1 - 0 * size6.Width)
            Canvas.SetTop(t, ChartY1 - 0.5 * size6.Height)
            CanvasCu.Children.Add(t)

            Dim m As Double
            Path1 = New System.Windows.Shapes.Path
            ' The barrel fill depends on the shape code and the material code. Shapes 1 and 7 get
            ' a fixed light grey and a thicker stroke. For the other shapes, materials 0 and 3 get
            ' one brush and 1, 2, 4 and 5 the metal brush; any other material code leaves Fill
            ' unset.
            Select Case CuShape(CulvNo)
                Case 1, 7
                    'non-arch culvert 
                    Path1.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                    Path1.StrokeThickness = 2
                Case 2, 3, 4
                    Select Case CulvMat(CulvNo)
                        Case 0, 3
                            Path1.Fill = ArchCulvBrush
                        Case 1, 2, 4, 5
                            Path1.Fill = CulvMetalBrush
                    End Select
                    Path1.StrokeThickness = 1
                Case Else
                    Select Case CulvMat(CulvNo)
                        Case 0, 3
                            Path1.Fill = CulvBrush
                        Case 1, 2, 4, 5
                            Path1.Fill = CulvMetalBrush
                    End Select
                    Path1.StrokeThickness = 1
            End Select
            Path1.Stroke = Brushes.Gray
            ChartX1 = XCanvas(BeginX)
            ' The barrel is drawn as a polygon. Its left edge runs from the sloped invert up by
            ' the rise plus the embed depth, and its bottom follows the slope down to the outlet
            ' invert at xtext.
            ChartY1 = YCanvas(InvD(CulvNo) + SLInv(CulvNo) * xtext + PRise(CulvNo) + DepthOfEmbed)
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ChartX2 = ChartX1
            ChartY2 = YCanvas(InvD(CulvNo) + SLInv(CulvNo) * xtext)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartX2 = XCanvas(xtext)
            ChartY2 = YCanvas(InvD(CulvNo))
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            'If square edmging then large rectangle at inlet
            If InlEdge(CulvNo) = 2 Then
                ChartX2 = XCanvas(xtext - (PRise(CulvNo) + DepthOfEmbed) * 0.75)
                ChartY2 = YCanvas(InvD(CulvNo) + PRise(CulvNo) + DepthOfEmbed)
            Else
                ChartX2 = XCanvas(xtext)
                ChartY2 = YCanvas(InvD(CulvNo) + PRise(CulvNo) + DepthOfEmbed)
            End If
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            Path1.Data = System.Windows.Media.Geometry.Parse(sData)
            CanvasCu.Children.Add(Path1)
            ' For the embedded shape 6, a dashed line marks the bed level inside the barrel from
            ' the left edge to the outlet.
            If CuShape(CulvNo) = 6 Then
                Path1 = New System.Windows.Shapes.Path
                Path1.Stroke = Brushes.DarkGoldenrod
                Path1.StrokeThickness = 1
                Path1.StrokeDashArray = LineDashArray
                ChartX1 = XCanvas(BeginX)
                ChartY1 = YCanvas(InvD(CulvNo) + SLInv(CulvNo) * xtext + DepthOfEmbed)
                sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(xtext)
                ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                Path1.Data = System.Windows.Media.Geometry.Parse(sData)
                CanvasCu.Children.Add(Path1)
            End If

            ' Unlike the other elements, the two view toggles are hit-testable, carry a name and
            ' use a hand cursor. Their greys swap with ApronSectionView, so the two labels always
            ' differ in shade.
            Dim tb As New System.Windows.Controls.TextBlock
            tb.Text = "Section"
            tb.Name = "ApronSection"
            tb.Cursor = System.Windows.Input.Cursors.Hand
            tb.IsHitTestVisible = True
            If ApronSectionView = False Then 'switch forground colors between plan and section
                tb.Foreground = Brushes.Gray
            Else
                tb.Foreground = Brushes.LightGray
            End If
            tb.FontFamily = New FontFamily("Arial Bold")
            tb.FontSize = 18
            tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            m = tb.DesiredSize.Width
            ChartX1 = CanvasCu.Width * 0.5
            ChartY1 = CanvasCu.Height - tb.DesiredSize.Height * 1.9
            ' Section's left edge is 1.9 of its own width left of the canvas centre, and Plan is
            ' centred on the canvas. Both sit 1.9 text heights above the canvas bottom.
            Canvas.SetLeft(tb, ChartX1 - 1.9 * m)
            Canvas.SetTop(tb, ChartY1)
            CanvasCu.Children.Add(tb)

            tb = New Controls.TextBlock
            tb.Text = "Plan"
            tb.Name = "ApronPlan"
            tb.Cursor = System.Windows.Input.Cursors.Hand
            tb.IsHitTestVisible = True
            If ApronSectionView = False Then 'switch forground colors between plan and section
                tb.Foreground = Brushes.LightGray
            Else
                tb.Foreground = Brushes.Gray
            End If
            tb.FontFamily = New FontFamily("Arial Bold")
            tb.FontSize = 18
            tb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim size20 = tb.DesiredSize
            Canvas.SetLeft(tb, ChartX1 - 0.5 * size20.Width)
            Canvas.SetTop(tb, ChartY1)
            CanvasCu.Children.Add(tb)

            'Write the apron class and D50 value on the CanvasCu
            ChartX1 = 10
            ChartY1 = CanvasCu.Height - 15
            t = New System.Windows.Controls.Label
            sData = "FHWA Class " & ScourApronClass(CulvNo).ToString
            sData = sData & ", D50 = " & ScourApronD50(CulvNo).ToString & " " & UnitIn
            t.Content = sData
            t.Foreground = Brushes.Black
            t.FontFamily = New FontFamily("Arial Italic")
            t.FontSize = TextSize
            t.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim Size21 = t.DesiredSize
            'Now, find the Y1 value of the horiz axis
            Canvas.SetLeft(t, ChartX1)
            Canvas.SetTop(t, ChartY1 - Size21.Height * 0.5)
            CanvasCu.Children.Add(t)

        End If

    End Sub

End Class
