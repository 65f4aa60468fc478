' Draws two fixed explanatory sketches on WPF canvases: a culvert rating-curve schematic on
' CanvasCu and a rectangular channel cross-section on CanvasCh. Both routines clear their canvas
' and assign fixed bounds to the class-level xMin, xMax, yMin and yMax fields. Each shape is then
' built as path-markup text in the shared sData field from chart coordinates converted by
' XCanvas/YCanvas or XCanvasCh/YCanvasCh, parsed with Geometry.Parse and added as a Path. Each
' label is measured before it is placed, so its width and height can anchor it left, centre or
' right of a chart point.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Rebuilds the culvert sketch from scratch on every call; every position is a hard-coded chart
    ''' value between 0 and 100 horizontally and 0 and 65 vertically, so no calculation result
    ''' changes the drawing.
    ''' </summary>
    Private Sub PlotCulvRatingTableDiagram()
        Dim W As Double = 12 '1 point = 1/72 of an inner
        Dim lbl As Label
        Dim TextSize As Size
        Dim P As New Shapes.Path

        ' Clearing first means a repeated call replaces the sketch rather than stacking a second
        ' copy over the first.
        CanvasCu.Children.Clear()


        'Calculate scale ratio
        If CulvPlotgd.ActualHeight > 0 And CulvPlotgd.ActualWidth > 0 Then
            CanvasRatio = CulvPlotgd.ActualHeight / CulvPlotgd.ActualWidth
        End If

        'Set distance scale
        yMax = 65
        yMin = 0
        xMax = 100
        xMin = 0

        'Plot Hw Line and Pipe  **************************************
        P = New Shapes.Path
        ' sData is a class-level string reused by every path, so it must be emptied before each
        ' new shape or the previous shape's segments would be parsed into this one as well.
        sData = ""
        P.Stroke = Media.Brushes.DimGray
        P.StrokeThickness = 3
        ' One path holds two subpaths: a vertical stroke at x 10 from y 60 to y 13 and a
        ' horizontal stroke at y 15 from x 9 to x 90, so a single stroke style covers both.
        ChartX1 = XCanvas(10) : ChartY1 = YCanvas(60) : ChartX2 = ChartX1 : ChartY2 = YCanvas(13)
        ' InvariantCulture forces a period as decimal separator; under a culture that writes 12,5
        ' the comma would read as a coordinate separator and Geometry.Parse would get wrong
        ' numbers or fail.
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' DrawLineArrow takes both x values first and then both y values, not point by point; here
        ' the ends are passed in the order the stroke was drawn.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        ChartX1 = XCanvas(9) : ChartY1 = YCanvas(15) : ChartX2 = XCanvas(90) : ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' The horizontal stroke is passed with its ends swapped, x 90 before x 9, the reverse of
        ' the order used for the vertical stroke.
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        ' In the markup, M starts a new figure at a point and L draws a straight segment from the
        ' current point to the next.
        P.Data = Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(P)

        lbl = New Label
        lbl.Content = "Hw Elev"
        lbl.Foreground = Media.Brushes.DimGray
        lbl.FontFamily = New Media.FontFamily("Arial")
        lbl.FontSize = 14        '1 point = 1/72 inches
        ' Measuring against unlimited room yields the label's natural DesiredSize before it has
        ' ever been laid out, which the placement below relies on.
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl.DesiredSize
        ChartX1 = XCanvas(9) : ChartY1 = YCanvas(60)
        ' Subtracting the full width right-aligns the text so it ends at x 9, and subtracting half
        ' the height centres it on y 60; a 60 by 26 label anchored at canvas point (100,50) gets
        ' left 40 and top 37.
        Canvas.SetLeft(lbl, ChartX1 - 1 * TextSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 0.5 * TextSize.Height)
        CanvasCu.Children.Add(lbl)

        lbl = New Label
        lbl.Content = "Flow"
        lbl.Foreground = Media.Brushes.DimGray
        lbl.FontFamily = New Media.FontFamily("Arial")
        lbl.FontSize = 14        '1 point = 1/72 inches
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl.DesiredSize
        ChartX1 = XCanvas(90) : ChartY1 = YCanvas(14)
        ' Half the width centres the text on x 90, and a zero height offset puts its top edge on
        ' the y 14 line, just beside the axis at y 15.
        Canvas.SetLeft(lbl, ChartX1 - 0.5 * TextSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 0 * TextSize.Height)
        CanvasCu.Children.Add(lbl)


        'Road surface
        P = New Shapes.Path
        sData = ""
        P.Stroke = Media.Brushes.Green
        P.StrokeThickness = 2
        ' A line at y 45 from x 9 to x 61; its label begins one unit further right at x 62, using
        ' a zero width offset so the text starts there.
        ChartX1 = XCanvas(9) : ChartY1 = YCanvas(45) : ChartX2 = XCanvas(61) : ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        P.Data = Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(P)

        lbl = New Label
        lbl.Content = "Top of Embankment"
        lbl.Foreground = Media.Brushes.DimGray
        lbl.FontFamily = New Media.FontFamily("Arial")
        lbl.FontSize = 12        '1 point = 1/72 inches
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl.DesiredSize
        ChartX1 = XCanvas(62) : ChartY1 = YCanvas(45)
        Canvas.SetLeft(lbl, ChartX1 - 0 * TextSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 0.5 * TextSize.Height)
        CanvasCu.Children.Add(lbl)


        'Culvert
        P = New Shapes.Path
        sData = ""
        P.Stroke = Media.Brushes.DarkSlateGray
        P.StrokeThickness = 2
        ' Same pattern one level lower: a line at y 25 ending at x 40, with its left-anchored
        ' label starting at x 41.
        ChartX1 = XCanvas(9) : ChartY1 = YCanvas(25) : ChartX2 = XCanvas(40) : ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        P.Data = Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(P)

        lbl = New Label
        lbl.Content = "Top of Culvert"
        lbl.Foreground = Media.Brushes.DimGray
        lbl.FontFamily = New Media.FontFamily("Arial")
        lbl.FontSize = 12        '1 point = 1/72 inches
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl.DesiredSize
        ChartX1 = XCanvas(41) : ChartY1 = YCanvas(25)
        Canvas.SetLeft(lbl, ChartX1 - 0 * TextSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 0.5 * TextSize.Height)
        CanvasCu.Children.Add(lbl)


        'rating curve
        P = New Shapes.Path
        sData = ""
        P.Stroke = HGLBrush
        P.StrokeThickness = 3
        ' The curve starts at chart point (11,16), one unit above and right of the axes' crossing,
        ' and ends at (80,53).
        ChartX1 = XCanvas(11) : ChartY1 = YCanvas(16) : ChartX2 = XCanvas(80) : ChartY2 = YCanvas(53)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        ' C takes two control points and then an end point; both control points sit at x 45, the
        ' first at the start height and the second at the end height, so the curve leaves the
        ' start and reaches the end horizontally, forming an S.
        sData = sData & " C " & Convert.ToString(XCanvas(45), CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(XCanvas(45), CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        P.Data = Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(P)

        lbl = New Label
        lbl.Content = "Overtopping"
        lbl.Foreground = Media.Brushes.DimGray
        lbl.FontFamily = New Media.FontFamily("Arial")
        lbl.FontSize = 12        '1 point = 1/72 inches
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl.DesiredSize
        ' Anchored one unit right of the curve's end at (80,53), left-aligned and vertically
        ' centred on that height.
        ChartX1 = XCanvas(81) : ChartY1 = YCanvas(53)
        Canvas.SetLeft(lbl, ChartX1 - 0 * TextSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 0.5 * TextSize.Height)
        CanvasCu.Children.Add(lbl)


        lbl = New Label
        lbl.Content = "Rating Curve"
        lbl.Foreground = Media.Brushes.DimGray
        lbl.FontFamily = New Media.FontFamily("Arial Bold")
        lbl.FontSize = 24
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl.DesiredSize
        ' The title is centred on x 50, and subtracting the full height sets the label's bottom
        ' edge on y 2.
        ChartX1 = XCanvas(50) : ChartY1 = YCanvas(2)
        Canvas.SetLeft(lbl, ChartX1 - 0.5 * TextSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 1 * TextSize.Height)
        CanvasCu.Children.Add(lbl)

    End Sub

    ''' <summary>
    ''' Rebuilds the rectangular-channel cross-section on CanvasCh within chart bounds of 0 to 100
    ''' by 0 to 60, converting through XCanvasCh and YCanvasCh; unlike the culvert routine it never
    ''' recalculates CanvasRatio.
    ''' </summary>
    Private Sub PlotChRectDiagram()
        Dim W As Double = 12 '1 point = 1/72 of an inner
        Dim lbl As Label
        Dim TextSize As Size
        Dim P As New Shapes.Path

        CanvasCh.Children.Clear()

        ' These overwrite the same bound fields the culvert routine sets, so the values seen by
        ' later conversions depend on which sketch was drawn last.
        yMax = 60
        yMin = 0
        xMax = 100
        xMin = 0

        'Bottom
        P = New Shapes.Path
        sData = ""
        P.Stroke = HGLBrush
        P.StrokeThickness = 3
        ' The water line at y 35 spans x 30 to x 70, exactly the wall positions of the outline
        ' drawn later, so it runs wall to wall.
        ChartX1 = XCanvasCh(30) : ChartY1 = YCanvasCh(35) : ChartX2 = XCanvasCh(70) : ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        P.Data = Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        P = New Shapes.Path
        sData = ""
        P.Stroke = HGLBrush
        P.StrokeThickness = 4
        P.Fill = HGLBrush
        ' The vertical marker at x 50 begins at y 36.25, just off the y 35 water line, and runs to
        ' y 46; only DrawLineArrow is called before this path is parsed.
        ChartX1 = XCanvasCh(50) : ChartY1 = YCanvasCh(36.25) : ChartX2 = ChartX1 : ChartY2 = YCanvasCh(46)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        P.Data = Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        P = New Shapes.Path
        sData = ""
        P.Stroke = HGLBrush
        P.StrokeThickness = 1
        ' Two shorter lines centred on x 50 lie under the water line, 10 units wide at y 34 and 6
        ' units wide at y 33, so the three lines taper.
        ChartX1 = XCanvasCh(45) : ChartY1 = YCanvasCh(34) : ChartX2 = XCanvasCh(55) : ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvasCh(47) : ChartY1 = YCanvasCh(33) : ChartX2 = XCanvasCh(53) : ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        P.Data = Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)


        P = New Shapes.Path
        sData = ""
        P.Stroke = Media.Brushes.DarkSlateGray
        P.StrokeThickness = 3
        ' One open polyline: bank at y 40 from x 20 to x 30, down the left wall to the bed at y
        ' 25, across to x 70, up to y 40 and out to x 80; each L continues from the last end
        ' point, so only ChartX2 and ChartY2 change.
        ChartX1 = XCanvasCh(20) : ChartY1 = YCanvasCh(40) : ChartX2 = XCanvasCh(30) : ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(30) : ChartY2 = YCanvasCh(25)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(70)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(70) : ChartY2 = YCanvasCh(40)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX2 = XCanvasCh(80) : sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        P.Data = Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        P = New Shapes.Path
        sData = ""
        P.Stroke = Media.Brushes.DimGray
        P.StrokeThickness = 1
        P.Fill = Media.Brushes.DimGray
        ' A leader at bed height y 25 from x 20 to x 29, stopping one unit short of the wall at x
        ' 30; the arrow call receives its ends reversed.
        ChartX1 = XCanvasCh(20) : ChartY1 = YCanvasCh(25) : ChartX2 = XCanvasCh(29) : ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        P.Data = Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        lbl = New Label
        lbl.Content = "Invert Elevation"
        lbl.Foreground = Media.Brushes.DimGray
        lbl.FontFamily = New Media.FontFamily("Arial")
        lbl.FontSize = 12        '1 point = 1/72 inches
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl.DesiredSize
        ChartX1 = XCanvasCh(19) : ChartY1 = YCanvasCh(25)
        ' Right-aligned so the text ends at x 19, one unit left of where the leader starts.
        Canvas.SetLeft(lbl, ChartX1 - 1 * TextSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 0.5 * TextSize.Height)
        CanvasCh.Children.Add(lbl)


        P = New Shapes.Path
        sData = ""
        P.Stroke = Media.Brushes.DimGray
        P.StrokeThickness = 1
        P.Fill = Media.Brushes.DimGray
        ' An extension line at y 25 from x 72 to x 80, then a dimension line at x 79 from y 26 to
        ' y 39, one unit inside the bed at 25 and the bank at 40 so the line does not meet them.
        ChartX1 = XCanvasCh(72) : ChartY1 = YCanvasCh(25) : ChartX2 = XCanvasCh(80) : ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvasCh(79) : ChartY1 = YCanvasCh(26) : ChartX2 = ChartX1 : ChartY2 = YCanvasCh(39)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' DrawLineArrow is called once in each endpoint order for the same segment.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        P.Data = Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        lbl = New Label
        lbl.Content = "Total Depth"
        lbl.Foreground = Media.Brushes.DimGray
        lbl.FontFamily = New Media.FontFamily("Arial")
        lbl.FontSize = 12        '1 point = 1/72 inches
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl.DesiredSize
        ' y 32.5 is the midpoint of 26 and 39, so the left-anchored label sits level with the
        ' middle of the depth dimension.
        ChartX1 = XCanvasCh(79) : ChartY1 = YCanvasCh(32.5)
        Canvas.SetLeft(lbl, ChartX1 - 0 * TextSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 0.5 * TextSize.Height)
        CanvasCh.Children.Add(lbl)

        P = New Shapes.Path
        sData = ""
        P.Stroke = Media.Brushes.DimGray
        P.StrokeThickness = 1
        P.Fill = Media.Brushes.DimGray
        ' Two ticks from y 20 to y 24 at the walls x 30 and x 70, then the dimension line at y 21
        ' from x 31 to x 69, again one unit inside each wall.
        ChartX1 = XCanvasCh(30) : ChartY1 = YCanvasCh(20) : ChartX2 = ChartX1 : ChartY2 = YCanvasCh(24)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvasCh(70) : ChartY1 = YCanvasCh(20) : ChartX2 = ChartX1 : ChartY2 = YCanvasCh(24)
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ChartX1 = XCanvasCh(31) : ChartY1 = YCanvasCh(21) : ChartX2 = XCanvasCh(69) : ChartY2 = ChartY1
        sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        P.Data = Media.Geometry.Parse(sData)
        CanvasCh.Children.Add(P)

        lbl = New Label
        lbl.Content = "Bottom Width"
        lbl.Foreground = Media.Brushes.DimGray
        lbl.FontFamily = New Media.FontFamily("Arial")
        lbl.FontSize = 12        '1 point = 1/72 inches
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl.DesiredSize
        ' Centred both ways on (50,19), two units from the y 21 width dimension.
        ChartX1 = XCanvasCh(50) : ChartY1 = YCanvasCh(19)
        Canvas.SetLeft(lbl, ChartX1 - 0.5 * TextSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 0.5 * TextSize.Height)
        CanvasCh.Children.Add(lbl)

        lbl = New Label
        lbl.Content = "Rectangular"
        lbl.Foreground = Media.Brushes.DimGray
        lbl.FontFamily = New Media.FontFamily("Arial Bold")
        lbl.FontSize = 24
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl.DesiredSize
        ' The title's bottom edge sits on y 3, one unit from the italic subtitle, which is centred
        ' on (50,2).
        ChartX1 = XCanvasCh(50) : ChartY1 = YCanvasCh(3)
        Canvas.SetLeft(lbl, ChartX1 - 0.5 * TextSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 1 * TextSize.Height)
        CanvasCh.Children.Add(lbl)

        lbl = New Label
        lbl.Content = "Looking upstream"
        lbl.Foreground = Media.Brushes.DimGray
        lbl.FontFamily = New Media.FontFamily("Arial Italic")
        lbl.FontSize = 10
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TextSize = lbl.DesiredSize
        ChartX1 = XCanvasCh(50) : ChartY1 = YCanvasCh(2)
        Canvas.SetLeft(lbl, ChartX1 - 0.5 * TextSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 0.5 * TextSize.Height)
        CanvasCh.Children.Add(lbl)

    End Sub

End Class
