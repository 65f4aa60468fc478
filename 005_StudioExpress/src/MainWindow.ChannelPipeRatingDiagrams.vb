' Draws two explanatory diagrams onto CanvasCh: a dimensioned cross-section of the selected
' channel shape and a schematic depth–flow rating curve. Both methods clear the canvas and set the
' shared xMax/xMin/yMax/yMin fields, then give positions as units on a 0–100 by 0–65 grid passed
' through XCanvasCh and YCanvasCh. Lines are built by appending " M x,y" and " L x,y" pieces to
' the shared sData field, which is cleared before each Path and then parsed with Geometry.Parse.
' DrawLineArrow is called with a segment's end points while sData is being built. Labels are
' measured before placement so they can be centred or edge-aligned on a point.
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Draws the section for ChType(ChNo): 6 is a circle, 7 a rectangle, 8 a wider ellipse, and 9
    ''' an arch built from layered ellipses and a masking rectangle. Any other type draws no outline
    ''' and leaves CWidth and CHeight at zero, so the dimension lines collapse onto the centre. The
    ''' shape step must run first because it sets CWidth and CHeight, and the water line and both
    ''' dimensions are offset from them.
    ''' </summary>
    Private Sub PlotChPipeDiagram()

        Dim CHeight, CWidth As Double

        Dim FontSize As Double = 14

        Dim ChP As New Path
        ' Removes whatever the previous diagram drew, since both methods draw on CanvasCh.
        CanvasCh.Children.Clear()

        ' Set before any XCanvasCh or YCanvasCh call; every grid coordinate used below lies within
        ' 0–100 in x and 0–65 in y.
        xMax = 100 : xMin = 0 : yMax = 65 : yMin = 0


        Dim Ell As New Ellipse
        Dim Rect As New Rectangle

        Select Case ChType(ChNo)

            Case 6
                Ell = New Ellipse()
                Ell.Stroke = Brushes.Gray
                Ell.StrokeThickness = 6
                Ell.Fill = Brushes.White
                ' The diameter comes from XCanvasCh(16), an x conversion, and Width copies Height
                ' so the outline stays round.
                Ell.Height = XCanvasCh(16)
                Ell.Width = Ell.Height
                SpanStartX = XCanvasCh(50)
                SpanStartY = YCanvasCh(35)
                ' SetLeft and SetTop position the top-left corner, so half the size is subtracted
                ' to centre the shape on grid point (50, 35).
                Canvas.SetLeft(Ell, SpanStartX - 0.5 * Ell.Width)
                Canvas.SetTop(Ell, SpanStartY - 0.5 * Ell.Height)
                CanvasCh.Children.Add(Ell)
                ' Stores the outline size less the 6-pixel stroke (3 per side); later lines treat
                ' these as the section's width and height.
                CWidth = Ell.Width - 6
                CHeight = Ell.Height - 6

            Case 7
                Rect = New Rectangle()
                Rect.Stroke = Brushes.Gray
                Rect.StrokeThickness = 6
                Rect.Fill = Brushes.White
                ' Both sides use XCanvasCh, the same x conversion as the circle, rather than
                ' YCanvasCh for the height.
                Rect.Height = XCanvasCh(16)
                Rect.Width = XCanvasCh(24)
                SpanStartX = XCanvasCh(50)
                SpanStartY = YCanvasCh(35)
                Canvas.SetLeft(Rect, SpanStartX - 0.5 * Rect.Width)
                Canvas.SetTop(Rect, SpanStartY - 0.5 * Rect.Height)
                CanvasCh.Children.Add(Rect)
                CWidth = Rect.Width - 6
                CHeight = Rect.Height - 6



            Case 8
                Ell = New Ellipse()
                Ell.Stroke = Brushes.Gray
                Ell.StrokeThickness = 6
                Ell.Fill = Brushes.White
                Ell.Height = XCanvasCh(16)
                ' Width is 1.45 times the height. With a height of 100 px the width is 145 px,
                ' which gives CWidth = 139 and CHeight = 94.
                Ell.Width = Ell.Height * 1.45
                SpanStartX = XCanvasCh(50)
                SpanStartY = YCanvasCh(35)
                Canvas.SetLeft(Ell, SpanStartX - 0.5 * Ell.Width)
                Canvas.SetTop(Ell, SpanStartY - 0.5 * Ell.Height)
                CanvasCh.Children.Add(Ell)
                CWidth = Ell.Width - 6
                CHeight = Ell.Height - 6

            ' Arch: a gray filled ellipse, then a white ellipse one unit smaller drawn over it to
            ' leave a thin gray rim, then a white rectangle whose top edge is on the centre line,
            ' which hides the lower part.
            Case 9
                ' Uses the Ellipse created at its declaration, while the other cases replace it
                ' with a new one. It is centred at y 30, not 35.
                Ell.Stroke = Brushes.Gray
                Ell.StrokeThickness = 1
                Ell.Fill = Brushes.Gray
                Ell.Height = XCanvasCh(20)
                Ell.Width = XCanvasCh(30)
                SpanStartX = XCanvasCh(50)
                SpanStartY = YCanvasCh(30)
                Canvas.SetLeft(Ell, SpanStartX - 0.5 * Ell.Width)
                Canvas.SetTop(Ell, SpanStartY - 0.5 * Ell.Height)
                CanvasCh.Children.Add(Ell)
                ' Provisional values used to place the base band below; they are reset from the
                ' inner ellipse once the arch is built.
                CWidth = Ell.Width
                CHeight = Ell.Height * 0.5

                Ell = New Ellipse()
                Ell.Stroke = Brushes.Gray
                Ell.StrokeThickness = 1
                Ell.Fill = Brushes.White
                Ell.Height = XCanvasCh(19)
                Ell.Width = XCanvasCh(29)
                SpanStartX = XCanvasCh(50)
                SpanStartY = YCanvasCh(30)
                Canvas.SetLeft(Ell, SpanStartX - 0.5 * Ell.Width)
                Canvas.SetTop(Ell, SpanStartY - 0.5 * Ell.Height)
                CanvasCh.Children.Add(Ell)


                Rect = New Rectangle()
                Rect.Stroke = Brushes.White
                Rect.StrokeThickness = 0
                Rect.Fill = Brushes.White
                ' Ell now refers to the inner ellipse. The mask is 1.1 times its width and 0.6
                ' times its height, and its top (not its centre) sits on the centre line, so it
                ' covers only the lower part.
                Rect.Height = Ell.Height * 0.6
                Rect.Width = Ell.Width * 1.1
                SpanStartX = XCanvasCh(50)
                SpanStartY = YCanvasCh(30)
                Canvas.SetLeft(Rect, SpanStartX - 0.5 * Rect.Width)
                Canvas.SetTop(Rect, SpanStartY)
                CanvasCh.Children.Add(Rect)


                ' A filled gray band between y 29 and y 30 that spans the outer ellipse width and
                ' is drawn over the mask as the arch's base. The start is shifted 1 pixel outward,
                ' and the ends are inset by 0.1 and 0.05 units.
                Dim Ch As New Path
                sData = ""
                Ch.Stroke = Brushes.Gray
                Ch.StrokeThickness = 1
                Ch.Fill = Brushes.Gray
                SpanStartX = XCanvasCh(50.1) - 0.5 * CWidth - 1 : SpanStartY = YCanvasCh(30) : SpanEndX = SpanStartX : SpanEndY = YCanvasCh(29)
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasCh(49.95) + 0.5 * CWidth
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndY = YCanvasCh(30)
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasCh(50.1) - 0.5 * CWidth
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Ch.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(Ch)


                ' Two short stroked ticks on y 30, each about one unit long, one at each end of
                ' the base.
                Ch = New Path
                sData = ""
                Ch.Stroke = Brushes.Gray
                Ch.StrokeThickness = 1.5
                SpanStartX = XCanvasCh(50.1) - 0.5 * CWidth : SpanStartY = YCanvasCh(30) : SpanEndX = XCanvasCh(51.05) - 0.5 * CWidth : SpanEndY = SpanStartY
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanStartX = XCanvasCh(49) + 0.5 * CWidth : SpanStartY = YCanvasCh(30) : SpanEndX = XCanvasCh(49.9) + 0.5 * CWidth : SpanEndY = SpanStartY
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Ch.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(Ch)


                ' Reset so the water line and dimensions use the inner ellipse's full width and
                ' half its height, which is the visible arch above the centre line.
                CWidth = Ell.Width
                CHeight = Ell.Height * 0.5


        End Select

        Dim ChH As New Path
        sData = ""
        ChH.Stroke = HGLBrush
        ChH.StrokeThickness = 3


        ' For the arch the line spans 95% of CWidth; for the other types it is inset 0.2 units
        ' from each side. With CWidth at 200 px, the arch line runs 95 px either side of x 50.
        Select Case ChType(ChNo)
            Case 9
                SpanStartX = XCanvasCh(50) - 0.475 * CWidth : SpanEndX = XCanvasCh(50) + 0.475 * CWidth
            Case Else
                SpanStartX = XCanvasCh(50.2) - 0.5 * CWidth : SpanEndX = XCanvasCh(49.8) + 0.5 * CWidth
        End Select
        SpanStartY = YCanvasCh(35) : SpanEndY = SpanStartY


        ' InvariantCulture keeps a point as the decimal mark; a comma decimal would be read by
        ' Geometry.Parse as a coordinate separator.
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ChH.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ChH)


        ChH = New Path
        sData = ""
        ChH.Stroke = HGLBrush
        ChH.StrokeThickness = 4
        ChH.Fill = HGLBrush
        SpanStartX = XCanvasCh(50) : SpanStartY = YCanvasCh(36.25) : SpanEndX = SpanStartX : SpanEndY = YCanvasCh(46)

        ' Between clearing sData and Parse, only this call touches sData. The path therefore shows
        ' just what DrawLineArrow leaves in sData.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

        ChH.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ChH)

        ChH = New Path
        sData = ""
        ChH.Stroke = HGLBrush
        ChH.StrokeThickness = 1

        ' Two shorter horizontal strokes centred on x 50: 8 units wide at y 34 and 4 units wide at
        ' y 33.
        SpanStartX = XCanvasCh(46) : SpanStartY = YCanvasCh(34) : SpanEndX = XCanvasCh(54) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(48) : SpanStartY = YCanvasCh(33) : SpanEndX = XCanvasCh(52) : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ChH.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ChH)

        ' Vertical centre of the Rise dimension: 38 for the arch, and 35 (the shape centre) for
        ' the other types.
        Dim YWS As Single
        Select Case ChType(ChNo)
            Case 9
                YWS = 38
            Case Else
                YWS = 35
        End Select

        ChH = New Path
        sData = ""
        ChH.Stroke = Brushes.DimGray
        ChH.StrokeThickness = 1
        ChH.Fill = Brushes.DimGray
        ' Extension lines to the left of the section at YWS plus and minus half of CHeight. They
        ' run from grid x 48 to 44, shifted left by half of CWidth, mixing grid units with pixel
        ' offsets.
        SpanStartX = XCanvasCh(48) - 0.5 * CWidth : SpanStartY = YCanvasCh(YWS) + 0.5 * CHeight : SpanEndX = XCanvasCh(44) - 0.5 * CWidth : SpanEndY = SpanStartY
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' Only y changes, so the second extension line reuses the same x pair.
        SpanStartY = YCanvasCh(YWS) - 0.5 * CHeight : SpanEndY = SpanStartY

        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)


        ' The dimension line sits at grid x 45, shifted by half of CWidth. It reaches one grid
        ' unit beyond each extension line.
        SpanStartY = YCanvasCh(YWS - 1) - 0.5 * CHeight : SpanEndY = YCanvasCh(YWS + 1) + 0.5 * CHeight
        SpanStartX = XCanvasCh(45) - 0.5 * CWidth : SpanEndX = SpanStartX


        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' Called twice with the end points swapped, once for each end of the dimension line.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)


        ChH.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ChH)


        Dim LHCh As New Label
        LHCh.Content = "Rise"
        LHCh.Foreground = Brushes.DimGray
        LHCh.FontFamily = New Windows.Media.FontFamily("Arial")

        LHCh.FontSize = FontSize
        ' Measuring with unlimited size fills DesiredSize before layout, and the centring below
        ' depends on it.
        LHCh.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim TSz As Windows.Size = LHCh.DesiredSize

        SpanStartX = XCanvasCh(43.5) - 0.5 * CWidth : SpanStartY = YCanvasCh(YWS)
        ' Rotates -90 degrees about the label's own centre. The centre placed by SetLeft and
        ' SetTop stays put, and the text reads upward beside the dimension line.
        LHCh.RenderTransform = New Windows.Media.RotateTransform(-90, 0.5 * TSz.Width, 0.5 * (TSz.Height))
        Canvas.SetLeft(LHCh, SpanStartX - 0.5 * TSz.Width)
        Canvas.SetTop(LHCh, SpanStartY - 0.5 * TSz.Height)
        CanvasCh.Children.Add(LHCh)




        '*************************************************
        'Draw Span
        '*************************************************

        ChH = New Path
        sData = ""
        ChH.Stroke = Brushes.DimGray
        ChH.StrokeThickness = 1
        ChH.Fill = Brushes.DimGray
        ' Span extension lines at both section edges, running from y 33 to y 29, each shifted by
        ' half of CHeight.
        SpanStartX = XCanvasCh(50) - 0.5 * CWidth : SpanStartY = YCanvasCh(33) + 0.5 * CHeight : SpanEndX = SpanStartX : SpanEndY = YCanvasCh(29) + 0.5 * CHeight
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        SpanStartX = XCanvasCh(50) + 0.5 * CWidth : SpanEndX = SpanStartX

        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)


        ' Dimension line at y 31 plus half of CHeight, inset one grid unit inside each extension
        ' line. DrawLineArrow is then called once for each end.
        SpanStartY = YCanvasCh(31) + 0.5 * CHeight : SpanEndY = SpanStartY
        SpanStartX = XCanvasCh(51) - 0.5 * CWidth : SpanEndX = XCanvasCh(49) + 0.5 * CWidth
        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        ChH.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ChH)


        Dim LPCh As Label = New Label
        LPCh.Content = "Span"
        LPCh.Foreground = Brushes.DimGray
        LPCh.FontFamily = New Windows.Media.FontFamily("Arial")

        LPCh.FontSize = FontSize
        LPCh.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TSz = LPCh.DesiredSize

        SpanStartX = XCanvasCh(50) : SpanStartY = YCanvasCh(31) + 0.5 * CHeight
        Canvas.SetLeft(LPCh, SpanStartX - 0.5 * TSz.Width)
        ' Zero times the height puts the label's top edge on the dimension line, so the text sits
        ' beside the line rather than across it.
        Canvas.SetTop(LPCh, SpanStartY + 0 * TSz.Height)
        CanvasCh.Children.Add(LPCh)


        Dim chLbl As New Label
        ' The title comes from Channel.GetChShape for the same ChType(ChNo) value that chose the
        ' drawing.
        chLbl.Content = Channel.GetChShape(ChType(ChNo)) & " Section"
        chLbl.Foreground = Brushes.DimGray

        chLbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")

        chLbl.FontSize = 24
        chLbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))


        TSz = chLbl.DesiredSize
        SpanStartX = XCanvasCh(50) : SpanStartY = YCanvasCh(3)
        Canvas.SetLeft(chLbl, SpanStartX - 0.5 * TSz.Width)
        ' Subtracting the full height puts the title's bottom edge at y 3, centred on x 50.
        Canvas.SetTop(chLbl, SpanStartY - 1 * TSz.Height)
        CanvasCh.Children.Add(chLbl)


    End Sub

    ''' <summary>
    ''' Draws a fixed schematic that does not depend on ChNo: two axes in one path, Depth and Flow
    ''' labels, a highlighted cubic curve and a title. It uses the same 0–100 by 0–65 grid as the
    ''' section diagram.
    ''' </summary>
    Private Sub PlotChRatingDiagram()
        Dim FontSize As Double = 12

        Dim ChP As New Path
        ' Clears the section drawing or any earlier content, since both diagrams share CanvasCh.
        CanvasCh.Children.Clear()

        'Draw Axes
        yMax = 65 : yMin = 0
        xMax = 100 : xMin = 0


        '**************************
        'Draw Channel Rating Curve
        '**************************
        ChP = New Path
        sData = ""
        ChP.Stroke = Brushes.DimGray
        ChP.StrokeThickness = 3
        ' Vertical axis at x 10 from y 60 to 13, and horizontal axis at y 15 from x 9 to 90. Each
        ' runs slightly past the other, so they cross at (10, 15).
        SpanStartX = XCanvasCh(10) : SpanStartY = YCanvasCh(60)
        SpanEndX = SpanStartX : SpanEndY = YCanvasCh(13)


        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        ' For the vertical axis DrawLineArrow gets the start point first; for the horizontal axis
        ' below, it gets the end point first.
        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)

        SpanStartX = XCanvasCh(9) : SpanStartY = YCanvasCh(15)
        SpanEndX = XCanvasCh(90) : SpanEndY = SpanStartY


        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

        ChP.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ChP)

        Dim lblDp As New Label
        lblDp.Content = "Depth"
        lblDp.Foreground = Brushes.DimGray
        lblDp.FontFamily = New Windows.Media.FontFamily("Arial")

        lblDp.FontSize = 14
        lblDp.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim TSz As Windows.Size = lblDp.DesiredSize

        SpanStartX = XCanvasCh(9) : SpanStartY = YCanvasCh(60)

        ' The right edge of Depth is placed at x 9, vertically centred on y 60, so the label sits
        ' left of the top of the vertical axis.
        Canvas.SetLeft(lblDp, SpanStartX - 1 * TSz.Width)
        Canvas.SetTop(lblDp, SpanStartY - 0.5 * TSz.Height)
        CanvasCh.Children.Add(lblDp)

        Dim lblFl As New Label
        lblFl.Content = "Flow"
        lblFl.Foreground = Brushes.DimGray
        lblFl.FontFamily = New Windows.Media.FontFamily("Arial")

        lblFl.FontSize = 14
        lblFl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        TSz = lblFl.DesiredSize

        SpanStartX = XCanvasCh(90) : SpanStartY = YCanvasCh(14)

        Canvas.SetLeft(lblFl, SpanStartX - 0.5 * TSz.Width)
        ' Flow is centred on x 90 with its top edge at y 14, next to the end of the horizontal
        ' axis.
        Canvas.SetTop(lblFl, SpanStartY - 0 * TSz.Height)
        CanvasCh.Children.Add(lblFl)

        ChP = New Path
        sData = ""
        ChP.Stroke = HGLBrush
        ChP.StrokeThickness = 3
        ' The curve starts at (11, 16), one unit inside both axes, and ends at (80, 53).
        SpanStartX = XCanvasCh(11) : SpanStartY = YCanvasCh(16)
        SpanEndX = XCanvasCh(80) : SpanEndY = YCanvasCh(53)

        sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
        ' Declared Single, so the Double results of XCanvasCh and YCanvasCh are stored at single
        ' precision before being written out.
        Dim BX1, BY1, BX2, BY2 As Single
        ' The first control point (50, 53) shares the end point's height, and the second (45, 50)
        ' lies just below it. The curve therefore bends toward the end height early and arrives
        ' almost level.
        BX1 = XCanvasCh(50) : BY1 = SpanEndY
        BX2 = XCanvasCh(45) : BY2 = YCanvasCh(50)
        ' Path markup C takes two control points and then the end point, and all six numbers are
        ' comma-separated.
        sData = sData & " C " & Convert.ToString(BX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(BY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(BX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(BY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
        ChP.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ChP)


        Dim FormulaLbl As New Label
        FormulaLbl.Content = "Channel Rating Curve"
        FormulaLbl.Foreground = Brushes.DimGray

        FormulaLbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")

        FormulaLbl.FontSize = 24
        FormulaLbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))


        TSz = FormulaLbl.DesiredSize
        ' Title with its bottom edge at y 2, centred on x 50.
        SpanStartX = XCanvasCh(50) : SpanStartY = YCanvasCh(2)
        Canvas.SetLeft(FormulaLbl, SpanStartX - 0.5 * TSz.Width)
        Canvas.SetTop(FormulaLbl, SpanStartY - 1 * TSz.Height)
        CanvasCh.Children.Add(FormulaLbl)


    End Sub




End Class
