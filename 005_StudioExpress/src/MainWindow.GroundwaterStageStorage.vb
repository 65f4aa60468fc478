' Draws the stage-storage chart for the groundwater pond selected by GwNo onto CanvasGw.
' PlotGwStageStor clears the canvas and picks rounded tick spacings for both axes. It then pads
' the data window in the shared xMin, xMax, yMin and yMax fields and draws everything through
' XCanvasGw and YCanvasGw, so the window must be set before any of those conversions are called.
' Drawing goes in this order: grids, tick labels, axis captions and title, then the treatment,
' saturated and full-pond markers. The storage curve comes from GetStor, and a legend closes the
' chart.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' Each redraw rebuilds every child of CanvasGw from the shared pond arrays at index GwNo. The
    ''' sData string and the Span fields are reused as scratch for each Path.
    ''' </summary>
    Private Sub PlotGwStageStor()

        ' CanvasRatio is taken from the size before the resize below. It is skipped while either
        ' dimension is 0, which is the case before the first layout pass and would otherwise
        ' divide by zero.
        If CanvasGw.ActualHeight > 0 And CanvasGw.ActualWidth > 0 Then CanvasRatio = CanvasGw.ActualHeight / CanvasGw.ActualWidth

        CanvasGw.Width = CanvasCh.ActualWidth
        CanvasGw.Height = PlotGrid.ActualHeight

        Dim Fsize As Double = 12 ' Font size on plot
        ' The curve has Xdim segments, so 101 points counting the origin.
        Dim Xdim As Integer = 100 ' Number of X coordinates on generated Curve

        Dim d As Label
        Dim f As Size

        ' Clear stage-storage canvas
        CanvasGw.Children.Clear()

        ' The Y axis is stage, meaning depth above the pond bottom, so it runs from 0 to the pond
        ' depth.
        yMax = GwPondDepth(GwNo)
        yMin = 0
        'Get Scale Limits
        If Fix(yMax + 1) - yMax >= 1 Then
            yMax = Fix(yMax)
        Else
            yMax = Fix(yMax + 1 * SIFeetFactor)
        End If

        ' yMin is 0 here, so BottomY is 0 in both branches.
        If GoMetric Then
            BottomY = CInt(Fix(yMin))
        Else
            BottomY = CInt(Fix(yMin))
        End If

        xMax = 0
        xMax = GetStor(GwPondDepth(GwNo))
        ' The X extent is the storage at full pond depth, truncated to a whole number.
        xMax = Fix(xMax)

        xMin = 0

        Dim BaseX, BaseY As Single
        BaseX = CSng(xMin) 'X-start of Plot
        ' The plot starts at zero storage, and its top is the rounded depth.
        BaseY = CSng(yMax) 'Top-start of Plot

        'Get the scale
        GetScx()

        'Calculate the Scaled MAx
        YTicks = 8
        ' This is the first guess at spacing for 8 ticks, truncated. With BaseY 40 and BottomY 0
        ' it gives 5.
        _scaleY = Fix((BaseY - BottomY) / YTicks)

        Dim I As Integer
        Dim SScy As Single

        SScy = _scaleY


        '================================================================================
        '================================================================================
        'Find the best scale for the y-axis (multiple of 25)
        SScy = Fix(_scaleY / 25) * 25
        ' The cascade snaps the spacing down to the largest nonzero multiple of 25, 20, 10, 5, 2
        ' or 1. A spacing of 5 passes the 25, 20 and 10 tries, which give 0, and lands on 5.
        If SScy = 0 Then

            SScy = Fix(_scaleY / 20) * 20
            If SScy = 0 Then

                SScy = Fix(_scaleY / 10) * 10
                If SScy = 0 Then

                    SScy = Fix(_scaleY / 5) * 5
                    If SScy = 0 Then

                        SScy = Fix(_scaleY / 2) * 2
                        If SScy = 0 Then

                            SScy = Fix(_scaleY)
                            If SScy = 0 Then

                                ' This point is reached only when the range is under 8 units. The
                                ' spacing is then recomputed without truncation and tried at 0.5,
                                ' 0.25 and 0.2. With BaseY 3 the spacing is 0.375: the 0.5 try
                                ' gives Fix(0.75) * 0.5 = 0, and the 0.25 try gives 0.25.
                                _scaleY = (BaseY - BottomY) / YTicks
                                SScy = Fix(_scaleY / 0.5) * 0.5
                                If SScy = 0 Then

                                    SScy = Fix(_scaleY / 0.25) * 0.25
                                    If SScy = 0 Then

                                        SScy = Fix(_scaleY / 0.2) * 0.2
                                        If SScy = 0 Then

                                            ' A spacing too small even for 0.2 falls back to 0.1.
                                            ' Any nonzero 0.2 multiple is forced to exactly 0.2.
                                            SScy = 0.1

                                        Else

                                            SScy = 0.2

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    End If

                End If

            End If

        End If

        ' The tick count is adjusted so the last tick reaches BaseY without an extra tick. For 40
        ' / 5 = 8, 0 + 5 * 8 = 40 is not short and 35 does not reach 40, so 8 stays. The loop
        ' below reassigns YTicks, so only _scaleY survives from this block.
        YTicks = (BaseY - BottomY) / SScy
        If BottomY + SScy * YTicks < BaseY Then
            YTicks = YTicks + 1
        ElseIf BottomY + SScy * (YTicks - 1) >= BaseY Then
            YTicks = YTicks - 1
        End If
        _scaleY = SScy

        ' The X tick count is rounded up so the ticks cover xMax, and xMax is then moved to the
        ' last tick. For example, a storage of 330 with a spacing of 100 gives 4 ticks and an xMax
        ' of 400.
        XTicks = Int((xMax - xMin) / _scaleX)
        If xMin + XTicks * _scaleX < xMax Then
            XTicks = XTicks + 1
        End If
        xMax = xMin + XTicks * _scaleX

        ' This finds the first tick, at most the 20th, whose value is strictly above the pond
        ' depth, and leaves that gridline in TopY. With a depth of 40 and a spacing of 5, ticks 1
        ' to 8 stop at 40, so the loop exits with YTicks 9 and TopY 45.
        For YTicks = 1 To 20
            TopY = BottomY + _scaleY * YTicks
            If TopY > GwPondDepth(GwNo) Then Exit For
        Next
        yMax = BottomY + 1.15 * (_scaleY * YTicks)
        yMin = BottomY - 0.11 * (BottomY + 2.0F * (_scaleY * YTicks) - BottomY)

        ' The X window is padded by 12.5% of the tick span on each side. xMax is computed first,
        ' while xMin is still 0: 4 ticks of 100 give 450 and -50.
        xMax = xMin + 1.125 * (_scaleX * XTicks)
        xMin = xMin - 0.125 * (_scaleX * XTicks)

        ' Zero X ticks means the truncated storage at full depth is 0. The canvas is already
        ' cleared, so only the NothingToPlot message remains.
        If XTicks = 0 Then NothingToPlot("Groundwater") : Exit Sub

        'Draw the label grids and text
        Dim NN, Binc As Single
        Dim Pgrid As Path

        Pgrid = New Path
        sData = ""
        Pgrid.Stroke = Brushes.LightGray
        Pgrid.StrokeThickness = 1
        Pgrid.IsHitTestVisible = False

        'Horizontal Grids
        NN = CInt(_scaleY * 2)
        If NN > 10 Then NN = NN / 2
        If NN >= 10 Then NN = 5
        SpanStartX = CSng(XCanvasGw(BaseX))
        SpanEndX = CSng(XCanvasGw(BaseX + XTicks * _scaleX))
        ' Binc starts at the interval index and climbs by 1/NN, so the last minor line of each
        ' interval falls on the next major tick.
        For SharedIndex = 0 To YTicks - 1
            Binc = SharedIndex
            For SecondaryIndex = 1 To NN
                Binc = Binc + 1 / NN
                SpanStartY = CSng(YCanvasGw(BottomY + Binc * _scaleY))
                SpanEndY = SpanStartY
                ' The invariant culture keeps a period as the decimal separator, which the path
                ' markup read by Geometry.Parse needs whatever the user's locale is.
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next SecondaryIndex
        Next SharedIndex
        ' All horizontal minor lines share one Path, so they add only one child to the canvas.
        Pgrid.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(Pgrid)

        'Vertical Grids
        Dim vBar As Path
        vBar = New Path
        sData = ""
        vBar.Stroke = Brushes.DarkSlateGray
        vBar.StrokeThickness = 1
        vBar.IsHitTestVisible = False
        'X
        For SharedIndex = 0 To XTicks
            ' There is one vertical line per X tick, from 0 to XTicks inclusive. Each starts 1% of
            ' the canvas height below the bottom tick, since canvas Y grows downward, and ends at
            ' TopY.
            SpanStartX = CSng(XCanvasGw(BaseX + SharedIndex * _scaleX))
            SpanStartY = CSng(YCanvasGw(BottomY) + 0.01 * CanvasGw.Height)
            SpanEndX = SpanStartX
            SpanEndY = CSng(YCanvasGw(TopY))
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            d = New Label
            d.IsHitTestVisible = False
            ' Spacings of at least 1 use the format FormatVol returns for that value. Smaller
            ' spacings show two decimals.
            If _scaleX >= 1 Then d.Content = Format(BaseX + SharedIndex * _scaleX, FormatVol(BaseX + SharedIndex * _scaleX)) Else d.Content = Format(BaseX + SharedIndex * _scaleX, "0.00")
            d.Foreground = Brushes.Black
            d.FontFamily = New FontFamily("Arial")
            d.FontSize = Fsize
            ' Measuring with unbounded size gives DesiredSize before layout, which lets each label
            ' be centred on its tick.
            d.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            f = d.DesiredSize
            Canvas.SetLeft(d, SpanStartX - 0.5 * f.Width)
            Canvas.SetTop(d, SpanStartY)
            CanvasGw.Children.Add(d)

        Next SharedIndex
        vBar.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(vBar)

        'Storage Units
        d = New Label
        d.IsHitTestVisible = False
        ' The storage caption sits under the last X tick, one label height below the tick labels.
        d.Content = "Storage (" & UnitVol & ")"
        d.Foreground = Brushes.Black
        d.FontFamily = New FontFamily("Arial")
        d.FontSize = Fsize
        d.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        f = d.DesiredSize
        SpanStartX = CSng(XCanvasGw(BaseX + XTicks * _scaleX))
        SpanStartY = CSng(YCanvasGw(BottomY))
        Canvas.SetLeft(d, SpanStartX - 0.5 * f.Width)
        Canvas.SetTop(d, SpanStartY + 1.1 * f.Height)
        CanvasGw.Children.Add(d)

        'Elevation Values
        Dim uBar As Path
        uBar = New Path
        sData = ""
        uBar.Stroke = Brushes.DarkSlateGray
        uBar.StrokeThickness = 1
        uBar.IsHitTestVisible = False

        ' Each major Y tick gets a line that runs 1% of the canvas width past both axis ends. The
        ' labels carry elevation on the left and stage on the right.
        For I = 0 To YTicks
            SpanStartX = CSng(XCanvasGw(BaseX) - 0.01 * CanvasGw.Width)
            SpanEndX = CSng(XCanvasGw(BaseX + XTicks * _scaleX) + 0.01 * CanvasGw.Width)
            SpanStartY = CSng(YCanvasGw(BottomY + I * _scaleY))
            SpanEndY = SpanStartY
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            '           Elevations
            d = New Label
            ' The elevation is the stage truncated to two decimals plus the pond bottom elevation.
            ' A stage of 2.349 with a bottom of 100 shows as 102.34.
            d.Content = Format(Fix((BottomY + I * _scaleY) * 100) / 100 + GwBtmElev(GwNo), UnitFormat)
            d.Foreground = Brushes.Black
            d.FontFamily = New FontFamily("Arial")
            d.FontSize = Fsize
            d.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            f = d.DesiredSize
            ' The elevation label is placed 1.2 widths left of the line end, so it stays clear of
            ' the extended tick.
            Canvas.SetLeft(d, SpanStartX - 1.2 * f.Width)
            Canvas.SetTop(d, SpanStartY - 0.5 * f.Height)
            CanvasGw.Children.Add(d)

            ' Stage
            d = New Label
            d.IsHitTestVisible = False
            ' The stage label uses the same truncation without the bottom elevation and sits just
            ' past the right end of the line.
            d.Content = Format(Fix((BottomY + I * _scaleY) * 100) / 100, UnitFormat)
            d.Foreground = Brushes.Black
            d.FontFamily = New FontFamily("Arial")
            d.FontSize = Fsize
            d.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            f = d.DesiredSize
            Canvas.SetLeft(d, SpanEndX + 0.01 * CanvasGw.Width)
            Canvas.SetTop(d, SpanStartY - 0.5 * f.Height)
            CanvasGw.Children.Add(d)

        Next I
        uBar.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(uBar)

        'Elevation Units
        d = New Label
        d.IsHitTestVisible = False
        d.Content = "Elev (" & UnitFeet & ")"
        d.Foreground = Brushes.Black
        d.FontFamily = New FontFamily("Arial")
        d.FontSize = Fsize
        d.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        f = d.DesiredSize
        SpanStartX = CSng(XCanvasGw(BaseX) - 0.01 * CanvasGw.Width)
        SpanStartY = CSng(YCanvasGw(TopY))
        ' Both unit captions sit 1.5 label heights above TopY, beyond the left and right ends of
        ' the axis.
        Canvas.SetLeft(d, SpanStartX - 1.1 * f.Width)
        Canvas.SetTop(d, SpanStartY - 1.5 * f.Height)
        CanvasGw.Children.Add(d)

        'Stage Units
        d = New Label
        d.IsHitTestVisible = False
        d.Content = "Stage (" & UnitFeet & ")"
        d.Foreground = Brushes.Black
        d.FontFamily = New FontFamily("Arial")
        d.FontSize = Fsize
        d.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        f = d.DesiredSize
        SpanStartX = CSng(XCanvasGw(BaseX + XTicks * _scaleX) + 0.01 * CanvasGw.Width)
        SpanStartY = CSng(YCanvasGw(TopY))
        Canvas.SetLeft(d, SpanStartX - 0 * f.Width)
        Canvas.SetTop(d, SpanStartY - 1.5 * f.Height)
        CanvasGw.Children.Add(d)

        'Plot title
        d = New Label
        d.IsHitTestVisible = False
        ' The title uses the pond id when one is set and is centred over the middle of the X span.
        If GwId(GwNo) = "" Then d.Content = "Pond Stage-Storage Curve" Else d.Content = GwId(GwNo) & " - Stage-Storage Curve"
        d.Foreground = Brushes.Gray
        d.FontFamily = New FontFamily("Arial Bold")
        d.FontSize = 18
        d.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        f = d.DesiredSize
        SpanStartX = CSng(XCanvasGw(BaseX + XTicks * _scaleX * 0.5))
        SpanStartY = CSng(YCanvasGw(TopY))
        Canvas.SetLeft(d, SpanStartX - 0.5 * f.Width)
        Canvas.SetTop(d, SpanStartY - 1.5 * f.Height)
        CanvasGw.Children.Add(d)

        Dim Pcs As Path

        ' This marker is drawn only when the calculation is current and the treatment volume is
        ' positive. The treatment elevation must also lie above the pond bottom and no higher than
        ' its top. The path runs from the Y axis at the treatment stage across to the treatment
        ' volume, then down to the bottom.
        If GwCurrentCalc(GwNo) And GwTreatVol(GwNo) > 0 And _
           GwElevTreat(GwNo) > GwBtmElev(GwNo) And GwElevTreat(GwNo) <= GwBtmElev(GwNo) + GwPondDepth(GwNo) Then
            Pcs = New Path
            Pcs.Stroke = HGLBrush
            Pcs.Opacity = 0.7
            Pcs.StrokeThickness = 3
            Pcs.StrokeDashArray = LineDashArray
            Pcs.IsHitTestVisible = False
            SpanStartX = BaseX
            SpanStartY = GwElevTreat(GwNo) - GwBtmElev(GwNo)
            sData = " M " & Convert.ToString(XCanvasGw(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(SpanStartY), CultureInfo.InvariantCulture)
            SpanEndX = GwTreatVol(GwNo)
            SpanEndY = SpanStartY
            sData = sData & " L " & Convert.ToString(XCanvasGw(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(SpanEndY), CultureInfo.InvariantCulture)
            SpanEndY = BottomY
            sData = sData & " L " & Convert.ToString(XCanvasGw(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(SpanEndY), CultureInfo.InvariantCulture)
            Pcs.Data = Geometry.Parse(sData)
            CanvasGw.Children.Add(Pcs)
        End If

        ' The solid saturated marker uses the same guard as the treatment marker. Its own stage
        ' comes from GwElevUnsat, and its storage comes from GwVolSat.
        If GwCurrentCalc(GwNo) And GwTreatVol(GwNo) > 0 And _
           GwElevTreat(GwNo) > GwBtmElev(GwNo) And GwElevTreat(GwNo) <= GwBtmElev(GwNo) + GwPondDepth(GwNo) Then
            Pcs = New Path
            Pcs.Stroke = HGLBrush
            Pcs.Opacity = 1
            Pcs.StrokeThickness = 3
            Pcs.IsHitTestVisible = False
            SpanStartX = BaseX
            SpanStartY = GwElevUnsat(GwNo) - GwBtmElev(GwNo)
            sData = " M " & Convert.ToString(XCanvasGw(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(SpanStartY), CultureInfo.InvariantCulture)
            SpanEndX = GwVolSat(GwNo)
            SpanEndY = SpanStartY
            sData = sData & " L " & Convert.ToString(XCanvasGw(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(SpanEndY), CultureInfo.InvariantCulture)
            SpanEndY = BottomY
            sData = sData & " L " & Convert.ToString(XCanvasGw(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(SpanEndY), CultureInfo.InvariantCulture)
            Pcs.Data = Geometry.Parse(sData)
            CanvasGw.Children.Add(Pcs)
        End If
        ' A zero in the shared GwPondVoids array is written back as 100, so later readers see 100.
        ' Nothing below in this method reads the array.
        If GwPondVoids(GwNo) = 0 Then GwPondVoids(GwNo) = 100
        '==================================================
        ' Draw cross section profile (pond stage line)
        '==================================================

        If GwBtmElev(GwNo) > 0 And GwPondDepth(GwNo) > 0 Then
            ' The full-pond marker is drawn only when the bottom elevation and the depth are both
            ' positive. Its top leg is shifted 2 canvas units down, while its vertical drop ends
            ' exactly at BottomY.
            Pcs = New Path
            Pcs.Stroke = Brushes.YellowGreen
            Pcs.Opacity = 1
            Pcs.StrokeThickness = 4
            Pcs.IsHitTestVisible = False
            SpanStartX = BaseX
            SpanStartY = GwPondDepth(GwNo)
            sData = " M " & Convert.ToString(XCanvasGw(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(SpanStartY) + 2, CultureInfo.InvariantCulture)
            SpanEndX = GetStor(GwPondDepth(GwNo))
            SpanEndY = SpanStartY
            sData = sData & " L " & Convert.ToString(XCanvasGw(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(SpanEndY) + 2, CultureInfo.InvariantCulture)
            SpanEndY = BottomY
            sData = sData & " L " & Convert.ToString(XCanvasGw(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(SpanEndY), CultureInfo.InvariantCulture)
            Pcs.Data = Geometry.Parse(sData)
            CanvasGw.Children.Add(Pcs)

        End If

        ' The curve is sampled at Xdim equal depth steps, each passed to GetStor. A depth of 5
        ' gives steps of 0.05 and points from 0.05 to 5.00, joined to a starting point at the
        ' origin.
        If GwPondDepth(GwNo) > 0 Then
            ' Variable to space points in vertical stage line
            Dim StageStep As Single = GwPondDepth(GwNo) / Xdim
            Dim Depth As Single = 0
            'Draw line 
            Dim StgStormLine As Path
            StgStormLine = New Path
            StgStormLine.Stroke = LineColor
            StgStormLine.StrokeEndLineCap = PenLineCap.Round
            StgStormLine.StrokeStartLineCap = PenLineCap.Round
            StgStormLine.StrokeThickness = 4
            StgStormLine.IsHitTestVisible = False
            SpanStartX = 0
            SpanStartY = 0
            sData = " M " & Convert.ToString(XCanvasGw(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(SpanStartY), CultureInfo.InvariantCulture)
            For SharedIndex = 1 To Xdim
                Depth = SharedIndex * StageStep
                SpanEndX = GetStor(Depth)
                SpanEndY = Depth
                sData = sData & " L " & Convert.ToString(XCanvasGw(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasGw(SpanEndY), CultureInfo.InvariantCulture)
            Next
            StgStormLine.Data = Geometry.Parse(sData)
            CanvasGw.Children.Add(StgStormLine)
        End If

        '============================================================
        ' Add labels to pond volume lines
        Dim vol As Path

        SpanStartX = 10
        SpanStartY = CSng(CanvasGw.Height - 25)
        d = New Label
        d.Content = "  Pond Volume "
        d.Foreground = Brushes.Black
        d.FontFamily = New FontFamily("Arial")
        d.FontSize = Fsize
        d.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        f = d.DesiredSize
        Canvas.SetLeft(d, SpanStartX)
        Canvas.SetTop(d, SpanStartY - f.Height * 0.5)
        CanvasGw.Children.Add(d)


        vol = New Path
        vol.Stroke = Brushes.YellowGreen
        vol.StrokeThickness = 4
        vol.StrokeEndLineCap = PenLineCap.Round
        vol.StrokeStartLineCap = PenLineCap.Round
        SpanStartX = SpanStartX + f.Width
        SpanEndX = SpanStartX + 0.045 * CanvasGw.Width
        sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        SpanEndY = SpanStartY
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        vol.Data = Geometry.Parse(sData)
        CanvasGw.Children.Add(vol)
        SpanStartX = SpanEndX

        ' The treatment entry appears whenever GwElevTreat is nonzero. That test is separate from
        ' the guard used to draw the marker itself.
        If GwElevTreat(GwNo) <> 0 Then
            d = New Label
            d.Content = "   Treatment Volume "
            d.Foreground = Brushes.Black
            d.FontFamily = New FontFamily("Arial")
            d.FontSize = Fsize
            d.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            f = d.DesiredSize
            Canvas.SetLeft(d, SpanStartX)
            Canvas.SetTop(d, SpanStartY - f.Height * 0.5)
            CanvasGw.Children.Add(d)

            vol = New Path
            vol.Stroke = HGLBrush
            vol.StrokeThickness = 4
            vol.StrokeEndLineCap = PenLineCap.Round
            vol.StrokeStartLineCap = PenLineCap.Round
            vol.StrokeDashArray = LineDashArray
            vol.Opacity = 0.7
            SpanStartX = SpanStartX + f.Width
            SpanEndX = SpanStartX + 0.045 * CanvasGw.Width
            sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            SpanEndY = SpanStartY
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            vol.Data = Geometry.Parse(sData)
            CanvasGw.Children.Add(vol)
            SpanStartX = SpanEndX
        End If

        ' The saturated entry appears whenever GwElevUnsat is nonzero, again independently of the
        ' saturated marker's guard.
        If GwElevUnsat(GwNo) <> 0 Then
            d = New Label
            d.Content = "   Saturated Volume "
            d.Foreground = Brushes.Black
            d.FontFamily = New FontFamily("Arial")
            d.FontSize = Fsize
            d.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            f = d.DesiredSize
            Canvas.SetLeft(d, SpanStartX)
            Canvas.SetTop(d, SpanStartY - f.Height * 0.5)
            CanvasGw.Children.Add(d)

            vol = New Path
            vol.Stroke = HGLBrush
            vol.StrokeThickness = 4
            vol.StrokeEndLineCap = PenLineCap.Round
            vol.StrokeStartLineCap = PenLineCap.Round
            vol.Opacity = 1
            SpanStartX = SpanStartX + f.Width
            SpanEndX = SpanStartX + 0.045 * CanvasGw.Width
            sData = " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            SpanEndY = SpanStartY
            sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            vol.Data = Geometry.Parse(sData)
            CanvasGw.Children.Add(vol)
            SpanStartX = SpanEndX
        End If

    End Sub

End Class
