' Draws the riprap apron section for the selected line onto Canvas3, and falls back to
' PlotApronDiagram when the flow is zero, results are not current, the truncated apron bottom
' elevation is zero or below, or the apron length is not positive. DrawSurfaceApron first works
' out the vertical and horizontal ranges and tick spacing from the line's invert, rise, hydraulic
' grade and apron size. It then sets the padded bounds xMin3, xMax3, yMin3, yMax3 and Scy3 before
' any XCanvas3 or YCanvas3 call. Each shape is built as a path-markup string, parsed with
' Geometry.Parse and added in a fixed order (grid, axes, water, embankment, apron, arrows, pipe,
' labels), so later children paint over earlier ones. The outlet sits two tick intervals in from
' the left edge, and distance labels are measured from it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Reads the arrays at index LineNo and writes the shared layout fields (yMax3, yMin3, xMin3,
    ''' xMax3, Scy3, XTicks, YTicks, BeginX and the cursor fields) as it goes, so code reading those
    ''' fields afterwards sees this diagram's layout.
    ''' </summary>
    Sub DrawSurfaceApron()
        ' Clearing first means each call rebuilds the diagram from nothing, including when it
        ' falls back to the plain diagram.
        Canvas3.Children.Clear()
        ' Either a zero flow or results that are not current sends drawing to PlotApronDiagram
        ' instead.
        If QCh(LineNo) = 0 Or ResultsAreCurrent = False Then
            PlotApronDiagram() : Exit Sub
        End If

        Dim ctrlX, ctrlY, rightEdge, apronEnd, waterBottom As Single
        Dim textFontSize As Double = 12
        Dim yTop As Single
        Dim yBottom As Integer

        Dim caption As Label, textSize As Size
        Dim invertOffset As Single = 0, backSlope As Single

        Dim rise As Single
        ' A zero rise falls back to MnPS divided by InchesPerFt, so the top of the range still
        ' sits above the invert.
        If PRise(LineNo) = 0 Then
            rise = MnPS / InchesPerFt
        Else
            rise = PRise(LineNo)
        End If
        ' The sentinels let the first comparison win, so the top ends as the largest of the
        ' downstream crown, the upstream crown and HgDn.
        yMax3 = -10000
        yMin3 = 10000
        If InvD(LineNo) + rise > yMax3 Then yMax3 = InvD(LineNo) + rise
        If InvU(LineNo) + rise > yMax3 Then yMax3 = InvU(LineNo) + rise
        If HgDn(LineNo) > yMax3 Then yMax3 = HgDn(LineNo)

        ' Metric truncates and then adds 1, while the other branch uses CInt, which rounds to
        ' nearest with ties to even; e.g. 104.6 gives 105 here but 106 there.
        If GoMetric Then
            yMax3 = Fix(yMax3) + 1
        Else
            yMax3 = CInt(yMax3) + 1
        End If
        ' The bottom of the range is the apron bottom: the invert less ScourApronD over
        ' InchesPerFt, truncated toward zero; e.g. invert 100.4, depth 18 and InchesPerFt 12 give
        ' 98.9, then 98.
        yMin3 = InvD(LineNo) - ScourApronD(LineNo) / InchesPerFt
        yMin3 = Fix(yMin3)
        ' A bottom at or below zero sends drawing to the fallback diagram.
        If yMin3 <= 0 Then
            PlotApronDiagram() : Exit Sub
        End If
        xMin3 = 0
        xMax3 = ScourApronL(LineNo)
        ' A non-positive apron length also falls back; otherwise the span covers the apron plus
        ' PRise.
        If xMax3 <= 0 Then
            PlotApronDiagram() : Exit Sub
        End If
        xMax3 = xMax3 + PRise(LineNo)

        ' GetScx is called before TickInterval is read in the rounding below.
        GetScx()
        ' Rounds the span down to whole ticks and adds two; XTicks adds two more, so for a
        ' positive TickInterval the next test is met and xMax3 gains a tick. E.g. span 22 with
        ' TickInterval 5 gives xMax3 30, XTicks 8, then xMax3 35; xMax3 is later reassigned from
        ' XTicks.
        xMax3 = (Fix(xMax3 / TickInterval) + 2) * TickInterval
        XTicks = Int(xMax3 / TickInterval) + 2
        If XTicks * TickInterval >= xMax3 Then xMax3 = xMax3 + TickInterval
        ' Starts from six vertical divisions; the step chosen below then resets the count.
        YTicks = 6
        If GoMetric Then
            ' yBottom is one unit under the truncated bottom and is an Integer in both branches.
            yBottom = Fix(yMin3) - 1
        Else
            yBottom = CInt(Fix(yMin3) - 1)
        End If
        ' Adds 25 percent of the range as headroom above the highest elevation.
        yTop = yMax3 + (yMax3 - yMin3) * 0.25
        ' The raw step is a sixth of the range, truncated, then snapped down to the largest
        ' nonzero multiple of 25, 20, 10, 5, 2 or 1, else 0.5; e.g. range 13.5 gives raw 2, which
        ' only the multiple-of-2 test keeps, so the step is 2.
        Scy3 = Fix((yTop - yBottom) / YTicks)
        Dim yStep As Single = Scy3
        yStep = Fix(Scy3 / 25!) * 25!
        If yStep = 0 Then
            yStep = Fix(Scy3 / 20!) * 20!
            If yStep = 0 Then
                yStep = Fix(Scy3 / 10!) * 10!
                If yStep = 0 Then
                    yStep = Fix(Scy3 / 5!) * 5!
                    If yStep = 0 Then
                        yStep = Fix(Scy3 / 2) * 2
                        If yStep = 0 Then
                            yStep = Fix(Scy3)
                            ' Reached only when the raw step is under 1, so ranges shorter than
                            ' six units get half-unit steps.
                            If yStep = 0 Then yStep = 0.5
                        End If
                    End If
                End If
            End If
        End If

        ' Rounds the tick count, then moves it by one toward yTop; e.g. yBottom 97, yTop 110.5 and
        ' step 2 give 6.75, rounded to 7, and 97 + 14 exceeds 110.5, so the count drops to 6.
        YTicks = CInt(((yTop - yBottom) / yStep))
        If yBottom + yStep * YTicks < yTop Then
            YTicks += 1
        ElseIf yBottom + yStep * YTicks > yTop Then
            YTicks -= 1
        End If
        Scy3 = yStep
        ' A bottom two or more steps under the data minimum moves up one step, and one at or above
        ' the minimum moves down one, with the tick count following. For steps of 1 or more the
        ' top therefore stays put. For steps under 1, 1 / Scy3 * Scy3 is 1, so the Integer yBottom
        ' moves by a whole unit.
        If yBottom + 2 * Scy3 <= yMin3 Then
            If Scy3 < 1 Then
                yBottom = yBottom + 1 / Scy3 * Scy3
            Else
                yBottom = yBottom + Scy3
            End If
            YTicks = YTicks - 1
        ElseIf yBottom >= yMin3 Then
            If Scy3 < 1 Then
                yBottom = yBottom - 1 / Scy3 * Scy3
            Else
                yBottom = yBottom - Scy3
            End If
            YTicks = YTicks + 1
        End If
        ' yTop now lands exactly on the top grid line.
        yTop = yBottom + Scy3 * YTicks 'Max Vertical Scale Value
        ' These padded bounds leave 15 percent of the grid height above it, 22 percent below (0.11
        ' times twice the span) and an eighth of the width on each side for labels; they are all
        ' set before the first XCanvas3 or YCanvas3 call below.
        yMax3 = yBottom + 1.15 * (Scy3 * YTicks)
        yMin3 = yBottom - 0.11 * (yBottom + 2 * (Scy3 * YTicks) - yBottom)
        xMin3 = -0.125 * (TickInterval * XTicks)
        xMax3 = 0 + 1.125 * (TickInterval * XTicks)
        ' Zero is the x of the left grid edge, and the outlet is placed relative to it.
        BeginX = 0

        'Axes
        Dim gridLine As Single
        Dim gridDivisions As Single
        Dim subLines As Integer, tick As Integer
        Dim Ps = New Path

        sData = "" : Ps.Stroke = Brushes.LightGray : Ps.StrokeThickness = 1 : Ps.IsHitTestVisible = False
        ' Minor lines per step are twice the step, halved above 10 and capped at 5 from 10 up;
        ' e.g. step 2 gives 4, step 5 gives 10 then 5, step 25 gives 50, 25, then 5, and step 0.5
        ' gives 1.
        gridDivisions = CInt(Scy3 * 2)
        If gridDivisions > 10 Then gridDivisions = gridDivisions / 2
        If gridDivisions >= 10 Then gridDivisions = 5
        CurrentX = XCanvas3(BeginX) : EndX = XCanvas3(BeginX + XTicks * TickInterval)
        ' For each step interval the inner loop adds gridDivisions lines at fractions of a step,
        ' the last one landing on the next major line; every line goes into one path string.
        For CursorX = 0 To YTicks - 1
            gridLine = CursorX
            subLines = CInt(gridDivisions)
            For ColumnIndex = 1 To subLines
                gridLine += 1 / gridDivisions
                CurrentY = YCanvas3(yBottom + gridLine * Scy3) : EndY = CurrentY
                ' InvariantCulture keeps a period as the decimal separator, which Geometry.Parse
                ' expects; a culture using commas would otherwise garble the markup.
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            Next
        Next
        Ps.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(Ps)

        '## new xaxis path- leave this one in
        Dim Pv As New Path
        ' The outlet sits two tick intervals from the left edge, and the Integer type rounds that
        ' product to a whole number.
        Dim outletX As Integer = BeginX + TickInterval * 2
        sData = "" : Pv.Stroke = Brushes.DarkSlateGray : Pv.StrokeThickness = 1 : Pv.IsHitTestVisible = False

        For CursorX = 0 To XTicks
            CurrentX = XCanvas3(BeginX + CursorX * TickInterval) : EndX = CurrentX
            ' Each vertical line starts 1 percent of the canvas height past the bottom grid line
            ' and runs to yTop.
            CurrentY = YCanvas3(yBottom) + 0.01 * Canvas3.Height : EndY = YCanvas3(yTop)
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            ' Labels subtract outletX so the outlet reads 0 and the pipe side is negative; e.g.
            ' TickInterval 5 labels the lines -10, -5, 0, 5 and so on.
            caption = New Label() : caption.IsHitTestVisible = False : caption.Content = Format(BeginX + CursorX * TickInterval - outletX, "0") : caption.Foreground = Brushes.Black : caption.FontFamily = New FontFamily("Arial") : caption.FontSize = textFontSize
            ' Measuring against an infinite size fills DesiredSize, so the label can be centred on
            ' its line.
            caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize : Canvas.SetLeft(caption, CurrentX - 0.5 * textSize.Width) : Canvas.SetTop(caption, CurrentY) : Canvas3.Children.Add(caption)
        Next
        Pv.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(Pv) 'End ## xaxis

        '## axis label X
        caption = New Label() : caption.IsHitTestVisible = False : caption.Content = "Distance (" & UnitFeet & ")" : caption.Foreground = Brushes.Black : caption.FontFamily = New FontFamily("Arial") : caption.FontSize = textFontSize
        caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize
        ' The axis title is centred under the right end, 1.1 label heights past the bottom grid
        ' line, so it clears the distance labels.
        CurrentX = XCanvas3(BeginX + XTicks * TickInterval)
        CurrentY = YCanvas3(yBottom)
        Canvas.SetLeft(caption, CurrentX - 0.5 * textSize.Width) : Canvas.SetTop(caption, CurrentY + 1.1 * textSize.Height)
        Canvas3.Children.Add(caption)
        '## end axis label

        Dim Pz As New Path
        sData = "" : Pz.Stroke = Brushes.DarkSlateGray : Pz.StrokeThickness = 1 : Pz.IsHitTestVisible = False
        For tick = 0 To YTicks
            ' Major horizontal lines overhang both ends by 1 percent of the canvas width, and each
            ' gets an elevation label on both sides.
            CurrentX = XCanvas3(BeginX) - 0.01 * Canvas3.Width : EndX = XCanvas3(BeginX + XTicks * TickInterval) + 0.01 * Canvas3.Width : CurrentY = YCanvas3(yBottom + tick * Scy3) : EndY = CurrentY
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            ' Fix(value * 100) / 100 truncates to two decimals before UnitFormat is applied; e.g.
            ' 98.567 becomes 98.56.
            caption = New Label() : caption.Content = Format(Fix((yBottom + tick * Scy3) * 100) / 100, UnitFormat) : caption.Foreground = Brushes.Black : caption.FontFamily = New FontFamily("Arial") : caption.FontSize = textFontSize
            caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize : Canvas.SetLeft(caption, CurrentX - 1.2 * textSize.Width) : Canvas.SetTop(caption, CurrentY - 0.5 * textSize.Height) : Canvas3.Children.Add(caption)
            caption = New Label() : caption.IsHitTestVisible = False : caption.Content = Format(Fix((yBottom + tick * Scy3) * 100) / 100, UnitFormat) : caption.Foreground = Brushes.Black : caption.FontFamily = New FontFamily("Arial") : caption.FontSize = textFontSize
            caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize : Canvas.SetLeft(caption, EndX + 0.01 * Canvas3.Width) : Canvas.SetTop(caption, CurrentY - 0.5 * textSize.Height) : Canvas3.Children.Add(caption)
        Next
        Pz.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(Pz)

        'Axes Labels
        caption = New Label() : caption.IsHitTestVisible = False : caption.Content = "Elev (" & UnitFeet & ")" : caption.Foreground = Brushes.Black : caption.FontFamily = New FontFamily("Arial") : caption.FontSize = textFontSize
        caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize
        CurrentX = XCanvas3(BeginX) - 0.01 * Canvas3.Width : CurrentY = YCanvas3(yTop)
        Canvas.SetLeft(caption, CurrentX - 1.1 * textSize.Width) : Canvas.SetTop(caption, CurrentY - 1.5 * textSize.Height) : Canvas3.Children.Add(caption)
        caption = New Label() : caption.IsHitTestVisible = False : caption.Content = "Elev (" & UnitFeet & ")" : caption.Foreground = Brushes.Black : caption.FontFamily = New FontFamily("Arial") : caption.FontSize = textFontSize
        caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize
        CurrentX = XCanvas3(BeginX + XTicks * TickInterval) + 0.01 * Canvas3.Width : CurrentY = YCanvas3(yTop)
        Canvas.SetLeft(caption, CurrentX - 0.5 * textSize.Width) : Canvas.SetTop(caption, CurrentY - 1.5 * textSize.Height) : Canvas3.Children.Add(caption)

        caption = New Label() : caption.IsHitTestVisible = False
        ' With no line ID the title uses the line number, e.g. "Line No. 3 - Riprap Apron
        ' Section"; otherwise it uses the ID alone.
        If LId(LineNo) = "" Then
            caption.Content = LId(LineNo) & "Line No. " & LineNo.ToString & " - Riprap Apron Section"
        Else
            caption.Content = LId(LineNo) & " - Riprap Apron Section"
        End If
        caption.Foreground = Brushes.Gray : caption.FontFamily = New FontFamily("Arial Bold") : caption.FontSize = 18
        caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize
        ' The title is centred at the middle of the x range, just above yTop.
        CurrentX = XCanvas3(BeginX + XTicks * TickInterval * 0.5) : CurrentY = YCanvas3(yTop)
        Canvas.SetLeft(caption, CurrentX - 0.5 * textSize.Width) : Canvas.SetTop(caption, CurrentY - 1.25 * textSize.Height) : Canvas3.Children.Add(caption)


        ' Water is drawn before the embankment, apron and pipe, so those later children paint over
        ' it.
        If BtnSurfWater.IsChecked = True Then 'Surface Water
            Dim waterPath As Path = New Path
            Dim waterOpacity As Double = 0.6
            Dim jetTop, jetBottom As Single
            If ResultsAreCurrent = True Then
                Dim depthTop As Single = invertOffset + DepD(LineNo)
                Dim depthBottom As Single = invertOffset
                ' Outlet flow top and bottom are measured above StartHG, read with Val so
                ' non-numeric text counts as 0, and each is floored at zero.
                depthTop = InvD(LineNo) + DepD(LineNo) - Val(StartHG(LineNo))
                depthBottom = InvD(LineNo) - Val(StartHG(LineNo))
                If depthTop < 0 Then depthTop = 0
                If depthBottom < 0 Then depthBottom = 0
                ' The horizontal throw of a jet falling h is VDn times the fall time sqrt(2h / g);
                ' e.g. VDn 10 and h 3.22 with Gravity 32.2 give about 4.47. The top throw is
                ' clipped so it ends at the right edge.
                Dim fallFactor As Single = (2 / Gravity * depthTop) ^ 0.5 : jetTop = VDn(LineNo) * fallFactor
                If jetTop + outletX > BeginX + XTicks * TickInterval Then jetTop = BeginX + XTicks * TickInterval - outletX
                fallFactor = (2 / Gravity * depthBottom) ^ 0.5 : jetBottom = VDn(LineNo) * fallFactor
                waterPath = New Path : waterPath.Stroke = HGLBrush : waterPath.StrokeThickness = 0 : waterPath.Fill = HGLBrush : waterPath.Opacity = waterOpacity

                ' The outline runs from the left edge at HgDn to the outlet, curves to the top
                ' jet's landing at waterBottom (invert plus ScourApronWd) and goes on to the right
                ' edge. It then drops to the invert level, returns to the outlet, traces the lower
                ' jet back and closes along the invert to the left edge.
                CurrentX = XCanvas3(BeginX) : CurrentY = YCanvas3(HgDn(LineNo))
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(outletX) : EndY = CurrentY
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(outletX + jetTop) : EndY = InvD(LineNo) - invertOffset + ScourApronWd(LineNo) : waterBottom = EndY : EndY = YCanvas3(EndY)
                ' A control point at HGL height and 75 percent of the throw makes the curve leave
                ' the outlet horizontally before bending toward the landing point.
                ctrlX = XCanvas3(outletX + jetTop * 0.75) : ctrlY = CurrentY
                sData = sData & " Q " & Convert.ToString(ctrlX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ctrlY, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(BeginX + XTicks * TickInterval)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndY = YCanvas3(InvD(LineNo) - invertOffset)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(outletX)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                ' At the outlet the lower edge is capped at the invert, so the lower jet does not
                ' start above it.
                If waterBottom > InvD(LineNo) Then waterBottom = InvD(LineNo)
                EndY = YCanvas3(waterBottom)
                sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(outletX + jetBottom) : sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndY = YCanvas3(InvD(LineNo))
                EndX = XCanvas3(outletX) : ctrlX = XCanvas3(outletX + jetBottom * 0.75) : ctrlY = EndY : sData = sData & " Q " & Convert.ToString(ctrlX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ctrlY, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                EndX = XCanvas3(BeginX) : sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                ' Returning to the start point closes the fill, and the 0.6 opacity lets the grid
                ' show through.
                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) : waterPath.Data = Geometry.Parse(sData) : Canvas3.Children.Add(waterPath)
            End If
        End If

        'Embankment
        Dim shapePath : shapePath = New Path()
        ' The embankment polygon runs from the outlet top down to the invert, right to the edge,
        ' down to yBottom, left to x = 0, up to the back-slope height and back. The outlet top is
        ' GroundElevationDown when positive, else the pipe crown.
        shapePath.Stroke = EmbankBrush : shapePath.StrokeThickness = 0 : shapePath.Fill = EmbankBrush
        shapePath.IsHitTestVisible = False
        CurrentX = XCanvas3(outletX)
        If GroundElevationDown(LineNo) > 0 Then
            CurrentY = YCanvas3(GroundElevationDown(LineNo))
        Else
            CurrentY = YCanvas3(InvD(LineNo) + PRise(LineNo))
        End If
        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        EndX = CurrentX : EndY = YCanvas3(InvD(LineNo))
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndX = XCanvas3(BeginX + XTicks * TickInterval)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndY = YCanvas3(yBottom)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndX = XCanvas3(0)
        ' backSlope is the ground rise per unit length from GroundElevationDown to EndElevations
        ' over ReachLengths; e.g. 100 to 102 over 200 gives 0.01, so with outletX 10 the left top
        ' sits at 100.1. A falling slope or no ground elevation leaves the top level.
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture) : backSlope = (EndElevations(LineNo) - GroundElevationDown(LineNo)) / ReachLengths(LineNo)
        If backSlope >= 0 And GroundElevationDown(LineNo) > 0 Then
            EndY = YCanvas3(GroundElevationDown(LineNo) + outletX * backSlope)
        Else
            EndY = CurrentY
        End If
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture) '- backslope
        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        shapePath.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(shapePath)

        'Ditch 
        Dim ditchPath As Path = New Path : ditchPath.Stroke = Brushes.Gray : ditchPath.StrokeThickness = 2 : ditchPath.Fill = Brushes.LightGray : CurrentX = XCanvas3(outletX) - 1 : CurrentY = YCanvas3(InvD(LineNo) - invertOffset)
        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        EndX = XCanvas3(outletX + ScourApronL(LineNo)) : EndY = CurrentY : sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture) : EndY = YCanvas3(InvD(LineNo) - invertOffset - ScourApronD(LineNo) / InchesPerFt) : sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture) : EndX = CurrentX : sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture) : sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        ' These are the dimension marks. A horizontal line runs along the apron bottom from 20 px
        ' right of the apron end to halfway between the apron end and the right edge. A vertical
        ' line stands 20 px left of that point, inset 6 px from the apron bottom and from the
        ' invert.
        ditchPath.Data = Geometry.Parse(sData) : Canvas3.Children.Add(ditchPath) : shapePath = New Path() : shapePath.Stroke = Brushes.Black : shapePath.Fill = Brushes.Black : shapePath.StrokeThickness = 1 : sData = "" : CurrentY = YCanvas3(InvD(LineNo) - invertOffset - ScourApronD(LineNo) / InchesPerFt) : EndY = CurrentY : CurrentX = XCanvas3(outletX + ScourApronL(LineNo)) + 20 : rightEdge = BeginX + XTicks * TickInterval : apronEnd = outletX + ScourApronL(LineNo) : EndX = XCanvas3(apronEnd + 0.5 * (rightEdge - apronEnd)) : sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) : sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture) : CurrentY = CurrentY - 6 : EndY = YCanvas3(InvD(LineNo) - invertOffset) + 6 : CurrentX = EndX - 20 : EndX = CurrentX : sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) : sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        ' DrawLineArrow is called with the end points in both orders, once for each end of the
        ' vertical dimension line.
        DrawLineArrow(CurrentX, EndX, CurrentY, EndY) : DrawLineArrow(EndX, CurrentX, EndY, CurrentY) : shapePath.Data = Geometry.Parse(sData) : Canvas3.Children.Add(shapePath)
        ' The depth label shows ScourApronD with UnitIn, unconverted, beside the dimension line at
        ' its mid-height.
        caption = New Label() : caption.Content = Format(ScourApronD(LineNo), "0") & " " & UnitIn : caption.Foreground = Brushes.Black : caption.FontFamily = New FontFamily("Arial") : caption.FontSize = textFontSize : caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize : CurrentY = EndY + (CurrentY - EndY) * 0.5 : Canvas.SetLeft(caption, CurrentX - 0.0 * textSize.Width) : Canvas.SetTop(caption, CurrentY - 0.5 * textSize.Height) : Canvas3.Children.Add(caption)


        ' Only with surface water shown, an arrow spans the last tick interval of the apron at
        ' half the pipe rise above the invert. It ends 4 px before the apron end and is labelled
        ' with ScourApronVel.
        If BtnSurfWater.IsChecked = True And ResultsAreCurrent = True Then 'Surface Water
            Dim arrowBrush As New SolidColorBrush(Color.FromRgb(48, 48, 48)) : Dim arrowPath As New Path : arrowPath.Stroke = arrowBrush : arrowPath.Fill = arrowBrush : arrowPath.StrokeThickness = 1 : sData = ""
            CurrentY = YCanvas3(InvD(LineNo) + PRise(LineNo) * 0.5) : EndY = CurrentY
            CurrentX = XCanvas3(outletX + ScourApronL(LineNo) - TickInterval) + 4 : EndX = XCanvas3(outletX + ScourApronL(LineNo)) - 4
            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) : sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
            arrowPath.Data = Geometry.Parse(sData) : Canvas3.Children.Add(arrowPath)
            caption = New Label() : caption.Content = Format(ScourApronVel(LineNo), UnitFormat) + " " + UnitVel : caption.Foreground = arrowBrush : caption.FontFamily = New FontFamily("Arial") : caption.FontSize = textFontSize
            caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize : Canvas.SetLeft(caption, CurrentX + (EndX - CurrentX) * 0.5 - 0.5 * textSize.Width) : Canvas.SetTop(caption, CurrentY - 1 * textSize.Height)
            Canvas3.Children.Add(caption)
        End If
        'Line
        Dim linePath As Path = New Path
        ' Fill follows the section type: 1 is light gray (the WhiteSmoke setting is replaced at
        ' once), 0 and 2 use LineBrush, and 4 uses LineBrushArchProf; any other value sets no
        ' fill.
        Select Case LType(LineNo)
            Case 1
                linePath.Fill = Brushes.WhiteSmoke
                linePath.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                linePath.StrokeThickness = 1

            Case 0, 2 : linePath.Fill = LineBrush : linePath.StrokeThickness = 1
            Case 4 : linePath.Fill = LineBrushArchProf : linePath.StrokeThickness = 1
        End Select
        linePath.Stroke = Brushes.Gray
        ' The pipe is a quadrilateral from the left edge to the outlet, its left end raised by
        ' SLInv times outletX; e.g. InvD 100, SLInv 0.02, outletX 10 and PRise 3 put the left
        ' invert at 100.2 and the crown at 103.2.
        CurrentX = XCanvas3(BeginX) : CurrentY = YCanvas3(InvD(LineNo) + SLInv(LineNo) * outletX + PRise(LineNo))
        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        EndX = CurrentX : EndY = YCanvas3(InvD(LineNo) + SLInv(LineNo) * outletX)
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndX = XCanvas3(outletX) : EndY = YCanvas3(InvD(LineNo))
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndX = XCanvas3(outletX) : EndY = YCanvas3(InvD(LineNo) + PRise(LineNo)) : sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        linePath.Data = Geometry.Parse(sData)
        Canvas3.Children.Add(linePath)
        ' The size label uses InchesPerFt. A circular section shows the rise only; others show
        ' rise x span plus a shape suffix. More than one barrel appends the count, e.g. "24 x 36
        ' Ell (2b)".
        If LType(LineNo) = 0 Then
            sData = Format(PRise(LineNo) * InchesPerFt, "0") & " " & UnitIn & " Circ"
        Else
            sData = Format(PRise(LineNo) * InchesPerFt, "0") & " x " & Format(PSpan(LineNo) * InchesPerFt, "0")
            Select Case LType(LineNo)
                Case 1 : sData = sData & " Rect"
                Case 2 : sData = sData & " Ell"
                Case 4 : sData = sData & " Arch"
            End Select
        End If
        If BaseNodeCount(LineNo) > 1 Then sData = sData & " (" & Format(BaseNodeCount(LineNo), "0") & "b)"
        caption = New Label() : caption.Content = sData : caption.Foreground = Brushes.Black : caption.FontFamily = New FontFamily("Arial") : caption.FontSize = textFontSize
        ' The size label is centred between the pipe's left crown and the outlet invert, halfway
        ' along its length.
        caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize : EndY = YCanvas3(InvD(LineNo))
        CurrentY = EndY + (CurrentY - EndY) * 0.5
        CurrentX = CurrentX + (EndX - CurrentX) * 0.5
        Canvas.SetLeft(caption, CurrentX - 0.5 * textSize.Width) : Canvas.SetTop(caption, CurrentY - 0.5 * textSize.Height)
        Canvas3.Children.Add(caption)

        ' The outlet velocity arrow spans the first tick interval past the outlet, inset 4 px at
        ' each end, and is labelled with VDn.
        If BtnSurfWater.IsChecked = True And ResultsAreCurrent = True Then 'Surface Water
            Dim arrowBrush As New SolidColorBrush(Color.FromRgb(48, 48, 48)) : Dim arrowPath As New Path : arrowPath.Stroke = arrowBrush : arrowPath.Fill = arrowBrush : arrowPath.StrokeThickness = 1 : sData = ""
            CurrentY = YCanvas3(InvD(LineNo) + PRise(LineNo) * 0.5) : EndY = CurrentY
            CurrentX = XCanvas3(outletX) + 4 : EndX = XCanvas3(outletX + TickInterval) - 4
            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) : sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            DrawLineArrow(EndX, CurrentX, EndY, CurrentY)
            arrowPath.Data = Geometry.Parse(sData) : Canvas3.Children.Add(arrowPath)
            caption = New Label() : caption.Content = Format(VDn(LineNo), UnitFormat) + " " + UnitVel : caption.Foreground = arrowBrush : caption.FontFamily = New FontFamily("Arial") : caption.FontSize = textFontSize
            caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize : Canvas.SetLeft(caption, CurrentX + (EndX - CurrentX) * 0.5 - 0.5 * textSize.Width) : Canvas.SetTop(caption, CurrentY - 1 * textSize.Height)
            Canvas3.Children.Add(caption)
        End If

        'Section/Plan - Bottom Toggle
        Dim Pt = New TextBlock : Pt.Text = "Section" : Pt.Name = "ApronSection" : Pt.Cursor = Cursors.Hand
        Pt.IsHitTestVisible = True
        ' When ApronSectionView is False, Section gets the darker gray and Plan the lighter; when
        ' it is True the shades swap.
        If ApronSectionView = False Then
            Pt.Foreground = Brushes.Gray
        Else
            Pt.Foreground = Brushes.LightGray
        End If
        Pt.FontFamily = New FontFamily("Arial Bold") : Pt.FontSize = 20
        Pt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = Pt.DesiredSize : CurrentX = Canvas3.Width / 2 : CurrentY = Canvas3.Height * 0.925
        Canvas.SetLeft(Pt, CurrentX - 1.9 * textSize.Width) : Canvas.SetTop(Pt, CurrentY) : Canvas3.Children.Add(Pt)
        Pt = New TextBlock : Pt.Text = "Plan" : Pt.Name = "ApronPlan" : Pt.Cursor = Cursors.Hand
        Pt.IsHitTestVisible = True
        If ApronSectionView = False Then
            Pt.Foreground = Brushes.LightGray
        Else
            Pt.Foreground = Brushes.Gray
        End If
        Pt.FontFamily = New FontFamily("Arial Bold") : Pt.FontSize = 20
        Pt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = Pt.DesiredSize
        Canvas.SetLeft(Pt, CurrentX - 0.5 * textSize.Width) : Canvas.SetTop(Pt, CurrentY) : Canvas3.Children.Add(Pt)

        ' The summary caption is centred in the apron rectangle and lists class, D50 and flow. For
        ' any barrel count other than 1 the flow is per barrel; e.g. Q 60 over 3 barrels shows 20.
        CurrentX = XCanvas3(outletX + ScourApronL(LineNo) * 0.5)
        CurrentY = YCanvas3(InvD(LineNo) - invertOffset - ScourApronD(LineNo) / InchesPerFt * 0.5)
        caption = New Label
        sData = "Riprap Apron FHWA Class " & ScourApronClass(LineNo).ToString
        sData = sData & ", D50 = " & ScourApronD50(LineNo).ToString & " " & UnitIn
        If BaseNodeCount(LineNo) = 1 Then
            sData = sData & ", Q = " & Format(QCh(LineNo), UnitFormat) & " " & UnitQ
        Else
            sData = sData & ", Q / " & BaseNodeCount(LineNo).ToString & " barrels = " & Format(QCh(LineNo) / BaseNodeCount(LineNo), UnitFormat) & " " & UnitQ
        End If
        caption.Content = sData
        caption.Foreground = Brushes.Black : caption.FontFamily = New FontFamily("Arial Italic") : caption.FontSize = textFontSize
        caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity)) : textSize = caption.DesiredSize
        Canvas.SetLeft(caption, CurrentX - textSize.Width * 0.5)
        Canvas.SetTop(caption, CurrentY - textSize.Height * 0.5)
        Canvas3.Children.Add(caption)
    End Sub

End Class
