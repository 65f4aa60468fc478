' Draws the cross-section chart of the current channel ChNo onto CanvasCh as WPF Path and Label
' children built from path mini-language strings. PlotChSec first finds data limits for the
' channel type, then rounds them into tick spacings (_scaleX from GetScx, _scaleY chosen here) and
' a plotting window with margins. Every call to XCanvasCh and YCanvasCh comes after those limits
' and the fields BottomY, TopY, BeginX, XTicks and YTicks are final. It then draws the grid, axes
' and labels, then the water fill and optional energy line when results are current, and finally
' the channel outline. It works through shared fields such as sData, SpanStartX/Y and SpanEndX/Y,
' which every drawing step overwrites.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

#Region "Sections: Canvas Drawing Methods"
    ''' <summary>
    ''' Rebuilds the whole section plot from scratch on each call by clearing CanvasCh. Types 1 to 5
    ''' are drawn from the station/elevation table StaEl; types 6 to 9 are drawn from ChDepthDia and
    ''' ChBWidth, converted from inches by InchesPerFt and centred on the X axis. If drawing the
    ''' water surface throws, the channel's stored results are zeroed, but the outline is still
    ''' drawn afterwards.
    ''' </summary>
    Public Sub PlotChSec()
        'Routine to plot cross sections for channels
        'Called by: modEditor.GetDrawData
        'MainWindow.vb
        '-XCanvas & YCanvas
        'Scope: Module
        '(See CAD Notes in HGL Channel.pptx dated 5-9-22)
        Dim FoundAnchor, FoundFinal As Boolean
        Dim StaUp, StaDn, Dist, DepthDia As Single
        Dim WidthDn, DiaUp As Single
        Dim StartAngle, EndAngle, Angle As Double
        ' Both variables are pointed at a fresh Path before each figure, so every figure becomes
        ' its own canvas child with its own stroke settings.
        Dim Path, VelPath As Path
        Dim Pt, TickCount As Single
        Dim SinTheta As Double
        Dim ElevValue As Single
        Dim TextLabel As Label
        Dim LabelSize As System.Windows.Size
        Dim LabelFontSize As Double = 12
        Dim PtCount As Integer

        CheckEGLCh.Visibility = Visibility.Visible
        ChDockPanel.Visibility = Visibility.Visible
        CanvasCh.Children.Clear()

        ' CanvasRatio is only refreshed once the canvas has been laid out; before that it keeps
        ' its previous value.
        If CanvasCh.ActualHeight > 0 And CanvasCh.ActualWidth > 0 Then
            CanvasRatio = CanvasCh.ActualHeight / CanvasCh.ActualWidth
        End If

        ' Pins Width and Height to the laid-out size, because later steps read CanvasCh.Width and
        ' Height for aspect ratios, pixel offsets and legend placement.
        CanvasCh.Width = CanvasCh.ActualWidth
        CanvasCh.Height = CanvasCh.ActualHeight

        ' OutlineOffset and VelOffset are set at the X tick labels to choose how station values
        ' are turned into printed labels.
        Dim OutlineOffset As Single = 0
        Dim VelOffset As Single = 0
        Dim WseOpacity As Single = 0.8F

        ' yMin starts at the invert elevation, and no case below lowers it, so the grid never
        ' reaches below the invert.
        yMin = ChInvEl(ChNo)
        yMax = yMin

        ' xMin starts at a large sentinel so the first accepted station replaces it.
        xMax = 0
        xMin = 10000000

        'Preset limits and get max min X and Y values
        Select Case ChType(ChNo)
            ' Open sections take their extent from the user station/elevation points.
            Case 1, 2, 3, 4, 5
                For SharedIndex = 1 To MaxUserPts
                    ' Rows with an elevation of zero or less are left out of the extent, so
                    ' unfilled table rows do not pull xMin to zero.
                    If StaEl(SharedIndex, 1, ChNo) > 0 Then
                        If StaEl(SharedIndex, 0, ChNo) > xMax Then
                            xMax = (StaEl(SharedIndex, 0, ChNo))
                        End If
                        If StaEl(SharedIndex, 0, ChNo) < xMin Then
                            xMin = (StaEl(SharedIndex, 0, ChNo))
                        End If
                        If StaEl(SharedIndex, 1, ChNo) > yMax Then
                            yMax = StaEl(SharedIndex, 1, ChNo)
                        End If
                    End If
                Next
            ' For a circular section both width and height are the diameter in feet. For example,
            ' a 24 in diameter with 12 in per ft gives 2 ft.
            Case 6
                xMin = 0
                xMax = ChDepthDia(ChNo) / InchesPerFt
                yMin = ChInvEl(ChNo)
                yMax = yMin + ChDepthDia(ChNo) / InchesPerFt

                'Force X and Y values to same scale
                Dim cr As Double = CanvasCh.Width / CanvasCh.Height
                TotalX = xMax
                TotalY = yMax - yMin
                ' Widens the X range until it fills the canvas proportion. For example, with a 2
                ' ft range and an 800 by 400 canvas, cr is 2, and 2 / 2 = 1 is less than 2, so
                ' TotalX becomes 4 and xMax becomes 4. Only xMax takes the result.
                If TotalX / cr < TotalY Then
                    TotalX = TotalY * cr
                Else
                    TotalY = TotalX / cr
                End If
                xMax = TotalX
            ' Box-type sections use the bottom width for X and ChDepthDia for the rise.
            Case 7, 8, 9
                xMin = 0
                xMax = ChBWidth(ChNo) / InchesPerFt
                yMin = ChInvEl(ChNo)
                yMax = yMin + ChDepthDia(ChNo) / InchesPerFt
        End Select

        ' Keeps the unrounded top elevation; the Y tick count loop later uses it to decide how
        ' many steps are needed.
        Dim YMaxGross As Single = yMax

        ' A zero or negative X extent, or a non-positive invert elevation, ends the plot through
        ' NothingToPlot before any axis is drawn.
        If xMax <= 0 Or yMin <= 0 Then
            NothingToPlot("Channel")
            Exit Sub
        End If

        ' A whole-number yMax is kept as it is. Otherwise it is raised by SIFeetFactor and
        ' truncated; for example, with a factor of 1, 102.3 becomes 103.
        If Fix(yMax + 1) - yMax >= 1 Then
            yMax = Fix(yMax)
        Else
            yMax = Fix(yMax + 1 * SIFeetFactor)
        End If

        yMin = Fix(yMin)

        GetScx()
        ' Truncates xMax down to a multiple of _scaleX and then adds two more steps. For example,
        ' 37 with a step of 5 gives (7 + 2) * 5 = 45.
        xMax = ((Fix(xMax / _scaleX)) + 2) * _scaleX

        ' The number of whole X steps between xMin and the padded xMax sets the length of the X
        ' axis drawn below.
        XTicks = Int((xMax - xMin) / _scaleX)

        If XTicks * _scaleX >= xMax Then
            xMax += _scaleX
        End If

        ' Starts from six divisions to estimate a Y step size.
        YTicks = 6

        'Scale bottom y axis
        If GoMetric Then
            ' The grid bottom begins one whole unit below the truncated invert.
            BottomY = Fix(yMin) - 1
        Else
            BottomY = Fix(yMin) - 1
        End If

        ' Leaves 25 percent headroom above the rounded top before the Y step is estimated.
        TopY = yMax + (yMax - yMin) * 0.25
        ' For example, BottomY 99 and TopY 103.75 give a range of 4.75, and 4.75 / 6 truncates to
        ' a step of 0.
        _scaleY = Fix((TopY - BottomY) / YTicks)

        Dim scytest As Single = _scaleY
        ' Tries round step sizes of 25, 20, 10, 5, 2 and 1 in turn and keeps the first one that
        ' does not truncate to zero, so a raw step of 30 becomes 25 and a raw step of 7 becomes 5.
        scytest = Fix(_scaleY / 25) * 25

        If scytest = 0 Then
            scytest = Fix(_scaleY / 20) * 20
            If scytest = 0 Then
                scytest = Fix(_scaleY / 10) * 10
                If scytest = 0 Then
                    scytest = Fix(_scaleY / 5) * 5
                    If scytest = 0 Then
                        scytest = Fix(_scaleY / 2) * 2
                        If scytest = 0 Then
                            scytest = Fix(_scaleY)
                            If scytest = 0 Then
                                ' For steps under one, the untruncated step is used, and the
                                ' result can only be 0.5 (raw step of 0.5 or more) or 0.25. In the
                                ' example above, 0.79 gives 0.5.
                                _scaleY = (TopY - BottomY) / YTicks
                                scytest = Fix(_scaleY / 0.5) * 0.5
                                If scytest = 0 Then
                                    scytest = 0.25
                                Else
                                    scytest = 0.5
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        YTicks = (TopY - BottomY) / scytest

        If BottomY + scytest * YTicks < TopY Then
            YTicks += 1
        ElseIf BottomY + scytest * YTicks >= TopY Then
            YTicks -= 1
        End If

        _scaleY = scytest

        'Start bottom at a multiple of the increment
        If BottomY + _scaleY * 2 <= yMin Then
            If _scaleY < 1 Then
                BottomY += ((1 / _scaleY) * _scaleY)
            Else
                BottomY += _scaleY
            End If
            YTicks = YTicks - 1
        ElseIf BottomY >= yMin Then
            If _scaleY < 1 Then
                BottomY -= ((1 / _scaleY) * _scaleY)
            Else
                BottomY -= _scaleY
            End If
            YTicks += 1
        End If

        'Calculate the number of Y tick marks and their interval
        YTicks = 1
        ' Counts the steps from BottomY until the grid top first passes the unrounded maximum,
        ' trying at most 20 steps. For example, BottomY 100, a step of 0.5 and a maximum of 102.8
        ' stop at 6 steps with TopY 103.
        Do
            TopY = BottomY + _scaleY * YTicks
            If TopY > YMaxGross Then Exit Do
            YTicks += 1
        Loop Until YTicks > 20

        ' The axes span BeginX to BeginX + XTicks * _scaleX and BottomY to TopY. The limits set
        ' here are the wider plotting window that leaves room for tick labels, titles and the
        ' legend.
        BeginX = (xMin)
        ' The window adds 15 percent above the axis span and 22 percent below it. For example,
        ' BottomY 100 with a 3 ft span gives yMax 103.45 and yMin 99.34. X gets 12.5 percent on
        ' each side.
        yMax = BottomY + 1.15 * (_scaleY * YTicks)
        yMin = BottomY - 0.11 * ((BottomY + _scaleY * YTicks * 2) - BottomY)
        xMax = xMin + 1.125 * (_scaleX * XTicks)
        xMin = xMin - 0.125 * (_scaleX * XTicks)

        'Scale for square rectangles.
        If ChType(ChNo) = 6 Then
            Dim sectionRatio As Double = CanvasCh.Width / CanvasCh.Height
            ' If the X range, scaled to the canvas proportion, is the larger one, height is added
            ' equally above and below; otherwise width is added equally left and right. For
            ' example, an X range of 6, a Y range of 2 and a ratio of 2 add 0.5 above and below.
            If (xMax - xMin) / sectionRatio >= yMax - yMin Then
                'add verticle space
                Dim deltaX As Single = yMax - yMin
                Dim deltaY As Single = (xMax - xMin) / sectionRatio
                yMax += (deltaY - deltaX) / 2
                yMin -= (deltaY - deltaX) / 2
            Else
                'add horizontal space
                Dim deltaX As Single = xMax - xMin
                Dim deltaY As Single = (yMax - yMin) * sectionRatio
                xMax += (deltaY - deltaX) / 2
                xMin -= (deltaY - deltaX) / 2
            End If
        End If

        'Plot grid lines
        Path = New Path()
        sData = ""

        Path.Stroke = Brushes.LightGray
        Path.StrokeThickness = 1
        Path.IsHitTestVisible = False

        ' Sets the minor lines per Y step from the step size. A step of 0.5 gives 1, 2 gives 4, 5
        ' gives 10 and then 5, and 25 gives 50, then 25, then 5. A step of 0.25 gives CInt(0.5) =
        ' 0, so the inner loop draws no lines.
        TickCount = CInt(_scaleY * 2)
        If TickCount > 10 Then TickCount /= 2
        If TickCount >= 10 Then TickCount = 5

        SpanStartX = XCanvasCh(BeginX)
        SpanEndX = XCanvasCh(BeginX + (XTicks * _scaleX))

        ' Each major step is split into TickCount horizontal lines at fractions of the step; the
        ' last one lands on the next major elevation.
        For SharedIndex = 0 To YTicks - 1
            Pt = SharedIndex
            For SecondaryIndex = 1 To TickCount
                Pt += 1 / TickCount
                SpanStartY = YCanvasCh(BottomY + Pt * _scaleY)
                SpanEndY = SpanStartY

                ' Numbers are written with the invariant culture so the decimal point stays a dot
                ' and cannot be confused with the comma that separates X and Y in the path string.
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next SecondaryIndex
        Next SharedIndex

        Path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(Path)

        'Plot X axis tick marks
        Path = New Path()
        OutlineOffset = 0
        ' Closed conduits label X relative to the centre of the axis, in inch units (VelOffset 0).
        ' Open sections subtract one _scaleX step instead, because their outline is drawn shifted
        ' right by one step.
        If ChType(ChNo) = 6 Or ChType(ChNo) = 7 Or ChType(ChNo) = 8 Or ChType(ChNo) = 9 Then
            OutlineOffset = BeginX + ((XTicks * _scaleX) * 0.5)
            VelOffset = 0
        ElseIf ChType(ChNo) = 1 Or ChType(ChNo) = 2 Or ChType(ChNo) = 3 Or ChType(ChNo) = 4 Or ChType(ChNo) = 5 Then
            OutlineOffset = 0
            VelOffset = _scaleX
        End If
        sData = ""

        Path.Stroke = Brushes.DarkSlateGray
        Path.StrokeThickness = 1
        Path.IsHitTestVisible = False

        Dim VelX As Single
        For SharedIndex = 0 To XTicks
            SpanStartX = XCanvasCh(BeginX + SharedIndex * _scaleX)
            ' Each X tick runs from 1 percent of the canvas height below the bottom up to TopY, so
            ' the ticks also serve as vertical grid lines. Its label hangs centred under the lower
            ' end.
            SpanStartY = YCanvasCh(BottomY) + 0.01 * CanvasCh.Height
            SpanEndX = SpanStartX
            SpanEndY = YCanvasCh(TopY)

            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            TextLabel = New Label
            TextLabel.IsHitTestVisible = False
            ' For example, a box with BeginX 0, 6 ticks and a step of 1 has OutlineOffset 3, so
            ' the first tick reads (0 - 3) * 12 = -36 when InchesPerFt is 12.
            VelX = BeginX + SharedIndex * _scaleX - OutlineOffset - VelOffset
            If VelOffset = 0 Then
                VelX = VelX * InchesPerFt
            End If
            ' Whole-number labels are used for steps of 1 or more, and one decimal for smaller
            ' steps.
            If _scaleX >= 1 Then
                TextLabel.Content = Format(VelX, "0")
            Else
                TextLabel.Content = Format(VelX, "0.0")
            End If
            TextLabel.Foreground = Brushes.Black
            TextLabel.FontFamily = New FontFamily("Arial")
            TextLabel.FontSize = LabelFontSize
            TextLabel.Measure(New Size(Double.PositiveInfinity,
                                Double.PositiveInfinity))
            LabelSize = TextLabel.DesiredSize
            Canvas.SetLeft(TextLabel, SpanStartX - 0.5 * LabelSize.Width)
            Canvas.SetTop(TextLabel, SpanStartY)
            CanvasCh.Children.Add(TextLabel)
        Next SharedIndex

        Path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(Path)

        'Draw X axis label
        TextLabel = New Label
        TextLabel.IsHitTestVisible = False
        ' The axis title follows the same split as the tick labels: stations for type 4, span in
        ' inch units for closed conduits, X in feet otherwise.
        If ChType(ChNo) = 4 Then
            TextLabel.Content = "Sta" & " (" & UnitFeet & ")"
        Else
            If VelOffset = 0 Then
                TextLabel.Content = "Span" & " (" & UnitIn & ")"
            Else
                TextLabel.Content = "X" & " (" & UnitFeet & ")"
            End If
        End If
        TextLabel.Foreground = Brushes.Black
        TextLabel.FontFamily = New FontFamily("Arial")
        TextLabel.FontSize = LabelFontSize
        TextLabel.Measure(New Size(Double.PositiveInfinity,
                            Double.PositiveInfinity))
        LabelSize = TextLabel.DesiredSize

        SpanStartX = XCanvasCh(BeginX + ((XTicks * _scaleX) * 0.5))
        SpanStartY = YCanvasCh(BottomY)

        Canvas.SetLeft(TextLabel, SpanStartX - 0.5 * LabelSize.Width)
        Canvas.SetTop(TextLabel, SpanStartY + 1.1 * LabelSize.Height)
        CanvasCh.Children.Add(TextLabel)

        'Plot Y axis tick marks
        Path = New Path()
        sData = ""

        Path.Stroke = Brushes.DarkSlateGray
        Path.StrokeThickness = 1
        Path.IsHitTestVisible = False

        ' Each Y tick line reaches 1 percent of the canvas width past both ends of the X axis. It
        ' carries the elevation label on the left and the depth above the invert on the right.
        For PtCount = 0 To YTicks
            SpanStartX = XCanvasCh(BeginX) - 0.01 * CanvasCh.Width
            SpanEndX = XCanvasCh(BeginX + XTicks * _scaleX) + 0.01 * CanvasCh.Width
            SpanStartY = YCanvasCh(BottomY + PtCount * _scaleY)
            SpanEndY = SpanStartY

            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Truncates the elevation to two decimals before formatting.
            ElevValue = Fix((BottomY + PtCount * _scaleY) * 100) / 100
            TextLabel = New Label
            TextLabel.Content = Format(ElevValue, UnitFormat)
            TextLabel.Foreground = Brushes.Black
            TextLabel.FontFamily = New FontFamily("Arial")
            TextLabel.FontSize = LabelFontSize
            TextLabel.Measure(New Size(Double.PositiveInfinity,
                                Double.PositiveInfinity))
            LabelSize = TextLabel.DesiredSize

            Canvas.SetLeft(TextLabel, SpanStartX - 1.2 * LabelSize.Width)
            Canvas.SetTop(TextLabel, SpanStartY - 0.5 * LabelSize.Height)
            CanvasCh.Children.Add(TextLabel)

            TextLabel = New Label
            TextLabel.IsHitTestVisible = False
            ' The right label is the elevation minus the invert, in inch units for closed
            ' conduits. For example, 101.00 over an invert of 100.4 gives 0.6 ft, which is shown
            ' as 7.2 with 12 in per ft.
            ElevValue = Fix((BottomY + PtCount * _scaleY) * 100) / 100 - ChInvEl(ChNo)
            TextLabel.Content = Format(ElevValue, UnitFormat)
            If VelOffset = 0 Then
                ElevValue *= InchesPerFt
                TextLabel.Content = Format(ElevValue, InchmmFormat)
            End If
            TextLabel.Foreground = Brushes.Black
            TextLabel.FontFamily = New FontFamily("Arial")
            TextLabel.FontSize = LabelFontSize
            TextLabel.Measure(New Size(Double.PositiveInfinity,
                                    Double.PositiveInfinity))
            LabelSize = TextLabel.DesiredSize

            Canvas.SetLeft(TextLabel, SpanEndX + 0.01 * CanvasCh.Width)
            Canvas.SetTop(TextLabel, SpanStartY - 0.5 * LabelSize.Height)
            CanvasCh.Children.Add(TextLabel)

        Next PtCount

        Path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(Path)

        'Draw Y axis label
        TextLabel = New Label
        TextLabel.IsHitTestVisible = False
        TextLabel.Content = "Elev (" & UnitFeet & ")"
        TextLabel.Foreground = Brushes.Black
        TextLabel.FontFamily = New FontFamily("Arial")
        TextLabel.FontSize = LabelFontSize
        TextLabel.Measure(New Size(Double.PositiveInfinity,
                                Double.PositiveInfinity))
        LabelSize = TextLabel.DesiredSize

        SpanStartX = XCanvasCh(BeginX) - 0.01 * CanvasCh.Width
        SpanStartY = YCanvasCh(TopY)

        Canvas.SetLeft(TextLabel, SpanStartX - 1.1 * LabelSize.Width)
        Canvas.SetTop(TextLabel, SpanStartY - 1.5 * LabelSize.Height)
        CanvasCh.Children.Add(TextLabel)

        'Draw depth axis label
        TextLabel = New Label
        TextLabel.IsHitTestVisible = False
        ' The depth axis title sits above the right end of the axis and uses the same units as the
        ' right-hand labels.
        If VelOffset = 0 Then
            TextLabel.Content = "Depth" & " (" & UnitIn & ")"
        Else
            TextLabel.Content = "Depth" & " (" & UnitFeet & ")"
        End If
        TextLabel.Foreground = Brushes.Black
        TextLabel.FontFamily = New FontFamily("Arial")
        TextLabel.FontSize = LabelFontSize
        TextLabel.Measure(New Size(Double.PositiveInfinity,
                            Double.PositiveInfinity))
        LabelSize = TextLabel.DesiredSize

        SpanStartX = XCanvasCh(BeginX + ((XTicks * _scaleX)))
        SpanStartY = YCanvasCh(TopY)

        Canvas.SetLeft(TextLabel, SpanStartX - 0 * LabelSize.Width)
        Canvas.SetTop(TextLabel, SpanStartY - 1.5 * LabelSize.Height)
        CanvasCh.Children.Add(TextLabel)

        TextLabel = New Label
        TextLabel.IsHitTestVisible = False

        ' The section title is centred over the axis, above TopY.
        TextLabel.Content = ChId(ChNo) & " - Section"
        TextLabel.Foreground = Brushes.Gray
        TextLabel.FontFamily = New FontFamily("Arial Bold")
        TextLabel.FontSize = 18
        TextLabel.Measure(New Size(Double.PositiveInfinity,
                                   Double.PositiveInfinity))
        LabelSize = TextLabel.DesiredSize

        SpanStartX = XCanvasCh(BeginX + ((XTicks * _scaleX) * 0.5))

        SpanStartY = YCanvasCh(TopY)

        Canvas.SetLeft(TextLabel, SpanStartX - 0.5 * LabelSize.Width)
        Canvas.SetTop(TextLabel, SpanStartY - 1.25 * LabelSize.Height)
        CanvasCh.Children.Add(TextLabel)

        ' D1, D2 and LW are reused with a different meaning in each case below.
        Dim D1, D2, LW As Single

        ' The water fill and energy line are drawn only while the channel's computed results are
        ' marked current.
        If ChCurrentCalc(ChNo) Then
            Try
                Select Case ChType(ChNo)
                    Case 1, 2, 3, 4, 5

                        'Calculate HGL at left canvasborder
                        VelPath = New Path()

                        VelPath.Stroke = HGLBrush
                        VelPath.StrokeThickness = 1
                        VelPath.Fill = HGLBrush
                        VelPath.Opacity = WseOpacity

                        VelPath.IsHitTestVisible = False

                        sData = ""
                        StaUp = 0
                        DiaUp = 0
                        ' LW is the water surface elevation: the first computed depth added to the
                        ' invert.
                        LW = ChDepth(ChNo, 0) + ChInvEl(ChNo)

                        Dim PL As Single

                        ' Walks the ground points in order to find where the water surface meets
                        ' the ground. An anchor marks the left crossing or the first submerged
                        ' point; a final marks where the ground rises back to the surface. The
                        ' polygon traced between them is filled. Rows whose station and elevation
                        ' are both zero are skipped.
                        For SharedIndex = 1 To MaxUserPts
                            If StaEl(SharedIndex, 0, ChNo) > 0 Or StaEl(SharedIndex, 1, ChNo) > 0 Then
                                If LW > StaEl(SharedIndex, 1, ChNo) And SharedIndex > 1 Then
                                    ' Interpolates the left crossing back from the submerged
                                    ' point. For example, stations 10 and 20, elevations 105 and
                                    ' 101, and a surface of 103 give PL = 10 * 2 / 4 = 5, so the
                                    ' crossing is at station 15.
                                    If LW <= StaEl(SharedIndex - 1, 1, ChNo) Then
                                        'Interpolate to get length to intercept line
                                        PL = StaEl(SharedIndex, 0, ChNo) - StaEl(SharedIndex - 1, 0, ChNo)
                                        PL *= LW - StaEl(SharedIndex, 1, ChNo)
                                        PL /= Math.Abs((StaEl(SharedIndex, 1, ChNo) - StaEl(SharedIndex - 1, 1, ChNo)))
                                        DiaUp = LW
                                        StaUp = StaEl(SharedIndex, 0, ChNo) - PL
                                        FoundAnchor = True
                                    Else
                                        DiaUp = StaEl(SharedIndex, 1, ChNo)
                                        StaUp = StaEl(SharedIndex, 0, ChNo)
                                        If DiaUp = LW Then
                                            FoundAnchor = True
                                        End If
                                    End If
                                ElseIf LW <= StaEl(SharedIndex, 1, ChNo) And SharedIndex > 1 And LW > StaEl(SharedIndex - 1, 1, ChNo) Then
                                    ' Interpolates the right crossing forward from the previous
                                    ' submerged point. For example, stations 30 and 40, elevations
                                    ' 101 and 105, and a surface of 103 give 30 + 10 * 2 / 4 = 35.
                                    If LW < StaEl(SharedIndex, 1, ChNo) Then
                                        'Interpolate to get length to intercept line
                                        PL = StaEl(SharedIndex, 0, ChNo) - StaEl(SharedIndex - 1, 0, ChNo)
                                        PL *= LW - StaEl(SharedIndex - 1, 1, ChNo)
                                        PL /= StaEl(SharedIndex, 1, ChNo) - StaEl(SharedIndex - 1, 1, ChNo)
                                        DiaUp = LW
                                        StaUp = StaEl(SharedIndex - 1, 0, ChNo) + PL
                                        FoundFinal = True
                                    Else
                                        DiaUp = StaEl(SharedIndex, 1, ChNo)
                                        StaUp = StaEl(SharedIndex, 0, ChNo)
                                        FoundFinal = True
                                    End If
                                ElseIf LW > StaEl(SharedIndex, 1, ChNo) And SharedIndex = 1 Then
                                    ' If the first point is already below the surface, the fill
                                    ' starts there instead of at an interpolated crossing.
                                    DiaUp = StaEl(SharedIndex, 1, ChNo)
                                    StaUp = StaEl(SharedIndex, 0, ChNo)
                                    FoundAnchor = True
                                ElseIf LW = StaEl(SharedIndex, 1, ChNo) Then
                                    DiaUp = StaEl(SharedIndex, 1, ChNo)
                                    StaUp = StaEl(SharedIndex, 0, ChNo)
                                    FoundAnchor = True
                                End If

                                ' An anchor starts a new path at the crossing and remembers its
                                ' station in StaDn. DiaUp and StaUp are then set back to the
                                ' current point so the following line reaches the ground point
                                ' itself.
                                If StaUp > 0 Or DiaUp > 0 Then
                                    If FoundAnchor Then
                                        'Set start point available water surface calculation is found
                                        SpanStartX = (StaUp + _scaleX)
                                        SpanStartY = DiaUp
                                        sData = " M " & Convert.ToString(XCanvasCh(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)
                                        StaDn = StaUp
                                        DiaUp = StaEl(SharedIndex, 1, ChNo)
                                        StaUp = StaEl(SharedIndex, 0, ChNo)
                                        FoundAnchor = False
                                    End If
                                    'Set end point available water surface calculation is found
                                    SpanEndX = (StaUp + _scaleX)
                                    SpanEndY = DiaUp
                                    sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)

                                    ' At the right crossing its station is saved in WidthDn, a
                                    ' line runs along the water surface back to the left crossing
                                    ' station, and the shape is closed and added to the canvas.
                                    If FoundFinal Then
                                        'If we are not on the water surface calculation then
                                        ' complete the polygon and reset all variables
                                        WidthDn = StaUp
                                        SpanEndX = StaDn + _scaleX
                                        SpanEndY = DiaUp
                                        sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)
                                        FoundFinal = False
                                        sData = sData & " L " & Convert.ToString(XCanvasCh(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)
                                        VelPath.Data = Geometry.Parse(sData)
                                        CanvasCh.Children.Add(VelPath)
                                        StaUp = 0
                                        DiaUp = 0
                                    End If
                                End If
                            End If
                        Next

                        sData = ""
                        StaUp = 0
                        DiaUp = 0

                    ' The circular fill is a circular segment measured up from the invert.
                    Case 6
                        'Circular area
                        D2 = BeginX + XTicks * _scaleX * 0.5

                        Dim OffsetX As Single = 0
                        DepthDia = ChDepthDia(ChNo) / InchesPerFt
                        SinTheta = 0

                        ' Grows the central angle in steps of 0.02 rad until the segment depth r(1
                        ' - cos(angle / 2)) reaches the water depth. For example, r = 1 and a
                        ' depth of 0.5 stop near 2.10 rad.
                        If ChDepth(ChNo, 0) < DepthDia Then
                            SinTheta = 0.02

                            Do
                                D1 = (DepthDia * 0.5) * (1 - Math.Cos(SinTheta * 0.5))
                                If D1 >= ChDepth(ChNo, 0) Then Exit Do
                                SinTheta += 0.02
                            Loop Until SinTheta > (Math.PI * 2)

                            ' A depth the search never reaches is capped at a full circle.
                            If SinTheta >= Math.PI * 2 Then
                                SinTheta = Math.PI * 2
                            End If
                        Else
                            ' A depth at or above the diameter fills the whole circle.
                            SinTheta = (Math.PI * 2)
                        End If

                        DiaUp = ChInvEl(ChNo)
                        Dist = DepthDia * 0.5

                        ' Both branches give 3π/2 - angle / 2, so the arc is centred on 3π/2,
                        ' where the sine is -1: the bottom of the circle, at the invert.
                        If SinTheta >= Math.PI Then
                            StartAngle = Math.PI - (SinTheta - Math.PI) * 0.5
                        Else
                            StartAngle = Math.PI + (Math.PI - SinTheta) * 0.5
                        End If
                        EndAngle = StartAngle + SinTheta

                        VelPath = New Path()
                        VelPath.Stroke = HGLBrush
                        VelPath.StrokeThickness = 1
                        VelPath.Fill = HGLBrush

                        VelPath.Opacity = WseOpacity
                        VelPath.IsHitTestVisible = False

                        ' Circle points use centre X D2 and centre elevation invert + r. In the
                        ' example, the start angle is about 3.66 rad.
                        SpanStartX = Dist * Math.Cos(StartAngle) + OffsetX
                        SpanStartY = Dist * Math.Sin(StartAngle) + DiaUp + Dist
                        sData = " M " & Convert.ToString(XCanvasCh(SpanStartX + D2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)

                        For Angle = StartAngle To EndAngle Step 0.02
                            SpanEndX = Dist * Math.Cos(Angle) + OffsetX
                            SpanEndY = Dist * Math.Sin(Angle) + DiaUp + Dist
                            sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX + D2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)
                        Next
                        ' Going back to the first arc point closes the segment with a straight
                        ' chord at the water surface.
                        sData = sData & " L " & Convert.ToString(XCanvasCh(SpanStartX + D2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)
                        VelPath.Data = Geometry.Parse(sData)
                        CanvasCh.Children.Add(VelPath)
                        ' Closed conduits reset StaDn and WidthDn, which the energy line uses as
                        ' its end stations.
                        StaDn = 0
                        WidthDn = 0
                    ' The rectangular fill runs from the water surface down to the invert across
                    ' the full bottom width, centred on D2.
                    Case 7
                        D2 = BeginX + XTicks * _scaleX * 0.5
                        'Rectangular
                        DiaUp = ChInvEl(ChNo)
                        VelPath = New Path()
                        VelPath.Stroke = HGLBrush
                        VelPath.StrokeThickness = 1
                        VelPath.Fill = HGLBrush

                        VelPath.Opacity = WseOpacity
                        VelPath.IsHitTestVisible = False
                        SpanStartX = D2 - (ChBWidth(ChNo) / InchesPerFt) * 0.5
                        SpanStartY = DiaUp + ChDepth(ChNo, 0)
                        sData = " M " & Convert.ToString(XCanvasCh(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX + ChBWidth(ChNo) / InchesPerFt
                        SpanEndY = SpanStartY
                        sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndY = DiaUp
                        sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX
                        sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(XCanvasCh(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)
                        VelPath.Data = Geometry.Parse(sData)
                        CanvasCh.Children.Add(VelPath)
                        StaDn = 0
                        WidthDn = 0
                    ' D1 is the half rise and LW the half span of an ellipse centred D1 above the
                    ' invert.
                    Case 8
                        'Rectangular with top circular area
                        DiaUp = ChInvEl(ChNo)
                        D2 = (BeginX + XTicks * _scaleX * 0.5)
                        D1 = ChDepthDia(ChNo) / InchesPerFt * 0.5
                        LW = ChBWidth(ChNo) / InchesPerFt * 0.5

                        VelPath = New Path()
                        VelPath.Stroke = HGLBrush
                        VelPath.StrokeThickness = 1
                        VelPath.Fill = HGLBrush

                        VelPath.Opacity = WseOpacity
                        VelPath.IsHitTestVisible = False

                        Dim W As Double
                        ' Scans the left half of the ellipse downward for the first angle whose
                        ' height above the invert is at or below the depth. For example, D1 = 1
                        ' and a depth of 1.5 stop near 2.63 rad. The mirror angle 3π - start is
                        ' the matching point on the right, about 6.79 rad.
                        For W = Math.PI / 2 To Math.PI * 1.5 Step 0.02
                            If D1 * Math.Sin(W) + D1 <= ChDepth(ChNo, 0) Then
                                StartAngle = W
                                SpanStartX = (LW * Math.Cos(W))
                                SpanStartY = (D1 * Math.Sin(W) + DiaUp + D1)
                                If W > Math.PI Then
                                    EndAngle = ((Math.PI * 3) - StartAngle)
                                Else
                                    EndAngle = ((Math.PI * 3) - StartAngle)
                                End If
                                Exit For
                            End If
                        Next

                        sData = " M " & Convert.ToString(XCanvasCh(SpanStartX + D2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)

                        ' Traces the ellipse from the left waterline through the bottom to the
                        ' right waterline; the closing line at 660 forms the flat surface.
                        For W = (StartAngle + 0.02) To EndAngle Step 0.02
                            SpanEndX = (LW * Math.Cos(W))
                            SpanEndY = (D1 * Math.Sin(W) + DiaUp + D1)
                            sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX + D2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)
                        Next

                        sData = sData & " L " & Convert.ToString(XCanvasCh(SpanStartX + D2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)
                        VelPath.Data = Geometry.Parse(sData)
                        CanvasCh.Children.Add(VelPath)
                        StaDn = 0
                        WidthDn = 0
                    ' Here D1 is the full rise of a half-ellipse arch standing on the invert, and
                    ' LW is its half span.
                    Case 9
                        'Rectangular with bottom circular area
                        DiaUp = ChInvEl(ChNo)
                        D2 = BeginX + XTicks * _scaleX * 0.5
                        D1 = ChDepthDia(ChNo) / InchesPerFt
                        LW = ChBWidth(ChNo) / InchesPerFt * 0.5

                        VelPath = New Path()
                        VelPath.Stroke = HGLBrush
                        VelPath.StrokeThickness = 1
                        VelPath.Fill = HGLBrush

                        VelPath.Opacity = WseOpacity
                        VelPath.IsHitTestVisible = False

                        StartAngle = 0
                        EndAngle = Math.PI
                        SpanStartX = LW
                        SpanStartY = DiaUp
                        sData = " M " & Convert.ToString(XCanvasCh(SpanStartX + D2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)

                        Dim W As Double
                        ' Walks the arch from the right foot over the crown to the left foot.
                        ' Points above the water depth are skipped, so the surface becomes a
                        ' straight edge between the last submerged points on each side.
                        For W = 0 To Math.PI Step 0.02
                            SpanEndX = (LW * Math.Cos(W))
                            SpanEndY = (D1 * Math.Sin(W))
                            If SpanEndY <= ChDepth(ChNo, 0) Then 'Calculate the top of the water
                                sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX + D2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY + DiaUp), CultureInfo.InvariantCulture)
                            End If
                        Next

                        ' Returning to the right foot at the invert closes the fill along the flat
                        ' bottom.
                        sData = sData & " L " & Convert.ToString(XCanvasCh(SpanStartX + D2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)
                        VelPath.Data = Geometry.Parse(sData)
                        CanvasCh.Children.Add(VelPath)
                        StaDn = 0
                        WidthDn = 0
                End Select

                ' The dashed energy line is drawn at the invert plus the first EGL value, from
                ' StaDn to WidthDn plus the same _scaleX shift as the fill.
                If CheckEGLCh.IsChecked = True Then
                    'Draw energy slope
                    Dim EGPath As New Path()
                    EGPath.Stroke = LineColor
                    EGPath.StrokeThickness = 1
                    EGPath.StrokeDashArray = LineDashArray

                    SpanStartX = (StaDn + _scaleX)
                    SpanStartY = ChInvEl(ChNo) + ChEGL(ChNo, 0)

                    sData = " M " & Convert.ToString(XCanvasCh(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)

                    SpanEndX = (WidthDn + _scaleX)
                    SpanEndY = SpanStartY
                    sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)

                    EGPath.Data = Geometry.Parse(sData)
                    CanvasCh.Children.Add(EGPath)
                End If

                ' Clears both stations so the next plot does not start from stale waterline
                ' stations.
                StaDn = 0
                WidthDn = 0

            Catch
                ' Any exception during water drawing marks the results stale and clears them, so a
                ' later plot skips the water fill until results are recalculated.
                Msg = "An error occurred during water surface rendering." & vbCr _
                    & "Please check channel data for integrity."
                MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK)
                ChCurrentCalc(ChNo) = False
                ' Zeros every stored result row from 0 to MaxPts for this channel, and then the
                ' output grid is refreshed to show the cleared values.
                For TertiaryIndex = 0 To MaxPts
                    ChQ(ChNo, TertiaryIndex) = 0
                    ChDepth(ChNo, TertiaryIndex) = 0
                    ChArea(ChNo, TertiaryIndex) = 0
                    ChVel(ChNo, TertiaryIndex) = 0
                    ChWp(ChNo, TertiaryIndex) = 0
                    ChYc(ChNo, TertiaryIndex) = 0
                    ChCNV(ChNo, TertiaryIndex) = 0
                    ChTopWid(ChNo, TertiaryIndex) = 0
                    ChEGL(ChNo, TertiaryIndex) = 0
                    Shear(ChNo, TertiaryIndex) = 0
                Next
                UpdateChOutputGrid()
            End Try
        End If

        'Draw section lines
        Select Case ChType(ChNo)
            ' The open-section ground line is drawn with a thick stroke on top of the water fill,
            ' because it is added to the canvas after the fill.
            Case 1, 2, 3, 4, 5

                Dim SectionPath As New Path

                SectionPath = New Path()
                SectionPath.Stroke = LineColor
                SectionPath.StrokeThickness = 3
                SectionPath.IsHitTestVisible = False

                ' The move point uses point 1 without the _scaleX shift, so the outline begins
                ' with a lead-in segment one step left of the shifted first point.
                SpanStartX = StaEl(1, 0, ChNo)
                SpanStartY = StaEl(1, 1, ChNo)
                sData = " M " & Convert.ToString(XCanvasCh(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)

                For SharedIndex = 1 To MaxUserPts
                    SpanEndX = StaEl(SharedIndex, 0, ChNo)
                    SpanEndY = StaEl(SharedIndex, 1, ChNo)
                    ' Only rows with a nonzero station or elevation are joined; the last of them
                    ' is remembered for the extension below.
                    If SpanEndX > 0 Or SpanEndY > 0 Then
                        sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX + 1 * _scaleX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)
                        StaUp = SpanEndX
                        DiaUp = SpanEndY
                    End If
                Next

                SpanEndX = StaUp + 2 * _scaleX 'Extend line for next channel
                ' The extension is clamped to the right end of the X axis.
                If SpanEndX > BeginX + XTicks * _scaleX Then SpanEndX = BeginX + XTicks * _scaleX
                SpanEndY = DiaUp
                sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)

                SectionPath.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(SectionPath)

                'Draw markers
                If ChType(ChNo) = 4 Then
                    ' Type 4 marks each entered point with an 8 px dot, using the same _scaleX
                    ' shift as the line.
                    For SharedIndex = 1 To MaxUserPts
                        SpanEndX = StaEl(SharedIndex, 0, ChNo) + _scaleX
                        SpanEndY = StaEl(SharedIndex, 1, ChNo)

                        If StaEl(SharedIndex, 0, ChNo) > 0 Or SpanEndY > 0 Then
                            Dim MarkerPath As New Ellipse()
                            MarkerPath = New Ellipse()
                            MarkerPath.Stroke = Brushes.DarkRed
                            MarkerPath.StrokeThickness = 1
                            MarkerPath.Fill = Brushes.DarkRed
                            MarkerPath.Height = 8
                            MarkerPath.Width = MarkerPath.Height
                            SpanStartX = XCanvasCh(SpanEndX)
                            SpanStartY = YCanvasCh(SpanEndY)

                            'Center Ellipse at (X1,Y1)
                            Canvas.SetLeft(MarkerPath, SpanStartX - 0.5 * MarkerPath.Width)
                            Canvas.SetTop(MarkerPath, SpanStartY - 0.5 * MarkerPath.Height)
                            CanvasCh.Children.Add(MarkerPath)
                        End If
                    Next
                End If

                'Draw Legend lines on left margin
                SpanStartX = 10
                ' Legend positions are in canvas pixels: 10 px from the left and 15 px above the
                ' bottom.
                SpanStartY = CanvasCh.Height - 15

                If CheckEGLCh.IsChecked = True Then
                    'Draw EGL in legend
                    TextLabel = New Label
                    TextLabel.Content = "EGL "
                    TextLabel.Foreground = Brushes.Black
                    TextLabel.FontFamily = New FontFamily("Arial")
                    TextLabel.FontSize = LabelFontSize
                    TextLabel.Measure(New Size(Double.PositiveInfinity,
                                        Double.PositiveInfinity))
                    LabelSize = TextLabel.DesiredSize

                    Canvas.SetLeft(TextLabel, SpanStartX)
                    Canvas.SetTop(TextLabel, SpanStartY - LabelSize.Height * 0.5)
                    CanvasCh.Children.Add(TextLabel)

                    VelPath = New Path()
                    VelPath.Stroke = LineColor
                    VelPath.StrokeThickness = 1
                    VelPath.StrokeDashArray = LineDashArray

                    SpanStartX += LabelSize.Width
                    ' The sample dashed line is 4.5 percent of the canvas width and uses the same
                    ' brush and dash pattern as the energy line.
                    SpanEndX = SpanStartX + 0.045 * CanvasCh.Width
                    sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndY = SpanStartY
                    sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    VelPath.Data = Geometry.Parse(sData)
                    CanvasCh.Children.Add(VelPath)
                    SpanStartX = SpanEndX
                End If

            Case 6
                'Draw HGL in legend as arc and dot
                Dim CenterX As Single = BeginX + ((XTicks * _scaleX) * 0.5)
                Dim XY As Integer = 60
                Dim XArr(XY) As Single
                Dim YArr(XY) As Single
                StaUp += 1
                Dim OffsetX As Single = 0
                DiaUp = ChInvEl(ChNo)
                Dist = ChDepthDia(ChNo) / InchesPerFt * 0.5

                SharedIndex = -1
                For Angle = 0 To Math.PI * 2 Step Math.PI * 2 / XY
                    SharedIndex += 1
                    ' Guards the array bound in case floating-point stepping yields one more angle
                    ' than the 61 slots.
                    If SharedIndex <= XY Then
                        XArr(SharedIndex) = (Dist * Math.Cos(Angle) + OffsetX)
                        YArr(SharedIndex) = (Dist * Math.Sin(Angle) + DiaUp + Dist)
                    End If
                Next

                Path = New Path()
                Path.Stroke = LineColor
                ' The 6 px stroke makes the wall clearly heavier than the 3 px open-channel line.
                Path.StrokeThickness = 6
                Path.IsHitTestVisible = False
                sData = " M " & Convert.ToString(XCanvasCh(XArr(0) + CenterX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(YArr(0)), CultureInfo.InvariantCulture)

                For SharedIndex = 1 To XY
                    sData = sData & " L " & Convert.ToString(XCanvasCh(XArr(SharedIndex) + CenterX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(YArr(SharedIndex)), CultureInfo.InvariantCulture)
                Next

                Path.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(Path)
            Case 7
                'Draw rectangular duct
                Dim CenterX As Single = BeginX + ((XTicks * _scaleX) * 0.5)
                DiaUp = ChInvEl(ChNo)
                Path = New Path()
                Path.Stroke = LineColor
                Path.StrokeThickness = 6
                Path.IsHitTestVisible = False
                SpanStartX = CenterX - (ChBWidth(ChNo) / InchesPerFt) * 0.5
                SpanStartY = DiaUp + (ChDepthDia(ChNo) / InchesPerFt)
                sData = " M " & Convert.ToString(XCanvasCh(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)
                SpanEndX = SpanStartX + ChBWidth(ChNo) / InchesPerFt
                SpanEndY = SpanStartY
                sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)
                SpanEndY = DiaUp
                sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)
                SpanEndX = SpanStartX
                sData = sData & " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)
                ' The closing point ends 3 px above the start corner.
                sData = sData & " L " & Convert.ToString(XCanvasCh(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY) - 3, CultureInfo.InvariantCulture)
                Path.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(Path)
            Case 8
                'Draw rectangular with circular top area
                Dim CenterX As Single = BeginX + ((XTicks * _scaleX) * 0.5)
                Dim XY As Integer = 60
                Dim XArr(XY) As Single
                Dim YArr(XY) As Single
                StaUp += 1
                Dim OffsetX As Single = 0
                DiaUp = ChInvEl(ChNo)
                Dist = (ChDepthDia(ChNo) / InchesPerFt) * 0.5
                LW = (ChBWidth(ChNo) / InchesPerFt) * 0.5
                SharedIndex = -1
                For Angle = 0 To Math.PI * 2 Step Math.PI * 2 / XY
                    SharedIndex += 1
                    If SharedIndex <= XY Then
                        XArr(SharedIndex) = (LW * Math.Cos(Angle) + OffsetX)
                        YArr(SharedIndex) = (Dist * Math.Sin(Angle) + DiaUp + Dist)
                    End If
                Next

                Path = New Path()
                Path.Stroke = LineColor
                Path.StrokeThickness = 6
                Path.IsHitTestVisible = False
                sData = " M " & Convert.ToString(XCanvasCh(XArr(0) + CenterX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(YArr(0)), CultureInfo.InvariantCulture)

                For SharedIndex = 1 To XY
                    sData = sData & " L " & Convert.ToString(XCanvasCh(XArr(SharedIndex) + CenterX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(YArr(SharedIndex)), CultureInfo.InvariantCulture)
                Next

                Path.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(Path)
            Case 9
                'Rectangular with bottom circular area
                Dim CenterX As Single = BeginX + ((XTicks * _scaleX) * 0.5)
                ' XY is Single here, so each array holds 41 points for the arch from angle 0 to π
                ' in steps of π/40.
                Dim XY As Single = 40
                Dim XArr(XY) As Single
                Dim YArr(XY) As Single
                Dim OffsetX As Single = 0
                DiaUp = ChInvEl(ChNo)
                Dist = ChDepthDia(ChNo) / InchesPerFt
                LW = (ChBWidth(ChNo) / InchesPerFt) * 0.5
                SharedIndex = -1
                ' Arch heights use the full rise Dist above the invert, which matches the fill's
                ' D1.
                For Angle = 0 To Math.PI Step Math.PI / XY
                    SharedIndex += 1
                    If SharedIndex <= XY Then
                        XArr(SharedIndex) = (LW * Math.Cos(Angle) + OffsetX)
                        YArr(SharedIndex) = (Dist * Math.Sin(Angle) + DiaUp)
                    End If
                Next

                Path = New Path()
                Path.Stroke = LineColor
                Path.StrokeThickness = 6
                Path.IsHitTestVisible = False
                ' Every outline point is lifted 3 px on screen.
                sData = " M " & Convert.ToString(XCanvasCh(XArr(0) + CenterX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(YArr(0)) - 3, CultureInfo.InvariantCulture)

                For SharedIndex = 1 To XY
                    sData = sData & " L " & Convert.ToString(XCanvasCh(XArr(SharedIndex) + CenterX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(YArr(SharedIndex)) - 3, CultureInfo.InvariantCulture)
                Next

                ' The outline closes at the first point, moved 3 px right and 3 px up.
                sData = sData & " L " & Convert.ToString(XCanvasCh(XArr(0) + CenterX) + 3, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(YArr(0)) - 3, CultureInfo.InvariantCulture)

                Path.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(Path)
        End Select

    End Sub


#End Region

End Class
