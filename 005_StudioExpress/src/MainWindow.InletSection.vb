Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Input
Imports System.Math
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Draws a cross section of inlet InNo on CanvasIn. It first checks that the dimensions its
    ''' type needs are positive, then sets a world window and an origin (XZero, YZero) unless a
    ''' surface is being edited. It then draws by type: curb and grate inlets (1–3) in the inlet or
    ''' gutter section chosen by InletView, the sag inlet (4) and the slotted drain (5). Each has
    ''' optional water, dimensions and a title that is also stored in InLabel. World points reach
    ''' the canvas through XCanvasIn and YCanvasIn, so the window and origin must be set before any
    ''' drawing. A header is added last.
    ''' </summary>
    Public Sub PlotInSec()
        Dim hi As Single
        Dim tb As TextBlock
        Dim tSize As System.Windows.Size
        Dim Width2, Width3 As Single
        Dim tlabel As Label
        Dim Sfac As Single
        Dim tPath, lPath As Path
        Dim YWorld, PondDepth As Single
        Dim Qx, Qy, Cx2, Cy2 As Double
        Dim Dt As Double
        Dim LWT As Integer
        ' ThroatTop and ThroatBottom are not used as throat levels. Type 5 uses ThroatTop, and
        ' type 4 uses ThroatBottom, as the length the sump line runs out on each side of the
        ' opening.
        Dim ThroatTop, ThroatBottom As Single
        Dim lId1 As String

        ' The dock panel is made visible before any early exit, so it is shown even when the plot
        ' ends through NothingToPlot.
        InDockPanel.Visibility = System.Windows.Visibility.Visible
        ' Nothing is added to the canvas between this Clear and the second Clear further down,
        ' apart from the NothingToPlot calls that exit at once. The later Clear therefore removes
        ' nothing on the paths that go on to draw.
        CanvasIn.Children.Clear()
        ' Cleared first, so an early exit leaves no title behind.
        InLabel = ""

        ' The ratio is only refreshed when the canvas has a laid-out size, which avoids a zero or
        ' infinite ratio before first layout. It is read before CanvasIn is resized to CanvasCh
        ' below, so it reflects the canvas's previous size.
        If CanvasIn.ActualHeight > 0 And CanvasIn.ActualWidth > 0 Then CanvasRatio = CanvasIn.ActualHeight / CanvasIn.ActualWidth
        ' The canvas takes CanvasCh's laid-out size. Later placements that read CanvasIn.Width and
        ' CanvasIn.Height use these values straight away, without waiting for another layout pass.
        ' Those placements are the titles, the toggles, the header, the flow-arrow strokes and the
        ' type 5 sump stroke.
        CanvasIn.Width = CanvasCh.ActualWidth
        CanvasIn.Height = CanvasCh.ActualHeight
        ' Each type needs its own dimensions to be positive before any drawing or division by
        ' them, e.g. InGw in yOpening and GtW in the bar widths. Type 0 and any missing value end
        ' the plot with only NothingToPlot's output.
        Select Case Inltype(InNo)
            Case 0
                NothingToPlot("Inlet")
                Exit Sub
            Case 1
                ' Or in VB does not short-circuit, so every array in the test is read for InNo
                ' even after an earlier test fails. Any single dimension at or below zero sends
                ' the plot to NothingToPlot.
                If InL(InNo) <= 0 Or InTh(InNo) <= 0 Or InGw(InNo) <= 0 Or InSw(InNo) <= 0 Or InSx(InNo) <= 0 Then
                    NothingToPlot("Inlet")
                    Exit Sub
                End If
            Case 2
                ' Type 2 is not required to have InL or InTh. Its ThroatHeight is forced to zero
                ' further down, so the throat height never enters its drawing.
                If InGw(InNo) <= 0 Or GtW(InNo) <= 0 Or GtL(InNo) <= 0 Or InSw(InNo) <= 0 Or InSx(InNo) <= 0 Then
                    NothingToPlot("Inlet")
                    Exit Sub
                End If
            Case 3
                ' Type 3 is checked on all seven dimensions because it draws both the curb-opening
                ' geometry (InL, InTh) and the grate bars (GtW).
                If InL(InNo) <= 0 Or InTh(InNo) <= 0 Or InGw(InNo) <= 0 Or GtW(InNo) <= 0 Or GtL(InNo) <= 0 Or InSw(InNo) <= 0 Or InSx(InNo) <= 0 Then
                    NothingToPlot("Inlet")
                    Exit Sub
                End If
            Case 4
                ' The sag inlet reads only InL (opening width and ponding base), InTh (wall
                ' height) and InSx (wall base and sump slope). InGw and InSw are not used in its
                ' drawing.
                If InL(InNo) <= 0 Or InTh(InNo) <= 0 Or InSx(InNo) <= 0 Then
                    NothingToPlot("Inlet")
                    Exit Sub
                End If
            Case 5
                ' The slotted drain needs InGw, which becomes CurbOpening and sets the minimum
                ' window, and GtW, which sets the slot bars. Without the positive checks, Width3
                ' and the window width could be zero.
                If InGw(InNo) <= 0 Or GtW(InNo) <= 0 Or GtL(InNo) <= 0 Or InSx(InNo) <= 0 Then
                    NothingToPlot("Inlet")
                    Exit Sub
                End If
        End Select

        ' Sfac is canvas width over height, taken from the ratio read above. Dividing the world
        ' width by it keeps the world window at the canvas aspect. Example: an 800 × 400 canvas
        ' gives Sfac 2, so a 12 ft wide window is 6 ft tall.
        Sfac = 1 / CanvasRatio

        ' CurbOpening, Gutter and Ww start as fixed multiples of SIFeetFactor. CurbOpening is set
        ' again per type below. Ww is replaced by the inlet or gutter spread once water is drawn.
        Dim CurbOpening, Gutter, lGutterSpread, lInletSpread, Ww, Throat As Single
        Dim yOpening, DepthInl, Sw, Sx, ThroatHeight As Single
        Dim GutterTop, GutterBottom, lGutterDepth As Single
        Dim lPathStr As String
        ' lParm is the strip counter in the bar and arrow loops, and later the slotted drain's
        ' dimension height. lLast is the height of the curb spread dimension.
        Dim lParm, lLast As Single


        'Out of street view
        CurbOpening = 4 * SIFeetFactor
        ' Gutter, half a foot scaled by SIFeetFactor, is the stock thickness reused for the curb
        ' top, the sag walls and lid, and many of the offsets below.
        Gutter = 0.5 * SIFeetFactor
        Ww = 0.5 * SIFeetFactor
        ' Sx and Sw are local copies used in the sag walls, the sump and the curb rounding. Most
        ' formulas still read InSx(InNo) and InSw(InNo) directly.
        Sx = InSx(InNo)
        Sw = InSw(InNo)
        ' Throat is the gutter width InGw, the x distance from the curb face to where the pavement
        ' takes over. The slotted branch later reuses this variable as a dimension height.
        Throat = InGw(InNo)
        ' InTh is divided by InchesPerFt into the unit of the other lengths. With InchesPerFt =
        ' 12, a 6 InTh is 0.5.
        ThroatHeight = InTh(InNo) / InchesPerFt

        'Plot
        CanvasIn.Children.Clear()
        ' Both spreads are read with second index 0, the same index used for InletDepth and
        ' GutterDepth below.
        lGutterSpread = GutterSpread(InNo, 0)
        lInletSpread = InletSpread(InNo, 0)
        ' An inlet outside the current calculation has zero spreads, so the window falls back to
        ' the 3 × CurbOpening minimum.
        If Not InCurrentCalc(InNo) Then
            lGutterSpread = 0
            lInletSpread = 0
        End If

        'Find Curb opening
        Select Case Inltype(InNo)
            Case 1, 2, 3
                ' Types 1–3 keep the 4 × SIFeetFactor curb length already set. That length is both
                ' the drawn curb block width and the unit of the 3 × CurbOpening window minimum.
                CurbOpening = 4 * SIFeetFactor
            Case 4
                ' The sag opening shown is a quarter of InL, with a wall Gutter thick on each
                ' side. InL 8 gives 2 + 2 × 0.5 = 3, putting the inner wall faces at ±1, which
                ' equals ±InL / 8 used for the ponding base.
                CurbOpening = InL(InNo) / 4 + Gutter * 2
            Case 5
                ' For the slotted drain the opening is the full gutter width InGw, so its minimum
                ' window is 3 × InGw. The ponding base is also drawn across it.
                CurbOpening = InGw(InNo)
        End Select

        ' While a surface is being edited the previous window and origin are kept, so the drawing
        ' does not rescale.
        If Not IsEditingSurface Then
            Select Case Inltype(InNo)
                Case 0
                    NothingToPlot("Inlet")
                    Exit Sub
                Case 1, 2, 3
                    ' The curb window spans 1.5 times the gutter spread, but at least three curb
                    ' lengths. A 10 ft spread gives 15; an 8 ft spread gives the 12 ft minimum
                    ' with a 4 ft CurbOpening.
                    MaxXSurf = lGutterSpread * 1.5
                    If MaxXSurf <= 3 * CurbOpening Then MaxXSurf = 3 * CurbOpening

                    ' The window is first built from 0 to MaxXSurf, and its height comes from the
                    ' aspect factor. Margins are added after that.
                    xMin3 = 0
                    yMin3 = 0

                    xMax3 = MaxXSurf
                    yMax3 = yMin3 + (xMax3 - xMin3) / Sfac

                    ' Dx and Dy hold the unpadded span. Because they are taken before the margin
                    ' is added, each side grows by 10% of the original size rather than
                    ' compounding.
                    Dx = (xMax3 - xMin3)
                    Dy = (yMax3 - yMin3)

                    ' A 10% margin is added on every side. A 12 ft width becomes -1.2 to 13.2.
                    xMin3 = xMin3 - (0.1) * Dx
                    xMax3 = xMax3 + (0.1) * Dx
                    yMin3 = yMin3 - (0.1) * Dy
                    yMax3 = yMax3 + (0.1) * Dy

                    ' The curb face sits a third of the way across, leaving the larger part for
                    ' pavement. The flowline sits at 36% of the height.
                    XZero = xMin3 + (xMax3 - xMin3) * 0.33
                    YZero = yMin3 + (yMax3 - yMin3) * 0.36
                Case 4
                    ' Ponding extends a full spread on both sides of the opening.
                    MaxXSurf = lInletSpread * 2 + CurbOpening
                    ' Example: a 5 ft spread with InL 8 gives CurbOpening 3 and MaxXSurf 13. That
                    ' exceeds the 9 ft minimum, so 13 is kept.
                    If MaxXSurf <= 3 * CurbOpening Then MaxXSurf = 3 * CurbOpening

                    xMin3 = 0
                    yMin3 = 0

                    xMax3 = MaxXSurf
                    ' The height follows from the width over Sfac, as in the curb case, so the
                    ' world window keeps the canvas aspect.
                    yMax3 = yMin3 + (xMax3 - xMin3) / Sfac

                    Dx = (xMax3 - xMin3)
                    Dy = (yMax3 - yMin3)

                    xMin3 = xMin3 - (0.1) * Dx
                    xMax3 = xMax3 + (0.1) * Dx
                    yMin3 = yMin3 - (0.1) * Dy
                    yMax3 = yMax3 + (0.1) * Dy

                    ' Sag and slotted views are symmetric about the inlet, so the origin is
                    ' centred horizontally.
                    XZero = xMin3 + (xMax3 - xMin3) * 0.5
                    YZero = yMin3 + (yMax3 - yMin3) * 0.36
                Case 5
                    ' The slotted drain's spread is drawn as a total width centred on the drain,
                    ' so 1.25 times it leaves a small margin on each side.
                    MaxXSurf = lInletSpread * 1.25
                    ' Example: a 10 ft spread with InGw 2 gives 12.5, above the 6 ft minimum of
                    ' three slot widths.
                    If MaxXSurf <= 3 * CurbOpening Then MaxXSurf = 3 * CurbOpening

                    xMin3 = 0
                    yMin3 = 0

                    xMax3 = MaxXSurf
                    yMax3 = yMin3 + (xMax3 - xMin3) / Sfac

                    Dx = (xMax3 - xMin3)
                    Dy = (yMax3 - yMin3)

                    xMin3 = xMin3 - (0.1) * Dx
                    xMax3 = xMax3 + (0.1) * Dx
                    yMin3 = yMin3 - (0.1) * Dy
                    yMax3 = yMax3 + (0.1) * Dy

                    XZero = xMin3 + (xMax3 - xMin3) * 0.5
                    ' The flowline again sits at 36% of the padded height, so water and dimensions
                    ' above it have most of the canvas.
                    YZero = yMin3 + (yMax3 - yMin3) * 0.36
            End Select
        End If

        'Plot Gutter
        GutterTop = 0
        ' These five are set to zero on every call and are only filled in by the curb branch.
        ' GutterTop and lGutterDepth feed the water, dimension and curb outlines.
        GutterBottom = 0
        lGutterDepth = 0
        DepthInl = 0
        yOpening = 0
        Select Case Inltype(InNo)
            Case 1, 2, 3    'Curb
                GutterBottom = YZero
                ' The inclined opening applies only to type 1. Every later inclined test repeats
                ' the Inltype = 1 condition, so a type 2 or 3 inlet with DCurbOpening "Inclined"
                ' is drawn as horizontal.
                If DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
                    ' This writes a recalculated depression back into DepInl(InNo), so the stored
                    ' value for the inlet changes as a side effect of plotting. With equal slopes
                    ' it is left at zero. Example: Sw 0.0833, Sx 0.02 and InGw 2 give 0.1267 ft,
                    ' stored as 1.52 with InchesPerFt = 12.
                    DepInl(InNo) = 0
                    If InSw(InNo) <> InSx(InNo) Then
                        DepthInl = InSw(InNo) * InGw(InNo)
                        DepthInl = DepthInl - InSx(InNo) * InGw(InNo)
                        DepInl(InNo) = DepthInl * InchesPerFt
                    End If
                End If
                If Inltype(InNo) = 2 Then
                    ' Type 2 draws no curb opening, so GutterTop reduces to the top of the gutter
                    ' lip.
                    ThroatHeight = 0
                End If


                ' This test is <> 0, but most tests below are > 0. A negative DepInl takes the
                ' depressed formula here, while taking the undepressed branches for GutterTop, the
                ' water and the outlines.
                If DepInl(InNo) <> 0 Then
                    ' yOpening is the rise per unit width across the throat. With a depression it
                    ' is Sx plus the depression spread over InGw: Sx 0.02, DepInl 2 in and InGw 2
                    ' give 0.02 + (2 / 12) / 2 = 0.1033. Without a depression it is Sw.
                    yOpening = InSx(InNo) + DepInl(InNo) / InchesPerFt / InGw(InNo)
                    ' DepthInl is the depression converted to the unit of the other lengths, e.g.
                    ' 2 in becomes 0.1667 with InchesPerFt 12.
                    DepthInl = DepInl(InNo) / InchesPerFt
                Else
                    ' Without a stored depression, the depth is the gutter's rise above the cross
                    ' slope over InGw: (0.0833 - 0.02) × 2 = 0.1267.
                    yOpening = InSw(InNo)
                    DepthInl = InSw(InNo) * InGw(InNo)
                    DepthInl = DepthInl - InSx(InNo) * InGw(InNo)
                End If

                If DepInl(InNo) > 0 Then
                    ' GutterTop is the top of the curb opening. With a 2-inch depression and
                    ' ThroatHeight 0.5 it lies 0.1667 + 0.5 = 0.6667 above YZero.
                    GutterTop = (YZero + DepInl(InNo) / InchesPerFt + ThroatHeight)
                    GutterBottom = (YZero + DepInl(InNo) / InchesPerFt + InSx(InNo) * InGw(InNo) - InSw(InNo) * InGw(InNo))
                Else
                    ' Undepressed, the curb face meets the gutter at (Sw - Sx) × InGw above YZero.
                    ' With Sw 0.0833, Sx 0.02, InGw 2 and ThroatHeight 0.5, the opening top is
                    ' 0.1267 + 0.5 = 0.6267.
                    GutterTop = YZero + (InSw(InNo) - InSx(InNo)) * InGw(InNo) + ThroatHeight
                    GutterBottom = YZero
                End If
                ' lGutterDepth is the height of the gutter-section flowline above the inlet
                ' flowline: DepInl / InchesPerFt + (Sx - Sw) × InGw. With a 2-inch depression,
                ' InchesPerFt = 12, Sx 0.02, Sw 0.0833 and InGw 2 this is 0.1667 + 0.04 - 0.1667 =
                ' 0.04. It is zero when the depression equals (Sw - Sx) × InGw.
                lGutterDepth = DepInl(InNo) / InchesPerFt + InSx(InNo) * InGw(InNo) - InSw(InNo) * InGw(InNo)
                ' The inclined case resets yOpening to Sw and recomputes DepthInl after the
                ' depressed branch above. GutterTop is then measured from YZero rather than from
                ' the depression.
                If DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
                    yOpening = InSw(InNo)
                    DepthInl = InSw(InNo) * InGw(InNo)
                    DepthInl = DepthInl - InSx(InNo) * InGw(InNo)

                    ' For an inclined throat the top of the opening is its 45° vertical rise.
                    ' ThroatHeight 0.5 gives 0.354 above YZero.
                    GutterTop = YZero + ThroatHeight * Sin(PI / 4)
                End If

                ' Water is drawn only for an inlet in the current calculation with surface water
                ' on, and an inlet depth over 0.05 ft scaled by SIFeetFactor. The test uses the
                ' inlet depth even in the gutter view.
                If InCurrentCalc(InNo) And SurfWaterOn And InletDepth(InNo, 0) > 0.05 * SIFeetFactor Then
                    ' The water is one filled, 60% opaque DodgerBlue path. Its outline is built as
                    ' path-markup text in sData and parsed at the end.
                    tPath = New Path
                    tPath.Stroke = Brushes.DodgerBlue
                    tPath.StrokeThickness = 1
                    tPath.Fill = Brushes.DodgerBlue
                    tPath.Opacity = 0.6
                    ' The water starts at the curb face. Its surface level depends on the view
                    ' chosen by InletView.
                    SpanStartX = XCanvasIn(XZero)
                    If InletView = True Then
                        ' In the inlet view the water depth and width come from InletDepth and the
                        ' inlet spread. The gutter view uses GutterDepth and the gutter spread.
                        hi = InletDepth(InNo, 0)
                        Ww = lInletSpread
                        ' The inlet view measures depth from YZero. The gutter view adds
                        ' lGutterDepth when depressed, so depth is taken from the gutter flowline.
                        SpanStartY = YCanvasIn(YZero + hi)
                    Else
                        hi = GutterDepth(InNo, 0)
                        Ww = lGutterSpread
                        If DepInl(InNo) > 0 Then
                            SpanStartY = YCanvasIn(YZero + lGutterDepth + hi)
                        Else
                            SpanStartY = YCanvasIn(YZero + hi)
                        End If
                    End If

                    ' The water surface runs horizontally from the curb face to the spread edge,
                    ' Ww to the right of XZero.
                    SpanEndX = XCanvasIn(XZero + Ww)
                    SpanEndY = SpanStartY
                    ' YWorld is the water-surface level recovered from SpanStartY. It decides
                    ' below whether the water clears GutterTop, and it sets the height of the
                    ' spread dimension.
                    YWorld = CSng(YWorld3(SpanStartY))
                    ' Numbers are written with InvariantCulture so the decimal separator is always
                    ' a dot. The path markup read by Geometry.Parse expects that, whatever the
                    ' user's locale.
                    sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    ' The outline drops from the spread edge to the throat edge on the gutter
                    ' surface, where the gutter meets the pavement slope.
                    SpanEndX = XCanvasIn(XZero + Throat)
                    ' Type 1 with an inclined opening falls to the last branch and uses the
                    ' undepressed gutter rise.
                    If DepInl(InNo) > 0 And Not DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
                        ' The depressed throat edge is the depression plus Sx × InGw: 0.1667 +
                        ' 0.02 × 2 = 0.2067 above YZero.
                        SpanEndY = YCanvasIn(YZero + DepInl(InNo) / InchesPerFt + InSx(InNo) * InGw(InNo))
                    ElseIf DepInl(InNo) > 0 And Inltype(InNo) > 1 Then
                        SpanEndY = YCanvasIn(YZero + DepInl(InNo) / InchesPerFt + InSx(InNo) * InGw(InNo))
                    Else
                        ' Undepressed, the throat edge is Sw × InGw above the flowline, e.g.
                        ' 0.0833 × 2 = 0.1667.
                        SpanEndY = YCanvasIn(YZero + InSw(InNo) * InGw(InNo))
                    End If
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    ' The outline returns to the curb face. The inlet view returns at the inlet
                    ' flowline. The gutter view returns at the raised gutter flowline when
                    ' depressed.
                    SpanEndX = XCanvasIn(XZero)
                    If InletView Then
                        SpanEndY = YCanvasIn(YZero)
                    Else
                        If DepInl(InNo) > 0 And Not DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
                            SpanEndY = YCanvasIn(YZero + lGutterDepth)
                        ElseIf DepInl(InNo) > 0 And Inltype(InNo) > 1 Then
                            SpanEndY = YCanvasIn(YZero + lGutterDepth)
                        Else
                            SpanEndY = YCanvasIn(YZero)
                        End If
                    End If
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    If InletView Then
                        ' For the inclined throat the water follows the 45° throat down half a
                        ' foot, then curves to a foot below YZero. The curve width scales with the
                        ' inlet depth (0.5× and 1.5×).
                        If DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
                            ' The inclined throat runs from the flowline at the curb face to the
                            ' point half a foot back and half a foot down. The water follows it
                            ' before curving down.
                            SpanEndX = XCanvasIn(XZero - 0.5 * SIFeetFactor)
                            SpanEndY = YCanvasIn(YZero - 0.5 * SIFeetFactor)
                            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            SpanEndX = XCanvasIn(XZero - 0.5 * SIFeetFactor - InletDepth(InNo, 0) * 0.5)
                            SpanEndY = YCanvasIn(YZero - 1 * SIFeetFactor)
                            Qx = SpanEndX
                            Qy = YCanvasIn(YZero - 0.75 * SIFeetFactor)
                            sData = sData + " Q " + Convert.ToString(Qx, CultureInfo.InvariantCulture) + "," + Convert.ToString(Qy, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            SpanEndX = XCanvasIn(XZero - 0.5 * SIFeetFactor - InletDepth(InNo, 0) * 1.5)
                            SpanEndY = YCanvasIn(YZero - 1 * SIFeetFactor)
                            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            Qx = SpanEndX
                            SpanEndX = SpanStartX
                            SpanEndY = SpanStartY
                            Qy = SpanStartY
                            sData = sData + " Q " + Convert.ToString(Qx, CultureInfo.InvariantCulture) + "," + Convert.ToString(Qy, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                        ElseIf Inltype(InNo) = 2 Then
                            ' Type 2 has no curb opening to fall into, so the water closes
                            ' straight back to the surface start.
                            sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        Else
                            ' The curve falls a foot below YZero and reaches twice the inlet depth
                            ' behind the curb face.
                            SpanEndX = XCanvasIn(XZero - InletDepth(InNo, 0))
                            SpanEndY = YCanvasIn(YZero - 1 * SIFeetFactor)
                            Qx = SpanEndX
                            Qy = YCanvasIn(YZero - 0.5 * SIFeetFactor)
                            ' The quadratic's control point is directly above its end, at half a
                            ' foot below YZero, so the curve bends down into a vertical fall.
                            sData = sData + " Q " + Convert.ToString(Qx, CultureInfo.InvariantCulture) + "," + Convert.ToString(Qy, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                            SpanEndX = XCanvasIn(XZero - InletDepth(InNo, 0) * 2)
                            SpanEndY = YCanvasIn(YZero - 1 * SIFeetFactor)
                            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                            ' When the water surface is at or below the top of the opening, the
                            ' fall curve closes straight back to the surface start. Otherwise a
                            ' cubic ends on the curb face at GutterTop, and the fill closes up the
                            ' face to the surface.
                            If YWorld <= GutterTop Then
                                Qx = SpanEndX
                                SpanEndX = SpanStartX
                                SpanEndY = SpanStartY
                                Qy = SpanStartY
                                sData = sData + " Q " + Convert.ToString(Qx, CultureInfo.InvariantCulture) + "," + Convert.ToString(Qy, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            Else
                                Qx = SpanEndX
                                ' The cubic's second control point equals its end point, on the
                                ' curb face at GutterTop.
                                Cx2 = XCanvasIn(XZero)
                                Qy = YCanvasIn(YZero)
                                Cy2 = YCanvasIn(GutterTop)
                                SpanEndX = Cx2
                                SpanEndY = Cy2

                                Qy = SpanStartY
                                ' Qy was replaced with SpanStartY, so the first control point is
                                ' the far fall point raised to the water surface. The curve
                                ' therefore leaves the fall heading up toward the surface level
                                ' before meeting the curb face.
                                sData = sData + " C " + Convert.ToString(Qx, CultureInfo.InvariantCulture) + "," + Convert.ToString(Qy, CultureInfo.InvariantCulture) + "," + Convert.ToString(Cx2, CultureInfo.InvariantCulture) + "," + Convert.ToString(Cy2, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            End If
                        End If
                    Else
                        ' In the gutter view there is no fall into the inlet, so the outline
                        ' closes straight to the surface start at the curb face.
                        sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    End If
                    ' Geometry.Parse turns the markup into path geometry. The path is added before
                    ' the dimension so the dimension lines draw over the water.
                    tPath.Data = Geometry.Parse(sData)
                    CanvasIn.Children.Add(tPath)

                    ' One DimGray path collects the spread dimension's extension and dimension
                    ' lines. The arrowheads come from DrawLineArrow calls.
                    tPath = New Path
                    tPath.Stroke = Brushes.DimGray
                    tPath.StrokeThickness = 1
                    tPath.Fill = Brushes.DimGray
                    ' The spread dimension sits 0.75 Gutter above the curb opening top (1.25 for
                    ' the inclined throat), raised to half a Gutter above the water when that is
                    ' higher. GutterTop 0.6, Gutter 0.5 and water at 0.8 give max(0.975, 1.05) =
                    ' 1.05.
                    lLast = GutterTop + Gutter * 0.75
                    ' The inclined throat's opening top is lower, at ThroatHeight × sin 45°, so
                    ' the dimension is lifted an extra half Gutter to clear the curb block drawn
                    ' above it.
                    If DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
                        lLast = GutterTop + Gutter * 1.25
                    End If
                    If YWorld + Gutter * 0.5 >= lLast Then lLast = YWorld + Gutter * 0.5
                    ' sData is cleared so the dimension path does not reuse the water outline that
                    ' was just parsed.
                    sData = ""
                    ' The inclined throat adds an extension line at the curb face, from above the
                    ' dimension to 8 units below it.
                    If DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
                        SpanStartX = XCanvasIn(XZero)
                        SpanStartY = YCanvasIn(lLast + 0.25 * Gutter)
                        sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX
                        SpanEndY = YCanvasIn(lLast) + 8
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    End If

                    ' The spread-edge extension line starts a quarter Gutter above the dimension
                    ' line, so it overshoots the line slightly.
                    SpanStartX = XCanvasIn(XZero + Ww)
                    SpanStartY = YCanvasIn(lLast + 0.25 * Gutter)
                    sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    ' The spread-edge extension line stops 10 units above the water surface.
                    SpanEndY = YCanvasIn(YWorld) - 10
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    ' Inset 5 units at each end; drawing an arrow in each direction puts heads on
                    ' both ends.
                    SpanStartX = XCanvasIn(XZero) + 5
                    SpanStartY = YCanvasIn(lLast)
                    SpanEndX = XCanvasIn(XZero + Ww) - 5
                    SpanEndY = SpanStartY
                    sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    ' The arrowheads come from these calls. The dimension line itself is only a
                    ' plain segment in sData.
                    DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                    DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

                    tPath.Data = Geometry.Parse(sData)
                    CanvasIn.Children.Add(tPath)

                    tlabel = New Label()
                    If InletView Then
                        tlabel.Content = "Inlet Spread = "
                    Else
                        tlabel.Content = "Gutter Spread = "
                    End If
                    ' Ww is the spread chosen for the view, formatted with UnitFormat and
                    ' UnitFeet.
                    tlabel.Content = tlabel.Content & Format(Ww, UnitFormat) & " " & UnitFeet

                    tlabel.Foreground = Brushes.DimGray
                    tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    tlabel.FontSize = DefaultFontSize
                    ' Measuring with infinite space gives the label's natural size in DesiredSize.
                    ' That size is used to compare with the dimension length and to centre the
                    ' label.
                    tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    tSize = tlabel.DesiredSize
                    ' If the full caption is wider than the dimension line, only the number and
                    ' unit are shown. No smaller form is tried after that.
                    If tSize.Width > SpanEndX - SpanStartX Then
                        tlabel = New Label()
                        tlabel.Foreground = Brushes.DimGray
                        tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        tlabel.FontSize = DefaultFontSize
                        tlabel.Content = Format(Ww, UnitFormat) + " " + UnitFeet
                        tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        tSize = tlabel.DesiredSize
                    End If
                    ' The label is centred on the spread midpoint, Ww / 2 from the curb face.
                    SpanStartX = (XCanvasIn(XZero + Ww * 0.5) - tSize.Width * 0.5)
                    ' SpanStartY still holds the dimension line's y, so subtracting the label
                    ' height puts the label's bottom on the line.
                    SpanStartY = SpanStartY - tSize.Height
                    Canvas.SetLeft(tlabel, SpanStartX)
                    Canvas.SetTop(tlabel, SpanStartY)
                    CanvasIn.Children.Add(tlabel)
                End If

                If InletView Then
                    ' The grate width is split into 11 equal strips: bars on the even strips 0, 2
                    ' … 10 and gaps on the odd ones. The sixth bar therefore ends exactly at GtW
                    ' (11 × Width3).
                    Width3 = GtW(InNo) / 11
                    ' Outline of the light fill under the pavement. Points 0–2 are on the curb
                    ' side, 3 is the throat edge and 4 the pavement end. Points 5–9 lie 10 units
                    ' below 4, 3, 2, 1, 0 to give the band its depth.
                    Dim X(9) As System.Windows.Point
                    ' lPath is the pavement outline. Its markup is built in sData through the
                    ' branches below and parsed only after the light fill, so the outline draws
                    ' over the fill.
                    lPath = New Path
                    lPath.Stroke = Brushes.Gray
                    lPath.StrokeThickness = 2

                    If DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
                        ' For the inclined throat, the outline starts a foot below and half a foot
                        ' behind the curb face. It rises to half a foot down, then runs at 45° to
                        ' the flowline at the face. Those three points are kept as X(0) to X(2).
                        SpanStartX = XCanvasIn(XZero - 0.5 * SIFeetFactor)
                        SpanStartY = YCanvasIn(YZero - 1 * SIFeetFactor)
                        SpanEndX = SpanStartX
                        SpanEndY = YCanvasIn(YZero - 0.5 * SIFeetFactor)
                        sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                        X(0).X = SpanStartX
                        X(0).Y = SpanStartY
                        X(1).X = SpanEndX
                        X(1).Y = SpanEndY

                        SpanEndX = XCanvasIn(XZero)
                        SpanEndY = YCanvasIn(YZero)
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                        X(2).X = SpanEndX
                        X(2).Y = SpanEndY

                    ElseIf Inltype(InNo) = 2 Or Inltype(InNo) = 3 Then
                        'Plot Curb Face
                        If Inltype(InNo) = 2 Then
                            ' Type 2 starts its outline at the depressed depth on the curb face
                            ' and drops to the flowline. Type 3 starts at the flowline further
                            ' down.
                            SpanStartX = XCanvasIn(XZero)
                            SpanStartY = YCanvasIn(YZero + DepthInl)
                            SpanEndX = SpanStartX
                            SpanEndY = YCanvasIn(YZero)
                            sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                        End If

                        'Curb face vertical throat lines
                        lParm = -2
                        lPathStr = ""
                        ' SharedIndex is not declared in this method. It only counts passes here,
                        ' while lParm gives the strip.
                        For SharedIndex = 1 To 6 Step 1
                            tPath = New Path
                            tPath.Stroke = Brushes.DimGray
                            tPath.StrokeThickness = 2
                            tPath.Fill = Brushes.DimGray
                            ' Example: GtW 2.2 gives Width3 0.2, so the bars span 0–0.2, 0.4–0.6
                            ' and so on up to 2.0–2.2.
                            lParm = lParm + 2
                            SpanStartX = XCanvasIn(XZero + lParm * Width3)
                            ' Bars follow the gutter slope yOpening and are one inch deep.
                            SpanStartY = YCanvasIn(YZero + lParm * Width3 * yOpening)
                            lPathStr = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                            SpanEndX = XCanvasIn(XZero + lParm * Width3 + Width3)
                            SpanEndY = YCanvasIn(YZero + lParm * Width3 * yOpening + Width3 * yOpening)
                            lPathStr = lPathStr + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            SpanEndY = YCanvasIn(YZero + lParm * Width3 * yOpening + Width3 * yOpening - 1 / InchesPerFt)
                            lPathStr = lPathStr + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            SpanEndX = SpanStartX
                            SpanEndY = YCanvasIn(YZero + lParm * Width3 * yOpening - 1 / InchesPerFt)
                            lPathStr = lPathStr + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            lPathStr = lPathStr + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                            tPath.Data = Geometry.Parse(lPathStr)
                            CanvasIn.Children.Add(tPath)
                        Next

                        ' A single thick line one inch below the flowline runs the full grate
                        ' width. It follows the same slope yOpening, so it stays parallel to the
                        ' bars.
                        tPath = New Path
                        tPath.Stroke = Brushes.DimGray
                        tPath.StrokeThickness = 2
                        tPath.Fill = Brushes.DimGray
                        'Bottom throat line
                        SpanStartX = XCanvasIn(XZero)
                        SpanStartY = YCanvasIn(YZero - 1 / InchesPerFt)
                        lPathStr = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        SpanEndX = XCanvasIn(XZero + GtW(InNo))
                        SpanEndY = YCanvasIn(YZero + GtW(InNo) * yOpening - 1 / InchesPerFt)
                        lPathStr = lPathStr + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                        tPath.Data = Geometry.Parse(lPathStr)
                        CanvasIn.Children.Add(tPath)
                        ' For type 3 the pavement outline starts at the flowline on the curb face.
                        ' The fill points X(0) to X(2) for types 2 and 3 are set after the throat
                        ' edge is known.
                        If Inltype(InNo) = 3 Then
                            SpanStartX = XCanvasIn(XZero)
                            SpanStartY = YCanvasIn(YZero)
                            sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        End If
                    Else
                        ' For a horizontal throat on type 1, the curb face is a vertical line from
                        ' a foot below the flowline up to it. X(0) and X(1) both hold the lower
                        ' point and X(2) the flowline.
                        SpanStartX = XCanvasIn(XZero)
                        SpanStartY = YCanvasIn(YZero - 1 * SIFeetFactor)
                        SpanEndX = SpanStartX
                        SpanEndY = YCanvasIn(YZero)
                        sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                        X(0).X = SpanStartX
                        X(0).Y = SpanStartY

                        X(1).X = SpanStartX
                        X(1).Y = SpanStartY

                        X(2).X = SpanEndX
                        X(2).Y = SpanEndY
                    End If

                    ' The throat edge uses yOpening when depressed and Sw otherwise; both equal
                    ' the gutter rise over Throat.
                    SpanEndX = XCanvasIn(XZero + Throat)
                    If DepInl(InNo) > 0 Then
                        SpanEndY = YCanvasIn(YZero + yOpening * Throat)
                    Else
                        SpanEndY = YCanvasIn(YZero + InSw(InNo) * Throat)
                    End If
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    ' X(3) is the throat edge, where the gutter slope meets the pavement slope. It
                    ' is the one point every branch shares in the light fill.
                    X(3).X = SpanEndX
                    X(3).Y = SpanEndY
                    ' For types 2 and 3 the first three fill points collapse onto the throat edge,
                    ' 2 units to the right. The light fill then starts there, leaving the grate
                    ' area unfilled.
                    If Inltype(InNo) = 2 Or Inltype(InNo) = 3 Then
                        X(3).X = X(3).X + 2
                        X(0).X = X(3).X
                        X(0).Y = X(3).Y
                        X(1).X = X(3).X
                        X(1).Y = X(3).Y
                        X(2).X = X(3).X
                        X(2).Y = X(3).Y
                    End If
                    ' The pavement line and X(4) end at world x MaxXSurf. The depressed and
                    ' undepressed formulas give its height.
                    SpanEndX = XCanvasIn(MaxXSurf)
                    If DepInl(InNo) > 0 Then
                        ' The pavement line ends at world x = MaxXSurf, not XZero + MaxXSurf, so
                        ' it stops short of the right window edge. With a depression it rises at
                        ' Sx from the depressed curb depth.
                        SpanEndY = YCanvasIn(YZero + DepthInl + InSx(InNo) * (MaxXSurf - XZero))
                    Else
                        ' Without a depression the gutter rises at Sw across the throat, then the
                        ' pavement at Sx. Sw 0.0833 over 2 ft gives 0.1667, plus 0.02 × 8 ft =
                        ' 0.16 beyond.
                        SpanEndY = YCanvasIn(YZero + InSw(InNo) * Throat + InSx(InNo) * (MaxXSurf - (XZero + Throat)))
                    End If
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    ' X(4) is the far end of the pavement on the upper edge of the light band.
                    X(4).X = SpanEndX
                    X(4).Y = SpanEndY

                    ' Canvas y grows downward, so adding 10 puts the lower edge of the band 10
                    ' units beneath the pavement.
                    X(5).X = X(4).X
                    X(5).Y = X(4).Y + 10

                    X(6).X = X(3).X
                    X(6).Y = X(3).Y + 10

                    ' On the inclined throat, 7.1 is close to 10 × sin 45° (7.07). The lower edge
                    ' therefore keeps the 10-unit depth along the 45° segment.
                    If DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
                        X(7).X = X(2).X + 7.1
                        X(7).Y = X(2).Y + 10
                        X(8).X = X(1).X + 10
                        X(8).Y = X(1).Y + 7.1
                        X(9).X = X(0).X + 10
                        X(9).Y = X(0).Y
                    ElseIf Inltype(InNo) = 2 Or Inltype(InNo) = 3 Then
                        X(7).X = X(3).X
                        X(7).Y = X(3).Y + 10
                        X(8).X = X(3).X
                        X(8).Y = X(3).Y + 10
                        X(9).X = X(3).X
                        X(9).Y = X(3).Y + 10
                    Else
                        ' For the horizontal throat, the lower edge steps 10 units right of the
                        ' vertical curb face, giving the band its depth along the face as well.
                        X(7).X = X(2).X + 10
                        X(7).Y = X(2).Y + 10
                        X(8).X = X(1).X + 10
                        X(8).Y = X(1).Y
                        X(9).X = X(0).X + 10
                        X(9).Y = X(0).Y
                    End If

                    'Fill
                    tPath = New Path
                    tPath.Stroke = Brushes.LightGray
                    tPath.Fill = Brushes.LightGray
                    tPath.StrokeThickness = 1
                    ' The fill walks X(0) to X(9) and returns to X(0). The upper edge follows the
                    ' pavement and the lower edge comes back 10 units beneath it.
                    lPathStr = " M " + Convert.ToString(X(0).X, CultureInfo.InvariantCulture) + "," + Convert.ToString(X(0).Y, CultureInfo.InvariantCulture)
                    For SharedIndex = 1 To 9 Step 1
                        lPathStr = lPathStr + " L " + Convert.ToString(X(SharedIndex).X, CultureInfo.InvariantCulture) + "," + Convert.ToString(X(SharedIndex).Y, CultureInfo.InvariantCulture)
                    Next
                    lPathStr = lPathStr + " L " + Convert.ToString(X(0).X, CultureInfo.InvariantCulture) + "," + Convert.ToString(X(0).Y, CultureInfo.InvariantCulture)
                    tPath.Data = Geometry.Parse(lPathStr)
                    CanvasIn.Children.Add(tPath)

                    'Pavement
                    lPath.Data = Geometry.Parse(sData)
                    CanvasIn.Children.Add(lPath)

                    'Draft flow lines
                    If InCurrentCalc(InNo) And SurfWaterOn And (Inltype(InNo) = 2 Or Inltype(InNo) = 3) Then
                        tPath = New Path
                        lParm = -2
                        ' Five arrows fill the five gaps between the six bars, on odd strips 1, 3,
                        ' 5, 7 and 9.
                        For SharedIndex = 1 To 5 Step 1
                            tPath = New Path
                            tPath.Stroke = Brushes.DodgerBlue
                            ' Stroke is a fifth of a strip width converted to canvas units along
                            ' x. Width3 0.2 ft with 800 units over 16 ft gives 0.04 × 50 = 2.
                            tPath.StrokeThickness = Width3 * 0.2 * CanvasIn.Width / (xMax3 - xMin3)
                            tPath.Fill = Brushes.DodgerBlue
                            tPath.Opacity = 0.6
                            lParm = lParm + 2
                            ' Each arrow sits at the centre of a gap. lParm + 1.5 strips is the
                            ' middle of odd strip lParm + 1, e.g. 1.5 × Width3 for the first gap.
                            SpanStartX = XCanvasIn(XZero + lParm * Width3 + Width3 * 1.5)
                            ' Arrows run from 2 to 5 inches below each gap.
                            SpanStartY = YCanvasIn(YZero + lParm * Width3 * yOpening - 2 / InchesPerFt)
                            sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                            SpanEndX = SpanStartX
                            SpanEndY = YCanvasIn(YZero + lParm * Width3 * yOpening - 5 / InchesPerFt)
                            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            ' DrawLineArrow is called in one direction only, so each flow line
                            ' gets a single head.
                            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
                            tPath.Data = Geometry.Parse(sData)
                            CanvasIn.Children.Add(tPath)
                        Next
                    End If

                    ' This path is the curb block above the opening. Its tooltip is the type name
                    ' from GetInletName followed by " Inlet".
                    tPath = New Path
                    tPath.Stroke = Brushes.Gray
                    tPath.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                    tPath.StrokeThickness = 2
                    tPath.ToolTip = StudioExpress.Inlets.GetInletName(Inltype(InNo)) + " Inlet"
                    ' The inclined curb block is set back by the throat's horizontal run,
                    ' ThroatHeight × cos 45°.
                    If DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
                        ' The block's lower edge starts at GutterTop, set back ThroatHeight × cos
                        ' 45° from the face. From there a Gutter-long edge runs up at 45°.
                        SpanStartX = XCanvasIn(XZero - ThroatHeight * Cos(PI / 4))
                        SpanStartY = YCanvasIn(GutterTop)
                        SpanEndX = XCanvasIn(XZero - ThroatHeight * Cos(PI / 4) + Gutter * Cos(PI / 4))
                        SpanEndY = YCanvasIn(GutterTop + Gutter * Sin(PI / 4))
                        sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                        ' A quadratic rounds the top corner toward the point a Gutter right of the
                        ' set-back and a Gutter above GutterTop. The block top then runs back to
                        ' -CurbOpening, down to GutterTop, and closes to the start.
                        Qx = XCanvasIn(XZero - ThroatHeight * Cos(PI / 4) + Gutter)
                        Qy = YCanvasIn(GutterTop + Gutter)
                        SpanEndY = Qy
                        sData = sData + " Q " + Convert.ToString(Qx, CultureInfo.InvariantCulture) + "," + Convert.ToString(Qy, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                        SpanEndX = XCanvasIn(XZero - CurbOpening)
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                        SpanEndY = YCanvasIn(GutterTop)
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                        SpanEndX = SpanStartX
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                        tPath.Data = Geometry.Parse(sData)
                        CanvasIn.Children.Add(tPath)

                        'Plot Draft
                        If Not InCurrentCalc(InNo) Or Not SurfWaterOn Then
                            tPath = New Path
                            tPath.Stroke = Brushes.DodgerBlue
                            tPath.StrokeThickness = 1
                            tPath.Fill = Brushes.DodgerBlue
                            SpanStartX = XCanvasIn(XZero - ThroatHeight * Cos(PI / 4) - 0.06 * SIFeetFactor)
                            SpanStartY = YCanvasIn(GutterTop - 0.06 * SIFeetFactor)
                            sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                            SpanEndX = XCanvasIn(XZero - ThroatHeight * Cos(PI / 4) - 0.4 * SIFeetFactor)
                            SpanEndY = YCanvasIn(GutterTop - 0.4 * SIFeetFactor)
                            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            tPath.Data = Geometry.Parse(sData)
                            CanvasIn.Children.Add(tPath)

                            tPath = New Path
                            tPath.Stroke = Brushes.DodgerBlue
                            tPath.Fill = Brushes.DodgerBlue
                            tPath.StrokeThickness = 1
                            ' The dimension runs parallel to the throat, offset a quarter foot and
                            ' extended 3 units past each end.
                            SpanStartX = XCanvasIn(XZero - 0.25 * SIFeetFactor) - 3
                            SpanStartY = YCanvasIn(YZero - 0.25 * SIFeetFactor) - 3
                            sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                            SpanEndX = XCanvasIn(XZero - 0.25 * SIFeetFactor - ThroatHeight * Cos(PI / 4)) + 3
                            SpanEndY = YCanvasIn(YZero - 0.25 * SIFeetFactor + ThroatHeight * Sin(PI / 4)) + 3
                            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                            DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                            DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

                            tPath.Data = Geometry.Parse(sData)
                            CanvasIn.Children.Add(tPath)

                            tlabel = New Label()
                            ' "0.##" prints up to two decimals with no trailing zeros: 6 prints
                            ' "6", 5.5 prints "5.5".
                            tlabel.Content = Format(ThroatHeight * InchesPerFt, "0.##") + " " + UnitIn
                            tlabel.Foreground = Brushes.DodgerBlue
                            tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                            tlabel.FontSize = DefaultFontSize
                            tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            tSize = tlabel.DesiredSize
                            ' The label is placed at the midpoint of the dimension, shifted a
                            ' tenth of its width left and its full height up.
                            SpanStartX = SpanStartX - (SpanStartX - SpanEndX) * 0.5 - tSize.Width * 0.1
                            SpanStartY = SpanStartY - (SpanStartY - SpanEndY) * 0.5 - tSize.Height * 1
                            Canvas.SetLeft(tlabel, SpanStartX)
                            Canvas.SetTop(tlabel, SpanStartY)
                            CanvasIn.Children.Add(tlabel)
                        End If
                    Else
                        SpanStartX = XCanvasIn(XZero)
                        SpanStartY = YCanvasIn(GutterTop)
                        ' The rounded corner ends a quarter Gutter × Sfac behind the face, e.g.
                        ' 0.5 × 0.25 × 2 = 0.25 with Sfac 2.
                        Qx = XCanvasIn(XZero - Gutter * 0.25 * Sfac)
                        Qy = YCanvasIn(GutterTop + Gutter)
                        SpanEndX = XCanvasIn(XZero - CurbOpening)
                        SpanEndY = YCanvasIn(GutterTop + Gutter * 0.75)
                        sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        ' The block rises on the curb face from GutterTop to 0.75 Gutter above it.
                        ' It then curves to the curb top a Gutter above GutterTop, runs back to
                        ' -CurbOpening, drops to GutterTop and closes along the opening top.
                        sData = sData + " V " + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                        sData = sData + " Q " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(Qy, CultureInfo.InvariantCulture) + "," + Convert.ToString(Qx, CultureInfo.InvariantCulture) + "," + Convert.ToString(Qy, CultureInfo.InvariantCulture)
                        sData = sData + " H " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                        sData = sData + " V " + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        sData = sData + " H " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture)
                        tPath.Data = Geometry.Parse(sData)
                        CanvasIn.Children.Add(tPath)
                        ' The depression dimension is shown only without water, with a positive
                        ' depression and not for type 2.
                        If (Not InCurrentCalc(InNo) Or Not SurfWaterOn) And DepthInl > 0 And Not Inltype(InNo) = 2 Then
                            tPath = New Path
                            tPath.Stroke = Brushes.Gray
                            tPath.StrokeThickness = 1
                            tPath.StrokeDashArray = LineDashArray
                            ' The dashed line joins the throat edge to the curb face at the
                            ' depressed depth.
                            SpanStartX = XCanvasIn(XZero + Throat)
                            SpanStartY = YCanvasIn(YZero + yOpening * Throat)
                            SpanEndX = XCanvasIn(XZero)
                            SpanEndY = YCanvasIn(YZero + DepthInl)
                            sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            tPath.Data = Geometry.Parse(sData)
                            CanvasIn.Children.Add(tPath)

                            'Dash arrow line in and at street surface
                            tPath = New Path
                            tPath.Stroke = Brushes.DodgerBlue
                            tPath.StrokeThickness = 1
                            tPath.Fill = Brushes.DodgerBlue
                            ' Extension lines run 40 units left from 10 units off the curb face.
                            ' The vertical dimension line is 10 units in from their far end and
                            ' stops 15 units short of each end.
                            SpanStartX = XCanvasIn(XZero) - 10
                            ' The first extension line is at the flowline and the second at the
                            ' depressed depth. The vertical dimension line is inset from them
                            ' toward the opening top.
                            SpanStartY = YCanvasIn(YZero)
                            sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                            SpanEndX = SpanStartX - 40
                            SpanEndY = SpanStartY
                            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            SpanStartY = YCanvasIn(YZero + DepthInl)
                            SpanEndY = SpanStartY
                            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            SpanStartX = SpanEndX + 10
                            SpanEndX = SpanStartX
                            SpanStartY = YCanvasIn(YZero) + 15
                            ' The vertical dimension line stops 15 units short of both the
                            ' flowline and the opening top. Dots mark the three levels instead of
                            ' arrowheads.
                            SpanEndY = YCanvasIn(YZero + DepthInl + ThroatHeight) - 15
                            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                            sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                            tPath.Data = Geometry.Parse(sData)
                            CanvasIn.Children.Add(tPath)
                            ' Dots 8 units across mark the flowline, the depressed depth and the
                            ' opening top.
                            Dt = 8
                            Dim tEllipse As Ellipse = New Ellipse()
                            tEllipse.Stroke = Brushes.DodgerBlue
                            tEllipse.Fill = Brushes.DodgerBlue
                            tEllipse.StrokeThickness = 1
                            SpanStartX = SpanStartX - Dt * 0.5
                            ' The dots share the x of the vertical dimension line, shifted left by
                            ' half a dot so each is centred on it.
                            SpanEndX = SpanStartX + Dt * 0.5
                            SpanStartY = YCanvasIn(YZero) - Dt * 0.5
                            SpanEndY = YCanvasIn(YZero) + Dt * 0.5
                            tEllipse.Height = Dt
                            tEllipse.Width = Dt
                            Canvas.SetLeft(tEllipse, SpanStartX)
                            Canvas.SetTop(tEllipse, SpanStartY)
                            CanvasIn.Children.Add(tEllipse)

                            tEllipse = New Ellipse()
                            tEllipse.Stroke = Brushes.DodgerBlue
                            tEllipse.Fill = Brushes.DodgerBlue
                            tEllipse.StrokeThickness = 1
                            SpanStartY = YCanvasIn(YZero + DepthInl) - Dt * 0.5
                            SpanEndY = YCanvasIn(YZero + DepthInl) + Dt * 0.5
                            tEllipse.Height = Dt
                            tEllipse.Width = Dt
                            Canvas.SetLeft(tEllipse, SpanStartX)
                            Canvas.SetTop(tEllipse, SpanStartY)
                            CanvasIn.Children.Add(tEllipse)

                            tEllipse = New Ellipse()
                            tEllipse.Stroke = Brushes.DodgerBlue
                            tEllipse.Fill = Brushes.DodgerBlue
                            tEllipse.StrokeThickness = 1
                            SpanStartY = YCanvasIn(YZero + DepthInl + ThroatHeight) - Dt * 0.5
                            SpanEndY = YCanvasIn(YZero + DepthInl + ThroatHeight) + Dt * 0.5
                            tEllipse.Height = Dt
                            tEllipse.Width = Dt
                            Canvas.SetLeft(tEllipse, SpanStartX)
                            Canvas.SetTop(tEllipse, SpanStartY)
                            CanvasIn.Children.Add(tEllipse)

                            'Depressed depth
                            tlabel = New Label()
                            ' The depression label uses InchmmFormat, while the throat label uses
                            ' the fixed "0.##" format. DepthInl is turned back to inches by
                            ' InchesPerFt.
                            tlabel.Content = Format(DepthInl * InchesPerFt, InchmmFormat) + " " + UnitIn
                            tlabel.Foreground = Brushes.DodgerBlue
                            tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                            tlabel.FontSize = DefaultFontSize
                            tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            tSize = tlabel.DesiredSize
                            ' Labels are right-aligned 50 units left of the curb face, centred on
                            ' their span.
                            SpanStartX = XCanvasIn(XZero) - 50 - tSize.Width
                            SpanStartY = YCanvasIn(YZero + DepthInl * 0.5) - tSize.Height * 0.5
                            Canvas.SetLeft(tlabel, SpanStartX)
                            Canvas.SetTop(tlabel, SpanStartY)
                            CanvasIn.Children.Add(tlabel)

                            tlabel = New Label()
                            tlabel.Content = Format(ThroatHeight * InchesPerFt, "0.##") + " " + UnitIn
                            tlabel.Foreground = Brushes.DodgerBlue

                            tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                            tlabel.FontSize = DefaultFontSize
                            tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            tSize = tlabel.DesiredSize

                            SpanStartX = XCanvasIn(XZero) - 50 - tSize.Width
                            ' The throat label is centred between the depressed depth and the
                            ' opening top, DepthInl + ThroatHeight / 2 above YZero.
                            SpanStartY = YCanvasIn(YZero + DepthInl + ThroatHeight * 0.5) - tSize.Height * 0.5
                            Canvas.SetLeft(tlabel, SpanStartX)
                            Canvas.SetTop(tlabel, SpanStartY)
                            CanvasIn.Children.Add(tlabel)
                        End If
                    End If

                    'Addlabel
                    tlabel = New Label()
                    ' The title names the throat shape for type 1 and uses GetInletName for types
                    ' 2 and 3.
                    If DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
                        tlabel.Content = "Inclined Throat Curb Inlet"
                    Else
                        If Inltype(InNo) = 1 Then
                            tlabel.Content = "Horizontal Throat Curb Inlet"
                        Else
                            tlabel.Content = StudioExpress.Inlets.GetInletName(Inltype(InNo)) + " Inlet"
                        End If
                    End If
                    ' InlSag = 1 marks an inlet in sag; any other value is treated as on grade.
                    If InlSag(InNo) = 1 Then
                        tlabel.Content = tlabel.Content & " In Sag"
                    Else
                        tlabel.Content = tlabel.Content & " On Grade"
                    End If
                    ' InLabel receives the same text as the title, including the In Sag or On
                    ' Grade suffix.
                    InLabel = tlabel.Content
                    tlabel.Foreground = Brushes.Gray
                    tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                    tlabel.FontSize = 16
                    tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    tSize = tlabel.DesiredSize
                    ' The title is centred horizontally at 11% of the canvas height, below the
                    ' header.
                    SpanStartX = CanvasIn.Width * 0.5
                    SpanStartY = CanvasIn.Height * 0.11
                    Canvas.SetLeft(tlabel, SpanStartX - tSize.Width * 0.5)
                    Canvas.SetTop(tlabel, SpanStartY - tSize.Height * 0.5)
                    CanvasIn.Children.Add(tlabel)
                Else
                    'Curb face
                    lPath = New Path
                    lPath.Stroke = Brushes.Gray
                    lPath.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                    lPath.StrokeThickness = 2
                    ' In the gutter view, the curb outline starts at the back of the curb top, a
                    ' Gutter above GutterTop, and runs toward the face.
                    SpanStartX = XCanvasIn(XZero - CurbOpening)
                    SpanStartY = YCanvasIn(GutterTop + Gutter)
                    sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

                    ' The curb top runs to a quarter Gutter (scaled by Sfac) short of the face,
                    ' then rounds down onto the face.
                    SpanEndX = XCanvasIn(XZero - Gutter * 0.25 * Sfac)
                    SpanEndY = SpanStartY
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    SpanEndY = YCanvasIn(GutterTop + Gutter * 0.75)
                    Qx = XCanvasIn(XZero)
                    Qy = YCanvasIn(GutterTop + Gutter)
                    SpanEndX = XCanvasIn(XZero)
                    sData = sData + " Q " + Convert.ToString(Qx, CultureInfo.InvariantCulture) + "," + Convert.ToString(Qy, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    If DepInl(InNo) > 0 Then
                        ' The curb face stops 0.2 Gutter above the flowline, where a rounded
                        ' corner turns onto the gutter slope.
                        SpanEndY = YCanvasIn(YZero + lGutterDepth + Gutter * 0.2)
                    Else
                        SpanEndY = YCanvasIn(YZero + Gutter * 0.2)
                    End If
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    ' The corner at the foot of the curb ends 0.2 Gutter × Sfac out on the gutter
                    ' slope Sw. With Gutter 0.5 and Sfac 2 that is 0.2 out and 0.0833 × 0.2 =
                    ' 0.0167 up.
                    SpanEndX = XCanvasIn(XZero + Gutter * 0.2 * Sfac)
                    Qx = XCanvasIn(XZero)
                    If DepInl(InNo) > 0 Then
                        Qy = YCanvasIn(YZero + lGutterDepth)
                        SpanEndY = YCanvasIn(YZero + lGutterDepth + Sw * Gutter * 0.2 * Sfac)
                    Else
                        Qy = YCanvasIn(YZero)
                        SpanEndY = YCanvasIn(YZero + Sw * Gutter * 0.2 * Sfac)
                    End If
                    sData = sData + " Q " + Convert.ToString(Qx, CultureInfo.InvariantCulture) + "," + Convert.ToString(Qy, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    'Line at Gutter Depression
                    If DepInl(InNo) > 0 Then
                        SpanEndX = XCanvasIn(XZero + Throat)
                        ' In the gutter view the throat edge stays at the inlet-view height. Since
                        ' the flowline is raised by lGutterDepth, the gutter still rises Sw ×
                        ' Throat across its width (Throat = InGw).
                        SpanEndY = YCanvasIn(YZero + DepInl(InNo) / InchesPerFt + InSx(InNo) * Throat)
                    Else
                        SpanEndX = XCanvasIn(XZero + Throat)
                        SpanEndY = YCanvasIn(YZero + InSw(InNo) * Throat)
                    End If
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    If DepInl(InNo) > 0 Then
                        ' The section is closed by dropping half a foot below the flowline at the
                        ' throat edge, then back to a joint a foot behind the curb face.
                        SpanEndY = YCanvasIn(YZero + lGutterDepth - 0.5 * SIFeetFactor)
                    Else
                        SpanEndY = YCanvasIn(YZero - 0.5 * SIFeetFactor)
                    End If
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    'Line to Curb Face
                    SpanEndX = XCanvasIn(XZero - 1 * SIFeetFactor)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    SpanEndY = YCanvasIn(GutterTop)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    'Back to Curb Face corner
                    SpanEndX = XCanvasIn(XZero - CurbOpening)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    'Up Face 
                    SpanEndY = YCanvasIn(GutterTop + Gutter)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    'Right to curb opening
                    SpanEndX = XCanvasIn(XZero - 1 * SIFeetFactor)
                    SpanEndY = YCanvasIn(GutterTop)
                    sData = sData + " M " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    'Up curb face 
                    SpanEndY = YCanvasIn(GutterTop + Gutter)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    'Slope under Gutter Depression
                    tPath = New Path
                    tPath.Stroke = Brushes.LightGray
                    tPath.Fill = Brushes.LightGray
                    ' A 10-unit stroke offset 5 units below the pavement line shades a band under
                    ' the slab.
                    tPath.StrokeThickness = 10
                    lPathStr = ""

                    ' The pavement line starts at the throat edge. The same points, 5 units lower,
                    ' are kept in lPathStr for the light band.
                    SpanEndX = XCanvasIn(XZero + Throat)
                    If DepInl(InNo) > 0 Then
                        'Get Sx along Throat * Sx Multiply across slope change for the depressed Gutter
                        SpanEndY = YCanvasIn(YZero + DepInl(InNo) / InchesPerFt + InSx(InNo) * Throat)
                    Else
                        SpanEndY = YCanvasIn(YZero + InSw(InNo) * Throat)
                    End If
                    sData = sData + " M " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    lPathStr = " M " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY + 5, CultureInfo.InvariantCulture)

                    ' The pavement ends at world x MaxXSurf, at the height given by the same
                    ' depressed or undepressed formula as in the inlet view.
                    SpanEndX = XCanvasIn(MaxXSurf)
                    If DepInl(InNo) > 0 Then
                        SpanEndY = YCanvasIn(YZero + DepInl(InNo) / InchesPerFt + InSx(InNo) * (MaxXSurf - XZero))
                    Else
                        SpanEndY = YCanvasIn(YZero + InSw(InNo) * Throat + InSx(InNo) * (MaxXSurf - (XZero + Throat)))
                    End If
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    lPathStr = lPathStr + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY + 5, CultureInfo.InvariantCulture)

                    ' The band is added before the outline so the gray pavement and curb lines are
                    ' drawn over it.
                    tPath.Data = Geometry.Parse(lPathStr)
                    CanvasIn.Children.Add(tPath)

                    lPath.Data = Geometry.Parse(sData)
                    CanvasIn.Children.Add(lPath)

                    tlabel = New Label()
                    ' The gutter-view title begins with "Upstream of" and the type name.
                    tlabel.Content = "Upstream of " + StudioExpress.Inlets.GetInletName(Inltype(InNo)) + " Inlet"
                    If InlSag(InNo) = 1 Then
                        tlabel.Content = tlabel.Content & " In Sag"
                    Else
                        ' On grade the title carries InGs as the longitudinal slope.
                        tlabel.Content = tlabel.Content & " @ " & Format(InGs(InNo), UnitFormat) & " " & UnitSlope & " Longitudinal Slope"
                    End If
                    InLabel = tlabel.Content
                    tlabel.Foreground = Brushes.Gray
                    tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                    tlabel.FontSize = 16
                    tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    tSize = tlabel.DesiredSize
                    SpanStartX = CanvasIn.Width * 0.5
                    SpanStartY = CanvasIn.Height * 0.11
                    Canvas.SetLeft(tlabel, SpanStartX - tSize.Width * 0.5)
                    Canvas.SetTop(tlabel, SpanStartY - tSize.Height * 0.5)
                    CanvasIn.Children.Add(tlabel)
                End If

                'Section toggles
                tb = New TextBlock()
                tb.Text = "Inlet"
                ' The Name values "Inlet" and "Gutter" identify the two captions.
                tb.Name = "Inlet"
                tb.ToolTip = "View Inlet Section"
                tb.Cursor = Cursors.Hand
                tb.IsHitTestVisible = True
                If InletView Then
                    tb.Foreground = Brushes.LightGray
                Else
                    tb.Foreground = Brushes.DarkGray
                End If
                tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                tb.FontSize = 24
                tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                tSize = tb.DesiredSize
                SpanStartX = CanvasIn.Width * 0.5
                ' Both captions share the line at 90% of the canvas height, below the drawing.
                SpanStartY = CanvasIn.Height * 0.9
                ' The Inlet caption ends 0.2 of its width left of centre. The Gutter caption below
                ' starts 0.2 of its width right of centre, reusing SpanStartX and SpanStartY so
                ' both share a line.
                Canvas.SetLeft(tb, SpanStartX - 1.2 * tSize.Width)
                Canvas.SetTop(tb, SpanStartY)
                CanvasIn.Children.Add(tb)

                tb = New TextBlock()
                tb.Text = "Gutter"
                tb.Name = "Gutter"
                tb.ToolTip = "View Gutter Section"
                tb.Cursor = Cursors.Hand
                tb.IsHitTestVisible = True
                If InletView Then
                    tb.Foreground = Brushes.DarkGray
                Else
                    tb.Foreground = Brushes.LightGray
                End If
                tb.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                tb.FontSize = 24
                tb.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                tSize = tb.DesiredSize
                Canvas.SetLeft(tb, SpanStartX + 0.2 * tSize.Width)
                Canvas.SetTop(tb, SpanStartY)
                CanvasIn.Children.Add(tb)

            ' The sag inlet is drawn symmetrically about XZero: two walls Gutter thick, a lid
            ' across them, optional ponding, a sump line and dimensions.
            Case 4  'Sag Inlet

                'Plot
                tPath = New Path
                tPath.Stroke = Brushes.Gray
                tPath.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))

                tPath.StrokeThickness = 2
                ' The left wall starts at its outer base, CurbOpening / 2 left of XZero, and rises
                ' to the throat top. With InL 8, CurbOpening is 3, so the outer face is at -1.5
                ' and the inner face at -1.0.
                SpanStartX = XCanvasIn(XZero - CurbOpening * 0.5)
                ' Each wall's outer base is raised Sx × Gutter so it follows the cross slope.
                SpanStartY = YCanvasIn(YZero + Sx * Gutter)
                sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                SpanEndX = SpanStartX
                ' The wall top is at ThroatHeight above the flowline. The wall then steps a Gutter
                ' inward and drops to the flowline on its inner face.
                SpanEndY = YCanvasIn(YZero + ThroatHeight)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(XZero - CurbOpening * 0.5 + Gutter)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndY = YCanvasIn(YZero)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                tPath.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(tPath)

                tPath = New Path
                tPath.Stroke = Brushes.Gray
                tPath.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                tPath.StrokeThickness = 2
                ' The right wall mirrors the left: outer face at +CurbOpening / 2, inner face a
                ' Gutter nearer XZero.
                SpanStartX = XCanvasIn(XZero + CurbOpening * 0.5)
                SpanStartY = YCanvasIn(YZero + Sx * Gutter)
                sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(YZero + ThroatHeight)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(XZero + CurbOpening * 0.5 - Gutter)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndY = YCanvasIn(YZero)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                tPath.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(tPath)

                ' Lid across both walls, Gutter thick, on top of the throat.
                tPath = New Path
                tPath.Stroke = Brushes.Gray
                tPath.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                tPath.StrokeThickness = 2
                SpanStartX = XCanvasIn(XZero - CurbOpening * 0.5)
                SpanStartY = YCanvasIn(YZero + ThroatHeight)
                sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(YZero + ThroatHeight + Gutter)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(XZero + CurbOpening * 0.5)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndY = SpanStartY
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                tPath.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(tPath)

                ' The sag and slotted views use a 0.02 ft threshold, lower than the 0.05 ft used
                ' for curb inlets.
                If InCurrentCalc(InNo) And SurfWaterOn And InletDepth(InNo, 0) > 0.02 * SIFeetFactor Then
                    hi = InletDepth(InNo, 0)
                    ' Width2 is the whole ponded width: a spread on each side plus the InL / 4
                    ' opening. A 5 ft spread with InL 8 gives 12 ft, drawn from -6 to +6 about
                    ' XZero.
                    Width2 = lInletSpread * 2 + InL(InNo) / 4

                    'Plot Sag Inlet Ponding
                    tPath = New Path
                    sData = ""
                    tPath.Stroke = Brushes.DodgerBlue
                    tPath.StrokeThickness = 1
                    tPath.Fill = Brushes.DodgerBlue
                    tPath.Opacity = 0.6
                    ' The ponding outline starts at the left end of the water surface, Width2 / 2
                    ' left of XZero at depth hi.
                    SpanStartX = XCanvasIn(XZero - Width2 * 0.5)
                    SpanStartY = YCanvasIn(YZero + hi)
                    sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = XCanvasIn(XZero + Width2 * 0.5)
                    SpanEndY = SpanStartY
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    ' The ponding base spans ±InL / 8, the inner wall faces, so the water narrows
                    ' into the opening.
                    SpanEndX = XCanvasIn(XZero + InL(InNo) / 8)
                    SpanEndY = YCanvasIn(YZero)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    SpanEndX = XCanvasIn(XZero - InL(InNo) / 8)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    tPath.Data = Geometry.Parse(sData)
                    CanvasIn.Children.Add(tPath)
                End If

                'Plot Sump
                tPath = New Path
                tPath = New Path
                If InCurrentCalc(InNo) And SurfWaterOn Then
                    ' The 6-unit stroke is centred 3 units below the pavement, so its upper edge
                    ' stays on the pavement line under the ponded water.
                    LWT = 3
                    ' With water shown, the sump line takes ChannelBrush and a 6-unit stroke.
                    tPath.Stroke = ChannelBrush
                    tPath.StrokeThickness = LWT * 2
                    ' The highlighted pavement runs twice the inlet spread beyond each inner wall
                    ' face, but never less than CurbOpening. A 5 ft spread draws 10 ft on each
                    ' side.
                    ThroatBottom = lInletSpread * 2
                    If ThroatBottom < CurbOpening Then ThroatBottom = CurbOpening
                Else
                    tPath.Stroke = Brushes.Gray
                    tPath.StrokeThickness = 2
                    LWT = 0
                    ' Without water the sump line runs one CurbOpening beyond each inner wall
                    ' face, drawn gray and 2 wide with no offset.
                    ThroatBottom = CurbOpening
                End If

                ' The sump line starts ThroatBottom beyond the left inner face, raised
                ' ThroatBottom × Sx. With a 10 ft run and Sx 0.02 it starts 0.2 above the flowline
                ' at x -11, for InL 8.
                SpanStartX = XCanvasIn(XZero - CurbOpening * 0.5 + Gutter - ThroatBottom)
                SpanStartY = YCanvasIn(YZero + ThroatBottom * Sx) + LWT
                sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(XZero - CurbOpening * 0.5 + Gutter)
                ' The middle segment runs at the flowline between the inner wall faces. LWT moves
                ' the whole line down by half its stroke.
                SpanEndY = YCanvasIn(YZero) + LWT
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(XZero + CurbOpening * 0.5 - Gutter)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(XZero + CurbOpening * 0.5 - Gutter + ThroatBottom)
                SpanEndY = SpanStartY
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                tPath.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(tPath)

                tlabel = New Label()
                ' The type 4 title always ends "In Sag". InlSag is not read here.
                tlabel.Content = StudioExpress.Inlets.GetInletName(Inltype(InNo)) + " Inlet In Sag"
                InLabel = tlabel.Content
                tlabel.Foreground = Brushes.Gray
                tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                tlabel.FontSize = 16
                tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                tSize = tlabel.DesiredSize
                SpanStartX = CanvasIn.Width * 0.5
                SpanStartY = CanvasIn.Height * 0.11
                Canvas.SetLeft(tlabel, SpanStartX - tSize.Width * 0.5)
                Canvas.SetTop(tlabel, SpanStartY - tSize.Height * 0.5)
                CanvasIn.Children.Add(tlabel)

                ' The dimensions use DimGray when water is shown and DodgerBlue otherwise; labels
                ' take the same colour from tPath.Stroke.
                tPath = New Path
                If InCurrentCalc(InNo) And SurfWaterOn Then
                    tPath.Stroke = Brushes.DimGray
                    tPath.Fill = Brushes.DimGray
                Else
                    tPath.Stroke = Brushes.DodgerBlue
                    tPath.Fill = Brushes.DodgerBlue
                End If
                ' hi is reused here as the height of the opening dimension. Example: throat 0.5
                ' and Gutter 0.5 put the threshold at 1.5, so a depth of 1.3 gives 1.55 and hi =
                ' 2.3, while a depth of 0.8 gives hi = 1.5.
                tPath.StrokeThickness = 1
                ' Dimensions sit two Gutters above the water when the water reaches within 1.5
                ' Gutters of the lid top, otherwise two Gutters above the throat.
                If InletDepth(InNo, 0) + Gutter * 0.5 >= ThroatHeight + Gutter * 2 And InCurrentCalc(InNo) And SurfWaterOn Then
                    hi = InletDepth(InNo, 0) + Gutter * 2
                Else
                    hi = ThroatHeight + Gutter * 2
                End If
                ' Extension lines rise on both inner wall faces from 5 units above the lid top to
                ' the dimension height hi.
                SpanStartX = XCanvasIn(XZero - CurbOpening * 0.5 + Gutter)
                SpanStartY = YCanvasIn(YZero + ThroatHeight + Gutter) - 5
                sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                SpanEndX = SpanStartX
                SpanEndY = YCanvasIn(YZero + hi)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanStartX = XCanvasIn(XZero + CurbOpening * 0.5 - Gutter)
                sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                SpanEndX = SpanStartX
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                'Inlet dimension
                SpanStartX = (XCanvasIn(XZero - CurbOpening * 0.5 + Gutter) + 5)
                SpanStartY = YCanvasIn(YZero + hi) + 5
                sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                SpanEndX = (XCanvasIn(XZero + CurbOpening * 0.5 - Gutter) - 5)
                SpanEndY = SpanStartY
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

                tlabel = New Label()
                ' The opening dimension shows InL / 4, the width drawn between the inner wall
                ' faces.
                tlabel.Content = Format(InL(InNo) / 4, UnitFormat) + " " + UnitFeet
                tlabel.Foreground = tPath.Stroke
                tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                tlabel.FontSize = DefaultFontSize
                tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                tSize = tlabel.DesiredSize
                ' The opening label is centred on XZero with its bottom at the hi level.
                SpanStartX = XCanvasIn(XZero) - tSize.Width * 0.5
                SpanStartY = YCanvasIn(YZero + hi) - tSize.Height
                Canvas.SetLeft(tlabel, SpanStartX)
                Canvas.SetTop(tlabel, SpanStartY)
                CanvasIn.Children.Add(tlabel)

                ' The throat height is dimensioned only when the water is not drawn.
                If Not InCurrentCalc(InNo) Or Not SurfWaterOn Then
                    ' The throat dimension is a vertical line at XZero. It extends 5 units past
                    ' the flowline and past the throat top, with heads on both ends.
                    SpanStartX = XCanvasIn(XZero)
                    SpanStartY = YCanvasIn(YZero) - 5
                    sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    SpanEndY = YCanvasIn(YZero + ThroatHeight) + 5
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                    DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

                    tlabel = New Label()
                    tlabel.Content = Format(ThroatHeight * InchesPerFt, "0.##") + " " + UnitIn
                    tlabel.Foreground = tPath.Stroke
                    tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    tlabel.FontSize = DefaultFontSize
                    tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    tSize = tlabel.DesiredSize
                    ' The throat-height label sits 5 units right of the line, centred halfway up
                    ' the throat.
                    SpanStartX = XCanvasIn(XZero) + 5
                    SpanStartY = YCanvasIn(YZero + ThroatHeight * 0.5) - tSize.Height * 0.5
                    Canvas.SetLeft(tlabel, SpanStartX)
                    Canvas.SetTop(tlabel, SpanStartY)
                    CanvasIn.Children.Add(tlabel)
                End If

                'Plot Inlet Top dimension
                'Dimension lines
                If InCurrentCalc(InNo) And SurfWaterOn Then
                    ' PondDepth holds the inlet depth so the extension lines start 5 units above
                    ' the water surface.
                    PondDepth = InletDepth(InNo, 0)

                    ' Each spread is measured outward from its inner wall face. Both labels share
                    ' the height set for the first one.
                    SpanStartX = XCanvasIn(XZero - CurbOpening * 0.5 + Gutter - lInletSpread)
                    SpanStartY = YCanvasIn(YZero + PondDepth) - 5
                    sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    SpanEndY = YCanvasIn(YZero + hi)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    ' The right spread's extension line is placed at the same distance out from
                    ' the right inner face.
                    SpanStartX = XCanvasIn(XZero + CurbOpening * 0.5 - Gutter + lInletSpread)
                    sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    ' Each spread dimension runs between its extension line and the inner wall
                    ' face, inset 5 units at both ends.
                    SpanStartX = (XCanvasIn(XZero - CurbOpening * 0.5 + Gutter - lInletSpread) + 5)
                    SpanStartY = YCanvasIn(YZero + hi) + 5
                    sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = (XCanvasIn(XZero - CurbOpening * 0.5 + Gutter) - 5)
                    SpanEndY = SpanStartY
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                    DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

                    SpanStartX = (XCanvasIn(XZero + CurbOpening * 0.5 - Gutter + lInletSpread) - 5)
                    sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = (XCanvasIn(XZero + CurbOpening * 0.5 - Gutter) + 5)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                    DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

                    tlabel = New Label()
                    ' Both spread labels show the same lInletSpread value, one centred over each
                    ' side.
                    tlabel.Content = Format(lInletSpread, UnitFormat) + " " + UnitFeet
                    tlabel.Foreground = tPath.Stroke
                    tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    tlabel.FontSize = DefaultFontSize
                    tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    tSize = tlabel.DesiredSize
                    SpanStartX = (XCanvasIn(XZero - CurbOpening * 0.5 + Gutter - lInletSpread * 0.5) - tSize.Width * 0.5)
                    SpanStartY = YCanvasIn(YZero + hi) - tSize.Height
                    Canvas.SetLeft(tlabel, SpanStartX)
                    Canvas.SetTop(tlabel, SpanStartY)
                    CanvasIn.Children.Add(tlabel)

                    tlabel = New Label()
                    tlabel.Content = Format(lInletSpread, UnitFormat) + " " + UnitFeet
                    tlabel.Foreground = tPath.Stroke
                    tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    tlabel.FontSize = DefaultFontSize
                    tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    tSize = tlabel.DesiredSize
                    SpanStartX = (XCanvasIn(XZero + CurbOpening * 0.5 - Gutter + lInletSpread * 0.5) - tSize.Width * 0.5)
                    ' The second label reuses SpanStartY from the first, so both sit at the same
                    ' height.
                    Canvas.SetLeft(tlabel, SpanStartX)
                    Canvas.SetTop(tlabel, SpanStartY)
                    CanvasIn.Children.Add(tlabel)
                End If
                ' This one path holds every dimension and extension line appended to sData from
                ' the sump onward, including the optional throat and spread dimensions. sData must
                ' not be reset in between, or earlier lines are lost.
                tPath.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(tPath)
            ' The slotted drain is drawn flat and centred on XZero: optional ponding and its
            ' spread dimension, a sump line, the slot bars and, without water, width dimensions.
            Case 5      'Slotted Drain
                ' The 0.02 ft threshold, scaled by SIFeetFactor, matches the sag inlet's
                ' threshold.
                If InCurrentCalc(InNo) And SurfWaterOn And InletDepth(InNo, 0) > 0.02 * SIFeetFactor Then
                    hi = InletDepth(InNo, 0)

                    'Plot Sag Inlet Ponding
                    tPath = New Path
                    sData = ""
                    tPath.Stroke = Brushes.DodgerBlue
                    tPath.StrokeThickness = 1
                    tPath.Fill = Brushes.DodgerBlue
                    tPath.Opacity = 0.6
                    ' The ponding top spans the whole spread centred on the drain. Its base
                    ' narrows to the slot width CurbOpening (InGw) at the flowline.
                    SpanStartX = XCanvasIn(XZero - lInletSpread * 0.5)
                    SpanStartY = YCanvasIn(YZero + hi)
                    sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = XCanvasIn(XZero + lInletSpread * 0.5)
                    SpanEndY = SpanStartY
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    SpanEndX = XCanvasIn(XZero + CurbOpening * 0.5)
                    SpanEndY = YCanvasIn(YZero)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    SpanEndX = XCanvasIn(XZero - CurbOpening * 0.5)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    sData = sData + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    tPath.Data = Geometry.Parse(sData)
                    CanvasIn.Children.Add(tPath)

                    'Plot Inlet top
                    tPath = New Path
                    tPath.Stroke = Brushes.DimGray
                    tPath.Fill = Brushes.DimGray
                    tPath.StrokeThickness = 1

                    'Dimension lines
                    lParm = hi + 0.33 * SIFeetFactor

                    ' Extension lines rise from 5 units above the water at each spread edge to the
                    ' dimension height.
                    SpanStartX = XCanvasIn(XZero - lInletSpread * 0.5)
                    SpanStartY = YCanvasIn(YZero + hi) - 5
                    sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    SpanEndY = YCanvasIn(YZero + lParm)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    SpanStartX = XCanvasIn(XZero + lInletSpread * 0.5)
                    sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    ' The dimension line is 5 units below lParm and inset 5 units at each end,
                    ' with heads on both ends.
                    SpanStartX = (XCanvasIn(XZero - lInletSpread * 0.5) + 5)
                    SpanStartY = YCanvasIn(YZero + lParm) + 5
                    sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = (XCanvasIn(XZero + lInletSpread * 0.5) - 5)
                    SpanEndY = SpanStartY
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                    DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
                    tPath.Data = Geometry.Parse(sData)
                    CanvasIn.Children.Add(tPath)

                    tlabel = New Label()
                    tlabel.Content = Format(lInletSpread, UnitFormat) + " " + UnitFeet
                    tlabel.Foreground = tPath.Stroke
                    tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    tlabel.FontSize = DefaultFontSize
                    tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    tSize = tlabel.DesiredSize
                    SpanStartX = (XCanvasIn(XZero) - tSize.Width * 0.5)
                    ' The label's bottom quarter overlaps the dimension line, since it is raised
                    ' by only 0.75 of its height.
                    SpanStartY = YCanvasIn(YZero + lParm) - tSize.Height * 0.75
                    Canvas.SetLeft(tlabel, SpanStartX)
                    Canvas.SetTop(tlabel, SpanStartY)
                    CanvasIn.Children.Add(tlabel)
                End If

                'Plot Sump
                tPath = New Path
                tPath = New Path
                If InCurrentCalc(InNo) And SurfWaterOn Then
                    ' LWT is half an inch in canvas units along y. With InchesPerFt = 12 and a
                    ' window 8 ft tall on a 400-unit canvas, 0.5 / 12 × 50 = 2.08, which CInt
                    ' rounds to 2. The stroke is 2 × LWT wide and its centre is moved LWT down, so
                    ' its upper edge lies on the pavement line.
                    LWT = CInt(0.5 / InchesPerFt * CanvasIn.Height / (yMax3 - yMin3))
                    ' With water shown, the sump line is LightGray and 2 × LWT wide.
                    tPath.Stroke = Brushes.LightGray
                    tPath.StrokeThickness = LWT * 2
                    ' ThroatTop is how far the sump line runs out on each side of the slot: the
                    ' inlet spread less CurbOpening, but never less than CurbOpening.
                    ThroatTop = lInletSpread - CurbOpening
                    If ThroatTop < CurbOpening Then ThroatTop = CurbOpening
                Else
                    tPath.Stroke = Brushes.Gray
                    tPath.StrokeThickness = 2
                    LWT = 0
                    ' Without water the sump line runs one CurbOpening beyond each side of the
                    ' slot.
                    ThroatTop = CurbOpening * 1
                End If

                ' Example: a 10 ft spread with InGw 2 gives ThroatTop 8. The line starts at x -9,
                ' raised 8 × Sx (0.16 for Sx 0.02), and runs down to the slot edge at -1.
                SpanStartX = XCanvasIn(XZero - CurbOpening * 0.5 - ThroatTop)
                SpanStartY = YCanvasIn(YZero + ThroatTop * InSx(InNo)) + LWT
                sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(XZero - CurbOpening * 0.5)
                SpanEndY = YCanvasIn(YZero) + LWT
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(XZero + CurbOpening * 0.5)
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(XZero + CurbOpening * 0.5 + ThroatTop)
                SpanEndY = SpanStartY
                sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                tPath.Data = Geometry.Parse(sData)
                CanvasIn.Children.Add(tPath)


                ' The same 11-strip split as the curb grate, but flat and centred on XZero.
                Width3 = GtW(InNo) / 11
                lParm = -2
                lPathStr = ""
                For SharedIndex = 1 To 6 Step 1
                    tPath = New Path
                    tPath.Stroke = Brushes.DimGray
                    tPath.StrokeThickness = 2
                    tPath.Fill = Brushes.DimGray
                    lParm = lParm + 2
                    ' The bars start at -GtW / 2, so the six bars on strips 0 to 10 span the grate
                    ' width centred on XZero.
                    SpanStartX = XCanvasIn(XZero - GtW(InNo) * 0.5 + lParm * Width3)
                    SpanStartY = YCanvasIn(YZero)
                    lPathStr = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = XCanvasIn(XZero - GtW(InNo) * 0.5 + lParm * Width3 + Width3)
                    SpanEndY = SpanStartY
                    lPathStr = lPathStr + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    ' Each bar is one inch deep below the flowline, drawn as a closed rectangle.
                    SpanEndY = YCanvasIn(YZero - 1 / InchesPerFt)
                    lPathStr = lPathStr + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    lPathStr = lPathStr + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                    lPathStr = lPathStr + " L " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    tPath.Data = Geometry.Parse(lPathStr)
                    CanvasIn.Children.Add(tPath)
                Next

                ' One path holds the flat lines across the grate top and one inch below it.
                tPath = New Path
                tPath.Stroke = Brushes.DimGray
                tPath.StrokeThickness = 2
                tPath.Fill = Brushes.DimGray
                SpanStartX = XCanvasIn(XZero - GtW(InNo) * 0.5)
                SpanStartY = YCanvasIn(YZero)
                lPathStr = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(XZero + GtW(InNo) * 0.5)
                SpanEndY = SpanStartY
                lPathStr = lPathStr + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                'Bottom throat line
                SpanStartX = XCanvasIn(XZero - GtW(InNo) * 0.5)
                SpanStartY = YCanvasIn(YZero - 1 / InchesPerFt)
                lPathStr = lPathStr + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                SpanEndX = XCanvasIn(XZero + GtW(InNo) * 0.5)
                SpanEndY = SpanStartY
                lPathStr = lPathStr + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                tPath.Data = Geometry.Parse(lPathStr)
                CanvasIn.Children.Add(tPath)

                ' With water shown, five flow arrows are drawn in the gaps. They run from 2 to 5
                ' inches below the flowline.
                If InCurrentCalc(InNo) And SurfWaterOn Then
                    tPath = New Path
                    lParm = -2
                    For SharedIndex = 1 To 5 Step 1
                        tPath = New Path
                        tPath.Stroke = Brushes.DodgerBlue
                        tPath.StrokeThickness = Width3 * 0.2 * CanvasIn.Width / (xMax3 - xMin3)
                        tPath.Fill = Brushes.DodgerBlue
                        tPath.Opacity = 0.6
                        lParm = lParm + 2
                        ' The arrow x is the centre of the gap after each bar, offset from -GtW /
                        ' 2 as for the bars.
                        SpanStartX = XCanvasIn((XZero - GtW(InNo) * 0.5 + lParm * Width3 + Width3 * 1.5))
                        SpanStartY = YCanvasIn(YZero - 2 / InchesPerFt)
                        sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX
                        SpanEndY = YCanvasIn(YZero - 5 / InchesPerFt)
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)
                        tPath.Data = Geometry.Parse(sData)
                        CanvasIn.Children.Add(tPath)
                    Next
                End If

                tPath = New Path
                ' Without water the drain width is dimensioned a third of a foot up. Throat is
                ' reused here as the dimension height, and no later code in this case reads it.
                If Not InCurrentCalc(InNo) Or Not SurfWaterOn Then
                    tPath.Stroke = Brushes.DodgerBlue
                    tPath.Fill = Brushes.DodgerBlue
                    tPath.StrokeThickness = 1
                    ' The grate-width dimension is drawn a third of a foot above the flowline.
                    ' Extension lines start 5 units above the flowline at ±GtW / 2.
                    Throat = 0.33 * SIFeetFactor
                    SpanStartX = XCanvasIn(XZero - GtW(InNo) * 0.5)
                    SpanStartY = YCanvasIn(YZero) - 5
                    sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    SpanEndY = YCanvasIn(YZero + Throat)
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    SpanStartX = XCanvasIn(XZero + GtW(InNo) * 0.5)
                    sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = SpanStartX
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    SpanStartX = (XCanvasIn((XZero - GtW(InNo) * 0.5)) + 5)
                    SpanStartY = YCanvasIn(YZero + Throat) + 5
                    sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    SpanEndX = (XCanvasIn((XZero + GtW(InNo) * 0.5)) - 5)
                    SpanEndY = SpanStartY
                    sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                    DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                    DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

                    tPath.Data = Geometry.Parse(sData)
                    CanvasIn.Children.Add(tPath)

                    tlabel = New Label()
                    ' The label shows GtW and is centred on XZero. It is raised 0.75 of its height
                    ' from the dimension line.
                    tlabel.Content = Format(GtW(InNo), UnitFormat) + " " + UnitFeet
                    tlabel.Foreground = tPath.Stroke
                    tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    tlabel.FontSize = DefaultFontSize
                    tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    tSize = tlabel.DesiredSize
                    SpanStartX = (XCanvasIn(XZero) - tSize.Width * 0.5)
                    SpanStartY = (YCanvasIn(YZero + Throat) - tSize.Height * 0.75)
                    Canvas.SetLeft(tlabel, SpanStartX)
                    Canvas.SetTop(tlabel, SpanStartY)
                    CanvasIn.Children.Add(tlabel)

                    ' A second dimension for InGw is added two-thirds of a foot up only when it
                    ' exceeds GtW.
                    If InGw(InNo) > GtW(InNo) Then
                        tPath = New Path
                        tPath.Stroke = Brushes.DodgerBlue
                        tPath.Fill = Brushes.DodgerBlue
                        tPath.StrokeThickness = 1
                        ' The second dimension uses two-thirds of a foot, clearing the GtW
                        ' dimension at one third.
                        Throat = 0.66 * SIFeetFactor
                        SpanStartX = XCanvasIn(XZero - InGw(InNo) * 0.5)
                        SpanStartY = YCanvasIn(YZero) - 5
                        sData = " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX
                        SpanEndY = YCanvasIn(YZero + Throat)
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                        SpanStartX = XCanvasIn(XZero + InGw(InNo) * 0.5)
                        sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        SpanEndX = SpanStartX
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                        SpanStartX = (XCanvasIn((XZero - InGw(InNo) * 0.5)) + 5)
                        SpanStartY = YCanvasIn(YZero + Throat) + 5
                        sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                        SpanEndX = (XCanvasIn((XZero + InGw(InNo) * 0.5)) - 5)
                        SpanEndY = SpanStartY
                        sData = sData + " L " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

                        DrawLineArrow(SpanStartX, SpanEndX, SpanStartY, SpanEndY)
                        DrawLineArrow(SpanEndX, SpanStartX, SpanEndY, SpanStartY)

                        tPath.Data = Geometry.Parse(sData)
                        CanvasIn.Children.Add(tPath)

                        tlabel = New Label()
                        tlabel.Content = Format(InGw(InNo), UnitFormat) + " " + UnitFeet
                        tlabel.Foreground = tPath.Stroke
                        tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        tlabel.FontSize = DefaultFontSize
                        tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        tSize = tlabel.DesiredSize
                        SpanStartX = (XCanvasIn(XZero) - tSize.Width * 0.5)
                        SpanStartY = (YCanvasIn(YZero + Throat) - tSize.Height * 0.75)
                        Canvas.SetLeft(tlabel, SpanStartX)
                        Canvas.SetTop(tlabel, SpanStartY)
                        CanvasIn.Children.Add(tlabel)
                    End If

                End If

                'Addlabel
                tlabel = New Label()
                ' The slotted title uses the type name and adds the longitudinal slope InGs unless
                ' InlSag is 1.
                tlabel.Content = StudioExpress.Inlets.GetInletName(Inltype(InNo)) + " Inlet"
                If InlSag(InNo) = 1 Then
                    tlabel.Content = tlabel.Content & " In Sag"
                Else
                    tlabel.Content = tlabel.Content & " @ " & Format(InGs(InNo), UnitFormat) & " " & UnitSlope & " Longitudinal Slope"
                End If
                InLabel = tlabel.Content
                tlabel.Foreground = Brushes.Gray
                tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                tlabel.FontSize = 16
                tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                tSize = tlabel.DesiredSize
                SpanStartX = CanvasIn.Width * 0.5
                SpanStartY = CanvasIn.Height * 0.11
                Canvas.SetLeft(tlabel, SpanStartX - tSize.Width * 0.5)
                Canvas.SetTop(tlabel, SpanStartY - tSize.Height * 0.5)
                CanvasIn.Children.Add(tlabel)

            ' Reached for type values outside 0–5. Type 0 already returned above, and these values
            ' skip the checks and the window setup.
            Case Else
                tlabel = New Label()
                ' "No Inlet" is also stored in InLabel, so an unknown type leaves that text rather
                ' than an empty title.
                tlabel.Content = "No Inlet"
                InLabel = tlabel.Content
                tlabel.Foreground = Brushes.Gray
                tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                tlabel.FontSize = 18
                tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                tSize = tlabel.DesiredSize
                SpanStartX = CanvasIn.Width * 0.5
                SpanStartY = CanvasIn.Height * 0.1
                Canvas.SetLeft(tlabel, SpanStartX - tSize.Width * 0.5)
                Canvas.SetTop(tlabel, SpanStartY - tSize.Height * 0.5)
                CanvasIn.Children.Add(tlabel)

                tlabel = New Label()
                ' The larger, lighter message is centred on the canvas.
                tlabel.Content = "Section View Not Available"
                tlabel.Foreground = Brushes.LightGray
                tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                tlabel.FontSize = 30
                tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                tSize = tlabel.DesiredSize
                SpanStartX = CanvasIn.Width * 0.5
                SpanStartY = CanvasIn.Height * 0.5
                Canvas.SetLeft(tlabel, SpanStartX - tSize.Width * 0.5)
                Canvas.SetTop(tlabel, SpanStartY - tSize.Height * 0.5)
                CanvasIn.Children.Add(tlabel)

        End Select

        'Header
        tlabel = New Label()
        ' The header reads the id, or "Inlet 3" when InId is empty, followed by the type name.
        If InId(InNo) = "" Then
            ' InNo.ToString gives the numeric index, e.g. "Inlet 3".
            lId1 = "Inlet " + InNo.ToString
        Else
            lId1 = InId(InNo)
        End If
        ' The type name from GetInletName is appended for every type, including the Case Else
        ' values.
        lId1 = lId1 + " - " + StudioExpress.Inlets.GetInletName(Inltype(InNo))
        ' Only types 1–3 have both sections, so only they name the one shown.
        Select Case Inltype(InNo)
            Case 1, 2, 3
                If InletView = True Then
                    lId1 = lId1 + " - Inlet Section"
                Else
                    lId1 = lId1 + " - Gutter Section"
                End If
        End Select
        tlabel.Content = lId1
        tlabel.Foreground = Brushes.DimGray
        tlabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        tlabel.FontSize = 20
        tlabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        tSize = tlabel.DesiredSize
        ' The header is centred horizontally, like the title and the toggles.
        SpanStartX = CanvasIn.Width * 0.5
        SpanStartY = CanvasIn.Height * 0.08
        Canvas.SetLeft(tlabel, SpanStartX - tSize.Width * 0.5)
        ' The header's bottom edge is at 8% of the height, just above the title centred at 11%.
        Canvas.SetTop(tlabel, SpanStartY - tSize.Height)
        CanvasIn.Children.Add(tlabel)

    End Sub

End Class
