' Draws the channel rating curve, flow against depth, on CanvasCh. PlotChRating reads the selected
' channel's depth and flow tables and snaps the axis minimum and step sizes to round values. It
' then counts ticks and widens the class-level extents xMin, xMax, yMin and yMax by margins, and
' only after that adds gridlines, ticks, labels, titles and the curve. Each set of lines is one
' Path, built from M/L commands gathered in sData and parsed once. Entries 1 through NPointsCh
' form the curve, while entry 0 is drawn as a single marked point with dashed leader lines.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window


    'Variables used for HydCanvas drawing Home Routine
    Dim xMax As Double, xMin As Double, yMax As Double, yMin As Double
    ''' <summary>
    ''' BottomY is the value of the lowest gridline and TopY the value of the highest. TopY is only
    ''' final once the tick-counting loop in PlotChRating has run.
    ''' </summary>
    Dim BottomY As Integer, TopY As Single 'Elev values and extremes
    ''' <summary>
    ''' ScaleX is the flow step between x ticks. ScaleY becomes the snapped depth step between y
    ''' ticks.
    ''' </summary>
    Dim ScaleY As Single, ScaleX As Single
    ''' <summary>
    ''' Number of x intervals, so the x labels run from index 0 to XTicks inclusive.
    ''' </summary>
    Dim XTicks As Integer
    ' Plots the Channel Info Page (Rating Curve)
    '           the gridlines, axis labels and data labels
    Private Sub PlotChRating()

        Dim lbl1 As Label 'New Label (used for legend or title)
        Dim TextSize As Size 'Size of the lbl1

        ' Font size for axis numbers and axis captions. The title uses 18 instead.
        Dim TextHeight As Double = 12

        ' The anchors of the grid: X0 is the snapped minimum flow and Y0 the rounded top depth.
        Dim X0 As Single, Y0 As Single 'Initial point
        Dim Scale As Single

        ' Clearing first also detaches ChRedCircle from the previous plot. Without this, adding it
        ' again at the end would fail, because a WPF element can have only one parent.
        CanvasCh.Children.Clear()
        ' A canvas with no size of its own borrows CanvasCu's size, so the percentage offsets used
        ' below are not zero.
        If CanvasCh.Width = 0 Then CanvasCh.Width = CanvasCu.Width
        If CanvasCh.Height = 0 Then CanvasCh.Height = CanvasCu.Height

        'Get Extremes
        yMax = ChDepth(ChannelNumber, NPointsCh(ChannelNumber))
        yMin = ChDepth(ChannelNumber, 1)
        ' A whole-number top depth passes this test and is kept, e.g. 5.0 gives Fix(6) - 5 = 1. A
        ' fractional one such as 5.3 gives 0.7 and goes to the else branch.
        If Fix(yMax + 1) - yMax >= 1 Then
            yMax = Fix(yMax)
        Else
            yMax = Fix(yMax + 1 * SIFeetFactor)
        End If

        ' BottomY is an Integer, so assigning yMin rounds it to a whole number, e.g. 2.4 becomes
        ' 2.
        If GoMetric Then
            BottomY = yMin
        Else
            BottomY = yMin
        End If

        ' The flow range is whole numbers: the truncated first flow, up to one above the truncated
        ' last flow.
        xMax = Fix(ChannelFlowTable(ChannelNumber, NPointsCh(ChannelNumber))) + 1
        xMin = Fix(ChannelFlowTable(ChannelNumber, 1))
        ' Rounds the minimum flow down to the coarsest of 25, 20, 10, 5 or 2 that does not give
        ' zero. For example, 37 gives 25, 12 gives 10 and 3 gives 2, while 1 ends at 0.
        Dim xMin0 As Integer = Fix(xMin / 25) * 25
        If xMin0 = 0 Then
            xMin0 = Fix(xMin / 20) * 20
            If xMin0 = 0 Then
                xMin0 = Fix(xMin / 10) * 10
                If xMin0 = 0 Then
                    xMin0 = Fix(xMin / 5) * 5
                    If xMin0 = 0 Then xMin0 = Fix(xMin / 2) * 2
                End If
            End If
        End If

        xMin = xMin0

        X0 = CSng(xMin)
        Y0 = CSng(yMax)

        ' ScaleX is first read at the XTicks calculation below, so this call has to come before
        ' it.
        GetScx()
        YTicks = 6
        ' A first guess at the depth step, aiming for about six intervals, truncated to a whole
        ' number.
        ScaleY = Fix((Y0 - BottomY) / YTicks)
        Scale = ScaleY
        ' The step is snapped to the largest of 25, 20, 10, 5, 2 or 1 that stays non-zero. For
        ' example, a range of 130 gives Fix(21.67) = 21, which is under 25, so the step becomes
        ' 20.
        Scale = Fix(ScaleY / 25) * 25
        If Scale = 0 Then
            Scale = Fix(ScaleY / 20) * 20
            If Scale = 0 Then
                Scale = Fix(ScaleY / 10) * 10
                If Scale = 0 Then
                    Scale = Fix(ScaleY / 5) * 5
                    If Scale = 0 Then
                        Scale = Fix(ScaleY / 2) * 2
                        If Scale = 0 Then
                            Scale = Fix(ScaleY)
                            If Scale = 0 Then
                                ' The span is under six, so the unrounded step is used. Since it
                                ' is below 1 here, it can only snap to 0.5 or fall back to 0.25.
                                ' For example, a span of 4.2 gives 0.7 and a step of 0.5, while a
                                ' span of 1.2 gives 0.2 and a step of 0.25.
                                ScaleY = (Y0 - BottomY) / YTicks
                                Scale = CSng(Fix(ScaleY / 0.5) * 0.5)
                                If Scale = 0 Then
                                    Scale = 0.25
                                Else
                                    Scale = 0.5
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        YTicks = (Y0 - BottomY) / Scale
        If BottomY + Scale * YTicks < Y0 Then
            YTicks += 1
        ElseIf BottomY + Scale * YTicks > Y0 Then
            YTicks -= 1
        End If

        ScaleY = Scale

        ' Counts whole x steps from the snapped minimum, adds one when they fall short, then moves
        ' xMax onto that last tick. For example, xMin 20, xMax 131 and ScaleX 25 give 4 steps,
        ' then 5, so xMax becomes 145.
        XTicks = Int((xMax - xMin) / ScaleX)

        If xMin + XTicks * ScaleX < xMax Then XTicks += 1 'Add a tick

        xMax = xMin + XTicks * ScaleX

        ' Steps upward from BottomY until the first gridline lies above the last depth, for at
        ' most 20 passes. For example, BottomY 2, step 0.5 and top depth 4.3 end with YTicks 5 and
        ' TopY 4.5.
        YTicks = 1
        Do
            TopY = BottomY + ScaleY * YTicks
            If TopY > ChDepth(ChannelNumber, NPointsCh(ChannelNumber)) Then
                Exit Do
            End If
            YTicks += 1
        Loop While YTicks <= 20

        ' The depth extents reach past the grid, 15% of its span above and 22% below. For example,
        ' BottomY 2 and a span of 2.5 give yMax 4.875 and yMin 1.45.
        yMax = BottomY + 1.15 * (ScaleY * YTicks)
        yMin = BottomY - 0.11 * (BottomY + (2 * (ScaleY * YTicks)) - BottomY)

        ' xMax must be computed before xMin is shifted, because it is measured from the unshifted
        ' minimum. For example, xMin 20 and a span of 125 give xMax 160.625 and then xMin 4.375.
        xMax = xMin + 1.125 * (ScaleX * XTicks)
        xMin = xMin - 0.125 * (ScaleX * XTicks)

        ' This test comes after the extents are set, but the canvas is already cleared, so an
        ' unplottable channel shows only NothingToPlot's output.
        If ErrorHGL Or (Not ChCurrentCalc(ChannelNumber)) Or XTicks = 0 Or NPointsCh(ChannelNumber) < 2 Then
            NothingToPlot("Channel")
            Exit Sub
        End If

        'Draw Grid lines
        '-------------------------------------------
        Dim Path1 As New System.Windows.Shapes.Path
        Dim Ys As Single
        Dim NGridLines As Single

        sData = ""
        Path1.Stroke = Brushes.LightGray
        Path1.StrokeThickness = 1
        Path1.IsHitTestVisible = False

        ' Sets the number of sub-gridlines per tick. Step 0.5 gives 1, step 5 gives 10 capped to
        ' 5, and step 25 gives 50, halved to 25, then capped to 5. Step 0.25 gives CInt(0.5) = 0,
        ' which is raised to 1.
        NGridLines = CInt(ScaleY * 2)
        If NGridLines < 1 Then NGridLines = 1
        If NGridLines > 10 Then NGridLines /= 2
        If NGridLines >= 10 Then NGridLines = 5

        ChartX1 = XCanvasCh(X0)
        ChartX2 = XCanvasCh(X0 + XTicks * ScaleX)
        ' Each tick interval gets NGridLines evenly spaced lines, and the last one lands on the
        ' tick itself. With 5, the lines sit at 0.2, 0.4 and so on up to 1.0 of the step above
        ' each tick.
        For ItemIndex = 0 To YTicks - 1
            Ys = ItemIndex
            For QIndex = 1 To NGridLines
                Ys += (1 / NGridLines)
                ChartY1 = YCanvasCh(BottomY + Ys * ScaleY)
                ChartY2 = ChartY1
                ' Invariant formatting keeps a period as the decimal separator. Under a
                ' comma-decimal culture, Geometry.Parse would read a value like 1,5 as two
                ' coordinates.
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Next
        Next
        Path1.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(Path1)

        Dim Path2 As New System.Windows.Shapes.Path

        sData = ""
        Path2.Stroke = Brushes.DarkSlateGray
        Path2.StrokeThickness = 1
        Path2.IsHitTestVisible = False

        'Draw Axis Labels and Ticks for x
        '-------------------------------------------
        For ItemIndex = 0 To XTicks
            ChartX1 = XCanvasCh(X0 + ItemIndex * ScaleX)
            ' Each vertical tick starts 1% of the canvas height lower on screen than the bottom
            ' gridline and runs up to TopY.
            ChartY1 = CSng(YCanvasCh(BottomY) + 0.01 * CanvasCh.Height)
            ChartX2 = ChartX1
            ChartY2 = YCanvasCh(TopY)
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            lbl1 = New Label
            lbl1.IsHitTestVisible = False
            ' Whole-number steps get integer labels, while fractional steps keep two decimals.
            If ScaleX >= 1 Then
                lbl1.Content = Format(X0 + ItemIndex * ScaleX, "0")
            Else
                lbl1.Content = Format(X0 + ItemIndex * ScaleX, "0.00")
            End If
            lbl1.Foreground = Brushes.Black
            lbl1.FontFamily = New FontFamily("Arial")
            lbl1.FontSize = TextHeight
            lbl1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = lbl1.DesiredSize
            ' The label is centred under its tick, and its top edge sits where the tick ends.
            Canvas.SetLeft(lbl1, ChartX1 - 0.5 * TextSize.Width)
            Canvas.SetTop(lbl1, ChartY1)
            CanvasCh.Children.Add(lbl1)
        Next
        Path2.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(Path2)

        'bottom (Q axis) label
        lbl1 = New Label
        lbl1.IsHitTestVisible = False
        lbl1.Content = "Q (" & UnitQ & ")"
        lbl1.Foreground = Brushes.Black
        lbl1.FontFamily = New FontFamily("Arial")
        lbl1.FontSize = TextHeight
        lbl1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl1.DesiredSize
        ' The flow caption sits under the last x tick, 1.1 text heights below the bottom gridline.
        ChartX1 = XCanvasCh(X0 + XTicks * ScaleX)
        ChartY1 = YCanvasCh(BottomY)
        Canvas.SetLeft(lbl1, ChartX1 - 0.5 * TextSize.Width)
        Canvas.SetTop(lbl1, ChartY1 + 1.1 * TextSize.Height)
        CanvasCh.Children.Add(lbl1)

        Dim Path3 As New System.Windows.Shapes.Path

        sData = ""
        Path3.Stroke = Brushes.DarkSlateGray
        Path3.StrokeThickness = 1
        Path3.IsHitTestVisible = False

        Dim Y As Integer

        'Draw Axis Labels and Ticks for y
        '-------------------------------------------
        For Y = 0 To YTicks
            ' Each horizontal tick extends 1% of the canvas width past both the first and last x
            ' tick.
            ChartX1 = CSng(XCanvasCh(X0) - 0.01 * CanvasCh.Width)
            ChartX2 = CSng(XCanvasCh(X0 + XTicks * ScaleX) + 0.01 * CanvasCh.Width)

            ChartY1 = YCanvasCh(BottomY + Y * ScaleY)
            ChartY2 = ChartY1
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            lbl1 = New Label

            ' The value is truncated, not rounded, to two decimals before UnitFormat is applied.
            ' For example, 2.456 becomes 245 hundredths and shows as 2.45.
            lbl1.Content = Format((Fix((BottomY + Y * ScaleY) * 100)) / 100, UnitFormat)
            lbl1.Foreground = Brushes.Black
            lbl1.FontFamily = New FontFamily("Arial")
            lbl1.FontSize = TextHeight
            lbl1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = lbl1.DesiredSize
            ' The left label ends 0.2 of its width before the tick start and is vertically centred
            ' on the line. A matching label follows on the right side.
            Canvas.SetLeft(lbl1, ChartX1 - 1.2 * TextSize.Width)
            Canvas.SetTop(lbl1, ChartY1 - 0.5 * TextSize.Height)
            CanvasCh.Children.Add(lbl1)

            lbl1 = New Label
            lbl1.IsHitTestVisible = False
            lbl1.Content = Format((Fix((BottomY + Y * ScaleY) * 100)) / 100, UnitFormat)
            lbl1.Foreground = Brushes.Black
            lbl1.FontFamily = New FontFamily("Arial")
            lbl1.FontSize = TextHeight
            lbl1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            TextSize = lbl1.DesiredSize
            Canvas.SetLeft(lbl1, ChartX2 + 0.01 * CanvasCh.Width)
            Canvas.SetTop(lbl1, ChartY1 - 0.5 * TextSize.Height)
            CanvasCh.Children.Add(lbl1)

        Next
        Path3.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(Path3)

        lbl1 = New Label
        lbl1.IsHitTestVisible = False
        lbl1.Content = "Depth (" & UnitFeet & ")"
        lbl1.Foreground = Brushes.Black
        lbl1.FontFamily = New FontFamily("Arial")
        lbl1.FontSize = TextHeight
        lbl1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl1.DesiredSize
        ' The Depth caption sits above the left axis, 1.5 text heights above the top gridline.
        ChartX1 = XCanvasCh(X0) - 0.01 * CanvasCh.Width
        ChartY1 = YCanvasCh(TopY)
        Canvas.SetLeft(lbl1, ChartX1 - 1.1 * TextSize.Width)
        Canvas.SetTop(lbl1, ChartY1 - 1.5 * TextSize.Height)
        CanvasCh.Children.Add(lbl1)

        lbl1 = New Label
        lbl1.IsHitTestVisible = False
        lbl1.Content = "Elev (" & UnitFeet & ")"
        lbl1.Foreground = Brushes.Black
        lbl1.FontFamily = New FontFamily("Arial")
        lbl1.FontSize = TextHeight
        lbl1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl1.DesiredSize
        ' The Elev caption starts at the right tick end, at the same height as the Depth caption.
        ChartX1 = XCanvasCh(X0 + XTicks * ScaleX) + 0.01 * CanvasCh.Width
        ChartY1 = YCanvasCh(TopY)
        Canvas.SetLeft(lbl1, ChartX1 - 0 * TextSize.Width)
        Canvas.SetTop(lbl1, ChartY1 - 1.5 * TextSize.Height)
        CanvasCh.Children.Add(lbl1)

        'Draw titles
        '---------
        'Title
        lbl1 = New Label 'Title
        lbl1.IsHitTestVisible = False
        lbl1.Content = ChannelId(ChannelNumber) & " - Rating Curve"
        lbl1.Foreground = Brushes.Gray
        lbl1.FontFamily = New FontFamily("Arial Bold")
        lbl1.FontSize = 18
        lbl1.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl1.DesiredSize
        ' The title is centred over the midpoint of the x grid, 1.25 of its own height above TopY.
        ChartX1 = XCanvasCh(CSng(X0 + XTicks * ScaleX * 0.5))
        ChartY1 = YCanvasCh(TopY)
        Canvas.SetLeft(lbl1, ChartX1 - 0.5 * TextSize.Width)
        Canvas.SetTop(lbl1, ChartY1 - (1.25 * TextSize.Height))
        CanvasCh.Children.Add(lbl1)

        If Not ErrorHGL And ChCurrentCalc(ChannelNumber) Then
            Dim PathHc1 As New System.Windows.Shapes.Path
            'Draw Rating Curve
            '-----------
            PathHc1.Stroke = LineColor
            PathHc1.StrokeThickness = 3
            PathHc1.IsHitTestVisible = False

            ' The curve is one polyline through table entries 1 to NPointsCh in order. Entry 0 is
            ' left out here and handled below.
            ChartX1 = ChannelFlowTable(ChannelNumber, 1)
            ChartY1 = ChDepth(ChannelNumber, 1)
            sData = " M " & Convert.ToString(XCanvasCh(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY1), CultureInfo.InvariantCulture)
            For ItemIndex = 2 To NPointsCh(ChannelNumber)
                ChartX2 = ChannelFlowTable(ChannelNumber, ItemIndex)
                ChartY2 = ChDepth(ChannelNumber, ItemIndex)
                sData = sData & " L " & Convert.ToString(XCanvasCh(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY2), CultureInfo.InvariantCulture)
            Next
            PathHc1.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(PathHc1)
        End If

        If Not ErrorHGL And ChCurrentCalc(ChannelNumber) Then
            Dim PathQd1 As New System.Windows.Shapes.Path
            'Draw Dashed Line to Q value
            '-----------
            PathQd1.Stroke = LineColor
            PathQd1.StrokeThickness = 1
            PathQd1.StrokeDashArray = LineDashArray
            PathQd1.IsHitTestVisible = False

            ' The leader runs across from the left grid edge at entry 0's depth to its flow, then
            ' straight down to BottomY.
            ChartX1 = X0
            ChartY1 = ChDepth(ChannelNumber, 0)
            sData = " M " & Convert.ToString(XCanvasCh(ChartX1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY1), CultureInfo.InvariantCulture)
            ChartX2 = ChannelFlowTable(ChannelNumber, 0)
            ChartY2 = ChDepth(ChannelNumber, 0)
            sData = sData & " L " & Convert.ToString(XCanvasCh(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY2), CultureInfo.InvariantCulture)

            ChartX2 = ChannelFlowTable(ChannelNumber, 0)
            ChartY2 = BottomY
            sData = sData & " L " & Convert.ToString(XCanvasCh(ChartX2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChartY2), CultureInfo.InvariantCulture)
            PathQd1.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(PathQd1)

            ChartX2 = XCanvasCh(ChannelFlowTable(ChannelNumber, 0))
            ChartY2 = YCanvasCh(ChDepth(ChannelNumber, 0))
            ' The circle is centred on entry 0's canvas point by offsetting it by half its own
            ' size.
            Canvas.SetLeft(ChRedCircle, ChartX2 - 0.5 * ChRedCircle.Width)
            Canvas.SetTop(ChRedCircle, ChartY2 - 0.5 * ChRedCircle.Height)
            CanvasCh.Children.Add(ChRedCircle)

        End If

    End Sub
End Class
