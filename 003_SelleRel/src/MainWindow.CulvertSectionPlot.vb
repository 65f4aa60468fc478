' Draws a culvert cross-section onto CanvasCu inside MainWindow, reading per-culvert arrays
' indexed by CulvNo. PlotCulvSect runs in one pass: it clears the canvas, derives elevation and
' horizontal bounds from the culvert, roadway and optional outfall channel data, and picks tick
' intervals. It then draws the grid and labels, the embankment, each parallel barrel with its
' water fill, the crest water line and finally the channel profile. Every shape is built as path
' markup text in sData, with numbers written in invariant culture, and parsed with Geometry.Parse;
' later children paint over earlier ones, so draw order decides what is visible. The scale fields
' it sets (xMin, xMax, yMin, yMax, ScaleX, ScaleY, BottomY, TopY, XTicks, YTicks) are class-level
' and are all assigned before the first XCanvas or YCanvas call in the method.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the whole section drawing on each call for the culvert selected by CulvNo and takes
    ''' no arguments. Two early exits go through NothingToPlot, and a third exits silently with all
    ''' bounds zeroed when the horizontal extent is not positive. Only the overtopping scan on a
    ''' sloping roadway is wrapped in Try, so failures elsewhere propagate to the caller.
    ''' </summary>
    Private Sub PlotCulvSect()

        ' The status bar is shown before any early exit, so it stays visible even when nothing is
        ' plotted.
        StatusBar.Visibility = Visibility.Visible

        ' Shared opacity for the embankment fills, the HGL fills and the crest line drawn below;
        ' as a local it shadows the window's own Opacity property inside this method.
        Dim Opacity As Single = 0.8
        Dim GridLabel As Label, GridOutline As Path
        ' FontSz 12 is used for tick labels and axis titles; the title uses 18 and the upstream
        ' note uses 10.
        Dim Outline As Path, TextSize As Size, FontSz As Double = 12
        Dim i As Integer, m As Single
        Dim j, n, Value As Single
        Dim CenterX As Single
        Dim MxPts As Integer
        Dim HwElev As Single
        ' Angles in radians for sampling circles and ellipses; degXW and degXW2 hold the start and
        ' the mirrored end of the elliptical water fill.
        Dim degX, degXW, degXW2, newDegX As Double
        Dim litX, topLeftX As Single
        Dim xCnt As Integer
        Dim OffsetHGLx As Single
        Dim ChSlope, AveX, X3, Y3 As Single

        ' Clearing first means each call replaces the drawing, so nothing from a previous culvert
        ' or window size survives, including on the early exits that follow.
        CanvasCu.Children.Clear()

        ' BeginX is the left end of the drawn axis in plot units; the X labels later subtract
        ' CenterX from positions measured from it, so the axis reads symmetrically about zero.
        BeginX = 0   'Always begin X drawing at 0

        'Zero values yield a flat, horizontal zero line.
        If PSpan(CulvNo) = 0 And CrestLength(CulvNo) = 0 Then
            ' When PSpan and CrestLength are both zero there is no horizontal extent to scale, so
            ' the user gets the NothingToPlot notice instead of a drawing.
            NothingToPlot("Culvert")
            Exit Sub
        End If

        'Set current height/width canvas size
        'to proper ratio to enable printing to scale
        If CulvPlotgd.ActualHeight > 0 And CulvPlotgd.ActualWidth > 0 Then CanvasRatio = CSng(CulvPlotgd.ActualHeight / CulvPlotgd.ActualWidth)

        'Initialize the bounds of the entire culvert and high water plotting area.
        yMax = -10000
        ' Sentinels: yMax starts below and yMin above any expected elevation, so the first
        ' comparison replaces each. yMin is lowered only by the invert and, for a channel start,
        ' by the channel invert.
        yMin = 10000

        ' yMax becomes the largest of TopElev, the barrel crown InvD + PRise, HglDown and
        ' HglJunction, so the road, the barrel and both water levels fit under the top of the
        ' axis.
        If TopElev(CulvNo) > yMax Then yMax = TopElev(CulvNo)
        If InvD(CulvNo) + PRise(CulvNo) > yMax Then yMax = InvD(CulvNo) + PRise(CulvNo)
        If HglDown(CulvNo) > yMax Then yMax = HglDown(CulvNo)
        If HglJunction(CulvNo) > yMax Then yMax = HglJunction(CulvNo)

        'Fix min/max elevation scale
        If TopType(CulvNo) = 1 Then
            ' For a sloping roadway (TopType 1) the highest station elevation in TopStaEl also
            ' bounds the plot. A station counts only if its X or its elevation is positive; rows
            ' with both zero are treated as empty, so a station at X 0 and elevation 0 is ignored.
            Dim TopDepth As Single = 0
            MxPts = MaxSecPts
            For ItemIndex = 1 To MxPts
                If TopStaEl(ItemIndex, 0, CulvNo) > 0 Or TopStaEl(ItemIndex, 1, CulvNo) > 0 Then
                    If TopStaEl(ItemIndex, 1, CulvNo) > TopDepth Then
                        TopDepth = TopStaEl(ItemIndex, 1, CulvNo)
                    End If
                End If
            Next ItemIndex
            If TopDepth > yMax Then yMax = TopDepth
        End If
        ' Adding one and truncating makes the top clear the highest value: 104.3 gives 105, and
        ' 104.0 also gives 105.
        yMax = Fix(yMax + 1)

        'set up culvert invert
        If InvD(CulvNo) < yMin Then yMin = InvD(CulvNo)
        'set starting water surface as user specified
        If StartHG(CulvNo).StartsWith("Channel") Then
            ' The channel number is the numeric value of the last two characters of StartHG, so a
            ' label ending in " 3" selects channel 3 and one ending in "12" selects channel 12.
            ' The channel drawing at the end of the method recomputes ZCoord the same way.
            ZCoord = CInt(Val(Right$(StartHG(CulvNo), 2)))
            If ChInvEl(ZCoord) < yMin Then yMin = ChInvEl(ZCoord)
        End If
        ' Fix truncates toward zero, so 93.7 becomes 93 and, for positive elevations, the bottom
        ' stays at or below the lowest invert.
        yMin = Fix(yMin)

        ' All-zero inputs end here: a maximum of 0 becomes 1 after the +1 and Fix above, while the
        ' minimum stays at or below 0.
        If yMin <= 0 And yMax = 1 Then
            NothingToPlot("Culvert")
            Exit Sub
        End If

        'Calculate the bounds of the entire plot.
        xMin = 0
        ' The horizontal extent starts as the larger of CrestLength and twice the total barrel
        ' span PSpan × BarrelCount; for example, a crest of 30 with two barrels of span 10 gives
        ' 40.
        xMax = CrestLength(CulvNo)
        If xMax < (PSpan(CulvNo) * BarrelCount(CulvNo) * 2) Then xMax = PSpan(CulvNo) * BarrelCount(CulvNo) * 2
        'if the starting water surface is a channel,
        '  expand the min and max X for culvert outfall channel if desired by user
        If StartHG(CulvNo).StartsWith("Channel") Then
            ' The channel checkbox is enabled only when the start is a channel; when it is
            ' checked, the channel's station X values may widen the X range.
            CheckChCulv.IsEnabled = True
            If CheckChCulv.IsChecked Then
                ' Despite their names, ChMinx ends as the largest used station X and ChMaxx as the
                ' smallest, because the first keeps the maximum and the second the minimum.
                ' Stations with both X and elevation zero are skipped as empty rows.
                Dim ChMinx As Single = 0
                Dim ChMaxx As Single = 1000000
                MxPts = MaxUserPts
                For ItemIndex = 1 To MxPts
                    ChartX2 = StationElevation(ItemIndex, 0, ZCoord)
                    ChartY2 = StationElevation(ItemIndex, 1, ZCoord)
                    If ChartX2 > 0 Or ChartY2 > 0 Then
                        If ChartX2 > ChMinx Then
                            ChMinx = ChartX2
                        End If
                        If ChartX2 < ChMaxx Then
                            ChMaxx = ChartX2
                        End If
                    End If
                Next
                'determine maximum and minimum x extent of culvert outfall channel
                If ChMinx > xMax Then xMax = ChMinx
                ' xMax grows to the channel's largest X; xMin moves only when the smallest channel
                ' X is negative, because xMin starts at 0.
                If ChMaxx < xMin Then xMin = ChMaxx
            End If
        Else
            CheckChCulv.IsEnabled = False
        End If

        ' A non-positive extent stops drawing without a message. The bounds are zeroed so no stale
        ' scale remains, and the canvas stays empty from the Clear above.
        If xMax <= 0 Then
            yMin = 0
            yMax = 0
            xMin = 0
            xMax = 0
            Exit Sub
        End If

        'determine X scale and an even number of X ticks
        GetScx()
        ' ScaleX is read right after GetScx. These steps round xMax up to whole intervals plus two
        ' and force an even tick count, so the midpoint falls on a tick. For example, xMax 37 with
        ' ScaleX 5: Fix(7.4) + 2 = 9 gives 45; XTicks = 9 + 2 = 11; 55 ≥ 45, so xMax becomes 50;
        ' 11 is odd, so XTicks becomes 10 and xMax 45.
        xMax = (Fix(xMax / ScaleX) + 2) * ScaleX
        XTicks = CInt(Int(xMax / ScaleX) + 2)
        If XTicks * ScaleX >= xMax Then xMax += ScaleX
        If XTicks Mod 2 <> 0 Then
            XTicks -= 1
            xMax = xMax - ScaleX
        End If

        ' The vertical axis aims for about six intervals before the rounding below adjusts the
        ' count.
        YTicks = 6

        'determine best Scy initial value
        If GoMetric Then
            ' In metric mode the axis bottom is the truncated minimum; otherwise it starts one
            ' unit lower, which leaves extra room under the invert.
            BottomY = CInt(Fix(yMin))
        Else
            BottomY = CInt(Fix(yMin) - 1)
        End If

        ' TopY adds a quarter of the elevation range above yMax for labels and water. With yMin 93
        ' and yMax 105 in non-metric mode: BottomY is 92, TopY is 105 + 3 = 108, and ScaleY =
        ' Fix(16 / 6) = 2.
        TopY = CSng(yMax + ((yMax - yMin) * 0.25))
        ScaleY = Fix((TopY - BottomY) / YTicks)

        'determine the final usable Scy and its number of ticks
        j = ScaleY
        'round the Scy down to a multiple of 25, 20, 10, 5, 2, 1 or 0.5
        j = Fix(ScaleY / 25) * 25
        ' The cascade keeps the first divisor that leaves a non-zero multiple, so 3 becomes 2, 7
        ' becomes 5, 23 becomes 20 and 60 becomes 50. An interval that truncated to 0 falls
        ' through to 0.5.
        If j = 0 Then
            j = Fix(ScaleY / 20) * 20
            If j = 0 Then
                j = Fix(ScaleY / 10) * 10
                If j = 0 Then
                    j = Fix(ScaleY / 5) * 5
                    If j = 0 Then
                        j = Fix(ScaleY / 2) * 2
                        If j = 0 Then
                            j = Fix(ScaleY / 1) * 1
                            If j = 0 Then
                                j = 0.5
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' CInt rounds to nearest, then one tick is added if the axis falls short of TopY, or
        ' removed if one fewer still reaches it. For example, BottomY 93, TopY 107.75 and
        ' interval 2 give 7.375 → 7; 93 + 14 < 107.75, so 8.
        YTicks = CInt((TopY - BottomY) / j)
        If (BottomY + (j * YTicks)) < TopY Then
            YTicks += 1
        ElseIf (BottomY + (j * (YTicks - 1))) >= TopY Then
            YTicks -= 1
        End If
        ' From here ScaleY holds the rounded interval j; everything below uses it, including the
        ' minor grid count and the choice of label decimals.
        ScaleY = j

        'Reset BottomY to begin plotting scale optimally
        If BottomY + (2 * ScaleY) <= yMin Then
            ' If two whole intervals fit below yMin, the bottom rises by one interval and drops a
            ' tick; if the bottom sits above yMin, it falls by one interval and gains a tick.
            ' Below a unit interval the shift is 1 / ScaleY × ScaleY, which is 1. In the 92,
            ' interval 2 example, 96 > 93 and 92 < 93, so nothing moves.
            If ScaleY < 1 Then
                BottomY = CInt(BottomY + (1 / ScaleY * ScaleY))
            Else
                BottomY = CInt(BottomY + ScaleY)
            End If
            YTicks -= 1
        ElseIf BottomY > yMin Then
            If ScaleY < 1 Then
                BottomY = CInt(BottomY - (1 / ScaleY * ScaleY))
            Else
                BottomY = CInt(BottomY - ScaleY)
            End If
            YTicks += 1
        End If
        ' TopY is recomputed from the final bottom, interval and count, so the top tick lies
        ' exactly on a grid line: 92 + 2 × 8 = 108.
        TopY = BottomY + (ScaleY * YTicks)

        'add bottom and top y buffer for data and label plotting
        yMax = BottomY + (1.15 * (ScaleY * YTicks))
        ' The padded bounds overwrite the data extents. yMax adds 15% of the axis span above
        ' BottomY, and yMin subtracts 0.22 of the span because the inner expression reduces to
        ' twice the span. For a span of 16 and BottomY 92 this gives 110.4 and 88.48. xMin and
        ' xMax pad 12.5% on each side, for example −6.25 and 56.25 for a 50-unit axis.
        yMin = BottomY - (0.11 * ((BottomY + (2 * ScaleY * YTicks)) - BottomY))
        'add left and right margins too
        xMin = (0 - (0.125 * (ScaleX * XTicks)))
        xMax = 0 + (1.125 * (ScaleX * XTicks))

        'Begin actual plotting
        'Construct the grid outlines and ticks.
        GridOutline = New Path
        ' sData is the shared path-markup buffer; each shape resets it, appends M and L commands,
        ' and parses it once.
        sData = ""
        GridOutline.Stroke = Brushes.LightGray
        GridOutline.StrokeThickness = 1
        ' Grid and label elements ignore hit testing, so mouse input passes through the drawing.
        GridOutline.IsHitTestVisible = False

        'Determine the number of minor ticks per Y interval depending on the scale
        m = CInt(ScaleY * 2)
        ' Minor horizontal lines per interval: twice the interval, halved when above 10, then
        ' capped at 5. An interval of 2 gives 4 lines; 5 gives 10 and then 5; 50 gives 100, then
        ' 50, then 5; and 0.5 gives 1.
        If m > 10 Then
            m = m / 2
        End If
        If m >= 10 Then m = 5
        'Draw the horizontal ticks every Sc y units.
        ChartX1 = XCanvas(BeginX)
        ChartX2 = XCanvas(BeginX + (XTicks * ScaleX))
        For ItemIndex = 0 To YTicks - 1
            ' n starts at the interval's base and is advanced by 1/m before each line, so the base
            ' line is skipped and the last minor line lands on the next major value. With m = 4 in
            ' the first interval, lines fall at BottomY + 0.25, 0.5, 0.75 and 1.0 intervals.
            n = ItemIndex 'Don't draw the Y tick mark at the "0" position
            For QIndex = 1 To m
                n += (1 / m)
                ChartY1 = YCanvas(BottomY + (n * ScaleY))
                ChartY2 = ChartY1
                ' Invariant culture keeps a period as the decimal separator; in path markup commas
                ' separate coordinates, so locale decimal commas would be misread by
                ' Geometry.Parse.
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Next QIndex
        Next ItemIndex
        ' All minor lines go into one Path, so a single parse and one child element cover the
        ' whole set.
        GridOutline.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(GridOutline)

        'Draw the vertical ticks every Sc x units.
        GridOutline = New Path
        ' CenterX is the midpoint of the drawn X axis; with 10 ticks of 5 it is 25. It is copied
        ' to CenterXx with CenterYy zeroed, and it later serves as BarrelOffset and as the target
        ' for centring the channel.
        CenterX = CSng((BeginX + ((XTicks * ScaleX) * 0.5)))
        CenterXx = CenterX
        CenterYy = 0

        sData = ""
        ' Major verticals use DarkSlateGray, which is darker than the LightGray minor horizontals
        ' drawn before them.
        GridOutline.Stroke = Brushes.DarkSlateGray
        GridOutline.StrokeThickness = 1
        GridOutline.IsHitTestVisible = False

        ' XTicks + 1 vertical lines, one at each tick including both ends. Each runs from 1% of
        ' canvas height past YCanvas(BottomY) to YCanvas(TopY), and each gets a label at its lower
        ' end.
        For ItemIndex = 0 To XTicks
            ChartX1 = XCanvas(BeginX + (ItemIndex * ScaleX))
            ChartY1 = CSng(YCanvas(BottomY) + (0.01 * CanvasCu.Height))
            ChartX2 = ChartX1
            ChartY2 = YCanvas(TopY)
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            'rounds to two decimals
            GridLabel = New Label
            GridLabel.IsHitTestVisible = False
            ' Labels show distance from CenterX; with ScaleX 5 and 10 ticks they read −25 through
            ' 25. Intervals of at least 1 print whole numbers, and smaller ones print two
            ' decimals.
            If ScaleX >= 1 Then
                GridLabel.Content = Format(CSng(BeginX + (ItemIndex * ScaleX) - CenterX), "0")
            Else
                GridLabel.Content = Format(CSng(BeginX + (ItemIndex * ScaleX) - CenterX), "0.00")
            End If
            GridLabel.Foreground = Brushes.Black
            GridLabel.FontFamily = New FontFamily("Arial")
            GridLabel.FontSize = FontSz
            ' Measuring with an unbounded size yields DesiredSize without a layout pass, so the
            ' label can be centred on its tick by shifting it left by half its width.
            GridLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = GridLabel.DesiredSize
            Canvas.SetLeft(GridLabel, ChartX1 - (0.5 * TextSize.Width))
            ' Canvas placement is by the top-left corner, which is why the measured size is
            ' subtracted before setting Left.
            Canvas.SetTop(GridLabel, ChartY1)
            CanvasCu.Children.Add(GridLabel)
        Next ItemIndex
        GridOutline.Data = System.Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(GridOutline)

        'write out X axis label
        GridLabel = New Label
        GridLabel.IsHitTestVisible = False
        GridLabel.Content = "X " & "(" & UnitFeet & ")"
        GridLabel.Foreground = Brushes.Black
        GridLabel.FontFamily = New FontFamily("Arial")
        GridLabel.FontSize = FontSz
        GridLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = GridLabel.DesiredSize
        ' The axis title is centred on the axis midpoint and placed 1.1 label heights below the
        ' bottom, clear of the tick labels.
        ChartX1 = XCanvas(CSng(BeginX + ((XTicks * ScaleX) * 0.5)))
        ChartY1 = YCanvas(BottomY)
        Canvas.SetLeft(GridLabel, ChartX1 - (0.5 * TextSize.Width))
        Canvas.SetTop(GridLabel, ChartY1 + (1.1 * TextSize.Height))
        CanvasCu.Children.Add(GridLabel)
        'write out looking upstream label
        GridLabel = New Label
        GridLabel.IsHitTestVisible = False
        GridLabel.Content = "Looking upstream"
        GridLabel.Foreground = Brushes.Black
        GridLabel.FontFamily = New FontFamily("Arial Italic")
        GridLabel.FontSize = 10
        GridLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = GridLabel.DesiredSize
        ' The "Looking upstream" note sits left-aligned at the axis start, on the same row as the
        ' X axis title.
        ChartX1 = XCanvas(BeginX)
        ChartY1 = YCanvas(BottomY)
        Canvas.SetLeft(GridLabel, ChartX1)
        Canvas.SetTop(GridLabel, ChartY1 + (1.1 * TextSize.Height))
        CanvasCu.Children.Add(GridLabel)

        'Draw the horizontal line at each tick over the full X axis.
        Outline = New Path
        sData = ""
        Outline.Stroke = Brushes.DarkSlateGray
        Outline.StrokeThickness = 1
        Outline.IsHitTestVisible = False

        ' YTicks + 1 major lines run from BottomY to TopY, each extended 1% of canvas width past
        ' both axis ends so they form tick marks on each side.
        For i = 0 To YTicks
            'x tick mark goes 1% outside the graph instead of from 0
            ChartX1 = CSng(XCanvas(BeginX) - (0.01 * CanvasCu.Width))
            ChartX2 = CSng(XCanvas(BeginX + (XTicks * ScaleX)) + (0.01 * CanvasCu.Width))
            'y tick mark
            ChartY1 = YCanvas(BottomY + (i * ScaleY))
            ChartY2 = ChartY1
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            'write out Y tick labels here to customize text positioning.
            GridLabel = New Label
            'two decimal rounding
            GridLabel.Content = Format(Fix((BottomY + (i * ScaleY)) * 100) / 100, UnitFormat)
            GridLabel.Foreground = Brushes.Black
            GridLabel.FontFamily = New FontFamily("Arial")
            GridLabel.FontSize = FontSz
            GridLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = GridLabel.DesiredSize
            ' Elevation labels sit left of the tick, offset by 1.2 of their width and centred
            ' vertically on the line. Values are truncated, not rounded, to two decimals before
            ' UnitFormat is applied, so 92.456 is formatted from 92.45.
            Canvas.SetLeft(GridLabel, ChartX1 - (1.2 * TextSize.Width))
            Canvas.SetTop(GridLabel, ChartY1 - (0.5 * TextSize.Height))
            CanvasCu.Children.Add(GridLabel)

            'write out headwater depth tick labels here, to the
            ' right of the elevation tick labels.
            GridLabel = New Label
            ' The right-hand labels show the same line's elevation minus InvU, so a line at 100
            ' with InvU 96.5 reads 3.5, and lines below InvU read negative.
            GridLabel.IsHitTestVisible = False
            'two decimal rounding
            GridLabel.Content = Format(Fix((BottomY + (i * ScaleY)) * 100) / 100 - InvU(CulvNo), UnitFormat)
            GridLabel.Foreground = Brushes.Black
            GridLabel.FontFamily = New FontFamily("Arial")
            GridLabel.FontSize = FontSz
            GridLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = GridLabel.DesiredSize
            ' Placed 1% of canvas width right of the extended tick end, mirroring the elevation
            ' labels on the left.
            Canvas.SetLeft(GridLabel, ChartX2 + (0.01 * CanvasCu.Width))
            Canvas.SetTop(GridLabel, ChartY1 - (0.5 * TextSize.Height))
            CanvasCu.Children.Add(GridLabel)
        Next i

        'add ticks and horizontal lines to drawing
        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
        ' The major lines are added after the minor and vertical grids, so they paint over them.
        CanvasCu.Children.Add(Outline)

        'write out elev Y axis label
        GridLabel = New Label
        GridLabel.IsHitTestVisible = False
        GridLabel.Content = "Elev " & "(" & UnitFeet & ")"
        GridLabel.Foreground = Brushes.Black
        GridLabel.FontFamily = New FontFamily("Arial")
        GridLabel.FontSize = FontSz
        GridLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = GridLabel.DesiredSize
        ' Both axis titles sit 1.5 label heights above TopY: the elevation title ends at the left
        ' tick end, and the Hw Depth title is centred on the right tick end.
        ChartX1 = CSng(XCanvas(BeginX) - (0.01 * CanvasCu.Width))
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(GridLabel, ChartX1 - (1.1 * TextSize.Width))
        Canvas.SetTop(GridLabel, ChartY1 - (1.5 * TextSize.Height))
        CanvasCu.Children.Add(GridLabel)
        'write out headwater depth Y axis label
        GridLabel = New Label
        GridLabel.IsHitTestVisible = False
        GridLabel.Content = "Hw Depth " & "(" & UnitFeet & ")"
        GridLabel.Foreground = Brushes.Black
        GridLabel.FontFamily = New FontFamily("Arial")
        GridLabel.FontSize = FontSz
        GridLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = GridLabel.DesiredSize
        ChartX1 = CSng(XCanvas(BeginX + (XTicks * ScaleX)) + (0.01 * CanvasCu.Width))
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(GridLabel, ChartX1 - (0.5 * TextSize.Width))
        Canvas.SetTop(GridLabel, ChartY1 - (1.5 * TextSize.Height))
        CanvasCu.Children.Add(GridLabel)

        'write out title
        GridLabel = New Label
        GridLabel.IsHitTestVisible = False
        ' The title combines CulvId for the current culvert with " - Section" and is centred over
        ' the axis midpoint, 1.25 of its own height above TopY.
        GridLabel.Content = CulvId(CulvNo) & " - Section"
        GridLabel.Foreground = Brushes.Gray
        GridLabel.FontFamily = New FontFamily("Arial Bold")
        GridLabel.FontSize = 18
        GridLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = GridLabel.DesiredSize
        ChartX1 = XCanvas(CSng(BeginX + ((XTicks * ScaleX) * 0.5)))
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(GridLabel, ChartX1 - (0.5 * TextSize.Width))
        Canvas.SetTop(GridLabel, ChartY1 - (1.25 * TextSize.Height))
        CanvasCu.Children.Add(GridLabel)

        'end generic part

        Dim crestGap As Single
        ' wsFall serves as a wall thickness in plot units for the barrels and the inlet pavement;
        ' crestGap feeds the embankment shelf and the sewer-box corner allowance.
        Dim wsFall As Single
        Dim OffsetHGL As Single
        Dim depZIn As Single

        ' For CuShape 6, DepthOfEmbed is PSpan − PRise, so PRise + DepthOfEmbed equals PSpan and
        ' the circle drawn later has diameter PSpan; for example, PSpan 6 and PRise 4 give 2.
        ' Other shapes have no embedment.
        If CuShape(CulvNo) = 6 Then
            DepthOfEmbed = PSpan(CulvNo) - PRise(CulvNo)
        Else
            DepthOfEmbed = 0
        End If
        ' crestGap is PRise plus any embedment; a zero PRise falls back to MinPipeSlope /
        ' InchesPerFt so the gap is not zero.
        If PRise(CulvNo) = 0 Then
            crestGap = MinPipeSlope / InchesPerFt
        Else
            crestGap = PRise(CulvNo) + DepthOfEmbed
        End If

        'barrel wall thickness around the barrel
        Select Case CuShape(CulvNo)
            ' Each case takes half of PRise × (PipeWallThickness − 1), while shape 6 uses PRise +
            ' DepthOfEmbed instead of PRise. With PRise 4 and PipeWallThickness 1.2, wsFall is
            ' 0.4. Box shapes 1 and 7 recompute it from PSpan inside the barrel loop.
            Case 1, 7   'NOPH box and NOPH arch (PSpan includes barrel)
                wsFall = CSng((PRise(CulvNo) * (PipeWallThickness - 1)) * 0.5)
            Case 2, 3, 4    'sewer box, sewer arch, sewer bullet
                wsFall = CSng((PRise(CulvNo) * (PipeWallThickness - 1)) * 0.5)
            Case 6
                wsFall = CSng((PRise(CulvNo) + DepthOfEmbed) * (PipeWallThickness - 1) * 0.5)
            Case Else
                wsFall = CSng((PRise(CulvNo) * (PipeWallThickness - 1)) * 0.5)
        End Select

        'Draw the water surface at the highest point (crest)
        Outline = New Path
        ' The roadway drawing depends on TopType: 0 is a flat crest at TopElev, and 1 follows the
        ' TopStaEl stations. Any other value draws no embankment.
        Select Case TopType(CulvNo)
            Case 0  'flat road
                ' HwElev is the higher of TopElev and HglJunction, so the water line is drawn at
                ' the crest when the junction level is below it.
                If HglJunction(CulvNo) < TopElev(CulvNo) Then
                    HwElev = TopElev(CulvNo)
                Else
                    HwElev = HglJunction(CulvNo)
                End If
                ' An OffsetHGL of −crestGap/2 cancels the +crestGap/2 in the shelf elevation
                ' below, leaving the shelf at InvD + DepthOfEmbed; with InvD 100 and no embedment
                ' the shelf is at 100.
                OffsetHGL = 0 - ((crestGap / 2))
                Outline = New Path
                Outline.Stroke = Brushes.Green
                Outline.StrokeThickness = 0
                Outline.Fill = EmbankBrush
                Outline.IsHitTestVisible = False
                sData = ""

                'embankment hump area
                If TopElev(CulvNo) > 0 Then

                    'draw embankment section
                    Outline = New Path
                    ' Embankment section polygon: it runs from the left edge at HwElev to the
                    ' crest's left end, up or down to TopElev, across the crest, back to HwElev,
                    ' out to the right edge, down to the shelf, back to the left edge, and closes
                    ' at the start.
                    Outline.Stroke = EmbankBrushSec
                    Outline.StrokeThickness = 0
                    Outline.Fill = EmbankBrushSec
                    Outline.Opacity = Opacity
                    Outline.IsHitTestVisible = False
                    sData = ""

                    ChartX1 = XCanvas(BeginX)
                    ChartY1 = YCanvas(HwElev)
                    sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    ChartY2 = ChartY1
                    ' The crest ends are the axis midpoint ± CrestLength/2; with a 50-unit axis
                    ' and a crest of 30 they fall at 10 and 40.
                    ChartX2 = XCanvas(CSng(((BeginX + (ScaleX * XTicks)) * 0.5) - (CrestLength(CulvNo) * 0.5)))
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    'Y components
                    ChartY2 = YCanvas(TopElev(CulvNo))
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(CSng(((BeginX + (ScaleX * XTicks)) * 0.5) + (CrestLength(CulvNo) * 0.5)))
                    ChartY2 = YCanvas(TopElev(CulvNo))
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(CSng(((BeginX + (ScaleX * XTicks)) * 0.5) + (CrestLength(CulvNo) * 0.5)))
                    ChartY2 = YCanvas(HwElev)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(BeginX + (ScaleX * XTicks))
                    ChartY2 = YCanvas(HwElev)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    'Print shelf at INV D + half of new water surface
                    ChartY2 = YCanvas(InvD(CulvNo) + (crestGap / 2) + OffsetHGL + DepthOfEmbed)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    ChartX2 = XCanvas(BeginX)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                    ' The markup is parsed only after the full outline is built, and a single
                    ' malformed coordinate makes Geometry.Parse throw.
                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    'end draw embankment section
                    'begin draw embankment base
                    Outline = New Path
                    ' The base polygon fills from the shelf down to BottomY across the whole axis
                    ' in EmbankBrush, beneath the section drawn just before it.
                    Outline.Stroke = EmbankBrush
                    Outline.StrokeThickness = 0
                    Outline.Fill = EmbankBrush
                    Outline.Opacity = Opacity
                    Outline.IsHitTestVisible = False
                    sData = ""

                    'draw across bottom of culvert to fill embankment
                    ChartY1 = YCanvas(InvD(CulvNo) + (crestGap / 2) + OffsetHGL + DepthOfEmbed)
                    ChartX1 = XCanvas(BeginX)
                    sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                    ChartX2 = XCanvas(BeginX + (ScaleX * XTicks))
                    ChartY2 = ChartY1
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    ChartY2 = YCanvas(BottomY)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(BeginX)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    'end draw embankment base

                    Outline = New Path
                    ' A 2-unit green line marks HwElev across the full width, drawn over both
                    ' embankment fills.
                    Outline.Stroke = Brushes.Green
                    Outline.StrokeThickness = 2
                    Outline.IsHitTestVisible = False
                    sData = ""

                    'draw water surface across top of embankment hump
                    ChartY1 = YCanvas(HwElev)
                    ChartX1 = XCanvas(BeginX)
                    sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    ChartX1 = XCanvas(BeginX + (ScaleX * XTicks))
                    sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    ' Equality means HglJunction is at or above TopElev, because HwElev took the
                    ' larger of the two. In that case a blue block fills the space between the
                    ' crest and the water level; otherwise a thick PavementColor line marks the
                    ' crest.
                    If HglJunction(CulvNo) = HwElev Then
                        'draw headwater level box across top of embankment hump
                        Outline = New Path
                        Outline.Stroke = Brushes.LightSkyBlue
                        Outline.StrokeThickness = 2
                        Outline.Fill = Brushes.LightSkyBlue
                        Outline.IsHitTestVisible = False
                        sData = ""

                        ChartY1 = YCanvas(HwElev)
                        ChartX1 = XCanvas(CSng(((BeginX + (ScaleX * XTicks)) * 0.5) - (CrestLength(CulvNo) * 0.5)))
                        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                        ChartX2 = ChartX1
                        ChartY2 = YCanvas(TopElev(CulvNo))
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                        ChartX2 = XCanvas(CSng(((BeginX + (ScaleX * XTicks)) * 0.5) + (CrestLength(CulvNo) * 0.5)))
                        ChartY2 = YCanvas(TopElev(CulvNo))
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        ChartX2 = XCanvas(CSng(((BeginX + (ScaleX * XTicks)) * 0.5) + (CrestLength(CulvNo) * 0.5)))
                        ChartY2 = YCanvas(HwElev)
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasCu.Children.Add(Outline)
                    Else
                        'no overtopping
                        'draw pavement level line across top of culvert barrel
                        Outline = New Path
                        Outline.Stroke = PavementColor
                        Outline.StrokeThickness = 5
                        Outline.IsHitTestVisible = False
                        sData = ""

                        ChartY1 = YCanvas(TopElev(CulvNo))
                        ChartX1 = XCanvas(CSng(((BeginX + (ScaleX * XTicks)) * 0.5) - (CrestLength(CulvNo) * 0.5)))
                        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                        ChartX2 = XCanvas(CSng(((BeginX + (ScaleX * XTicks)) * 0.5) + (CrestLength(CulvNo) * 0.5)))
                        ChartY2 = ChartY1
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasCu.Children.Add(Outline)
                    End If
                End If  '>0

            Case 1  'Sloping roadway
                ' Same HwElev rule as for the flat crest.
                If HglJunction(CulvNo) < TopElev(CulvNo) Then
                    HwElev = TopElev(CulvNo)
                Else
                    HwElev = HglJunction(CulvNo)
                End If

                If TopElev(CulvNo) > 0 Then

                    ' pvtX shifts station X values by half of the axis width minus CrestLength.
                    ' With a 50-unit axis and a crest of 30 it is 10, so a profile running from X
                    ' 0 to 30 plots from 10 to 40, centred on the axis.
                    Dim pvtX As Single = CSng(((BeginX + (ScaleX * XTicks)) - CrestLength(CulvNo)) * 0.5)
                    ' Overtopping water is drawn only when the junction level reaches the road, no
                    ' HGL error is flagged, and CuCurrentCalc is true for this culvert.
                    If HglJunction(CulvNo) = HwElev And Not ErrorHGL And CuCurrentCalc(CulvNo) Then
                        ' Any exception during the station scan shows a message and skips the
                        ' remaining water shapes; the embankment below is drawn either way.
                        Try
                            Dim LastLeftHGLAccess = False
                            Dim LastRightHGLAccess = False

                            'Construct the water shape and draw.
                            Outline = New Path
                            Outline.Stroke = Brushes.LightSkyBlue
                            Outline.StrokeThickness = 0
                            Outline.Fill = Outline.Stroke
                            Outline.IsHitTestVisible = False
                            sData = ""

                            'section 1 - draw across left side of embankment hump
                            Dim LastLeftX As Single = 0
                            Dim LastLeftY As Single = 0

                            ' The scan walks stations left to right. A falling crossing (water
                            ' above this station and at or below the previous one) opens a shape
                            ' at the interpolated point; a rising crossing (water at or below this
                            ' station and above the previous one) closes it. Stations in between
                            ' are appended, outlining the submerged part of the profile under
                            ' testHGEl.
                            Dim testHGEl As Single = HwElev
                            MxPts = MaxSecPts
                            For ItemIndex = 1 To MxPts
                                If TopStaEl(ItemIndex, 0, CulvNo) > 0 Or TopStaEl(ItemIndex, 1, CulvNo) > 0 Then
                                    'hwelev is greater than station el, so search for
                                    'actual HwElev on the left side by comparing previous
                                    'station's el to the actual hwelev.

                                    If testHGEl > TopStaEl(ItemIndex, 1, CulvNo) And ItemIndex > 1 Then
                                        ' Falling interpolation: with stations (10, 105) and (20,
                                        ' 101) and water at 103, SlopeLine = 10 × (103 − 101) / 4
                                        ' = 5, so the shape starts at X 15. Math.Abs keeps the
                                        ' divisor positive on the falling segment.
                                        If testHGEl <= TopStaEl(ItemIndex - 1, 1, CulvNo) Then
                                            'find the actual X value to print where HwElev <= the
                                            'station prior of this X station position and
                                            'HwElev > the current station elevation.
                                            Dim SlopeLine As Single = TopStaEl(ItemIndex, 0, CulvNo) - TopStaEl(ItemIndex - 1, 0, CulvNo)
                                            SlopeLine = SlopeLine * (testHGEl - TopStaEl(ItemIndex, 1, CulvNo))
                                            SlopeLine = SlopeLine / Math.Abs(TopStaEl(ItemIndex, 1, CulvNo) - TopStaEl(ItemIndex - 1, 1, CulvNo))
                                            LastLeftHGLAccess = True
                                            LastLeftX = TopStaEl(ItemIndex, 0, CulvNo) - SlopeLine
                                            LastLeftY = testHGEl
                                        Else
                                            ' Water lies above both this station and the previous
                                            ' one, so the station is recorded as a submerged point
                                            ' to append to the open shape.
                                            LastLeftY = TopStaEl(ItemIndex, 1, CulvNo)
                                            LastLeftX = TopStaEl(ItemIndex, 0, CulvNo)
                                            If LastLeftY = testHGEl Then LastLeftHGLAccess = True
                                        End If  '< testHGEl
                                    ElseIf testHGEl <= TopStaEl(ItemIndex, 1, CulvNo) And ItemIndex > 1 And testHGEl > TopStaEl(ItemIndex - 1, 1, CulvNo) Then
                                        'find Hwelev before exceeding top sta el
                                        If testHGEl < TopStaEl(ItemIndex, 1, CulvNo) Then
                                            'create a new station X,Y position for the HGL access
                                            Dim SlopeLine As Single = TopStaEl(ItemIndex, 0, CulvNo) - TopStaEl(ItemIndex - 1, 0, CulvNo)
                                            ' Rising interpolation: with stations (30, 101) and
                                            ' (40, 105) and water at 103, SlopeLine = 10 × 2 / 4 =
                                            ' 5, so the shape closes at X 35.
                                            SlopeLine = SlopeLine * (testHGEl - TopStaEl(ItemIndex - 1, 1, CulvNo))
                                            SlopeLine = SlopeLine / (TopStaEl(ItemIndex, 1, CulvNo) - TopStaEl(ItemIndex - 1, 1, CulvNo))
                                            LastRightHGLAccess = True
                                            LastLeftY = testHGEl
                                            LastLeftX = TopStaEl(ItemIndex - 1, 0, CulvNo) + SlopeLine
                                        Else
                                            'the X,Y positions are a tangent to the HGL
                                            LastLeftY = TopStaEl(ItemIndex, 1, CulvNo)
                                            LastLeftX = TopStaEl(ItemIndex, 0, CulvNo)
                                            LastRightHGLAccess = True
                                        End If  '< testHGEl
                                    ElseIf testHGEl = TopStaEl(ItemIndex, 1, CulvNo) Then
                                        'the X,Y positions are a tangent to the HGL
                                        LastLeftY = TopStaEl(ItemIndex, 1, CulvNo)
                                        ' A station exactly at water level that the cases above
                                        ' did not catch, for example the first station, opens a
                                        ' shape there.
                                        LastLeftX = TopStaEl(ItemIndex, 0, CulvNo)
                                        LastLeftHGLAccess = True
                                    End If  'testHGEl

                                    ' A point is appended only when a coordinate was recorded for
                                    ' this station.
                                    If LastLeftX > 0 Or LastLeftY > 0 Then
                                        'update the shape with the X,Y coord.
                                        If LastLeftHGLAccess Then
                                            'create starting point for shape
                                            ChartX1 = LastLeftX + pvtX 'add X offset to x 1
                                            ChartY1 = LastLeftY
                                            sData = " M " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                                            litX = LastLeftX
                                            LastLeftY = TopStaEl(ItemIndex, 1, CulvNo)
                                            LastLeftX = TopStaEl(ItemIndex, 0, CulvNo)
                                            LastLeftHGLAccess = False
                                        End If
                                        ChartX2 = LastLeftX + pvtX
                                        ChartY2 = LastLeftY
                                        'continue the shape across the X profile
                                        sData = sData & " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                                        'complete the shape if needed
                                        If LastRightHGLAccess Then
                                            ' Closing: after the L to the rising crossing, a line
                                            ' back to litX at the same elevation draws the water
                                            ' surface, the start point is repeated, and the path
                                            ' is added. Zeroing the coordinates stops the next
                                            ' station from extending this shape.
                                            topLeftX = LastLeftX
                                            ChartX2 = litX + pvtX
                                            ChartY2 = LastLeftY
                                            sData = sData & " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                                            LastRightHGLAccess = False
                                            'close the shape
                                            sData = sData & " L " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                                            'draw the shape
                                            Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                                            CanvasCu.Children.Add(Outline)
                                            'reset the shape draw
                                            LastLeftX = 0
                                            LastLeftY = 0
                                        End If  'last right hgl access
                                    End If  'last left X>0 or Y>0
                                End If
                            Next ItemIndex

                            ' The scan state is cleared after the loop so nothing carries into
                            ' later drawing.
                            sData = ""
                            litX = 0
                            topLeftX = 0
                            LastLeftX = 0
                            LastLeftY = 0

                        Catch
                            Msg = "An error occurred during overtopping water surface rendering." &
                                Chr(13) & "Please check roadway data for integrity."
                            MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK)
                        End Try
                    End If  'TEST IF OVERTOPPING

                    'draw embankment section
                    OffsetHGL = 0 - (crestGap / 2)
                    Outline = New Path
                    Outline.Stroke = EmbankBrushSec
                    Outline.StrokeThickness = 0
                    Outline.Fill = EmbankBrushSec
                    Outline.Opacity = Opacity
                    Outline.IsHitTestVisible = False
                    'construct shape

                    'section 2 - draw across left side of embankment hump to crest.
                    ChartX1 = XCanvas(BeginX)
                    ' The sloped embankment starts at the left edge at the first station's
                    ' elevation, runs flat to pvtX, and follows stations 2 onward shifted by pvtX.
                    ' It then runs flat at the last station's elevation to the right edge, drops
                    ' to the shelf, and returns left.
                    ChartY1 = YCanvas(TopStaEl(1, 1, CulvNo))
                    sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                    ChartX2 = XCanvas(BeginX + pvtX)
                    ChartY2 = ChartY1
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    MxPts = MaxSecPts
                    For ItemIndex = 2 To MxPts
                        ' Rows with both values zero are skipped as empty, as elsewhere in this
                        ' method.
                        If TopStaEl(ItemIndex, 0, CulvNo) > 0 Or TopStaEl(ItemIndex, 1, CulvNo) > 0 Then
                            ChartX2 = XCanvas(TopStaEl(ItemIndex, 0, CulvNo) + pvtX)
                            ChartY2 = YCanvas(TopStaEl(ItemIndex, 1, CulvNo))
                            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        End If
                    Next ItemIndex

                    ChartX2 = XCanvas(BeginX + (ScaleX * XTicks))
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    'Print shelf at Y inv elev + half of new water surface
                    ChartY2 = YCanvas(InvD(CulvNo) + (crestGap / 2) + OffsetHGL + DepthOfEmbed)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    ChartX2 = XCanvas(BeginX)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    'section 3 embankment base

                    'draw station markers while the culvert is not calculated
                    If Not CuCurrentCalc(CulvNo) Then
                        ' Station dots appear only while CuCurrentCalc is false. The count takes
                        ' stations with both values positive, while the dot loop accepts either
                        ' value; more than 20 counted stations suppresses all dots.
                        xCnt = 0
                        For ItemIndex = 1 To MaxSecPts
                            If TopStaEl(ItemIndex, 0, CulvNo) > 0 And TopStaEl(ItemIndex, 1, CulvNo) > 0 Then
                                xCnt += 1
                            End If
                        Next ItemIndex

                        'markers are only drawn for 20 stations or less
                        If xCnt <= 20 Then
                            For ItemIndex = 1 To MaxSecPts
                                ChartX2 = TopStaEl(ItemIndex, 0, CulvNo) + pvtX
                                ChartY2 = TopStaEl(ItemIndex, 1, CulvNo)
                                If TopStaEl(ItemIndex, 0, CulvNo) > 0 Or TopStaEl(ItemIndex, 1, CulvNo) > 0 Then
                                    ' Each 6-unit dot is centred on its station by offsetting half
                                    ' its size. Dots are added after the embankment section and
                                    ' before the base fill.
                                    Dim OvTopDot As New Ellipse
                                    OvTopDot = New Ellipse
                                    OvTopDot.IsHitTestVisible = False
                                    OvTopDot.Fill = Brushes.DarkGreen
                                    OvTopDot.Opacity = 0.7
                                    OvTopDot.Height = 6
                                    OvTopDot.Width = OvTopDot.Height
                                    ChartX1 = XCanvas(ChartX2)
                                    ChartY1 = YCanvas(ChartY2)
                                    Canvas.SetLeft(OvTopDot, ChartX1 - (0.5 * OvTopDot.Width))
                                    Canvas.SetTop(OvTopDot, ChartY1 - (0.5 * OvTopDot.Height))
                                    CanvasCu.Children.Add(OvTopDot)
                                End If
                            Next ItemIndex
                        End If
                    End If

                    ' For the sloped road the base fill under the shelf is added last, so it
                    ' paints over any dots below the shelf.
                    Outline = New Path
                    Outline.Stroke = EmbankBrush
                    Outline.StrokeThickness = 0
                    Outline.Fill = EmbankBrush
                    Outline.Opacity = Opacity
                    Outline.IsHitTestVisible = False
                    sData = ""

                    ChartY1 = YCanvas(InvD(CulvNo) + (crestGap / 2) + OffsetHGL + DepthOfEmbed)
                    ChartX1 = XCanvas(BeginX)
                    sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                    ChartX2 = XCanvas(BeginX + (ScaleX * XTicks))
                    ChartY2 = ChartY1
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    ChartY2 = YCanvas(BottomY)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    ChartX2 = XCanvas(BeginX)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                End If  '>0
        End Select  'topType

        'draw culvert barrels
        'the following code draws the barrels per number in parallel
        Dim BarrelOffset As Single
        ' Barrel geometry is computed about 0 and shifted by CenterX when converted, so the barrel
        ' group is centred on the axis.
        BarrelOffset = CenterX

        Dim m2 As Single = 0
        Dim mCnt As Integer = 0
        ' The point arrays start with one slot and are re-dimensioned per shape: 40 segments for
        ' round, sewer and elliptical shapes, 4 for boxes, and 20 for the sewer-box bottom.
        Dim m2X(mCnt) As Single, m2Y(mCnt) As Single
        ' CulvWallColor, the barrel wall fill below, is read only after this call.
        GetCulvWallColor()
        Dim BarrelNum As Single = BarrelCount(CulvNo) - 1
        ' BarrelNum is advanced before each round, sewer or elliptical barrel, so the first barrel
        ' gets −(n − 1)/2. Three barrels get −1, 0 and 1, and two get −0.5 and 0.5. Multiplied by
        ' PSpan × PipeWallThickness, these give centre positions one wall-inclusive width apart.
        BarrelNum = CSng((BarrelNum * -0.5) - 1)
        Dim BarrelNum2 As Single = BarrelCount(CulvNo) - 1
        ' BarrelNum2 serves boxes, whose m2 is the left edge, so it starts half a step lower. A
        ' single barrel gets −0.5, which places the box from −0.5 to +0.5 widths around 0.
        BarrelNum2 = CSng((BarrelNum2 * -0.5) - 1.5)
        'special spacing for sewer boxes and arches
        Dim BarrelNum3 As Single = BarrelCount(CulvNo) - 1
        BarrelNum3 = CSng((BarrelNum3 * -0.5) - 1.5)
        'One time draw of pavement across entire inlet.
        If BarrelCount(CulvNo) > 0 And InlEdge(CulvNo) = 1 Then
            ' When InlEdge is 1, a dark gray slab is drawn once behind all barrels. It extends
            ' half the total barrel width each side of centre plus 3 wsFall, from 3 wsFall above
            ' the crown InvD + PRise to 2 wsFall below InvD. Barrels drawn afterwards sit on top
            ' of it and switch to dashed PavementColor outlines.
            Outline = New Path
            Outline.Fill = Brushes.DarkGray
            Outline.Stroke = Brushes.DarkGray
            Outline.StrokeThickness = 0
            Outline.IsHitTestVisible = False
            sData = ""
            'across pavement over the total horizontal span of all barrels
            ChartX1 = CSng(((0 - (BarrelCount(CulvNo) / 2)) * (PSpan(CulvNo) * PipeWallThickness)) - 3 * wsFall)
            ChartY1 = InvD(CulvNo) + PRise(CulvNo) + (3 * wsFall)
            sData = " M " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
            ChartX2 = CSng(((0 + (BarrelCount(CulvNo) / 2)) * (PSpan(CulvNo) * PipeWallThickness)) + 3 * wsFall)
            ChartY2 = ChartY1
            sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)

            'then down below the invert
            ChartY2 = InvD(CulvNo) - (2 * wsFall)
            sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
            ChartX2 = ChartX1
            sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)

            Outline.Data = System.Windows.Media.Geometry.Parse(sData)
            CanvasCu.Children.Add(Outline)
        End If

        ' Barrels are drawn from the highest index down; the index itself does not enter the
        ' geometry, which comes from the BarrelNum counters.
        For QIndex = BarrelCount(CulvNo) To 1 Step -1
            Select Case CuShape(CulvNo)
                Case 0, 6
                    'draw circular barrels
                    'draw each parallel barrel * number of each barrel selected on screen
                    mCnt = 40
                    ' A circle is sampled in 40 steps of 2π/40. Floating-point stepping can yield
                    ' one angle more than expected, so the ItemIndex ≤ mCnt test guards the array
                    ' end; point 40 lands at or near 2π and closes the ring.
                    ReDim m2X(mCnt)
                    ReDim m2Y(mCnt)
                    BarrelNum += 1  'add to increment barrel system for multiple bar./arch
                    ' m2 is this barrel's centre X relative to the group.
                    m2 = (PSpan(CulvNo) * PipeWallThickness) * BarrelNum

                    depZIn = InvD(CulvNo) - wsFall
                    ' The outer radius is half of PRise + DepthOfEmbed plus wsFall, centred at
                    ' depZIn + radius = InvD + (PRise + DepthOfEmbed)/2. The inner circle below
                    ' shares that centre without wsFall, leaving a wall wsFall thick. PRise 4 and
                    ' wsFall 0.4 give radii of 2.4 and 2 around InvD + 2.
                    OffsetHGL = CSng(((PRise(CulvNo) + DepthOfEmbed) * 0.5) + wsFall)
                    ItemIndex = -1
                    For degX = 0 To 2 * Math.PI Step (2 * Math.PI) / mCnt
                        ItemIndex += 1
                        If ItemIndex <= mCnt Then
                            'arch outside
                            m2X(ItemIndex) = CSng((OffsetHGL * Math.Cos(degX)) + m2)
                            m2Y(ItemIndex) = CSng((OffsetHGL * Math.Sin(degX)) + depZIn + OffsetHGL)
                        End If
                    Next degX
                    Outline = New Path
                    Outline.Fill = CulvWallColor
                    Outline.Stroke = CulvWallColor
                    Outline.StrokeThickness = 0
                    Outline.IsHitTestVisible = False

                    If InlEdge(CulvNo) = 1 Then
                        Outline.StrokeDashArray = LineDashArray
                        Outline.Stroke = PavementColor
                        Outline.StrokeThickness = 0.75
                    End If

                    sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                    For ItemIndex = 1 To mCnt
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(ItemIndex) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(ItemIndex)), CultureInfo.InvariantCulture)
                    Next ItemIndex

                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    'draw inside of culverts
                    'arch Inside
                    depZIn = InvD(CulvNo)
                    OffsetHGL = CSng((PRise(CulvNo) + DepthOfEmbed) * 0.5)
                    ItemIndex = -1
                    For degX = 0 To 2 * Math.PI Step (2 * Math.PI) / mCnt
                        ItemIndex += 1
                        If ItemIndex <= mCnt Then
                            m2X(ItemIndex) = CSng((OffsetHGL * Math.Cos(degX)) + m2)
                            m2Y(ItemIndex) = CSng((OffsetHGL * Math.Sin(degX)) + depZIn + OffsetHGL)
                        End If
                    Next degX
                    Outline = New Path
                    Outline.Fill = Brushes.LightGray
                    Outline.Stroke = Brushes.LightGray
                    Outline.StrokeThickness = 0
                    Outline.IsHitTestVisible = False

                    sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                    For ItemIndex = 1 To mCnt
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(ItemIndex) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(ItemIndex)), CultureInfo.InvariantCulture)
                    Next ItemIndex

                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    'graph image of HGL inside the barrel

                    If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
                        'arch HGL Inside

                        If DepthDown(CulvNo) < PRise(CulvNo) Then
                            ' The loop finds, in 0.02 steps, the central angle θ of the circular
                            ' segment whose depth r(1 − cos(θ/2)) first reaches DepthDown +
                            ' DepthOfEmbed. With radius 2 and depth 2 this is about π, a half-full
                            ' pipe. A depth at or above PRise skips the search and fills the whole
                            ' circle.
                            For degX = 0.02 To 2 * Math.PI Step 0.02
                                Value = CSng(((PRise(CulvNo) + DepthOfEmbed) * 0.5) * (1 - Math.Cos(degX * 0.5)))
                                If Value >= (DepthDown(CulvNo) + DepthOfEmbed) Then Exit For
                            Next degX
                            If degX >= 2 * Math.PI Then degX = 2 * Math.PI
                        Else
                            'use this clause if depth > RISE
                            degX = 2 * Math.PI
                        End If
                        'radius
                        depZIn = InvD(CulvNo)
                        OffsetHGL = CSng((PRise(CulvNo) + DepthOfEmbed) * 0.5)
                        Dim degXa As Double
                        ' In both branches, degXa starts the arc so that it is centred on 3π/2,
                        ' the bottom of the circle, and degXb = degXa + θ ends it. For θ = π the
                        ' arc runs from π on the left through the bottom to 2π on the right, and
                        ' the closing line back to the start draws the water surface.
                        If degX >= (Math.PI) Then
                            degXa = Math.PI - ((degX - Math.PI) * 0.5)
                        Else
                            degXa = Math.PI + (((Math.PI - degX) * 0.5))
                        End If
                        Dim degXb = degXa + degX
                        Outline = New Path
                        Outline.Stroke = HGLBrush
                        Outline.StrokeThickness = 1
                        Outline.Fill = HGLBrush
                        Outline.Opacity = Opacity
                        Outline.IsHitTestVisible = False
                        ChartX1 = CSng((OffsetHGL * Math.Cos(degXa)) + m2)
                        ChartY1 = CSng((OffsetHGL * Math.Sin(degXa)) + depZIn + OffsetHGL)
                        sData = " M " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                        For degX = degXa To degXb Step 0.02
                            ChartX2 = CSng((OffsetHGL * Math.Cos(degX)) + m2)
                            ChartY2 = CSng((OffsetHGL * Math.Sin(degX)) + depZIn + OffsetHGL)
                            ' Points below InvD + DepthOfEmbed are left out, so water does not
                            ' show inside the embedded bottom.
                            If ChartY2 >= (InvD(CulvNo) + DepthOfEmbed) Then
                                sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                            End If
                        Next degX
                        sData = sData & " L " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)

                        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasCu.Children.Add(Outline)
                    End If

                    'GRAPH EMBED SECTION FOR SEWER ARCHES
                    'for arch sewer, draw the embedded part
                    If CuShape(CulvNo) = 6 Then
                        ' For shape 6 the embedded bottom is filled the same way, with radius
                        ' PSpan/2 and segment depth DepthOfEmbed, in the embankment colour over
                        ' the barrel interior. With PSpan 6 and PRise 4 the fill covers the lowest
                        ' 2 units.
                        If DepthOfEmbed < PRise(CulvNo) Then
                            For degX = 0.02 To 2 * Math.PI Step 0.02
                                Value = CSng((PSpan(CulvNo) * 0.5) * (1 - Math.Cos(degX * 0.5)))
                                If Value >= DepthOfEmbed Then Exit For
                            Next degX
                            If degX >= 2 * Math.PI Then degX = 2 * Math.PI
                        Else
                            degX = 2 * Math.PI
                        End If
                        'radius
                        depZIn = InvD(CulvNo)
                        OffsetHGL = CSng((PSpan(CulvNo) * 0.5))
                        Dim degXa As Double
                        If degX >= (Math.PI) Then
                            degXa = Math.PI - ((degX - Math.PI) * 0.5)
                        Else
                            degXa = Math.PI + (((Math.PI - degX) * 0.5))
                        End If
                        Dim degXb = degXa + degX
                        Outline = New Path
                        Outline.Stroke = EmbankBrush
                        Outline.StrokeThickness = 1
                        Outline.Fill = EmbankBrush
                        Outline.Opacity = Opacity
                        Outline.IsHitTestVisible = False
                        ChartX1 = CSng((OffsetHGL * Math.Cos(degXa)) + m2)
                        ChartY1 = CSng((OffsetHGL * Math.Sin(degXa)) + depZIn + OffsetHGL)
                        sData = " M " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)

                        For degX = degXa To degXb Step 0.02
                            ChartX2 = CSng((OffsetHGL * Math.Cos(degX)) + m2)
                            ChartY2 = CSng((OffsetHGL * Math.Sin(degX)) + depZIn + OffsetHGL)
                            sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                        Next degX
                        sData = sData & " L " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)

                        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasCu.Children.Add(Outline)
                    End If

                Case 1, 7
                    'draw box barrels and open pipe arches
                    mCnt = 4
                    ReDim m2X(mCnt)
                    ReDim m2Y(mCnt)
                    ' Boxes take their wall thickness from PSpan rather than PRise, so the outer
                    ' width PSpan + 2 wsFall equals PSpan × PipeWallThickness, one step of
                    ' BarrelNum2. This overwrites wsFall for any later code in this call.
                    wsFall = CSng((PSpan(CulvNo) * (PipeWallThickness - 1)) * 0.5)

                    BarrelNum2 += 1  'add to increment barrel system for multiple bar./arch
                    m2 = (PSpan(CulvNo) * PipeWallThickness) * BarrelNum2
                    ' The corners go top-left, top-right, bottom-right, bottom-left and back to
                    ' the start, from wsFall above the crown down to wsFall below InvD.
                    m2X(0) = m2
                    m2Y(0) = InvD(CulvNo) + PRise(CulvNo) + wsFall
                    m2X(1) = m2X(0) + PSpan(CulvNo) + (2 * wsFall)
                    m2Y(1) = m2Y(0)
                    m2X(2) = m2X(1)
                    m2Y(2) = InvD(CulvNo) - wsFall
                    m2X(3) = m2X(0)
                    m2Y(3) = m2Y(2)
                    m2X(4) = m2X(0)
                    m2Y(4) = m2Y(0)
                    Outline = New Path
                    Outline.Fill = CulvWallColor
                    Outline.Stroke = CulvWallColor
                    Outline.StrokeThickness = 1
                    If InlEdge(CulvNo) = 1 Then
                        Outline.StrokeDashArray = LineDashArray
                        Outline.Stroke = PavementColor
                        Outline.StrokeThickness = 0.75
                    End If

                    Outline.IsHitTestVisible = False
                    sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                    For ItemIndex = 1 To mCnt
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(ItemIndex) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(ItemIndex)), CultureInfo.InvariantCulture)
                    Next ItemIndex
                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    'draw inside of boxes
                    m2X(0) = (PSpan(CulvNo) * PipeWallThickness) * BarrelNum2 + wsFall
                    ' The inner opening is inset by wsFall on the left and spans PSpan, from InvD
                    ' up to InvD + PRise.
                    m2Y(0) = InvD(CulvNo) + PRise(CulvNo)
                    m2X(1) = m2X(0) + PSpan(CulvNo)
                    m2Y(1) = m2Y(0)
                    m2X(2) = m2X(1)
                    m2Y(2) = InvD(CulvNo)
                    m2X(3) = m2X(0)
                    m2Y(3) = InvD(CulvNo)
                    m2X(4) = m2X(0)
                    m2Y(4) = m2Y(0)
                    Outline = New Path
                    Outline.Fill = Brushes.LightGray
                    Outline.Stroke = Brushes.LightGray
                    Outline.StrokeThickness = 1
                    Outline.IsHitTestVisible = False
                    sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                    For ItemIndex = 1 To mCnt
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(ItemIndex) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(ItemIndex)), CultureInfo.InvariantCulture)
                    Next ItemIndex
                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    'draw the open pipe arch bottom
                    If CuShape(CulvNo) = 7 Then
                        ' Shape 7 gets a Goldenrod strip across the opening width, between InvD
                        ' and wsFall below it, over the box wall.
                        Outline = New Path
                        Outline.Stroke = Brushes.Goldenrod
                        Outline.Fill = Brushes.Goldenrod
                        Outline.StrokeThickness = 1
                        Outline.IsHitTestVisible = False
                        ChartX1 = XCanvas(m2X(0) + BarrelOffset)
                        ChartX2 = XCanvas(m2X(1) + BarrelOffset)
                        ChartY1 = YCanvas(InvD(CulvNo))
                        ChartY2 = YCanvas(InvD(CulvNo) - wsFall)
                        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasCu.Children.Add(Outline)
                    End If

                    If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
                        'draw the hgl on the inside of the barrel
                        Outline = New Path
                        Outline.Stroke = HGLBrush
                        Outline.StrokeThickness = 1
                        Outline.Fill = HGLBrush
                        Outline.Opacity = Opacity
                        Outline.IsHitTestVisible = False
                        ' Box water is a rectangle across the opening from HglDown down to InvD.
                        ChartX1 = (PSpan(CulvNo) * PipeWallThickness) * BarrelNum2 + wsFall
                        ChartY1 = HglDown(CulvNo)
                        sData = " M " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                        ChartX2 = ChartX1 + PSpan(CulvNo)
                        ChartY2 = ChartY1
                        sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                        ChartY2 = InvD(CulvNo)
                        sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                        ChartX2 = ChartX1
                        sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasCu.Children.Add(Outline)
                    End If

                Case 2, 3, 4
                    'draw each parallel barrel * number of each barrel selected on screen
                    mCnt = 40
                    ReDim m2X(mCnt)
                    ReDim m2Y(mCnt)
                    Dim rCorr As Single
                    ' Only shape 2 gets a corner allowance rCorr of 0.15 × crestGap, which raises
                    ' the upper half-ellipse; a shallow lower half-ellipse fills the space below
                    ' it. Shapes 3 and 4 use 0. With PRise 5 and no embedment, rCorr is 0.75.
                    If CuShape(CulvNo) = 2 Then
                        rCorr = CSng(0.15 * crestGap)  'sewer box corner radius
                    Else
                        rCorr = 0  'sewer arch
                    End If
                    BarrelNum += 1  'add to increment barrel system for multiple bar./arch
                    ' Here m2 is the barrel centre, as for round barrels.
                    m2 = (PSpan(CulvNo) * PipeWallThickness) * BarrelNum

                    depZIn = InvD(CulvNo) - wsFall
                    depZIn += rCorr
                    ' The outer upper half-ellipse has horizontal radius PSpan/2 + wsFall and
                    ' vertical radius PRise − rCorr + 2 wsFall, rising from depZIn = InvD − wsFall
                    ' + rCorr to InvD + PRise + wsFall. Sampling from 0 to π goes right to left
                    ' over the top, and the final L back to point 0 closes it with a flat base.
                    OffsetHGL = PRise(CulvNo) - rCorr + (2 * wsFall)
                    OffsetHGLx = CSng(((PSpan(CulvNo) * 0.5) + wsFall))
                    ItemIndex = -1
                    For degX = 0 To (Math.PI) Step Math.PI / mCnt
                        ItemIndex += 1
                        If ItemIndex <= mCnt Then
                            'arch top half outside
                            m2X(ItemIndex) = CSng((OffsetHGLx * Math.Cos(degX)) + m2)
                            m2Y(ItemIndex) = CSng((OffsetHGL * Math.Sin(degX)) + depZIn)
                        End If
                    Next degX
                    Outline = New Path
                    Outline.Fill = CulvWallColor
                    Outline.Stroke = CulvWallColor
                    Outline.StrokeThickness = 1
                    If InlEdge(CulvNo) = 1 Then
                        Outline.StrokeDashArray = LineDashArray
                        Outline.Stroke = PavementColor
                        Outline.StrokeThickness = 0.75
                    End If
                    Outline.IsHitTestVisible = False
                    sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                    For ItemIndex = 1 To mCnt
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(ItemIndex) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(ItemIndex)), CultureInfo.InvariantCulture)
                    Next ItemIndex
                    sData = sData & " L " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    'draw inside of boxes or arches
                    depZIn = InvD(CulvNo)
                    depZIn += rCorr
                    ' Inner radii of PSpan/2 and PRise − rCorr, starting from InvD + rCorr, put
                    ' the top of the opening at InvD + PRise.
                    OffsetHGL = PRise(CulvNo) - rCorr
                    OffsetHGLx = CSng(((PSpan(CulvNo) * 0.5)))
                    ItemIndex = -1
                    For degX = 0 To (Math.PI) Step Math.PI / mCnt
                        ItemIndex += 1
                        If ItemIndex <= mCnt Then
                            'arch top half inside
                            m2X(ItemIndex) = CSng((OffsetHGLx * Math.Cos(degX)) + m2)
                            m2Y(ItemIndex) = CSng((OffsetHGL * Math.Sin(degX)) + depZIn)
                        End If
                    Next degX
                    Outline = New Path
                    Outline.Fill = Brushes.LightGray
                    Outline.Stroke = Brushes.LightGray
                    Outline.StrokeThickness = 1
                    Outline.IsHitTestVisible = False
                    sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                    For ItemIndex = 1 To mCnt
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(ItemIndex) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(ItemIndex)), CultureInfo.InvariantCulture)
                    Next ItemIndex
                    sData = sData & " L " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    'draw top strip
                    If CuShape(CulvNo) = 4 Then
                        ' For shape 4, a Goldenrod band one PSpan wide runs left from the inner
                        ' shape's right base point m2X(0), between the inner base level and wsFall
                        ' below it.
                        Outline = New Path
                        Outline.Stroke = Brushes.Goldenrod
                        Outline.Fill = Brushes.Goldenrod
                        Outline.StrokeThickness = 2
                        Outline.IsHitTestVisible = False
                        sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(0) - PSpan(CulvNo) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(0) - PSpan(CulvNo) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0) - wsFall), CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0) - wsFall), CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasCu.Children.Add(Outline)
                    End If

                    '** mCnt = 20 is used because the sewer box bottom looked bad
                    '  with too many steps.
                    If CuShape(CulvNo) = 2 Then
                        ' The sewer-box bottom steps by π/(mCnt − 1) from π to 2π, so about 20
                        ' points fill indices 0 to 19. This lower half-ellipse has vertical radius
                        ' rCorr and spans the outer width, reaching down to InvD − wsFall.
                        mCnt = 20
                        ReDim m2X(mCnt)
                        ReDim m2Y(mCnt)
                        ' m2 is derived again from BarrelNum, which has not changed since the
                        ' upper halves, so the bottom lines up with them.
                        m2 = (PSpan(CulvNo) * PipeWallThickness) * BarrelNum

                        depZIn = InvD(CulvNo) - wsFall
                        depZIn += rCorr
                        OffsetHGL = rCorr
                        OffsetHGLx = CSng(((PSpan(CulvNo) * 0.5) + wsFall))
                        ItemIndex = -1
                        For degX = Math.PI To 2 * Math.PI Step Math.PI / (mCnt - 1)
                            ItemIndex += 1
                            If ItemIndex <= mCnt Then
                                'arch bottom half outside
                                m2X(ItemIndex) = CSng((OffsetHGLx * Math.Cos(degX)) + m2)
                                m2Y(ItemIndex) = CSng((OffsetHGL * Math.Sin(degX)) + depZIn)
                            End If
                        Next degX
                        Outline = New Path
                        Outline.Fill = CulvWallColor
                        Outline.Stroke = CulvWallColor
                        Outline.StrokeThickness = 1
                        If InlEdge(CulvNo) = 1 Then
                            Outline.StrokeDashArray = LineDashArray
                            Outline.Stroke = PavementColor
                            Outline.StrokeThickness = 0.75
                        End If
                        Outline.IsHitTestVisible = False
                        sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                        ' The upper bound is evaluated once from ItemIndex when the loop starts,
                        ' which is the last index filled above. Exactly the computed points are
                        ' therefore joined, even when floating-point stepping produced one more or
                        ' one fewer.
                        For ItemIndex = 1 To ItemIndex
                            sData = sData & " L " & Convert.ToString(XCanvas(m2X(ItemIndex) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(ItemIndex)), CultureInfo.InvariantCulture)
                        Next ItemIndex
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasCu.Children.Add(Outline)

                        'draw inside of boxes or arches
                        mCnt = 20
                        ReDim m2X(mCnt)
                        ReDim m2Y(mCnt)
                        depZIn = InvD(CulvNo)
                        depZIn += rCorr
                        ' Inner bottom: horizontal radius PSpan/2 and vertical radius rCorr below
                        ' InvD + rCorr, so it reaches down to InvD.
                        OffsetHGL = rCorr
                        OffsetHGLx = CSng(((PSpan(CulvNo) * 0.5)))
                        ItemIndex = -1
                        For degX = Math.PI To 2 * Math.PI Step Math.PI / (mCnt - 1)
                            ItemIndex += 1
                            If ItemIndex <= mCnt Then
                                'arch bottom half inside
                                m2X(ItemIndex) = CSng((OffsetHGLx * Math.Cos(degX)) + m2)
                                m2Y(ItemIndex) = CSng((OffsetHGL * Math.Sin(degX)) + depZIn)
                            End If
                        Next degX
                        Outline = New Path
                        Outline.Fill = Brushes.LightGray
                        Outline.Stroke = Brushes.LightGray
                        Outline.StrokeThickness = 0
                        Outline.IsHitTestVisible = False
                        sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                        For ItemIndex = 1 To ItemIndex
                            sData = sData & " L " & Convert.ToString(XCanvas(m2X(ItemIndex) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(ItemIndex)), CultureInfo.InvariantCulture)
                        Next ItemIndex
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasCu.Children.Add(Outline)

                        If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
                            'for sewer box hgl
                            ItemIndex = ItemIndex - 1
                            Outline = New Path
                            Outline.Stroke = HGLBrush
                            Outline.Fill = HGLBrush
                            Outline.Opacity = Opacity
                            Outline.StrokeThickness = 1
                            Outline.IsHitTestVisible = False
                            sData = ""

                            sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                            For ItemIndex = 1 To ItemIndex
                                sData = sData & " L " & Convert.ToString(XCanvas(m2X(ItemIndex) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(ItemIndex)), CultureInfo.InvariantCulture)
                            Next ItemIndex
                            sData = sData & " L " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)

                            Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                            CanvasCu.Children.Add(Outline)
                        End If
                    End If  'sewer box

                    If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
                        'draw high water surface
                        depZIn = InvD(CulvNo) + rCorr
                        ' The water fill walks the inner upper half-ellipse from right to left and
                        ' keeps only points at or below HglDown. Because it starts and closes at
                        ' the right base point, the skipped crown leaves a straight top edge near
                        ' HglDown.
                        OffsetHGL = PRise(CulvNo) - rCorr
                        OffsetHGLx = CSng(((PSpan(CulvNo) * 0.5)))

                        Outline = New Path
                        Outline.Stroke = HGLBrush
                        Outline.StrokeThickness = 1
                        Outline.Fill = HGLBrush
                        Outline.Opacity = Opacity
                        Outline.IsHitTestVisible = False

                        'draw the hgl on the inside of the barrel
                        ChartX1 = OffsetHGLx + m2
                        ChartY1 = depZIn
                        sData = " M " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                        For degX = 0 To Math.PI Step 0.02
                            ChartX2 = CSng((OffsetHGLx * Math.Cos(degX)) + m2)
                            ChartY2 = CSng((OffsetHGL * Math.Sin(degX)) + depZIn)
                            If ChartY2 <= HglDown(CulvNo) Then
                                sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                            End If
                        Next degX

                        sData = sData & " L " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)

                        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasCu.Children.Add(Outline)
                    End If

                Case 5
                    'draw horizontal elliptical barrels
                    mCnt = 40
                    ReDim m2X(mCnt)
                    ReDim m2Y(mCnt)
                    BarrelNum += 1  'add to increment barrel system for multiple bar./arch
                    ' Case 5 centres on m2, like the round barrels.
                    m2 = (PSpan(CulvNo) * PipeWallThickness) * BarrelNum

                    depZIn = InvD(CulvNo) - wsFall
                    ' The outer vertical radius is PRise × PipeWallThickness / 2 and the
                    ' horizontal radius PSpan/2 + wsFall. With wsFall from the Case Else rule, the
                    ' centre depZIn + OffsetHGL works out to InvD + PRise/2, shared with the inner
                    ' ellipse of radii PSpan/2 and PRise/2.
                    OffsetHGL = CSng((PRise(CulvNo) * PipeWallThickness) * 0.5)
                    OffsetHGLx = CSng(((PSpan(CulvNo) * 0.5) + wsFall))

                    ItemIndex = -1
                    For degX = 0 To 2 * Math.PI Step (2 * Math.PI) / mCnt
                        ItemIndex += 1
                        If ItemIndex <= mCnt Then
                            'ellipse outside
                            m2X(ItemIndex) = CSng((OffsetHGLx * Math.Cos(degX)) + m2)
                            m2Y(ItemIndex) = CSng((OffsetHGL * Math.Sin(degX)) + depZIn + OffsetHGL)
                        End If
                    Next degX
                    Outline = New Path
                    Outline.Fill = CulvWallColor
                    Outline.Stroke = CulvWallColor
                    Outline.StrokeThickness = 0
                    If InlEdge(CulvNo) = 1 Then
                        Outline.StrokeDashArray = LineDashArray
                        Outline.Stroke = PavementColor
                        Outline.StrokeThickness = 0.75
                    End If
                    Outline.IsHitTestVisible = False

                    sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                    For ItemIndex = 1 To mCnt
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(ItemIndex) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(ItemIndex)), CultureInfo.InvariantCulture)
                    Next ItemIndex
                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    'draw inside of culverts
                    depZIn = InvD(CulvNo)
                    OffsetHGL = CSng((PRise(CulvNo) * 0.5))
                    OffsetHGLx = CSng(((PSpan(CulvNo) * 0.5)))

                    ItemIndex = -1
                    For degX = 0 To 2 * Math.PI Step (2 * Math.PI) / mCnt
                        ItemIndex += 1
                        If ItemIndex <= mCnt Then
                            'ellipse inside
                            m2X(ItemIndex) = CSng((OffsetHGLx * Math.Cos(degX)) + m2)
                            m2Y(ItemIndex) = CSng((OffsetHGL * Math.Sin(degX)) + depZIn + OffsetHGL)
                        End If
                    Next degX
                    Outline = New Path
                    Outline.Fill = Brushes.LightGray
                    Outline.Stroke = Brushes.LightGray
                    Outline.StrokeThickness = 0
                    Outline.IsHitTestVisible = False

                    sData = " M " & Convert.ToString(XCanvas(m2X(0) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(0)), CultureInfo.InvariantCulture)
                    For ItemIndex = 1 To mCnt
                        sData = sData & " L " & Convert.ToString(XCanvas(m2X(ItemIndex) + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(m2Y(ItemIndex)), CultureInfo.InvariantCulture)
                    Next ItemIndex
                    Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(Outline)

                    'draw the hgl on the inside of the barrel
                    If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
                        depZIn = InvD(CulvNo)
                        OffsetHGL = CSng((PRise(CulvNo) * 0.5))
                        OffsetHGLx = CSng(((PSpan(CulvNo) * 0.5)))
                        Outline = New Path
                        Outline.Stroke = HGLBrush
                        Outline.StrokeThickness = 1
                        Outline.Fill = HGLBrush
                        Outline.Opacity = Opacity
                        Outline.IsHitTestVisible = False

                        ' The search walks the left half from the top (π/2) down to the bottom
                        ' (3π/2) and stops at the first angle whose point lies at or below
                        ' HglDown; that point starts the fill. degXW2 = 3π − degXW mirrors it
                        ' about the bottom onto the right side, so with HglDown at mid-height
                        ' degXW is about π and degXW2 about 2π.
                        For degX = (Math.PI / 2) To ((3 * Math.PI) / 2) Step 0.02
                            If (OffsetHGL * Math.Sin(degX)) + depZIn + OffsetHGL <= HglDown(CulvNo) Then
                                degXW = degX
                                ChartX1 = CSng((OffsetHGLx * Math.Cos(degX)) + m2)
                                ChartY1 = CSng((OffsetHGL * Math.Sin(degX)) + depZIn + OffsetHGL)
                                If degX > Math.PI Then
                                    degXW2 = ((3 * Math.PI) - degXW)
                                Else
                                    degXW2 = ((3 * Math.PI) - degXW)
                                End If
                                Exit For
                            End If
                        Next degX

                        sData = " M " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                        ' The fill follows the inner ellipse from just past the start, through the
                        ' bottom, to the mirrored angle; the closing L back to the start draws the
                        ' water surface.
                        For newDegX = (degXW + 0.02) To degXW2 Step 0.02
                            ChartX2 = CSng((OffsetHGLx * Math.Cos(newDegX)) + m2)
                            ChartY2 = CSng((OffsetHGL * Math.Sin(newDegX)) + depZIn + OffsetHGL)
                            sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                        Next newDegX
                        sData = sData & " L " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                        Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                        CanvasCu.Children.Add(Outline)
                    End If

            End Select
        Next  'y loop for parallel barrels

        'draw high water elevations on culvert at the crest
        If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
            ' The crest water line widens with depth above the barrel top level InvU + PRise ×
            ' PipeWallThickness. Its length interpolates from the total barrel width SlopeWT to
            ' CrestLength by the ratio yCrestHG / yCrestHW and is capped at CrestLength. With a
            ' crest of 40, SlopeWT 10, yCrestHW 6 and yCrestHG 3, it is 30 × 0.5 + 10 = 25, drawn
            ' at HglJunction and centred on CenterX.
            Dim SlopeCrest As Single = CrestLength(CulvNo)
            Dim yCrestHW As Single = TopElev(CulvNo) - (InvU(CulvNo) + (PRise(CulvNo) * PipeWallThickness))
            Dim yCrestHG As Single = HglJunction(CulvNo) - (InvU(CulvNo) + (PRise(CulvNo) * PipeWallThickness))
            ' Junction levels below the barrel top clamp to 0, which gives a line exactly as wide
            ' as the barrels.
            If yCrestHG < 0 Then yCrestHG = 0
            Outline = New Path
            Outline.Stroke = HGLBrush
            Outline.StrokeThickness = 0
            Outline.Opacity = Opacity
            Outline.IsHitTestVisible = False
            'create a line to imply that the water is below the crest
            If yCrestHG < yCrestHW Then
                ' Below the crest the line is dashed and 2 thick; otherwise the stroke thickness
                ' stays at the 0 set above.
                Outline.StrokeDashArray = LineDashArray
                Outline.StrokeThickness = 2
            End If
            Dim SlopeWT As Single = BarrelCount(CulvNo) * (PSpan(CulvNo) * PipeWallThickness)
            ChartY1 = HglJunction(CulvNo)
            Dim SlopeCrestHG As Single = ((SlopeCrest - SlopeWT) * yCrestHG / yCrestHW) + SlopeWT
            If SlopeCrestHG > CrestLength(CulvNo) Then SlopeCrestHG = CrestLength(CulvNo)
            ChartX1 = CSng(0 - SlopeCrestHG * 0.5)
            sData = " M " & Convert.ToString(XCanvas(ChartX1 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
            ChartX2 = CSng(0 + SlopeCrestHG * 0.5)
            ChartY2 = ChartY1
            sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + BarrelOffset), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
            Outline.Data = System.Windows.Media.Geometry.Parse(sData)
            CanvasCu.Children.Add(Outline)

        End If

        'end culvert parallel barrel draws

        'start channel draws
        If CheckChCulv.IsChecked And StartHG(CulvNo).StartsWith("Channel") Then
            ' This part runs only when the box is checked and the start is a channel; ZCoord is
            ' taken from StartHG as in the bounds step.
            ZCoord = CInt(Val(Right$(StartHG(CulvNo), 2)))

            'Change start in location to center of top width of channels
            Dim ChannelSc As Single
            ' ChannelSc is the X shift that centres the channel on CenterX. A rectangular channel
            ' (0) shifts by half of ChBWidth, type 1 by half of ChBWidth plus twice station 2's X,
            ' and type 2 by station 2's X. With CenterX 25 and ChBWidth 10, a rectangle is shifted
            ' by 20.
            Select Case ChType(ZCoord)
                Case 0  'rect
                    ChannelSc = CSng(CenterX - (0.5 * ChBWidth(ZCoord)))
                Case 1  'trap
                    ChannelSc = CSng(CenterX - (0.5 * (ChBWidth(ZCoord) + (StationElevation(2, 0, ZCoord) * 2))))
                Case 2  'sine
                    ChannelSc = CSng(CenterX - (0.5 * (StationElevation(2, 0, ZCoord) * 2)))
                Case 3  'cust
                    ' For custom channels, ChMinx and ChMaxx again end as the largest and smallest
                    ' used station X. The shift centres their range on CenterX and then subtracts
                    ' station 1's X: stations from 5 to 65 with CenterX 25 give 25 − 30 − 5 = −10,
                    ' placing them from −5 to 55.
                    Dim ChMinx As Single = 0
                    Dim ChMaxx As Single = 1000000
                    MxPts = MaxUserPts
                    For ItemIndex = 1 To MxPts
                        ChartX2 = StationElevation(ItemIndex, 0, ZCoord)
                        ChartY2 = StationElevation(ItemIndex, 1, ZCoord)
                        If ChartX2 > 0 Or ChartY2 > 0 Then
                            If ChartX2 > ChMinx Then
                                ChMinx = ChartX2
                            End If
                            If ChartX2 < ChMaxx Then
                                ChMaxx = ChartX2
                            End If
                        End If
                    Next
                    ChannelSc = CSng(CenterX - ((ChMinx - ChMaxx) * 0.5))
                    ChannelSc = ChannelSc - StationElevation(1, 0, ZCoord)
            End Select

            Outline = New Path
            Outline.Stroke = HGLBrush
            Outline.StrokeThickness = 1
            Outline.Fill = HGLBrush
            Outline.Opacity = Opacity
            Outline.IsHitTestVisible = False
            sData = ""

            Dim AccessHGLx As Single = 0
            Dim AccessHGLy As Single = 0
            ' The channel water fill uses the same falling and rising crossing scan as the sloped
            ' roadway, with ChannelHgl as the level and ChannelSc as the X shift. LastHGLAccess
            ' opens a shape at a falling crossing and ThisHGLAccess closes it at a rising one,
            ' drawing back to AveX at the crossing level.
            Dim hlX As Single = ChannelHgl(CulvNo)     'hwelev of channel culvert
            Dim LastHGLAccess As Boolean = False
            Dim ThisHGLAccess As Boolean = False

            MxPts = MaxUserPts
            For ItemIndex = 1 To MxPts
                If StationElevation(ItemIndex, 0, ZCoord) > 0 Or StationElevation(ItemIndex, 1, ZCoord) > 0 Then
                    If hlX > StationElevation(ItemIndex, 1, ZCoord) And ItemIndex > 1 Then
                        If hlX <= StationElevation(ItemIndex - 1, 1, ZCoord) Then
                            'find the actual X value to print where HwElev <= the
                            'station prior of this X station position and
                            'HwElev > the current station elevation.
                            ChSlope = StationElevation(ItemIndex, 0, ZCoord) - StationElevation(ItemIndex - 1, 0, ZCoord)
                            ' Falling interpolation, as for the road: stations (0, 10) and (4, 6)
                            ' with a level of 8 give 4 × 2 / 4 = 2, so the crossing is at X 4 − 2
                            ' = 2.
                            ChSlope = ChSlope * (hlX - StationElevation(ItemIndex, 1, ZCoord))
                            ChSlope = ChSlope / Math.Abs(StationElevation(ItemIndex, 1, ZCoord) - StationElevation(ItemIndex - 1, 1, ZCoord))
                            AccessHGLy = hlX
                            AccessHGLx = StationElevation(ItemIndex, 0, ZCoord) - ChSlope
                            LastHGLAccess = True
                        Else
                            AccessHGLy = StationElevation(ItemIndex, 1, ZCoord)
                            AccessHGLx = StationElevation(ItemIndex, 0, ZCoord)
                            If AccessHGLy = hlX Then LastHGLAccess = True
                        End If
                    Else
                        If hlX <= StationElevation(ItemIndex, 1, ZCoord) And ItemIndex > 1 And hlX > StationElevation(ItemIndex - 1, 1, ZCoord) Then
                            'find Hwelev before exceeding the station elevation
                            If hlX < StationElevation(ItemIndex, 1, ZCoord) Then
                                'the hwelev is between the two stations.
                                'create a new station X,Y position for the HGL access
                                ChSlope = StationElevation(ItemIndex, 0, ZCoord) - StationElevation(ItemIndex - 1, 0, ZCoord)
                                ' Rising interpolation: stations (8, 6) and (12, 10) with a level
                                ' of 8 give 4 × 2 / 4 = 2, so the shape closes at X 10.
                                ChSlope = ChSlope * (hlX - StationElevation(ItemIndex - 1, 1, ZCoord))
                                ChSlope = ChSlope / (StationElevation(ItemIndex, 1, ZCoord) - StationElevation(ItemIndex - 1, 1, ZCoord))
                                AccessHGLy = hlX
                                AccessHGLx = StationElevation(ItemIndex - 1, 0, ZCoord) + ChSlope
                                ThisHGLAccess = True
                            Else
                                AccessHGLy = StationElevation(ItemIndex, 1, ZCoord)
                                AccessHGLx = StationElevation(ItemIndex, 0, ZCoord)
                                ThisHGLAccess = True
                            End If
                        ElseIf hlX = StationElevation(ItemIndex, 1, ZCoord) Then
                            AccessHGLy = StationElevation(ItemIndex, 1, ZCoord)
                            AccessHGLx = StationElevation(ItemIndex, 0, ZCoord)
                            LastHGLAccess = True
                        End If
                    End If

                    If (AccessHGLx > 0 Or AccessHGLy > 0) Then
                        ' Opening restarts sData at the crossing and records its X in AveX so the
                        ' closing line can return to it.
                        If LastHGLAccess Then
                            ChartX1 = AccessHGLx
                            ChartY1 = AccessHGLy
                            sData = " M " & Convert.ToString(XCanvas(ChartX1 + ChannelSc), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                            AveX = AccessHGLx
                            AccessHGLy = StationElevation(ItemIndex, 1, ZCoord)
                            AccessHGLx = StationElevation(ItemIndex, 0, ZCoord)
                            LastHGLAccess = False
                        End If
                        ChartX2 = AccessHGLx
                        ChartY2 = AccessHGLy
                        sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + ChannelSc), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                        If ThisHGLAccess Then
                            X3 = AccessHGLx
                            ChartX2 = AveX
                            ChartY2 = AccessHGLy
                            sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + ChannelSc), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                            ThisHGLAccess = False
                            sData = sData & " L " & Convert.ToString(XCanvas(ChartX1 + ChannelSc), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                            Outline.Data = System.Windows.Media.Geometry.Parse(sData)
                            CanvasCu.Children.Add(Outline)
                            AccessHGLx = 0
                            AccessHGLy = 0
                        End If
                    End If

                    'X + ChannelSC  moves over profile by the shift of x axis
                End If
            Next ItemIndex

            ' The scan state is cleared before the channel outline is drawn; X3 and Y3 end up
            ' holding the last drawn station.
            sData = ""
            AveX = 0
            X3 = 0
            AccessHGLx = 0
            AccessHGLy = 0
            ZCoord = CInt(Val(Right$(StartHG(CulvNo), 2)))
            Dim ChannelLine As New Path
            Y3 = 0
            ChannelLine = New Path
            ChannelLine.Stroke = Brushes.SaddleBrown
            ChannelLine.StrokeThickness = 2
            ChannelLine.IsHitTestVisible = False

            ' The SaddleBrown profile starts at station 1 and draws a line to each used station in
            ' order, including station 1 again, shifted by ChannelSc.
            ChartX1 = StationElevation(1, 0, ZCoord) + ChannelSc
            ChartY1 = StationElevation(1, 1, ZCoord)
            sData = " M " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
            MxPts = MaxUserPts
            For ItemIndex = 1 To MxPts
                ChartX2 = StationElevation(ItemIndex, 0, ZCoord)
                ChartY2 = StationElevation(ItemIndex, 1, ZCoord)
                If ChartX2 > 0 Or ChartY2 > 0 Then
                    sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + ChannelSc), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                    X3 = ChartX2
                    Y3 = ChartY2
                End If
            Next ItemIndex
            ChannelLine.Data = System.Windows.Media.Geometry.Parse(sData)
            CanvasCu.Children.Add(ChannelLine)

        End If   'end if checkchculv is checked
        'end channel draws
    End Sub

End Class
