' Draws the cross-section chart for the channel picked by ChannelNumber onto CanvasCh, rebuilding
' it from scratch on each call. PlotChSec scans the station/elevation rows for extents and rounds
' them into tick intervals. It then pads those extents into window bounds before the first
' XCanvasCh/YCanvasCh conversion. Children are then added in drawing order: a light grid, x ticks
' and labels, y ticks with elevation on the left and depth above the invert on the right, unit
' labels and a title, water shading with an optional dashed EGL line, the section outline, and for
' ChType 3 a dot per station. Steps pass values through variables declared outside the method
' (sData, ChartX1..ChartY2, BottomY, TopY, the tick counts), which each step overwrites. The
' shading, outline and dots place every station one ScaleX to the right of its value.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Media.Brushes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    'PLOTTING DECLARATION ========================================================

    'END PLOTTING DECLARATION ====================================================

#Region "CHANNEL SECTION GRAPH"

    ''' <summary>
    ''' Reads StationElevation rows 1 to MaxUserPts (column 0 station, column 1 elevation); a row
    ''' with both values zero counts as an empty slot throughout.
    ''' </summary>
    Private Sub PlotChSec()
        Dim EGLFound As Boolean, HGLFound As Boolean
        Dim Yw As Single, Xw As Single, Yr As Single, YMn As Single
        Dim Xds As Single, Yds As Single
        Dim Opa As Single
        Dim XStaCk As Single, YStaCk As Single
        Dim LabInt As Single
        Dim YTckInt As Single
        Dim L As Label
        Dim FontSiz As Double   'Font size
        Dim TextSze As Size
        Dim Y As Integer
        Dim XMult As Single
        Dim Xwa As Single


        ' Clearing first makes every call a full redraw, so each shape below is created anew.
        CanvasCh.Children.Clear()

        ' A zero width or height borrows the CanvasCu size, so the 1% offsets and label positions
        ' below have a size to work from.
        If CanvasCh.Width = 0 Then CanvasCh.Width = CanvasCu.Width
        If CanvasCh.Height = 0 Then CanvasCh.Height = CanvasCu.Height

        XStaCk = 0 : YStaCk = 0
        Opa = 0.8

        FontSiz = 12


        ' Starting yMin and yMax at the invert keeps the invert inside the y range; xMin starts at
        ' a large value so the first accepted station replaces it.
        yMin = ChInvEl(ChannelNumber)        'Minimum invert
        yMax = yMin
        xMax = 0
        xMin = 10000000


        'Adjust maximum x-axis if necessary
        For ItemIndex = 1 To MaxUserPts
            ' Only rows with a positive elevation count toward the extents.
            If StationElevation(ItemIndex, 1, ChannelNumber) > 0 Then
                If StationElevation(ItemIndex, 0, ChannelNumber) > xMax Then xMax = StationElevation(ItemIndex, 0, ChannelNumber)
                If StationElevation(ItemIndex, 0, ChannelNumber) < xMin Then xMin = StationElevation(ItemIndex, 0, ChannelNumber)
                If StationElevation(ItemIndex, 1, ChannelNumber) > yMax Then yMax = StationElevation(ItemIndex, 1, ChannelNumber)
            End If
        Next
        ' YMn keeps the raw highest ground before yMax is rounded; the tick loop further down
        ' sizes the chart top against it.
        YMn = yMax 'Specially for WS in Agg Channels

        ' With no positive station or a non-positive invert there is nothing to scale, so the
        ' empty message is shown and the canvas stays cleared.
        If xMax <= 0 Or yMin <= 0 Then
            NothingToPlot("Channel")
            Exit Sub
        End If

        'Set maximum y-axis
        If Fix(yMax + 1) - yMax >= 1 Then
            yMax = Fix(yMax)
        Else
            yMax = Fix(yMax + (1 * SIFeetFactor))
        End If


        'Set minimum y-axis
        yMin = Fix(yMin)

        'Set x-axis ticks
        GetScx()

        ' Truncates the far station to a ScaleX multiple plus two intervals of room; e.g. xMax 23,
        ' ScaleX 5 gives (4 + 2) * 5 = 30, and with xMin 2, XTicks = Int(28 / 5) + 1 = 6.
        xMax = (Fix(xMax / ScaleX) + 2) * ScaleX
        XTicks = Int((xMax - xMin) / ScaleX) + 1

        If XTicks * ScaleX >= xMax Then xMax += ScaleX

        'Set y-axis ticks
        YTicks = 6

        'Set minimum y-axis - must be round number
        If GoMetric Then
            ' Both unit systems take one whole unit below the truncated invert, e.g. invert 100
            ' gives BottomY 99.
            BottomY = Fix(yMin) - 1
        Else
            BottomY = Fix(yMin) - 1
        End If

        'Set maximum y-axis - must be round number
        TopY = yMax + (yMax - yMin) * 0.25
        ' TopY adds a quarter of the elevation range as headroom; span over six trial ticks,
        ' truncated, gives the trial interval, e.g. BottomY 99, TopY 110: Fix(11 / 6) = 1.
        ScaleY = Fix((TopY - BottomY) / YTicks)
        YTckInt = ScaleY

        'Adjust size of y-axis tick interval for reasonable appearance
        YTckInt = Fix(ScaleY / 25) * 25
        ' Snaps the trial interval down to the largest nonzero multiple of 25, 20, 10, 5, 2 or 1;
        ' e.g. ScaleY 13 gives 10, and ScaleY 1 falls through to 1.
        If YTckInt = 0 Then
            YTckInt = Fix(ScaleY / 20) * 20
            If YTckInt = 0 Then
                YTckInt = Fix(ScaleY / 10) * 10
                If YTckInt = 0 Then
                    YTckInt = Fix(ScaleY / 5) * 5
                    If YTckInt = 0 Then
                        YTckInt = Fix(ScaleY / 2) * 2
                        If YTckInt = 0 Then
                            YTckInt = Fix(ScaleY)
                            If YTckInt = 0 Then
                                ' Reached only when the whole-number tries all give zero: the
                                ' untruncated span/6 is reused, and the interval becomes 0.5 when
                                ' half a unit fits, else 0.25; e.g. span 2.4 gives 0.4, so 0.25.
                                ScaleY = (TopY - BottomY) / YTicks
                                YTckInt = Fix(ScaleY / 0.5) * 0.5
                                If YTckInt = 0 Then
                                    YTckInt = 0.25
                                Else
                                    YTckInt = 0.5
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Tick count from the chosen interval, then moved by one: up if the ticks fall short of
        ' TopY, down otherwise; e.g. 11 / 1 = 11, and 99 + 11 is not below 110, so YTicks becomes
        ' 10.
        YTicks = (TopY - BottomY) / YTckInt

        If BottomY + YTckInt * YTicks < TopY Then
            YTicks = YTicks + 1
        ElseIf BottomY + YTckInt * YTicks >= TopY Then
            YTicks = YTicks - 1
        End If

        ScaleY = YTckInt

        ' A bottom two or more intervals under the rounded invert is raised one step; a bottom at
        ' or above it is lowered one step. For an interval under one the step 1 / ScaleY * ScaleY
        ' comes to one unit.
        If BottomY + 2 * ScaleY <= yMin Then
            If ScaleY < 1 Then
                BottomY += 1 / ScaleY * ScaleY
            Else
                BottomY += ScaleY
            End If
            YTicks -= 1
        ElseIf BottomY >= yMin Then
            If ScaleY < 1 Then
                BottomY -= 1 / ScaleY * ScaleY
            Else
                BottomY -= ScaleY
            End If
            YTicks += 1
        End If

        'Adjust top of chart to ensure proper spacing
        YTicks = 1
        ' YTicks restarts at 1 and grows until the top line clears the raw highest ground, up to
        ' 20; e.g. BottomY 99, ScaleY 1, YMn 108 stops at YTicks 10, TopY 109.
        Do
            TopY = BottomY + ScaleY * YTicks
            If TopY > YMn Then Exit Do
            YTicks += 1
        Loop While YTicks <= 20

        ' The four extents now become padded window bounds: yMax 15% of the tick span above
        ' BottomY + span, yMin = BottomY - 0.22 * ScaleY * YTicks, x padded by one eighth of the x
        ' span per side. E.g. yMax 110.5 and yMin 96.8 for the example above, xMin -1.75 and xMax
        ' 35.75 for xMin 2, ScaleX 5, XTicks 6. They are set before the first XCanvasCh/YCanvasCh
        ' call.
        BeginX = xMin
        yMax = BottomY + 1.15 * (ScaleY * YTicks)
        yMin = BottomY - (0.11 * (BottomY + 2 * (ScaleY * YTicks) - BottomY))
        xMax = xMin + 1.125 * (ScaleX * XTicks)
        xMin -= 0.125 * (ScaleX * XTicks)

        '======== GRID
        Dim pGf As New Path            'Grid lines
        ' sData collects path markup and is reset before each Path is built.
        sData = ""
        pGf.Stroke = LightGray
        pGf.StrokeThickness = 1
        pGf.IsHitTestVisible = False

        'Determine if program needs to change spacing of x-axis
        XMult = CInt(ScaleY * 2)
        If XMult < 1 Then XMult = 1
        If XMult > 10 Then XMult /= 2
        If XMult >= 10 Then XMult = 5

        ' Every grid line spans the full x tick range, so both ends are computed once.
        ChartX1 = XCanvasCh(BeginX)
        ChartX2 = XCanvasCh(BeginX + XTicks * ScaleX)
        For ItemIndex = 0 To YTicks - 1
            ' Xwa steps from ItemIndex by 1 / XMult, so with XMult 2 the first interval gets lines
            ' half and one full interval above BottomY; each interval's last line lands on the
            ' next tick.
            Xwa = ItemIndex
            For QIndex = 1 To XMult
                Xwa += 1 / XMult
                ChartY1 = YCanvasCh(BottomY + Xwa * ScaleY)
                ChartY2 = ChartY1
                ' InvariantCulture keeps '.' as the decimal mark, so Geometry.Parse reads the
                ' coordinates the same under locales that write a decimal comma.
                sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Next
        Next

        ' The grid is added first so everything added later draws over it.
        pGf.Data = Geometry.Parse(sData)       'Grid lines
        CanvasCh.Children.Add(pGf)

        '======== AXES
        Dim pAx As New Path   'Axes
        ' UsgPreStr stays 0 here, so it leaves the labels unshifted.
        Dim UsgPreStr As Integer = 0
        sData = ""
        pAx.Stroke = DarkSlateGray
        pAx.StrokeThickness = 1
        pAx.IsHitTestVisible = False


        'Print x-axis labels and horizonatal grid and and y-axis labels
        For ItemIndex = 0 To XTicks
            ' Each vertical line starts 1% of the canvas height past the BottomY line, forming the
            ' tick the label hangs from.
            ChartX1 = XCanvasCh(BeginX + ItemIndex * ScaleX)
            ChartY1 = YCanvasCh(BottomY) + 0.01 * CanvasCh.Height
            ChartX2 = ChartX1
            ChartY2 = YCanvasCh(TopY)
            sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            L = New Label 'Tick values
            L.IsHitTestVisible = False
            ' Stations are drawn one ScaleX to the right; for ChType 3 the label subtracts that
            ' shift so it reads the real station, e.g. BeginX 2, ScaleX 5: the tick at plot x 7 is
            ' labelled 2. Other types label the plot coordinate.
            If ChType(ChannelNumber) = 3 Then
                LabInt = BeginX + ItemIndex * ScaleX - UsgPreStr - ScaleX
            Else
                LabInt = BeginX + ItemIndex * ScaleX - UsgPreStr
            End If
            ' Whole numbers when ScaleX is at least one, one decimal below that.
            If ScaleX >= 1 Then
                L.Content = Format(LabInt, "0")
            Else
                L.Content = Format(LabInt, "0.0")
            End If
            L.Foreground = Black
            L.FontFamily = New System.Windows.Media.FontFamily("Arial")
            L.FontSize = FontSiz
            ' Measuring with unbounded size gives DesiredSize before layout, so the label can be
            ' centered on its tick.
            L.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSze = L.DesiredSize
            Canvas.SetLeft(L, ChartX1 - 0.5 * TextSze.Width)
            Canvas.SetTop(L, ChartY1)

            CanvasCh.Children.Add(L)
        Next
        pAx.Data = Geometry.Parse(sData)       'Axes
        CanvasCh.Children.Add(pAx)


        L = New Label 'X Unit Label
        L.IsHitTestVisible = False
        If ChType(ChannelNumber) = 3 Then
            L.Content = "Sta (" & UnitFeet & ")"
        Else
            L.Content = "X (" & UnitFeet & ")"
        End If
        L.Foreground = Black
        L.FontFamily = New System.Windows.Media.FontFamily("Arial")
        L.FontSize = FontSiz
        L.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSze = L.DesiredSize
        ' Centered under the middle of the x span, 1.1 text heights below the bottom line to clear
        ' the tick labels.
        ChartX1 = XCanvasCh(BeginX + XTicks * ScaleX * 0.5)
        ChartY1 = YCanvasCh(BottomY)
        Canvas.SetLeft(L, ChartX1 - 0.5 * TextSze.Width)
        Canvas.SetTop(L, ChartY1 + 1.1 * TextSze.Height)

        CanvasCh.Children.Add(L)


        L = New Label 'Looking upstream
        L.IsHitTestVisible = False
        L.Content = "Looking upstream"
        L.Foreground = Black
        L.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
        L.FontSize = 10
        L.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSze = L.DesiredSize
        ' Left-aligned with the first x tick on the same row as the unit label.
        ChartX1 = XCanvasCh(BeginX)
        ChartY1 = YCanvasCh(BottomY)
        Canvas.SetLeft(L, ChartX1)
        Canvas.SetTop(L, ChartY1 + 1.1 * TextSze.Height)

        CanvasCh.Children.Add(L)

        Dim pYaxl As New Path   'Y axis labels
        sData = ""
        pYaxl.Stroke = DarkSlateGray
        pYaxl.StrokeThickness = 1
        pYaxl.IsHitTestVisible = False


        For Y = 0 To YTicks
            ' Horizontal ticks overshoot both x ends by 1% of the canvas width; the labels hang
            ' off these ends.
            ChartX1 = XCanvasCh(BeginX) - 0.01 * CanvasCh.Width
            ChartX2 = XCanvasCh(BeginX + XTicks * ScaleX) + 0.01 * CanvasCh.Width
            ChartY1 = YCanvasCh(BottomY + Y * ScaleY)
            ChartY2 = ChartY1
            sData &= " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            L = New Label 'Invert tick value
            ' Elevation is truncated, not rounded, to two decimals, then placed left of the tick
            ' and centered on it vertically.
            L.Content = Format(Fix((BottomY + Y * ScaleY) * 100) / 100, UnitFormat)
            L.Foreground = Black
            L.FontFamily = New System.Windows.Media.FontFamily("Arial")
            L.FontSize = FontSiz
            L.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSze = L.DesiredSize
            Canvas.SetLeft(L, ChartX1 - 1.2 * TextSze.Width)
            Canvas.SetTop(L, ChartY1 - 0.5 * TextSze.Height)

            CanvasCh.Children.Add(L)


            L = New Label 'Flow depth tick value
            L.IsHitTestVisible = False
            ' The right scale is depth above the invert: the same truncated elevation minus
            ' ChInvEl, so ticks under the invert go negative, e.g. BottomY 99 with invert 100
            ' shows -1.
            L.Content = Format(Fix((BottomY + Y * ScaleY) * 100) / 100 - ChInvEl(ChannelNumber), UnitFormat)
            L.Foreground = Black
            L.FontFamily = New System.Windows.Media.FontFamily("Arial")
            L.FontSize = FontSiz
            L.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSze = L.DesiredSize
            Canvas.SetLeft(L, ChartX2 + 0.01 * CanvasCh.Width)
            Canvas.SetTop(L, ChartY1 - 0.5 * TextSze.Height)

            CanvasCh.Children.Add(L)
        Next
        pYaxl.Data = Geometry.Parse(sData)       'Y axis labels
        CanvasCh.Children.Add(pYaxl)


        L = New Label 'Y Axis Unit Label
        L.IsHitTestVisible = False
        L.Content = "Elev (" & UnitFeet & ")"
        L.Foreground = Black
        L.FontFamily = New System.Windows.Media.FontFamily("Arial")
        L.FontSize = FontSiz
        L.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSze = L.DesiredSize
        ChartX1 = XCanvasCh(BeginX) - 0.01 * CanvasCh.Width
        ' Both unit labels sit 1.5 text heights above the TopY line, at the left and right ends of
        ' the x span.
        ChartY1 = YCanvasCh(TopY)
        Canvas.SetLeft(L, ChartX1 - 1.1 * TextSze.Width)
        Canvas.SetTop(L, ChartY1 - 1.5 * TextSze.Height)

        CanvasCh.Children.Add(L)

        L = New Label 'Y Axis Depth Unit Label
        L.IsHitTestVisible = False
        L.Content = "Depth (" & UnitFeet & ")"
        L.Foreground = Black
        L.FontFamily = New System.Windows.Media.FontFamily("Arial")
        L.FontSize = FontSiz
        L.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSze = L.DesiredSize
        ChartX1 = XCanvasCh(BeginX + XTicks * ScaleX)
        ChartY1 = YCanvasCh(TopY)
        Canvas.SetLeft(L, ChartX1 - 0 * TextSze.Width)
        Canvas.SetTop(L, ChartY1 - 1.5 * TextSze.Height)

        CanvasCh.Children.Add(L)


        'Add channel ID
        L = New Label
        L.IsHitTestVisible = False
        L.Content = ChannelId(ChannelNumber) & " - Section"
        L.Foreground = Gray
        L.FontFamily = New FontFamily("Arial Bold")
        L.FontSize = 18
        L.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSze = L.DesiredSize
        ' The title is centered over the chart, 1.25 of its own heights above TopY.
        ChartX1 = XCanvasCh(BeginX + XTicks * ScaleX * 0.5)
        ChartY1 = YCanvasCh(TopY)
        Canvas.SetLeft(L, ChartX1 - 0.5 * TextSze.Width)
        Canvas.SetTop(L, ChartY1 - 1.25 * TextSze.Height)

        CanvasCh.Children.Add(L)


        'Plot shaded area
        If Not ErrorHGL And ChCurrentCalc(ChannelNumber) Then
            Try
                Dim pHg As New Path            'Shade
                pHg.Stroke = HGLBrush
                pHg.StrokeThickness = 1
                pHg.Fill = HGLBrush
                pHg.Opacity = Opa
                pHg.IsHitTestVisible = False
                sData = ""
                Xw = 0 : Yw = 0

                ' Yr is the water surface: the first depth entry added to the invert.
                Yr = (ChDepth(ChannelNumber, 0) + ChInvEl(ChannelNumber))

                ' The walk finds where the profile drops below and rises above Yr; HGLFound marks
                ' a left edge that opens a polygon, EGLFound a right edge that closes it, so each
                ' separate submerged part gets its own polygon.
                For ItemIndex = 1 To MaxUserPts
                    If StationElevation(ItemIndex, 0, ChannelNumber) > 0 Or StationElevation(ItemIndex, 1, ChannelNumber) > 0 Then
                        ' Descending crossing, current point below Yr and previous at or above it;
                        ' interpolates back from the current point. E.g. previous (10, 105),
                        ' current (20, 100), Yr 103 gives PartWid 10 * 3 / 5 = 6, so Xw 14.
                        If Yr > StationElevation(ItemIndex, 1, ChannelNumber) And ItemIndex > 1 Then
                            If Yr <= StationElevation(ItemIndex - 1, 1, ChannelNumber) Then
                                Dim PartWid As Single 'Partial sta width (frac) based on relative water elav at point of shapge change
                                PartWid = StationElevation(ItemIndex, 0, ChannelNumber) - StationElevation(ItemIndex - 1, 0, ChannelNumber)
                                PartWid *= (Yr - StationElevation(ItemIndex, 1, ChannelNumber))
                                PartWid /= Math.Abs(StationElevation(ItemIndex, 1, ChannelNumber) - StationElevation(ItemIndex - 1, 1, ChannelNumber))
                                Yw = Yr
                                Xw = StationElevation(ItemIndex, 0, ChannelNumber) - PartWid
                                HGLFound = True
                            Else
                                ' Both points below Yr: the current point just extends the open
                                ' outline.
                                Yw = StationElevation(ItemIndex, 1, ChannelNumber)
                                Xw = StationElevation(ItemIndex, 0, ChannelNumber)
                                If Yw = Yr Then HGLFound = True
                            End If
                        ElseIf Yr <= StationElevation(ItemIndex, 1, ChannelNumber) And ItemIndex > 1 And Yr > StationElevation(ItemIndex - 1, 1, ChannelNumber) Then
                            If Yr < StationElevation(ItemIndex, 1, ChannelNumber) Then
                                Dim PartWid As Single 'Partial sta width (frac) based on relative water elav at point of shapge change
                                PartWid = StationElevation(ItemIndex, 0, ChannelNumber) - StationElevation(ItemIndex - 1, 0, ChannelNumber)
                                PartWid *= Yr - StationElevation(ItemIndex - 1, 1, ChannelNumber)
                                PartWid /= StationElevation(ItemIndex, 1, ChannelNumber) - StationElevation(ItemIndex - 1, 1, ChannelNumber)
                                Yw = Yr
                                Xw = StationElevation(ItemIndex - 1, 0, ChannelNumber) + PartWid
                                EGLFound = True
                            Else
                                Yw = StationElevation(ItemIndex, 1, ChannelNumber)
                                Xw = StationElevation(ItemIndex, 0, ChannelNumber)
                                EGLFound = True
                            End If
                        ElseIf Yr > StationElevation(ItemIndex, 1, ChannelNumber) And ItemIndex = 1 Then
                            ' A first point already below Yr opens the polygon at that point,
                            ' having no earlier point to interpolate from.
                            Yw = StationElevation(ItemIndex, 1, ChannelNumber)
                            Xw = StationElevation(ItemIndex, 0, ChannelNumber)
                            HGLFound = True
                        ElseIf Yr = StationElevation(ItemIndex, 1, ChannelNumber) Then
                            ' A point exactly at Yr not caught above (first point, or previous not
                            ' below) opens a polygon there.
                            Yw = StationElevation(ItemIndex, 1, ChannelNumber)
                            Xw = StationElevation(ItemIndex, 0, ChannelNumber)
                            HGLFound = True
                        End If

                        ' Xw and Yw are zero before the first edge and after each close, so points
                        ' above water between pools add nothing.
                        If Xw > 0 Or Yw > 0 Then 'Don't do anything if both x & y = 0

                            If HGLFound Then
                                ' Opens with M at the edge, shifted by ScaleX like the outline;
                                ' Xds keeps the left edge for the close and EGL line, and Xw/Yw
                                ' switch to the current station so the next L runs from the edge
                                ' to it. ChartX1/ChartY1 hold the start in data units until the
                                ' close.
                                ChartX1 = Xw + ScaleX
                                ChartY1 = Yw
                                sData = " M " & Convert.ToString(XCanvasCh(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY1), CultureInfo.InvariantCulture)
                                Xds = Xw
                                Yw = StationElevation(ItemIndex, 1, ChannelNumber)
                                Xw = StationElevation(ItemIndex, 0, ChannelNumber)
                                HGLFound = False
                            End If

                            ChartX2 = Xw + ScaleX
                            ChartY2 = Yw
                            sData &= " L " & Convert.ToString(XCanvasCh(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY2), CultureInfo.InvariantCulture)

                            If EGLFound Then
                                ' At the right edge the outline runs back along Yw (the surface)
                                ' to the left edge and on to the start, then becomes a new filled
                                ' Path; Yds holds the right-edge station.
                                Yds = Xw
                                ChartX2 = Xds + ScaleX
                                ChartY2 = Yw
                                sData &= " L " & Convert.ToString(XCanvasCh(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY2), CultureInfo.InvariantCulture)
                                EGLFound = False
                                sData &= " L " & Convert.ToString(XCanvasCh(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY1), CultureInfo.InvariantCulture)
                                pHg = New Path            'Shade
                                pHg.Stroke = HGLBrush
                                pHg.StrokeThickness = 1
                                pHg.Fill = HGLBrush
                                pHg.Opacity = Opa
                                pHg.IsHitTestVisible = False
                                pHg.Data = Geometry.Parse(sData)
                                CanvasCh.Children.Add(pHg)
                                ' The dashed line sits at invert plus
                                ' ChannelEglTable(ChannelNumber, 0), spanning the same left and
                                ' right edges with the ScaleX shift.
                                If CheckEGLCh.IsChecked Then
                                    pHg = New Path 'EGL
                                    pHg.Stroke = LineColor
                                    pHg.StrokeThickness = 1
                                    pHg.StrokeDashArray = LineDashArray

                                    ChartX1 = Xds + ScaleX
                                    ChartY1 = ChInvEl(ChannelNumber) + ChannelEglTable(ChannelNumber, 0)
                                    sData = " M " & Convert.ToString(XCanvasCh(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY1), CultureInfo.InvariantCulture)

                                    ChartX2 = Yds + ScaleX
                                    ChartY2 = ChartY1
                                    sData &= " L " & Convert.ToString(XCanvasCh(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY2), CultureInfo.InvariantCulture)
                                    pHg.Data = Geometry.Parse(sData)
                                    CanvasCh.Children.Add(pHg)
                                End If
                                ' Cleared so points above water after this pool add nothing until
                                ' the next edge opens.
                                Xw = 0 : Yw = 0
                            End If
                        End If
                    End If
                Next

                sData = "" : Xds = 0 : Yds = 0 : Xw = 0 : Yw = 0
            Catch
                ' A failure while shading marks the channel as not calculated, zeroes its result
                ' tables for indexes 0 through MaxPts and refreshes the grid via
                ' UpdateChOutputGrid; the outline below is still drawn.
                Msg = "An error occurred during water surface rendering." & vbCr & "Please check channel data for integrity."
                MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK)
                ChCurrentCalc(ChannelNumber) = False
                For ZCoord = 0 To MaxPts
                    ChannelCompositeNTable(ChannelNumber, ZCoord) = 0
                    ChannelFlowTable(ChannelNumber, ZCoord) = 0
                    ChDepth(ChannelNumber, ZCoord) = 0
                    ChArea(ChannelNumber, ZCoord) = 0
                    ChannelVelocityTable(ChannelNumber, ZCoord) = 0
                    ChannelWettedPerimeterTable(ChannelNumber, ZCoord) = 0
                    ChannelCriticalDepthTable(ChannelNumber, ZCoord) = 0
                    ChTopWid(ChannelNumber, ZCoord) = 0
                    ChannelEglTable(ChannelNumber, ZCoord) = 0
                Next
                UpdateChOutputGrid()
            End Try
        End If

        ' Added after the shading so the thick section line renders on top of it.
        Dim pSC As New Path         'Section
        pSC = New Path
        pSC.Stroke = LineColor
        pSC.StrokeThickness = 3
        pSC.IsHitTestVisible = False

        ' The outline starts at the first station unshifted while every point is drawn at station
        ' + ScaleX, giving a flat lead-in one ScaleX long; e.g. first point (0, 105), ScaleX 5
        ' runs from x 0 to x 5.
        ChartX1 = StationElevation(1, 0, ChannelNumber)
        ChartY1 = StationElevation(1, 1, ChannelNumber)

        sData = " M " & Convert.ToString(XCanvasCh(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY1), CultureInfo.InvariantCulture)
        For ItemIndex = 1 To MaxUserPts

            ChartX2 = StationElevation(ItemIndex, 0, ChannelNumber) 'X2 is the left sta
            ChartY2 = StationElevation(ItemIndex, 1, ChannelNumber)
            ' Empty rows are skipped; Xw/Yw end as the last real point.
            If ChartX2 > 0 Or ChartY2 > 0 Then
                sData &= " L " & Convert.ToString(XCanvasCh(ChartX2 + 1 * ScaleX), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY2), CultureInfo.InvariantCulture)
                Xw = ChartX2 : Yw = ChartY2
            End If
        Next

        ' The last point sits at station + ScaleX, so this adds a flat stub one more ScaleX long,
        ' e.g. last station 40 ends at 50.
        ChartX2 = Xw + 2 * ScaleX
        ChartY2 = Yw
        sData &= " L " & Convert.ToString(XCanvasCh(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY2), CultureInfo.InvariantCulture)

        pSC.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(pSC)


        'Draw station points if channel is parabolic
        If ChType(ChannelNumber) = 3 Then
            For ItemIndex = 1 To MaxUserPts
                ChartX2 = StationElevation(ItemIndex, 0, ChannelNumber) + ScaleX
                ChartY2 = StationElevation(ItemIndex, 1, ChannelNumber)
                If StationElevation(ItemIndex, 0, ChannelNumber) > 0 Or ChartY2 > 0 Then
                    Dim Epnt As New System.Windows.Shapes.Ellipse
                    Epnt = New Ellipse
                    Epnt.Stroke = DarkRed
                    Epnt.StrokeThickness = 1
                    Epnt.Fill = DarkRed
                    Epnt.Height = 8
                    Epnt.Width = Epnt.Height

                    ChartX1 = XCanvasCh(ChartX2)
                    ChartY1 = YCanvasCh(ChartY2)
                    Canvas.SetLeft(Epnt, ChartX1 - 0.5 * Epnt.Width)
                    Canvas.SetTop(Epnt, ChartY1 - 0.5 * Epnt.Height)

                    CanvasCh.Children.Add(Epnt)
                End If
            Next
        End If

    End Sub

#End Region

End Class
