' Draws a side profile of one bridge section's contraction scour onto the CanvasCh canvas, with
' elevation and depth axes, the water surface, the scoured and original channel bed, the bridge
' deck and a legend. PlotScourProfBr first derives plot extents from the section's invert, chord,
' water and scour values and snaps them to a tick grid. It sets the class-level extents (xMinS,
' xMaxS, yMinS, yMaxS) and steps (Scx, Scy) before any call to XCanvasCh or YCanvasCh. Each shape
' is built as a path-markup string in sData, parsed with Geometry.Parse and added to the canvas,
' so later additions paint over earlier ones. The water, bed and dimension drawings run only when
' ResultsAreCurrent is set, and they read the neighbouring sections Z - 1 and Z + 1 as well as Z.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class ReportViewer
    Inherits Window

    ''' <summary>
    ''' Redraws the profile for section SNo from scratch. It uses Z, X, Y, X1, Y1, X2, Y2, sData, Dy
    ''' and the axis fields, which are declared outside this method, so their values are shared with
    ''' the rest of the class.
    ''' </summary>
    Private Sub PlotScourProfBr(ByVal SNo As Integer)

        ' Clearing first means repeated calls, for instance for another section, never stack
        ' shapes from an earlier plot.
        CanvasCh.Children.Clear()

        ' Z is the shared field the section arrays are indexed by throughout; SaveZ keeps SNo so Z
        ' can be set back before the results block.
        Dim SaveZ As Integer = SNo
        Dim SaveX As Integer = SNo
        Z = SNo

        Dim WD As Single = 0.75
        Dim FontType As FontFamily
        Dim FormatF As String
        Dim ImHt As Integer

        Dim BeginZ As Integer
        Dim InvX As Boolean
        Dim InvZ As Boolean
        Dim Carry As Boolean

        Dim Lbl As Label
        Dim Sz As Size
        Dim Path1 As Path

        Dim FntSz As Double = 12

        Dim j, JJ, k As Integer
        Dim NoTics, NoXTicks, NoZTicks, Ht As Single
        Dim z1, z2, xx, zz As Single

        ' MaxScrDepth collects the deepest non-pier scour and MaxScrPier the deepest pier scour,
        ' so the vertical range can reach the combined case.
        Dim MaxScrDepth As Single = 0.0
        Dim MaxScrPier As Single = 0.0

        ' The sentinels let the comparisons below take the section's real values: yMinS starts far
        ' above any elevation and yMaxS at zero.
        yMinS = 1000000
        yMaxS = 0

        ' The horizontal data range covers only the bridge opening, from 0 to the section's bridge
        ' width.
        xMaxS = BrWid(Z) * 1.0
        xMinS = 0

        If ChInvEl(Z) < yMinS Then yMinS = ChInvEl(Z)
        ' Keeps the largest of the five abutment and bed scour depths for this section.
        If ScourDepthAbutL(Z) > MaxScrDepth Then MaxScrDepth = ScourDepthAbutL(Z)
        If ScourDepthBedLOB(Z) > MaxScrDepth Then MaxScrDepth = ScourDepthBedLOB(Z)
        If ScourDepthBedCh(Z) > MaxScrDepth Then MaxScrDepth = ScourDepthBedCh(Z)
        If ScourDepthBedROB(Z) > MaxScrDepth Then MaxScrDepth = ScourDepthBedROB(Z)
        If ScourDepthAbutR(Z) > MaxScrDepth Then MaxScrDepth = ScourDepthAbutR(Z)

        ' Pier scour is added on top of the largest other scour, and the sum lowers the plot
        ' floor. Example: invert 100, largest bed scour 3 and largest pier scour 5 give
        ' MaxScrDepth 8 and yMinS 92.
        For X = 1 To MaxPiers
            If ScourDepthPiers(X, Z) > MaxScrPier Then MaxScrPier = ScourDepthPiers(X, Z)
        Next X
        MaxScrDepth += MaxScrPier
        yMinS -= MaxScrDepth

        ' Leaves the cleared canvas empty when there is no width to plot, when the scour-lowered
        ' floor is zero or below, or for section 0.
        If xMaxS <= 0 Or yMinS <= 0 Or SNo = 0 Then Exit Sub

        ' The top of the data is the high chord, raised to HgUp only when results are current and
        ' HgUp is higher.
        If HCrdEl(SNo) > yMaxS Then yMaxS = HCrdEl(SNo)
        If ResultsAreCurrent And HgUp(SNo) > yMaxS Then yMaxS = HgUp(SNo)

        ' For values zero and up this rounds yMaxS to the next whole number above it: 105.3 gives
        ' Fix(106.3) - 105.3 = 0.7, so yMaxS becomes 106, and an exact 105 gives a difference of 1
        ' and also becomes 106. The first branch is taken only for negative fractions, where Fix
        ' rounds toward zero, e.g. -2.3 becomes -2.
        If Fix(yMaxS + 1) - yMaxS > 1 Then
            yMaxS = Fix(yMaxS)
        Else
            yMaxS = Fix(yMaxS + 1)
        End If

        ' yMinS is above zero here, so Fix truncates it downward, e.g. 92.6 becomes 92.
        yMinS = Fix(yMinS)

        ' After GetScx, Scx serves as the horizontal tick step for the rest of the method.
        Call GetScx(xMaxS, xMinS)
        ' Pads the range to whole ticks with spare ticks: bridge width 47 and Scx 10 give xMaxS (4
        ' + 2) x 10 = 60 and XTicks 6 + 2 = 8; since 8 x 10 >= 60, one more step is added, making
        ' xMaxS 70. xMaxS is recomputed from XTicks further down, so XTicks is what these lines
        ' pass on.
        xMaxS = (Fix(xMaxS / Scx) + 2) * Scx
        XTicks = Int(xMaxS / Scx) + 2
        If XTicks * Scx >= xMaxS Then xMaxS += Scx     'make sure extra x increment is added

        'set up elevation axis
        ImHt = 6

        ' In metric mode the axis starts at yMinS rounded by CInt (to nearest, ties to even);
        ' otherwise it starts one unit below the truncated yMinS, e.g. 92 gives 91.
        If GoMetric Then
            BeginZ = CInt(yMinS)
        Else
            BeginZ = Fix(yMinS) - 1
        End If

        ' The top is pushed 25% of the data span above yMaxS for headroom: yMinS 92 and yMaxS 106
        ' give 106 + 3.5 = 109.5, which CInt rounds to the even 110.
        Dim maxEL As Integer = CInt(yMaxS + (yMaxS - yMinS) * 0.25)

        ' A first guess at the major step splits the span into six rows: (110 - 91) / 6 = 3.17,
        ' truncated to 3.
        Scy = Fix((maxEL - BeginZ) / ImHt)
        Ht = Scy

        ' Snaps the step down to the first nonzero of the nearest lower multiple of 25, 20, 10, 5,
        ' 2 or 1, falling back to 0.5 when the guess is below 1. Example: a guess of 3 gives 0 for
        ' 25, 20, 10 and 5, then Fix(1.5) x 2 = 2; a guess of 47 gives 25.
        Ht = Fix(Scy / 25) * 25
        If Ht = 0 Then
            Ht = Fix(Scy / 20) * 20
            If Ht = 0 Then
                Ht = Fix(Scy / 10) * 10
                If Ht = 0 Then
                    Ht = Fix(Scy / 5) * 5
                    If Ht = 0 Then
                        Ht = Fix(Scy / 2) * 2
                        If Ht = 0 Then
                            Ht = Fix(Scy)
                            If Ht = 0 Then
                                Ht = 0.5
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Row count from the snapped step; assigning to Integer rounds halves to even, so (110 -
        ' 91) / 2 = 9.5 gives 10.
        ImHt = (maxEL - BeginZ) / Ht
        ' The two conditions are complementary, so the row count always moves by one. With BeginZ
        ' 91, step 2 and 10 rows, the top would be 111 >= 110, so ImHt drops to 9 and the top grid
        ' line sits at 109.
        If BeginZ + Ht * ImHt < maxEL Then
            ImHt += 1
        ElseIf BeginZ + Ht * ImHt >= maxEL Then
            ImHt -= 1
        End If

        ' From here on Scy holds the snapped major step rather than the first guess.
        Scy = Ht

        ' Nudges the bottom grid line toward yMinS by one step. If two steps still fit beneath
        ' yMinS, the axis starts one step higher with one row fewer. If the start is at or above
        ' yMinS, it moves one step lower with one row more. With 91, step 2 and yMinS 92, neither
        ' case applies.
        If BeginZ + Scy * 2 <= yMinS Then
            If Scy < 1 Then
                ' For the 0.5 step, 1 / Scy * Scy is 1, so the start moves by one whole unit and
                ' stays an Integer.
                BeginZ = CInt(BeginZ + (1 / Scy * Scy))
            Else
                BeginZ = CInt(BeginZ + Scy)
            End If
            ImHt -= 1
        ElseIf BeginZ >= yMinS Then
            If Scy < 1 Then
                BeginZ = CInt(BeginZ - (1 / Scy * Scy))
            Else
                BeginZ = CInt(BeginZ - Scy)
            End If
            ImHt += 1
        End If

        ' maxEL now marks the top grid line, BeginZ + Scy x ImHt, e.g. 91 + 2 x 9 = 109; the axis
        ' titles and the chart title are positioned from it.
        maxEL = CInt(BeginZ + Scy * ImHt)
        ' BeginX is the left end of the x axis; it is 0 because xMinS was set to 0 above.
        BeginX = CInt(xMinS)

        ' The world extents add margins around the grid. The top is 30% of the grid height above
        ' the grid, and the bottom expression reduces to BeginZ - 0.3 x Scy x ImHt, room that the
        ' legend row uses. Example: 9 rows of 2 from 91 give yMaxS 114.4 and yMinS 85.6.
        yMaxS = BeginZ + 1.3 * (Scy * ImHt)
        yMinS = BeginZ - 0.15 * ((BeginZ + 2 * (Scy * ImHt)) - BeginZ)

        ' xMaxS must be computed before xMinS changes, since it reads the unshifted value. With
        ' Scx 10 and 8 ticks the grid is 80 wide, so xMaxS = 94 and xMinS = -14, leaving margins
        ' for elevation labels on the left and depth labels on the right.
        xMaxS = xMinS + 1.175 * (Scx * XTicks)
        xMinS -= 0.175 * (Scx * XTicks)

        ' Light gray minor grid: horizontal lines subdividing every major row.
        Dim WaterProfile As New Path
        sData = ""

        WaterProfile.Stroke = Brushes.LightGray
        WaterProfile.StrokeThickness = 1
        WaterProfile.IsHitTestVisible = False

        ' Minor divisions per major step: twice the step, halved when above 10, then capped at 5
        ' when 10 or more. Steps 0.5, 1, 2 and 4 give 1, 2, 4 and 8; steps 5 and 10 give 5; a step
        ' of 25 gives 50, then 25, then 5. NoTics also sets the scour dimension threshold further
        ' down.
        NoTics = CInt(Scy * 2)
        If NoTics > 10 Then
            NoTics /= 2
        End If
        If NoTics >= 10 Then NoTics = 5

        ' Every horizontal grid line spans from the axis start to the last x tick.
        X1 = XCanvasCh(BeginX)
        X2 = XCanvasCh(BeginX + XTicks * Scx)

        ' z1 starts at the row index and climbs by 1 / NoTics, so with 4 divisions row 0 gets
        ' lines at 0.25, 0.5, 0.75 and 1.0 of a step; the last coincides with the next major line.
        For X = 0 To ImHt - 1
            z1 = X
            For Y = 1 To NoTics
                z1 += 1 / NoTics
                Y1 = YCanvasCh(BeginZ + z1 * Scy)
                Y2 = Y1
                ' Coordinates are written with InvariantCulture so the decimal point stays a dot;
                ' a comma decimal separator would collide with the commas that separate x and y in
                ' the markup Geometry.Parse reads.
                sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next Y
        Next X
        WaterProfile.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(WaterProfile)

        ' Vertical grid lines and x labels, one per tick from 0 to XTicks.
        Dim Path As New Path
        ' The bridge's left face is drawn two ticks right of the axis start, and labels are
        ' distances from that face: with Scx 10, the first two ticks read -20 and -10 and the face
        ' reads 0.
        Dim SaveBeginX As Integer = CInt(BeginX + Scx * 2)
        sData = ""

        Path.Stroke = Brushes.DarkSlateGray
        Path.StrokeThickness = 1
        Path.IsHitTestVisible = False

        For X = 0 To XTicks
            X1 = XCanvasCh(BeginX + X * Scx)
            ' Each vertical line starts 1% of the canvas height past the bottom grid line, leaving
            ' a stub whose end is where the tick's label is placed, and ends at the top grid line.
            Y1 = YCanvasCh(BeginZ) + 0.01 * CanvasCh.Height
            X2 = X1
            Y2 = YCanvasCh(maxEL)
            sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' lbl and Lbl are the same local, since Visual Basic names are not case-sensitive.
            lbl = New Label
            lbl.IsHitTestVisible = False
            ' Ht is reused here to hold the tick's label value.
            Ht = BeginX + X * Scx - SaveBeginX
            ' Steps below 1 get one decimal, so ticks such as 0.5 apart stay distinct.
            If Scx >= 1 Then
                lbl.Content = Format(Ht, "0")
            Else
                lbl.Content = Format(Ht, "0.0")
            End If
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = FntSz
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Sz = lbl.DesiredSize
            ' Measuring with unlimited space fills DesiredSize, so the label can be centred on its
            ' tick before layout runs.
            Canvas.SetLeft(lbl, X1 - 0.5 * Sz.Width)
            Canvas.SetTop(lbl, Y1)
            CanvasCh.Children.Add(lbl)
        Next X
        Path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(Path)

        ' The x axis title sits under the last tick, 1.1 label heights below the bottom grid line.
        Lbl = New Label
        Lbl.IsHitTestVisible = False
        Lbl.Content = "X (" & UnitFeet & ")"
        Lbl.Foreground = Brushes.Black
        Lbl.FontFamily = New FontFamily("Arial")
        Lbl.FontSize = FntSz
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Sz = Lbl.DesiredSize
        X1 = XCanvasCh(BeginX + XTicks * Scx * 1)
        Y1 = YCanvasCh(BeginZ)
        Canvas.SetLeft(Lbl, X1 - 0.5 * Sz.Width)
        Canvas.SetTop(Lbl, Y1 + 1.1 * Sz.Height)
        CanvasCh.Children.Add(Lbl)

        'set up Y ticks
        Dim Path4 As New Path
        sData = ""

        Path4.Stroke = Brushes.DarkSlateGray
        Path4.StrokeThickness = 1
        Path4.IsHitTestVisible = False

        ' Major horizontal grid lines overhang the grid by 1% of the canvas width at each side.
        ' Each line has an elevation label on the left and a depth label on the right.
        For j = 0 To ImHt
            X1 = XCanvasCh(BeginX) - 0.01 * CanvasCh.Width
            X2 = XCanvasCh(BeginX + XTicks * Scx) + 0.01 * CanvasCh.Width
            Y1 = YCanvasCh(BeginZ + j * Scy)
            Y2 = Y1
            sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            lbl = New Label
            ' Fix(value x 100) / 100 truncates to two decimals before UnitFormat is applied.
            lbl.Content = Format(Fix((BeginZ + j * Scy) * 100) / 100, UnitFormat)
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = FntSz
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Sz = lbl.DesiredSize
            Canvas.SetLeft(lbl, X1 - 1.2 * Sz.Width)
            Canvas.SetTop(lbl, Y1 - 0.5 * Sz.Height)
            CanvasCh.Children.Add(lbl)

            lbl = New Label
            lbl.IsHitTestVisible = False
            ' Depth is the grid elevation minus this section's channel invert, so lines below the
            ' invert read negative: elevation 93 with invert 100 reads -7.
            lbl.Content = Format(Fix((BeginZ + j * Scy) * 100) / 100 - ChInvEl(SNo), UnitFormat)
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New FontFamily("Arial")
            lbl.FontSize = FntSz
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Sz = lbl.DesiredSize
            ' Right labels start 1% of the canvas width beyond the right overhang and are centred
            ' on the line.
            Canvas.SetLeft(lbl, X2 + 0.01 * CanvasCh.Width)
            Canvas.SetTop(lbl, Y1 - 0.5 * Sz.Height)
            CanvasCh.Children.Add(lbl)
        Next j
        Path4.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(Path4)

        'label y axis
        Lbl = New Label
        Lbl.IsHitTestVisible = False
        ' Column titles sit 1.5 label heights above the top grid line: elevation at the left edge,
        ' depth at the right.
        Lbl.Content = "Elev (" & UnitFeet & ")"
        Lbl.Foreground = Brushes.Black
        Lbl.FontFamily = New FontFamily("Arial")
        Lbl.FontSize = FntSz
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Sz = Lbl.DesiredSize
        X1 = XCanvasCh(BeginX) - 0.01 * CanvasCh.Width
        Y1 = YCanvasCh(maxEL)
        Canvas.SetLeft(Lbl, X1 - 1.1 * Sz.Width)
        Canvas.SetTop(Lbl, Y1 - 1.5 * Sz.Height)
        CanvasCh.Children.Add(Lbl)

        Lbl = New Label
        Lbl.IsHitTestVisible = False
        Lbl.Content = "Depth (" & UnitFeet & ")"
        Lbl.Foreground = Brushes.Black
        Lbl.FontFamily = New FontFamily("Arial")
        Lbl.FontSize = FntSz
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Sz = Lbl.DesiredSize
        X1 = XCanvasCh(BeginX + XTicks * Scx)
        Y1 = YCanvasCh(maxEL)
        Canvas.SetLeft(Lbl, X1 - 0 * Sz.Width)
        Canvas.SetTop(Lbl, Y1 - 1.5 * Sz.Height)
        CanvasCh.Children.Add(Lbl)

        Lbl = New Label
        Lbl.IsHitTestVisible = False
        Lbl.Content = " Contraction Scour Profile @ Section " + SNo.ToString
        ' The section identifier is appended only when it is not empty.
        If SecId(SNo) <> "" Then
            Lbl.Content &= " - " & SecId(SNo)
        End If

        Dim RivSta As Single = RiverSta(SNo)
        Dim Stat As Integer = CInt(Fix(RivSta / 100))
        Dim StaFt As Single = RivSta - (Stat * 100)

        ' The title is larger, bold and gray, centred over the middle of the x axis.
        Lbl.Foreground = Brushes.Gray
        Lbl.FontFamily = New FontFamily("Arial Bold")
        Lbl.FontSize = 18
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Sz = Lbl.DesiredSize
        X1 = XCanvasCh(CSng(BeginX + XTicks * Scx * 0.5))
        Y1 = YCanvasCh(maxEL)
        Canvas.SetLeft(Lbl, X1 - 0.5 * Sz.Width)
        Canvas.SetTop(Lbl, Y1 - 1.5 * Sz.Height)
        CanvasCh.Children.Add(Lbl)

        ' Z is set back to the section number before the results drawings index Z, Z - 1 and Z +
        ' 1.
        Z = SaveZ
        ' This block is skipped unless ResultsAreCurrent is set; the deck and legend below are
        ' drawn either way.
        If ResultsAreCurrent Then

            '<---------------------------------- begin water --------------------------------->
            sData = ""
            ' One semi-transparent shape covers the water: the approach surface, the profile
            ' through the opening, the exit surface, and a return along the bed through the scour
            ' hole.
            Dim Water As New Path
            Water.Opacity = 0.6
            Water.Stroke = HGLBrush
            Water.Fill = HGLBrush

            ' xr, ybank, ySRBank and racuv are scratch values for curve points; ybank and racuv
            ' are sometimes given x values, so read each use from its assignment, not from its
            ' name.
            Dim SkewBack1, xr, ybank, ySRBank, racuv, Ratio As Single
            Dim SkewFwd1 As Single

            ' Length of the left approach: the station gap to the previous section minus half the
            ' bridge width, clamped to between 0 and two ticks so it fits the space left of the
            ' face. Example: stations 1000 and 1060, width 40 and Scx 10 give 40, clamped to 20.
            SkewBack1 = CSng((RiverSta(Z) - RiverSta(Z - 1)) - BrWid(Z) * 0.5)
            If SkewBack1 < 0 Then SkewBack1 = 0
            If SkewBack1 > Scx * 2 Then SkewBack1 = Scx * 2

            ' X1 and Y1 keep this start point for the whole water shape; only X2 and Y2 change
            ' until the closing line returns here.
            X1 = XCanvasCh(SaveBeginX - (SkewBack1))
            Y1 = YCanvasCh(ChHGL(Z - 1))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            ' Cubic curve from the previous section's ChHGL level to HgDn at the left face. Both
            ' control points sit one tick left of the face, the first at the ChHGL level and the
            ' second at the HgDn level, so the surface leaves and arrives level.
            ySRBank = CSng(YCanvasCh(ChHGL(Z - 1)))
            xr = CSng(XCanvasCh(SaveBeginX - Scx))
            ybank = CSng(YCanvasCh(HgDn(Z)))
            racuv = xr
            X2 = XCanvasCh(SaveBeginX)
            Y2 = ybank
            sData &= " C " & Convert.ToString(xr, CultureInfo.InvariantCulture) & "," & Convert.ToString(ySRBank, CultureInfo.InvariantCulture) & "," & Convert.ToString(racuv, CultureInfo.InvariantCulture) & "," & Convert.ToString(ybank, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Four cases set how the surface crosses the opening from HgDn at the left face to
            ' HgUp at the right face, by where each sits against the low chord LCrdEl and the high
            ' chord HCrdEl. This first case is HgDn below the low chord with HgUp at or above it.
            If HgDn(Z) < LCrdEl(Z) And HgUp(Z) >= LCrdEl(Z) Then

                ' Smooth S curve to the low chord at the right face; it reflects the previous
                ' control point and uses its own control at 75% of the width at the HgDn level.
                ySRBank = CSng(YCanvasCh(HgDn(Z)))
                xr = CSng(XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.75))

                Y2 = YCanvasCh(LCrdEl(Z))
                X2 = XCanvasCh(SaveBeginX + BrWid(Z))
                sData &= " S " & Convert.ToString(xr, CultureInfo.InvariantCulture) & "," & Convert.ToString(ySRBank, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


                ' When HgUp tops the high chord, the outline climbs the right face to the deck
                ' top. It then runs left past the left face by the overtopping depth scaled by the
                ' canvas width-to-height ratio, and curves to HgUp at 15% of the width.
                If HgUp(Z) > HCrdEl(Z) Then
                    X2 = XCanvasCh(SaveBeginX + BrWid(Z))
                    Y2 = YCanvasCh(HCrdEl(Z))
                    sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    X2 = XCanvasCh(SaveBeginX - (HgUp(Z) - HCrdEl(Z)) * CanvasCh.ActualWidth / CanvasCh.ActualHeight)
                    sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    ySRBank = CSng(YCanvasCh(HgUp(Z)))
                    xr = CSng(X2)

                    X2 = XCanvasCh(SaveBeginX + (BrWid(Z) * 0.15))
                    Y2 = YCanvasCh(HgUp(Z))
                    sData &= " S " & Convert.ToString(xr, CultureInfo.InvariantCulture) & "," & Convert.ToString(ySRBank, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End If

                ' This case ends at HgUp on the right face, where the exit curve begins.
                X2 = XCanvasCh(SaveBeginX + BrWid(Z))
                Y2 = YCanvasCh(HgUp(Z))
                sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ElseIf HgUp(Z) <= HCrdEl(Z) Then
                ' HgUp is at or under the high chord and the first case did not apply: one cubic
                ' runs from HgDn to HgUp, with both control points at mid-width, at the HgDn and
                ' HgUp levels.
                ySRBank = CSng(YCanvasCh(HgDn(Z)))
                xr = CSng(XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.5))
                racuv = CSng(YCanvasCh(HgUp(Z)))

                ' ybank takes an x value here; it is the second control point's x, and racuv is
                ' its y.
                ybank = xr

                Y2 = YCanvasCh(HgUp(Z))
                X2 = XCanvasCh(SaveBeginX + BrWid(Z))
                sData &= " C " & Convert.ToString(xr, CultureInfo.InvariantCulture) & "," & Convert.ToString(ySRBank, CultureInfo.InvariantCulture) & "," & Convert.ToString(ybank, CultureInfo.InvariantCulture) & "," & Convert.ToString(racuv, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            ElseIf HgDn(Z) > HCrdEl(Z) And HgUp(Z) > HCrdEl(Z) Then

                ' Reached when both HgDn and HgUp are above the high chord; drawn with the same
                ' mid-width curve as the case before.
                ySRBank = CSng(YCanvasCh(HgDn(Z)))
                xr = CSng(XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.5))
                racuv = CSng(YCanvasCh(HgUp(Z)))

                ybank = xr

                Y2 = YCanvasCh(HgUp(Z))
                X2 = XCanvasCh(SaveBeginX + BrWid(Z))
                sData &= " C " & Convert.ToString(xr, CultureInfo.InvariantCulture) & "," & Convert.ToString(ySRBank, CultureInfo.InvariantCulture) & "," & Convert.ToString(ybank, CultureInfo.InvariantCulture) & "," & Convert.ToString(racuv, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ElseIf HgDn(Z) >= LCrdEl(Z) And HgDn(Z) <= HCrdEl(Z) And HgUp(Z) >= LCrdEl(Z) Then
                ' Reached only with HgUp above the high chord, since the earlier case takes HgUp
                ' at or under it, and with HgDn between the chords. A straight run across the
                ' opening at the HgDn level reaches the right face, followed by the same
                ' overtopping outline as the first case.
                Y2 = YCanvasCh(HgDn(Z))
                X2 = XCanvasCh(SaveBeginX + BrWid(Z))
                sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                If HgUp(Z) > HCrdEl(Z) Then
                    X2 = XCanvasCh(SaveBeginX + BrWid(Z))
                    Y2 = YCanvasCh(HCrdEl(Z))
                    sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    X2 = XCanvasCh(SaveBeginX - (HgUp(Z) - HCrdEl(Z)) * CanvasCh.ActualWidth / CanvasCh.ActualHeight)
                    sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    ySRBank = CSng(YCanvasCh(HgUp(Z)))
                    xr = CSng(X2)

                    X2 = XCanvasCh(SaveBeginX + (BrWid(Z) * 0.15))
                    Y2 = YCanvasCh(HgUp(Z))
                    sData &= " S " & Convert.ToString(xr, CultureInfo.InvariantCulture) & "," & Convert.ToString(ySRBank, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                End If

                X2 = XCanvasCh(SaveBeginX + BrWid(Z))
                Y2 = YCanvasCh(HgUp(Z))
                sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            End If

            ' Exit surface: SkewFwd1 is the station gap to the next section minus half the bridge
            ' width, clamped like SkewBack1. A cubic runs from HgUp at the right face to the next
            ' section's ChHGL level, with both controls halfway, so it leaves and arrives level.
            Dim SkewFwdX As Single = SaveBeginX + BrWid(Z)
            SkewFwd1 = CSng((RiverSta(Z + 1) - RiverSta(Z) - BrWid(Z) * 0.5))
            If SkewFwd1 < 0 Then SkewFwd1 = 0
            If SkewFwd1 > Scx * 2 Then SkewFwd1 = Scx * 2
            ySRBank = CSng(YCanvasCh(HgUp(Z)))
            xr = CSng(XCanvasCh(SkewFwdX + SkewFwd1 * 0.5))
            racuv = CSng(YCanvasCh(ChHGL(Z + 1)))
            ybank = xr
            X2 = XCanvasCh(SkewFwdX + SkewFwd1)
            Y2 = racuv

            sData &= " C " & Convert.ToString(xr, CultureInfo.InvariantCulture) & "," & Convert.ToString(ySRBank, CultureInfo.InvariantCulture) & "," & Convert.ToString(ybank, CultureInfo.InvariantCulture) & "," & Convert.ToString(racuv, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Drops to the next section's invert, then runs back along the bed to this section's
            ' invert at the right face.
            Y2 = YCanvasCh(ChInvEl(Z + 1))
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(SaveBeginX + BrWid(Z))
            Y2 = YCanvasCh(ChInvEl(Z))
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Cubic from the invert at the right face down to the scour bottom, ChInvEl minus
            ' ScourDepthBedCh, at 15.4% of the width. Control points at 65.4% of the width, at
            ' invert and scour levels, shape the hole's slope.
            ySRBank = CSng(YCanvasCh(ChInvEl(Z)))
            xr = CSng(XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.654))
            racuv = CSng(YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z)))
            ybank = xr
            X2 = XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.154)
            Y2 = YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z))
            sData &= " C " & Convert.ToString(xr, CultureInfo.InvariantCulture) & "," & Convert.ToString(ySRBank, CultureInfo.InvariantCulture) & "," & Convert.ToString(ybank, CultureInfo.InvariantCulture) & "," & Convert.ToString(racuv, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Cubic back up from the scour bottom to the invert at the left end of the approach,
            ' with both control points halfway along the approach.
            xr = CSng(XCanvasCh(SaveBeginX - (SkewBack1) * 0.5))
            ySRBank = CSng(YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z)))
            ybank = xr
            racuv = CSng(YCanvasCh(ChInvEl(Z)))
            X2 = XCanvasCh(SaveBeginX - (SkewBack1))
            Y2 = YCanvasCh(ChInvEl(Z))
            sData &= " C " & Convert.ToString(xr, CultureInfo.InvariantCulture) & "," & Convert.ToString(ySRBank, CultureInfo.InvariantCulture) & "," & Convert.ToString(ybank, CultureInfo.InvariantCulture) & "," & Convert.ToString(racuv, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Closes the shape back to the start, still held in X1 and Y1.
            sData &= " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            Water.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(Water)

            '<---------------------------------- end water --------------------------------->


            '<---------------------------------- begin scour bed --------------------------------->
            sData = ""
            ' Scour bed shape: a filled block up to the bed, with the same two scour-hole curves
            ' along its top, so bed and water meet along the hole outline.
            Dim ChBed As New Path

            ChBed.Opacity = 0.7
            ChBed.Stroke = ChannelBottomBrush
            ChBed.Fill = ChannelBottomBrush
            ' The tooltip shows D50 with up to four decimals in UnitInch.
            ChBed.ToolTip = "Bed Material, D50 = " & Format(ScourD50(Z), "0.####") & " (" & UnitInch & ")"

            X1 = XCanvasCh(SaveBeginX - (SkewBack1))
            Y1 = YCanvasCh(ChInvEl(Z))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            X2 = X1
            ' The block's lower edge sits 1 pixel from the bottom grid line's canvas y and runs
            ' from the left approach end to the right exit end.
            Y2 = YCanvasCh(BeginZ) - 1
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(SaveBeginX + BrWid(Z) + SkewFwd1)
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Up to the next section's invert, then back to this section's invert at the right
            ' face, where the two hole curves from the water shape are repeated.
            Y2 = YCanvasCh(ChInvEl(Z + 1))
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(SaveBeginX + BrWid(Z))
            Y2 = YCanvasCh(ChInvEl(Z))
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ySRBank = CSng(YCanvasCh(ChInvEl(Z)))
            xr = CSng(XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.654))
            racuv = CSng(YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z)))
            ybank = xr
            X2 = XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.154)
            Y2 = YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z))
            sData &= " C " & Convert.ToString(xr, CultureInfo.InvariantCulture) & "," & Convert.ToString(ySRBank, CultureInfo.InvariantCulture) & "," & Convert.ToString(ybank, CultureInfo.InvariantCulture) & "," & Convert.ToString(racuv, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            xr = CSng(XCanvasCh(SaveBeginX - (SkewBack1) * 0.5))
            ySRBank = CSng(YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z)))
            ybank = xr
            racuv = CSng(YCanvasCh(ChInvEl(Z)))
            X2 = XCanvasCh(SaveBeginX - (SkewBack1))
            Y2 = YCanvasCh(ChInvEl(Z))
            sData &= " C " & Convert.ToString(xr, CultureInfo.InvariantCulture) & "," & Convert.ToString(ySRBank, CultureInfo.InvariantCulture) & "," & Convert.ToString(ybank, CultureInfo.InvariantCulture) & "," & Convert.ToString(racuv, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


            ChBed.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(ChBed)
            '<---------------------------------- end scour bed --------------------------------->

            '<---------------------------------- begin original bed line --------------------------------->
            sData = ""
            ' Dashed original bed: flat at this section's invert from the left approach end across
            ' the opening, then sloping to the next section's invert at the exit end.
            ChBed = New Path
            ChBed.Stroke = LineColor
            ChBed.StrokeThickness = 2
            ' LineColor and LineDashArray also style the legend sample below, so the line and its
            ' legend match.
            ChBed.StrokeDashArray = LineDashArray

            X1 = XCanvasCh(SaveBeginX - (SkewBack1))
            Y1 = YCanvasCh(ChInvEl(Z))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(SaveBeginX)
            Y2 = Y1
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(SaveBeginX + BrWid(Z))
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(SaveBeginX + BrWid(Z) + SkewFwd1)
            Y2 = YCanvasCh(ChInvEl(Z + 1))
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            ChBed.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(ChBed)
            '<---------------------------------- end original bed line --------------------------------->
            ChBed = New Path

            ' The channel scour dimension is drawn only when the scour is at least 2 / NoTics;
            ' with NoTics 4 that is 0.5.
            If ScourDepthBedCh(Z) >= 2 / NoTics Then
                ChBed.Stroke = Brushes.Black
                ChBed.Fill = Brushes.Black
                ChBed.StrokeThickness = 1
                X1 = XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.154)
                ' The leader runs from 5 pixels off the invert to 4 pixels off the scour bottom,
                ' at 15.4% of the width, where the hole curve reaches full scour depth.
                Y1 = YCanvasCh(ChInvEl(Z)) + 5
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                X2 = X1
                Y2 = YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z)) - 4

                sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                ' DrawLineArrow takes both x values, then both y values, and is called once for
                ' each direction of the leader.
                DrawLineArrow(X1, X2, Y1, Y2)
                DrawLineArrow(X2, X1, Y2, Y1)

                ChBed.Data = Geometry.Parse(sData)
                Lbl = New Label
                Lbl.Content = Format(ScourDepthBedCh(Z), UnitFormat) & " (" & UnitFeet & ")"
                Lbl.Foreground = Brushes.Black
                Lbl.FontFamily = New FontFamily("Arial")
                Lbl.FontSize = FntSz
                Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Sz = Lbl.DesiredSize

                ' The leader and its label are added only when the leader's pixel length plus the
                ' 9 pixel inset exceeds the label height; the arrowheads are requested before this
                ' test.
                If (Y2 - Y1) + 5 + 4 > Sz.Height Then
                    CanvasCh.Children.Add(ChBed)
                    Canvas.SetLeft(Lbl, X2)
                    Canvas.SetTop(Lbl, Y1 + (Y2 - Y1) * 0.5 - Sz.Height * 0.5)
                    CanvasCh.Children.Add(Lbl)
                End If

                ' When HgUp is above the low chord and HgDn is below it, a second dimension at the
                ' left face gives the gap LCrdEl - HgDn. It is nested inside the channel scour
                ' test, so it is skipped whenever that dimension is.
                If HgUp(Z) > LCrdEl(Z) And HgDn(Z) < LCrdEl(Z) Then
                    ChBed = New Path
                    ChBed.Stroke = Brushes.Black
                    ChBed.Fill = Brushes.Black
                    ChBed.StrokeThickness = 1
                    ' Short horizontal tick at the low chord, from 8 pixels left of the face to
                    ' 0.7 of a tick left of it.
                    X1 = XCanvasCh(SaveBeginX) - 8
                    Y1 = YCanvasCh(LCrdEl(Z))
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    X2 = XCanvasCh(SaveBeginX - Scx * 0.7)
                    Y2 = Y1
                    sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    ' Upper leader from 5 pixels off the low chord toward 75% of the way from low
                    ' to high chord; its pixel length is kept in Dy.
                    X1 = XCanvasCh(SaveBeginX - Scx * 0.5)
                    Y1 -= 5
                    sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    X2 = X1
                    Y2 = YCanvasCh(LCrdEl(Z) + (HCrdEl(Z) - LCrdEl(Z)) * 0.75)
                    sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    DrawLineArrow(X1, X2, Y1, Y2)

                    Dy = Y1 - Y2

                    X1 = XCanvasCh(SaveBeginX - Scx * 0.5)
                    Y1 = YCanvasCh(HgDn(Z)) + 1
                    sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    X2 = X1
                    ' The lower leader starts 1 pixel off HgDn and runs Dy pixels the opposite
                    ' way, so both leaders have the same length; Dy and dy are one variable.
                    Y2 = Y1 + dy
                    sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    DrawLineArrow(X1, X2, Y1, Y2)

                    ChBed.Data = Geometry.Parse(sData)
                    CanvasCh.Children.Add(ChBed)

                    Lbl = New Label
                    ' The value is labelled at the far end of the upper leader, centred on it
                    ' horizontally.
                    Lbl.Content = Format(LCrdEl(Z) - HgDn(Z), UnitFormat) & " (" & UnitFeet & ")"
                    Lbl.Foreground = Brushes.Black
                    Lbl.FontFamily = New FontFamily("Arial")
                    Lbl.FontSize = FntSz
                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Sz = Lbl.DesiredSize

                    X2 = XCanvasCh(SaveBeginX - Scx * 0.5)
                    Y2 = YCanvasCh(LCrdEl(Z) + (HCrdEl(Z) - LCrdEl(Z)) * 0.75)
                    Canvas.SetLeft(Lbl, X2 - Sz.Width * 0.5)
                    Canvas.SetTop(Lbl, Y2 - Sz.Height * 1)
                    CanvasCh.Children.Add(Lbl)
                End If
            End If

            ' Flow marker: a 6 pixel line from 45% to 55% of the width with an arrowhead, labelled
            ' with Qtot minus QOT.
            ChBed = New Path
            ChBed.Stroke = HGLBrush
            ChBed.Fill = HGLBrush
            ChBed.StrokeThickness = 6

            ' The marker sits halfway between the invert and the lower of HgUp and the low chord:
            ' invert 100, HgUp 106 and low chord 104 give 102.
            X1 = XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.45)
            If LCrdEl(Z) > HgUp(Z) Then
                Y1 = YCanvasCh(ChInvEl(Z) + (HgUp(Z) - ChInvEl(Z)) * 0.5)
            Else
                Y1 = YCanvasCh(ChInvEl(Z) + (LCrdEl(Z) - ChInvEl(Z)) * 0.5)
            End If

            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.55)
            Y2 = Y1
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            DrawLineArrow(CSng(X1), CSng(X2), CSng(Y1), CSng(Y2))

            ChBed.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(ChBed)

            Lbl = New Label
            Lbl.Content = Format(Qtot(Z) - QOT(Z), UnitFormat) & " (" & UnitQ & ")"
            Lbl.Foreground = LineColor
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = FntSz
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Sz = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X2)
            ' Y2 equals Y1 here, so the label is centred on the marker line.
            Canvas.SetTop(Lbl, Y1 + (Y2 - Y1) * 0.5 - Sz.Height * 0.5)
            CanvasCh.Children.Add(Lbl)

        End If

        'deck art
        sData = ""
        ' The deck is drawn whether or not results are current, and after the water, so it paints
        ' over it.
        Dim art As New Path
        art.Opacity = 1.0
        art.Stroke = Brushes.Gray
        art.Fill = AbutBrush
        art.StrokeThickness = 1
        ' Z equals SNo here, so the tooltip names the plotted section.
        art.ToolTip = "Bridge Deck at Section " & Z.ToString
        X1 = XCanvasCh(SaveBeginX)
        Y1 = YCanvasCh(HCrdEl(Z))
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(SaveBeginX + BrWid(Z))
        Y2 = Y1
        sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        ' Rectangle between the high and low chord across the bridge width, closed by returning to
        ' the start.
        Y2 = YCanvasCh(LCrdEl(Z))
        sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = X1
        sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData &= " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

        art.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(art)

        Dim RdWay As New System.Windows.Shapes.Path
        RdWay.Stroke = PavementColor
        RdWay.StrokeThickness = 10
        RdWay.IsHitTestVisible = False
        RdWay.Opacity = 0.8
        sData = ""

        X1 = XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.05)
        Y1 = YCanvasCh(HCrdEl(Z))
        ' The road stripe runs from 5% to 95% of the width, 4 pixels off the high chord line.
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1 + 4, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.95)
        Y2 = Y1
        sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 + 4, CultureInfo.InvariantCulture)

        RdWay.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(RdWay)

        Lbl = New Label
        Lbl.Content = "Bridge Deck"
        Lbl.Foreground = Brushes.DimGray
        Lbl.FontFamily = New FontFamily("Arial")
        Lbl.FontSize = FntSz
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Sz = Lbl.DesiredSize

        X2 = XCanvasCh(SaveBeginX + (BrWid(Z)) * 0.5)
        ' Centred midway between the chords and across the width.
        Y2 = YCanvasCh(LCrdEl(Z) + (HCrdEl(Z) - LCrdEl(Z)) * 0.5)
        Canvas.SetLeft(Lbl, X2 - Sz.Width * 0.5)
        Canvas.SetTop(Lbl, Y2 - Sz.Height * 0.5)
        CanvasCh.Children.Add(Lbl)

        ' Any pier with a positive PierStaWid(X, 1, Z) adds the note, and Exit For stops further
        ' copies.
        For X = 1 To MaxPiers
            If PierStaWid(X, 1, Z) > 0 Then
                Lbl = New Label
                Lbl.Content = "Piers not shown"
                Lbl.Foreground = Brushes.Black
                Lbl.FontFamily = New FontFamily("Arial Italic")
                Lbl.FontSize = FntSz
                Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Sz = Lbl.DesiredSize

                ' Placed from CanvasCh.Width and Height, 10 pixels from the right and centred 15
                ' pixels above the bottom.
                X1 = CanvasCh.Width - 10
                Y1 = CanvasCh.Height - 15
                Canvas.SetLeft(Lbl, X1 - Sz.Width)
                Canvas.SetTop(Lbl, Y1 - Sz.Height * 0.5)
                CanvasCh.Children.Add(Lbl)
                Exit For
            End If
        Next X

        X1 = XCanvasCh(BeginX)
        ' The legend row sits 60% of the way from yMinS up to BeginZ, inside the bottom margin:
        ' 85.6 and 91 give 88.84.
        Y1 = YCanvasCh(yMinS + (BeginZ - yMinS) * 0.6)
        Lbl = New Label
        Lbl.Content = "Original ground "
        Lbl.Foreground = Brushes.Black
        Lbl.FontFamily = New FontFamily("Arial")
        Lbl.FontSize = FntSz
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Sz = Lbl.DesiredSize
        Canvas.SetLeft(Lbl, X1)
        Canvas.SetTop(Lbl, Y1 - Sz.Height * 0.5)
        CanvasCh.Children.Add(Lbl)

        Dim ChBed1 As New Path
        ChBed1.Stroke = LineColor
        ChBed1.StrokeThickness = 2
        ChBed1.StrokeDashArray = LineDashArray

        ' Each legend sample starts after its label and is 4.5% of the canvas width long; X1 then
        ' moves to its end so the next item follows on the same row.
        X1 += Sz.Width
        X2 = X1 + 0.045 * CanvasCh.Width
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        Y2 = Y1
        sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        ChBed1.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ChBed1)
        X1 = X2

        '<-----------------------water----------------------------->
        If ResultsAreCurrent Then
            ' Water and scour entries appear only with current results, matching what the plot
            ' draws.
            Lbl = New Label
            Lbl.Content = "  Water Surface, " & ProfileName & " "
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = FntSz
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Sz = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1)
            Canvas.SetTop(Lbl, Y1 - Sz.Height * 0.5)
            CanvasCh.Children.Add(Lbl)

            Dim WSEL As New Path
            WSEL.Stroke = HGLBrush
            WSEL.Opacity = 0.7
            WSEL.StrokeThickness = 5
            ' A stroke-5 sample in HGLBrush, matching the water fill.
            X1 += Sz.Width
            X2 = X1 + 0.045 * CanvasCh.Width
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            WSEL.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(WSEL)
            X1 = X2


            Lbl = New Label
            ' Same D50 text as the bed tooltip.
            Lbl.Content = "   Contraction Scour Ch, D50 = " & Format(ScourD50(Z), "0.####") & " (" & UnitInch & ") "
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New FontFamily("Arial")
            Lbl.FontSize = FntSz
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Sz = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, X1)
            Canvas.SetTop(Lbl, Y1 - Sz.Height * 0.5)
            CanvasCh.Children.Add(Lbl)

            Dim ChBed As New Path
            ChBed.Opacity = 0.7
            ChBed.Stroke = ChannelBottomBrush
            ChBed.StrokeThickness = 5
            ' ChannelBottomBrush sample matching the scour bed fill; it is the last item on the
            ' row.
            X1 += Sz.Width
            X2 = X1 + 0.045 * CanvasCh.Width
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ChBed.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(ChBed)


        End If

    End Sub

End Class
