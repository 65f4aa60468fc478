' Draws one culvert's outlet scour profile onto CanvasCu as WPF shapes built from path-syntax
' strings. PlotCulvScourProf reads shared per-culvert arrays indexed by CulvNo and derives
' elevation and distance bounds. It snaps those bounds to round tick steps. It then adds layers in
' a fixed order: minor grid, axes and labels, title, optional hydraulic grade fill, embankment and
' scour hole, apron outline, scour-depth dimension, culvert barrel, streambed line, and the
' Profile/Plan captions. Later children paint over earlier ones, so changing the order changes
' what stays visible. Every coordinate goes through XCanvas or YCanvas only after the padded
' window bounds have been set.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the whole plot on each call. It leaves early through NothingToPlot when the data
    ''' give no positive elevation, no scour length or no flow; by then the previous plot has
    ''' already been cleared.
    ''' </summary>
    Private Sub PlotCulvScourProf()
        'Project culvert geometry and scour geometry "Culvert profile view" to the Canvas
        StatusBar.Visibility = Visibility.Visible
        ' XEmb/YEmb and XEmb1/YEmb1 mostly hold canvas positions of Bezier control points. In the
        ' dimension section they briefly hold distances in data units instead.
        Dim XEmb As Single
        Dim YEmb As Single
        Dim XEmb1 As Single
        Dim YEmb1 As Single
        Dim FigLabel As Label
        Dim FigHt As Size
        ' Font size shared by the axis tick labels and captions.
        Dim LabelSize As Double = 12
        Dim PRiseTemp As Single
        Dim CSy As Single
        ' Number of minor grid lines drawn per major Y interval.
        Dim J As Single
        Dim YPosInInches As Single
        Dim Path1 As Path
        Dim Path2 As Path
        ' Zz is an Integer, so BeginX + 2 * ScaleX is rounded to a whole distance. It is the
        ' outlet's x position and the zero of the distance labels.
        Dim Zz As Integer
        Dim Path3 As Path
        Dim YTick As Integer
        Dim Path4 As Path
        Dim ZBed As Single
        Dim Shape1 As Path
        Dim TBlock1 As TextBlock

        ' For CuShape 6 the embedment is PSpan minus PRise, so PRise + DepthOfEmbed equals PSpan;
        ' for example, PSpan 6 and PRise 4 give 2. Every other shape is plotted with no embedment.
        If CuShape(CulvNo) = 6 Then
            DepthOfEmbed = PSpan(CulvNo) - PRise(CulvNo)
        Else
            DepthOfEmbed = 0.0!
        End If
        CanvasCu.Children.Clear()
        ' ActualHeight and ActualWidth are zero before layout, so this guard avoids a division by
        ' zero and keeps the previous CanvasRatio.
        If CanvasCu.ActualHeight > 0.0 And CanvasCu.ActualWidth > 0.0 Then CanvasRatio = CanvasCu.ActualHeight / CanvasCu.ActualWidth
        ' Pins Width and Height to the laid-out size, because the 1% tick overhangs and the
        ' caption positions below are fractions of these.
        CanvasCu.Width = CanvasCu.ActualWidth
        CanvasCu.Height = CanvasCu.ActualHeight

        'Determine ScaleX and XTicks
        If PRise(CulvNo) = 0 Then
            ' A zero rise is replaced by MinPipeSlope / InchesPerFt, and only for the yMax search.
            PRiseTemp = MinPipeSlope / InchesPerFt
        Else
            PRiseTemp = PRise(CulvNo)
        End If
        ' Starting at opposite extremes makes the first comparisons replace both values.
        yMax = -10000
        yMin = 10000
        If InvD(CulvNo) + PRiseTemp > yMax Then yMax = InvD(CulvNo) + PRiseTemp
        If InvU(CulvNo) + PRiseTemp > yMax Then yMax = InvU(CulvNo) + PRiseTemp
        If HglDown(CulvNo) > yMax Then yMax = HglDown(CulvNo)
        ' Fix truncates while CInt rounds to nearest, so 104.6 becomes 105 in metric and 106
        ' otherwise; both branches then add one unit of headroom.
        If GoMetric = True Then
            yMax = Fix(yMax) + 1
        Else
            yMax = CInt(yMax) + 1
        End If
        ' Finds the lowest scour elevation over NPoints: the outlet invert, less the drop height,
        ' less each hs value.
        For ItemIndex = 1 To NPoints(CulvNo)
            If InvD(CulvNo) - ScourDropHt(CulvNo) - Scourhs(CulvNo, ItemIndex) < yMin Then yMin = InvD(CulvNo) - ScourDropHt(CulvNo) - Scourhs(CulvNo, ItemIndex)
        Next
        yMin = Fix(yMin)
        ' For a channel start, the last two characters of StartHG are read as the channel index.
        ' That channel's invert lowers yMin only when it is positive.
        If StartHG(CulvNo).StartsWith("Channel") Then
            ZCoord = Val(Right(StartHG(CulvNo), 2))
            If ChInvEl(ZCoord) < yMin And ChInvEl(ZCoord) > 0.0 Then yMin = ChInvEl(ZCoord)
        End If

        ' A non-positive lowest elevation is treated as nothing to plot.
        If yMin <= 0.0 Then
            NothingToPlot("Culvert")
            Exit Sub
        End If
        xMin = 0.0
        xMax = 0.0
        For ItemIndex = 1 To NPoints(CulvNo)
            If ScourLs(CulvNo, ItemIndex) > xMax Then xMax = ScourLs(CulvNo, ItemIndex)
        Next

        ' Requires some scour length and a nonzero ChannelFlow before any scaling is done.
        If xMax <= 0.0 Or ChannelFlow(CulvNo) = 0.0 Then
            NothingToPlot("Culvert")
            Exit Sub
        End If
        ' Writes the minimum of one barrel back into the shared array, so the per-barrel flow on
        ' the next line never divides by zero.
        If BarrelCount(CulvNo) < 1 Then BarrelCount(CulvNo) = 1
        ' Passes the flow left after QTop, shared equally among the barrels; for example, 300 less
        ' 60 over 2 barrels is 120.
        Call ComputeApron((ChannelFlow(CulvNo) - QTop(CulvNo)) / BarrelCount(CulvNo))

        ' Extends the distance range past the longest scour length by the barrel height, rise plus
        ' embedment.
        xMax = xMax + PRise(CulvNo) + DepthOfEmbed
        ' ScaleX is read immediately after this call, so it must hold a usable step by then.
        Call GetScx()
        ' Rounds up with two spare steps. For example, xMax 37 with ScaleX 10 gives (3 + 2) * 10 =
        ' 50, and then XTicks = 5 + 2 = 7.
        xMax = (Fix(xMax / ScaleX) + 2) * ScaleX
        XTicks = Int(xMax / ScaleX) + 2
        If XTicks * ScaleX >= xMax Then xMax = xMax + ScaleX
        ' Six intervals is only the first guess used to size ScaleY.
        YTicks = 6
        If GoMetric = True Then
            ' Both branches set BottomY one whole unit below the truncated yMin; for example, 92.3
            ' gives 91.
            BottomY = Fix(yMin) - 1.0#
        Else
            BottomY = Fix(yMin) - 1#
        End If

        'Bottom Y needs to be an integer; Bottom X does not have to be zero and needs not be an integer
        TopY = yMax + (yMax - yMin) * 0.25
        ' First estimate of the Y step, truncated; for example, (108.25 - 91) / 6 = 2.875 becomes
        ' 2.
        ScaleY = Fix((TopY - BottomY) / YTicks)

        'Find a suitable ScaleY with increments of 0.5, 1, 2, 5, 10, 20 or multiples of 25
        CSy = ScaleY
        ' Takes the largest whole multiple of 25, or else the first of 20, 10, 5, 2 or 1 that fits
        ' at least once. It falls back to 0.5 when ScaleY is below 1. For example, 60 gives 50,
        ' and 17 gives 10.
        CSy = Fix(ScaleY / 25.0!) * 25.0!
        If CSy = 0.0 Then
            CSy = Fix(ScaleY / 20.0!) * 20.0!
            If CSy = 0.0 Then
                CSy = Fix(ScaleY / 10.0!) * 10.0!
                If CSy = 0.0 Then
                    CSy = Fix(ScaleY / 5.0!) * 5.0!
                    If CSy = 0.0 Then
                        CSy = Fix(ScaleY / 2.0!) * 2.0!
                        If CSy = 0.0 Then
                            CSy = Fix(ScaleY)
                            If CSy = 0.0 Then
                                CSy = 0.5
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Recounts the intervals at the chosen step, then adjusts by one so the top tick reaches
        ' TopY while one fewer would not. For example, BottomY 91, step 2 and TopY 108.25 keep 9,
        ' since 109 reaches TopY and 107 does not.
        YTicks = (TopY - BottomY) / CSy
        If BottomY + CSy * YTicks < TopY Then
            YTicks = YTicks + 1
        ElseIf BottomY + CSy * (YTicks - 1) >= TopY Then
            YTicks = YTicks - 1
        End If
        ScaleY = CSy
        ' Keeps the lowest data elevation within the first two intervals above BottomY. BottomY is
        ' raised if yMin sits two or more steps up, or lowered one step if it is not below yMin.
        ' YTicks moves the opposite way so the top stays put.
        If BottomY + 2.0! * ScaleY <= yMin Then
            If ScaleY < 1.0! Then
                ' 1 / ScaleY * ScaleY evaluates to 1, so with a 0.5 step BottomY moves a whole
                ' unit and stays an integer.
                BottomY = BottomY + 1.0! / ScaleY * ScaleY
            Else
                BottomY = BottomY + ScaleY
            End If
            YTicks = YTicks - 1
        ElseIf BottomY >= yMin Then
            If ScaleY < 1.0! Then
                BottomY = BottomY - 1.0! / ScaleY * ScaleY
            Else
                BottomY = BottomY - ScaleY
            End If
            YTicks = YTicks + 1
        End If
        ' Snaps TopY to the last tick; in the running example 91 + 9 * 2 = 109.
        TopY = BottomY + ScaleY * YTicks
        ' Overwrites the data extremes with padded window bounds: 15% of the span above the bottom
        ' tick and 0.11 times twice the span below it, since the BottomY terms cancel. For
        ' example, a span of 18 gives yMax 111.7 and yMin 87.04. X gets 12.5% of its span on each
        ' side.
        yMax = BottomY + 1.15 * (ScaleY * YTicks)
        yMin = BottomY - (0.05 + 0.06) * (BottomY + 2.0! * (ScaleY * YTicks) - BottomY)
        xMin = 0.0 - (0.05 + 0.075) * (ScaleX * XTicks)
        xMax = 0.0 + (1.0 + 0.125) * (ScaleX * XTicks)
        ' The chart's left edge is distance zero.
        BeginX = 0
        Path1 = New Path
        ' Numbers go into the path string with the invariant culture so the decimal separator is
        ' always a period. Geometry.Parse's path syntax needs that whatever the user's locale.
        sData = ""
        Path1.Stroke = Brushes.LightGray
        Path1.StrokeThickness = 1
        Path1.IsHitTestVisible = False
        ' Sets minor lines per interval. A step of 2 gives 4 quarter lines; 25 gives 50, halved to
        ' 25, then capped at 5; 5 gives 10, which is not above 10 but is capped to 5; 0.5 gives 1.
        J = CInt(ScaleY * 2.0!)
        If J > 10 Then J = J / 2.0!
        If J >= 10 Then J = 5.0
        ChartX1 = XCanvas(BeginX)
        ChartX2 = XCanvas(BeginX + XTicks * ScaleX)
        ' The last minor line of each interval falls on the next major tick. The grid is light
        ' gray and added first so the axes paint over it.
        For ItemIndex = 0 To YTicks - 1
            YPosInInches = ItemIndex
            For QIndex = 1 To J
                YPosInInches = YPosInInches + 1 / J
                ChartY1 = YCanvas(BottomY + YPosInInches * ScaleY)
                ChartY2 = ChartY1
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Next
        Next
        Path1.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Path1)

        'VERTICAL scale
        Path2 = New Path
        ' For example, ScaleX 10 gives Zz 20, so the labels read -20, -10, 0, 10 and so on: the
        ' outlet is at 0 and the upstream barrel sits at negative distances.
        Zz = BeginX + ScaleX * 2.0!
        ' Stores the outlet position in the shared CenterXx and CenterYy.
        CenterXx = Zz
        CenterYy = 0.0
        sData = ""
        Path2.Stroke = Brushes.DarkSlateGray
        Path2.StrokeThickness = 1
        Path2.IsHitTestVisible = False
        For ItemIndex = 0 To XTicks
            ChartX1 = XCanvas(BeginX + ItemIndex * ScaleX)
            ' Each vertical tick hangs 1% of the canvas height below the bottom axis, and its
            ' label starts at the end of that overhang.
            ChartY1 = YCanvas(BottomY) + 0.01 * CanvasCu.Height
            ChartX2 = ChartX1
            ChartY2 = YCanvas(TopY)
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            FigLabel = New Label
            FigLabel.IsHitTestVisible = False
            ' The "0" format shows each distance rounded to a whole number.
            FigLabel.Content = Format(BeginX + ItemIndex * ScaleX - Zz, "0")
            FigLabel.Foreground = Brushes.Black
            FigLabel.FontFamily = New FontFamily("Arial")
            FigLabel.FontSize = LabelSize
            FigLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            FigHt = FigLabel.DesiredSize
            Canvas.SetLeft(FigLabel, ChartX1 - 0.5 * FigHt.Width)
            Canvas.SetTop(FigLabel, ChartY1)
            CanvasCu.Children.Add(FigLabel)
        Next
        Path2.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Path2)
        FigLabel = New Label
        FigLabel.IsHitTestVisible = False
        FigLabel.Content = "Distance (" & UnitFeet & ")"
        FigLabel.Foreground = Brushes.Black
        FigLabel.FontFamily = New FontFamily("Arial")
        FigLabel.FontSize = LabelSize
        FigLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FigHt = FigLabel.DesiredSize
        ' The distance caption is centred under the right end of the axis, 1.1 label heights below
        ' the bottom line.
        ChartX1 = XCanvas(BeginX + XTicks * ScaleX)
        ChartY1 = YCanvas(BottomY)
        Canvas.SetLeft(FigLabel, ChartX1 - 0.5 * FigHt.Width)
        Canvas.SetTop(FigLabel, ChartY1 + 1.1 * FigHt.Height)
        CanvasCu.Children.Add(FigLabel)

        'HORIZONTAL scale
        Path3 = New Path
        sData = ""
        Path3.Stroke = Brushes.DarkSlateGray
        Path3.StrokeThickness = 1
        Path3.IsHitTestVisible = False
        For YTick = 0 To YTicks
            ' Each horizontal line overhangs both sides by 1% of the canvas width, and an
            ' elevation label is placed at each end.
            ChartX1 = XCanvas(BeginX) - 0.01 * CanvasCu.Width
            ChartX2 = XCanvas(BeginX + XTicks * ScaleX) + 0.01 * CanvasCu.Width
            ChartY1 = YCanvas(BottomY + YTick * ScaleY)
            ChartY2 = ChartY1
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            FigLabel = New Label
            ' Fix(x * 100) / 100 truncates to two decimals before UnitFormat is applied; for
            ' example, 91.456 becomes 91.45.
            FigLabel.Content = Format(Fix((BottomY + YTick * ScaleY) * 100.0!) / 100.0!, UnitFormat)
            FigLabel.Foreground = Brushes.Black
            FigLabel.FontFamily = New FontFamily("Arial")
            FigLabel.FontSize = LabelSize
            FigLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            FigHt = FigLabel.DesiredSize
            ' The left label ends 0.2 of its width short of the overhang. The matching right label
            ' starts another 1% of the width past the right overhang.
            Canvas.SetLeft(FigLabel, ChartX1 - 1.2 * FigHt.Width)
            Canvas.SetTop(FigLabel, ChartY1 - 0.5 * FigHt.Height)
            CanvasCu.Children.Add(FigLabel)
            FigLabel = New Label
            FigLabel.IsHitTestVisible = False
            FigLabel.Content = Format(Fix((BottomY + YTick * ScaleY) * 100.0!) / 100.0!, UnitFormat)
            FigLabel.Foreground = Brushes.Black
            FigLabel.FontFamily = New FontFamily("Arial")
            FigLabel.FontSize = LabelSize
            FigLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            FigHt = FigLabel.DesiredSize
            Canvas.SetLeft(FigLabel, ChartX2 + 0.01 * CanvasCu.Width)
            Canvas.SetTop(FigLabel, ChartY1 - 0.5 * FigHt.Height)
            CanvasCu.Children.Add(FigLabel)
        Next
        Path3.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Path3)
        FigLabel = New Label
        FigLabel.IsHitTestVisible = False
        FigLabel.Content = "Elev (" & UnitFeet & ")"
        FigLabel.Foreground = Brushes.Black
        FigLabel.FontFamily = New FontFamily("Arial")
        FigLabel.FontSize = LabelSize
        FigLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FigHt = FigLabel.DesiredSize
        ' Elevation captions go over both vertical axes, 1.5 label heights above the top line.
        ChartX1 = XCanvas(BeginX) - 0.01 * CanvasCu.Width
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(FigLabel, ChartX1 - 1.1 * FigHt.Width)
        Canvas.SetTop(FigLabel, ChartY1 - 1.5 * FigHt.Height)
        CanvasCu.Children.Add(FigLabel)
        FigLabel = New Label
        FigLabel.IsHitTestVisible = False
        FigLabel.Content = "Elev (" & UnitFeet & ")"
        FigLabel.Foreground = Brushes.Black
        FigLabel.FontFamily = New FontFamily("Arial")
        FigLabel.FontSize = LabelSize
        FigLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FigHt = FigLabel.DesiredSize
        ChartX1 = XCanvas(BeginX + XTicks * ScaleX) + 0.01 * CanvasCu.Width
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(FigLabel, ChartX1 - 0.5 * FigHt.Width)
        Canvas.SetTop(FigLabel, ChartY1 - 1.5 * FigHt.Height)
        CanvasCu.Children.Add(FigLabel)

        'TITLE
        FigLabel = New Label
        FigLabel.IsHitTestVisible = False
        FigLabel.Content = CulvId(CulvNo) & " - Scour Geometry Profile"
        FigLabel.Foreground = Brushes.Gray
        FigLabel.FontFamily = New FontFamily("Arial Bold")
        FigLabel.FontSize = 18
        FigLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FigHt = FigLabel.DesiredSize
        ' The title is centred over the midpoint of the distance axis.
        ChartX1 = XCanvas(BeginX + XTicks * ScaleX * 0.5)
        ChartY1 = YCanvas(TopY)
        Canvas.SetLeft(FigLabel, ChartX1 - 0.5 * FigHt.Width)
        Canvas.SetTop(FigLabel, ChartY1 - 1.25 * FigHt.Height)
        CanvasCu.Children.Add(FigLabel)

        'Draw Horiz HGL
        If CheckHGLCulv.IsChecked = True Then
            Dim Path13 As New Path
            Dim P1 As Single = 0.0! + 2.0! * ScaleX
            ' HGWidth is used as the fill opacity.
            Dim HGWidth As Double = 0.6
            Dim HGW As Single
            Dim VelHd As Single = 0.0
            If ErrorHGL = False Then
                If CuCurrentCalc(CulvNo) = True Then
                    Dim DepTemp As Single
                    Dim DepSill As Single
                    ' By default the jet falls the drop height plus the downstream depth, and the
                    ' sill fall is the drop height. Channel or known-elevation tailwater replaces
                    ' these with the outlet water surface, or the invert, measured above that
                    ' tailwater.
                    DepTemp = ScourDropHt(CulvNo) + DepthDown(CulvNo)
                    DepSill = ScourDropHt(CulvNo)
                    If StartHG(CulvNo).StartsWith("Channel") Then
                        DepTemp = InvD(CulvNo) + DepthOfEmbed + DepthDown(CulvNo) - ChannelHgl(CulvNo)
                        DepSill = InvD(CulvNo) - ChannelHgl(CulvNo)
                    ElseIf StartHG(CulvNo).Contains("Known Elevation") Then
                        DepTemp = InvD(CulvNo) + DepthOfEmbed + DepthDown(CulvNo) - HglDown(CulvNo)
                        DepSill = InvD(CulvNo) - HglDown(CulvNo)
                    End If
                    ' When the tailwater is higher, the fall is negative. Clamping it to zero
                    ' keeps the square root real and makes the throw zero.
                    If DepTemp < 0.0 Then DepTemp = 0.0
                    If DepSill < 0.0 Then DepSill = 0.0

                    ' Projectile throw: falling h takes sqrt(2h/g), and the exit velocity times
                    ' that time gives the horizontal reach. For example, V 10 and h 4 with Gravity
                    ' 32.2 give 10 * 0.498 = 4.98.
                    Dim VelRoot As Single = (2.0! / Gravity * DepTemp) ^ 0.5
                    HGW = VelocityDown(CulvNo) * VelRoot
                    VelRoot = (2.0! / Gravity * DepSill) ^ 0.5
                    Dim HGW2 As Single
                    HGW2 = VelocityDown(CulvNo) * VelRoot

                    ' The water area is a filled polygon drawn at 0.6 opacity.
                    Path13 = New Path
                    Path13.Stroke = HGLBrush
                    Path13.StrokeThickness = 0.0
                    Path13.Fill = HGLBrush
                    Path13.Opacity = HGWidth
                    ' Outline order: start at (0, HglDown); curve to the tailwater at Zz + HGW;
                    ' run to the right edge; go down to the bottom; go back to the outlet; rise to
                    ' ZC; go out to Zz + HGW2; curve back to the outlet invert; close to the
                    ' start.
                    ChartX1 = XCanvas(BeginX)
                    ChartY1 = YCanvas(HglDown(CulvNo))
                    sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(Zz + HGW)
                    If StartHG(CulvNo).StartsWith("Channel") = True Then
                        ChartY2 = ChannelHgl(CulvNo)
                    ElseIf StartHG(CulvNo).Contains("Known Elevation") Then
                        ChartY2 = KnownElev(CulvNo)
                    Else
                        If GoMetric = True Then
                            ' Default tailwater is the apron flow depth, a unit-dependent
                            ' coefficient times (ChannelFlow / ScourApronW) ^ 0.67. It is added to
                            ' the apron level InvD - drop + embedment.
                            ScourApronWd = 0.467 * (ChannelFlow(CulvNo) / ScourApronW(CulvNo)) ^ 0.67
                        Else
                            ScourApronWd = 0.314 * (ChannelFlow(CulvNo) / ScourApronW(CulvNo)) ^ 0.67
                        End If
                        ChartY2 = InvD(CulvNo) - ScourDropHt(CulvNo) + ScourApronWd + DepthOfEmbed
                    End If
                    Dim ZC As Single
                    ZC = ChartY2
                    ChartY2 = YCanvas(ChartY2)
                    ' The control point at 0.75 of the throw, on the grade line's level, makes the
                    ' jet curve leave the outlet horizontally.
                    XEmb = XCanvas(Zz + HGW * 0.75)
                    YEmb = ChartY1
                    sData = sData & " Q " & Convert.ToString(XEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(YEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(BeginX + XTicks * ScaleX)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartY2 = YCanvas(BottomY)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(Zz)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ' Caps ZC at the outlet floor, so the lower edge of the fill never rises above
                    ' the invert plus embedment.
                    If ZC > InvD(CulvNo) + DepthOfEmbed Then ZC = InvD(CulvNo) + DepthOfEmbed
                    ChartY2 = YCanvas(ZC)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(Zz + HGW2)
                    sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
                    ChartX2 = XCanvas(Zz)
                    XEmb = XCanvas(Zz + HGW2 * 0.75)
                    YEmb = ChartY2
                    sData = sData & " Q " & Convert.ToString(XEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(YEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    Path13.Data = Geometry.Parse(sData)
                    CanvasCu.Children.Add(Path13)
                End If
            End If
        End If

        'Draw Horiz Embankment
        Path4 = New Path
        Path4.Stroke = EmbankBrush
        Path4.StrokeThickness = 0.0
        Path4.Fill = EmbankBrush
        Path4.IsHitTestVisible = False
        ChartX1 = XCanvas(0.0!)
        ' The upstream invert at distance 0 lies Zz units above the outlet along the slope. For
        ' example, InvD 100, SLInv 0.02 and Zz 20 give 100.4 plus embedment.
        ChartY1 = InvD(CulvNo) + SLInv(CulvNo) * Zz + DepthOfEmbed
        ChartY1 = YCanvas(ChartY1)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(BottomY)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(BeginX + XTicks * ScaleX)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' Sets the downstream bed. A channel start uses the channel invert, clamped to BottomY;
        ' otherwise the bed is the apron level. ZBed is reused by the apron outline and the
        ' dimension arrow.
        If StartHG(CulvNo).StartsWith("Channel") = True Then
            ZCoord = Val(Right(StartHG(CulvNo), 2))
            ChartY2 = ChInvEl(ZCoord)
            If ChartY2 < BottomY Then ChartY2 = BottomY
            ZBed = ChartY2
            ChartY2 = YCanvas(ChartY2)
        Else
            ZBed = InvD(CulvNo) - ScourDropHt(CulvNo) + DepthOfEmbed
            ChartY2 = YCanvas(ZBed)
        End If
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The bed runs left to the end of the scour at Zz + ScourLength, then curves down to the
        ' hole bottom at Zz + ScourLoc.
        ChartX2 = XCanvas(Zz + ScourLength(CulvNo))
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(Zz + ScourLoc(CulvNo))
        ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed - ScourDropHt(CulvNo) - ScourDepth(CulvNo))

        ' Both control points share an x half a scour depth upstream of the scour end, one at bed
        ' level and one at hole-bottom level. The curve therefore leaves the bed and meets the
        ' bottom horizontally.
        XEmb = XCanvas(Zz + ScourLength(CulvNo) - ScourDepth(CulvNo) * 0.5)
        YEmb = YCanvas(ZBed)
        XEmb1 = XEmb
        YEmb1 = YCanvas(InvD(CulvNo) + DepthOfEmbed - ScourDropHt(CulvNo) - ScourDepth(CulvNo))
        sData = sData & " C " & Convert.ToString(XEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(YEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(XEmb1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YEmb1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(Zz)
        ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
        ' The second curve climbs from the hole bottom back to the outlet invert. Its controls sit
        ' a quarter scour depth downstream of the outlet, one at bottom level and one at the drop
        ' level.
        XEmb = XCanvas(Zz + ScourDepth(CulvNo) * 0.25)
        YEmb1 = YCanvas(InvD(CulvNo) + DepthOfEmbed - ScourDropHt(CulvNo))
        XEmb1 = XEmb
        YEmb = YCanvas(InvD(CulvNo) + DepthOfEmbed - ScourDropHt(CulvNo) - ScourDepth(CulvNo))
        sData = sData & " C " & Convert.ToString(XEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(YEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(XEmb1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YEmb1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' Closing back to the upstream invert fills everything under the barrel and bed as
        ' embankment.
        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        Path4.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Path4)

        'Draw Apron Depth
        Path4 = New Path
        Path4.Stroke = Brushes.DarkGreen
        Path4.StrokeThickness = 3.0
        ChartX1 = XCanvas(BeginX + XTicks * ScaleX)
        ChartY1 = YCanvas(ZBed)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(Zz + ScourLength(CulvNo))
        ChartY2 = ChartY1
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(Zz + ScourLoc(CulvNo))
        ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed - ScourDropHt(CulvNo) - ScourDepth(CulvNo))

        XEmb = XCanvas(Zz + ScourLength(CulvNo) - ScourDepth(CulvNo) * 0.5)
        YEmb = YCanvas(ZBed)
        XEmb1 = XEmb
        YEmb1 = YCanvas(InvD(CulvNo) + DepthOfEmbed - ScourDropHt(CulvNo) - ScourDepth(CulvNo))
        sData = sData & " C " & Convert.ToString(XEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(YEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(XEmb1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YEmb1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(Zz)
        ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
        XEmb = XCanvas(Zz + ScourDepth(CulvNo) * 0.25)
        YEmb1 = YCanvas(InvD(CulvNo) + DepthOfEmbed - ScourDropHt(CulvNo))
        XEmb1 = XEmb
        YEmb = YCanvas(InvD(CulvNo) + DepthOfEmbed - ScourDropHt(CulvNo) - ScourDepth(CulvNo))
        sData = sData & " C " & Convert.ToString(XEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(YEmb, CultureInfo.InvariantCulture) & "," & Convert.ToString(XEmb1, CultureInfo.InvariantCulture) & "," & Convert.ToString(YEmb1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        Path4.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Path4)

        'Draw Scour Depth
        Path4 = New Path
        Path4.Stroke = Brushes.Black
        Path4.Fill = Brushes.Black
        Path4.StrokeThickness = 1.0
        sData = ""
        ' The horizontal leg sits at the hole bottom. It runs from one ScaleX past ScourLoc to
        ' midway between the scour end and the right edge; for example, scour end 50 and right
        ' edge 70 put the end at 60.
        ChartY1 = YCanvas(InvD(CulvNo) + DepthOfEmbed - ScourDropHt(CulvNo) - ScourDepth(CulvNo))
        ChartY2 = ChartY1
        ChartX1 = XCanvas(Zz + ScourLoc(CulvNo) + ScaleX)
        XEmb = BeginX + XTicks * ScaleX
        XEmb1 = Zz + ScourLength(CulvNo)
        ChartX2 = XCanvas(XEmb1 + (XEmb - XEmb1) * 0.5)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartY1 = ChartY1 - 6.0!
        ChartY2 = YCanvas(ZBed) + 6.0!
        ' The vertical leg is 20 pixels left of that end. On the canvas it starts 6 pixels above
        ' the hole-bottom line and ends 6 pixels below the bed line.
        ChartX1 = ChartX2 - 20.0!
        ChartX2 = ChartX1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' Calling DrawLineArrow twice with the endpoints swapped puts an arrowhead at each end.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        Path4.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Path4)
        FigLabel = New Label
        FigLabel.Content = Format(ScourDepth(CulvNo), UnitFormat) & " " & UnitFeet
        FigLabel.Foreground = Brushes.Black
        FigLabel.FontFamily = New FontFamily("Arial")
        FigLabel.FontSize = 12
        FigLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FigHt = FigLabel.DesiredSize
        ' The depth label is centred vertically between the arrow ends, with its left edge on the
        ' vertical leg.
        ChartY1 = ChartY2 + (ChartY1 - ChartY2) * 0.5
        Canvas.SetLeft(FigLabel, ChartX1 - 0.0 * FigHt.Width)
        Canvas.SetTop(FigLabel, ChartY1 - 0.5 * FigHt.Height)
        CanvasCu.Children.Add(FigLabel)

        'Draw Culvert
        Shape1 = New Path
        ' Fill depends on CuShape first and then CulvMat. Shapes 1 and 7 get a fixed light gray
        ' and a 2-pixel stroke. Shapes 2 to 4 use ArchCulvBrush or the metal brush; the rest use
        ' CulvBrush or the metal brush.
        Select Case CuShape(CulvNo)
            Case 1, 7
                Shape1.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                Shape1.StrokeThickness = 2.0
            Case 2, 3, 4
                Select Case CulvMat(CulvNo)
                    Case 0, 3
                        Shape1.Fill = ArchCulvBrush
                    Case 1, 2, 4, 5
                        Shape1.Fill = CulvMetalBrush
                End Select
                Shape1.StrokeThickness = 1.0
            Case Else
                Select Case CulvMat(CulvNo)
                    Case 0, 3
                        Shape1.Fill = CulvBrush
                    Case 1, 2, 4, 5
                        Shape1.Fill = CulvMetalBrush
                End Select
                Shape1.StrokeThickness = 1.0
        End Select
        Shape1.Stroke = Brushes.Gray
        ' Barrel outline: upstream top, down to the upstream invert, along the slope to the outlet
        ' invert, up to the outlet top, then back. Its height is rise plus embedment, which is
        ' PSpan for shape 6.
        ChartX1 = XCanvas(BeginX)
        ChartY1 = YCanvas(InvD(CulvNo) + (SLInv(CulvNo) * Zz) + PRise(CulvNo) + DepthOfEmbed)
        sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(InvD(CulvNo) + (SLInv(CulvNo) * Zz))
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvas(Zz)
        ChartY2 = YCanvas(InvD(CulvNo))
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' When InlEdge is 2, the top outlet corner moves upstream by 0.75 of the barrel height,
        ' giving a slanted end; for example, height 6 gives 4.5.
        If InlEdge(CulvNo) = 2 Then
            ChartX2 = XCanvas(Zz - (PRise(CulvNo) + DepthOfEmbed) * 0.75)
            ChartY2 = YCanvas(InvD(CulvNo) + PRise(CulvNo) + DepthOfEmbed)
        Else
            ChartX2 = XCanvas(Zz)
            ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed + PRise(CulvNo))
        End If
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        Shape1.Data = Geometry.Parse(sData)
        CanvasCu.Children.Add(Shape1)

        'Streambed
        If CuShape(CulvNo) = 6 Then
            Shape1 = New Path
            Shape1.Stroke = Brushes.DarkGoldenrod
            Shape1.StrokeThickness = 1.0
            Shape1.StrokeDashArray = LineDashArray
            ChartX1 = XCanvas(BeginX)
            ChartY1 = YCanvas(InvD(CulvNo) + (SLInv(CulvNo) * Zz) + DepthOfEmbed)
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            ChartX2 = XCanvas(Zz)
            ChartY2 = YCanvas(InvD(CulvNo) + DepthOfEmbed)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Shape1.Data = Geometry.Parse(sData)
            CanvasCu.Children.Add(Shape1)
        End If

        'TEXT
        TBlock1 = New TextBlock
        TBlock1.Text = "Profile"
        TBlock1.Name = "Profile"
        TBlock1.Cursor = Cursors.Hand
        TBlock1.IsHitTestVisible = True
        ' When ScourPlanView is true, Profile is drawn gray and Plan light gray; otherwise the
        ' colours swap.
        If ScourPlanView = True Then
            TBlock1.Foreground = Brushes.Gray
        Else
            TBlock1.Foreground = Brushes.LightGray
        End If
        TBlock1.FontFamily = New FontFamily("Arial Bold")
        TBlock1.FontSize = 18
        TBlock1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FigHt = TBlock1.DesiredSize
        ' Both captions sit 1.9 caption heights above the canvas bottom. Profile's left edge is
        ' 1.9 widths left of centre, and Plan is centred.
        ChartX1 = CanvasCu.Width * 0.5
        ChartY1 = (CanvasCu.Height - FigHt.Height * 1.9)
        Canvas.SetLeft(TBlock1, ChartX1 - 1.9 * FigHt.Width)
        Canvas.SetTop(TBlock1, ChartY1)
        CanvasCu.Children.Add(TBlock1)

        TBlock1 = New TextBlock
        TBlock1.Text = "Plan"
        TBlock1.Name = "Plan"
        TBlock1.Cursor = Cursors.Hand
        TBlock1.IsHitTestVisible = True
        If ScourPlanView = True Then
            TBlock1.Foreground = Brushes.LightGray
        Else
            TBlock1.Foreground = Brushes.Gray
        End If
        TBlock1.FontFamily = New FontFamily("Arial Bold")
        TBlock1.FontSize = 18
        TBlock1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        FigHt = TBlock1.DesiredSize
        Canvas.SetLeft(TBlock1, ChartX1 - 0.5 * FigHt.Width)
        Canvas.SetTop(TBlock1, ChartY1)
        CanvasCu.Children.Add(TBlock1)
    End Sub

End Class
