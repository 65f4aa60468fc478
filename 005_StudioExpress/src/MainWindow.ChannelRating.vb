' Draws the rating curve for the selected channel (ChNo) on CanvasCh as WPF Path and Label
' elements, and handles the events that change which channel or discharge set is shown.
' PlotChRating derives rounded axis limits and tick steps from rows 1..NPointsCh of ChQ and
' ChDepth, with GetScx choosing the discharge step into _scaleX, then draws gridlines, labels, the
' curve and a marker. Each per-channel array keeps index 0 as a slot for one selected row, which
' UpdateChPlotData fills and PlotChRating marks with dashed lines and ChRedCircle. The handlers
' refresh the grids and then call PlotDirectorCh, sharing state through fields such as ChNo,
' xMin/xMax, _scaleX/_scaleY, BottomY/TopY and sData.
Imports System.Windows.Markup
Imports StudioExpress.MainMod
Imports System.Windows.Controls
Imports System.Windows.Annotations
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows
Imports System.Security.Cryptography.X509Certificates
Imports C1.WPF.C1Chart
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the whole chart on each call and needs rows 1..NPointsCh(ChNo) already filled,
    ''' because the limits are read from those rows before the early exit check; it takes the first
    ''' row as the lowest depth and the last row as the deepest.
    ''' </summary>
    Public Sub PlotChRating()

        Dim FontSz As Double = 12
        CheckEGLCh.Visibility = Visibility.Collapsed
        ChDockPanel.Visibility = Visibility.Visible
        ' Clearing also detaches ChRedCircle from the previous drawing, and WPF requires that
        ' before the circle can be added to the canvas again at the end.
        CanvasCh.Children.Clear()

        ' Determine the Y-axis limits.
        yMax = ChDepth(ChNo, NPointsCh(ChNo))
        yMin = ChDepth(ChNo, 1)
        ' The condition holds only when yMax is already a whole number (3.0 gives 4-3=1), which is
        ' kept; a fractional depth such as 3.4 gives 0.6 and is raised by SIFeetFactor before
        ' truncation.
        If Fix(yMax + 1) - yMax >= 1 Then
            yMax = Fix(yMax)
        Else
            yMax = Fix(yMax + 1 * SIFeetFactor)
        End If

        If GoMetric Then
            ' In both unit systems the first depth is truncated toward zero, e.g. 0.8 gives a
            ' bottom of 0.
            BottomY = Fix(yMin)
        Else
            BottomY = Fix(yMin)
        End If

        ' Determine the X-axis limits.
        xMax = 0
        For SharedIndex = 1 To NPointsCh(ChNo)
            If ChQ(ChNo, SharedIndex) > xMax Then xMax = ChQ(ChNo, SharedIndex)
        Next SharedIndex
        ' Fix plus 1 puts xMax above the largest discharge, e.g. 143.2 and 143 both become 144.
        xMax = Fix(xMax) + 1
        xMin = Fix(ChQ(ChNo, 1))
        ' Rounds the first discharge down to the coarsest of 25, 20, 10, 5 or 2 that does not
        ' collapse it to zero: 37 gives 25, 12 gives 10, 3 gives 2, while 1 stays 0.
        Dim XMinRound As Integer = Fix(xMin / 25) * 25
        If XMinRound = 0 Then
            XMinRound = Fix(xMin / 20) * 20
            If XMinRound = 0 Then
                XMinRound = Fix(xMin / 10) * 10
                If XMinRound = 0 Then
                    XMinRound = Fix(xMin / 5) * 5
                    If XMinRound = 0 Then
                        XMinRound = Fix(xMin / 2) * 2
                    End If
                End If
            End If
        End If
        xMin = XMinRound

        ' Xi and Yi keep the grid origin and rounded top before xMin and yMax are padded below.
        Dim Xi As Single = xMin
        Dim Yi As Single = yMax

        ' Set Scx according to the XMax - XMin range
        GetScx()
        ' Set Scy according to a typical value
        YTicks = 6
        ' Aims for about six intervals, then snaps the step by the same fallback as xMin, ending
        ' at a step of 1. Spans under six units get 0.5 when span/6 is at least 0.5, else 0.25.
        ' Example: span 10 gives 1.67, truncated to 1, so the step is 1; span 2 gives 0.33 and a
        ' step of 0.25.
        _scaleY = Fix((Yi - BottomY) / YTicks)
        Dim ndec As Single = _scaleY
        ndec = Fix(_scaleY / 25) * 25
        If ndec = 0 Then
            ndec = Fix(_scaleY / 20) * 20
            If ndec = 0 Then
                ndec = Fix(_scaleY / 10) * 10
                If ndec = 0 Then
                    ndec = Fix(_scaleY / 5) * 5
                    If ndec = 0 Then
                        ndec = Fix(_scaleY / 2) * 2
                        If ndec = 0 Then
                            ndec = Fix(_scaleY)
                            If ndec = 0 Then
                                _scaleY = (Yi - BottomY) / YTicks
                                ndec = Fix(_scaleY / 0.5) * 0.5
                                If ndec = 0 Then
                                    ndec = 0.25
                                Else
                                    ndec = 0.5
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' A first tick count, nudged by one when the ticks end below or above Yi; the loop further
        ' down recomputes YTicks.
        YTicks = (Yi - BottomY) / ndec
        If BottomY + ndec * YTicks < Yi Then YTicks = YTicks + 1 Else If BottomY + ndec * YTicks > Yi Then YTicks = YTicks - 1
        _scaleY = ndec
        ' XTicks is rounded up so the last vertical line reaches xMax, and xMax is then snapped
        ' onto that line; e.g. a range of 120 with step 10 gives 12 ticks.
        XTicks = Int((xMax - xMin) / _scaleX)
        If xMin + XTicks * _scaleX < xMax Then XTicks = XTicks + 1
        xMax = xMin + XTicks * _scaleX
        ' adjust YTicks to make sure the upstream ratings extend from BottomY to TopY
        For YTicks = 1 To 20
            TopY = BottomY + _scaleY * YTicks
            If TopY > ChDepth(ChNo, NPointsCh(ChNo)) Then Exit For
        Next YTicks
        ' The padded limits reach past the grid drawn from Xi to Xi+XTicks*_scaleX and from
        ' BottomY to TopY: 15% of the grid height above, 22% below (0.11 of twice the height), and
        ' 12.5% of the grid width on each side. With step 1 and 5 ticks, yMax is BottomY+5.75 and
        ' yMin is BottomY-1.1.
        yMax = BottomY + 1.15 * (_scaleY * YTicks)
        yMin = BottomY - 0.11 * (BottomY + 2 * (_scaleY * YTicks) - BottomY)
        xMax = xMin + 1.125 * (_scaleX * XTicks)
        xMin = xMin - 0.125 * (_scaleX * XTicks)

        ' When current input data is not available then plot is disactivated.
        If ChCurrentCalc(ChNo) = False Or XTicks = 0 Or NPointsCh(ChNo) < 2 Then

            NothingToPlot("Channel")
            Exit Sub
        End If

        ' Plot the horizontal gridlines.
        Dim path4 As New Path()
        sData = ""
        path4.Stroke = Brushes.LightGray
        path4.StrokeThickness = 1
        path4.IsHitTestVisible = False
        ' nn is the number of light lines per major interval. Step 1 gives 2 (each half and
        ' whole), step 5 gives 10 reduced to 5, and step 25 gives 50, halved to 25, then capped at
        ' 5. Step 0.5 gives 1, a line on each tick, while step 0.25 gives CInt(0.5)=0 by banker's
        ' rounding, so no light lines are drawn.
        Dim nn As Single = CInt(_scaleY * 2)
        If nn > 10 Then nn /= 2
        If nn >= 10 Then nn = 5
        SpanStartX = XCanvasCh(Xi)
        SpanEndX = XCanvasCh(Xi + XTicks * _scaleX)
        For SharedIndex = 0 To YTicks - 1
            Dim newYtick As Single = SharedIndex
            For SecondaryIndex = 1 To nn
                newYtick += 1 / nn
                SpanStartY = YCanvasCh(BottomY + newYtick * _scaleY)
                SpanEndY = SpanStartY
                ' Invariant culture keeps '.' as the decimal mark; a comma-decimal locale would
                ' clash with the ',' coordinate separator and break Geometry.Parse. All segments
                ' go into one string so the lines form a single Path.
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next SecondaryIndex
        Next SharedIndex
        path4.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path4)

        ' Plot the vertical gridlines.
        Dim path1 As New Path
        sData = ""
        path1.Stroke = Brushes.DarkSlateGray
        path1.StrokeThickness = 1
        path1.IsHitTestVisible = False
        For SharedIndex = 0 To XTicks
            SpanStartX = XCanvasCh(Xi + SharedIndex * _scaleX)
            ' Each vertical line starts 1% of the canvas height past the bottom gridline and ends
            ' at TopY. Its discharge label is centred on it using the measured width, and steps
            ' below 1 show two decimals.
            SpanStartY = YCanvasCh(BottomY) + 0.01 * CanvasCh.Height
            SpanEndX = SpanStartX
            SpanEndY = YCanvasCh(TopY)
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' Add the x-axis labels next to each tick
            Dim XTickLabel As New Label
            XTickLabel.IsHitTestVisible = False
            If _scaleX >= 1 Then
                XTickLabel.Content = Format(Xi + SharedIndex * _scaleX, "0")
            Else
                XTickLabel.Content = Format(Xi + SharedIndex * _scaleX, "0.00")
            End If
            XTickLabel.Foreground = Brushes.Black
            XTickLabel.FontFamily = New FontFamily("Arial")
            XTickLabel.FontSize = FontSz
            XTickLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim size4 As Size = XTickLabel.DesiredSize
            Canvas.SetLeft(XTickLabel, SpanStartX - 0.5 * size4.Width)
            Canvas.SetTop(XTickLabel, SpanStartY)
            CanvasCh.Children.Add(XTickLabel)
        Next SharedIndex
        path1.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path1)

        ' Add x-axis label
        Dim XLabel As New Label
        XLabel.IsHitTestVisible = False
        XLabel.Content = "Q (" & UnitQ & ")"
        XLabel.Foreground = Brushes.Black
        XLabel.FontFamily = New FontFamily("Arial")
        XLabel.FontSize = FontSz
        XLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim sizeX As Size = XLabel.DesiredSize
        ' The axis title sits under the right end of the discharge axis, 1.1 label heights below
        ' the bottom gridline.
        SpanStartX = XCanvasCh(Xi + XTicks * _scaleX)
        SpanStartY = YCanvasCh(BottomY)
        Canvas.SetLeft(XLabel, SpanStartX - 0.5 * sizeX.Width)
        Canvas.SetTop(XLabel, SpanStartY + 1.1 * sizeX.Height)
        CanvasCh.Children.Add(XLabel)

        ' Plot the y-axis labels
        Dim path3 As New Path
        sData = ""
        path3.Stroke = Brushes.DarkSlateGray
        path3.StrokeThickness = 1
        path3.IsHitTestVisible = False
        Dim Ytick As Integer
        For Ytick = 0 To YTicks
            ' Major gridlines overhang both sides by 1% of the canvas width, and their ends anchor
            ' the depth labels on the left and the elevation labels on the right.
            SpanStartX = XCanvasCh(Xi) - 0.01 * CanvasCh.Width
            SpanEndX = XCanvasCh(Xi + XTicks * _scaleX) + 0.01 * CanvasCh.Width
            SpanStartY = YCanvasCh(BottomY + Ytick * _scaleY)
            SpanEndY = SpanStartY
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            ' Add the Y-axis labels next to each tick
            Dim YTickLabel As New Label
            ' Fix(v*100)/100 truncates to two decimals before formatting. Types 6 to 9 show the
            ' depth scaled by InchesPerFt, and any other ChType leaves the label empty.
            Select Case ChType(ChNo)
                Case 1 To 5
                    YTickLabel.Content = Format(Fix((BottomY + Ytick * _scaleY) * 100) / 100, UnitFormat)
                Case 6 To 9
                    YTickLabel.Content = Format(Fix((BottomY + Ytick * _scaleY) * 100) / 100 * InchesPerFt, InchmmFormat)
            End Select
            YTickLabel.Foreground = Brushes.Black
            YTickLabel.FontFamily = New FontFamily("Arial")
            YTickLabel.FontSize = FontSz
            YTickLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim size3 As Size = YTickLabel.DesiredSize
            Canvas.SetLeft(YTickLabel, SpanStartX - 1.2 * size3.Width)
            Canvas.SetTop(YTickLabel, SpanStartY - 0.5 * size3.Height)
            CanvasCh.Children.Add(YTickLabel)

            ' Add invert elev next to each tick
            Dim YEleTickLabel As New Label
            YEleTickLabel.IsHitTestVisible = False
            ' Adds the channel's ChInvEl to the same truncated depth, so the right-hand axis reads
            ' water-surface elevation at each depth tick.
            YEleTickLabel.Content = Format(Fix((BottomY + Ytick * _scaleY) * 100) / 100 + ChInvEl(ChNo), UnitFormat)
            YEleTickLabel.Foreground = Brushes.Black
            YEleTickLabel.FontFamily = New FontFamily("Arial")
            YEleTickLabel.FontSize = FontSz
            YEleTickLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim sizeEle As Size = YEleTickLabel.DesiredSize
            Canvas.SetLeft(YEleTickLabel, SpanEndX + 0.01 * CanvasCh.Width)
            Canvas.SetTop(YEleTickLabel, SpanStartY - 0.5 * sizeEle.Height)
            CanvasCh.Children.Add(YEleTickLabel)
        Next Ytick
        path3.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path3)

        ' Add y-axis label
        Dim YLabel As New Label
        YLabel.IsHitTestVisible = False
        ' The same ChType split as the tick labels picks the unit; the elevation title below
        ' always uses UnitFeet.
        Select Case ChType(ChNo)
            Case 1 To 5
                YLabel.Content = "Depth (" & UnitFeet & ")"
            Case 6 To 9
                YLabel.Content = "Depth (" & UnitIn & ")"
        End Select
        YLabel.Foreground = Brushes.Black
        YLabel.FontFamily = New FontFamily("Arial")
        YLabel.FontSize = FontSz
        YLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim size2 As Size = YLabel.DesiredSize
        SpanStartX = XCanvasCh(Xi) - 0.01 * CanvasCh.Width
        SpanStartY = YCanvasCh(TopY)
        Canvas.SetLeft(YLabel, SpanStartX - 1.1 * size2.Width)
        Canvas.SetTop(YLabel, SpanStartY - 1.5 * size2.Height)
        CanvasCh.Children.Add(YLabel)

        ' Add elevation axis label
        Dim ElevLabel As New Label
        ElevLabel.IsHitTestVisible = False
        ElevLabel.Content = "WS Elev (" & UnitFeet & ")"
        ElevLabel.Foreground = Brushes.Black
        ElevLabel.FontFamily = New FontFamily("Arial")
        ElevLabel.FontSize = FontSz
        ElevLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim sizeElev As Size = ElevLabel.DesiredSize
        SpanStartX = XCanvasCh(Xi + XTicks * _scaleX) + 0.01 * CanvasCh.Width
        SpanStartY = YCanvasCh(TopY)
        Canvas.SetLeft(ElevLabel, SpanStartX - 0 * sizeElev.Width)
        Canvas.SetTop(ElevLabel, SpanStartY - 1.5 * sizeElev.Height)
        CanvasCh.Children.Add(ElevLabel)

        ' Add the chart title
        Dim ChTitle As New Label
        ChTitle.IsHitTestVisible = False
        ChTitle.Content = ChId(ChNo) & " - Rating Curve"
        ChTitle.Foreground = Brushes.Gray
        ChTitle.FontFamily = New FontFamily("Arial Bold")
        ChTitle.FontSize = 18
        ChTitle.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim sizeTitle As Size = ChTitle.DesiredSize
        ' Centred over the middle discharge of the grid and raised 1.25 of its own height above
        ' TopY.
        SpanStartX = XCanvasCh(CType(Xi + (XTicks * _scaleX) * 0.5, Single))
        SpanStartY = YCanvasCh(TopY)
        Canvas.SetLeft(ChTitle, SpanStartX - 0.5 * sizeTitle.Width)
        Canvas.SetTop(ChTitle, SpanStartY - 1.25 * sizeTitle.Height)
        CanvasCh.Children.Add(ChTitle)

        ' If current values of ChInvEl, n, slope, C1, and station geometry exist
        ' plot the Direct Step rating curve.
        Dim path2 As Path
        If ChCurrentCalc(ChNo) Then
            path2 = New Path
            path2.Stroke = LineColor
            path2.StrokeThickness = 3
            path2.IsHitTestVisible = False

            ' Rows 1..NPointsCh are joined in table order by straight segments, with no sorting by
            ' discharge.
            SpanStartX = ChQ(ChNo, 1)
            SpanStartY = ChDepth(ChNo, 1)
            sData = " M " & Convert.ToString(XCanvasCh(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)

            For SharedIndex = 2 To NPointsCh(ChNo)
                SpanEndX = ChQ(ChNo, SharedIndex)
                SpanEndY = ChDepth(ChNo, SharedIndex)
                sData &= " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)
            Next SharedIndex
            path2.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(path2)
        End If

        ' If current values of ChInvEl, n, slope, C1, and station geometry exist
        ' plot the y-intercept line.
        If ChCurrentCalc(ChNo) Then
            Dim path7 As New Path
            path7.Stroke = LineColor
            path7.StrokeThickness = 1
            path7.StrokeDashArray = LineDashArray
            path7.IsHitTestVisible = False

            ' Index 0 holds the row copied by UpdateChPlotData. The dashed path runs from the left
            ' grid edge at that depth to the point, then down to BottomY, tying the point to both
            ' axes.
            SpanStartX = Xi
            SpanStartY = ChDepth(ChNo, 0)
            sData = " M " & Convert.ToString(XCanvasCh(SpanStartX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanStartY), CultureInfo.InvariantCulture)

            SpanEndX = ChQ(ChNo, 0)
            SpanEndY = ChDepth(ChNo, 0)
            sData &= " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)

            SpanEndX = ChQ(ChNo, 0)
            SpanEndY = BottomY
            sData &= " L " & Convert.ToString(XCanvasCh(SpanEndX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(SpanEndY), CultureInfo.InvariantCulture)

            path7.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(path7)

            SpanEndX = XCanvasCh(ChQ(ChNo, 0))
            SpanEndY = YCanvasCh(ChDepth(ChNo, 0))
            ' Offsetting by half its size centres the circle on the selected point.
            Canvas.SetLeft(ChRedCircle, SpanEndX - 0.5 * ChRedCircle.Width)
            Canvas.SetTop(ChRedCircle, SpanEndY - 0.5 * ChRedCircle.Height)
            CanvasCh.Children.Add(ChRedCircle)
        End If
    End Sub

    ''' <summary>
    ''' Returns 0.5 on every call; the useful result is the side effect on _scaleX. Select Case
    ''' tries bands top to bottom with inclusive To bounds, so a boundary value takes the earlier,
    ''' finer step: a range of exactly 15 gives 1, not 2. A range of 120 gives 10 here and 20 in the
    ''' metric table.
    ''' </summary>
    Function GetScx() As Single
        GetScx = 0.5
        If GoMetric = False Then
            Select Case (xMax - xMin)
                Case Is <= 0.5
                    _scaleX = 0.1
                Case 0.5 To 1
                    _scaleX = 0.25
                Case 1 To 4.5
                    _scaleX = 0.5
                Case 4.5 To 15
                    _scaleX = 1
                Case 15 To 30
                    _scaleX = 2
                Case 30 To 75
                    _scaleX = 5
                Case 75 To 150
                    _scaleX = 10
                Case 150 To 200
                    _scaleX = 20
                Case 200 To 400
                    _scaleX = 25
                Case 400 To 600
                    _scaleX = 50
                Case 600 To 1000
                    _scaleX = 100
                Case 1000 To 5000
                    _scaleX = 500
                Case 5000 To 20000
                    _scaleX = 1000
                Case 20000 To 20000
                    _scaleX = 2000
                Case 20000 To 50000
                    _scaleX = 2500
                Case 50000 To 75000
                    _scaleX = 5000
                Case 75000 To 200000
                    _scaleX = 10000
                Case 200000 To 300000
                    _scaleX = 20000
                Case 300000 To 400000
                    _scaleX = 25000
                Case Is > 400000
                    _scaleX = 50000
                Case Else
                    _scaleX = 0.5
            End Select
        ElseIf GoMetric = True Then
            Select Case (xMax - xMin)
                Case Is <= 0.25
                    _scaleX = 0.05
                Case 0.25 To 1.5
                    _scaleX = 0.1
                Case 1.5 To 4.5
                    _scaleX = 0.25
                Case 4.5 To 10
                    _scaleX = 0.5
                Case 10 To 15
                    _scaleX = 1
                Case 15 To 25
                    _scaleX = 2
                Case 25 To 50
                    _scaleX = 5
                Case 50 To 100
                    _scaleX = 10
                Case 100 To 200
                    _scaleX = 20
                Case 200 To 500
                    _scaleX = 25
                Case 500 To 1000
                    _scaleX = 50
                Case 1000 To 2000
                    _scaleX = 100
                Case 2000 To 5000
                    _scaleX = 250
                Case 5000 To 10000
                    _scaleX = 500
                Case Is > 10000
                    _scaleX = 1000
                Case Else
                    _scaleX = 0.5
            End Select
        End If
    End Function

    Private Sub ChUserDefQ_Click(sender As Object, e As RoutedEventArgs) Handles ChUserDefQ.Click
        ' The shared origin field is set before ShowDialog, so it is already in place while the
        ' dialog is open.
        UserDefQOrigin = "Channel"
        Dim ChUserDefQWindow = New ChUserDefQ
        ChUserDefQWindow.ShowDialog()
        ' ShowDialog blocks until the dialog closes. Then, whatever its result, the channel's
        ' results are marked stale and its point count reset to zero, so any call to PlotChRating
        ' exits through NothingToPlot until the channel is recalculated.
        ChCurrentCalc(ChNo) = False
        INeedSaved = True
        NPointsCh(ChNo) = 0
        UpdateChInputGrid()
        UpdateChOutputGrid()
        PlotDirectorCh()
    End Sub

    Private Sub ChlList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ChlList.SelectionChanged

        ' Ignores selection changes raised before the window has loaded, and a cleared selection
        ' (index -1).
        If Not Me.IsLoaded Then Return
        If ChlList.SelectedIndex < 0 Then Exit Sub
        ' Channel numbers in the arrays start at 1, one above the list index.
        ChNo = ChlList.SelectedIndex + 1
        UpdateChInputGrid()
        UpdateChOutputGrid()
        ' Row 1 is copied into slot 0 before plotting, so the marker starts on the first table row
        ' of the new channel.
        UpdateChPlotData(1)
        PlotDirectorCh()
    End Sub

    ''' <summary>
    ''' Copies the given row of each result array into index 0 for ChNo, the slot PlotChRating reads
    ''' for the dashed marker lines and ChRedCircle; the row should lie between 1 and
    ''' NPointsCh(ChNo) to hold computed data.
    ''' </summary>
    Sub UpdateChPlotData(row As Integer)
        'This sub updates the channel plot data from the Q_H table
        ChCNV(ChNo, 0) = ChCNV(ChNo, row)
        ChQ(ChNo, 0) = ChQ(ChNo, row)
        ChDepth(ChNo, 0) = ChDepth(ChNo, row)
        ChArea(ChNo, 0) = ChArea(ChNo, row)
        ChVel(ChNo, 0) = ChVel(ChNo, row)
        ChWp(ChNo, 0) = ChWp(ChNo, row)
        ChYc(ChNo, 0) = ChYc(ChNo, row)
        ChTopWid(ChNo, 0) = ChTopWid(ChNo, row)
        ChEGL(ChNo, 0) = ChEGL(ChNo, row)
        Shear(ChNo, 0) = Shear(ChNo, row)
    End Sub

End Class
