' Draws the rating chart of the selected inlet (index InNo) on CanvasIn, plotting spread against
' catchment discharge QIn. PlotInRating scans the inlet's points for the data ranges and rounds
' them to tick spacings. It pads those ranges, then adds elements in a fixed order: minor and
' major gridlines, axis labels and titles, the curves, a dashed drop-line, the red marker and a
' legend. Each line set is built as path markup in the shared sData string and parsed with
' Geometry.Parse. Ranges, tick counts, _scaleX/_scaleY and the SpanStart/SpanEnd coordinates are
' class-level fields, and all of them are settled before the first XCanvasIn or YCanvasIn call.
' The Refresh button clears IsEditingSurface and hands redrawing to PlotDirectorIn.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.Windows.Controls.Ribbon
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

#Region "Form Variables that need not be saved or Renewed"

    'Form Variables -- i've no idea why these are form variables ...

    ' Brushes
#End Region

    ''' <summary>
    ''' Rebuilds the whole chart on every call, because the canvas is cleared first, so nothing from
    ''' an earlier plot survives except the shared fields it overwrites.
    ''' </summary>
    Private Sub PlotInRating()
        Dim Caption As Label, CVS As Size

        ' One font size for all axis and legend labels; only the title uses its own size of 18.
        Dim LblFontSz As Double = 12
        InDockPanel.Visibility = Windows.Visibility.Visible
        CanvasIn.Children.Clear()
        ' The seeds make the scan below keep the top at 0 or higher, and leave the bottom at 10000
        ' if every spread exceeds it.
        yMax3 = 0
        yMin3 = 10000
        Dim roundMin As Integer, i As Single, yFactor As Single
        Dim Sc2 As Single
        Dim semiL As Single, tenth As Single
        Dim QPathC As Path, PathC As Path, PathInC As Path
        Dim yLine As Integer
        ' SharedIndex is a class-level counter reused by every loop here, and point data runs from
        ' index 1 to NPointsIn; index 0 is read only by the drop-line further down.
        For SharedIndex = 1 To NPointsIn(InNo)
            If GutterSpread(InNo, SharedIndex) > yMax3 Then yMax3 = GutterSpread(InNo, SharedIndex)
            If GutterSpread(InNo, SharedIndex) < yMin3 Then yMin3 = GutterSpread(InNo, SharedIndex)
            ' Inlet spread joins the y range only for an on-grade inlet (InlSag = 0), which is the
            ' same case in which its curve is drawn later.
            If InlSag(InNo) = 0 Then
                If InletSpread(InNo, SharedIndex) > yMax3 Then yMax3 = InletSpread(InNo, SharedIndex)
                If InletSpread(InNo, SharedIndex) < yMin3 Then yMin3 = InletSpread(InNo, SharedIndex)
            End If
        Next SharedIndex
        ' The test is true only when yMax3 is already whole, so an integer top is kept unchanged.
        If Fix(yMax3 + 1) - yMax3 >= 1 Then
            yMax3 = Fix(yMax3)
        Else
            ' Otherwise SIFeetFactor is added before truncation: with a factor of 1, 7.3 becomes
            ' Fix(8.3) = 8.
            yMax3 = Fix(yMax3 + 1 * SIFeetFactor)    ' 1ft or 1m
        End If
        ' In either unit system the bottom is the minimum truncated toward zero, for example 2.7
        ' gives 2.
        If GoMetric = True Then
            BottomY = CInt(Fix(yMin3))   ' These should both be integers now
        Else
            BottomY = CInt(Fix(yMin3))   ' These should both be integers now
        End If

        xMax3 = 0
        For SharedIndex = 1 To NPointsIn(InNo)
            If QIn(InNo, SharedIndex) > xMax3 Then xMax3 = QIn(InNo, SharedIndex)
        Next SharedIndex
        ' Truncating and adding 1 puts the right end strictly above the largest discharge, so 36.4
        ' becomes 37.
        xMax3 = Fix(xMax3) + 1

        ' The left end is taken from the first point, so the points are expected to start at the
        ' lowest discharge.
        xMin3 = Fix(QIn(InNo, 1))
        ' Rounds down to the largest of 25, 20, 10, 5 or 2 whose multiple is nonzero: 37 gives 25
        ' and 13 gives 10, while 1 falls through every step to 0.
        roundMin = Fix(xMin3 / 25) * 25
        If roundMin = 0 Then
            roundMin = Fix(xMin3 / 20) * 20
            If roundMin = 0 Then
                roundMin = Fix(xMin3 / 10) * 10
                If roundMin = 0 Then
                    roundMin = Fix(xMin3 / 5) * 5
                    If roundMin = 0 Then
                        roundMin = Fix(xMin3 / 2) * 2
                    End If
                End If
            End If
        End If
        xMin3 = roundMin
        ' i keeps the rounded left edge and serves as the origin of every x tick and gridline
        ' below.
        i = xMin3
        yFactor = yMax3
        ' The x range is copied into xMax and xMin right before GetScx, and _scaleX is read only
        ' after that call.
        xMax = xMax3
        xMin = xMin3
        GetScx()
        YTicks = 6
        ' A first guess at six y intervals, truncated to a whole number: a span from 2 to 8 gives
        ' 1.
        _scaleY = Fix((yFactor - BottomY) / YTicks)
        Sc2 = _scaleY

        ' Snaps the spacing down to a multiple of 25, 20, 10, 5, 2 or 1, taking the first that is
        ' nonzero: 30 gives 25, 10 gives 10 and 1 gives 1.
        Sc2 = Fix(_scaleY / 25) * 25
        If Sc2 = 0 Then
            Sc2 = Fix(_scaleY / 20) * 20
            If Sc2 = 0 Then
                Sc2 = Fix(_scaleY / 10) * 10
                If Sc2 = 0 Then
                    Sc2 = Fix(_scaleY / 5) * 5
                    If Sc2 = 0 Then
                        Sc2 = Fix(_scaleY / 2) * 2
                        If Sc2 = 0 Then
                            Sc2 = Fix(_scaleY)
                            If Sc2 = 0 Then
                                ' Reached only for spans under six units, where the unrounded
                                ' interval is below 1: a span of 4 gives 0.667 and a step of 0.5,
                                ' while a span of 2 gives 0.333 and a step of 0.25.
                                _scaleY = (yFactor - BottomY) / YTicks
                                Sc2 = Fix(_scaleY / 0.5) * 0.5
                                If Sc2 = 0 Then
                                    Sc2 = 0.25
                                Else
                                    Sc2 = 0.5
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        YTicks = (yFactor - BottomY) / Sc2
        ' Nudges the count so that the ticks reach at least the top value without a spare interval
        ' above it.
        If BottomY + Sc2 * YTicks < yFactor Then
            YTicks = YTicks + 1
        ElseIf BottomY + Sc2 * (YTicks - 1) >= yFactor Then
            YTicks = YTicks - 1
        End If

        _scaleY = Sc2
        ' Enough whole x intervals to cover the data: with xMin3 0, xMax3 37 and _scaleX 5, Int
        ' gives 7, 35 falls short, so 8 are used and xMax3 is snapped to 40.
        XTicks = CInt(Int((xMax3 - xMin3) / _scaleX))
        If xMin3 + (XTicks * _scaleX) < xMax3 Then
            XTicks = XTicks + 1
        End If
        xMax3 = xMin3 + (XTicks * _scaleX)
        ' Recounts the y ticks from scratch, stopping at the first tick strictly above yMax3:
        ' bottom 2, step 1 and top 8 give 7 ticks with TopY 9; if none passes within 20, the loop
        ' leaves YTicks at 21.
        For YTicks = 1 To 20
            TopY = BottomY + _scaleY * YTicks
            If TopY > yMax3 Then
                Exit For
            End If
        Next YTicks

        ' Pads the ranges around the tick span, with 15% above for the title and 22% of the span
        ' below (the BottomY terms cancel) for labels and legend: bottom 2 with a span of 7 gives
        ' 0.46 to 10.05.
        yMax3 = BottomY + 1.15 * (_scaleY * YTicks)
        yMin3 = BottomY - 0.11 * (BottomY + 2 * (_scaleY * YTicks) - BottomY)
        ' This must run before the next line, since both read the unpadded xMin3.
        xMax3 = xMin3 + 1.125 * (_scaleX * XTicks)
        xMin3 = xMin3 - 0.125 * (_scaleX * XTicks)

        ' The ranges are already set before this exit, so a skipped plot still leaves them
        ' updated.
        If InCurrentCalc(InNo) = False Or XTicks = 0 Or NPointsIn(InNo) < 2 Then
            NothingToPlot("Inlet")
            Exit Sub
        End If

        QPathC = New Windows.Shapes.Path
        ' sData is a shared accumulator, and it is reset before each new path.
        sData = ""

        QPathC.Stroke = Brushes.LightGray

        QPathC.StrokeThickness = 1
        QPathC.IsHitTestVisible = False

        ' Draw horizontal gridlines
        semiL = CInt(_scaleY * 2)
        ' Minor subdivisions per y interval, derived from twice the step: a step of 1 gives 2, 3
        ' gives 6, and 5, 10 or 25 are capped at 5; a step of 0.25 rounds to 0 under CInt, so no
        ' minor lines are drawn.
        If semiL > 10 Then semiL = semiL / 2
        If semiL >= 10 Then semiL = 5
        ' Every light gridline spans exactly the tick range, from i to the last x tick.
        SpanStartX = XCanvasIn(i) : SpanEndX = XCanvasIn(i + (XTicks * _scaleX))
        ' Lines are placed at fractions 1/semiL up to 1 of each interval, so with semiL 2 they
        ' fall at 0.5 and 1.0, the last one lying under the next major line.
        For SharedIndex = 0 To YTicks - 1
            tenth = SharedIndex
            For SecondaryIndex = 1 To semiL
                tenth = tenth + (1 / semiL)
                SpanStartY = YCanvasIn(BottomY + (tenth * _scaleY)) : SpanEndY = SpanStartY
                ' Invariant culture keeps a period as the decimal mark, because the path syntax
                ' uses commas as separators.
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next SecondaryIndex
        Next SharedIndex
        ' Each M starts a new figure, so the string parses into separate straight segments rather
        ' than one joined line.
        QPathC.Data = Geometry.Parse(sData)
        CanvasIn.Children.Add(QPathC)

        PathC = New Windows.Shapes.Path
        sData = ""

        PathC.Stroke = Brushes.DarkSlateGray

        PathC.StrokeThickness = 1
        PathC.IsHitTestVisible = False

        ' Vertical gridlines run from TopY down to 1% of the canvas height below the x axis,
        ' forming tick marks that the labels hang from.
        For SharedIndex = 0 To XTicks
            SpanStartX = XCanvasIn(i + (SharedIndex * _scaleX)) : SpanStartY = YCanvasIn(BottomY) + 0.01 * CanvasIn.Height
            SpanEndX = SpanStartX : SpanEndY = YCanvasIn(TopY)
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            Caption = New Label : Caption.IsHitTestVisible = False
            ' Whole-number labels for steps of 1 or more, and two decimals for finer steps.
            If _scaleX >= 1 Then
                Caption.Content = Format(i + SharedIndex * _scaleX, "0")
            Else
                Caption.Content = Format(i + SharedIndex * _scaleX, "0.00")
            End If
            Caption.Foreground = Brushes.Black
            Caption.FontFamily = New FontFamily("Arial")
            Caption.FontSize = LblFontSz

            ' Measuring with unlimited size gives DesiredSize before layout, which is needed to
            ' centre each label on its tick.
            Caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            CVS = Caption.DesiredSize
            Canvas.SetLeft(Caption, SpanStartX - 0.5 * CVS.Width)
            Canvas.SetTop(Caption, SpanStartY)
            CanvasIn.Children.Add(Caption)
        Next SharedIndex
        PathC.Data = Geometry.Parse(sData)
        CanvasIn.Children.Add(PathC)

        Caption = New Label : Caption.IsHitTestVisible = False
        Caption.Content = "Q Catchment (" & UnitQ & ")"
        Caption.Foreground = Brushes.Black
        Caption.FontFamily = New FontFamily("Arial")
        Caption.FontSize = LblFontSz
        Caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        CVS = Caption.DesiredSize
        ' The discharge title sits under the last x tick, 1.1 label heights below the axis, clear
        ' of the tick numbers.
        SpanStartX = XCanvasIn(i + (XTicks * _scaleX)) : SpanStartY = YCanvasIn(BottomY)
        Canvas.SetLeft(Caption, SpanStartX - 0.5 * CVS.Width)
        Canvas.SetTop(Caption, SpanStartY + 1.1 * CVS.Height)
        CanvasIn.Children.Add(Caption)

        PathInC = New Windows.Shapes.Path
        sData = ""
        PathInC.Stroke = Brushes.DarkSlateGray
        PathInC.StrokeThickness = 1
        PathInC.IsHitTestVisible = False
        ' Major horizontal lines run from tick 0 to YTicks inclusive, extending 1% of the canvas
        ' width past both ends.
        For yLine = 0 To YTicks
            SpanStartX = XCanvasIn(i) - 0.01 * CanvasIn.Width : SpanEndX = XCanvasIn(i + XTicks * _scaleX) + 0.01 * CanvasIn.Width
            SpanStartY = YCanvasIn(BottomY + (yLine * _scaleY))
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            Caption = New Label
            ' Truncates to two decimals before formatting, so 2.256 shows as 2.25 under
            ' UnitFormat.
            Caption.Content = Format(Fix((BottomY + yLine * _scaleY) * 100) / 100, UnitFormat)
            Caption.Foreground = Brushes.Black
            Caption.FontFamily = New FontFamily("Arial")
            Caption.FontSize = LblFontSz
            Caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            CVS = Caption.DesiredSize
            ' Moving left by 1.2 label widths right-aligns the left label with a small gap before
            ' the axis.
            Canvas.SetLeft(Caption, SpanStartX - 1.2 * CVS.Width)
            Canvas.SetTop(Caption, SpanStartY - 0.5 * CVS.Height)
            CanvasIn.Children.Add(Caption)

            Caption = New Label : Caption.IsHitTestVisible = False
            Caption.Content = Format(Fix((BottomY + yLine * _scaleY) * 100) / 100, UnitFormat)
            Caption.Foreground = Brushes.Black
            Caption.FontFamily = New FontFamily("Arial")
            Caption.FontSize = LblFontSz
            Caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            CVS = Caption.DesiredSize
            ' The right-hand copy starts 1% of the canvas width past the extended line end.
            Canvas.SetLeft(Caption, SpanEndX + 0.01 * CanvasIn.Width)
            Canvas.SetTop(Caption, SpanStartY - 0.5 * CVS.Height)
            CanvasIn.Children.Add(Caption)
        Next yLine

        PathInC.Data = Geometry.Parse(sData)
        CanvasIn.Children.Add(PathInC)

        Caption = New Label : Caption.IsHitTestVisible = False
        Caption.Content = "Spread (" & UnitFeet & ")"
        Caption.Foreground = Brushes.Black
        Caption.FontFamily = New FontFamily("Arial")
        Caption.FontSize = LblFontSz
        Caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        CVS = Caption.DesiredSize
        ' Spread titles sit 1.5 label heights above the top tick on each side.
        SpanStartX = XCanvasIn(i) - 0.01 * CanvasIn.Width : SpanStartY = YCanvasIn(TopY)
        Canvas.SetLeft(Caption, SpanStartX - 1.1 * CVS.Width)
        Canvas.SetTop(Caption, SpanStartY - 1.5 * CVS.Height)
        CanvasIn.Children.Add(Caption)

        Caption = New Label : Caption.IsHitTestVisible = False
        Caption.Content = "Spread (" & UnitFeet & ")"
        Caption.Foreground = Brushes.Black
        Caption.FontFamily = New FontFamily("Arial")
        Caption.FontSize = LblFontSz
        Caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        CVS = Caption.DesiredSize
        SpanStartX = XCanvasIn(i + (XTicks * _scaleX)) + 0.01 * CanvasIn.Width
        SpanStartY = YCanvasIn(TopY)
        Canvas.SetLeft(Caption, SpanStartX - 0 * CVS.Width)
        Canvas.SetTop(Caption, SpanStartY - 1.5 * CVS.Height)
        CanvasIn.Children.Add(Caption)

        ' The following label is my invention to subsume the on-screen crediting text.
        Caption = New Label : Caption.IsHitTestVisible = False
        Caption.Content = InId(InNo) & " - Rating Curve"
        Caption.Foreground = Brushes.Gray
        Caption.FontFamily = New FontFamily("Arial Bold")
        Caption.FontSize = 18
        Caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        CVS = Caption.DesiredSize
        ' The title is centred over the middle of the x tick span, 1.25 of its own heights above
        ' the top tick.
        SpanStartX = XCanvasIn(i + (XTicks * _scaleX) * 0.5) : SpanStartY = YCanvasIn(TopY)
        Canvas.SetLeft(Caption, SpanStartX - 0.5 * CVS.Width)
        Canvas.SetTop(Caption, SpanStartY - 1.25 * CVS.Height)
        CanvasIn.Children.Add(Caption)
        Dim sText As String, RecPathC As Windows.Shapes.Path, Xdum As Single

        If InCurrentCalc(InNo) = False Then Exit Sub

        ' Inlet spread is drawn as a polyline through points 1 to NPointsIn only for an on-grade
        ' inlet, matching the y range scan.
        If InlSag(InNo) = 0 Then

            PathC = New Windows.Shapes.Path
            PathC.Stroke = HGLBrush
            PathC.StrokeThickness = 3
            PathC.IsHitTestVisible = False
            SpanStartX = QIn(InNo, 1) : SpanStartY = InletSpread(InNo, 1)
            sData = " M " & Convert.ToString(XCanvasIn(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasIn(SpanStartY), CultureInfo.InvariantCulture)
            For SharedIndex = 2 To NPointsIn(InNo)
                SpanEndX = QIn(InNo, SharedIndex) : SpanEndY = InletSpread(InNo, SharedIndex)
                sData = sData & " L " & Convert.ToString(XCanvasIn(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasIn(SpanEndY), CultureInfo.InvariantCulture)
            Next SharedIndex
            PathC.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(PathC)
        End If

        ' The gutter spread curve is drawn for every inlet type.
        PathC = New Windows.Shapes.Path
        PathC.Stroke = LineColor
        PathC.StrokeThickness = 3
        PathC.IsHitTestVisible = False
        SpanStartX = QIn(InNo, 1) : SpanStartY = GutterSpread(InNo, 1)
        sData = " M " & Convert.ToString(XCanvasIn(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasIn(SpanStartY), CultureInfo.InvariantCulture)
        For SharedIndex = 2 To NPointsIn(InNo)
            SpanEndX = QIn(InNo, SharedIndex) : SpanEndY = GutterSpread(InNo, SharedIndex)
            sData = sData & " L " & Convert.ToString(XCanvasIn(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasIn(SpanEndY), CultureInfo.InvariantCulture)
        Next SharedIndex
        PathC.Data = Geometry.Parse(sData)
        CanvasIn.Children.Add(PathC)

        ' Add vertical drop-lines.
        PathC = New Windows.Shapes.Path
        PathC.Stroke = LineColor
        PathC.StrokeThickness = 1
        PathC.StrokeDashArray = LineDashArray

        PathC.IsHitTestVisible = False

        ' The dashed drop-line runs from the left axis across at spread entry 0 to discharge entry
        ' 0, then down to the bottom axis.
        SpanStartX = i : SpanStartY = GutterSpread(InNo, 0)
        sData = " M " & Convert.ToString(XCanvasIn(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasIn(SpanStartY), CultureInfo.InvariantCulture)
        SpanEndX = QIn(InNo, 0) : SpanEndY = GutterSpread(InNo, 0)
        sData = sData & " L " & Convert.ToString(XCanvasIn(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasIn(SpanEndY), CultureInfo.InvariantCulture)
        SpanEndX = QIn(InNo, 0) : SpanEndY = BottomY
        sData = sData & " L " & Convert.ToString(XCanvasIn(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasIn(SpanEndY), CultureInfo.InvariantCulture)
        PathC.Data = Geometry.Parse(sData)
        CanvasIn.Children.Add(PathC)

        ' Add red origin circle.
        SpanEndX = XCanvasIn(QIn(InNo, 0)) : SpanEndY = YCanvasIn(GutterSpread(InNo, 0))
        ' InRedCircle is a shared element re-added on every plot, which works because the canvas
        ' was cleared at the start and no longer holds it as a child.
        Canvas.SetLeft(InRedCircle, SpanEndX - 0.5 * InRedCircle.Width)
        Canvas.SetTop(InRedCircle, SpanEndY - 0.5 * InRedCircle.Height)
        CanvasIn.Children.Add(InRedCircle)

        ' Need to place the inlet name in terms of screen pixels so that we can add the inlet and gutter "Line styles."
        sText = StudioExpress.Inlets.GetInletName(Inltype(InNo)) & " Inlet"

        ' The legend row sits at 95% of the canvas height, starting at the left axis.
        SpanStartX = XCanvasIn(i) : SpanStartY = CanvasIn.Height * 0.95
        Caption = New Label
        ' Any InlSag value other than 1 is labelled on grade.
        If InlSag(InNo) = 1 Then
            Caption.Content = sText & " in Sag"
        Else
            Caption.Content = sText & " on Grade, Gutter"
        End If
        Caption.Foreground = Brushes.Black
        Caption.FontFamily = New FontFamily("Arial")
        Caption.FontSize = LblFontSz

        Caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        CVS = Caption.DesiredSize
        Canvas.SetLeft(Caption, SpanStartX)
        Canvas.SetTop(Caption, SpanStartY - (CVS.Height * 0.5))
        CanvasIn.Children.Add(Caption)

        RecPathC = New Windows.Shapes.Path
        RecPathC.Stroke = LineColor
        RecPathC.StrokeThickness = 3
        ' Each swatch starts where the measured label ends and is 4.5% of the canvas width long,
        ' at the label's vertical centre.
        SpanStartX = SpanStartX + CVS.Width
        SpanEndX = SpanStartX + 0.045 * CanvasIn.Width
        sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        SpanEndY = SpanStartY
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        RecPathC.Data = Geometry.Parse(sData)
        CanvasIn.Children.Add(RecPathC)

        ' The saved end lets the second legend label start right after the gutter swatch.
        Xdum = SpanEndX  ' Temporarily save SpanEndX.

        If InlSag(InNo) = 0 Then

            sText = StudioExpress.Inlets.GetInletName(Inltype(InNo)) & " Inlet"
            SpanStartX = Xdum : SpanStartY = CanvasIn.Height * 0.95
            RecPathC = New Windows.Shapes.Path
            Caption = New Label
            Caption.Content = " , Inlet "
            Caption.Foreground = Brushes.Black
            Caption.FontFamily = New FontFamily("Arial")
            Caption.FontSize = LblFontSz

            Caption.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            CVS = Caption.DesiredSize
            Canvas.SetLeft(Caption, SpanStartX)
            Canvas.SetTop(Caption, SpanStartY - (CVS.Height * 0.5))
            CanvasIn.Children.Add(Caption)

            RecPathC = New Windows.Shapes.Path
            ' This swatch uses the same brush as the inlet spread curve, pairing the legend with
            ' that line.
            RecPathC.Stroke = HGLBrush
            RecPathC.StrokeThickness = 3
            SpanStartX = SpanStartX + CVS.Width
            SpanEndX = SpanStartX + 0.045 * CanvasIn.Width
            sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            SpanEndY = SpanStartY
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            RecPathC.Data = Geometry.Parse(sData)
            CanvasIn.Children.Add(RecPathC)
            SpanStartX = SpanEndX 'Assign this new end x to the start x, just in case another label is added

        End If

    End Sub

    ''' <summary>
    ''' Clears the surface-editing flag and leaves the redraw to PlotDirectorIn.
    ''' </summary>
    Private Sub BtnInRefresh_Click(sender As Object, e As RoutedEventArgs) Handles BtnInRefresh.Click

        IsEditingSurface = False
        PlotDirectorIn()

    End Sub

End Class
