' Draws a schematic cross-section of the selected culvert on CanvasCu, choosing the outline, fill
' lines and labels from the shape code CuShape(CulvNo) and the top type TopType(CulvNo). Every
' position is given in a fixed logical frame and converted to pixels by XCanvas and YCanvas. Each
' set of lines is built as a path-markup string in the shared sData field, which Geometry.Parse
' turns into a Path. The canvas is cleared first, then the section is drawn and its interior size
' is kept in Wc and Hc; those two values place the flow line and the rise and span dimensions. The
' embankment top, the upper surface line, the crest-length dimension and the title follow at fixed
' positions, with the shared ChartX1..ChartY2 fields carrying coordinates from step to step.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Takes no arguments and reads CulvNo, CuShape, TopType and HGLBrush from the window; each
    ''' call rebuilds every child of CanvasCu from nothing.
    ''' </summary>
    Private Sub PlotCulvSecDiagram()
        ' CanvasRatio is refreshed only when both sizes of the plot grid are above zero. Before
        ' the first layout pass ActualHeight and ActualWidth are 0, and Double division would give
        ' NaN (0/0) or infinity (x/0), so in that case the previous ratio is kept.
        If CulvPlotgd.ActualHeight > 0 And CulvPlotgd.ActualWidth > 0 Then CanvasRatio = CulvPlotgd.ActualHeight / CulvPlotgd.ActualWidth
        ' Fixed logical frame for the whole drawing, set before the first XCanvas or YCanvas call;
        ' every position below falls between x 2 and 90 and y 2 and 61.
        xMax = 100
        xMin = 0
        yMax = 65
        yMin = 0

        'Plot culvert section
        Dim imax As Double = 12
        ' The box branch draws with this first Ellipse without creating a new one, so this initial
        ' New is what gives that branch an object to style and add.
        Dim ell As New Ellipse
        Dim rec As New Rectangle
        Dim pth As New Shapes.Path
        ' Wc and Hc end up as the pixel width and height of the section interior (half the inner
        ' height for box codes). The flow line, rise, span and leader positions are offsets from
        ' them, and they stay 0 when CuShape holds a code outside 0 to 7, which collapses those
        ' dimensions onto x 50.
        Dim Wc As Double
        Dim Hc As Double

        ' Without this clear, every redraw would stack a new diagram on top of the shapes from the
        ' previous call.
        CanvasCu.Children.Clear()

        ' Logical y of the embedment line for shape code 6. The same value also replaces the
        ' bottom of the rise dimension and positions the Embedment label, so changing it moves all
        ' three together.
        Dim Yz As Single = 18.25

        ' Codes 0 and 6 draw a circle, 1 and 7 an arch drawn as rectangles, 2 to 4 a box, and 5 a
        ' pipe-arch. Code 6 adds an embedment line and code 7 an open-bottom line to their base
        ' shape.
        Select Case CuShape(CulvNo)
            Case 0, 6 'Circular
                ell = New Ellipse
                ell.Stroke = Brushes.Gray
                ell.StrokeThickness = 1
                ell.Fill = Brushes.Gray
                ' Height and width both come from XCanvas, so the disc stays round even when the
                ' canvas is not square. The 15-unit WhiteSmoke disc drawn on top of this 16-unit
                ' gray one leaves a gray ring as the wall.
                ell.Height = XCanvas(16)
                ell.Width = ell.Height
                ChartX1 = XCanvas(50)
                ChartY1 = YCanvas(25)
                ' SetLeft and SetTop place the top-left corner, so half of each size is subtracted
                ' to centre the shape on logical (50, 25).
                Canvas.SetLeft(ell, ChartX1 - 0.5 * ell.Width)
                Canvas.SetTop(ell, ChartY1 - 0.5 * ell.Height)
                CanvasCu.Children.Add(ell)
                'Plot flow area
                ell = New Ellipse
                ell.Stroke = Brushes.Gray
                ell.StrokeThickness = 1
                ell.Fill = Brushes.WhiteSmoke
                ell.Height = XCanvas(15)
                ell.Width = ell.Height
                ChartX1 = XCanvas(50)
                ChartY1 = YCanvas(25)
                Canvas.SetLeft(ell, ChartX1 - 0.5 * ell.Width)
                Canvas.SetTop(ell, ChartY1 - 0.5 * ell.Height)
                CanvasCu.Children.Add(ell)
                ' Wc and Hc take the inner flow-area diameter, not the outer wall.
                Wc = ell.Width
                Hc = ell.Height
                If CuShape(CulvNo) = 6 Then 'For circular filled plot line to show filled height
                    sData = ""
                    pth = New Shapes.Path
                    pth.Stroke = Brushes.Green
                    pth.StrokeThickness = 3
                    ' The green line spans 0.4 of Wc on each side of centre, which is 80% of the
                    ' inner diameter, and it is drawn at Yz rather than at the centre height.
                    ChartX1 = XCanvas(50) - 0.4 * Wc
                    ChartY1 = YCanvas(Yz)
                    ChartX2 = XCanvas(50) + 0.4 * Wc
                    ChartY2 = ChartY1
                    ' InvariantCulture makes the decimal separator a period. A culture that writes
                    ' commas would make Geometry.Parse read each decimal comma as a coordinate
                    ' separator.
                    sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ' "M x,y L x,y" is WPF path markup: move to the first point, then draw a
                    ' straight segment to the second.
                    pth.Data = Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(pth)
                End If
            Case 1, 7 'Arch
                rec = New Rectangle
                rec.Stroke = Brushes.Gray
                rec.StrokeThickness = 1
                rec.Fill = Brushes.Gray
                ' Outer rectangle is 24 by 16 units and the inner one 23 by 15, both from XCanvas,
                ' leaving a thin gray border around the flow area.
                rec.Height = XCanvas(16)
                rec.Width = XCanvas(24)
                ChartX1 = XCanvas(50)
                ChartY1 = YCanvas(25)
                Canvas.SetLeft(rec, ChartX1 - 0.5 * rec.Width)
                Canvas.SetTop(rec, ChartY1 - 0.5 * rec.Height)
                CanvasCu.Children.Add(rec)
                'Plot flow area
                rec = New Rectangle
                rec.Stroke = Brushes.Gray
                rec.StrokeThickness = 1
                rec.Fill = Brushes.WhiteSmoke
                rec.Height = XCanvas(15)
                rec.Width = XCanvas(23)
                ChartX1 = XCanvas(50)
                ChartY1 = YCanvas(25)
                Canvas.SetLeft(rec, ChartX1 - 0.5 * rec.Width)
                Canvas.SetTop(rec, ChartY1 - 0.5 * rec.Height)
                CanvasCu.Children.Add(rec)
                Wc = rec.Width
                Hc = rec.Height
                If CuShape(CulvNo) = 7 Then 'Plot filled height line
                    sData = ""
                    pth = New Shapes.Path
                    pth.Stroke = Brushes.Green
                    pth.StrokeThickness = 10
                    ChartX1 = XCanvas(50) - 0.5 * Wc
                    ' Adding half of Hc in pixels moves down the canvas, so this line lies on the
                    ' bottom edge of the inner rectangle and runs its full width, 10 pixels thick.
                    ChartY1 = YCanvas(25) + 0.5 * Hc
                    ChartX2 = XCanvas(50) + 0.5 * Wc
                    ChartY2 = ChartY1
                    sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    pth.Data = Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(pth)
                End If
            ' The box is built from an ellipse centred on (50, 20), with its lower half hidden and
            ' a floor drawn underneath. Wc and Hc are first taken from this outer ellipse because
            ' the floor pieces below are sized from the outer wall.
            Case 2, 3, 4  'Box
                ell.Stroke = Brushes.Gray
                ell.StrokeThickness = 1
                ell.Fill = Brushes.Gray
                ell.Height = XCanvas(20)
                ell.Width = XCanvas(30)
                ChartX1 = XCanvas(50)
                ChartY1 = YCanvas(20)
                Canvas.SetLeft(ell, ChartX1 - 0.5 * ell.Width)
                Canvas.SetTop(ell, ChartY1 - 0.5 * ell.Height)
                CanvasCu.Children.Add(ell)
                Wc = ell.Width
                ' Hc is half the outer height: only the upper half of the ellipse remains visible
                ' as the box roof.
                Hc = ell.Height * 0.5
                'Plot flow area (depth of flow =ell.height*0.5
                ell = New Ellipse
                ell.Stroke = Brushes.Gray
                ell.StrokeThickness = 1
                ell.Fill = Brushes.WhiteSmoke
                ell.Height = XCanvas(18)
                ell.Width = XCanvas(28)
                ChartX1 = XCanvas(50)
                ChartY1 = YCanvas(20)
                Canvas.SetLeft(ell, ChartX1 - 0.5 * ell.Width)
                Canvas.SetTop(ell, ChartY1 - 0.5 * ell.Height)
                CanvasCu.Children.Add(ell)
                'Cover bottom of ellipse to look like box
                rec = New Rectangle
                rec.Stroke = Brushes.White
                rec.StrokeThickness = 0
                rec.Fill = Brushes.White
                ' 0.6 of the inner height reaches past the lower half, and 1.1 of the inner width
                ' covers the side strokes of both ellipses.
                rec.Height = ell.Height * 0.6
                rec.Width = ell.Width * 1.1
                ChartX1 = XCanvas(50)
                ChartY1 = YCanvas(20)
                Canvas.SetLeft(rec, ChartX1 - 0.5 * rec.Width)
                ' Top is set at the centre itself rather than centre minus half height, so only
                ' the part below the centre is covered.
                Canvas.SetTop(rec, ChartY1)
                CanvasCu.Children.Add(rec)
                'Plot corners
                pth = New Shapes.Path
                sData = ""
                pth.Stroke = Brushes.Gray
                pth.StrokeThickness = 1
                pth.Fill = Brushes.Gray
                ' Closed gray-filled outline: from the left wall at y 20 down to 18.5, across to
                ' the right wall, back up to 20, and back toward the left. This makes a filled
                ' floor band under the arch. The 50.1 and 49.95 centres and the extra 1 pixel
                ' shift the ends slightly relative to the outer width.
                ChartX1 = XCanvas(50.1) - 0.5 * Wc - 1
                ChartY1 = YCanvas(20)
                ChartX2 = ChartX1
                ChartY2 = YCanvas(18.5)
                sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(49.95) + 0.5 * Wc
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(20)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(50.1) - 0.5 * Wc
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                pth.Data = Windows.Media.Geometry.Parse(sData)
                CanvasCu.Children.Add(pth)
                'Plot box bottom
                pth = New Shapes.Path
                sData = ""
                pth.Stroke = Brushes.Gray
                pth.StrokeThickness = 1.5
                ' Two short strokes at y 20 near each end of the floor, about 0.95 and 0.9 logical
                ' units long, drawn 1.5 pixels thick.
                ChartX1 = XCanvas(50.1) - 0.5 * Wc
                ChartY1 = YCanvas(20)
                ChartX2 = XCanvas(51.05) - 0.5 * Wc
                ChartY2 = ChartY1
                sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX1 = XCanvas(49) + 0.5 * Wc
                ChartY1 = YCanvas(20)
                ChartX2 = XCanvas(49.9) + 0.5 * Wc
                ChartY2 = ChartY1
                sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                pth.Data = Windows.Media.Geometry.Parse(sData)
                CanvasCu.Children.Add(pth)
                'Add flow line
                If CuShape(CulvNo) = 4 Then
                    pth = New Shapes.Path
                    sData = ""
                    pth.Stroke = Brushes.Green
                    pth.Fill = Brushes.Green
                    pth.StrokeThickness = 1
                    ChartX1 = XCanvas(51) - 0.5 * Wc
                    ChartY1 = YCanvas(20)
                    ChartX2 = ChartX1
                    ChartY2 = YCanvas(18.5)
                    sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartX2 = XCanvas(49) + 0.5 * Wc
                    sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    ChartY2 = YCanvas(20)
                    sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                    ChartX2 = XCanvas(51) - 0.5 * Wc
                    sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                    pth.Data = Windows.Media.Geometry.Parse(sData)
                    CanvasCu.Children.Add(pth)
                End If

                ' From here on Wc and Hc describe the inner ellipse (its width and half its
                ' height). Moving this above the floor code would shrink the floor to the inner
                ' width.
                Wc = ell.Width
                Hc = ell.Height * 0.5
            Case 5 'Pipe-arch
                ell = New Ellipse
                ell.Stroke = Brushes.Gray
                ell.StrokeThickness = 1
                ell.Fill = Brushes.Gray
                ell.Height = XCanvas(16)
                ' Outer pipe-arch is 16 units high and 1.45 times as wide. The inner is 15 high
                ' and 1.5 times as wide, e.g. 15 gives 22.5 in XCanvas units, so the inner wall
                ' nearly meets the outer at the sides.
                ell.Width = ell.Height * 1.45
                ChartX1 = XCanvas(50)
                ChartY1 = YCanvas(25)
                Canvas.SetLeft(ell, ChartX1 - 0.5 * ell.Width)
                Canvas.SetTop(ell, ChartY1 - 0.5 * ell.Height)
                CanvasCu.Children.Add(ell)
                'Plot flow area
                ell = New Ellipse
                ell.Stroke = Brushes.Gray
                ell.StrokeThickness = 1
                ell.Fill = Brushes.WhiteSmoke
                ell.Height = XCanvas(15)
                ell.Width = ell.Height * 1.5
                ChartX1 = XCanvas(50)
                ChartY1 = YCanvas(25)
                Canvas.SetLeft(ell, ChartX1 - 0.5 * ell.Width)
                Canvas.SetTop(ell, ChartY1 - 0.5 * ell.Height)
                CanvasCu.Children.Add(ell)
                Wc = ell.Width
                Hc = ell.Height
        End Select

        'Plot flow line
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = HGLBrush
        pth.StrokeThickness = 3
        ' Flow line at y 25. Box codes span 0.46 of Wc on each side, which is 92% of the inner
        ' ellipse width. Other codes start 0.2 logical unit inside the left inner edge and end 0.2
        ' inside the right.
        Select Case CuShape(CulvNo)
            Case 2, 3, 4
                ChartX1 = XCanvas(50) - 0.46 * Wc
                ChartX2 = XCanvas(50) + 0.46 * Wc
            Case Else
                ChartX1 = XCanvas(50.2) - 0.5 * Wc
                ChartX2 = XCanvas(49.8) + 0.5 * Wc
        End Select
        ChartY1 = YCanvas(25)
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        pth.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(pth)

        'Plot water surface arrow
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = HGLBrush
        pth.StrokeThickness = 4
        pth.Fill = HGLBrush
        ChartX1 = XCanvas(50)
        ChartY1 = YCanvas(26.25)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(36)
        ' sData is reset just above and nothing else is appended before the Parse, so this path
        ' gets its geometry only from what DrawLineArrow leaves in sData. The arguments run x1,
        ' x2, y1, y2, here a vertical arrow from y 26.25 to 36.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        pth.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(pth)

        'Plot water surface marks
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = HGLBrush
        pth.StrokeThickness = 1
        ' Two short strokes under the flow line, 8 units wide at y 24 and 4 units wide at y 23.
        ChartX1 = XCanvas(46)
        ChartY1 = YCanvas(24)
        ChartX2 = XCanvas(54)
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartX1 = XCanvas(48)
        ChartY1 = YCanvas(23)
        ChartX2 = XCanvas(52)
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        pth.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(pth)

        'Plot rise
        Dim Yoff As Single
        ' Vertical centre for the rise dimension. Box codes use 26.5 with Hc equal to half the
        ' inner height, so their ticks sit 0.5 Hc, a quarter of the inner ellipse height in
        ' pixels, on each side of 26.5. Other codes use 25, the section centre, so the ticks meet
        ' the inner top and bottom edges.
        Select Case CuShape(CulvNo)
            Case 2, 3, 4
                Yoff = 26.5
            Case Else
                Yoff = 25
        End Select
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = Brushes.DimGray
        pth.StrokeThickness = 1
        pth.Fill = Brushes.DimGray
        ' Ticks run from x 48 to 44, offset left by half of Wc, so they sit beside the section
        ' whatever its width.
        ChartX1 = XCanvas(48) - 0.5 * Wc
        ' For code 6 the lower tick moves to the embedment line at Yz, so the rise is marked from
        ' there instead of from the inner bottom.
        If CuShape(CulvNo) = 6 Then
            ChartY1 = YCanvas(Yz)
        Else
            ChartY1 = YCanvas(Yoff) + 0.5 * Hc
        End If
        ChartX2 = XCanvas(44) - 0.5 * Wc
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartY1 = YCanvas(Yoff) - 0.5 * Hc
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ' The vertical dimension line at x 45 - 0.5 Wc is offset one logical unit from each tick:
        ' Yoff - 1 at the top end and Yoff + 1 (or Yz + 1 for code 6) at the bottom end.
        ChartY1 = YCanvas(Yoff - 1) - 0.5 * Hc
        If CuShape(CulvNo) = 6 Then
            ChartY2 = YCanvas(Yz + 1)
        Else
            ChartY2 = YCanvas(Yoff + 1) + 0.5 * Hc
        End If
        ChartX1 = XCanvas(45) - 0.5 * Wc
        ChartX2 = ChartX1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        ' Called once in each direction, so both ends of the dimension line get what DrawLineArrow
        ' adds to sData.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)

        pth.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(pth)

        Dim lbl As New Label
        lbl.Content = "Rise"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        ' Measuring with unlimited space gives DesiredSize, the natural text size, before the
        ' label is on the canvas, where ActualWidth would still be 0. The half-size offsets below
        ' depend on it.
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim lblSize As System.Windows.Size = lbl.DesiredSize

        ChartX1 = XCanvas(43.5) - 0.5 * Wc
        If CuShape(CulvNo) = 6 Then
            ' For code 6, ChartY1 and ChartY2 still hold the ends of the vertical rise line, so
            ' the label centres between them. For example, ends at 100 and 200 pixels give 150.
            ' Reordering the code above would break this.
            ChartY1 = ChartY1 + (ChartY2 - ChartY1) * 0.5
        Else
            ChartY1 = YCanvas(Yoff)
        End If

        ' The label is rotated -90 degrees about its own middle so it reads bottom to top. A
        ' RenderTransform does not change layout, so the unrotated size still centres it on the
        ' chosen point.
        lbl.RenderTransform = New RotateTransform(-90, 0.5 * lblSize.Width, 0.5 * lblSize.Height)
        Canvas.SetLeft(lbl, ChartX1 - 0.5 * lblSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 0.5 * lblSize.Height)
        CanvasCu.Children.Add(lbl)

        'Plot culvert length/span
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = Brushes.DimGray
        pth.StrokeThickness = 1
        pth.Fill = Brushes.DimGray

        ' Extension lines at the inner left and right edges, running from y 22 to 18 and shifted
        ' by half Hc.
        ChartX1 = XCanvas(50) - 0.5 * Wc
        ChartY1 = YCanvas(22) + 0.5 * Hc
        ChartX2 = ChartX1
        ChartY2 = YCanvas(18) + 0.5 * Hc
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartX1 = XCanvas(50) + 0.5 * Wc
        ChartX2 = ChartX1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartY1 = YCanvas(19) + 0.5 * Hc
        ChartY2 = ChartY1
        ' The span dimension line stops one logical unit inside each extension line at y 19.
        ChartX1 = XCanvas(51) - 0.5 * Wc
        ChartX2 = XCanvas(49) + 0.5 * Wc
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)

        pth.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(pth)

        lbl = New Label
        lbl.Content = "Span"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize

        ChartX1 = XCanvas(50)
        ChartY1 = YCanvas(19) + 0.5 * Hc
        Canvas.SetLeft(lbl, ChartX1 - 0.5 * lblSize.Width)
        ' The top of the Span label sits on the dimension line; the 0 factor keeps the same form
        ' as the other placements.
        Canvas.SetTop(lbl, ChartY1 + 0 * lblSize.Height)
        CanvasCu.Children.Add(lbl)

        ' Only codes 6 and 7 get the extra bottom label and an Invert Elevation leader.
        If CuShape(CulvNo) = 6 Or CuShape(CulvNo) = 7 Then 'Label embedment or bottom width)
            lbl = New Label
            If CuShape(CulvNo) = 7 Then
                lbl.Content = "Open Bottom"
            Else
                lbl.Content = "Embedment"
            End If

            lbl.Foreground = Brushes.DimGray
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize

            ChartX1 = XCanvas(50)
            ChartY1 = YCanvas(Yz)
            Canvas.SetLeft(lbl, ChartX1 - 0.5 * lblSize.Width)
            ' The label sits 0.2 of its own height below the Yz line.
            Canvas.SetTop(lbl, ChartY1 + 0.2 * lblSize.Height)
            CanvasCu.Children.Add(lbl)

            pth = New Shapes.Path
            pth.Stroke = Brushes.DimGray
            pth.StrokeThickness = 1
            pth.Fill = Brushes.DimGray
            Select Case CuShape(CulvNo)
                Case 6 'embedment  (circular)
                    ' The leader starts inside the circle, 0.3 Wc right of centre, for code 6, and
                    ' just past the right inner edge for code 7.
                    ChartX1 = XCanvas(50) + 0.3 * Wc
                Case 7 'open bottom (arch)
                    ChartX1 = XCanvas(51) + 0.5 * Wc
            End Select
            ' Yoff is 25 for both codes here, so the leader lies on the bottom edge of the inner
            ' shape.
            ChartY1 = YCanvas(Yoff) + 0.5 * Hc
            ChartX2 = XCanvas(55) + 0.5 * Wc
            ChartY2 = ChartY1
            ' Assigned rather than appended, so nothing left in sData from the label code above
            ' reaches this path.
            sData = " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)

            pth.Data = Windows.Media.Geometry.Parse(sData)
            CanvasCu.Children.Add(pth)

            lbl = New Label
            lbl.Content = "Invert Elevation"

            lbl.Foreground = Brushes.DimGray
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lblSize = lbl.DesiredSize

            ' ChartX2 is already in pixels, so the Invert Elevation text starts 5 pixels past the
            ' leader end and is centred on its height.
            ChartX1 = ChartX2 + 5
            ChartY1 = YCanvas(Yoff) + 0.5 * Hc
            Canvas.SetLeft(lbl, ChartX1 + 0 * lblSize.Width)
            Canvas.SetTop(lbl, ChartY1 - 0.5 * lblSize.Height)
            CanvasCu.Children.Add(lbl)
        End If

        'Plot top (embankment)
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = Brushes.Green
        pth.StrokeThickness = 3

        ' Code 0 draws a flat top with a trapezoid notch; code 1 draws a varying profile with
        ' point markers. For any other code no segment is added and sData stays empty.
        Select Case TopType(CulvNo)
            Case 0
                ' Trace: flat at y 55 from x 10 to 30, down to 49, across to 70, back up to 55,
                ' then on to 90. The crest-length ticks drawn later at x 30 and 70 line up with
                ' the two drops.
                ChartX1 = XCanvas(10)
                ChartY1 = YCanvas(55)
                ChartX2 = XCanvas(30)
                ChartY2 = ChartY1
                sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(49)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(70)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartY2 = YCanvas(55)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                ChartX2 = XCanvas(90)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Case 1 '1 = weir embankment
                'Plot variable top with points
                Dim E As New Ellipse  'Starting point
                ChartX1 = XCanvas(10)
                ChartY1 = YCanvas(61)
                sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                E = New Ellipse
                E.Fill = Brushes.Green
                E.Height = 8
                E.Width = E.Height
                Canvas.SetLeft(E, ChartX1 - 0.5 * E.Width)
                Canvas.SetTop(E, ChartY1 - 0.5 * E.Height)
                CanvasCu.Children.Add(E)

                'High point
                ChartX2 = XCanvas(20)
                ChartY2 = YCanvas(59)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                E = New Ellipse
                E.Fill = Brushes.Green
                E.Height = 8
                E.Width = E.Height
                Canvas.SetLeft(E, ChartX2 - 0.5 * E.Width)
                Canvas.SetTop(E, ChartY2 - 0.5 * E.Height)
                CanvasCu.Children.Add(E)

                'top elev
                ChartX2 = XCanvas(28)
                ChartY2 = YCanvas(55)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                E = New Ellipse
                E.Fill = Brushes.Green
                E.Height = 8
                E.Width = E.Height
                Canvas.SetLeft(E, ChartX2 - 0.5 * E.Width)
                Canvas.SetTop(E, ChartY2 - 0.5 * E.Height)
                CanvasCu.Children.Add(E)

                'Bottom  
                ChartX2 = XCanvas(45)
                ChartY2 = YCanvas(49)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                E = New Ellipse
                E.Fill = Brushes.Green
                E.Height = 8
                E.Width = E.Height
                Canvas.SetLeft(E, ChartX2 - 0.5 * E.Width)
                Canvas.SetTop(E, ChartY2 - 0.5 * E.Height)
                CanvasCu.Children.Add(E)

                ChartX2 = XCanvas(55)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                E = New Ellipse
                E.Fill = Brushes.Green
                E.Height = 8
                E.Width = E.Height
                Canvas.SetLeft(E, ChartX2 - 0.5 * E.Width)
                Canvas.SetTop(E, ChartY2 - 0.5 * E.Height)
                CanvasCu.Children.Add(E)

                'Top  
                ChartX2 = XCanvas(72)
                ChartY2 = YCanvas(55)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                E = New Ellipse
                E.Fill = Brushes.Green
                E.Height = 8
                E.Width = E.Height
                Canvas.SetLeft(E, ChartX2 - 0.5 * E.Width)
                Canvas.SetTop(E, ChartY2 - 0.5 * E.Height)
                CanvasCu.Children.Add(E)

                ChartX2 = XCanvas(80)
                ChartY2 = YCanvas(59)
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                E = New Ellipse
                E.Fill = Brushes.Green
                E.Height = 8
                E.Width = E.Height
                Canvas.SetLeft(E, ChartX2 - 0.5 * E.Width)
                Canvas.SetTop(E, ChartY2 - 0.5 * E.Height)
                CanvasCu.Children.Add(E)

                ChartX2 = XCanvas(90)
                ' ChartY1 still holds 61 from the starting point, so the last point matches the
                ' first. The points (10,61) (20,59) (28,55) (45,49) (55,49) (72,55) (80,59)
                ' (90,61) are symmetric about x 50.
                sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                E = New Ellipse
                E.Fill = Brushes.Green
                E.Height = 8
                E.Width = E.Height
                Canvas.SetLeft(E, ChartX2 - 0.5 * E.Width)
                Canvas.SetTop(E, ChartY1 - 0.5 * E.Height)
                CanvasCu.Children.Add(E)
        End Select

        pth.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(pth)

        'TW
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = HGLBrush
        pth.StrokeThickness = 3
        ' Surface line from x 31 to 69 at y 55, one unit inside the crest extension lines at 30
        ' and 70.
        ChartX1 = XCanvas(31)
        ChartY1 = YCanvas(55)
        ChartX2 = XCanvas(69)
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
        pth.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(pth)

        pth = New Shapes.Path
        sData = ""
        pth.Stroke = HGLBrush
        pth.StrokeThickness = 4
        pth.Fill = HGLBrush
        ChartX1 = XCanvas(50)
        ChartY1 = YCanvas(56.25)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(60)
        ' Vertical arrow from y 56.25 to 60 above the surface line; as before, its geometry comes
        ' only from DrawLineArrow through sData.
        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        pth.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(pth)

        'Plot water surface marks
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = HGLBrush
        pth.StrokeThickness = 1
        ' Two short strokes under the surface line, 10 units wide at y 54 and 4 units wide at y
        ' 53.
        ChartX1 = XCanvas(45)
        ChartY1 = YCanvas(54)
        ChartX2 = XCanvas(55)
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartX1 = XCanvas(48)
        ChartY1 = YCanvas(53)
        ChartX2 = XCanvas(52)
        ChartY2 = ChartY1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        pth.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(pth)

        'Plot crest length
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = Brushes.DimGray
        pth.StrokeThickness = 1
        pth.Fill = Brushes.DimGray
        ' Extension lines at x 30 and 70 run from y 48 to 44, and the dimension line at y 45 runs
        ' from 31 to 69 with arrows at both ends.
        ChartX1 = XCanvas(30)
        ChartY1 = YCanvas(48)
        ChartX2 = ChartX1
        ChartY2 = YCanvas(44)
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartX1 = XCanvas(70)
        ChartX2 = ChartX1
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        ChartY1 = YCanvas(45)
        ChartY2 = ChartY1
        ChartX1 = XCanvas(31)
        ChartX2 = XCanvas(69)
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        DrawLineArrow(ChartX2, ChartX1, ChartY2, ChartY1)
        pth.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(pth)

        lbl = New Label
        lbl.Content = "Crest Length"
        ' For code 1 the text notes that the crest length varies; all other codes keep the plain
        ' text.
        If TopType(CulvNo) = 1 Then lbl.Content = "Crest Length (varies)"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 14
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize

        ChartX1 = XCanvas(50)
        ChartY1 = YCanvas(45)
        Canvas.SetLeft(lbl, ChartX1 - 0.5 * lblSize.Width)
        Canvas.SetTop(lbl, ChartY1 + 0 * lblSize.Height)
        CanvasCu.Children.Add(lbl)

        'Plot pointer to top label
        pth = New Shapes.Path
        sData = ""
        pth.Stroke = Brushes.DimGray
        pth.StrokeThickness = 1
        pth.Fill = Brushes.DimGray
        ' Both pointer forms end near x 75 or 76 at y 49, where the top label starts. Code 1
        ' slants up from (70, 53) near the profile, while the others run level from x 71.
        If TopType(CulvNo) = 1 Then
            ChartX1 = XCanvas(70)
            ChartY1 = YCanvas(53)
            ChartX2 = XCanvas(76)
            ChartY2 = YCanvas(49)
        Else
            ChartX1 = XCanvas(71)
            ChartY1 = YCanvas(49)
            ChartX2 = XCanvas(75)
            ChartY2 = ChartY1
        End If
        sData = sData + " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
        sData = sData + " L " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

        DrawLineArrow(ChartX1, ChartX2, ChartY1, ChartY2)
        pth.Data = Windows.Media.Geometry.Parse(sData)
        CanvasCu.Children.Add(pth)

        'Label top
        lbl = New Label
        lbl.Content = "Top Elevation (constant)"
        If TopType(CulvNo) = 1 Then lbl.Content = "Roadway Profile (varied)"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = 12
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize

        ' The left edge of the label is at x 76, and it is centred vertically on y 49 at the
        ' pointer tip.
        ChartX1 = XCanvas(76)
        ChartY1 = YCanvas(49)
        Canvas.SetLeft(lbl, ChartX1 + 0 * lblSize.Width)
        Canvas.SetTop(lbl, ChartY1 - 0.5 * lblSize.Height)
        CanvasCu.Children.Add(lbl)

        'Plot culvert shape label
        lbl = New Label
        ' Title text comes from GetCulvShape for the current shape code, followed by " Section".
        lbl.Content = GetCulvShape(CuShape(CulvNo)) & " " & "Section"
        lbl.Foreground = Brushes.DimGray
        lbl.FontFamily = New FontFamily("Arial Bold")
        lbl.FontSize = 24
        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        lblSize = lbl.DesiredSize

        ChartX1 = XCanvas(2)
        ChartY1 = YCanvas(2)
        Canvas.SetLeft(lbl, ChartX1 - 0 * lblSize.Width)
        ' Subtracting the full measured height puts the bottom edge of the title on logical (2,
        ' 2).
        Canvas.SetTop(lbl, ChartY1 - 1 * lblSize.Height)
        CanvasCu.Children.Add(lbl)

    End Sub


End Class
