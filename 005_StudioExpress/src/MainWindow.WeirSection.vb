' Draws one weir, element WrNo of the shared weir arrays, onto CanvasWr as a cross-section looking
' upstream (WeirView 0), a profile along the flow (1) or a plan (2). PlotWrSec first sets data
' bounds from WrType (1 to 6) and the geometry arrays. It then derives tick spacings _scaleX and
' _scaleY, tick counts and padded xMin, xMax, yMin and yMax. Gridlines, structures and water are
' built as path-markup strings whose points pass through XCanvasWr and YCanvasWr. Water is drawn
' from the result arrays at point 0 while WrCurrentCalc holds for the weir, and a rendering
' failure clears those results.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

#Region "Create Weir Graphics"
    ''' <summary>
    ''' Rebuilds the whole drawing on each call, because the canvas is cleared first, so WrNo,
    ''' WeirView and the weir arrays must be set beforehand. Besides its locals, it overwrites
    ''' shared fields: xMin, xMax, yMin, yMax, TotalX, TotalY, BottomY, TopY, XTicks, YTicks,
    ''' _scaleY, sData, and the Span and loop index variables. After the call these fields describe
    ''' this weir's plot.
    ''' </summary>
    Public Sub PlotWrSec()
        ' Depth1 and Depth2 are scratch values reused for unrelated purposes below: the fractional
        ' position of minor gridlines, curve control points, and the centre of the V and round
        ' weirs.
        Dim Elev As Single, Depth1 As Single, Depth2 As Single
        Dim Radius As Single
        ' PathX1 and PathX2 hold the left and right x of the last water or weir outline, so that
        ' the EGL line and the section tailwater band span the same width.
        Dim PathX1 As Single, PathX2 As Single

        ' The dock panel is made visible before anything is measured, so the canvas can report its
        ' laid-out size.
        WrDockPanel.Visibility = Visibility.Visible
        CanvasWr.Children.Clear()

        ' CanvasRatio is read from the canvas size before the resize below, and only when both
        ' dimensions are positive. A canvas not yet laid out leaves the previous ratio unchanged.
        If CanvasWr.ActualHeight > 0.0# And CanvasWr.ActualWidth > 0.0# Then CanvasRatio = CanvasWr.ActualHeight / CanvasWr.ActualWidth

        ' The weir canvas takes the current rendered size of CanvasCh. dRatio, the width over the
        ' height, is derived from these assigned values, not from the canvas's earlier size.
        CanvasWr.Width = CanvasCh.ActualWidth
        CanvasWr.Height = CanvasCh.ActualHeight

        Dim WeirWidth As Single = 0.0!
        Dim WeirDepth As Single = 0.0!
        ' HGLPatternWeir is the opacity of the water fills in all three views. At 0.6, shapes
        ' painted before the water stay visible beneath it.
        Dim HGLPatternWeir As Single = 0.6
        Dim lab As Label
        Dim mSize As Size
        ' Font is the point size shared by the axis labels and the legends; the view captions and
        ' the title use their own larger sizes.
        Dim Font As Double = 12.0#

        Dim dRatio As Double = CanvasWr.Width / CanvasWr.Height
        ' This first Select only chooses data extents and toolbar visibility. The drawing itself
        ' happens in the second Select on WeirView further down.
        Select Case WeirView
            Case 0, 1                 'Section and profile views of weir
                CheckEGLWr.Visibility = Visibility.Visible
                ButWrDatumDn.Visibility = Visibility.Visible
                WrDataumLab.Visibility = Visibility.Visible
                ButWrDatumUp.Visibility = Visibility.Visible

                ' The vertical window for section and profile starts one weir depth below the
                ' crest, shifted by this weir's WryMinAdjust. For example, crest 100, depth 2 and
                ' adjustment -1 give yMin 97.
                yMin = WrCrestEl(WrNo) - WrDepthDia(WrNo) + WryMinAdjust(WrNo)
                xMin = 0.0#
                Select Case WrType(WrNo)
                    Case 1      'Sharp-crested weir section
                        xMax = WrCrestLen(WrNo)
                        yMax = WrCrestEl(WrNo) + WrDepthDia(WrNo)
                    Case 2      'Broad-crested weir section
                        xMax = WrCrestLen(WrNo)
                        ' In profile view only, a broad crest's width is raised to at least four
                        ' weir depths, so crest length 3 with depth 2 becomes 8. The section view
                        ' keeps the crest length.
                        If xMax < WrDepthDia(WrNo) * 4.0! And WeirView = 1 Then xMax = WrDepthDia(WrNo) * 4.0!
                        yMax = WrCrestEl(WrNo) + WrDepthDia(WrNo)
                    Case 3      'Trapezoidal weir section
                        ' The trapezoid's top width is the crest plus one side-slope run on each
                        ' side at full depth. Crest 10, slope 2 and depth 3 give 10 + 2*3*2 = 22.
                        xMax = WrCrestLen(WrNo) + WrSideSlope(WrNo) * WrDepthDia(WrNo) * 2.0!
                        yMax = WrCrestEl(WrNo) + WrDepthDia(WrNo)
                    Case 4      'V-weir section
                        ' The V-notch top width is twice the depth times the tangent of half the
                        ' notch angle. Depth 2 at 90 degrees gives 2 * tan(45°) * 2 = 4.
                        xMax = WrDepthDia(WrNo) * Math.Tan(WrAngle(WrNo) * 0.5 * Math.PI / 180.0#) * 2.0#
                        yMax = WrCrestEl(WrNo) + WrDepthDia(WrNo)

                        ' For the V-weir, the extents are stretched to the canvas aspect before
                        ' scaling. With dRatio 2, width 4 and height 4, 4/2 = 2 is under 4, so
                        ' TotalX becomes 8 and xMax becomes 8. Fix drops any fraction of the
                        ' result.
                        TotalX = xMax : TotalY = yMax - yMin
                        If TotalX / dRatio < TotalY Then
                            TotalX = TotalY * dRatio
                        Else
                            TotalY = TotalX / dRatio
                        End If
                        xMax = Fix(TotalX)
                    Case 5      'Gate weir section
                        xMax = WrCrestLen(WrNo)
                        ' A gate weir's window reaches one depth above the upstream crest and as
                        ' far below the lower crest. Crest 100, upstream crest 102 and depth 2
                        ' give yMax 104 and yMin 100 - (2 + 2) = 96.
                        yMax = WrCrestElUp(WrNo) + WrDepthDia(WrNo)
                        yMin = WrCrestEl(WrNo) - (WrDepthDia(WrNo) + (WrCrestElUp(WrNo) - WrCrestEl(WrNo)))
                    Case 6      'Round weir section
                        ' A round weir's section is one WrDepthDia wide; later code halves this
                        ' value to get the radius of the arc.
                        xMax = WrDepthDia(WrNo)
                        yMax = WrCrestEl(WrNo) + WrDepthDia(WrNo)
                End Select

            Case 2      'Plan view of weir
                ' Plan view hides the EGL check box but collapses the datum buttons and their
                ' label. Hidden keeps the check box's layout space, while Collapsed gives the
                ' buttons' space up.
                CheckEGLWr.Visibility = Visibility.Hidden
                ButWrDatumDn.Visibility = Visibility.Collapsed
                WrDataumLab.Visibility = Visibility.Collapsed
                ButWrDatumUp.Visibility = Visibility.Collapsed

                ' In plan, y runs across the channel from 0, so yMin is 0. The window below is
                ' made square from the structure's width rather than from elevations.
                yMin = 0.0#
                xMin = 0.0#
                Select Case WrType(WrNo)
                    Case 1      'Sharp-crested weir section
                        xMax = WrCrestLen(WrNo)
                        GetScx()
                        ' GetScx is called after xMax holds the structure width and before _scaleX
                        ' is read. Two scale divisions are added and the window is made square, so
                        ' crest 10 with _scaleX 2 gives xMax = yMax = 14.
                        yMax = WrCrestLen(WrNo) + 2.0! * _scaleX    'Enough to align with PC Animation window
                        xMax = yMax
                    Case 2      'Broad-crested weir section
                        yMax = WrCrestLen(WrNo)
                        ' The broad-crested plan is made square from the crest length, raised to
                        ' at least four weir depths. Crest 5 and depth 2 give a window 8 by 8.
                        If yMax < WrDepthDia(WrNo) * 4.0! Then yMax = WrDepthDia(WrNo) * 4.0!
                        xMax = yMax
                    Case 3      'Trapezoidal weir section
                        xMax = WrCrestLen(WrNo) + WrSideSlope(WrNo) * WrDepthDia(WrNo) * 2.0!
                        GetScx()
                        yMax = xMax + 2.0! * _scaleX    'Enough to align with PC Animation window
                        xMax = yMax
                    Case 4      'V-weir section
                        xMax = WrDepthDia(WrNo) * Math.Tan(WrAngle(WrNo) * 0.5 * Math.PI / 180.0#) * 2.0#
                        GetScx()
                        yMax = xMax + 2.0! * _scaleX    'Enough to align with PC Animation window
                        xMax = yMax
                    Case 5      'Gate weir section
                        xMax = WrCrestLen(WrNo)
                        GetScx()
                        yMax = WrCrestLen(WrNo) + 2.0! * _scaleX    'Enough to align with PC Animation window
                        xMax = yMax
                        ' An unset pit length or upstream crest zeroes xMax and yMax, and the guard below
                        ' turns that into NothingToPlot.
                        If WrLenX(WrNo) <= 0.0! Or WrCrestElUp(WrNo) <= 0.0! Then xMax = 0.0# : yMax = 0.0#   'Don't plot if pit not configured
                End Select

                ' The plan window is then stretched to the canvas aspect. A 14 by 14 window with
                ' dRatio 1.5 gives 14/1.5 ≈ 9.3, which is under 14, so TotalX becomes 21 and xMax
                ' becomes Fix(21) = 21.
                TotalX = xMax : TotalY = yMax - yMin
                If TotalX / dRatio < TotalY Then
                    TotalX = TotalY * dRatio
                Else
                    TotalY = TotalX / dRatio
                End If
                xMax = Fix(TotalX)
        End Select

        ' yMaxTemp keeps the unrounded top of the data, so the tick loop further down can stop at
        ' the first gridline above it.
        Dim yMaxTemp As Single = yMax

        ' A zero or negative weir depth, crest elevation or width counts as nothing to draw. The
        ' canvas has already been cleared, and NothingToPlot receives the word Weir before the
        ' method returns.
        If WrDepthDia(WrNo) <= 0.0! Or WrCrestEl(WrNo) <= 0.0! Or xMax <= 0.0# Then
            NothingToPlot("Weir")
            Exit Sub
        End If

        ' Fix(y + 1) - y equals 1 only for a whole positive y. A whole top is kept, and a
        ' fractional one is cut down after adding SIFeetFactor. So 102 stays 102, while 102.3
        ' gives 0.7 and becomes Fix(102.3 + SIFeetFactor).
        If Fix(yMax + 1.0#) - yMax >= 1.0# Then
            yMax = Fix(yMax)
        Else
            yMax = Fix(yMax + 1.0F * SIFeetFactor)
        End If
        yMin = Fix(yMin)

        ' GetScx is called again here, after the bounds are final, and the _scaleX it leaves sets
        ' the horizontal tick spacing for the rest of the method.
        GetScx()
        ' Rounds the width down to whole _scaleX divisions and adds two. Width 10 with _scaleX 2
        ' gives (5 + 2) * 2 = 14.
        xMax = (Fix(xMax / _scaleX) + 2.0#) * _scaleX 'Will result in fitting the largest 'whole' scale division into the width, with some slack

        ' Int floors the division, so XTicks * _scaleX reaches xMax only when the width is an
        ' exact multiple, as 14/2 = 7 is. In that case xMax grows by one division to 16 while
        ' XTicks stays 7.
        XTicks = Int((xMax - xMin) / _scaleX)
        If XTicks * _scaleX >= xMax Then xMax = xMax + _scaleX

        ' An odd count is raised by one, so 7 becomes 8. This puts BeginX + XTicks * _scaleX * 0.5
        ' on a major gridline. That midpoint is the centre of the V and round weirs, the site of
        ' the profile and plan structures, and the zero of the centred x labels.
        If XTicks Mod 2 = 0 Then    'Number must be even
        Else
            XTicks = XTicks + 1
        End If
        YTicks = 6
        If GoMetric Then
            BottomY = CInt(Fix(yMin))
        Else
            BottomY = CInt(Fix(yMin))
        End If
        ' Six vertical divisions are the starting target, and TopY adds a quarter of the data
        ' range as headroom. Bottom 98 and top 102 give TopY 103 and a first _scaleY of Fix(5/6) =
        ' 0.
        TopY = yMax + (yMax - yMin) * 0.25

        _scaleY = Fix((TopY - BottomY) / YTicks)

        'Round with some margin
        Dim ReviseScy As Single = _scaleY : ReviseScy = Fix(_scaleY / 25.0F) * 25.0F
        ' The spacing is cut down to the largest nonzero multiple of 25, or else of 20, 10, 5, 2
        ' or 1. So 37 gives 25, 23 gives 20, 17 gives 10, 7 gives 5 and 3 gives 2. Because _scaleY
        ' was already truncated, only a span under six units reaches the fractional branch.
        If ReviseScy = 0.0F Then
            ReviseScy = Fix(_scaleY / 20.0F) * 20.0F
            If ReviseScy = 0.0F Then
                ReviseScy = Fix(_scaleY / 10.0F) * 10.0F
                If ReviseScy = 0.0F Then
                    ReviseScy = Fix(_scaleY / 5.0F) * 5.0F
                    If ReviseScy = 0.0F Then
                        ReviseScy = Fix(_scaleY / 2.0F) * 2.0F
                        If ReviseScy = 0.0F Then
                            ReviseScy = Fix(_scaleY)
                            If ReviseScy = 0.0F Then
                                ' For spans under six units, the unrounded spacing is used
                                ' instead. 5/6 = 0.83 gives a nonzero Fix(0.83/0.5) * 0.5, and any
                                ' nonzero result here is set to 0.5. A spacing under 0.5 gives
                                ' 0.25.
                                _scaleY = (TopY - BottomY) / YTicks
                                ReviseScy = Fix(_scaleY / 0.5) * 0.5
                                If ReviseScy = 0.0F Then
                                    ReviseScy = 0.25F
                                Else
                                    ReviseScy = 0.5F
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' With the revised spacing the count is recomputed and nudged by one. Span 5 at spacing
        ' 0.5 gives 10; because 98 + 0.5*10 = 103 is not below TopY 103, the count drops to 9. A
        ' sum below TopY adds one instead.
        YTicks = (TopY - BottomY) / ReviseScy

        If BottomY + (ReviseScy * YTicks) < TopY Then
            YTicks = YTicks + 1
        ElseIf BottomY + (ReviseScy * YTicks) >= TopY Then
            YTicks = YTicks - 1
        End If
        _scaleY = ReviseScy

        'Adjust bottom and top data to fit between bottom portion of canvas and top portion above highest Y
        If BottomY + _scaleY * 2.0! <= yMin Then
            ' When two divisions fit between BottomY and yMin, the bottom moves up one step; when
            ' BottomY lies above the data, it moves down one. CInt keeps BottomY whole. For
            ' spacings under 1 the step is (1/s)*s, exactly one unit, so 98 becomes 99.
            If _scaleY < 1.0F Then
                BottomY = CInt(BottomY + (1.0F / _scaleY) * _scaleY)
            Else
                BottomY = CInt(BottomY + _scaleY)
            End If
            YTicks = YTicks - 1
        ElseIf BottomY > yMin Then
            If _scaleY < 1.0F Then
                BottomY = CInt(BottomY - (1.0F / _scaleY) * _scaleY)
            Else
                BottomY = CInt(BottomY - _scaleY)
            End If
            YTicks = YTicks + 1
        End If

        ' Keeps BottomY below the crest. A bottom at or above the crest is lowered by one more
        ' step, of the same size as above.
        If BottomY >= WrCrestEl(WrNo) Then
            If _scaleY < 1.0F Then
                BottomY = CInt(BottomY - (1.0F / _scaleY) * _scaleY)
            Else
                BottomY = CInt(BottomY - _scaleY)
            End If
            YTicks = YTicks + 1
        End If

        ' This loop reassigns YTicks and replaces the counts adjusted above. It takes the first k
        ' from 1 to 20 whose gridline BottomY + k*_scaleY rises above yMaxTemp. For example, 98 +
        ' 0.5*9 = 102.5 > 102 gives 9 and TopY 102.5. If no k qualifies, the loop ends with YTicks
        ' 21 and TopY from k = 20.
        For YTicks = 1 To 20
            TopY = BottomY + _scaleY * YTicks
            If TopY > yMaxTemp Then Exit For
        Next

        ' BeginX is the left end of the tick area. Views 0 to 2 all set xMin to 0 earlier, so
        ' BeginX is 0. In the plan view, MiddleX * 2 and MiddleY * 2 therefore equal the right and
        ' top edges of the tick area.
        BeginX = xMin

        ' The window is padded around the tick area. With BottomY 98, _scaleY 0.5, YTicks 9,
        ' _scaleX 2 and XTicks 8, it becomes yMax 98 + 1.15*4.5 = 103.175, yMin 98 - 0.11*9 =
        ' 97.01, xMax 1.125*16 = 18 and xMin -0.125*16 = -2. The bottom margin is 11% of twice the
        ' tick height.
        yMax = BottomY + 1.15 * (_scaleY * YTicks)
        yMin = BottomY - 0.11 * ((BottomY + 2.0! * (_scaleY * YTicks)) - BottomY)
        xMax = xMin + 1.125 * (_scaleX * XTicks)
        xMin = xMin - 0.125 * (_scaleX * XTicks)

        ' For the V-weir, the padded window is widened on its short side, with the extra split
        ' evenly between both ends. The result has the canvas's aspect ratio, width over height
        ' equal to dRatio.
        If WrType(WrNo) = 4 Then    'V-weir
            Dim yWrangeSave As Single, xWreqWSave As Single, xWrangeSave As Single, yWreqWSave As Single
            If (xMax - xMin) / dRatio >= yMax - yMin Then
                'Fit Y according to X
                yWrangeSave = (yMax - yMin)
                xWreqWSave = (xMax - xMin) / dRatio
                ' For example, a height range of 6 against a required 9 moves each end out by 1.5.
                yMax = yMax + (xWreqWSave - yWrangeSave) * 0.5
                yMin = yMin - (xWreqWSave - yWrangeSave) * 0.5
            Else
                'Fit X according to Y
                xWrangeSave = (xMax - xMin)
                yWreqWSave = (yMax - yMin) * dRatio
                xMax = xMax + (yWreqWSave - xWrangeSave) * 0.5
                xMin = xMin - (yWreqWSave - xWrangeSave) * 0.5

                ' When the widened x range leaves more than two divisions of the tick area unused,
                ' two ticks are added, which keeps XTicks even. The x range is then padded 10% on
                ' either side of the new span.
                If XTicks * _scaleX < xMax - 2.0! * _scaleX Then
                    'At least 2 scales smaller than width, so re-adjust to fit to outer limits
                    XTicks = XTicks + 2
                    xMin = BeginX - 0.1 * (_scaleX * XTicks)
                    xMax = BeginX + 1.1 * (_scaleX * XTicks)
                End If
            End If
        End If

        'Draw minor gridlines
        Dim Minor_Path As New Shapes.Path
        ' sData is a shared string that each shape resets before appending M (move) and L (line)
        ' commands. Coordinates go through Convert.ToString with the invariant culture, so
        ' decimals always use a point. The path markup parser needs this, because commas separate
        ' the numbers.
        sData = ""

        Minor_Path.Stroke = System.Windows.Media.Brushes.LightGray
        Minor_Path.StrokeThickness = 1.0#
        Minor_Path.IsHitTestVisible = False

        ' The number of minor lines per major division scales with the spacing and is capped. A
        ' spacing of 2 gives 4; 5 gives 10, capped to 5; 25 gives 50, halved to 25 and then capped
        ' to 5; 0.5 gives 1. CInt rounds half to even, so 0.25 gives 0 and no minor lines are
        ' drawn.
        Dim MinorTicksPerScy As Single = CInt(_scaleY * 2.0F)
        If MinorTicksPerScy > 10.0F Then MinorTicksPerScy /= 2.0F      'Legibility tweak
        If MinorTicksPerScy >= 10.0F Then MinorTicksPerScy = 5.0F   'Legibility tweak

        ' Minor lines span exactly the tick area, from BeginX to its right end, without the 1%
        ' overhang of the major lines.
        SpanStartX = XCanvasWr(BeginX) : SpanEndX = XCanvasWr(BeginX + XTicks * _scaleX)
        For SharedIndex = 0 To YTicks - 1
            Depth2 = SharedIndex
            ' Depth2 counts in divisions from BottomY. In interval 2 with 4 minor lines it takes
            ' 2.25, 2.5, 2.75 and 3, so the last minor line of each interval lies on the next
            ' major line.
            For SecondaryIndex = 1 To MinorTicksPerScy
                Depth2 += 1.0F / MinorTicksPerScy
                SpanStartY = YCanvasWr(BottomY + Depth2 * _scaleY)
                SpanEndY = SpanStartY
                sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next

        Next SharedIndex

        ' The minor lines are added first, so the major grid and every later shape are painted
        ' over them.
        Minor_Path.Data = Windows.Media.Geometry.Parse(sData)
        CanvasWr.Children.Add(Minor_Path)

        'Draw major gridlines and annotation
        Dim Path As New Shapes.Path

        Dim XLab As Integer = 0
        sData = ""

        Path.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        Path.StrokeThickness = 1.0#
        Path.IsHitTestVisible = False

        ' XTicks + 1 vertical major lines run from 1% of the canvas height below BottomY up to
        ' TopY, each with its value label centred beneath it.
        For SharedIndex = 0 To XTicks
            SpanStartX = XCanvasWr(BeginX + SharedIndex * _scaleX)
            SpanStartY = YCanvasWr(BottomY) + 0.01 * CanvasWr.Height
            SpanEndX = SpanStartX : SpanEndY = YCanvasWr(TopY)

            sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            lab = New Label
            lab.IsHitTestVisible = False
            ' Section labels run one division behind the grid: with _scaleX 2, ticks at 0, 2 and 4
            ' read -2, 0 and 2, so x = _scaleX, where the section outlines leave their upstream
            ' margin, reads 0. Profile and plan labels are centred on the middle tick, so XTicks 8
            ' at _scaleX 2 reads -8 to 8.
            Select Case WeirView
                Case 0
                    Elev = BeginX + (SharedIndex * _scaleX) - XLab - _scaleX
                Case 1, 2
                    Dim WallMidElev As Single = BeginX + (XTicks * _scaleX * 0.5)
                    Elev = (BeginX + (SharedIndex * _scaleX)) - WallMidElev
            End Select
            ' Spacings of 1 or more get whole-number labels, and smaller spacings get one decimal,
            ' so 0.5 steps stay distinct.
            If _scaleX >= 1.0! Then
                lab.Content = Format(Elev, "0")
            Else
                lab.Content = Format(Elev, "0.0")
            End If
            lab.Foreground = System.Windows.Media.Brushes.Black
            lab.FontFamily = New FontFamily("Arial")
            lab.FontSize = Font
            ' Measuring with an unbounded size gives the label's natural DesiredSize, which is
            ' used to centre it under its tick. The labels below use the same pattern.
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            mSize = lab.DesiredSize
            Canvas.SetLeft(lab, SpanStartX - 0.5 * mSize.Width)
            Canvas.SetTop(lab, SpanStartY)
            CanvasWr.Children.Add(lab)
        Next SharedIndex

        Path.Data = Windows.Media.Geometry.Parse(sData)
        CanvasWr.Children.Add(Path)
        lab = New Label
        lab.IsHitTestVisible = False
        lab.Content = "X (" & UnitFeet & ")"
        lab.Foreground = System.Windows.Media.Brushes.Black
        lab.FontFamily = New FontFamily("Arial")
        lab.FontSize = Font
        lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

        mSize = lab.DesiredSize
        ' The x axis title is centred on the right end of the tick area, one label height below
        ' the tick labels.
        SpanStartX = XCanvasWr(BeginX + XTicks * _scaleX * 1.0F)
        SpanStartY = YCanvasWr(BottomY)
        Canvas.SetLeft(lab, SpanStartX - 0.5 * mSize.Width)
        Canvas.SetTop(lab, SpanStartY + 1.1 * mSize.Height)
        CanvasWr.Children.Add(lab)

        If WeirView = 0 Then    'Section
            lab = New Label
            lab.IsHitTestVisible = False
            lab.Content = "Looking upstream"
            lab.Foreground = System.Windows.Media.Brushes.Black
            lab.FontFamily = New FontFamily("Arial Italic")
            lab.FontSize = 10.0#
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            mSize = lab.DesiredSize
            ' The viewing-direction note is aligned with the left end of the tick area, on the
            ' same row as the x axis title.
            SpanStartX = XCanvasWr(BeginX)
            SpanStartY = YCanvasWr(BottomY)
            Canvas.SetLeft(lab, SpanStartX)
            Canvas.SetTop(lab, SpanStartY + 1.1 * mSize.Height)
            CanvasWr.Children.Add(lab)
        End If

        Path = New Shapes.Path
        sData = ""

        Path.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        Path.StrokeThickness = 1.0#
        Path.IsHitTestVisible = False
        ' YTicks + 1 horizontal lines overhang the tick area by 1% of the canvas width on each
        ' side. The left labels give the gridline value, and the right labels give the value
        ' relative to the crest.
        For Y As Integer = 0 To YTicks
            SpanStartX = XCanvasWr(BeginX) - 0.01 * CanvasWr.Width
            SpanEndX = XCanvasWr(BeginX + XTicks * _scaleX) + 0.01 * CanvasWr.Width
            SpanStartY = YCanvasWr(BottomY + (Y * _scaleY))
            SpanEndY = SpanStartY
            sData = sData + " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            lab = New Label

            Select Case WeirView
                Case 0, 1
                    ' Labels are truncated to hundredths, not rounded, before formatting with
                    ' UnitFormat, so 97.456 becomes 97.45. Plan labels count from 0, because the
                    ' plan y axis starts at 0.
                    lab.Content = Format((Fix((BottomY + (Y * _scaleY)) * 100.0F) / 100.0F), UnitFormat)
                Case 2
                    lab.Content = Format((Fix((0.0F + (Y * _scaleY)) * 100.0F) / 100.0F), UnitFormat)
            End Select

            lab.Foreground = System.Windows.Media.Brushes.Black
            lab.FontFamily = New FontFamily("Arial")
            lab.FontSize = Font
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            mSize = lab.DesiredSize
            Canvas.SetLeft(lab, SpanStartX - 1.2 * mSize.Width)
            Canvas.SetTop(lab, SpanStartY - 0.5 * mSize.Height)
            CanvasWr.Children.Add(lab)

            lab = New Label
            lab.IsHitTestVisible = False
            Select Case WeirView
                Case 0, 1
                    ' In section and profile, the right axis reads the height above the crest and
                    ' is negative below it; a gridline at 101.5 with crest 100 shows 1.5. In plan,
                    ' both axes show the same distance.
                    lab.Content = Format((Fix((BottomY + (Y * _scaleY)) * 100.0F) / 100.0F) - WrCrestEl(WrNo), UnitFormat)
                Case 2
                    lab.Content = Format((Fix((0.0F + (Y * _scaleY)) * 100.0F) / 100.0F), UnitFormat)
            End Select

            lab.Foreground = System.Windows.Media.Brushes.Black
            lab.FontFamily = New FontFamily("Arial")
            lab.FontSize = Font
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            mSize = lab.DesiredSize
            Canvas.SetLeft(lab, SpanEndX + 0.01 * CanvasWr.Width)
            Canvas.SetTop(lab, SpanStartY - 0.5 * mSize.Height)
            CanvasWr.Children.Add(lab)
        Next

        Path.Data = Windows.Media.Geometry.Parse(sData)
        CanvasWr.Children.Add(Path)

        lab = New Label
        lab.IsHitTestVisible = False
        Select Case WeirView
            Case 0, 1
                lab.Content = "Elev (" & UnitFeet & ")"
            Case 2
                lab.Content = "Y (" & UnitFeet & ")"
        End Select
        lab.Foreground = System.Windows.Media.Brushes.Black
        lab.FontFamily = New FontFamily("Arial")
        lab.FontSize = Font
        lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mSize = lab.DesiredSize
        ' The left axis title sits left of the gridline overhang, one and a half label heights
        ' above TopY. The right title sits at the right end of the tick area on the same row.
        SpanStartX = XCanvasWr(BeginX) - 0.01 * CanvasWr.Width
        SpanStartY = YCanvasWr(TopY)
        Canvas.SetLeft(lab, SpanStartX - 1.1 * mSize.Width)
        Canvas.SetTop(lab, SpanStartY - 1.5 * mSize.Height)
        CanvasWr.Children.Add(lab)

        lab = New Label
        lab.IsHitTestVisible = False
        Select Case WeirView
            Case 0, 1
                lab.Content = "Depth (" & UnitFeet & ")"
            Case 2
                lab.Content = "Y (" & UnitFeet & ")"
        End Select
        lab.Foreground = System.Windows.Media.Brushes.Black
        lab.FontFamily = New FontFamily("Arial")
        lab.FontSize = Font
        lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

        mSize = lab.DesiredSize
        SpanStartX = XCanvasWr(BeginX + XTicks * _scaleX)
        SpanStartY = YCanvasWr(TopY)
        Canvas.SetLeft(lab, SpanStartX - 0.0F * mSize.Width)
        Canvas.SetTop(lab, SpanStartY - 1.5 * mSize.Height)
        CanvasWr.Children.Add(lab)

        ' This second Select does the drawing for each view. In view 0 the water is drawn first,
        ' and the weir outline is then painted over it at 0.9 opacity.
        Select Case WeirView
            Case 0  'Section
                CheckEGLWr.Visibility = Visibility.Visible
                ButWrDatumDn.Visibility = Visibility.Visible
                WrDataumLab.Visibility = Visibility.Visible
                ButWrDatumUp.Visibility = Visibility.Visible

                ' Water is drawn only when the results for this weir are current. Any exception
                ' while building or parsing the path lands in the Catch below.
                If WrCurrentCalc(WrNo) = True Then
                    Try
                        Dim HGLPath As Shapes.Path = New Shapes.Path
                        HGLPath.Stroke = HGLBrush
                        HGLPath.StrokeThickness = 1.0#
                        HGLPath.Fill = HGLBrush
                        HGLPath.Opacity = HGLPatternWeir
                        HGLPath.IsHitTestVisible = False

                        sData = ""
                        Depth1 = 0.0# : Depth2 = 0.0#
                        Select Case WrType(WrNo)
                            ' Section water for sharp and broad crests is a rectangle over the
                            ' crest, from x = _scaleX to crest length + _scaleX. It reaches from
                            ' the crest up to crest + WrDepth(WrNo, 0), the first computed depth.
                            ' PathX1 and PathX2 keep its ends for the EGL line.
                            Case 1, 2   'Sharp-crested weir, Broad-crested weir section

                                'Upstream HGL
                                SpanStartX = 0.0F + _scaleX : SpanStartY = WrCrestEl(WrNo) + WrDepth(WrNo, 0)
                                sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                PathX1 = SpanStartX
                                SpanEndY = WrCrestEl(WrNo)
                                SpanEndX = SpanStartX
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Weir Section thickness representation
                                SpanEndX = WrCrestLen(WrNo) + _scaleX
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                SpanEndY = SpanStartY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                PathX2 = SpanEndX
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)

                            ' Trapezoid water narrows with the side slopes, its surface starting
                            ' slope*(full depth - depth) in from the bank top. Slope 2, full depth
                            ' 3, depth 1 and _scaleX 2 put the surface start at 2 + 6 - 2 = 6 and
                            ' the crest corner at 8. The far surface end is at 8 + crest + 2.
                            Case 3  'Trapezoidal weir section
                                'Upstream HGL
                                SpanStartX = 0.0F + _scaleX + WrSideSlope(WrNo) * WrDepthDia(WrNo) - WrSideSlope(WrNo) * WrDepth(WrNo, 0)
                                SpanStartY = WrCrestEl(WrNo) + WrDepth(WrNo, 0)
                                sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                PathX1 = SpanStartX
                                SpanEndX = 0.0F + _scaleX + WrSideSlope(WrNo) * WrDepthDia(WrNo)
                                SpanEndY = WrCrestEl(WrNo)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Weir Section thickness representation
                                SpanEndX = 0.0F + _scaleX + WrSideSlope(WrNo) * WrDepthDia(WrNo) + WrCrestLen(WrNo)

                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                SpanEndX = SpanEndX + WrSideSlope(WrNo) * WrDepth(WrNo, 0) : SpanEndY = WrCrestEl(WrNo) + WrDepth(WrNo, 0)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                PathX2 = SpanEndX
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)

                            Case 4  'V-weir section
                                ' V-notch water is a triangle centred on the middle tick, with a
                                ' surface as wide as WrTopWid(WrNo, 0) and its apex on the crest.
                                ' The V outline drawn later puts its apex at the same x.
                                Depth2 = CSng(BeginX + XTicks * _scaleX * 0.5)

                                'Upstream HGL
                                SpanStartX = CSng(Depth2 - WrTopWid(WrNo, 0) * 0.5)
                                SpanStartY = WrDepth(WrNo, 0) + WrCrestEl(WrNo)
                                sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                PathX1 = SpanStartX
                                SpanEndX = Depth2
                                SpanEndY = WrCrestEl(WrNo)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Weir Section thickness representation
                                SpanEndX = CSng(Depth2 + WrTopWid(WrNo, 0) * 0.5)
                                SpanEndY = SpanStartY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                PathX2 = SpanEndX
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)

                            ' Gate water is centred on the crest length. When the surface is above
                            ' the upstream crest WrCrestElUp, the outline drops into a pit WrLenX
                            ' wide, centred at _scaleX + crest/2, down to the lower crest.
                            ' Otherwise it is a block WrLenX wide, starting at the left water edge
                            ' and reaching down to the crest.
                            Case 5  'Gate weir section
                                'Upstream HGL
                                SpanStartX = CSng(0.0F + _scaleX + WrCrestLen(WrNo) * 0.5 - WrTopWid(WrNo, 0) * 0.5)
                                SpanStartY = WrCrestEl(WrNo) + WrDepth(WrNo, 0)
                                sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                PathX1 = SpanStartX
                                If WrDepth(WrNo, 0) + WrCrestEl(WrNo) > WrCrestElUp(WrNo) Then  'Above gate
                                    SpanEndX = SpanStartX
                                    SpanEndY = WrCrestElUp(WrNo)
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                    'Gate Section thickness representation
                                    SpanEndX = CSng(SpanEndX + (WrCrestLen(WrNo) * 0.5 - WrLenX(WrNo) * 0.5))
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndY = WrCrestEl(WrNo)
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndX = SpanEndX + WrLenX(WrNo)
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndY = WrCrestElUp(WrNo)
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndX = SpanStartX + WrTopWid(WrNo, 0)
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndY = SpanStartY
                                    PathX2 = SpanEndX
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                Else
                                    'Weir Section thickness representation
                                    SpanEndX = SpanStartX
                                    SpanEndY = WrCrestEl(WrNo)
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndX = SpanEndX + WrLenX(WrNo)
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    PathX2 = SpanEndX
                                    SpanEndY = SpanStartY
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                End If
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)

                        End Select
                        ' Types with no case above, such as the round weir, leave sData empty at
                        ' this point.
                        HGLPath.Data = Windows.Media.Geometry.Parse(sData)
                        CanvasWr.Children.Add(HGLPath)

                        'EGL
                        If CheckEGLWr.IsChecked = True Then
                            ' The dashed EGL line is drawn level at crest + WrEGL(WrNo, 0) between
                            ' the water edges kept in PathX1 and PathX2. It uses the shared
                            ' LineColor and LineDashArray, which the EGL legend also uses.
                            HGLPath = New Shapes.Path
                            HGLPath.Stroke = LineColor
                            HGLPath.StrokeThickness = 1.0#
                            HGLPath.StrokeDashArray = LineDashArray
                            SpanStartX = PathX1 : SpanStartY = WrCrestEl(WrNo) + WrEGL(WrNo, 0)
                            sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                            SpanEndX = PathX2 : SpanEndY = SpanStartY
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            HGLPath.Data = Windows.Media.Geometry.Parse(sData)
                            CanvasWr.Children.Add(HGLPath)
                        End If

                        'Reset for next scenario
                        sData = "" : PathX1 = 0.0# : PathX2 = 0.0#

                    Catch
                        ' On a failure the user is warned and the results are marked stale. The
                        ' depth, area, velocity, flow, top width and EGL of each point from 0 to
                        ' MaxPts are zeroed, along with WrYc at point 0, and the output grid is
                        ' refreshed. The grid and labels stay, and drawing continues after the
                        ' Catch.
                        Msg = "An error occurred during water surface rendering." & vbCr & _
                        "Please check weir data for integrity."
                        MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK)

                        'Scenario back to factory settings
                        WrCurrentCalc(WrNo) = False
                        For TertiaryIndex = 0 To MaxPts
                            WrDepth(WrNo, TertiaryIndex) = 0.0! : WrArea(WrNo, TertiaryIndex) = 0.0!
                            WrVel(WrNo, TertiaryIndex) = 0.0! : WrQ(WrNo, TertiaryIndex) = 0.0!
                            WrTopWid(WrNo, TertiaryIndex) = 0.0! : WrEGL(WrNo, TertiaryIndex) = 0.0!
                            WrYc(WrNo, 0) = 0.0!
                        Next TertiaryIndex
                        UpdateWrOutputGrid()
                    End Try
                End If

                ' PathX1 and PathX2 are cleared here, so the tailwater band takes its ends from
                ' the weir outline below rather than from the water. The round weir does not set
                ' them, which leaves its band zero wide.
                PathX1 = 0.0# : PathX2 = 0.0#
                Dim PathW As New Shapes.Path
                PathW = New Shapes.Path
                PathW.Stroke = System.Windows.Media.Brushes.Gray
                PathW.StrokeThickness = 2.0#
                PathW.IsHitTestVisible = False

                PathW.Fill = WeirBrush

                ' The structure fill is nearly opaque, so any water fill painted earlier where the
                ' two overlap stays only faintly visible.
                PathW.Opacity = 0.9
                Select Case WrType(WrNo)
                    ' Sharp and broad crests share one section outline traced from the upper left.
                    ' It runs along a _scaleX strip of bank at full height, down to the crest,
                    ' across the crest length and back up. It then adds one more _scaleX of bank
                    ' downstream, clipped to the tick area, drops to BottomY and returns to x = 0.
                    Case 1, 2   'Sharp-crested weir, Broad-crested weir section
                        'Upstream weir
                        SpanStartX = 0.0! : SpanStartY = WrCrestEl(WrNo) + WrDepthDia(WrNo)
                        sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX + _scaleX
                        SpanEndY = WrCrestEl(WrNo) + WrDepthDia(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = WrCrestEl(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Weir Section
                        SpanEndX = WrCrestLen(WrNo) + _scaleX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = SpanStartY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Downstream portion
                        SpanEndX += _scaleX
                        If SpanEndX > BeginX + XTicks * _scaleX Then  'Not wider than canvas
                            SpanEndX = BeginX + XTicks * _scaleX
                        End If
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = BottomY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        ' PathX2 and PathX1 take the downstream and upstream ends of the outline's
                        ' base, so the tailwater band covers its full width.
                        PathX2 = SpanEndX
                        SpanEndX = SpanStartX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        PathX1 = SpanEndX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                    ' The trapezoid outline adds a sloping bank on each side of the crest, each
                    ' running slope * full depth horizontally. With _scaleX 2, slope 2 and depth
                    ' 3, the crest starts at x = 8.
                    Case 3  'Trapezoidal weir section
                        'Upstream weir
                        SpanStartX = 0.0! : SpanStartY = WrCrestEl(WrNo) + WrDepthDia(WrNo)
                        sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX + _scaleX
                        SpanEndY = WrCrestEl(WrNo) + WrDepthDia(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanEndX + WrSideSlope(WrNo) * WrDepthDia(WrNo)
                        SpanEndY = WrCrestEl(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Weir Section
                        SpanEndX = SpanEndX + WrCrestLen(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = SpanStartY
                        SpanEndX = SpanEndX + WrSideSlope(WrNo) * WrDepthDia(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Downstream portion
                        SpanEndX += _scaleX
                        If SpanEndX > BeginX + XTicks * _scaleX Then  'Not wider than canvas
                            SpanEndX = BeginX + XTicks * _scaleX
                        End If
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = BottomY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        PathX2 = SpanEndX
                        SpanEndX = SpanStartX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        PathX1 = SpanEndX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                    Case 4  'V-weir section
                        ' Depth1 is the notch's half top width at full depth, and Depth2 is the
                        ' middle tick less _scaleX. Adding Temp1 and _scaleX places the left notch
                        ' edge at middle - Depth1 and the apex on the middle tick itself.
                        Depth1 = WrDepthDia(WrNo) * Math.Tan(WrAngle(WrNo) * 0.5 * Math.PI / 180.0#)
                        Depth2 = BeginX + XTicks * _scaleX * 0.5 - _scaleX     'Centre of V->added scale for upstream offset
                        Dim Temp1 = Depth2 - Depth1

                        'Upstream weir
                        SpanStartX = 0.0! : SpanStartY = WrCrestEl(WrNo) + WrDepthDia(WrNo)
                        sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX + _scaleX + Temp1
                        SpanEndY = SpanStartY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Weir Section
                        SpanEndX = SpanEndX + Depth1
                        SpanEndY = WrCrestEl(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanEndX + Depth1
                        SpanEndY = SpanStartY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Downstream portion
                        SpanEndX = BeginX + XTicks * _scaleX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = BottomY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        PathX2 = SpanEndX
                        SpanEndX = SpanStartX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        PathX1 = SpanEndX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                    ' The gate outline steps from the upstream crest down into a pit WrLenX wide,
                    ' centred over the crest length, down to the lower crest WrCrestEl, and back
                    ' up. It then finishes the crest length at the upstream crest level before the
                    ' bank. With crest 10, pit 4 and _scaleX 2, the pit runs from 5 to 9 and the
                    ' crest ends at 12.
                    Case 5  'Gate weir section
                        'Upstream weir
                        SpanStartX = 0.0! : SpanStartY = WrCrestElUp(WrNo) + WrDepthDia(WrNo)
                        sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX + _scaleX
                        SpanEndY = WrCrestElUp(WrNo) + WrDepthDia(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = WrCrestElUp(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Gate pit
                        SpanEndX = CSng(SpanEndX + WrCrestLen(WrNo) * 0.5 - WrLenX(WrNo) * 0.5)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = WrCrestEl(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanEndX + WrLenX(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = WrCrestElUp(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Weir Section
                        SpanEndX = SpanStartX + _scaleX + WrCrestLen(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = WrCrestElUp(WrNo) + WrDepthDia(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Downstream portion
                        SpanEndX += _scaleX
                        If SpanEndX > BeginX + XTicks * _scaleX Then  'Not wider than canvas
                            SpanEndX = BeginX + XTicks * _scaleX
                        End If
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = BottomY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        PathX2 = SpanEndX
                        SpanEndX = SpanStartX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        PathX1 = SpanEndX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                    Case 6  'Round weir section
                        ' The round weir is drawn as the lower half of a circle one WrDepthDia
                        ' across, with its lowest point on the crest. The circle is centred on the
                        ' middle tick, because TempV + _scaleX equals middle - radius.
                        Dim WeirRad As Single = WrDepthDia(WrNo) * 0.5
                        Depth2 = BeginX + XTicks * _scaleX * 0.5 - _scaleX     'Centre->added for upstream offset
                        Dim TempV As Single = Depth2 - WeirRad
                        Dim rArrayX(), rArrayY() As Single, nCoord As Integer = 30, AngR As Double, Incr As Double
                        ReDim rArrayX(nCoord), rArrayY(nCoord)
                        Elev = WrCrestEl(WrNo)
                        Radius = WrDepthDia(WrNo) * 0.5
                        SharedIndex = -1 : Incr = Math.PI / nCoord
                        ' AngR sweeps from pi to 2 pi in 30 steps, so cos runs from -1 to 1 and
                        ' sin from 0 to -1 and back to 0. Thus x goes from 0 to 2R, and y goes
                        ' from crest + R down to the crest at 3pi/2 and back. With radius 1 and
                        ' crest 100, the points run (0,101), (1,100), (2,101).
                        For AngR = Math.PI To Math.PI * 2 Step Incr
                            SharedIndex = SharedIndex + 1
                            ' The index test keeps writes within the 31 slots, 0 to 30, created by
                            ' ReDim, should the floating-point sweep produce an extra angle.
                            If Not (SharedIndex > nCoord) Then
                                rArrayX(SharedIndex) = Radius * Math.Cos(AngR) + Radius
                                rArrayY(SharedIndex) = Radius * Math.Sin(AngR) + Elev + Radius
                            End If
                        Next

                        'Upstream weir
                        SpanStartX = 0.0! : SpanStartY = WrCrestEl(WrNo) + WrDepthDia(WrNo) * 0.5
                        ' The round outline starts at mid-circle height, runs to the left edge of
                        ' the circle and follows the arc. It then closes through the right end of
                        ' the tick area and BottomY.
                        sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX + _scaleX + TempV
                        SpanEndY = SpanStartY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Weir Section
                        SpanEndX = rArrayX(0) + _scaleX + TempV
                        SpanEndY = rArrayY(0) : sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        For SharedIndex = 1 To nCoord
                            SpanEndX = rArrayX(SharedIndex) + _scaleX + TempV
                            SpanEndY = rArrayY(SharedIndex)
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        Next

                        'Downstream portion
                        SpanEndX = BeginX + XTicks * _scaleX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = BottomY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                End Select
                ' The weir outline is added after the section water and before the tailwater band,
                ' so the band paints over the structure's base.
                PathW.Data = Windows.Media.Geometry.Parse(sData)
                CanvasWr.Children.Add(PathW)


                ' The tailwater band is drawn only when WrTw rises above BottomY. It spans PathX1
                ' to PathX2, from the tailwater level down to BottomY, at half opacity, and
                ' carries a tooltip.
                If WrTw(WrNo) > BottomY Then
                    SpanStartX = PathX1 : SpanEndX = PathX2

                    'Tailwater shading
                    Dim PathS As New Shapes.Path
                    PathS.ToolTip = "Tailwater"
                    PathS.Stroke = HGLBrush
                    PathS.Fill = HGLBrush
                    PathS.StrokeThickness = 0.0#
                    PathS.Opacity = 0.5
                    sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(WrTw(WrNo)), CultureInfo.InvariantCulture)
                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(WrTw(WrNo)), CultureInfo.InvariantCulture)
                    SpanEndY = BottomY
                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                    PathS.Data = Windows.Media.Geometry.Parse(sData)
                    CanvasWr.Children.Add(PathS)
                End If

            ' The profile view shows the weir as a wall on the middle tick, with flow from left to
            ' right. The upstream pool is level at crest + depth, and a falling curve shapes the
            ' downstream side.
            Case 1  'Profile view of weir structure
                CheckEGLWr.Visibility = Visibility.Visible
                ButWrDatumDn.Visibility = Visibility.Visible
                WrDataumLab.Visibility = Visibility.Visible
                ButWrDatumUp.Visibility = Visibility.Visible

                ' The drawn wall width comes from the first computed depth. WeirThickness is
                ' WrDepth(WrNo, 0) and the wall is HalfThick wide, so depth 0.5 gives a 0.25-wide
                ' wall centred on MiddleX. With no depth computed, the wall is a quarter of the
                ' weir depth wide.
                Dim WeirThickness As Single = WrDepth(WrNo, 0)
                Dim HalfThick As Single = WeirThickness / 2.0!
                Dim MiddleX As Single = CSng(BeginX + XTicks * _scaleX * 0.5)
                Dim Identical As Boolean = False
                Dim Higher As Boolean = False
                Dim TempWL As Single = BottomY
                sData = ""

                Select Case WrType(WrNo)
                    Case 1, 3, 4, 5  'Sharp-crested weir, Trapezoidal weir, V-weir, Gate weir section

                        If WeirThickness = 0.0# Then
                            WeirThickness = WrDepthDia(WrNo)
                            HalfThick = WeirThickness / 4.0!
                        End If

                        Dim WeirPath As Shapes.Path = New Shapes.Path
                        WeirPath.ToolTip = "Sharp-crested weir structure"
                        If WrDepth(WrNo, 0) > 0.0! Then
                            ' The tooltip converts HalfThick, the drawn width, with InchesPerFt; a
                            ' HalfThick of 0.25 and an InchesPerFt of 12 would read 3.
                            WeirPath.ToolTip = WeirPath.ToolTip & vbCr & "Maximum thickness at this depth = " & Format(HalfThick * InchesPerFt, "0.#") & " (" & UnitIn & ")"
                        End If
                        WeirPath.Stroke = System.Windows.Media.Brushes.Gray
                        WeirPath.StrokeThickness = 1.0#
                        WeirPath.Fill = WeirBrush
                        ' This first wall piece spans from the crest up to one weir depth above
                        ' the crest, or above the upstream crest for a gate. It is painted before
                        ' the water, so the semi-transparent fill lies over it. The part below the
                        ' crest is drawn after the water.
                        SpanStartX = MiddleX - HalfThick * 0.5
                        Select Case WrType(WrNo)
                            Case 5 'Gate weir
                                SpanStartY = WrCrestElUp(WrNo) + WrDepthDia(WrNo)
                            Case Else
                                SpanStartY = WrCrestEl(WrNo) + WrDepthDia(WrNo)
                        End Select
                        sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX
                        SpanEndY = WrCrestEl(WrNo)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        SpanEndX += HalfThick
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = SpanStartY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        WeirPath.Data = Windows.Media.Geometry.Parse(sData)
                        CanvasWr.Children.Add(WeirPath)
                        ' For a gate, a short line across the wall marks the upstream crest
                        ' WrCrestElUp.
                        If WrType(WrNo) = 5 Then    'Gate weir
                            'Lower adjustment for gate weir
                            WeirPath = New Shapes.Path
                            WeirPath.Stroke = System.Windows.Media.Brushes.Gray
                            WeirPath.StrokeThickness = 1.0#
                            SpanStartX = MiddleX - HalfThick * 0.5
                            SpanStartY = WrCrestElUp(WrNo)
                            sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                            SpanEndX = SpanStartX + HalfThick
                            SpanEndY = SpanStartY
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            WeirPath.Data = Windows.Media.Geometry.Parse(sData)
                            CanvasWr.Children.Add(WeirPath)
                        End If

                        'HGL
                        If WrQ(WrNo, 0) > 0.0! And WrCurrentCalc(WrNo) = True Then
                            ' YcLoc starts as the crest's height above BottomY, and TempWL starts
                            ' at BottomY. A tailwater between BottomY and the crest makes YcLoc
                            ' the crest's height above the tailwater and sets TempWL to the
                            ' tailwater. A tailwater above the crest makes YcLoc the difference
                            ' crest + depth - tailwater and sets Higher. Without tailwater, the
                            ' falling curve ends at the plot floor.
                            Dim YcLoc As Single = WrCrestEl(WrNo) - BottomY
                            If WrTw(WrNo) > BottomY And WrTw(WrNo) <= WrCrestEl(WrNo) Then
                                YcLoc = WrCrestEl(WrNo) - WrTw(WrNo)        'Replace Yc with Tw location
                                Identical = True        'Hydraulic jump may occur
                                Higher = False
                                TempWL = WrTw(WrNo)

                            ElseIf WrTw(WrNo) > WrCrestEl(WrNo) Then
                                YcLoc = WrCrestEl(WrNo) + WrDepth(WrNo, 0) - WrTw(WrNo)        'Replace Yc with Tw location
                                Identical = True        'Hydraulic jump may occur
                                Higher = True
                                TempWL = WrTw(WrNo)
                            End If

                            ' The upper fall height is YcLoc + depth and the lower is YcLoc. Both
                            ' are clamped at 0, so the square roots below stay real.
                            Dim HGL As Single = YcLoc + WrDepth(WrNo, 0)      'Raise Yn upwards
                            Dim EGL As Single = YcLoc       'Raise Yc upwards

                            If HGL < 0.0# Then HGL = 0.0#
                            If EGL < 0.0# Then EGL = 0.0#

                            Dim vHead As Single, vHead1 As Single, vHead2 As Single

                            ' sqrt(2h/g) is the time to fall a height h, and multiplying it by the
                            ' velocity gives a horizontal throw. With h 4.9 and Gravity 9.8 the
                            ' time is 1, so velocity 3 puts the upper edge of the falling sheet 3
                            ' units past the wall. vHead2 gives the same for the lower edge.
                            vHead = (2.0F / Gravity * HGL) ^ 0.5!
                            vHead1 = WrVel(WrNo, 0) * vHead

                            vHead = (2.0F / Gravity * EGL) ^ 0.5F
                            vHead2 = WrVel(WrNo, 0) * vHead

                            Dim HGLPath As Shapes.Path = New Shapes.Path
                            HGLPath.Stroke = HGLBrush
                            HGLPath.StrokeThickness = 0.0#
                            HGLPath.Fill = HGLBrush
                            HGLPath.Opacity = HGLPatternWeir

                            sData = ""
                            ' The fill starts at the upstream water surface at x = 0 and runs
                            ' level to the wall centre before the downstream curve.
                            SpanStartX = 0.0!
                            SpanStartY = WrCrestEl(WrNo) + WrDepth(WrNo, 0)
                            sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                            SpanEndX = MiddleX
                            SpanEndY = SpanStartY
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                            If Higher = True Then   'Total Yn is higher than Tw
                                'Differentiating Yn from EGL to produce part no change in HGL area, but a change in EGL area
                                Depth1 = CSng(SpanEndX + YcLoc + HalfThick * 0.5)
                                ' With tailwater above the crest, a cubic curve eases the surface
                                ' down to the tailwater level. Its first control point sits YcLoc
                                ' past the wall, capped at MiddleX plus a quarter of the right
                                ' edge's x. The end point sits twice that distance past the wall,
                                ' capped at the right edge.
                                If Depth1 > MiddleX + (BeginX + XTicks * _scaleX) * 0.25 Then Depth1 = CSng(MiddleX + (BeginX + XTicks * _scaleX) * 0.25)
                                Depth2 = SpanStartY

                                Dim TempXH As Single = Depth1
                                Dim TempYH As Single = TempWL
                                SpanEndX = CSng(SpanEndX + YcLoc * 2.0! + HalfThick * 0.5)
                                If SpanEndX > BeginX + XTicks * _scaleX Then
                                    SpanEndX = BeginX + XTicks * _scaleX
                                End If
                                SpanEndY = TempWL

                                sData = sData + " C " & Convert.ToString(XCanvasWr(Depth1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(Depth2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasWr(TempXH), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(TempYH), CultureInfo.InvariantCulture) & "," & _
                                Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Complete tail
                                SpanEndX = BeginX + XTicks * _scaleX
                                SpanEndY = TempWL
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                SpanEndY = BottomY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                SpanEndX = MiddleX + HalfThick * 0.5
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                SpanEndY = WrCrestEl(WrNo)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            Else
                                ' Otherwise a quadratic curve drops from the surface level to
                                ' TempWL. Its control point lies three quarters along the throw
                                ' vHead1, and the curve ends vHead1 past the downstream face.
                                Depth1 = CSng(SpanEndX + vHead1 * 0.75 + HalfThick * 0.5)
                                Depth2 = SpanStartY
                                SpanEndX = CSng(SpanEndX + vHead1 + HalfThick * 0.5)
                                SpanEndY = TempWL
                                sData = sData + " Q " & Convert.ToString(XCanvasWr(Depth1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(Depth2), CultureInfo.InvariantCulture) & "," & _
                                Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            End If

                            ' With tailwater at or below the crest, the fill adds a block of
                            ' tailwater at TempWL, from the right edge back to the downstream
                            ' face, before the lower edge is traced.
                            If Identical = True And Higher = False Then
                                'Second part of tailwater for timing analysis
                                SpanEndX = BeginX + XTicks * _scaleX
                                SpanEndY = TempWL
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                SpanEndY = BottomY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                SpanEndY = TempWL
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            End If

                            ' Without Higher set, the underside of the falling sheet is traced
                            ' back. The path runs out to vHead2 past the wall at the current
                            ' level, then follows a quadratic curve up to the downstream face at
                            ' the crest.
                            If Higher = False Then
                                'HGL downstream of weir
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5 + vHead2)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'HGL with curvature as there is specified Yc
                                Depth1 = CSng(MiddleX + HalfThick * 0.5 + vHead2 * 0.75)
                                Depth2 = WrCrestEl(WrNo)
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                SpanEndY = WrCrestEl(WrNo)
                                sData = sData + " Q " & Convert.ToString(XCanvasWr(Depth1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(Depth2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            End If

                            'Complete weir
                            SpanEndX = CSng(MiddleX - HalfThick * 0.5)
                            ' The fill closes down the upstream wall face to BottomY and back to x
                            ' = 0, so the upstream pool is included in the same shape.
                            SpanEndY = WrCrestEl(WrNo)
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            SpanEndY = BottomY
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            SpanEndX = 0.0!
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                            HGLPath.Data = Windows.Media.Geometry.Parse(sData)
                            CanvasWr.Children.Add(HGLPath)
                        ElseIf WrCurrentCalc(WrNo) = True And WrTw(WrNo) > BottomY And WrCrestEl(WrNo) + WrDepth(WrNo, 0) <= WrTw(WrNo) Then
                            'Tail water
                            Dim TailPath As Shapes.Path = New Shapes.Path
                            ' This branch runs when the results are current but the flow is not
                            ' positive and the tailwater reaches crest + depth. The whole width is
                            ' then filled level at the tailwater.
                            TailPath.Stroke = HGLBrush
                            TailPath.StrokeThickness = 0.0#
                            TailPath.Fill = HGLBrush
                            TailPath.Opacity = HGLPatternWeir

                            sData = ""
                            SpanStartX = 0.0!

                            SpanStartY = WrTw(WrNo)
                            sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)

                            SpanEndX = BeginX + XTicks * _scaleX
                            SpanEndY = SpanStartY
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            SpanEndY = BottomY
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            SpanEndX = SpanStartX
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                            TailPath.Data = Windows.Media.Geometry.Parse(sData)
                            CanvasWr.Children.Add(TailPath)
                        End If

                        ' The wall below the crest is painted last at full opacity and covers the
                        ' water fill where the two overlap.
                        WeirPath = New Shapes.Path
                        WeirPath.ToolTip = "Sharp-crested weir structure"
                        If WrDepth(WrNo, 0) > 0.0! Then
                            WeirPath.ToolTip = WeirPath.ToolTip & vbCr & "Maximum thickness at this depth = " & Format(HalfThick * InchesPerFt, "0.#") & " (" & UnitIn & ")"
                        End If
                        WeirPath.Stroke = System.Windows.Media.Brushes.Gray
                        WeirPath.StrokeThickness = 1.0#
                        WeirPath.Fill = WeirBrush
                        WeirPath.Opacity = 1.0#
                        SpanStartX = MiddleX - HalfThick * 0.5
                        SpanStartY = WrCrestEl(WrNo)
                        sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX
                        SpanEndY = BottomY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX += HalfThick
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = SpanStartY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        WeirPath.Data = Windows.Media.Geometry.Parse(sData)
                        CanvasWr.Children.Add(WeirPath)

                    Case 2  'Broad-crested weir section
                        If WeirThickness = 0.0# Then WeirThickness = WrDepthDia(WrNo)
                        ' For broad crests the drawn width is twice the first depth, or twice the
                        ' weir depth when no depth has been computed. The tooltip reports this
                        ' width in inches.
                        HalfThick = WeirThickness * 2.0F    'Fit screen

                        'HGL
                        If WrQ(WrNo, 0) > 0.0! And WrCurrentCalc(WrNo) = True Then
                            Try
                                Dim YcLoc As Single = WrCrestEl(WrNo) - BottomY
                                If WrTw(WrNo) > BottomY And WrTw(WrNo) <= WrCrestEl(WrNo) Then
                                    YcLoc = WrCrestEl(WrNo) - WrTw(WrNo)        'Replace Yc with Tw location
                                    Identical = True        'Hydraulic jump may occur
                                    Higher = False
                                    TempWL = WrTw(WrNo)
                                ElseIf WrTw(WrNo) > WrCrestEl(WrNo) Then
                                    YcLoc = WrCrestEl(WrNo) + WrDepth(WrNo, 0) - WrTw(WrNo)        'Replace Yc with Tw location
                                    Identical = True        'Hydraulic jump may occur
                                    Higher = True
                                    TempWL = WrTw(WrNo)
                                End If

                                ' Here the upper fall height uses the critical depth WrYc instead
                                ' of the depth. VelF = sqrt(g * Yc) replaces the computed
                                ' velocity, so Yc 0.4 with Gravity 9.8 gives 1.98.
                                Dim HGL As Single = YcLoc + WrYc(WrNo, 0)      'Raise Yn upwards
                                Dim EGL As Single = YcLoc       'Raise Yc upwards
                                Dim VelF As Single, vHead As Single, vHead1 As Single, vHead2 As Single
                                Dim CtrlX As Single, CtrlY As Single

                                VelF = Math.Sqrt(Gravity * WrYc(WrNo, 0))
                                vHead = (2.0F / Gravity * HGL) ^ 0.5!
                                vHead1 = VelF * vHead

                                vHead = (2.0F / Gravity * EGL) ^ 0.5F
                                vHead2 = VelF * vHead

                                Dim HGLPath As Shapes.Path = New Shapes.Path
                                HGLPath.Stroke = HGLBrush
                                HGLPath.StrokeThickness = 0.0#
                                HGLPath.Fill = HGLBrush
                                HGLPath.Opacity = HGLPatternWeir

                                sData = ""
                                SpanStartX = 0.0!
                                SpanStartY = WrCrestEl(WrNo) + WrDepth(WrNo, 0)
                                sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                ' The upstream pool stays level until half a crest width before
                                ' the body. A cubic curve then brings the surface down to crest +
                                ' Yc at the centre, and the surface runs level from there to the
                                ' downstream edge.
                                SpanEndX = MiddleX - HalfThick * 1.0F 'Upstream HGL value
                                SpanEndY = SpanStartY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                Depth1 = CSng(MiddleX - HalfThick * 0.5) : Depth2 = SpanStartY
                                CtrlX = Depth1 : CtrlY = WrCrestEl(WrNo) + WrYc(WrNo, 0)
                                SpanEndX = MiddleX : SpanEndY = CtrlY
                                sData = sData + " C " & Convert.ToString(XCanvasWr(Depth1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(Depth2), CultureInfo.InvariantCulture) & "," & _
                                Convert.ToString(XCanvasWr(CtrlX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(CtrlY), CultureInfo.InvariantCulture) & "," & _
                                Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                ' The branches after this point mirror the sharp-crested case,
                                ' measured from the downstream crest edge. The control height
                                ' starts at crest + Yc instead of the upstream level.
                                If Higher = True Then
                                    'Differentiating Yn from EGL to produce part no change in HGL area, but a change in EGL area
                                    Depth1 = CSng(MiddleX + YcLoc + HalfThick * 0.5)
                                    If Depth1 > MiddleX + (BeginX + XTicks * _scaleX) * 0.25 Then Depth1 = CSng(MiddleX + (BeginX + XTicks * _scaleX) * 0.25)
                                    Depth2 = WrCrestEl(WrNo) + WrYc(WrNo, 0)

                                    CtrlX = Depth1
                                    CtrlY = TempWL

                                    SpanEndX = CSng(MiddleX + HalfThick * 0.5 + YcLoc * 2.0!)
                                    If SpanEndX > BeginX + XTicks * _scaleX Then
                                        SpanEndX = BeginX + XTicks * _scaleX
                                    End If
                                    SpanEndY = TempWL

                                    sData = sData + " C " & Convert.ToString(XCanvasWr(Depth1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(Depth2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasWr(CtrlX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(CtrlY), CultureInfo.InvariantCulture) & "," & _
                                    Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                    'Complete tail
                                    SpanEndX = BeginX + XTicks * _scaleX
                                    SpanEndY = TempWL
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndY = BottomY
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndX = MiddleX + HalfThick * 0.5
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndY = WrCrestEl(WrNo)
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                Else
                                    Depth1 = CSng(MiddleX + vHead1 * 0.75 + HalfThick * 0.5)
                                    Depth2 = WrCrestEl(WrNo) + WrYc(WrNo, 0)
                                    SpanEndX = CSng(MiddleX + vHead1 + HalfThick * 0.5)
                                    SpanEndY = TempWL
                                    sData = sData + " Q " & Convert.ToString(XCanvasWr(Depth1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(Depth2), CultureInfo.InvariantCulture) & "," & _
                                    Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                End If

                                If Identical = True And Higher = False Then
                                    'Second part of tailwater for timing analysis
                                    SpanEndX = BeginX + XTicks * _scaleX
                                    SpanEndY = TempWL
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndY = BottomY
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                    SpanEndY = TempWL
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                End If

                                If Higher = False Then
                                    'HGL downstream of weir
                                    SpanEndX = CSng(MiddleX + HalfThick * 0.5 + vHead2)
                                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                    'HGL with curvature as there is specified Yc
                                    Depth1 = CSng(MiddleX + HalfThick * 0.5 + vHead2 * 0.75)
                                    Depth2 = WrCrestEl(WrNo)
                                    SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                    SpanEndY = WrCrestEl(WrNo)
                                    sData = sData + " Q " & Convert.ToString(XCanvasWr(Depth1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(Depth2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                End If

                                'Complete weir
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                ' The fill closes straight down from the downstream crest edge to
                                ' BottomY and back to x = 0. The crest body painted next covers
                                ' the part beneath the crest.
                                SpanEndY = BottomY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                SpanEndX = SpanStartX
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                HGLPath.Data = Windows.Media.Geometry.Parse(sData)
                                CanvasWr.Children.Add(HGLPath)
                            Catch
                                Msg = "An error occurred during water surface rendering." & vbCr & _
                                "Please check weir data for integrity."
                                MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK)

                                'Scenario back to factory settings
                                WrCurrentCalc(WrNo) = False
                                For TertiaryIndex = 0 To MaxPts
                                    WrDepth(WrNo, TertiaryIndex) = 0.0! : WrArea(WrNo, TertiaryIndex) = 0.0!
                                    WrVel(WrNo, TertiaryIndex) = 0.0! : WrQ(WrNo, TertiaryIndex) = 0.0!
                                    WrTopWid(WrNo, TertiaryIndex) = 0.0! : WrEGL(WrNo, TertiaryIndex) = 0.0!
                                    WrYc(WrNo, 0) = 0.0!
                                Next TertiaryIndex
                                UpdateWrOutputGrid()
                            End Try
                        End If

                        Dim WeirPath As Shapes.Path = New Shapes.Path
                        WeirPath.ToolTip = "Broad-crested weir structure"
                        If WrDepth(WrNo, 0) > 0.0! Then
                            WeirPath.ToolTip = WeirPath.ToolTip & vbCr & "Minimum thickness at this depth = " & Format(HalfThick * InchesPerFt, "0.#") & " (" & UnitIn & ")"
                        End If
                        WeirPath.Stroke = System.Windows.Media.Brushes.Gray
                        WeirPath.StrokeThickness = 1.0#
                        WeirPath.Fill = WeirBrush
                        WeirPath.Opacity = 1.0#
                        SpanStartX = MiddleX - HalfThick * 0.5
                        SpanStartY = BottomY
                        sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)

                        SpanEndX = SpanStartX
                        ' The body's upstream nose starts below the crest, by half the depth, or
                        ' by a quarter of the crest's height above BottomY when no depth is
                        ' computed. A quadratic curve then rounds it onto the crest a quarter of
                        ' the width in.
                        If WrDepth(WrNo, 0) = 0.0! Then
                            SpanEndY = WrCrestEl(WrNo) - (WrCrestEl(WrNo) - BottomY) * 0.25
                        Else
                            SpanEndY = WrCrestEl(WrNo) - (WrDepth(WrNo, 0) * 0.5)
                        End If
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        Depth1 = SpanEndX
                        Depth2 = WrCrestEl(WrNo)
                        SpanEndX = SpanEndX + HalfThick * 0.25
                        SpanEndY = WrCrestEl(WrNo)
                        sData = sData + " Q " & Convert.ToString(XCanvasWr(Depth1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(Depth2), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = BottomY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        WeirPath.Data = Windows.Media.Geometry.Parse(sData)
                        CanvasWr.Children.Add(WeirPath)
                End Select

                If CheckEGLWr.IsChecked = True Then
                    Path = New Shapes.Path
                    Path.Stroke = LineColor
                    Path.StrokeThickness = 1.0#
                    Path.StrokeDashArray = LineDashArray
                    SpanStartX = 0.0!
                    SpanStartY = WrCrestEl(WrNo) + WrEGL(WrNo, 0)
                    sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                    ' The profile EGL runs level from x = 0 to the wall centre, or to the
                    ' downstream edge of a broad crest.
                    If WrType(WrNo) = 2 Then
                        SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                    Else
                        SpanEndX = MiddleX
                    End If
                    SpanEndY = SpanStartY
                    sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                    Path.Data = Windows.Media.Geometry.Parse(sData)
                    CanvasWr.Children.Add(Path)
                End If

            ' The plan view looks down on the channel, with x along the flow and y across it from
            ' 0 to YTicks * _scaleY. The structure is a strip HalfThick wide on the middle tick,
            ' spanning the whole y range.
            Case 2  'Plan view of weir structure
                Dim WeirThickness As Single = WrDepth(WrNo, 0)
                Dim HalfThick As Single = WeirThickness / 2.0!
                Dim Identical As Boolean = False
                Dim Higher As Boolean = False
                Dim OffsetX As Single = 0.0!
                Dim OffsetY As Single = 0.0!
                Dim MiddleX As Single = CSng(BeginX + XTicks * _scaleX * 0.5)
                ' MiddleY is the channel centreline. The crest-end marks below are placed
                ' symmetrically about it.
                Dim MiddleY As Single = CSng(0.0# + YTicks * _scaleY * 0.5)

                Select Case WrType(WrNo)
                    Case 1, 3, 4, 5  'Sharp-crested weir, Trapezoidal weir, V-weir, Gate weir section
                        If WeirThickness = 0.0# Then
                            WeirThickness = WrDepthDia(WrNo)
                            HalfThick = WeirThickness / 4.0!
                        End If

                        Dim WeirPath As Shapes.Path = New Shapes.Path
                        WeirPath.Stroke = System.Windows.Media.Brushes.Gray
                        WeirPath.ToolTip = "Sharp-crested weir structure"
                        If WrDepth(WrNo, 0) > 0.0! Then
                            WeirPath.ToolTip = WeirPath.ToolTip & vbCr & "Maximum thickness at this depth = " & Format(HalfThick * InchesPerFt, "0.#") & " (" & UnitIn & ")"
                        End If
                        WeirPath.StrokeThickness = 2.0#
                        WeirPath.Fill = WeirBrush
                        sData = ""

                        ' The strip is one closed rectangle. The marks that follow are appended to
                        ' the same sData as separate M/L subpaths, each a single segment, so they
                        ' appear only as strokes.
                        SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                        SpanStartY = 0.0F + YTicks * _scaleY
                        sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                        SpanEndY = SpanStartY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = 0.0F
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)

                        'Draw others below
                        Select Case WrType(WrNo)
                            Case 1      'Sharp-crested weir structure section
                                'Upstream portion
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                ' For sharp crests, the marks sit at MiddleY ± half the crest
                                ' length, so crest 10 with MiddleY 8 puts them at 13 and 3.
                                SpanStartY = CSng(MiddleY + WrCrestLen(WrNo) * 0.5)
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                SpanEndY = SpanStartY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Downstream portion
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                SpanStartY = CSng(MiddleY - WrCrestLen(WrNo) * 0.5)
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                SpanEndY = SpanStartY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            Case 3      'Trapezoidal weir section
                                'Upstream portion
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                ' For trapezoids, the outer pair of marks sits at ± (crest/2 +
                                ' slope * full depth), the top width, and the inner pair at ±
                                ' crest/2. Crest 10, slope 2 and depth 3 give ±11 and ±5 about
                                ' MiddleY.
                                SpanStartY = CSng(MiddleY + WrCrestLen(WrNo) * 0.5 + WrSideSlope(WrNo) * WrDepthDia(WrNo))
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                SpanEndY = SpanStartY
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Upstream crest edge
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                SpanStartY = CSng(MiddleY + WrCrestLen(WrNo) * 0.5)
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                SpanEndY = SpanStartY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Downstream crest edge
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                SpanStartY = CSng(MiddleY - WrCrestLen(WrNo) * 0.5)
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                SpanEndY = SpanStartY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Downstream portion
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                SpanStartY = CSng(MiddleY - WrCrestLen(WrNo) * 0.5 - WrSideSlope(WrNo) * WrDepthDia(WrNo))
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                SpanEndY = SpanStartY
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            Case 4      'V-weir section
                                ' For the V-weir, marks are drawn at the centre and at ± DepthDia
                                ' * tan(angle/2). Depth 2 at 90 degrees gives ±2.
                                Dim VDepth As Single = WrDepthDia(WrNo) * Math.Tan(WrAngle(WrNo) * 0.5 * Math.PI / 180.0#)

                                'Upstream portion
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                SpanStartY = MiddleY + VDepth
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture) : SpanEndY = SpanStartY
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Centre portion
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                SpanStartY = MiddleY
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                SpanEndY = SpanStartY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Downstream portion
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                SpanStartY = MiddleY - VDepth
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture) : SpanEndY = SpanStartY
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            Case 5      'Gate weir section
                                'Upstream portion
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                SpanStartY = CSng(MiddleY + WrCrestLen(WrNo) * 0.5)
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture) : SpanEndY = SpanStartY
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Gate portion
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                ' For gates, the marks show the pit ends at ± WrLenX/2, inside the
                                ' crest ends at ± crest/2.
                                SpanStartY = CSng(MiddleY + WrLenX(WrNo) * 0.5)
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                SpanEndY = SpanStartY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Downstream portion
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                SpanStartY = CSng(MiddleY - WrLenX(WrNo) * 0.5)
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                SpanEndY = SpanStartY
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                                'Downstream portion
                                SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                                SpanStartY = CSng(MiddleY - WrCrestLen(WrNo) * 0.5)
                                sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                                SpanEndY = SpanStartY
                                SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                                sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        End Select
                        WeirPath.Data = Windows.Media.Geometry.Parse(sData)
                        CanvasWr.Children.Add(WeirPath)

                    Case 2      'Broad-crested weir structure section
                        If WeirThickness = 0.0# Then WeirThickness = WrDepthDia(WrNo)
                        ' As in the profile view, the broad strip is twice the first depth wide,
                        ' or twice the weir depth when no depth has been computed.
                        HalfThick = WeirThickness * 2.0F

                        Dim WeirPath As Shapes.Path = New Shapes.Path
                        WeirPath.Stroke = System.Windows.Media.Brushes.Gray
                        WeirPath.ToolTip = "Broad-crested weir structure"
                        If WrDepth(WrNo, 0) > 0.0! Then
                            WeirPath.ToolTip = WeirPath.ToolTip & vbCr & "Minimum thickness at this depth = " & Format(HalfThick * InchesPerFt, "0.#") & " (" & UnitIn & ")"
                        End If
                        WeirPath.StrokeThickness = 2.0#
                        WeirPath.Fill = WeirBrush
                        sData = ""

                        SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                        SpanStartY = 0.0F + YTicks * _scaleY
                        sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                        SpanEndY = SpanStartY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = 0.0F
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)

                        'Upstream portion
                        SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                        SpanStartY = CSng(MiddleY + WrCrestLen(WrNo) * 0.5)
                        sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                        SpanEndY = SpanStartY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Downstream portion
                        SpanStartX = CSng(MiddleX - HalfThick * 0.5)
                        SpanStartY = CSng(MiddleY - WrCrestLen(WrNo) * 0.5)
                        sData = sData + " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                        SpanEndY = SpanStartY
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        WeirPath.Data = Windows.Media.Geometry.Parse(sData)
                        CanvasWr.Children.Add(WeirPath)
                End Select

                'Tailwater
                If WrCurrentCalc(WrNo) = True And WrQ(WrNo, 0) > 0.0! Then
                    ' Plan water is drawn for current results with positive flow, and the Catch
                    ' repeats the section view's reset.
                    Try
                        Dim CtrlX As Single, CtrlY As Single
                        Dim rad1 As Single = WrDepthDia(WrNo)
                        ' DepthGradualVariation sets how far the flow edges bow inward, by 10% of
                        ' its value. It is the depth, or, with tailwater above the crest, the
                        ' difference crest + depth - tailwater, but never below 0.
                        Dim DepthGradualVariation As Single = WrDepth(WrNo, 0)      ' HGL may be higher than weir

                        If WrTw(WrNo) > WrCrestEl(WrNo) Then
                            DepthGradualVariation = (WrCrestEl(WrNo) + WrDepth(WrNo, 0) - WrTw(WrNo))
                            If DepthGradualVariation < 0.0# Then DepthGradualVariation = 0.0#
                        End If

                        Higher = False

                        Dim TopRadius As Single

                        ' A tailwater higher than one weir depth below the crest fills the whole
                        ' downstream side at half opacity, from the downstream face to the right
                        ' edge.
                        If WrTw(WrNo) > WrCrestEl(WrNo) - WrDepthDia(WrNo) Then
                            'Tailwater downstream of weir
                            Dim TailPath As Shapes.Path = New Shapes.Path
                            TailPath.Stroke = HGLBrush
                            TailPath.StrokeThickness = 0.0#
                            TailPath.Fill = HGLBrush
                            TailPath.Opacity = 0.5
                            sData = ""
                            SpanStartX = CSng(MiddleX + HalfThick * 0.5)
                            SpanStartY = MiddleY * 2
                            sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                            SpanEndY = SpanStartY
                            SpanEndX = MiddleX * 2
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            SpanEndY = 0.0F
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            SpanEndX = SpanStartX
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                            sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)
                            TailPath.Data = Windows.Media.Geometry.Parse(sData)
                            CanvasWr.Children.Add(TailPath)
                        End If

                        ' rad1 is the fall height used for the throw. It defaults to the weir
                        ' depth. A tailwater within one depth below the crest makes it the crest's
                        ' height above the tailwater, and a tailwater above the crest makes it the
                        ' head difference.
                        If WrTw(WrNo) > WrCrestEl(WrNo) - rad1 And WrTw(WrNo) <= WrCrestEl(WrNo) Then
                            rad1 = WrCrestEl(WrNo) - WrTw(WrNo)        'New weir height
                            Identical = True
                            Higher = False

                        ElseIf WrTw(WrNo) > WrCrestEl(WrNo) Then
                            rad1 = WrCrestEl(WrNo) + WrDepth(WrNo, 0) - WrTw(WrNo)
                            Identical = True
                            Higher = True
                        End If

                        ' As in the profile, the upper and lower fall heights are clamped at 0
                        ' before the square roots.
                        Dim HGL As Single = rad1 + WrDepth(WrNo, 0)       'Raise Yn upwards
                        Dim EGL As Single = rad1        'Raise Yc upwards

                        If HGL < 0.0# Then HGL = 0.0#
                        If EGL < 0.0# Then EGL = 0.0#

                        Dim vHead As Single, vHead1 As Single, vHead2 As Single

                        'Critical head principle
                        vHead = (2.0F / Gravity * HGL) ^ 0.5!
                        vHead1 = WrVel(WrNo, 0) * vHead

                        vHead = (2.0F / Gravity * EGL) ^ 0.5F
                        vHead2 = WrVel(WrNo, 0) * vHead

                        Dim HGLPath As Shapes.Path = New Shapes.Path
                        HGLPath.Stroke = HGLBrush
                        HGLPath.StrokeThickness = 0.0#
                        HGLPath.Fill = HGLBrush
                        HGLPath.Opacity = HGLPatternWeir
                        HGLPath.IsHitTestVisible = False
                        sData = ""
                        Depth1 = 0.0#
                        Depth2 = 0.0#

                        ' The water outline is traced from the upper left. It runs along the top
                        ' edge to the upstream face, then down to the upper flow edge at MiddleY +
                        ' WrTopWid/2.
                        SpanStartX = 0.0! : SpanStartY = MiddleY * 2
                        sData = " M " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)

                        SpanEndY = SpanStartY : SpanEndX = CSng(MiddleX - HalfThick * 0.5)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Upstream HGL
                        SpanEndY = MiddleY + WrTopWid(WrNo, 0) * 0.5
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Upper parabola
                        CtrlY = CSng(SpanEndY - 0.1 * DepthGradualVariation)
                        ' A quadratic curve carries the flow edge across the strip, pulled toward
                        ' the centre by 10% of DepthGradualVariation. With top width 6, MiddleY 5
                        ' and a value of 1, the edge moves from 8 to 7.9.
                        CtrlX = SpanEndX
                        SpanEndY = CtrlY
                        SpanEndX = CSng(MiddleX + HalfThick * 0.5)
                        sData = sData + " Q " & Convert.ToString(XCanvasWr(CtrlX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(CtrlY), CultureInfo.InvariantCulture) & "," & _
                                    Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        ' The jet runs straight for vHead2 past the downstream face and stops at
                        ' the right edge.
                        SpanEndX += vHead2
                        If SpanEndX > MiddleX * 2 Then  'Not wider than canvas
                            SpanEndX = MiddleX * 2
                        End If
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Lower parabola
                        CtrlX = SpanEndX
                        CtrlY = MiddleY * 2
                        ' The jet then spreads to the top edge over an x distance equal to the
                        ' remaining y gap, so from 7.9 with a top edge of 10 it travels 2.1
                        ' further. The control point lies a quarter of the way along. TopRadius
                        ' keeps that control x for the matching lower curve.
                        SpanEndX += MiddleY * 2 - SpanEndY
                        CtrlX = CtrlX + (SpanEndX - CtrlX) * 0.25
                        TopRadius = CtrlX
                        SpanEndY = MiddleY * 2
                        sData = sData + " Q " & Convert.ToString(XCanvasWr(CtrlX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(CtrlY), CultureInfo.InvariantCulture) & "," & _
                                    Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        CtrlX = SpanEndX
                        SpanEndX = MiddleX * 2
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        ' The outline follows the right edge down to y 0 and back to the x where
                        ' the upper spread ended.
                        SpanEndY = 0.0F : sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = CtrlX : sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Downstream
                        SpanEndY = MiddleY - WrTopWid(WrNo, 0) * 0.5 + 0.1 * DepthGradualVariation : SpanEndX = CSng(MiddleX + HalfThick * 0.5 + vHead2)
                        ' The lower spread mirrors the upper one through TopRadius, ending at the
                        ' lower flow edge vHead2 past the downstream face.
                        CtrlY = 0.0F : CtrlX = TopRadius
                        sData = sData + " Q " & Convert.ToString(XCanvasWr(CtrlX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(CtrlY), CultureInfo.InvariantCulture) & "," & _
                                    Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        SpanEndX = MiddleX + HalfThick * 0.5 : sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Cross weir
                        SpanEndX = CSng(MiddleX - HalfThick * 0.5) : SpanEndY = MiddleY - WrTopWid(WrNo, 0) * 0.5
                        ' The outline returns across the strip to the lower flow edge at the
                        ' upstream face, bowed by the same 10%. It then follows the lower edge of
                        ' the tick area back to x = 0.
                        CtrlX = SpanEndX : CtrlY = CSng(MiddleY - WrTopWid(WrNo, 0) * 0.5 + 0.1 * DepthGradualVariation)
                        sData = sData + " Q " & Convert.ToString(XCanvasWr(CtrlX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(CtrlY), CultureInfo.InvariantCulture) & "," & _
                                    Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = 0.0F : sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)

                        'Lower HGL
                        SpanEndX = 0.0! : sData = sData + " L " & Convert.ToString(XCanvasWr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData + " L " & Convert.ToString(XCanvasWr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasWr(SpanStartY), CultureInfo.InvariantCulture)

                        HGLPath.Data = Windows.Media.Geometry.Parse(sData)
                        CanvasWr.Children.Add(HGLPath)
                    Catch
                        Msg = "An error occurred during water surface rendering." & vbCr & _
                        "Please check weir data for integrity."
                        MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK)

                        'Scenario back to factory settings
                        WrCurrentCalc(WrNo) = False
                        For TertiaryIndex = 0 To MaxPts
                            WrDepth(WrNo, TertiaryIndex) = 0.0! : WrArea(WrNo, TertiaryIndex) = 0.0!
                            WrVel(WrNo, TertiaryIndex) = 0.0! : WrQ(WrNo, TertiaryIndex) = 0.0!
                            WrTopWid(WrNo, TertiaryIndex) = 0.0! : WrEGL(WrNo, TertiaryIndex) = 0.0!
                            WrYc(WrNo, 0) = 0.0!
                        Next TertiaryIndex
                        UpdateWrOutputGrid()
                    End Try
                End If
        End Select

        '*************************
        'Weir Legends and labels
        '*************************
        SpanStartX = 10.0!
        ' Legends are laid out left to right along the bottom in canvas pixels, not data units.
        ' They start 10 pixels in and 15 above the bottom, and the EGL and tailwater legends move
        ' SpanStartX past themselves.
        SpanStartY = CanvasWr.Height - 15.0#

        If CheckEGLWr.IsChecked = True And (WeirView = 0 Or WeirView = 1) Then
            lab = New Label
            lab.Content = "EGL "
            lab.Foreground = System.Windows.Media.Brushes.Black
            lab.FontFamily = New FontFamily("Arial")
            lab.FontSize = Font
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            mSize = lab.DesiredSize
            Canvas.SetLeft(lab, SpanStartX)
            Canvas.SetTop(lab, SpanStartY - mSize.Height * 0.5)
            CanvasWr.Children.Add(lab)

            Path = New Shapes.Path
            Path.Stroke = LineColor
            Path.StrokeThickness = 1.0#
            Path.StrokeDashArray = LineDashArray
            ' Each legend sample line is 4.5% of the canvas width long and starts right after its
            ' label's measured width.
            SpanStartX = SpanStartX + mSize.Width
            SpanEndX = SpanStartX + 0.045 * CanvasWr.Width
            sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            SpanEndY = SpanStartY
            sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Path.Data = Windows.Media.Geometry.Parse(sData)
            CanvasWr.Children.Add(Path)
            SpanStartX = SpanEndX
        End If

        ' The tailwater legend appears only in the section view, the one view that draws the band
        ' it describes.
        If WrTw(WrNo) > BottomY And WeirView = 0 Then
            lab = New Label
            lab.Content = "  Tailwater "
            lab.Foreground = System.Windows.Media.Brushes.Black
            lab.FontFamily = New FontFamily("Arial")
            lab.FontSize = Font
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            mSize = lab.DesiredSize
            Canvas.SetLeft(lab, SpanStartX)
            Canvas.SetTop(lab, SpanStartY - mSize.Height * 0.5)
            CanvasWr.Children.Add(lab)

            Path = New Shapes.Path
            Path.Stroke = HGLBrush
            Path.StrokeThickness = 8.0#
            Path.Opacity = 0.5
            SpanStartX = SpanStartX + mSize.Width
            SpanEndX = SpanStartX + 0.045 * CanvasWr.Width
            sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            SpanEndY = SpanStartY
            sData = sData + " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Path.Data = Windows.Media.Geometry.Parse(sData)
            CanvasWr.Children.Add(Path)
            SpanStartX = SpanEndX
        End If

        ' The submerged note appears whenever the tailwater exceeds the crest, whatever the view.
        If WrTw(WrNo) > WrCrestEl(WrNo) Then
            lab = New Label
            lab.Content = "  Submerged Weir "
            lab.Foreground = System.Windows.Media.Brushes.Black
            lab.FontFamily = New FontFamily("Arial Italic")
            lab.FontSize = Font
            lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            mSize = lab.DesiredSize
            Canvas.SetLeft(lab, SpanStartX)
            Canvas.SetTop(lab, SpanStartY - mSize.Height * 0.5)
            CanvasWr.Children.Add(lab)
            SpanEndX = SpanStartX
        End If

        ' Three captions act as view tabs. Each is named and hit-testable, unlike the drawing
        ' elements, and the caption of the current view is light gray while the others are dark
        ' gray.
        Dim WrTB As New TextBlock
        WrTB.Text = "Section" : WrTB.Name = "WrSection"
        WrTB.Cursor = Cursors.Hand : WrTB.IsHitTestVisible = True
        Select Case WeirView
            Case 0
                WrTB.Foreground = System.Windows.Media.Brushes.LightGray
            Case 1
                WrTB.Foreground = System.Windows.Media.Brushes.DarkGray
            Case 2
                WrTB.Foreground = System.Windows.Media.Brushes.DarkGray
        End Select
        WrTB.FontFamily = New FontFamily("Arial Bold")
        WrTB.FontSize = 20.0#
        WrTB.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mSize = WrTB.DesiredSize
        SpanStartX = CSng(CanvasWr.Width * 0.5)
        SpanStartY = CSng(CanvasWr.Height * 0.93)
        ' Section sits two of its own widths left of centre, Profile is centred and Plan sits two
        ' of its own widths right of centre. All three are placed at 93% of the canvas height.
        Canvas.SetLeft(WrTB, SpanStartX - 2.0! * mSize.Width)
        Canvas.SetTop(WrTB, SpanStartY)
        CanvasWr.Children.Add(WrTB)

        WrTB = New TextBlock
        WrTB.Text = "Profile" : WrTB.Name = "WrProfile"
        WrTB.Cursor = Cursors.Hand : WrTB.IsHitTestVisible = True
        Select Case WeirView
            Case 0
                WrTB.Foreground = System.Windows.Media.Brushes.DarkGray
            Case 1
                WrTB.Foreground = System.Windows.Media.Brushes.LightGray
            Case 2
                WrTB.Foreground = System.Windows.Media.Brushes.DarkGray
        End Select
        WrTB.FontFamily = New FontFamily("Arial Bold")
        WrTB.FontSize = 20.0#
        WrTB.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mSize = WrTB.DesiredSize
        Canvas.SetLeft(WrTB, SpanStartX - 0.5 * mSize.Width)
        Canvas.SetTop(WrTB, SpanStartY)
        CanvasWr.Children.Add(WrTB)

        WrTB = New TextBlock
        WrTB.Text = "Plan" : WrTB.Name = "WrPlan"
        WrTB.Cursor = Cursors.Hand : WrTB.IsHitTestVisible = True
        Select Case WeirView
            Case 0
                WrTB.Foreground = System.Windows.Media.Brushes.DarkGray
            Case 1
                WrTB.Foreground = System.Windows.Media.Brushes.DarkGray
            Case 2
                WrTB.Foreground = System.Windows.Media.Brushes.LightGray
        End Select
        WrTB.FontFamily = New FontFamily("Arial Bold")
        WrTB.FontSize = 20.0#
        WrTB.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mSize = WrTB.DesiredSize
        Canvas.SetLeft(WrTB, SpanStartX + 2.0! * mSize.Width)
        Canvas.SetTop(WrTB, SpanStartY)
        CanvasWr.Children.Add(WrTB)

        'Weir section id from form, shifted upwards
        lab = New Label
        lab.IsHitTestVisible = False
        Select Case WeirView
            Case 0
                lab.Content = WrId(WrNo) & " - Section"
            Case 1
                lab.Content = WrId(WrNo) & " - Profile"
            Case 2
                lab.Content = WrId(WrNo) & " - Plan"
        End Select
        lab.Foreground = System.Windows.Media.Brushes.Gray
        lab.FontFamily = New FontFamily("Arial Bold")
        lab.FontSize = 18.0#
        lab.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mSize = lab.DesiredSize
        ' The title, the weir id plus the view name, is centred over the middle tick, one and a
        ' quarter label heights above TopY.
        SpanStartX = CSng(XCanvasWr(CSng(BeginX + XTicks * _scaleX * 0.5)))
        SpanStartY = CSng(YCanvasWr(TopY))
        Canvas.SetLeft(lab, SpanStartX - 0.5 * mSize.Width)
        Canvas.SetTop(lab, SpanStartY - 1.25 * mSize.Height)
        CanvasWr.Children.Add(lab)
    End Sub

#End Region

End Class
