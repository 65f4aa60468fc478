' Draws the chart for the orifice selected by OrNo on CanvasOr. It uses the per-orifice arrays
' (OrType, OrElev, OrDia, OrMaxHd, OrTw) and the first computed point of OrQ, OrHead and OrVel,
' and draws either a section looking upstream (OrView 1) or a profile (OrView 0). PlotOrSec first
' derives world extents, rounds them to tick spacings and stores them in shared class fields
' (xMin, xMax, yMin, yMax, BeginX, BottomY, TopY, XTicks, YTicks, _scaleX, _scaleY). Only after
' that does it pass values through XCanvasOr and YCanvasOr to get canvas positions for the grid,
' axes, labels, structure, opening and water shapes, the legend, two view captions and the title.
' Each shape is a WPF Path whose data is a text path string built in the shared sData field with
' the invariant culture and parsed by Geometry.Parse. If building the section water shape throws,
' the computed results for that orifice are zeroed and the output grid is refreshed.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' Rebuilds the whole orifice chart on each call. It leaves early through NothingToPlot when
    ''' the diameter, invert elevation, plotted width or maximum head is not positive. Many working
    ''' values live in class fields rather than locals, so a field set here (for example sData or
    ''' SpanStartY) can still hold the previous shape's value when a later step reads it.
    ''' </summary>
    Public Sub PlotOrSec()
        Dim eX As Single
        OrDockPanel.Visibility = Visibility.Visible

        ' Clearing first means nothing survives from the previous drawing, including the clickable
        ' Section and Profile captions added at the end.
        CanvasOr.Children.Clear()
        ' CanvasRatio is only refreshed once the canvas has a real laid-out size; before the first
        ' layout both sizes are zero and the old ratio is kept instead of dividing by zero.
        If CanvasOr.ActualHeight > 0 And CanvasOr.ActualWidth > 0 Then
            CanvasRatio = CanvasOr.ActualHeight / CanvasOr.ActualWidth
        End If
        ' The canvas takes its size from CanvasCh, so CanvasWHRatio below is really the
        ' width-to-height ratio of that other canvas.
        CanvasOr.Width = CanvasCh.ActualWidth
        CanvasOr.Height = CanvasCh.ActualHeight
        Dim sOpacity As Single = 0.6
        Dim aLabel As Label

        Dim aSize As Size
        Dim FontEms As Double = 12
        Dim CanvasWHRatio As Double = CanvasOr.Width / CanvasOr.Height
        ' RefDia is the orifice diameter divided by InchesPerFt, which puts it in the same units
        ' as OrElev and OrMaxHd. Every opening size, row pitch and margin below is built from it.
        Dim RefDia As Single = OrDia(OrNo) / InchesPerFt
        Dim ColWidth As Single

        ' Extents are recomputed only for views 0 and 1. For any other OrView value, the xMin to
        ' yMax left by the previous drawing stay in force.
        If OrView >= 0 And OrView <= 1 Then
            ButOrDatumDn.Visibility = Visibility.Visible
            OrDataumLab.Visibility = Visibility.Visible
            ButOrDatumUp.Visibility = Visibility.Visible

            ' Types 1 and 2 get a window five diameters wide. It runs from one diameter below the
            ' invert (or the tailwater, when it is positive and lower) up to invert plus maximum
            ' head. Type 3 is OrHoles diameters wide and starts half the plate height below the
            ' invert.
            Select Case OrType(OrNo)
                Case 1, 2
                    xMin = 0
                    xMax = RefDia * 5
                    yMin = OrElev(OrNo) - RefDia
                    If OrTw(OrNo) > 0 And OrTw(OrNo) < yMin Then yMin = OrTw(OrNo)
                    ' OryMinAdjust lets the datum buttons move the bottom of the window. The
                    ' bottom can be lowered freely, but never raised above one diameter under the
                    ' invert. Example: OrElev 100, RefDia 0.5, adjust +1 gives 100.5, which
                    ' exceeds 99.5, so yMin becomes 99.5 and the adjustment is reset to 0.
                    yMin += OryMinAdjust(OrNo)
                    If yMin > OrElev(OrNo) - RefDia Then
                        yMin = OrElev(OrNo) - RefDia
                        OryMinAdjust(OrNo) = 0
                    End If
                    yMax = OrElev(OrNo) + OrMaxHd(OrNo)

                Case 3
                    xMin = 0
                    xMax = RefDia * OrHoles(OrNo)
                    yMin = OrElev(OrNo) - (OrHt(OrNo) * 0.5)
                    If OrTw(OrNo) > 0 And OrTw(OrNo) < yMin Then yMin = OrTw(OrNo)
                    yMin += OryMinAdjust(OrNo)
                    ' For the plate type the ceiling on a raised bottom is the invert itself
                    ' rather than one diameter below it.
                    If yMin > OrElev(OrNo) Then
                        yMin = OrElev(OrNo)
                        OryMinAdjust(OrNo) = 0
                    End If
                    yMax = OrElev(OrNo) + OrMaxHd(OrNo)

            End Select

            ' Grows whichever extent is too short so that TotalX / TotalY matches the canvas
            ' ratio. Example: ratio 2, xMax 2.5, TotalY 4 gives 2.5 / 2 = 1.25 < 4, so TotalX
            ' becomes 8. Only the widened x is written back; a stretched TotalY does not change
            ' yMin or yMax.
            TotalX = xMax
            TotalY = yMax - yMin
            If TotalX / CanvasWHRatio < TotalY Then
                TotalX = TotalY * CanvasWHRatio
            Else
                TotalY = TotalX / CanvasWHRatio
            End If
            xMax = TotalX

        End If

        ' Keeps the unrounded top of the data, so the tick search further down can stop at the
        ' first tick strictly above it.
        Dim yMaxMax As Single = yMax

        ' Any of these being zero or negative would give an empty or degenerate window, so a
        ' placeholder is shown instead and nothing else is drawn.
        If OrDia(OrNo) <= 0 Or OrElev(OrNo) <= 0 Or xMax <= 0 Or OrMaxHd(OrNo) <= 0 Then
            NothingToPlot("Orifice")
            Exit Sub
        End If

        ' For a non-negative yMax, the test only holds when yMax is already whole, and then it is
        ' kept. Otherwise SIFeetFactor is added before truncating. Example with factor 1: 104.3
        ' becomes Fix(105.3) = 105, while 104 stays 104.
        If Fix(yMax + 1) - yMax >= 1 Then
            yMax = Fix(yMax)
        Else
            yMax = Fix(yMax + 1 * SIFeetFactor)
        End If
        ' Fix truncates toward zero, so for positive elevations the bottom is rounded down to a
        ' whole unit.
        yMin = Fix(yMin)

        ' GetScx is called here, once xMin and xMax are settled and before _scaleX is read.
        GetScx()
        ' xMax is snapped to a whole number of x steps plus two spare steps. XTicks counts those
        ' steps and is bumped to an even number, so the centre tick lands exactly on a step.
        ' Example: xMax 8, _scaleX 1 gives xMax 10 and XTicks 10; since 10 * 1 >= 10, xMax becomes
        ' 11; 10 is even, so XTicks stays 10.
        xMax = (Fix(xMax / _scaleX) + 2) * _scaleX
        XTicks = CInt(Int((xMax - xMin) / _scaleX))
        If XTicks * _scaleX >= xMax Then xMax = xMax + _scaleX
        If XTicks Mod 2 = 0 Then
        Else : XTicks += 1
        End If

        ' Aims for six vertical steps. TopY adds 25 % headroom above the rounded top, and the
        ' first step size is the truncated range divided by six.
        YTicks = 6
        If GoMetric Then
            BottomY = CInt(Fix(yMin))
        Else
            BottomY = CInt(Fix(yMin))
        End If
        TopY = yMax + (yMax - yMin) * 0.25

        _scaleY = Fix((TopY - BottomY) / YTicks)

        Dim sScy As Single = _scaleY
        Dim j As Single
        Dim GridPos As Single
        Dim ScetyMax As Single

        ' Picks the largest nonzero round step from multiples of 25, 20, 10, 5, 2 and 1 that fits
        ' inside the raw step. Examples: 37 gives 25, and 7 gives Fix(7 / 5) * 5 = 5. When the raw
        ' step truncates to 0 (range under six units), the unrounded step decides: 0.5 or more
        ' gives 0.5, less gives 0.25. For example, 0.67 gives 0.5.
        sScy = Fix(_scaleY / 25) * 25
        If sScy = 0 Then
            sScy = Fix(_scaleY / 20) * 20
            If sScy = 0 Then
                sScy = Fix(_scaleY / 10) * 10
                If sScy = 0 Then
                    sScy = Fix(_scaleY / 5) * 5
                    If sScy = 0 Then
                        sScy = Fix(_scaleY / 2) * 2
                        If sScy = 0 Then
                            sScy = Fix(_scaleY)
                            If sScy = 0 Then
                                _scaleY = (TopY - BottomY) / YTicks
                                sScy = Fix(_scaleY / 0.5) * 0.5
                                If sScy = 0 Then
                                    sScy = 0.25
                                Else
                                    sScy = 0.5
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Re-counts steps with the chosen size, nudging the count by one depending on whether the
        ' last step falls short of TopY or reaches it.
        YTicks = (TopY - BottomY) / sScy
        If BottomY + (sScy * YTicks) < TopY Then
            YTicks += 1
        ElseIf BottomY + (sScy * YTicks) >= TopY Then
            YTicks -= 1
        End If
        _scaleY = sScy
        ' If two whole steps fit between BottomY and yMin, the axis bottom moves up one step to
        ' trim empty space. If the bottom is above the data, or sits exactly on a positive
        ' tailwater, it moves down one step so the tailwater is not drawn on the axis. CInt keeps
        ' BottomY whole, and for steps below 1 the shift works out to one whole unit.
        If BottomY + (2 * _scaleY) <= yMin Then
            If _scaleY < 1 Then
                BottomY = CInt(BottomY + (1 / _scaleY) * _scaleY)
            Else
                BottomY = CInt(BottomY + _scaleY)
            End If
            YTicks -= 1
        ElseIf BottomY > yMin Or (OrTw(OrNo) = BottomY And OrTw(OrNo) > 0) Then
            If _scaleY < 1 Then
                BottomY = CInt(BottomY - (1 / _scaleY) * _scaleY)
            Else
                BottomY = CInt(BottomY - _scaleY)
            End If
            YTicks += 1
        End If

        ' Chooses the smallest step count, from 1 to 20, whose top tick is strictly above yMaxMax,
        ' and leaves TopY on that tick. Example: BottomY 98, step 2, yMaxMax 103 gives ticks 100,
        ' 102, 104, so YTicks is 3 and TopY is 104. If no count succeeds, the For leaves YTicks at
        ' 21 with TopY from 20 steps.
        For YTicks = 1 To 20
            TopY = BottomY + ((_scaleY * YTicks))
            If TopY > yMaxMax Then Exit For
        Next YTicks

        ' BeginX keeps the unpadded left edge of the plotted x range, because xMin is about to be
        ' widened by a margin.
        BeginX = xMin
        ' Adds display margins around the tick area: 15 % of the tick height above the top, 12.5 %
        ' of the tick width on each side. The bottom margin is 11 % of twice the tick height.
        ' Example: step 2, YTicks 3 puts yMin 1.32 below BottomY.
        yMax = BottomY + ((_scaleY * YTicks) * 1.15)
        yMin = BottomY - ((BottomY + ((_scaleY * YTicks) * 2) - BottomY) * 0.11)
        xMax = xMin + ((_scaleX * XTicks) * 1.125)
        xMin = xMin - ((_scaleX * XTicks) * 0.125)
        ' Only for OrType 100, the margins are widened symmetrically on the short axis so the
        ' padded box matches the canvas ratio. If x gets room for two more steps, XTicks is raised
        ' by 2 and the x margins are redone around BeginX.
        If OrType(OrNo) = 100 Then
            If (xMax - xMin) / CanvasWHRatio >= yMax - yMin Then
                Dim yDiff As Single = yMax - yMin
                Dim XDiff As Single = (xMax - xMin) / CanvasWHRatio
                yMax = yMax + (XDiff - yDiff) * 0.5
                yMin = yMin - (XDiff - yDiff) * 0.5
            Else
                Dim xDiff As Single = xMax - xMin
                Dim yDiff As Single = (yMax - yMin) * CanvasWHRatio
                xMax = xMax + (yDiff - xDiff) * 0.5
                xMin = xMin - (yDiff - xDiff) * 0.5
                If (XTicks * _scaleX) < (xMax - (2 * _scaleX)) Then
                    XTicks += 2
                    xMin = BeginX - ((0.1 * (_scaleX * XTicks)))
                    xMax = BeginX + (1.1 * (_scaleX * XTicks))
                End If
            End If
        End If

        ' Minor horizontal grid lines are drawn as a single light grey path that ignores the
        ' mouse.
        Dim aPath = New Path()
        sData = ""
        aPath.Stroke = Brushes.LightGray
        aPath.StrokeThickness = 1
        aPath.IsHitTestVisible = False
        ' j is the number of minor divisions per major y step: twice the step, halved when over
        ' 10, and capped at 5 when still 10 or more. Examples: step 2 gives 4, step 25 gives 50,
        ' then 25, then 5, and step 0.5 gives 1. A 0.25 step gives CInt(0.5) = 0, so no minor
        ' lines are drawn.
        j = CInt(_scaleY * 2)
        If j > 10 Then j = j / 2
        If j >= 10 Then j = 5

        ' The minor lines all run across the tick area from BeginX to the last x tick, not across
        ' the padded margins.
        SpanStartX = XCanvasOr(BeginX)
        SpanEndX = XCanvasOr(BeginX + (XTicks * _scaleX))
        ' Minor line m of step k sits at BottomY + (k + m / j) steps, so the last line of each
        ' step lands on the next major line.
        For SharedIndex = 0 To YTicks - 1
            GridPos = SharedIndex
            For SecondaryIndex = 1 To CInt(j)
                GridPos += 1 / j
                SpanStartY = YCanvasOr(BottomY + (GridPos * _scaleY))
                SpanEndY = SpanStartY
                ' The invariant culture keeps the decimal point as "." in the path text, whatever
                ' the user's locale. Geometry.Parse needs that form.
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next SecondaryIndex
        Next SharedIndex
        aPath.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(aPath)

        ' The major vertical lines form one dark path, and each has a label under it.
        Dim aPath2 = New Path()
        Dim Xcenter As Single
        ' Xcenter is the middle of the tick area. The opening, structure block and water rectangle
        ' in the section view are all centred on it.
        Xcenter = BeginX + (XTicks * _scaleX * 0.5)
        sData = ""
        aPath2.Stroke = Brushes.DarkSlateGray
        aPath2.StrokeThickness = 1
        aPath2.IsHitTestVisible = False

        For SharedIndex = 0 To XTicks
            SpanStartX = XCanvasOr(BeginX + (SharedIndex * _scaleX))
            ' The bottom end is pushed 1 % of the canvas height further down the screen (canvas y
            ' grows downward), so each vertical line pokes below the axis as a tick mark.
            SpanStartY = YCanvasOr(BottomY) + (0.01 * CanvasOr.Height)
            SpanEndX = SpanStartX
            SpanEndY = YCanvasOr(TopY)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            aLabel = New Label()
            aLabel.IsHitTestVisible = False
            Dim TempX As Single = BeginX + (XTicks * _scaleX * 0.5)

            ' X labels show the offset from the centre tick, not from BeginX. Example: BeginX 0,
            ' XTicks 10, step 1 gives labels -5 to 5, with 0 in the middle. The even XTicks
            ' guarantees that the middle label is 0.
            Dim xHold As Single = BeginX + (SharedIndex * _scaleX) - TempX
            ' Whole-number labels for steps of 1 or more, one decimal for finer steps, so labels
            ' like 0.5 are not rounded away.
            If _scaleX >= 1 Then
                aLabel.Content = Format(xHold, "0")
            Else
                aLabel.Content = Format(xHold, "0.0")
            End If

            aLabel.Foreground = Brushes.Black
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontEms
            ' Measuring with unlimited space fills DesiredSize before layout, so the label can be
            ' centred under its tick by subtracting half its width.
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aSize = aLabel.DesiredSize
            Canvas.SetLeft(aLabel, SpanStartX - (0.5 * aSize.Width))
            Canvas.SetTop(aLabel, SpanStartY)
            CanvasOr.Children.Add(aLabel)
        Next SharedIndex
        aPath2.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(aPath2)

        ' The X axis caption sits under the last tick, one label height below the tick labels.
        aLabel = New Label()
        aLabel.IsHitTestVisible = False
        aLabel.Content = "X (" & UnitFeet & ")"
        aLabel.Foreground = Brushes.Black
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = FontEms
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        SpanStartX = XCanvasOr(BeginX + (XTicks * _scaleX * 1))
        SpanStartY = YCanvasOr(BottomY)
        Canvas.SetLeft(aLabel, SpanStartX - (0.5 * aSize.Width))
        Canvas.SetTop(aLabel, SpanStartY + (1.1 * aSize.Height))
        CanvasOr.Children.Add(aLabel)

        ' The section view adds a note under the left end of the axis to show which direction the
        ' drawing faces.
        If OrView = 1 Then
            aLabel = New Label()
            aLabel.IsHitTestVisible = False
            aLabel.Content = "Looking upstream"
            aLabel.Foreground = Brushes.Black
            aLabel.FontFamily = New FontFamily("Arial Italic")
            aLabel.FontSize = 10
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aSize = aLabel.DesiredSize
            SpanStartX = XCanvasOr(BeginX)
            SpanStartY = YCanvasOr(BottomY)
            Canvas.SetLeft(aLabel, SpanStartX)
            Canvas.SetTop(aLabel, SpanStartY + (1.1 * aSize.Height))
            CanvasOr.Children.Add(aLabel)
        End If

        ' Major horizontal lines overhang the tick area by 1 % of the canvas width on each side.
        ' Every row gets two labels: absolute elevation on the left and height above OrElev on the
        ' right.
        Dim aPath3 = New Path()
        sData = ""
        aPath3.Stroke = Brushes.DarkSlateGray
        aPath3.StrokeThickness = 1
        aPath3.IsHitTestVisible = False
        For Row As Integer = 0 To YTicks
            SpanStartX = XCanvasOr(BeginX) - (0.01 * CanvasOr.Width)
            SpanEndX = XCanvasOr(BeginX + (XTicks * _scaleX)) + (0.01 * CanvasOr.Width)
            SpanStartY = YCanvasOr(BottomY + (Row * _scaleY))
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            aLabel = New Label()
            ' Fix(v * 100) / 100 truncates to two decimals rather than rounding, so 101.239 shows
            ' as 101.23 in UnitFormat.
            aLabel.Content = Format(Fix(((BottomY + (Row * _scaleY)) * 100)) / 100, UnitFormat)

            aLabel.Foreground = Brushes.Black
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontEms
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aSize = aLabel.DesiredSize
            ' The left label is shifted 1.2 of its own widths left of the line end and centred
            ' vertically on the line.
            Canvas.SetLeft(aLabel, SpanStartX - (1.2 * aSize.Width))
            Canvas.SetTop(aLabel, SpanStartY - (0.5 * aSize.Height))
            CanvasOr.Children.Add(aLabel)

            aLabel = New Label()
            aLabel.IsHitTestVisible = False
            ' The right-hand value is the row elevation minus the invert. Example: row at 102 with
            ' OrElev 100 shows 2, matching the "Head" caption above this column.
            aLabel.Content = Format((Fix(((BottomY + (Row * _scaleY)) * 100)) / 100 - OrElev(OrNo)), UnitFormat)

            aLabel.Foreground = Brushes.Black
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontEms
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aSize = aLabel.DesiredSize
            Canvas.SetLeft(aLabel, SpanEndX + (0.01 * CanvasOr.Width))
            Canvas.SetTop(aLabel, SpanStartY - (0.5 * aSize.Height))
            CanvasOr.Children.Add(aLabel)
        Next Row
        aPath3.Data = Geometry.Parse(sData)
        CanvasOr.Children.Add(aPath3)

        ' Axis captions sit above the top row: the elevation caption at the left end, the head
        ' caption starting at the right end.
        aLabel = New Label()
        aLabel.IsHitTestVisible = False
        aLabel.Content = "Elev (" & UnitFeet & ")"
        aLabel.Foreground = Brushes.Black
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = FontEms
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        SpanStartX = XCanvasOr(BeginX) - (0.01 * CanvasOr.Width)
        SpanStartY = YCanvasOr(TopY)
        Canvas.SetLeft(aLabel, SpanStartX - (1.1 * aSize.Width))
        Canvas.SetTop(aLabel, SpanStartY - (1.5 * aSize.Height))
        CanvasOr.Children.Add(aLabel)

        aLabel = New Label()
        aLabel.IsHitTestVisible = False
        aLabel.Content = "Head (" & UnitFeet & ")"
        aLabel.Foreground = Brushes.Black
        aLabel.FontFamily = New FontFamily("Arial")
        aLabel.FontSize = FontEms
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        SpanStartX = XCanvasOr(BeginX + (XTicks * _scaleX))
        SpanStartY = YCanvasOr(TopY)
        Canvas.SetLeft(aLabel, SpanStartX - (0 * aSize.Width))
        Canvas.SetTop(aLabel, SpanStartY - (1.5 * aSize.Height))
        CanvasOr.Children.Add(aLabel)

        'Orifice section variables

        Dim OrCheigh As Single = OrMaxHd(OrNo)
        ' YTW is the water level drawn for the first computed point: tailwater plus head when the
        ' tailwater is above the invert, otherwise invert plus head. Yshoulder adds the velocity
        ' head v² / (2 · Gravity) to the same base.
        Dim YTW As Single
        Dim Yshoulder As Single

        ' OrCheigh becomes the drawn width of the section's structure block. It starts at the
        ' maximum head and is widened to at least three slot spans (type 2) or three diameters
        ' (type 1). For the plate type it is derived from the hole count. Example: OrHt 2, RefDia
        ' 0.25, 20 holes gives ByDia 7 and a width of 20 / 7 + 0.5 ≈ 3.36.
        Select Case OrType(OrNo)
            Case 2
                If OrCheigh < (OrSpan(OrNo) / InchesPerFt) * 3 Then OrCheigh = (OrSpan(OrNo) / InchesPerFt) * 3
            Case 1
                If OrCheigh < RefDia * 3 Then OrCheigh = RefDia * 3
            Case 3
                Dim ByDia As Single = (OrHt(OrNo) - RefDia) / RefDia
                If ByDia < 1 Then ByDia = 1
                OrCheigh = (OrHoles(OrNo) / ByDia) + (RefDia * 2)
        End Select

        ' The block is never wider than the plotted tick range, and both edges are measured from
        ' Xcenter.
        If OrCheigh > (BeginX + (XTicks * _scaleX)) Then
            OrCheigh = BeginX + (XTicks * _scaleX)
        End If

        If OrTw(OrNo) > OrElev(OrNo) Then
            YTW = OrTw(OrNo) + OrHead(OrNo, 0)
            Yshoulder = OrTw(OrNo) + OrHead(OrNo, 0) + (OrVel(OrNo, 0) ^ 2 / (2 * Gravity))
        Else
            YTW = OrElev(OrNo) + OrHead(OrNo, 0)
            Yshoulder = OrElev(OrNo) + OrHead(OrNo, 0) + (OrVel(OrNo, 0) ^ 2 / (2 * Gravity))
        End If

        Dim Sect1 As Path
        Dim HeadRay1 As Path

        ' Section view: structure face, opening and water seen looking upstream. Profile view: the
        ' structure wall cut lengthwise with the flow leaving it.
        Select Case OrView
            Case 1
                Dim TWData As String = ""
                ButOrDatumDn.Visibility = Visibility.Visible
                OrDataumLab.Visibility = Visibility.Visible
                ButOrDatumUp.Visibility = Visibility.Visible

                ' Water is drawn only when the first computed point has positive flow and the
                ' results are flagged as current.
                If OrQ(OrNo, 0) > 0 And (OrCurrentCalc(OrNo)) Then
                    Try

                        Dim XL As Single
                        Dim XR As Single
                        HeadRay1 = New Path()

                        HeadRay1.Stroke = HGLBrush
                        HeadRay1.StrokeThickness = 0
                        HeadRay1.Fill = HGLBrush

                        HeadRay1.Opacity = sOpacity
                        sData = ""
                        ' The water is a rectangle OrCheigh wide, centred on Xcenter, from YTW
                        ' down to the axis bottom. It is closed by returning to its first corner.
                        SpanStartX = Xcenter - (OrCheigh * 0.5)
                        SpanStartY = YTW

                        sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                        XL = SpanStartX
                        SpanEndY = BottomY
                        SpanEndX = SpanStartX
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = Xcenter + (OrCheigh * 0.5)
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = SpanStartY
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        XR = SpanEndX
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)

                        ' For the plate type, the rectangle is held in TWData and added after the
                        ' plate and holes, so it overlays them. For other types it is added now,
                        ' beneath the structure block.
                        If OrType(OrNo) = 3 Then
                            TWData = sData
                        Else
                            HeadRay1.Data = Geometry.Parse(sData)
                            CanvasOr.Children.Add(HeadRay1)
                        End If
                        sData = ""
                        XL = 0
                        XR = 0
                    Catch
                        Msg = "An error occurred during water surface rendering." & vbCr & "Please check orifice data for integrity."
                        MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK)
                        OrCurrentCalc(OrNo) = False
                        For TertiaryIndex = 0 To MaxPts
                            OrQ(OrNo, TertiaryIndex) = 0
                            OrHead(OrNo, TertiaryIndex) = 0
                            OrArea(OrNo, TertiaryIndex) = 0
                            OrVel(OrNo, TertiaryIndex) = 0
                        Next
                        UpdateOrifOutputGrid()
                    End Try
                End If
                Dim X1LineT As Single = 0
                Dim X2LineT As Single = 0
                ' The structure block is a filled rectangle of width OrCheigh around Xcenter, from
                ' invert plus maximum head down to the axis bottom. X1LineT and X2LineT keep its
                ' edges for the tailwater band drawn later.
                Sect1 = New Path()
                Sect1.Stroke = Brushes.Gray
                Sect1.StrokeThickness = 2
                Sect1.Fill = WeirBrush
                Sect1.Opacity = sOpacity
                Select Case OrType(OrNo)
                    Case 1, 2
                        SpanStartX = Xcenter - (OrCheigh * 0.5)
                        X1LineT = SpanStartX
                        SpanStartY = OrElev(OrNo) + OrMaxHd(OrNo)
                        sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndY = BottomY
                        SpanEndX = SpanStartX
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = Xcenter + (OrCheigh * 0.5)
                        X2LineT = SpanEndX
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = SpanStartY
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                    Case 3
                        SpanStartX = Xcenter - (OrCheigh * 0.5)
                        X1LineT = SpanStartX
                        SpanStartY = OrElev(OrNo) + OrMaxHd(OrNo)
                        sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndY = BottomY
                        SpanEndX = SpanStartX
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = Xcenter + (OrCheigh * 0.5)
                        X2LineT = SpanEndX
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = SpanStartY
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                End Select

                Sect1.Data = Geometry.Parse(sData)
                CanvasOr.Children.Add(Sect1)

                ' The opening is drawn over the block in white, so it reads as a hole in the
                ' structure.
                Sect1 = New Path()
                Sect1.Stroke = Brushes.Gray
                Sect1.StrokeThickness = 2
                Sect1.Fill = Brushes.White
                Select Case OrType(OrNo)
                    Case 1
                        ' A 40-segment polygon approximates the round opening. Each point is at
                        ' Radius · (cos, sin) + (Radius, DatumY + Radius). The later shift adds
                        ' _scaleX + dx, where dx = OCenterX - Radius, so the x offsets cancel to
                        ' OCenterX + _scaleX = Xcenter. The circle ends up centred on (Xcenter,
                        ' OrElev).
                        Dim Opening As Single = RefDia * 0.5
                        Dim OCenterX As Single = BeginX + (XTicks * _scaleX * 0.5) - _scaleX
                        Dim dx As Single = OCenterX - Opening
                        Dim Radius As Single
                        Dim Oang As Double
                        Const pts = 40
                        Dim EllX(pts), EllY(pts) As Single
                        Dim DatumY As Single = OrElev(OrNo) - (RefDia * 0.5)
                        Radius = RefDia * 0.5

                        Dim StepX As Double = ((2 * Math.PI) / pts)
                        SharedIndex = -1
                        For Oang = 0 To (2 * Math.PI) Step StepX
                            SharedIndex += 1
                            ' Adding the step 40 times may not land exactly on 2π, so the loop can
                            ' make one more or one fewer pass. The index guard keeps it inside the
                            ' 41-slot arrays.
                            If SharedIndex <= pts Then
                                EllX(SharedIndex) = Radius * Math.Cos(Oang) + Radius
                                EllY(SharedIndex) = Radius * Math.Sin(Oang) + DatumY + Radius
                            End If
                        Next Oang

                        SpanStartX = EllX(0) + _scaleX + dx
                        SpanStartY = EllY(0)
                        sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                        For SharedIndex = 1 To pts
                            SpanEndX = EllX(SharedIndex) + _scaleX + dx
                            SpanEndY = EllY(SharedIndex)
                            sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        Next SharedIndex
                    Case 2
                        ' A slot opening: a rectangle OrSpan / InchesPerFt wide, centred on
                        ' Xcenter, one diameter tall and centred on OrElev.
                        SpanStartX = Xcenter - ((OrSpan(OrNo) / InchesPerFt) * 0.5)
                        SpanStartY = OrElev(OrNo) + (RefDia * 0.5)
                        sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX + (OrSpan(OrNo) / InchesPerFt)
                        SpanEndY = SpanStartY
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = OrElev(OrNo) - (RefDia * 0.5)
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                    Case 3
                        ' Choose the fewest columns, from 1 to 10, for which the row pitch (OrHt -
                        ' RefDia)/(rows - 1) exceeds one diameter. Example: OrHt 2, RefDia 0.25,
                        ' 20 holes. One column gives 1.75/19 = 0.09, two give 1.75/9 = 0.19, and
                        ' three columns of 7 rows (the last partly filled) give 1.75/6 = 0.29,
                        ' which is accepted.
                        Dim xHoles As Integer = OrHoles(OrNo)
                        ' With a single hole, the divisor xHoles - 1 is zero. Single division then
                        ' gives infinity or NaN instead of raising an error, so one column is
                        ' kept, and the xHoles = 1 case below sets the real values. If ten columns
                        ' are still too tight, ten are used anyway.
                        Dim NumberCols As Integer = 1
                        ColWidth = (OrHt(OrNo) - RefDia) / (xHoles - 1)
                        If ColWidth <= RefDia Then
                            NumberCols = 2
                            xHoles = CInt(Math.Ceiling(OrHoles(OrNo) / NumberCols))
                            ColWidth = (OrHt(OrNo) - RefDia) / (xHoles - 1)
                            If ColWidth <= RefDia Then
                                NumberCols = 3
                                xHoles = CInt(Math.Ceiling(OrHoles(OrNo) / NumberCols))
                                ColWidth = (OrHt(OrNo) - RefDia) / (xHoles - 1)
                                If ColWidth <= RefDia Then
                                    NumberCols = 4
                                    xHoles = CInt(Math.Ceiling(OrHoles(OrNo) / NumberCols))
                                    ColWidth = (OrHt(OrNo) - RefDia) / (xHoles - 1)
                                    If ColWidth <= RefDia Then
                                        NumberCols = 5
                                        xHoles = CInt(Math.Ceiling(OrHoles(OrNo) / NumberCols))
                                        ColWidth = (OrHt(OrNo) - RefDia) / (xHoles - 1)
                                        If ColWidth <= RefDia Then
                                            NumberCols = 6
                                            xHoles = CInt(Math.Ceiling(OrHoles(OrNo) / NumberCols))
                                            ColWidth = (OrHt(OrNo) - RefDia) / (xHoles - 1)
                                            If ColWidth <= RefDia Then
                                                NumberCols = 7
                                                xHoles = CInt(Math.Ceiling(OrHoles(OrNo) / NumberCols))
                                                ColWidth = (OrHt(OrNo) - RefDia) / (xHoles - 1)
                                                If ColWidth <= RefDia Then
                                                    NumberCols = 8
                                                    xHoles = CInt(Math.Ceiling(OrHoles(OrNo) / NumberCols))
                                                    ColWidth = (OrHt(OrNo) - RefDia) / (xHoles - 1)
                                                    If ColWidth <= RefDia Then
                                                        NumberCols = 9
                                                        xHoles = CInt(Math.Ceiling(OrHoles(OrNo) / NumberCols))
                                                        ColWidth = (OrHt(OrNo) - RefDia) / (xHoles - 1)
                                                        If ColWidth <= RefDia Then
                                                            NumberCols = 10
                                                            xHoles = CInt(Math.Ceiling(OrHoles(OrNo) / NumberCols))
                                                            ColWidth = (OrHt(OrNo) - RefDia) / (xHoles - 1)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' When every hole fits in one row, all holes become columns. ColWidth is
                        ' set to the plate height, and the row is later centred at OrElev + OrHt /
                        ' 2.
                        If xHoles = 1 Then
                            ColWidth = OrHt(OrNo)
                            NumberCols = OrHoles(OrNo)
                        End If
                        ' Columns are 1.5 diameters apart, so the plate is 1.5 diameters wide per
                        ' column. Its rectangle spans OrElev to OrElev + OrHt.
                        Dim OrificeWidth As Single = NumberCols * (RefDia * 1.5)
                        Dim DHead As New Path()
                        DHead.StrokeThickness = 1
                        DHead.Fill = Brushes.DarkSlateGray
                        DHead.Stroke = Brushes.DarkSlateGray
                        SpanStartX = Xcenter - (OrificeWidth * 0.5)
                        SpanStartY = OrElev(OrNo) + OrHt(OrNo)
                        sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndY = OrElev(OrNo)
                        SpanEndX = SpanStartX
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = Xcenter + (OrificeWidth * 0.5)
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = SpanStartY
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                        DHead.Data = Geometry.Parse(sData)
                        CanvasOr.Children.Add(DHead)
                        sData = ""
                        Dim OrX As Single 'X position of holes
                        Dim Texa As Single
                        ' Texa runs from -(n - 1) / 2 to (n - 1) / 2 across the columns, which
                        ' centres the grid on Xcenter. Example: three columns give -1, 0, 1, which
                        ' are offsets of -1.5, 0 and +1.5 diameters.
                        For SharedIndex = 0 To xHoles - 1
                            Texa = NumberCols - 1
                            Texa = (Texa * -0.5) - 1
                            For Col As Integer = 1 To NumberCols
                                Texa += 1
                                OrX = RefDia * Texa * 1.5

                                ScetyMax = Xcenter
                                Dim asHole As New Ellipse
                                asHole.Fill = Brushes.WhiteSmoke
                                asHole.Stroke = Brushes.WhiteSmoke
                                asHole.StrokeThickness = 0

                                If xHoles = 1 Then
                                    SpanStartY = YCanvasOr((OrElev(OrNo) + (ColWidth * 0.5)) - (RefDia * 0.5))
                                    SpanEndY = YCanvasOr((OrElev(OrNo) + (ColWidth * 0.5)) + (RefDia * 0.5))
                                Else
                                    ' Row r's hole spans OrElev + r · ColWidth up to one diameter
                                    ' higher; here ColWidth is the row pitch.
                                    SpanStartY = YCanvasOr(OrElev(OrNo) + (ColWidth * SharedIndex))
                                    SpanEndY = YCanvasOr(OrElev(OrNo) + (ColWidth * SharedIndex) + RefDia)
                                End If
                                SpanStartX = XCanvasOr(ScetyMax + OrX - (0.5 * RefDia))
                                SpanEndX = XCanvasOr(ScetyMax + OrX + (0.5 * RefDia))

                                ' Canvas y grows downward, so the lower elevation has the larger
                                ' canvas y. Height is therefore start minus end, and the top edge
                                ' is SpanEndY.
                                asHole.Height = SpanStartY - SpanEndY
                                asHole.Width = SpanEndX - SpanStartX
                                Canvas.SetLeft(asHole, SpanStartX)
                                Canvas.SetTop(asHole, SpanEndY)
                                ' Holes are numbered row by row, and numbers beyond OrHoles are
                                ' skipped, which leaves the last row partly filled. Example: 20
                                ' holes in 3 columns and 7 rows gives 19, 20, 21 in the last row;
                                ' only 21 is left out.
                                If SharedIndex * NumberCols + Col <= OrHoles(OrNo) Then CanvasOr.Children.Add(asHole)

                            Next
                        Next SharedIndex
                    Case Else
                End Select
                ' For types 1 and 2 this adds the white opening. For the plate type sData was just
                ' cleared, so an empty geometry is added.
                Sect1.Data = Geometry.Parse(sData)
                CanvasOr.Children.Add(Sect1)
                ' For types 1 and 2, sData still holds the opening outline, so the opening is
                ' refilled in water colour on top. For the plate, the stored water rectangle is
                ' laid over the plate and holes at half opacity.
                If OrQ(OrNo, 0) > 0 And (OrCurrentCalc(OrNo)) Then
                    Sect1 = New Path()
                    Sect1.Stroke = HGLBrush
                    If OrType(OrNo) = 3 Then
                        Sect1.StrokeThickness = 1
                    Else
                        Sect1.StrokeThickness = 2
                    End If
                    Sect1.Fill = HGLBrush
                    If OrType(OrNo) = 3 Then
                        Sect1.Opacity = 0.5
                        Sect1.Data = Geometry.Parse(TWData)
                        CanvasOr.Children.Add(Sect1)
                    Else
                        Sect1.Opacity = sOpacity
                        Sect1.Data = Geometry.Parse(sData)
                        CanvasOr.Children.Add(Sect1)
                    End If
                End If

                ' A half-transparent tailwater band is drawn between the structure edges, from
                ' OrTw down to the axis bottom, when the tailwater is above that bottom. The plate
                ' type has none.
                If OrTw(OrNo) > BottomY And OrType(OrNo) <> 3 Then
                    SpanStartX = X1LineT
                    SpanEndX = X2LineT
                    Dim TWP As New Path
                    TWP.ToolTip = "Tailwater"
                    TWP.Stroke = HGLBrush
                    TWP.Fill = HGLBrush
                    TWP.StrokeThickness = 0
                    TWP.Opacity = 0.5
                    sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(OrTw(OrNo)), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(OrTw(OrNo)), CultureInfo.InvariantCulture)
                    SpanEndY = BottomY
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                    TWP.Data = Geometry.Parse(sData)
                    CanvasOr.Children.Add(TWP)
                End If

            ' Profile view: the wall is drawn as a vertical strip of thickness eX centred on
            ' weirCC. The strip is thinner for the plate type, and both thicknesses are scaled by
            ' SIFeetFactor.
            Case 0
                ButOrDatumDn.Visibility = Visibility.Visible
                OrDataumLab.Visibility = Visibility.Visible
                ButOrDatumUp.Visibility = Visibility.Visible

                Select Case OrType(OrNo)
                    Case 1, 2
                        eX = (0.333 * SIFeetFactor)
                    Case 3
                        eX = (0.25 * SIFeetFactor)
                End Select
                Dim weirCC As Single = BeginX + (XTicks * _scaleX * 0.5)
                Dim HiLiWater As Boolean = False
                Dim OnWeir As Boolean = False

                ' YWater is where the falling flow meets the downstream surface. It stays at the
                ' axis bottom unless a tailwater case below raises it.
                Dim YWater As Single = BottomY

                sData = ""

                If OrQ(OrNo, 0) > 0 And (OrCurrentCalc(OrNo)) Then
                    ' WSELev starts as the drop from the opening's bottom edge (the invert for the
                    ' plate) to the axis bottom. For types 1 and 2 the tailwater then picks one of
                    ' three cases. Below the opening, the jet falls to the tailwater. Between the
                    ' opening's edges, the outflow is partly drowned (OnWeir). Above the opening's
                    ' top, it is fully drowned with no fall. Example: OrElev 100, RefDia 1, OrTw
                    ' 99 gives WSELev 0.5 and a free fall.
                    Dim WSELev As Single = OrElev(OrNo) - (0.5 * RefDia) - BottomY

                    If OrType(OrNo) = 3 Then WSELev = OrElev(OrNo) - BottomY
                    If OrType(OrNo) < 3 Then
                        If OrTw(OrNo) > BottomY And OrTw(OrNo) <= OrElev(OrNo) - (0.5 * RefDia) Then
                            WSELev = OrElev(OrNo) - (0.5 * RefDia) - OrTw(OrNo)
                            HiLiWater = True
                            OnWeir = False
                            YWater = OrTw(OrNo)
                        ElseIf OrTw(OrNo) > OrElev(OrNo) - (0.5 * RefDia) And OrTw(OrNo) < OrElev(OrNo) + (0.5 * RefDia) Then
                            WSELev = OrElev(OrNo) + (0.5 * RefDia) - OrTw(OrNo)
                            HiLiWater = True
                            OnWeir = True
                            YWater = OrTw(OrNo)
                        ElseIf OrTw(OrNo) >= OrElev(OrNo) + (0.5 * RefDia) Then
                            HiLiWater = True
                            WSELev = 0
                            OnWeir = True
                            YWater = OrTw(OrNo)
                        End If
                    End If

                    ' orheight is the fall used for the upper surface of the jet: WSELev plus the
                    ' opening height. For the plate, the opening height is the wetted plate
                    ' height, YTW - OrElev, capped at OrHt. Negative falls are clamped to zero.
                    Dim orheight As Single = WSELev + RefDia
                    If OrType(OrNo) = 3 Then
                        If YTW <= OrElev(OrNo) + OrHt(OrNo) Then
                            orheight = WSELev + (YTW - OrElev(OrNo))
                        Else
                            orheight = WSELev + OrHt(OrNo)
                        End If
                    End If
                    Dim WeirHead As Single = WSELev
                    If orheight < 0 Then orheight = 0
                    If WeirHead < 0 Then WeirHead = 0
                    Dim eF As Single
                    Dim WeirOutFlowT As Single
                    ' Uses the free-fall time √(2h / g) times the first-point velocity as the
                    ' horizontal travel of the jet. The upper surface uses orheight and the lower
                    ' uses WeirHead. Example: v = 8, h = 1, Gravity = 32.2 gives √0.0621 ≈ 0.249
                    ' and a travel of about 2.0.
                    eF = (2 / Gravity * orheight) ^ 0.5
                    WeirOutFlowT = OrVel(OrNo, 0) * eF
                    eF = (2 / Gravity * WeirHead) ^ 0.5
                    Dim WeirOutFlowD As Single
                    WeirOutFlowD = OrVel(OrNo, 0) * eF
                    Sect1 = New Path()
                    Sect1.Stroke = HGLBrush
                    Sect1.StrokeThickness = 0
                    Sect1.Fill = HGLBrush
                    Sect1.Opacity = sOpacity
                    ' One closed water polygon is traced. It starts at x = 0 on the YTW level and
                    ' runs to the wall's upstream face. It then drops to the top of the opening
                    ' (for the plate, YTW or the plate top, whichever is lower) and branches on
                    ' the tailwater case.
                    sData = ""
                    SpanStartX = 0
                    SpanStartY = YTW
                    sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                    SpanEndX = weirCC - (0.5 * eX)
                    SpanEndY = SpanStartY
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    If OrType(OrNo) = 3 Then
                        If YTW <= OrElev(OrNo) + OrHt(OrNo) Then
                            SpanEndY = YTW
                        Else
                            SpanEndY = OrElev(OrNo) + OrHt(OrNo)
                        End If
                    Else
                        SpanEndY = OrElev(OrNo) + (0.5 * RefDia)
                    End If
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    Dim StartX As Single
                    Dim StartY As Single
                    Dim Qeight As Single
                    ' Partly drowned: a quadratic curve with its control point at the tailwater
                    ' level drops the surface to the tailwater over twice WSELev. Both points are
                    ' clamped near the right edge of the plot. The polygon then runs along the
                    ' tailwater to the edge, down to the axis bottom, and back to the wall's
                    ' downstream face at the opening bottom.
                    If OnWeir And WSELev > 0 Then
                        StartX = SpanEndX + WSELev
                        If StartX > weirCC + ((BeginX + (XTicks * _scaleX)) * 0.25) Then StartX = weirCC + ((BeginX + (XTicks * _scaleX)) * 0.25)
                        StartY = SpanEndY
                        Qeight = YWater
                        SpanEndX = SpanEndX + (WSELev * 2)
                        If SpanEndX > (BeginX + (XTicks * _scaleX)) Then
                            SpanEndX = BeginX + (XTicks * _scaleX)
                        End If
                        SpanEndY = YWater
                        sData = sData & " Q " & Convert.ToString(XCanvasOr(StartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(Qeight), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)

                        SpanEndX = (BeginX + (XTicks * _scaleX))
                        SpanEndY = YWater
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)

                        SpanEndY = BottomY
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = weirCC + (eX * 0.5)
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = OrElev(OrNo) - (0.5 * RefDia)
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    Else
                        ' Fully drowned: the surface steps straight across the wall at the
                        ' tailwater level, with no curve.
                        If OnWeir And WSELev <= 0 Then
                            SpanEndX = weirCC + (eX * 0.5)
                            sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                            SpanEndY = YWater
                            sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                            SpanEndX = BeginX + (XTicks * _scaleX)
                            sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                            SpanEndY = BottomY
                            sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                            SpanEndX = weirCC + (eX * 0.5)
                            sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                            SpanEndY = OrElev(OrNo) - (0.5 * RefDia)
                            sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        Else
                            ' Free jet: the upper surface curves from the opening top out by
                            ' WeirOutFlowT to YWater. The control point three quarters of the way
                            ' out keeps the surface nearly level before it drops.
                            SpanEndX = weirCC + (eX * 0.5)
                            sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)

                            StartX = SpanEndX + (WeirOutFlowT * 0.75)
                            StartY = SpanEndY

                            SpanEndX = SpanEndX + WeirOutFlowT
                            SpanEndY = YWater

                            sData = sData & " Q " & Convert.ToString(XCanvasOr(StartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(StartY), CultureInfo.InvariantCulture) &
                                "," & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        End If
                    End If
                    ' With a tailwater below the opening, a tailwater pool is added downstream,
                    ' and the trace returns to the wall before the lower jet surface is drawn.
                    If HiLiWater And (Not OnWeir) Then
                        SpanEndX = BeginX + (XTicks * _scaleX)
                        SpanEndY = YWater
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = BottomY
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = weirCC + (eX * 0.5)
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = YWater
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    End If
                    ' The lower jet surface leaves YWater at WeirOutFlowD from the wall and curves
                    ' back to the opening bottom (the invert for the plate). This closes the space
                    ' under the jet.
                    If Not OnWeir Then
                        SpanEndX = weirCC + (eX * 0.5) + WeirOutFlowD
                        sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)

                        StartX = weirCC + (eX * 0.5) + (WeirOutFlowD * 0.75)
                        If OrType(OrNo) = 3 Then
                            Qeight = OrElev(OrNo)
                        Else
                            Qeight = OrElev(OrNo) - (0.5 * RefDia)
                        End If
                        SpanEndX = weirCC + (eX * 0.5)
                        SpanEndY = Qeight
                        sData = sData & " Q " & Convert.ToString(XCanvasOr(StartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(Qeight), CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    End If
                    ' Closes the polygon back down the upstream face of the wall to the axis
                    ' bottom, then to x = 0 and up to the start.
                    SpanEndX = (weirCC - (0.5 * eX))
                    If OrType(OrNo) = 3 Then
                        SpanEndY = OrElev(OrNo)
                    Else
                        SpanEndY = OrElev(OrNo) - (0.5 * RefDia)

                    End If
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    SpanEndY = BottomY
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    SpanEndX = 0
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)

                    Sect1.Data = Geometry.Parse(sData)
                    CanvasOr.Children.Add(Sect1)

                    ' The head dimension is a vertical line at 1.25 times weirCC. It spans from
                    ' YTW - OrHead (the tailwater or invert base) up to YTW, overrunning 4 pixels
                    ' each way. DrawLineArrow is called once in each direction.
                    Dim Sect2 = New Path()
                    Dim YHmidd As Single = 0
                    sData = ""
                    Sect2.Stroke = Brushes.DimGray
                    Sect2.StrokeThickness = 1
                    Sect2.Fill = Sect2.Stroke

                    SpanStartX = XCanvasOr(0 + (weirCC * 1.25))
                    SpanEndX = SpanStartX
                    SpanStartY = YCanvasOr(YTW - OrHead(OrNo, 0)) - 4
                    SpanEndY = YCanvasOr(YTW) + 4
                    sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                    DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

                    YHmidd = SpanStartY + ((SpanEndY - SpanStartY) * 0.5)

                    ' The extension lines run from just past the wall to 8 pixels beyond the
                    ' dimension line. The lower one is drawn only when the tailwater is below the
                    ' invert, because otherwise the base is the tailwater surface.
                    SpanEndX = SpanStartX + 8
                    SpanStartX = XCanvasOr(weirCC + (eX * 1.5))
                    SpanStartY = YCanvasOr(YTW)
                    SpanEndY = SpanStartY
                    sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    If OrTw(OrNo) < OrElev(OrNo) Then
                        SpanStartY = YCanvasOr(YTW - OrHead(OrNo, 0))
                        SpanEndY = SpanStartY
                        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    End If
                    Sect2.Data = Geometry.Parse(sData)
                    CanvasOr.Children.Add(Sect2)

                    aLabel = New Label()
                    aLabel.Content = "Head"
                    aLabel.Foreground = Brushes.DimGray
                    aLabel.FontFamily = New FontFamily("Arial")
                    aLabel.FontSize = 12
                    aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    aSize = aLabel.DesiredSize
                    ' The "Head" caption sits 8 pixels right of the dimension line and is centred
                    ' vertically on its midpoint.
                    SpanStartX = XCanvasOr(0 + (weirCC * 1.25)) + 8
                    SpanStartY = YHmidd
                    Canvas.SetLeft(aLabel, SpanStartX + (0 * aSize.Width))
                    Canvas.SetTop(aLabel, SpanStartY - (0.5 * aSize.Height))
                    CanvasOr.Children.Add(aLabel)

                End If
                ' The wall is drawn as two blocks that leave a gap for the opening. One runs from
                ' the opening bottom down to the axis bottom. The other runs from the opening top
                ' (the plate top for type 3) up to invert plus maximum head.
                Dim OrChole As New Path()
                OrChole.ToolTip = "Orifice Structure"
                OrChole.Stroke = Brushes.Gray
                OrChole.StrokeThickness = 1
                OrChole.Fill = WeirBrush
                OrChole.Opacity = 1
                SpanStartX = weirCC - (eX * 0.5)
                If OrType(OrNo) = 3 Then
                    SpanStartY = OrElev(OrNo)
                Else
                    SpanStartY = OrElev(OrNo) - (0.5 * RefDia)
                End If

                sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                SpanEndX = SpanStartX
                SpanEndY = BottomY
                sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                SpanEndX = SpanEndX + eX

                sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                SpanEndY = SpanStartY
                sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)

                OrChole.Data = Geometry.Parse(sData)
                CanvasOr.Children.Add(OrChole)

                OrChole = New Path()
                OrChole.ToolTip = "Orifice Structure"
                OrChole.Stroke = Brushes.Gray
                OrChole.StrokeThickness = 1
                OrChole.Fill = WeirBrush
                OrChole.Opacity = 1
                SpanStartX = weirCC - (eX * 0.5)
                If OrType(OrNo) = 3 Then
                    SpanStartY = OrElev(OrNo) + OrHt(OrNo)
                Else
                    SpanStartY = OrElev(OrNo) + (0.5 * RefDia)
                End If

                sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                SpanEndX = SpanStartX
                SpanEndY = OrElev(OrNo) + OrMaxHd(OrNo)
                sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                SpanEndX = SpanEndX + eX

                sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                SpanEndY = SpanStartY
                sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)

                OrChole.Data = Geometry.Parse(sData)
                CanvasOr.Children.Add(OrChole)

                ' The plate type fills the gap with a dark plate from OrElev to OrElev + OrHt.
                If OrType(OrNo) = 3 Then
                    OrChole = New Path()
                    OrChole.ToolTip = "Orifice Plate"
                    OrChole.Stroke = Brushes.DarkSlateGray
                    OrChole.StrokeThickness = 1
                    OrChole.Fill = Brushes.DarkSlateGray
                    SpanStartX = weirCC - (eX * 0.5)
                    SpanStartY = OrElev(OrNo)

                    sData = " M " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    SpanEndY = OrElev(OrNo) + OrHt(OrNo)
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    SpanEndX = SpanEndX + eX

                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    SpanEndY = SpanStartY
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanEndY), CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(XCanvasOr(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasOr(SpanStartY), CultureInfo.InvariantCulture)
                    OrChole.Data = Geometry.Parse(sData)
                    CanvasOr.Children.Add(OrChole)
                End If
        End Select

        ' The legend runs from the bottom left, 15 pixels above the canvas bottom. Each entry is a
        ' label followed by a swatch 4.5 % of the canvas width long. Setting SpanStartX to the
        ' swatch end chains the next entry after it.
        SpanStartX = 10
        SpanStartY = CanvasOr.Height - 15
        If OrTw(OrNo) > BottomY And OrHead(OrNo, 0) > 0 And OrType(OrNo) <> 3 Then
            aLabel = New Label()
            aLabel.Content = "  Tailwater "
            aLabel.Foreground = Brushes.Black
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontEms
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aSize = aLabel.DesiredSize
            Canvas.SetLeft(aLabel, SpanStartX)
            Canvas.SetTop(aLabel, SpanStartY - (aSize.Height * 0.5))
            CanvasOr.Children.Add(aLabel)

            Dim TWSect1 = New Path()
            TWSect1.Stroke = HGLBrush
            TWSect1.StrokeThickness = 8
            TWSect1.Opacity = 0.5
            SpanStartX = SpanStartX + aSize.Width
            SpanEndX = SpanStartX + (0.045 * CanvasOr.Width)

            sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            SpanEndY = SpanStartY
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            TWSect1.Data = Geometry.Parse(sData)
            CanvasOr.Children.Add(TWSect1)
            SpanStartX = SpanEndX
        End If

        If OrType(OrNo) = 3 Then
            aLabel = New Label()
            ' The plate legend reports the hole count and the diameter in the input unit (UnitIn),
            ' not the converted RefDia.
            aLabel.Content = "  Orifice Plate w/ " & Format(OrHoles(OrNo), "0") & " holes @ " & Format(OrDia(OrNo), "0.##") & " " & UnitIn & " Dia"
            aLabel.Foreground = Brushes.Black
            aLabel.FontFamily = New FontFamily("Arial")
            aLabel.FontSize = FontEms
            aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            aSize = aLabel.DesiredSize
            Canvas.SetLeft(aLabel, SpanStartX)
            Canvas.SetTop(aLabel, SpanStartY - (aSize.Height * 0.5))
            CanvasOr.Children.Add(aLabel)

            Dim TWSect1 = New Path()
            TWSect1.Stroke = Brushes.DarkSlateGray
            TWSect1.StrokeThickness = 6
            SpanStartX = SpanStartX + aSize.Width
            SpanEndX = SpanStartX + (0.045 * CanvasOr.Width)

            sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            SpanEndY = SpanStartY
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            TWSect1.Data = Geometry.Parse(sData)
            CanvasOr.Children.Add(TWSect1)
            SpanStartX = SpanEndX
        End If

        ' The two view captions are named, hit-testable and show a hand cursor. The active view's
        ' word is DarkGray and the other LightGray. Both use the same baseline at 93 % of the
        ' canvas height.
        Dim OrSect As New TextBlock

        OrSect.Text = "Section"
        OrSect.Name = "OrSection"
        OrSect.Cursor = Cursors.Hand
        OrSect.IsHitTestVisible = True
        Select Case OrView
            Case 1
                OrSect.Foreground = Brushes.LightGray
            Case 0
                OrSect.Foreground = Brushes.DarkGray
        End Select
        OrSect.FontFamily = New FontFamily("Arial Bold")
        OrSect.FontSize = 20
        OrSect.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = OrSect.DesiredSize
        SpanStartX = CanvasOr.Width * 0.5
        SpanStartY = CanvasOr.Height * 0.93
        ' "Section" starts half its own width right of the centre. "Profile" ends half its own
        ' width left of it, leaving a gap between them.
        Canvas.SetLeft(OrSect, SpanStartX + (0.5 * aSize.Width))
        Canvas.SetTop(OrSect, SpanStartY)
        CanvasOr.Children.Add(OrSect)

        OrSect = New TextBlock

        OrSect.Text = "Profile"
        OrSect.Name = "OrProfile"
        OrSect.Cursor = Cursors.Hand
        OrSect.IsHitTestVisible = True
        Select Case OrView
            Case 1
                OrSect.Foreground = Brushes.DarkGray
            Case 0
                OrSect.Foreground = Brushes.LightGray
        End Select
        OrSect.FontFamily = New FontFamily("Arial Bold")
        OrSect.FontSize = 20
        OrSect.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = OrSect.DesiredSize
        Canvas.SetLeft(OrSect, SpanStartX - (1.5 * aSize.Width))
        Canvas.SetTop(OrSect, SpanStartY)
        CanvasOr.Children.Add(OrSect)

        ' The title combines OrId with the view name and is centred over the tick area, 1.25 label
        ' heights above the top tick.
        aLabel = New Label()
        aLabel.IsHitTestVisible = False
        Select Case OrView
            Case 1
                aLabel.Content = OrId(OrNo) & " - Section"

            Case 0
                aLabel.Content = OrId(OrNo) & " - Profile"
        End Select

        aLabel.Foreground = Brushes.Gray
        aLabel.FontFamily = New FontFamily("Arial Bold")
        aLabel.FontSize = 18
        aLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        aSize = aLabel.DesiredSize
        SpanStartX = XCanvasOr(BeginX + (XTicks * _scaleX * 0.5))
        SpanStartY = YCanvasOr(TopY)
        Canvas.SetLeft(aLabel, SpanStartX - (0.5 * aSize.Width))
        Canvas.SetTop(aLabel, SpanStartY - (1.25 * aSize.Height))
        CanvasOr.Children.Add(aLabel)
    End Sub
End Class
