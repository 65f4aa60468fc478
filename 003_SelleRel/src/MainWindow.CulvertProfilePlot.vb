' Draws a longitudinal profile of the culvert selected by CulvNo onto CanvasCu as WPF Path and
' Label children, using per-culvert arrays such as inverts, road top, conduit size and the
' hydraulic and energy grade results. PlotCulvProf first works out the vertical and horizontal
' axis ranges from those arrays and stores them in form-level fields (BottomY, TopY, ScaleX,
' ScaleY, XTicks, YTicks, xMin, xMax, yMin, yMax) before any shape is drawn. Shapes are then added
' back to front: grid and labels, water over the approach and road, embankment and pavement,
' ground and invert band, headwall, barrel, and last the water profile with optional HGL, EGL and
' critical-depth lines. Each shape is assembled as a path-markup string in the shared sData field
' and turned into geometry with Geometry.Parse.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow

    ''' <summary>
    ''' Redraws the whole profile on every call: it clears CanvasCu, recomputes the axes and
    ''' rebuilds every shape from the arrays indexed by CulvNo. The x axis leaves two ScaleX of
    ''' approach to the left of the culvert. Besides drawing, it writes the axis fields,
    ''' CanvasRatio, DepthOfEmbed and ZCoord, and it may shorten TopWidth(CulvNo).
    ''' </summary>
    Private Sub PlotCulvProf()
        ' chr is reused for each grid path, and each reuse assigns a new Path, so shapes already
        ' added to the canvas keep their own geometry.
        Dim chr As Shapes.Path, chrKnot As Shapes.Path, chrWsel As Shapes.Path
        Dim chrCulvWall As Shapes.Path
        Dim chrEmbank As Shapes.Path
        Dim chrPave As Shapes.Path
        Dim Pen As Object
        Dim CulvPen As Shapes.Path
        ' chrText is rebuilt the same way for every label, so each label is a separate child.
        Dim chrText As Controls.Label
        Dim wLabel As Size
        ' ticklen is used as the font size of the axis labels and titles, not as a tick length.
        Dim ticklen As Double = 12
        Dim IDx As Integer
        Dim yTick As Integer
        Dim x, y, y2, x1, y1, x3, y3, y4 As Single
        ' Ph is the conduit height used for every crown elevation (invert plus Ph); Pw and Pv are
        ' horizontal runs beyond the upstream and downstream faces, used where InlEdge is 2.
        Dim p, PD, PU, Ph, Pv, Pw As Single
        Dim Hderiv As Single
        Dim ExcavWidth As Single
        Dim dWalL, dWalU As Single
        Dim WallSlopeL, WallSlopeU As Single
        Dim slpH, slpV As Single
        Dim EffTW As Single
        Dim intup As Single
        Dim Rtmp As Single
        Dim CopingEndX As Single

        'These lines should always come first in the ProfCanvas
        StatusBar.Visibility = Visibility.Visible
        ' Clearing first means an early exit at the yMin check below still leaves the old plot
        ' removed.
        CanvasCu.Children.Clear()
        ' CanvasRatio is refreshed only once the canvas has been laid out; before layout
        ' ActualHeight and ActualWidth are 0, and the old ratio is kept instead of dividing 0 by
        ' 0.
        If CanvasCu.ActualHeight > 0.0 And CanvasCu.ActualWidth > 0.0 Then
            CanvasRatio = CanvasCu.ActualHeight / CanvasCu.ActualWidth
        End If

        ' Pins Width and Height to the laid-out size, because later code offsets labels by
        ' fractions of CanvasCu.Width and CanvasCu.Height, which are NaN on a canvas with no
        ' explicit size.
        CanvasCu.Width = CanvasCu.ActualWidth
        CanvasCu.Height = CanvasCu.ActualHeight

        ' Conduit height: shape code 6 uses the span instead of the rise, and a zero rise falls
        ' back to MinPipeSlope / InchesPerFt so the height is not zero. Example: PRise 4 with any
        ' other shape gives Ph 4; PSpan 6 with shape 6 gives Ph 6.
        If PRise(CulvNo) = 0.0 Then Ph = MinPipeSlope / InchesPerFt Else If CuShape(CulvNo) = 6 Then Ph = PSpan(CulvNo) Else Ph = PRise(CulvNo) 'conduit height

        ' yMax and yMin start at opposite extremes so the first value compared always replaces
        ' them.
        yMax = -10000
        yMin = 10000
        If TopElev(CulvNo) > yMax Then yMax = TopElev(CulvNo)
        If InvD(CulvNo) + Ph > yMax Then yMax = InvD(CulvNo) + Ph
        If InvU(CulvNo) + Ph > yMax Then yMax = InvU(CulvNo) + Ph
        If HglDown(CulvNo) > yMax Then yMax = HglDown(CulvNo)
        If HglJunction(CulvNo) > yMax Then yMax = HglJunction(CulvNo)

        ' Every point of this culvert's energy table can raise yMax; with NPoints 0 the loop body
        ' never runs.
        For ItemIndex = 1 To NPoints(CulvNo)
            If HglEnergyTable(CulvNo, ItemIndex) > yMax Then yMax = HglEnergyTable(CulvNo, ItemIndex) 'EG is < TW, only include TW
        Next ItemIndex


        ' Rounds the top up to a whole unit with one to spare. Fix truncates and CInt rounds to
        ' nearest, so 104.6 gives 105 in metric and 106 otherwise.
        If GoMetric Then yMax = Fix(yMax) + 1 Else yMax = CInt(yMax) + 1
        'Find minimum y value to be plotted
        If InvD(CulvNo) < yMin Then yMin = InvD(CulvNo)
        If InvU(CulvNo) < yMin Then yMin = InvU(CulvNo)
        ' yMin is truncated toward zero so the bottom starts on a whole unit.
        yMin = Fix(yMin)
        ' For channel starts, ZCoord is parsed from the last two characters of StartHG (Val skips
        ' a leading blank, so "Channel 3" gives 3), and the channel invert lowers yMin only when
        ' it is positive.
        If StartHG(CulvNo).StartsWith("Channel") Then
            ZCoord = Val(Microsoft.VisualBasic.Strings.Right(StartHG(CulvNo), 2))
            If ChInvEl(ZCoord) < yMin And ChInvEl(ZCoord) > 0 Then yMin = ChInvEl(ZCoord)
        End If
        'Minimum value for yMin is zero
        If yMin <= 0 Then
            ' A bottom at or below zero is treated as nothing to show: NothingToPlot is called
            ' with "Culvert" and no axes or shapes are drawn.
            NothingToPlot("Culvert")
            Exit Sub
        End If
        xMin = 0
        xMax = CulvLength(CulvNo)
        'add a minimum line length to this graph so that the graph dimensions make more sense
        'for culverts with very short lengths
        If xMax < MinLineLength Then xMax = MinLineLength
        ' GetScx runs once xMax holds the length, raised to at least MinLineLength, and before
        ' ScaleX is read on the next line.
        GetScx()
        ' Pads the length to whole ScaleX steps plus two more for the approach. Example: length 60
        ' and ScaleX 10 give (6 + 2) * 10 = 80; XTicks = 8 + 2 = 10, and since 10 * 10 >= 80, xMax
        ' grows to 90. xMin and xMax are recomputed from XTicks further down.
        xMax = (Fix(xMax / ScaleX) + 2) * ScaleX
        XTicks = CInt(Int(xMax / ScaleX) + 2)
        If XTicks * ScaleX >= xMax Then xMax = xMax + ScaleX
        ' Lowers yMin to where the invert would sit if continued downstream at slope SLInv for two
        ' ScaleX. Example: InvD 100, SLInv 0.02 and ScaleX 10 give 99.6. A negative SLInv raises
        ' this value, and yMin is then left alone.
        If InvD(CulvNo) - SLInv(CulvNo) * 2.0 * ScaleX < yMin Then yMin = InvD(CulvNo) - SLInv(CulvNo) * 2.0 * ScaleX
        YTicks = 6
        ' The bottom grid line starts one unit below the truncated yMin, the same in both unit
        ' systems.
        If GoMetric Then BottomY = CInt(Fix(yMin) - 1) Else BottomY = CInt(Fix(yMin) - 1)
        ' Adds 25% headroom above yMax. Example: yMax 112 and yMin 99 give BottomY 98 and TopY 112
        ' + 13 * 0.25 = 115.25, so ScaleY = Fix(17.25 / 6) = 2.
        TopY = CSng(yMax + (yMax - yMin) * 0.25)
        ScaleY = Fix((TopY - BottomY) / YTicks)
        p = ScaleY
        ' Snaps the raw step down to the largest nonzero multiple of 25, 20, 10, 5, 2 or 1, with
        ' 0.5 as the last resort. Example: 37 gives 25, 13 gives 10, 2 gives 2, and 0 (a range
        ' under six units) gives 0.5.
        p = Fix(ScaleY / 25) * 25
        If p = 0 Then
            p = Fix(ScaleY / 20) * 20
            If p = 0 Then
                p = Fix(ScaleY / 10) * 10
                If p = 0 Then
                    p = Fix(ScaleY / 5) * 5
                    If p = 0 Then
                        p = Fix(ScaleY / 2) * 2
                        If p = 0 Then
                            p = Fix(ScaleY)
                            If p = 0 Then p = 0.5
                        End If
                    End If
                End If
            End If
        End If
        ' CInt rounds to nearest, then one tick is added if the grid ends short of TopY or removed
        ' if one fewer still reaches it. Example: 13.5 / 2 = 6.75 becomes 7; 99 + 14 reaches 112.5
        ' and 99 + 12 does not, so YTicks stays 7.
        YTicks = CInt((TopY - BottomY) / p)
        If BottomY + p * YTicks < TopY Then YTicks += 1 Else If BottomY + p * (YTicks - 1) >= TopY Then YTicks -= 1
        ' From here on ScaleY holds the snapped step, not the raw one.
        ScaleY = p
        'Modify BottomY and TopY to integral multiple of ScaleY
        If BottomY + 2 * ScaleY <= yMin Then
            ' If two steps above BottomY are still at or below yMin, the lowest row would be
            ' empty, so the bottom moves up one step and a tick is dropped. For a step below 1, 1
            ' / ScaleY * ScaleY equals 1, so BottomY moves one whole unit, and CInt keeps it
            ' whole.
            If ScaleY < 1 Then BottomY = CInt(BottomY + 1 / ScaleY * ScaleY) Else BottomY = CInt(BottomY + ScaleY)
            YTicks -= 1
        Else
            ' Otherwise, if the bottom line is not below yMin, the grid grows down one step and a
            ' tick is added, so the lowest plotted value sits above the bottom line. In the
            ' running example, 102 > 99 and 98 < 99, so neither branch changes anything.
            If BottomY >= yMin Then
                If ScaleY < 1 Then BottomY = CInt(BottomY - 1 / ScaleY * ScaleY) Else BottomY = CInt(BottomY - ScaleY)
                YTicks += 1
            End If
        End If
        ' TopY is recomputed from the final tick count so the top line falls on the grid. Running
        ' example: CInt(17.25 / 2) = 9 ticks, and 98 + 2 * 9 = 116.
        TopY = BottomY + ScaleY * YTicks
        ' yMax and yMin now become widened plot bounds rather than data bounds: 15% of the grid
        ' height above BottomY's grid, and below BottomY by 0.22 * ScaleY * YTicks, which is what
        ' the yMin expression reduces to. Example: 98 + 1.15 * 18 = 118.7 and 98 - 0.11 * 36 =
        ' 94.04.
        yMax = BottomY + 1.15 * (ScaleY * YTicks)
        yMin = BottomY - 0.11 * (BottomY + 2 * (ScaleY * YTicks) - BottomY)
        ' The x bounds are widened by one eighth of the grid width on each side of the grid, which
        ' runs from 0 to ScaleX * XTicks. Example: ScaleX 10 and XTicks 10 give -12.5 to 112.5.
        xMin = 0 - 0.125 * (ScaleX * XTicks)
        xMax = 0 + 1.125 * (ScaleX * XTicks)
        ' BeginX is the x value of the first vertical grid line and of the left end of every
        ' horizontal line.
        BeginX = 0

        'Draw horizontal lines - light gray minor grid
        chr = New System.Windows.Shapes.Path
        sData = ""
        chr.Stroke = System.Windows.Media.Brushes.LightGray
        chr.StrokeThickness = 1.0
        chr.IsHitTestVisible = False
        ' y is the number of minor lines per major step: 2 * ScaleY, halved when above 10, and set
        ' to 5 when still 10 or more. Example: ScaleY 2 gives 4 lines at quarter steps; ScaleY 25
        ' gives 50, then 25, then 5; ScaleY 0.5 gives 1.
        y = CInt(2 * ScaleY)
        If y > 10 Then y /= 2
        If y >= 10 Then y = 5
        ChartX1 = XCanvas(BeginX)
        ChartX2 = XCanvas(BeginX + XTicks * ScaleX)
        For ItemIndex = 0 To YTicks - 1
            y2 = ItemIndex
            ' Each pass adds 1 / y to y2, so the last minor line of a step lands on the next major
            ' line. With y 4 and ItemIndex 0, the lines sit at 0.25, 0.5, 0.75 and 1 steps.
            For QIndex = 1 To CInt(y)
                y2 += 1 / y
                ChartY1 = YCanvas(BottomY + (y2) * ScaleY)
                ChartY2 = ChartY1
                ' Numbers are written with the invariant culture so the decimal separator is
                ' always a point, as path markup requires, whatever the user's locale.
                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Next
        Next ItemIndex
        chr.Data = Geometry.Parse(sData)
        ' Children with equal z-index are painted in the order they are added, so the grid sits
        ' beneath every shape added later.
        CanvasCu.Children.Add(chr)

        'Draw vertical grid lines dark
        chr = New System.Windows.Shapes.Path
        ' IDx is the x of the downstream face, 2 * ScaleX rounded to a whole number. It is
        ' subtracted from every x label so the face reads 0 and the approach reads negative;
        ' ScaleX 10 gives -20, -10, 0, 10 and so on. Because of the rounding, ScaleX 0.25 gives
        ' CInt(0.5) = 0, and the labels start at 0.00.
        IDx = CInt(BeginX + ScaleX * 2.0)
        CenterXx = IDx
        CenterYy = 0
        sData = ""
        chr.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        chr.StrokeThickness = 1.0
        chr.IsHitTestVisible = False
        ' XTicks + 1 vertical lines, from BeginX to the last grid x, each with its distance label.
        For ItemIndex = 0 To XTicks
            ChartX1 = XCanvas(BeginX + ItemIndex * ScaleX)
            ' Each vertical line starts 1% of the canvas height below the bottom grid line (canvas
            ' y grows downward), so it reads as a tick, and its label hangs from that point.
            ChartY1 = YCanvas(BottomY) + 0.01 * CanvasCu.Height
            ChartX2 = ChartX1
            ChartY2 = YCanvas(TopY)
            sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            'LABEL for grid - X Axis
            chrText = New Controls.Label
            chrText.IsHitTestVisible = False

            ' Label precision follows the step: two decimals below 0.5, one below 1, and none
            ' otherwise.
            Select Case ScaleX
                Case Is < 0.5
                    chrText.Content = Format(BeginX + ItemIndex * ScaleX - IDx, "0.00")
                Case Is < 1
                    chrText.Content = Format(BeginX + ItemIndex * ScaleX - IDx, "0.0")
                Case Else
                    chrText.Content = Format(BeginX + ItemIndex * ScaleX - IDx, "0")

            End Select
            chrText.Foreground = System.Windows.Media.Brushes.Black
            chrText.FontFamily = New System.Windows.Media.FontFamily("Arial")
            chrText.FontSize = ticklen
            ' Measuring against an unbounded size gives DesiredSize before layout, so the label
            ' can be centred on its line by subtracting half its width.
            chrText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            wLabel = chrText.DesiredSize
            Canvas.SetLeft(chrText, ChartX1 - 0.5 * wLabel.Width)
            Canvas.SetTop(chrText, ChartY1)
            CanvasCu.Children.Add(chrText)
        Next ItemIndex
        chr.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(chr)

        'Big unit label for X Axis
        chrText = New Controls.Label
        chrText.IsHitTestVisible = False
        chrText.Content = "Reach (" & UnitFeet & ")"
        chrText.Foreground = System.Windows.Media.Brushes.Black
        chrText.FontFamily = New System.Windows.Media.FontFamily("Arial")
        chrText.FontSize = ticklen
        chrText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        wLabel = chrText.DesiredSize
        ' The axis title is centred under the grid, 1.1 label heights below the bottom line, so it
        ' clears the tick labels.
        ChartX1 = XCanvas(BeginX + XTicks * ScaleX * 0.5)
        ChartY1 = YCanvas(BottomY)
        Canvas.SetLeft(chrText, ChartX1 - 0.5 * wLabel.Width)
        Canvas.SetTop(chrText, ChartY1 + 1.1 * wLabel.Height)
        CanvasCu.Children.Add(chrText)

        'LABEL for grid - Y Axis
        chr = New System.Windows.Shapes.Path
        sData = ""
        chr.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        chr.StrokeThickness = 1.0
        chr.IsHitTestVisible = False
        ' One horizontal line per tick from BottomY to TopY, each reaching 1% of the canvas width
        ' past both grid edges, with an elevation label on the left and a depth label on the
        ' right.
        For yTick = 0 To YTicks
            'Label
            ChartX1 = XCanvas(BeginX) - 0.01 * CanvasCu.Width
            ChartX2 = XCanvas(BeginX + XTicks * ScaleX) + 0.01 * CanvasCu.Width
            ChartY1 = YCanvas(BottomY + yTick * ScaleY)
            ChartY2 = ChartY1
            sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            'Number label for X and Y axis
            chrText = New Controls.Label
            ' The elevation is truncated, not rounded, to two decimals before formatting, so
            ' 98.456 is shown from 98.45.
            chrText.Content = Format(Fix((BottomY + yTick * ScaleY) * 100) / 100, UnitFormat)
            chrText.Foreground = System.Windows.Media.Brushes.Black
            chrText.FontFamily = New System.Windows.Media.FontFamily("Arial")
            chrText.FontSize = ticklen
            chrText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            wLabel = chrText.DesiredSize
            ' Shifted left by 1.2 label widths, so the label ends clear of the line, and centred
            ' vertically on it.
            Canvas.SetLeft(chrText, ChartX1 - 1.2 * wLabel.Width)
            Canvas.SetTop(chrText, ChartY1 - 0.5 * wLabel.Height)
            CanvasCu.Children.Add(chrText)

            'Depth label on right side
            chrText = New Controls.Label
            chrText.IsHitTestVisible = False
            ' The right-hand scale gives the same elevation measured above the upstream invert.
            ' Example: tick 104 with InvU 100.5 reads 3.5; ticks below the invert read negative.
            chrText.Content = Format(Fix((BottomY + yTick * ScaleY) * 100) / 100 - InvU(CulvNo), UnitFormat)
            chrText.Foreground = System.Windows.Media.Brushes.Black
            chrText.FontFamily = New System.Windows.Media.FontFamily("Arial")
            chrText.FontSize = ticklen
            chrText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            wLabel = chrText.DesiredSize
            Canvas.SetLeft(chrText, ChartX2 + 0.01 * CanvasCu.Width)
            Canvas.SetTop(chrText, ChartY1 - 0.5 * wLabel.Height)
            CanvasCu.Children.Add(chrText)
        Next yTick
        chr.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(chr)

        'Unit label for Y Axis - bigger
        chrText = New Controls.Label
        chrText.IsHitTestVisible = False
        chrText.Content = "Elev (" & UnitFeet & ")"
        chrText.Foreground = System.Windows.Media.Brushes.Black
        chrText.FontFamily = New System.Windows.Media.FontFamily("Arial")
        chrText.FontSize = ticklen
        chrText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        wLabel = chrText.DesiredSize
        ' Placed above the top grid line at the left edge, clear of the elevation numbers.
        ChartX1 = XCanvas(BeginX) - 0.01 * CanvasCu.Width
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(chrText, ChartX1 - 1.1 * wLabel.Width)
        Canvas.SetTop(chrText, ChartY1 - 1.5 * wLabel.Height)
        CanvasCu.Children.Add(chrText)

        'Unit label for Y Axis - bigger
        chrText = New Controls.Label
        chrText.IsHitTestVisible = False
        chrText.Content = "Hw Depth (" & UnitFeet & ")"
        chrText.Foreground = System.Windows.Media.Brushes.Black
        chrText.FontFamily = New System.Windows.Media.FontFamily("Arial")
        chrText.FontSize = ticklen
        chrText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        wLabel = chrText.DesiredSize
        ' Centred over the right edge of the grid, above the depth numbers.
        ChartX1 = XCanvas(BeginX + XTicks * ScaleX) + 0.01 * CanvasCu.Width
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(chrText, ChartX1 - 0.5 * wLabel.Width)
        Canvas.SetTop(chrText, ChartY1 - 1.5 * wLabel.Height)
        CanvasCu.Children.Add(chrText)

        chrText = New Controls.Label
        chrText.IsHitTestVisible = False
        ' Title in larger grey bold type, centred over the grid and above the two axis titles.
        chrText.Content = CulvId(CulvNo) & " - Profile"
        chrText.Foreground = System.Windows.Media.Brushes.Gray
        chrText.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        chrText.FontSize = 18
        chrText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        wLabel = chrText.DesiredSize
        ChartX1 = XCanvas(BeginX + XTicks * ScaleX * 0.5)
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(chrText, ChartX1 - 0.5 * wLabel.Width)
        Canvas.SetTop(chrText, ChartY1 - 1.25 * wLabel.Height)
        CanvasCu.Children.Add(chrText)

        'Calculate EmbankWidth and LeftX    top  section
        ExcavWidth = 0.5 * SIFeetFactor
        ' ExcavWidth is half a foot scaled by SIFeetFactor. The road top width is capped so that
        ' one ExcavWidth remains at each end. This writes back into TopWidth(CulvNo), so the
        ' shortened width stays after the plot. Example: CulvLength 60 caps TopWidth at 59.
        If TopWidth(CulvNo) > CulvLength(CulvNo) - 2.0 * ExcavWidth Then TopWidth(CulvNo) = CulvLength(CulvNo) - 2.0 * ExcavWidth
        ' DepthOfEmbed is span minus rise for shape code 6 and 0 otherwise; the invert lines and
        ' fills below are raised by it. Example: span 10 and rise 7 give 3.
        If CuShape(CulvNo) = 6 Then DepthOfEmbed = PSpan(CulvNo) - PRise(CulvNo) Else DepthOfEmbed = 0
        ' A nonzero skew within plus or minus MaxSkew stretches the top width by 1 / cos of the
        ' angle in degrees. Example: TopWidth 20 at 60 degrees gives EffTW 40; a skew of 0, or one
        ' outside the range, keeps 20.
        If SkewAng(CulvNo) <> 0 And SkewAng(CulvNo) >= -MaxSkew And SkewAng(CulvNo) <= MaxSkew Then EffTW = (TopWidth(CulvNo) / Math.Cos(SkewAng(CulvNo) * Math.PI / 180)) Else EffTW = TopWidth(CulvNo)
        ' slpV (downstream side) and slpH (upstream side) are embankment slopes: the rise from the
        ' crown (invert + Ph) to the road top, over half the length not taken by the top width.
        ' Example: TopElev 110, InvD 100, Ph 4, CulvLength 60, EffTW 20 gives 6 / 20 = 0.3. When
        ' there is no room they stay 0, and Pw and Pv below are then never set.
        If CulvLength(CulvNo) > 0.0 And CulvLength(CulvNo) > EffTW Then
            slpV = TopElev(CulvNo) - InvD(CulvNo) - Ph
            slpV = slpV / ((CulvLength(CulvNo) - EffTW) * 0.5)
            slpH = TopElev(CulvNo) - InvU(CulvNo) - Ph
            slpH = slpH / ((CulvLength(CulvNo) - EffTW) * 0.5)
        Else
            slpV = 0
            slpH = 0
        End If
        ' Pw and Pv are the horizontal runs of the upstream and downstream wall projections:
        ' conduit height times PipeWallThickness over the embankment slope, capped at ScaleX.
        ' Example: Ph 4, PipeWallThickness 1.5 and slpH 0.3 give 20, capped to a ScaleX of 10.
        If slpH <> 0 Then Pw = Ph * PipeWallThickness / slpH
        If Pw > ScaleX Then Pw = ScaleX
        If slpV <> 0 Then Pv = Ph * PipeWallThickness / slpV
        If Pv > ScaleX Then Pv = ScaleX
        'Wsel
        chrWsel = New Shapes.Path
        ' PD is the downstream face and PU the upstream face. The culvert runs left to right from
        ' PD to PU over CulvLength.
        PD = 0.0 + 2.0 * ScaleX
        PU = PD + CulvLength(CulvNo)
        ' One opacity shared by every filled water shape, so the ground and barrel show through
        ' the water.
        Dim Opaqueness As Double = 0.6
        ' Water over the approach and road is drawn only for an error-free current calculation;
        ' the same test gates the water profile further down.
        If Not ErrorHGL And CuCurrentCalc(CulvNo) Then

            ' intup is how far left of the downstream face the water block starts: two steps when
            ' the start is a channel, one otherwise.
            If StartHG(CulvNo).StartsWith("Channel") Then intup = 2.0 * ScaleX Else intup = 1.0 * ScaleX
            chrWsel = New Shapes.Path
            chrWsel.Stroke = HGLBrush
            chrWsel.StrokeThickness = 1.0
            chrWsel.Fill = HGLBrush
            chrWsel.Opacity = Opaqueness
            sData = ""
            ChartX1 = XCanvas(PD - intup)
            ' ChartY1 holds an elevation here, not a canvas y, and is converted with YCanvas only
            ' where it is used.
            If StartHG(CulvNo).StartsWith("Channel") Then
                ChartY1 = ChannelHgl(CulvNo)
            Else
                ChartY1 = HglDown(CulvNo)
            End If
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
            ' This water is drawn only when the starting level is above the downstream crown. The
            ' polygon runs right along that level, down to the crown, left past PD, and back down
            ' to HglDown.
            If ChartY1 > InvD(CulvNo) + Ph Then
                'go right to CULVERT inlet internal face
                ChartX2 = XCanvas(2.0 * ScaleX + CulvLength(CulvNo) * 0.5 + EffTW * 0.5)
                ' The x above is PD plus (CulvLength + EffTW) / 2, the upstream edge of the road
                ' top. Example: CulvLength 60 and EffTW 20 give PD + 40.
                ChartY1 = YCanvas(ChartY1)
                ChartY2 = ChartY1
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'go up to CROWN of culvert
                ChartY2 = YCanvas(InvD(CulvNo) + Ph)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'go left to right end of inlet face
                ChartX2 = XCanvas(PD)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'go left to left end of inlet deck
                ChartX2 = XCanvas(PD - intup)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'go down to HGL
                ChartY2 = YCanvas(HglDown(CulvNo))
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                chrWsel.Data = Geometry.Parse(sData)
                ' Added only inside the branch above; when the level is at or below the crown this
                ' path is never added.
                CanvasCu.Children.Add(chrWsel)
            End If

            'insert here the HGL under the road in the embankment
            intup = 0.0
            ' intup is reset here and reused below as the width of the overtopping curve.
            chrWsel = New Shapes.Path
            chrWsel.Stroke = HGLBrush
            chrWsel.StrokeThickness = 1.0
            chrWsel.Fill = HGLBrush
            chrWsel.Opacity = Opaqueness
            sData = ""
            ' The upstream water block starts one step right of the upstream face, at the junction
            ' HGL, and is traced leftward.
            ChartX1 = XCanvas(PU + ScaleX)
            ChartY1 = YCanvas(HglJunction(CulvNo))
            ChartY2 = ChartY1
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ' Drawn only when the junction HGL reaches the upstream crown; otherwise the path
            ' holds only its start point and shows nothing.
            If HglJunction(CulvNo) >= InvU(CulvNo) + Ph Then
                ' A zero slpH means the embankment had no room for a slope, so the block stops at
                ' the upstream face instead.
                If slpH <> 0 Then
                    'go left to end of embank deck
                    ChartX2 = XCanvas(PU - (CulvLength(CulvNo) - EffTW) * 0.5)
                    ' When the HGL is above the road top, the water is drawn over the road with a
                    ' drop of one third of the overtopping depth. Example: HglJunction 112 and
                    ' TopElev 110 give Hderiv 0.66, so the curve ends at 111.34.
                    If HglJunction(CulvNo) > TopElev(CulvNo) Then
                        If TopWidth(CulvNo) < ScaleX Then intup = TopWidth(CulvNo) Else intup = ScaleX
                        ' PU - (CulvLength - EffTW) / 2 equals PD + (CulvLength + EffTW) / 2, the
                        ' same road-top edge used by the downstream block. The curve covers
                        ' TopWidth or ScaleX, whichever is smaller.
                        ChartX2 = XCanvas(PU - (CulvLength(CulvNo) - EffTW) * 0.5)
                        ChartY2 = ChartY1
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        'M-22=add the elliptic curve here for HGL under road
                        'center of HGL under the road
                        x3 = CSng(ChartX2 - XCanvas(intup) * 0.75)
                        ' The Bezier control points sit three quarters and one quarter of
                        ' XCanvas(intup) left of the road edge, at the starting level and at the
                        ' dropped level, and the curve ends a full XCanvas(intup) to the left.
                        x1 = CSng(ChartX2 - XCanvas(intup) * 0.25)
                        y3 = ChartY2
                        ChartX2 = ChartX2 - XCanvas(intup)
                        Hderiv = (HglJunction(CulvNo) - TopElev(CulvNo)) * 0.33
                        ChartY2 = YCanvas(HglJunction(CulvNo) - Hderiv)
                        y4 = ChartY2
                        sData &= " C " & Convert.ToString(x3, CultureInfo.InvariantCulture) & "," & Convert.ToString(y3, CultureInfo.InvariantCulture) & "," & Convert.ToString(x1, CultureInfo.InvariantCulture) & "," & Convert.ToString(y4, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        ' Continues left by XCanvas(intup - TopWidth), staying at the dropped
                        ' level.
                        ChartX2 = ChartX2 + XCanvas(intup - TopWidth(CulvNo))
                        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        'go up & left to road edge at inv-edge
                        ChartX2 = XCanvas(PD - Math.Pow(Hderiv ^ 2 + (Hderiv / slpV) ^ 2, 0.5))
                        ' The default end x is PD less the length of the vector (Hderiv, Hderiv /
                        ' slpV). For channel starts the downstream level is the channel HGL, but
                        ' not lower than HglDown minus its velocity head V^2 / 2g; below that
                        ' HglDown is used. Example: VelocityDown 6 and Gravity 32.2 give a
                        ' velocity head of 0.559.
                        If StartHG(CulvNo).StartsWith("Channel") Then
                            ChartY2 = ChannelHgl(CulvNo)
                            If ChartY2 < HglDown(CulvNo) - VelocityDown(CulvNo) ^ 2 / (2 * Gravity) Then ChartY2 = HglDown(CulvNo)
                        Else
                            ChartY2 = HglDown(CulvNo)
                        End If
                        ' If that level is above the downstream crown, the end x moves up the
                        ' embankment to where the slope reaches it, then back by the same vector
                        ' length. Example: level 106, crown 104 and slpV 0.3 give PD + 6.67 before
                        ' the offset.
                        If ChartY2 > InvD(CulvNo) + Ph Then
                            ChartX2 = PD + (ChartY2 - (InvD(CulvNo) + Ph)) / slpV
                            ChartX2 = ChartX2 - Math.Pow(Hderiv ^ 2 + (Hderiv / slpV) ^ 2, 0.5)
                            ChartX2 = XCanvas(ChartX2)
                        End If
                        ' Converted to a canvas y only now, after the elevation comparisons above.
                        ChartY2 = YCanvas(ChartY2)
                    End If
                    ' When the HGL is at or below the road top, this draws straight left at the
                    ' junction level to the road-top edge.
                    sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                Else
                    ' Without an embankment slope, the level runs straight to the upstream face.
                    ChartX2 = XCanvas(PU)
                    sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                End If

                'go down to up-roadway-edge
                If HglJunction(CulvNo) < InvU(CulvNo) + Ph Then
                    ChartY2 = YCanvas(HglJunction(CulvNo)) 'go down to bottom of road
                End If
                ' Closes the block: back to the road-top edge, down to the upstream crown, right
                ' to PU + ScaleX, and up to the starting level.
                ChartX2 = XCanvas(PU - (CulvLength(CulvNo) - EffTW) * 0.5)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'go down to HGL at upstream culvert face
                ChartY2 = YCanvas(InvU(CulvNo) + Ph)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'go right to downstream culvert face
                ChartX2 = XCanvas(PU + ScaleX)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'go up to HglJunction(CulvNo)
                ChartY2 = YCanvas(HglJunction(CulvNo))
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            End If

            chrWsel.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(chrWsel)
        End If

        ' The embankment is drawn only when the road top is above the upstream crown. Its corners
        ' are the crowns one ExcavWidth inside each face and the two ends of a road top EffTW
        ' long, centred on the culvert. Example: CulvLength 60 and EffTW 20 put the road top from
        ' PD + 20 to PD + 40.
        If TopElev(CulvNo) > InvU(CulvNo) + Ph Then 'don't draw embank for free flow HGL type culverts
            'Embankment
            chrEmbank = New Shapes.Path
            chrEmbank.Stroke = System.Windows.Media.Brushes.Green
            chrEmbank.StrokeThickness = 2.0
            chrEmbank.Fill = EmbankBrush
            chrEmbank.IsHitTestVisible = False
            ChartX1 = XCanvas(2.0 * ScaleX + ExcavWidth)
            ChartY1 = YCanvas(InvD(CulvNo) + Ph)
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ChartX2 = XCanvas(2.0 * ScaleX + (CulvLength(CulvNo) - EffTW) * 0.5)
            ChartY2 = YCanvas(TopElev(CulvNo))
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartX2 = XCanvas(2.0 * ScaleX + (CulvLength(CulvNo) - EffTW) * 0.5 + EffTW)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartX2 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX - ExcavWidth)
            ChartY2 = YCanvas(InvU(CulvNo) + Ph)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            'go back to start
            sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            chrEmbank.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(chrEmbank)

            'Pavement
            If EffTW >= 12.0 * SIFeetFactor Then
                ' Pavement needs a top width of at least 12 feet, scaled by SIFeetFactor, and
                ' covers the middle 84% of it. Example: EffTW 20 gives a strip 16.8 long centred
                ' at PD + 30.
                chrPave = New Shapes.Path
                chrPave.Stroke = PavementColor
                chrPave.StrokeThickness = 5
                chrPave.Fill = PavementColor
                sData = ""
                ChartX1 = XCanvas(CulvLength(CulvNo) * 0.5 + 2.0 * ScaleX - EffTW * 0.42)
                ChartY1 = YCanvas(TopElev(CulvNo))
                sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(CulvLength(CulvNo) * 0.5 + 2.0 * ScaleX + EffTW * 0.42)
                ChartY2 = ChartY1
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                chrPave.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(chrPave)
            End If
        End If

        'CULVERT
        chrCulvWall = New Shapes.Path
        'Use full culvert invert
        Select Case CuShape(CulvNo)
            ' Fill colour by shape code: 6 is goldenrod and slightly transparent unless InlEdge is
            ' 2, codes 4 and 7 are opaque goldenrod, and any other code matches the embankment.
            Case 6
                chrCulvWall.Stroke = System.Windows.Media.Brushes.Goldenrod
                chrCulvWall.Fill = System.Windows.Media.Brushes.Goldenrod
                If InlEdge(CulvNo) <> 2 Then chrCulvWall.Opacity = 0.9
            Case 4, 7 'conduit arch & pipe-arch
                chrCulvWall.Stroke = System.Windows.Media.Brushes.Goldenrod
                chrCulvWall.Fill = System.Windows.Media.Brushes.Goldenrod
            Case Else
                chrCulvWall.Stroke = EmbankBrush
                chrCulvWall.Fill = EmbankBrush
        End Select
        chrCulvWall.StrokeThickness = 0.0
        chrCulvWall.IsHitTestVisible = False
        ' The ground polygon starts at the left grid edge, follows the approach and the culvert
        ' invert to the upstream end, runs level to the right grid edge, drops to BottomY, and
        ' returns to x 0 and its start.
        ChartX1 = XCanvas(0.0)

        ' A channel start begins at the channel invert, raised to BottomY if it is lower, so it
        ' stays on the grid.
        If StartHG(CulvNo).StartsWith("Channel") Then
            ZCoord = Val(Microsoft.VisualBasic.Strings.Right(StartHG(CulvNo), 2))
            ChartY1 = ChInvEl(ZCoord)
            If ChartY1 < BottomY Then ChartY1 = BottomY
            ChartY1 = YCanvas(ChartY1)
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            'go to downstream toe of embankment
            If InlEdge(CulvNo) = 2 Then
                ' With InlEdge 2 the approach drops at PD - ScaleX to the downstream invert plus
                ' embedment and continues to PD - Pv; otherwise it stays level to PD - ScaleX and
                ' then slopes to PD.
                ChartX2 = XCanvas(PD - ScaleX)
                ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                ChartX2 = XCanvas(PD - Pv)
            Else
                ChartX2 = XCanvas(PD - ScaleX)
                ChartY2 = ChartY1
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                ChartX2 = XCanvas(PD)
            End If
            ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        Else
            ' Without a channel, InlEdge 2 starts level at the invert lowered by SLInv * Pv, the
            ' invert continued downstream over Pv; otherwise it starts at the invert plus
            ' embedment. Example: InvD 100, SLInv 0.02 and Pv 5 give 99.9.
            If InlEdge(CulvNo) = 2 Then
                ChartY1 = YCanvas(InvD(CulvNo) + DepthOfEmbed - SLInv(CulvNo) * Pv)
                sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(PD - Pv)
                ChartY2 = ChartY1
            Else
                ChartY1 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
                sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(PD)
                ChartY2 = ChartY1
            End If
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        End If
        'On down to invert
        If InlEdge(CulvNo) = 2 Then
            'go right to upstream face of culvert
            ChartX2 = XCanvas(PU + Pw)

            ' For InlEdge 2 the invert continues past the upstream face over Pw at slope SLInv and
            ' ends Pw * SLInv higher. Example: Pw 5 and SLInv 0.02 give 0.1 above InvU plus
            ' embedment.
            ChartY2 = YCanvas(InvU(CulvNo) + DepthOfEmbed + Pw * SLInv(CulvNo))
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        Else
            'go right to upstream face of culvert
            ChartX2 = XCanvas(PU)
            ChartY2 = YCanvas(InvU(CulvNo) + DepthOfEmbed)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        End If

        'GO TO top downstream corner of deck
        ChartX2 = XCanvas(0 + ScaleX * XTicks)
        ' From the upstream end the ground stays level to the right grid edge, then closes along
        ' BottomY.
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY2 = YCanvas(BottomY)
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        'GO TO bottom downstream corner of deck
        ChartX2 = XCanvas(0.0)
        sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        'GO TO bottom upstream corner of deck
        sData &= " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        chrCulvWall.Data = Geometry.Parse(sData)
        ' Added after the embankment and the water above the road, so it is painted over them
        ' wherever they overlap.
        CanvasCu.Children.Add(chrCulvWall)

        '3D stuff- brick work, coping, etc.
        'Top of inlet wall from headwall thickness
        dWalL = Ph * (PipeWallThickness - 1.0) * 0.5
        'Add in some shadow as if an isometric view
        dWalU = 0.5 * SIFeetFactor
        'Slope and Width of bottom wall
        WallSlopeL = slpH
        ' dWalL, set just above as Ph * (PipeWallThickness - 1) / 2, is the headwall offset beyond
        ' invert and crown; Ph 4 with thickness 1.5 gives 1. WallSlopeL (upstream end) and
        ' WallSlopeU (downstream end) take the embankment slopes, but when Pw or Pv hit the ScaleX
        ' cap the slope becomes Ph / ScaleX.
        If Pw = ScaleX Then WallSlopeL = Ph / ScaleX
        WallSlopeU = slpV
        If Pv = ScaleX Then WallSlopeU = Ph / ScaleX
        ' Called before CulvWallColor is read for the wall fill and for the pipe-end lines.
        GetCulvWallColor()
        'DRAW Culvert Left wall for 3D sims
        Pen = New System.Windows.Shapes.Path
        ' The wall is one closed outline built across four Select Case blocks on InlEdge: up the
        ' upstream end, across the top to the downstream end, down it, and back along the bottom.
        ' Pen is declared Object, so its property assignments are late bound.
        sData = ""
        Pen.Fill = CulvWallColor
        Pen.Stroke = CulvWallColor
        Pen.StrokeThickness = 1
        Pen.IsHitTestVisible = False
        ' A zero rise draws the wall outline as a black dashed line.
        If PRise(CulvNo) = 0.0 Then
            Pen.StrokeThickness = 1
            Pen.Stroke = Media.Brushes.Black
            Pen.StrokeDashArray = LineDashArray
        End If


        'stroke lines not uniform - lower ends can vary at all, top corners not needed (well defined) 
        Select Case InlEdge(CulvNo)
            ' Code 1 adds blocks one foot wide (scaled by SIFeetFactor) at each face, reaching 3 *
            ' dWalL above the crown and 2 * dWalL below the invert. Code 2 slants both ends by
            ' dWalL over the wall slope. Other codes use vertical ends dWalL beyond the invert and
            ' the crown.
            Case 1
                'LEFT SIDE   LEFT 'BLUE' WALL from upstream face yellow (invert)   ****FIRST
                ChartX1 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX)
                ChartX2 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX)
                ChartY1 = YCanvas(InvU(CulvNo) - dWalL)
                ChartY2 = YCanvas(InvU(CulvNo) + Ph + 3.0 * dWalL)
                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture) 'TOP coping
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX - 1.0 * SIFeetFactor)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(InvU(CulvNo) + Ph + dWalL)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Case 2
                'LEFT SIDE   LEFT 'BLUE' WALL from upstream face yellow (invert)   ****FIRST
                ChartX1 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX + Pw + dWalL / WallSlopeL)
                ' Case 2 starts at the bottom of the projecting upstream end, Pw beyond PU plus a
                ' further dWalL / WallSlopeL, on the invert extended at SLInv; the top corner lies
                ' dWalL / WallSlopeL inside PU.
                ChartX2 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX - dWalL / WallSlopeL)
                ChartY1 = YCanvas(InvU(CulvNo) + Pw * SLInv(CulvNo) - dWalL)
                ChartY2 = YCanvas(InvU(CulvNo) + Ph + dWalL)
                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture) 'TOP coping end
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Case Else
                ' Example for the default ends: InvU 101, InvD 100, Ph 4 and dWalL 1 give an
                ' upstream end from 100 to 106 and a downstream end from 99 to 105.
                ChartX1 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX)
                ChartX2 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX)
                ChartY1 = YCanvas(InvU(CulvNo) - dWalL)
                ChartY2 = YCanvas(InvU(CulvNo) + Ph + dWalL)
                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        End Select

        Select Case InlEdge(CulvNo)
            Case 1
                ' The downstream headwall block of case 1 mirrors the upstream one, stepping out
                ' one foot from PD and back.
                ChartX2 = XCanvas(0.0 + 2.0 * ScaleX + 1.0 * SIFeetFactor)
                ChartY2 = YCanvas(InvD(CulvNo) + Ph + dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(InvD(CulvNo) + Ph + 3.0 * dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture) 'TOP coping start
                ChartX2 = XCanvas(0.0 + 2.0 * ScaleX)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(InvD(CulvNo) + Ph + dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            Case 2
                'RIGHT SIDE RIGHT 'BLUE' WALL from downstream
                ChartX2 = XCanvas(0.0 + 2.0 * ScaleX + dWalL / WallSlopeU)
                ' The downstream top corner of case 2 lies dWalL / WallSlopeU inside PD, mirroring
                ' the upstream end.
                ChartY2 = YCanvas(InvD(CulvNo) + Ph + dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture) 'coping end down
            Case Else
                'RIGHT SIDE RIGHT 'BLUE' WALL from downstream
                ChartX2 = XCanvas(0.0 + 2.0 * ScaleX)
                ChartY2 = YCanvas(InvD(CulvNo) + Ph + dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture) 'coping end down
        End Select

        Select Case InlEdge(CulvNo)
            Case 1
                '(invert)   *****SECOND
                ChartX2 = XCanvas(0.0 + 2.0 * ScaleX)
                ChartY2 = YCanvas(InvD(CulvNo) - dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(InvD(CulvNo) - dWalL * 2.0)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'upper left corner of coping
                ChartX2 = XCanvas(0.0 + 2.0 * ScaleX + 1.0 * SIFeetFactor)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(InvD(CulvNo) - dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Case 2
                ' The bottom corner lies beyond PD by Pv plus dWalL / WallSlopeU, on the invert
                ' continued down at SLInv and dWalL lower.
                ChartX2 = XCanvas(2.0 * ScaleX - Pv - dWalL / WallSlopeU)
                CopingEndX = 2.0 * ScaleX - Pv - dWalL / WallSlopeU
                ChartY2 = YCanvas(InvD(CulvNo) - Pv * SLInv(CulvNo) - dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Case Else
                ChartX2 = XCanvas(0.0 + 2.0 * ScaleX)
                ChartY2 = YCanvas(InvD(CulvNo) - dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        End Select

        Select Case InlEdge(CulvNo)
            Case 1
                'then across to upper left of 'blue' wall
                ChartX2 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX - 1.0 * SIFeetFactor)
                ' Case 1 finishes with the upstream bottom block, 2 * dWalL below the invert,
                ' before closing to the start point.
                ChartY2 = YCanvas(InvU(CulvNo) - dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(InvU(CulvNo) - 2.0 * dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'top left 'blue' wall corner
                ChartX2 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(InvU(CulvNo) - dWalL)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'draw back to start to close shape
                sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            Case Else
                'draw back to start to close shape
                sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        End Select
        Pen.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Pen)

        'Get inside culvert location...
        CulvPen = New System.Windows.Shapes.Path
        ' With Prof3DOn the barrel is filled light grey with a thin grey edge; otherwise only its
        ' outline is drawn in LineColor.
        If Prof3DOn Then
            CulvPen.Fill = New Media.SolidColorBrush(Media.Color.FromRgb(232, 232, 232))
            CulvPen.StrokeThickness = 1
            CulvPen.Stroke = Media.Brushes.Gray
        Else
            CulvPen.Stroke = LineColor
            CulvPen.StrokeThickness = 2.0
        End If
        CulvPen.IsHitTestVisible = False
        sData = ""

        ' The barrel runs from the upstream invert (moved out to PU + Pw on the extended invert
        ' for InlEdge 2) up to the upstream crown at PU, along the crowns to PD, down to the
        ' downstream invert (PD - Pv for InlEdge 2), and back.
        If InlEdge(CulvNo) = 2 Then
            ChartX1 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX + Pw)
            ChartY1 = YCanvas(InvU(CulvNo) + Pw * SLInv(CulvNo))
        Else
            'go to start of inlet wall invert (upstream Invert)
            ChartX1 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX)
            ChartY1 = YCanvas(InvU(CulvNo))
        End If

        'Add in top coping
        ChartX2 = XCanvas(CulvLength(CulvNo) + 2.0 * ScaleX)
        ChartY2 = YCanvas(InvU(CulvNo) + Ph)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        'now go to downstream invert
        'go across to the culvert
        ChartX2 = XCanvas(0.0 + 2.0 * ScaleX)
        ChartY2 = YCanvas(InvD(CulvNo) + Ph)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        If InlEdge(CulvNo) = 2 Then
            ChartX2 = XCanvas(2.0 * ScaleX - Pv)
            ChartY2 = YCanvas(InvD(CulvNo) - Pv * SLInv(CulvNo))
        Else
            ChartX2 = XCanvas(0.0 + 2.0 * ScaleX)
            ChartY2 = YCanvas(InvD(CulvNo))
        End If
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        'go back to beginning of invert
        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

        CulvPen.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(CulvPen)


        'DRAW PIPE Crossection
        If InlEdge(CulvNo) = 3 Then
            ' InlEdge 3 adds two vertical lines from invert to crown, each dWalU inside a face.
            CulvPen = New System.Windows.Shapes.Path
            CulvPen.Stroke = CulvWallColor
            CulvPen.StrokeThickness = 1.5
            CulvPen.IsHitTestVisible = False

            'Pipe Ends
            ChartX1 = XCanvas(PU - dWalU)
            ChartY1 = YCanvas(InvU(CulvNo))
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ChartX2 = ChartX1
            ChartY2 = YCanvas(InvU(CulvNo) + Ph)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            CulvPen.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(CulvPen)
            CulvPen = New System.Windows.Shapes.Path
            CulvPen.Stroke = CulvWallColor
            CulvPen.StrokeThickness = 1.5
            CulvPen.IsHitTestVisible = False
            ChartX1 = XCanvas(PD + dWalU)
            ChartY1 = YCanvas(InvD(CulvNo))
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ChartX2 = ChartX1
            ChartY2 = YCanvas(InvD(CulvNo) + Ph)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            CulvPen.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(CulvPen)
        End If

        'Headwall Thickness in 3D view
        'Top Coping
        If CuShape(CulvNo) = 4 Or CuShape(CulvNo) = 6 Or CuShape(CulvNo) = 7 Then 'arch
            ' Shape codes 4, 6 and 7 get a goldenrod band between the invert and invert plus x.
            ' For codes 4 and 7, x is -dWalL, a strip under the invert; for code 6 it is
            ' DepthOfEmbed, which fills the embedded bed. Example: code 6 with span 10 and rise 7
            ' fills 3 above the invert.
            x = dWalL * -1
            If CuShape(CulvNo) = 6 Then x = DepthOfEmbed
            'bottom of arch culvert
            chrCulvWall = New Shapes.Path
            chrCulvWall.Stroke = System.Windows.Media.Brushes.Goldenrod
            If CuShape(CulvNo) = 6 Then
                chrCulvWall.StrokeThickness = 0.0
            Else
                chrCulvWall.StrokeThickness = 2.0
            End If

            chrCulvWall.Fill = System.Windows.Media.Brushes.Goldenrod
            If CuShape(CulvNo) = 6 And InlEdge(CulvNo) <> 2 Then chrCulvWall.Opacity = 0.9
            chrCulvWall.IsHitTestVisible = False
            x1 = 0
            y1 = 0

            If InlEdge(CulvNo) = 2 Then
                ChartY1 = YCanvas(InvD(CulvNo) + x - SLInv(CulvNo) * Pv)
                ChartX1 = XCanvas(PD - Pv)
                sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            Else
                ChartX1 = XCanvas(PD)
                ChartY1 = YCanvas(InvD(CulvNo) + x)
                sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            End If
            ' x1 and y1 keep the start corner in canvas units so the band can close on it.
            x1 = ChartX1
            y1 = ChartY1
            If InlEdge(CulvNo) = 2 Then
                'go to upstream face
                ChartX2 = XCanvas(PU + Pw)

                ChartY2 = YCanvas(InvU(CulvNo) + x + Pw * SLInv(CulvNo))
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            Else
                'go to upstream face
                ChartX2 = XCanvas(PU)
                ChartY2 = YCanvas(InvU(CulvNo) + x)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            End If
            ' Moves to the plain invert at the upstream end x (PU + Pw for InlEdge 2) and returns
            ' along it to the start x.
            ChartY2 = YCanvas(InvU(CulvNo))
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartY2 = YCanvas(InvD(CulvNo))
            'go free invert
            ChartX2 = x1
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartY2 = y1
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            chrCulvWall.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(chrCulvWall)
        End If

        'Draw HGL Culvert
        If Not ErrorHGL And CuCurrentCalc(CulvNo) Then
            'Draw HGL
            'draw Wsel on the profile, but cut off at the inlet face on the left
            'and cut off the upstream portion at the inlet face
            'and cut off the embankment/bridge crown which could be up to the elevation
            'of the HGL in the culvert
            Dim Ylbase As Single = 0
            ' tembSlope holds the current grade-line slope per unit length and is reused by the
            ' fill, the HGL line and the EGL line below.
            Dim tembSlope As Single
            Dim CX1, CY1, CX2, CY2 As Single
            'exceptions to simple default HGL type startup profile
            Select Case StartHG(CulvNo)
                ' Ylbase is the starting water level left of the downstream face, chosen by the
                ' StartHG text: crown, known elevation, mean of critical depth and rise, critical
                ' depth or normal depth above invert plus embedment, or HglDown for any other
                ' text. Example for (dc+D)/2: InvD 100, no embedment, CritDepth 1.5 and PRise 4
                ' give 102.75.
                Case "Crown"
                    Ylbase = InvD(CulvNo) + Ph
                Case "Known Elevation"
                    Ylbase = KnownElev(CulvNo)
                Case "(dc+D)/2"
                    Ylbase = InvD(CulvNo) + DepthOfEmbed + (CritDepth(CulvNo) + PRise(CulvNo)) * 0.5
                Case "Critical Depth"
                    Ylbase = InvD(CulvNo) + DepthOfEmbed + CritDepth(CulvNo)
                Case "Normal Depth"
                    Ylbase = InvD(CulvNo) + DepthOfEmbed + NDepth(CulvNo)
                Case Else
                    Ylbase = HglDown(CulvNo)
            End Select
            'HGL in the RIGHT CHANNEL Reach
            If StartHG(CulvNo).StartsWith("Channel") Then

                ' Channel water block between PD - 2 * ScaleX and PD - ScaleX. Its top is the
                ' channel HGL capped at the downstream crown, and its right side drops to invert
                ' plus embedment for InlEdge 2 or to the channel invert, either raised to BottomY.
                chrWsel = New Shapes.Path
                chrWsel.Stroke = HGLBrush
                chrWsel.StrokeThickness = 0.0
                chrWsel.Fill = HGLBrush
                chrWsel.Opacity = Opaqueness
                sData = ""
                ChartX1 = XCanvas(PD - 2 * ScaleX)
                ChartY1 = ChannelHgl(CulvNo)
                If ChartY1 > InvD(CulvNo) + Ph Then ChartY1 = InvD(CulvNo) + Ph
                ChartY1 = YCanvas(ChartY1)

                sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(PD - ScaleX)
                ChartY2 = ChartY1
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                If InlEdge(CulvNo) = 2 Then
                    ChartY2 = InvD(CulvNo) + DepthOfEmbed
                Else
                    ZCoord = Val(Microsoft.VisualBasic.Strings.Right(StartHG(CulvNo), 2))
                    ChartY2 = ChInvEl(ZCoord)
                End If
                If ChartY2 < BottomY Then ChartY2 = BottomY
                ChartY2 = YCanvas(ChartY2)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = ChartX1
                ' ZCoord is reassigned only in the branch for other InlEdge values; for InlEdge 2
                ' it still holds the channel index parsed from the same StartHG for the ground
                ' polygon.
                ChartY2 = ChInvEl(ZCoord)
                ChartY2 = YCanvas(ChartY2)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                chrWsel.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(chrWsel)
            End If

            ' The main water fill inside the barrel is traced along the water surface from left to
            ' right, then back along the invert.
            chrWsel = New Shapes.Path
            chrWsel.Stroke = HGLBrush
            chrWsel.StrokeThickness = 0.0
            chrWsel.Fill = HGLBrush
            chrWsel.Opacity = Opaqueness
            sData = ""
            ' Starts one step left of PD, at the channel HGL (not below InvD) or at Ylbase, capped
            ' at the downstream crown.
            ChartX1 = XCanvas(PD - ScaleX)
            If StartHG(CulvNo).StartsWith("Channel") Then
                ChartY1 = ChannelHgl(CulvNo)
                If ChartY1 < InvD(CulvNo) Then ChartY1 = InvD(CulvNo)
            Else
                ChartY1 = Ylbase
            End If
            If ChartY1 > InvD(CulvNo) + Ph Then ChartY1 = InvD(CulvNo) + Ph
            ChartY1 = YCanvas(ChartY1)
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

            ' Both control points sit halfway between the start and PD, at the start height and at
            ' HglDown capped at the crown, giving an S-shaped ease from the approach level to the
            ' outlet level.
            CX1 = XCanvas(PD - ScaleX * 0.5)
            CY1 = ChartY1
            CX2 = XCanvas(PD - ScaleX * 0.5)
            CY2 = HglDown(CulvNo)   'HW
            If CY2 > InvD(CulvNo) + Ph Then CY2 = InvD(CulvNo) + Ph
            CY2 = YCanvas(CY2)
            ChartY2 = CY2
            ChartX2 = XCanvas(PD)
            If StartHG(CulvNo).StartsWith("Channel") And ChannelHgl(CulvNo) < InvD(CulvNo) + Ph Then
                sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Else
                If HglDown(CulvNo) >= InvD(CulvNo) + Ph Then
                    ChartX2 = XCanvas(PD) 'HGDN unchanged except top width zone
                End If
                sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            End If
            ChartX2 = XCanvas(PU)
            ' With a jump, the surface runs to the jump start at HglJunction2, rises along a curve
            ' over JmpLen to HglJunction1, then continues upstream.
            If Jump(CulvNo) = True Then
                'add a lower extended line segment from downstream slope=Normal until HGJ1
                'elliptic start here for hydraulic jump
                'get slope from culvert normal depth line at HglDown
                'make segment end at culvert face if hgdn<invert
                If HglDown(CulvNo) > InvD(CulvNo) + Ph Then
                    ' When HglDown is above the downstream crown, the surface first meets the
                    ' crown line; the distance is the head above the crown over SLInv minus the
                    ' surface slope. Example: HglDown 106, crown 104, SLInv 0.02, HglJunction2 101
                    ' and length 60 give slope -0.0833, distance 2 / 0.1033 = 19.35 and elevation
                    ' 104.39.
                    tembSlope = (HglJunction2(CulvNo) - HglDown(CulvNo)) / CulvLength(CulvNo)
                    ChartX2 = HglDown(CulvNo) - (InvD(CulvNo) + Ph)
                    ChartX2 = ChartX2 / (SLInv(CulvNo) - tembSlope) 'length along normal line til depth crosses overall height
                    ChartY2 = InvD(CulvNo) + Ph + ChartX2 * SLInv(CulvNo)
                    sData &= " L " & Convert.ToString(XCanvas(ChartX2 + PD), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                End If
                'Yjsta is just above downstream inlet edge or 1/4 height offset at flat slope
                Rtmp = XCanvas(PD + JumpLocation(CulvNo))
                ChartY2 = YCanvas(HglJunction2(CulvNo))
                sData = sData & " L " & Convert.ToString(Rtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                ' Both of the jump curve's control points lie at the jump's midpoint x: one at
                ' HglJunction2 and one at HglJunction1 lowered by SLInv * JmpLen / 2.
                CY2 = YCanvas(CSng(HglJunction1(CulvNo) - SLInv(CulvNo) * JmpLen(CulvNo) * 0.5))
                ChartY2 = YCanvas(HglJunction1(CulvNo))

                CX1 = XCanvas(CSng(PD + JumpLocation(CulvNo) + JmpLen(CulvNo) * 0.5))
                CY1 = YCanvas(HglJunction2(CulvNo))
                CX2 = CX1
                Rtmp = XCanvas(PD + JumpLocation(CulvNo) + JmpLen(CulvNo))

                sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Rtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                'go to upstream hw EL.
                If HglUp(CulvNo) > InvU(CulvNo) + Ph Then
                    ' If the upstream HGL is above the upstream crown, the surface runs straight
                    ' to the crown at PU.
                    ChartY2 = YCanvas(InvU(CulvNo) + Ph)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                Else
                    'go to eg at jump
                    tembSlope = (HglUp(CulvNo) - HglJunction1(CulvNo)) / (CulvLength(CulvNo) - JumpLocation(CulvNo) - JmpLen(CulvNo))
                    ' Otherwise, the line from HglJunction1 to HglUp over the length left after
                    ' the jump is sampled one ScaleX before PU. Example: HglJunction1 103, HglUp
                    ' 104, 40 remaining and ScaleX 10 give 103.75.
                    ChartY2 = YCanvas(HglUp(CulvNo) - ScaleX * tembSlope)
                    ChartX2 = XCanvas(PU - ScaleX)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    If HglJunction(CulvNo) <= InvU(CulvNo) + Ph Then
                        ' A junction HGL at or below the crown curves from the PU face to PU +
                        ' ScaleX at HglJunction; a higher junction curves to the crown at PU and
                        ' then runs level to PU + ScaleX.
                        CX1 = XCanvas(PU)
                        CY1 = YCanvas(HglUp(CulvNo))
                        CX2 = CX1
                        CY2 = YCanvas(HglJunction(CulvNo))
                        ChartX2 = XCanvas(PU + ScaleX)
                        ChartY2 = YCanvas(HglJunction(CulvNo))
                        sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    Else
                        CX1 = XCanvas(PU)
                        CY1 = YCanvas(HglUp(CulvNo))
                        CX2 = CX1
                        CY2 = YCanvas(InvU(CulvNo) + Ph)
                        ChartX2 = XCanvas(PU)
                        ChartY2 = CY2
                        sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        'add curve end y for smooth transition to bridge opening  M-22 
                        ChartX2 = XCanvas(PU + ScaleX)
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    End If
                End If
                ' Every jump branch passes through this point, so the jump surface always finishes
                ' at PU + ScaleX.
                ChartX2 = XCanvas(PU + ScaleX)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Else
                ' Without a jump, and with HglUp above the upstream crown, the HglDown-to-HglUp
                ' line is intersected with the crown line; if the crossing lies more than one
                ' culvert length away in either direction, the surface goes straight to the
                ' upstream crown.
                If HglUp(CulvNo) > InvU(CulvNo) + Ph Then
                    'go to upstream HW line include hgup
                    tembSlope = (HglUp(CulvNo) - HglDown(CulvNo)) / CulvLength(CulvNo)
                    ChartX2 = HglDown(CulvNo) - (InvD(CulvNo) + Ph)
                    ChartX2 = ChartX2 / (SLInv(CulvNo) - tembSlope)
                    ' Example: a head 2 above the crown, SLInv 0.02 and a surface slope of -0.0167
                    ' give 2 / 0.0367 = 54.5, within a length of 60, so the point is PD + 54.5 on
                    ' the line from HglDown.
                    If Math.Abs(ChartX2) > CulvLength(CulvNo) Then
                        ChartX2 = XCanvas(PU)

                        ChartY2 = YCanvas(InvU(CulvNo) + Ph)
                    Else
                        ChartY2 = YCanvas(HglDown(CulvNo) + tembSlope * ChartX2)
                        ChartX2 = XCanvas(PD + ChartX2)
                    End If
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    'Go down downstream face of road to invert Hw line extended for drop
                    ChartX2 = XCanvas(PU)
                    ChartY2 = YCanvas(InvU(CulvNo) + Ph)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    'Go forward around the initial curve deflection
                    'along the invert 
                    ChartX2 = XCanvas(PU + ScaleX) ' add slop on jump
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                Else
                    ' With inlet control or a junction HGL above the upstream crown, the crown
                    ' crossing is added (when HglDown is above the downstream crown) before the
                    ' end curve; otherwise the surface goes to the sample point before PU and
                    ' curves down to HglJunction.
                    If InlControl(CulvNo) Or HglJunction(CulvNo) > InvU(CulvNo) + Ph Then
                        If HglDown(CulvNo) > InvD(CulvNo) + Ph Then
                            tembSlope = (HglUp(CulvNo) - HglDown(CulvNo)) / CulvLength(CulvNo)
                            ChartX2 = HglDown(CulvNo) - (InvD(CulvNo) + Ph)
                            ChartX2 = ChartX2 / (SLInv(CulvNo) - tembSlope)
                            ChartY2 = InvD(CulvNo) + Ph + ChartX2 * SLInv(CulvNo)
                            sData = sData & " L " & Convert.ToString(XCanvas(ChartX2 + PD), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                        End If
                        ' The slope is HglUp minus HglDown over the culvert length, sampled one
                        ' ScaleX before PU. Example: HglDown 102, HglUp 103, length 60 and ScaleX
                        ' 10 give 102.83.
                        tembSlope = (HglUp(CulvNo) - HglDown(CulvNo)) / CulvLength(CulvNo)
                        ChartY2 = YCanvas(HglUp(CulvNo) - ScaleX * tembSlope)
                        ChartX2 = XCanvas(PU - ScaleX)
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        If HglJunction(CulvNo) <= InvU(CulvNo) + Ph Then
                            CX1 = XCanvas(PU)
                            CY1 = YCanvas(HglUp(CulvNo))
                            CX2 = CX1
                            CY2 = YCanvas(HglJunction(CulvNo))
                            ChartX2 = XCanvas(PU + ScaleX)
                            ChartY2 = YCanvas(HglJunction(CulvNo))
                            sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        Else
                            CX1 = XCanvas(PU)
                            CY1 = YCanvas(HglUp(CulvNo))
                            CX2 = CX1
                            CY2 = YCanvas(InvU(CulvNo) + Ph)
                            ChartX2 = XCanvas(PU)
                            ChartY2 = CY2
                            sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                            ChartX2 = XCanvas(PU + ScaleX)
                            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        End If
                    Else
                        'go to upstream HW line
                        tembSlope = (HglUp(CulvNo) - HglDown(CulvNo)) / CulvLength(CulvNo)
                        ChartY2 = YCanvas(HglUp(CulvNo) - ScaleX * tembSlope)
                        ChartX2 = XCanvas(PU - ScaleX)
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        CX1 = XCanvas(PU)
                        CY1 = YCanvas(HglUp(CulvNo))
                        CX2 = CX1
                        CY2 = YCanvas(HglJunction(CulvNo))
                        ChartX2 = XCanvas(PU + ScaleX)
                        ChartY2 = YCanvas(HglJunction(CulvNo))
                        sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    End If
                End If
            End If
            ' Once the surface reaches its upstream end, the outline drops to the upstream invert
            ' plus embedment (raised by Pw * SLInv for InlEdge 2), steps back to PU, and returns
            ' downstream along the invert.
            If InlEdge(CulvNo) = 2 Then
                ChartY2 = YCanvas(InvU(CulvNo) + DepthOfEmbed + Pw * SLInv(CulvNo))
            Else
                ChartY2 = YCanvas(InvU(CulvNo) + DepthOfEmbed)
            End If
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            ChartX2 = XCanvas(PU)
            ChartY2 = YCanvas(InvU(CulvNo) + DepthOfEmbed)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            ' At the downstream end a channel start drops to the channel invert at PD - ScaleX,
            ' raised to BottomY if lower; otherwise the bottom passes PD and ends at PD - ScaleX
            ' on the invert, lowered by Pv * SLInv for InlEdge 2.
            If StartHG(CulvNo).StartsWith("Channel") Then
                ZCoord = Val(Microsoft.VisualBasic.Strings.Right(StartHG(CulvNo), 2))
                If InlEdge(CulvNo) = 2 Then
                    ChartX2 = XCanvas(PD - ScaleX)
                    ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed - ScaleX * SLInv(CulvNo))
                Else
                    ChartX2 = XCanvas(PD)
                    ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
                End If
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = ChInvEl(ZCoord)
                If ChartY2 < BottomY Then ChartY2 = BottomY
                ChartY2 = YCanvas(ChartY2)
                ChartX2 = XCanvas(PD - ScaleX)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Else
                ChartX2 = XCanvas(PD)
                ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(PD - ScaleX)
                If InlEdge(CulvNo) = 2 Then
                    ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed - Pv * SLInv(CulvNo))
                Else
                    ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
                End If
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            End If
            ' The last point rises at PD - ScaleX to HglDown, or to the crown if HglDown is above
            ' it. The figure is left open, and its fill closes it back to the start point.
            If HglDown(CulvNo) > InvD(CulvNo) + Ph Then
                ChartY2 = YCanvas(InvD(CulvNo) + Ph)
            Else
                'go up to HGL
                ChartY2 = YCanvas(HglDown(CulvNo))
            End If

            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            chrWsel.Data = Geometry.Parse(sData)
            ' Added after the barrel and wall, so the semi-transparent water is painted over them.
            CanvasCu.Children.Add(chrWsel)

            'Draw HGLHW Culvert
            If CheckHGLCulv.IsChecked = True Then

                ' The optional HGL line follows the same route as the upper edge of the fill but
                ' is stroked only, and its outlet level is not capped at the crown.
                chrWsel = New Shapes.Path
                chrWsel.Stroke = LineColor
                chrWsel.StrokeThickness = 2.0

                'Draw HGL
                sData = ""

                ' A channel start begins two steps left of PD, at the channel HGL held between
                ' InvD and HglDown; otherwise it starts at Ylbase one step left.
                ChartX1 = XCanvas(PD - ScaleX)
                If StartHG(CulvNo).StartsWith("Channel") Then
                    ChartX1 = XCanvas(PD - 2 * ScaleX)
                    ChartY1 = ChannelHgl(CulvNo)
                    If ChartY1 < InvD(CulvNo) Then ChartY1 = InvD(CulvNo)
                    If ChartY1 > HglDown(CulvNo) Then ChartY1 = HglDown(CulvNo)
                    ChartY1 = YCanvas(ChartY1)
                    sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(PD - ScaleX)
                    ChartY2 = ChartY1
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                Else

                    ChartY1 = Ylbase
                    ChartY1 = YCanvas(ChartY1)
                    'MovTo
                    sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

                End If

                CX1 = XCanvas(PD - ScaleX * 0.5)
                CY1 = ChartY1
                CX2 = XCanvas(PD - ScaleX * 0.5)
                ' Unlike the fill, HglDown is used here without the crown cap.
                CY2 = HglDown(CulvNo)   'HW
                CY2 = YCanvas(CY2)
                ChartY2 = CY2
                ChartX2 = XCanvas(PD)
                sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(PU)

                If Jump(CulvNo) = True Then
                    'Yjsta is just above downstream inlet edge or 1/4 height offset at flat slope
                    Rtmp = XCanvas(PD + JumpLocation(CulvNo))
                    ' The jump segment matches the fill's, without the crown-crossing point.
                    ChartY2 = YCanvas(HglJunction2(CulvNo))
                    sData = sData & " L " & Convert.ToString(Rtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    CY2 = YCanvas(CSng(HglJunction1(CulvNo) - SLInv(CulvNo) * JmpLen(CulvNo) * 0.5))
                    ChartY2 = YCanvas(HglJunction1(CulvNo))
                    CX1 = XCanvas(CSng(PD + JumpLocation(CulvNo) + JmpLen(CulvNo) * 0.5))
                    CY1 = YCanvas(HglJunction2(CulvNo))
                    CX2 = CX1
                    Rtmp = XCanvas(PD + JumpLocation(CulvNo) + JmpLen(CulvNo))
                    sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Rtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ' If HglUp is above the crown the line stops at the upstream crown; otherwise
                    ' it follows the same after-jump slope and end curves as the fill.
                    If HglUp(CulvNo) > InvU(CulvNo) + Ph Then
                        ChartY2 = YCanvas(InvU(CulvNo) + Ph)
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    Else
                        tembSlope = (HglUp(CulvNo) - HglJunction1(CulvNo)) / (CulvLength(CulvNo) - JumpLocation(CulvNo) - JmpLen(CulvNo))
                        ChartX2 = XCanvas(PU - ScaleX)
                        ChartY2 = YCanvas(HglUp(CulvNo) - ScaleX * tembSlope)
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        If HglJunction(CulvNo) <= InvU(CulvNo) + Ph Then
                            CX1 = XCanvas(PU)
                            CY1 = YCanvas(HglUp(CulvNo))
                            CX2 = CX1
                            CY2 = YCanvas(HglJunction(CulvNo))
                            ChartX2 = XCanvas(PU + ScaleX)
                            ChartY2 = YCanvas(HglJunction(CulvNo))
                            sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        Else
                            CX1 = XCanvas(PU)
                            CY1 = YCanvas(HglUp(CulvNo))
                            CX2 = CX1
                            CY2 = YCanvas(InvU(CulvNo) + Ph)
                            ChartX2 = XCanvas(PU)
                            ChartY2 = CY2
                            sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                            ChartX2 = XCanvas(PU + ScaleX)
                            ChartY2 = YCanvas(HglJunction(CulvNo))
                            CY1 = ChartY2
                            ' S adds a smooth cubic whose first control point mirrors the previous
                            ' one; CY1 is set to the end level so the line eases into HglJunction
                            ' at PU + ScaleX.
                            sData = sData & " S " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        End If
                    End If
                Else
                    ' With the upstream HGL above the crown, the line runs to HglUp at PU and then
                    ' curves over one step to HglJunction at PU + ScaleX.
                    If HglUp(CulvNo) > InvU(CulvNo) + Ph Then
                        'make line stop at up side of road
                        ChartY2 = YCanvas(HglUp(CulvNo))
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        CX1 = XCanvas(PU + ScaleX * 0.5)
                        CY1 = YCanvas(HglUp(CulvNo))
                        CX2 = CX1
                        CY2 = YCanvas(HglJunction(CulvNo))
                        ChartX2 = XCanvas(PU + ScaleX)
                        ChartY2 = YCanvas(HglJunction(CulvNo))
                        sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    Else
                        'can go into the road and continue
                        'add slope at crossing for down
                        If InlControl(CulvNo) Or HglJunction(CulvNo) > InvU(CulvNo) + Ph Then
                            ' Same slope and sample point as in the matching branch of the fill.
                            tembSlope = (HglUp(CulvNo) - HglDown(CulvNo)) / CulvLength(CulvNo)
                            ChartY2 = YCanvas(HglUp(CulvNo) - ScaleX * tembSlope)
                            ChartX2 = XCanvas(PU - ScaleX)
                            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                            If HglJunction(CulvNo) <= InvU(CulvNo) + Ph Then
                                CX1 = XCanvas(PU)
                                CY1 = YCanvas(HglUp(CulvNo))
                                CX2 = CX1
                                CY2 = YCanvas(HglJunction(CulvNo))
                                ChartX2 = XCanvas(PU + ScaleX)
                                ChartY2 = YCanvas(HglJunction(CulvNo))
                                sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                            Else
                                CX1 = XCanvas(PU)
                                CY1 = YCanvas(HglUp(CulvNo))
                                CX2 = CX1
                                CY2 = YCanvas(InvU(CulvNo) + Ph)
                                ChartX2 = XCanvas(PU)
                                ChartY2 = CY2
                                sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                                ChartX2 = XCanvas(PU + ScaleX)
                                ChartY2 = YCanvas(HglJunction(CulvNo))
                                CY1 = ChartY2
                                sData = sData & " S " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                            End If
                        Else
                            'go to upstream HW line
                            ChartY2 = YCanvas(HglUp(CulvNo) - ScaleX * tembSlope)
                            ChartX2 = XCanvas(PU - ScaleX)
                            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                            CX1 = XCanvas(PU)
                            CY1 = YCanvas(HglUp(CulvNo))
                            CX2 = CX1
                            CY2 = YCanvas(HglJunction(CulvNo))
                            ChartX2 = XCanvas(PU + ScaleX)
                            ChartY2 = YCanvas(HglJunction(CulvNo))
                            sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        End If
                    End If
                End If
                chrWsel.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(chrWsel)
            End If

            'Draw EGLCulv
            If CheckEGLCulv.IsChecked = True Then
                ' The optional energy grade line is dashed in LineColor. It starts at the channel
                ' EGL or at Ylbase and eases to EglDown at PD in the same way as the HGL line.
                chrWsel = New Shapes.Path
                chrWsel.Stroke = LineColor
                chrWsel.StrokeThickness = 1.0
                chrWsel.StrokeDashArray = LineDashArray
                sData = ""
                ChartX1 = XCanvas(PD - ScaleX)
                If StartHG(CulvNo).StartsWith("Channel") Then
                    ChartX1 = XCanvas(PD - 2 * ScaleX)
                    ChartY1 = ChannelEgl(CulvNo) 'just do EG line at channel
                    ChartY1 = YCanvas(ChartY1)
                    sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(PD - ScaleX)
                    ChartY2 = ChartY1
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                Else

                    'roadway face at EG depth
                    ChartY1 = Ylbase
                    ChartY1 = YCanvas(ChartY1)
                    'MovTo
                    sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                End If

                CX1 = XCanvas(PD - ScaleX * 0.5)
                CY1 = ChartY1
                CX2 = XCanvas(PD - ScaleX * 0.5)
                CY2 = EglDown(CulvNo)   'HW
                CY2 = YCanvas(CY2)
                ChartY2 = CY2
                ChartX2 = XCanvas(PD)
                sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(PU)

                'Option EG elevation from low at downstream inlet , up to tailwater
                If Jump(CulvNo) = True Then
                    'Yjsta is just above downstream inlet edge or 1/4 height offset at flat slope
                    Rtmp = XCanvas(PD + JumpLocation(CulvNo))
                    ' Through a jump the EGL is drawn with straight segments: HglJunction2 plus
                    ' its velocity head at the jump start, and HglJunction1 plus its velocity head
                    ' at the jump end.
                    ChartY2 = YCanvas(HglJunction2(CulvNo) + VelocityHeadJunction2(CulvNo))
                    sData = sData & " L " & Convert.ToString(Rtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    ChartY2 = YCanvas(HglJunction1(CulvNo) + VelocityHeadJunction1(CulvNo))
                    Rtmp = XCanvas(PD + JumpLocation(CulvNo) + JmpLen(CulvNo))
                    sData = sData & " L " & Convert.ToString(Rtmp, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ' The slope runs from the energy level after the jump to EglUp over the
                    ' remaining length. The point one ScaleX before PU lies on it, and so does the
                    ' curve's first control point half a step further on. Example: energy 105
                    ' after the jump, EglUp 106, 40 remaining and ScaleX 10 give 105.75 and
                    ' 105.875.
                    tembSlope = (EglUp(CulvNo) - (HglJunction1(CulvNo) + VelocityHeadJunction1(CulvNo))) / (CulvLength(CulvNo) - JumpLocation(CulvNo) - JmpLen(CulvNo))
                    ChartY2 = YCanvas(EglUp(CulvNo) - ScaleX * tembSlope)
                    ChartX2 = XCanvas(PU - ScaleX)

                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    ChartX2 = XCanvas(PU)
                    ChartY2 = YCanvas(EglJunction(CulvNo))
                    CX1 = XCanvas(CSng(PU - ScaleX * 0.5))
                    CX2 = CX1
                    CY1 = YCanvas(EglUp(CulvNo) - ScaleX * tembSlope * 0.5)
                    CY2 = ChartY2
                    sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    'add slope for jumpline forward
                    ChartX2 = XCanvas(PU + ScaleX * 0.5)
                    ' The line then runs level at EglJunction through PU + ScaleX / 2 to PU +
                    ' ScaleX.
                    ChartY2 = YCanvas(EglJunction(CulvNo))
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(PU + ScaleX)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                Else
                    ' With HglUp above the upstream crown, the EGL runs to EglUp at PU and then
                    ' curves over one step to EglJunction.
                    If HglUp(CulvNo) > InvU(CulvNo) + Ph Then
                        'make eg stop at up side of road
                        ChartY2 = YCanvas(EglUp(CulvNo))
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        CX1 = XCanvas(CSng(PU + ScaleX * 0.5))
                        CY1 = YCanvas(EglUp(CulvNo))
                        CX2 = CX1
                        CY2 = YCanvas(EglJunction(CulvNo))
                        ChartX2 = XCanvas(PU + ScaleX)
                        ChartY2 = YCanvas(EglJunction(CulvNo))
                        sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    Else
                        ' With inlet control or a junction above the crown, the EGL goes straight
                        ' along the EglDown-to-EglUp slope to one step before PU, then curves to
                        ' EglJunction at PU; otherwise it goes straight to EglUp at PU. Both then
                        ' go to EglJunction at PU + ScaleX / 2 and on to PU + ScaleX.
                        If InlControl(CulvNo) Or HglJunction(CulvNo) > InvU(CulvNo) + Ph Then
                            tembSlope = (EglUp(CulvNo) - EglDown(CulvNo)) / CulvLength(CulvNo)
                            ChartY2 = YCanvas(EglUp(CulvNo) - ScaleX * tembSlope)
                            ChartX2 = XCanvas(PU - ScaleX)
                            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                            'go to upstream face
                            ChartX2 = XCanvas(PU)
                            ChartY2 = YCanvas(EglJunction(CulvNo))
                            CX1 = XCanvas(PU - ScaleX * 0.5)
                            CX2 = CX1
                            CY1 = YCanvas(EglUp(CulvNo) - ScaleX * tembSlope * 0.5)
                            CY2 = ChartY2
                            sData = sData & " C " & Convert.ToString(CX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(CX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(CY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        Else
                            ChartY2 = YCanvas(EglUp(CulvNo))
                            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        End If
                        'ADD slope at crossing for down
                        ChartX2 = XCanvas(PU + ScaleX * 0.5)
                        ChartY2 = YCanvas(EglJunction(CulvNo))
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                        ChartX2 = XCanvas(PU + ScaleX)
                        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    End If
                End If

                chrWsel.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(chrWsel)

            End If

            'Draw Critical Slope Line Culvert
            If CheckCDLCulv.IsChecked = True Then
                ' The critical-depth line runs straight from PD to PU at CritDepth above invert
                ' plus embedment, so it is parallel to the invert. Example: InvD 100, InvU 101,
                ' CritDepth 1.5 and no embedment give 101.5 to 102.5.
                chrKnot = New Shapes.Path
                chrKnot.Stroke = Media.Brushes.DarkRed
                chrKnot.StrokeThickness = 1.0
                chrKnot.StrokeDashArray = LineDashArray
                sData = ""
                ChartX1 = PD
                ChartY1 = InvD(CulvNo) + DepthOfEmbed + CritDepth(CulvNo)
                sData = " M " & Convert.ToString(XCanvas(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY1), CultureInfo.InvariantCulture)
                ChartX2 = PU
                ChartY2 = InvU(CulvNo) + DepthOfEmbed + CritDepth(CulvNo)
                sData = sData & " L " & Convert.ToString(XCanvas(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(ChartY2), CultureInfo.InvariantCulture)
                chrKnot.Data = Geometry.Parse(sData)
                CanvasCu.Children.Add(chrKnot)
            End If

            'Control Type
            chrText = New Controls.Label
            chrText.IsHitTestVisible = False
            ' The control label sits just right of PU + ScaleX, centred vertically on the
            ' EglJunction level, and is drawn only together with the water profile.
            If InlControl(CulvNo) Then chrText.Content = "Inlet Control" Else chrText.Content = "Outlet Control"
            chrText.Foreground = System.Windows.Media.Brushes.Gray
            chrText.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            chrText.FontSize = 10
            chrText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            wLabel = chrText.DesiredSize
            ChartX1 = XCanvas(PU + ScaleX)
            ChartY1 = YCanvas(EglJunction(CulvNo))
            Canvas.SetLeft(chrText, ChartX1 + 0.01 * wLabel.Width)
            Canvas.SetTop(chrText, ChartY1 - 0.5 * wLabel.Height)
            CanvasCu.Children.Add(chrText)
        End If 'end of Not ErrorHGL for drawing the 3 types of profile lines

    End Sub

End Class
