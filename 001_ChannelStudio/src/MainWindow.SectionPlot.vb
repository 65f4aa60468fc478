' Redraws CanvasCh with the cross-section at index SecNo, looking upstream. It first finds
' elevation and station extents, over every section when the persistent-scale box is checked,
' deepened by any computed scour and widened by a ground profile. It turns these into tick
' spacings and final axis limits, then draws the grid, axes, labels and title. It then sets
' toolbar controls by section type and fills the water surface in one or two passes, calling the
' structure, scour and ineffective-flow drawers along the way. Last come the section outline,
' overbank markers, a bottom legend row, the centerline marker and point markers.
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports System.Globalization
Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the plot from scratch on each call. Every element is added as a new child of
    ''' CanvasCh, so later children paint over earlier ones. The X position of all section geometry
    ''' is shifted right by one Scx, and the axis labels subtract Scx again, which leaves room to
    ''' the left of the first point.
    ''' </summary>
    Private Sub PlotChSec()
        ' HStart and LStart are set during the water-surface walk. HStart marks the start of a wet
        ' stretch, where the water edge goes down into the section; LStart marks its end, where
        ' the ground climbs back out.
        Dim HStart, LStart As Boolean
        Dim InsXBegin As Single
        Dim InsYBegin As Single
        Dim InsXEnd As Single
        Dim InsYEnd As Single
        ' HGLProfUp keeps the clamped water level of the latest pass and is later handed to
        ' DrawBridgeScour and DrawIneffectFlow. ChEGLUp is the level being filled, ChLeft is the
        ' level tested against the left end, and DX is the interpolated run from a point to a
        ' water-edge crossing.
        Dim HGLProfUp, ChEGLUp, ChLeft, DX As Single
        Dim InsXStart, InsYStart, InsXStop As Single
        Dim ILeft As Double
        Dim path As Path
        Dim TextBlock As Label
        Dim textSize As System.Windows.Size
        ' datum keeps the lowest elevation before it is truncated, so the bottom margin can be
        ' checked against the real low point after YMinS is rounded down.
        Dim datum As Single
        Dim XLeft, XRight As Integer
        ' ScourED collects the deepest abutment or bed scour plus the deepest pier scour for one
        ' section; both values are reset for each section in the extent loop.
        Dim ScourED, MaxPierScourED As Single
        Dim TopY As Single
        Dim SubDiv, GridY As Single
        Dim EmbankPath As Path
        Dim Inset As Integer
        Dim EmbankPath1 As Path
        Dim Hw, StaR As Single
        Dim YT As Integer
        Dim ScourCount, K As Integer
        ' Plots one channel section looking upsream
        ' Plot Scour on Section if a scour analysis has been run
        If CheckScourSec.IsChecked And ScourProfView And SectionType(SecNo) = "Bridge" Then
            If ResultsAreCurrent Then
                PlotScourProfBr()
                Return
            Else
                ScourProfView = False
            End If
        End If
        ' The canvas is cleared before any test, so the nothing-to-plot exit below leaves an empty
        ' canvas rather than an old drawing.
        CanvasCh.Children.Clear()
        InsXStart = 0 : InsYStart = 0 : InsXStop = 0.75 : ILeft = 12.0
        XLeft = SecNo
        XRight = SecNo
        ScourED = 0.0
        MaxPierScourED = 0.0
        datum = 0.0
        TopY = 0.0
        ' With the persistent-scale box checked, extents run from section 1 to the last section
        ' before the first one whose invert is zero, so all those sections share one scale. A zero
        ' invert at section 1 ends the loop at once and leaves the range at SecNo alone.
        If CheckPersScale.IsChecked Then
            For Z = 1 To TotSec
                If ChInvEl(Z) = 0.0 Then Exit For
                XLeft = 1
                XRight = Z
            Next
        Else
            XLeft = SecNo
            XRight = SecNo
        End If
        ' The minimum starts high and the maxima start low, so the first real value replaces them.
        ' A range with no usable points leaves XMaxS at zero, which trips the guard further down.
        YMinS = 1000000
        YMaxS = 0
        XMaxS = 0
        XMinS = 10000000
        For Z = XLeft To XRight
            If ChInvEl(Z) < YMinS Then YMinS = ChInvEl(Z)
            ' When scour is shown and computed, the plot floor is lowered to the invert minus the
            ' deepest scour. Example: invert 100, a largest abutment or bed depth of 3 and a
            ' largest pier depth of 4 give ScourED 7 and a floor of 93.
            If CheckScourSec.IsChecked And ScourD50(Z) > 0.0 And ResultsAreCurrent Then
                ScourED = 0.0
                MaxPierScourED = 0.0
                If ScourDepthAbutL(Z) > ScourED Then ScourED = ScourDepthAbutL(Z)
                If ScourDepthBedLOB(Z) > ScourED Then ScourED = ScourDepthBedLOB(Z)
                If ScourDepthBedCh(Z) > ScourED Then ScourED = ScourDepthBedCh(Z)
                If ScourDepthBedROB(Z) > ScourED Then ScourED = ScourDepthBedROB(Z)
                If ScourDepthAbutR(Z) > ScourED Then ScourED = ScourDepthAbutR(Z)
                For X = 1 To MaxPiers
                    If ScourDepthPiers(X, Z) > MaxPierScourED Then MaxPierScourED = ScourDepthPiers(X, Z)
                Next
                ScourED = ScourED + MaxPierScourED
                If ChInvEl(Z) - ScourED < YMinS Then YMinS = ChInvEl(Z) - ScourED
            End If
            For X = 1 To MaxSecPts
                ' Only points with positive elevation count toward the station extents and the
                ' top. The floor comes only from inverts and scour, not from these points.
                If StaEl(X, 1, Z) > 0 Then
                    If StaEl(X, 0, Z) > XMaxS Then XMaxS = StaEl(X, 0, Z)
                    If StaEl(X, 0, Z) < XMinS Then XMinS = StaEl(X, 0, Z)
                    If StaEl(X, 1, Z) > YMaxS Then YMaxS = StaEl(X, 1, Z)
                End If
            Next
        Next Z
        ' Nothing is drawn when no positive station was found, the floor is not above zero, no
        ' section is selected, or the selected section has no invert. In that case the dock is
        ' hidden and NothingToPlot is called.
        If XMaxS <= 0 Or YMinS <= 0 Or SecNo = 0 Or ChInvEl(SecNo) = 0 Then
            DockSection.Visibility = Windows.Visibility.Collapsed
            NothingToPlot("Section")
            Exit Sub
        Else
            DockSection.Visibility = Windows.Visibility.Visible
        End If
        ' Structure sections raise the top to the high chord so the deck fits, and current results
        ' raise it to the water level.
        If HCrdEl(SecNo) > YMaxS And (SecType = "Bridge" Or SecType = "Culvert" Or SecType = "Weir") Then YMaxS = HCrdEl(SecNo)
        If ResultsAreCurrent And ChHGL(SecNo) > YMaxS Then YMaxS = ChHGL(SecNo)
        ' ShowTIN becomes true only when the ground profile differs enough from the section
        ' points. It controls both the TIN checkbox and the ground line drawn later.
        Dim ShowTIN As Boolean = False
        ' With a surface on, the ground profile of a channel section from GetGroundProfPts is
        ' merged into the extents. GrndSta and GrndEl are zero-based while StaEl points start at
        ' 1, so ground index X is compared with section point X + 1. A gap larger than half of
        ' SIFt sets ShowTIN.
        If SurfaceON And SectionType(SecNo) = "Channel" Then
            GetGroundProfPts(SecNo, True)
            Dim n = UBound(GrndSta)
            For X = 0 To n
                If GrndEl(X) > 0.0 Then
                    If GrndSta(X) > XMaxS Then XMaxS = GrndSta(X)
                    If GrndEl(X) > YMaxS Then YMaxS = GrndEl(X)
                    If GrndEl(X) < YMinS Then YMinS = GrndEl(X)
                    If Math.Abs(StaEl(X + 1, 1, SecNo) - GrndEl(X)) > 0.5 * SIFt Then ShowTIN = True
                End If
            Next
        End If
        ' Current results also raise the top to HgJ for this section.
        If ResultsAreCurrent And HgJ(SecNo) > YMaxS Then YMaxS = HgJ(SecNo)
        'Limit YMaxS to even increments for tick alignment on vertical axis
        If Fix(YMaxS + 1.0) - YMaxS > 1.0 Then
            ' The top is rounded to a whole number. For positive values the test never passes, so
            ' the Else branch always gives the next whole number above: 105.3 becomes 106, and
            ' 105.0 also becomes 106. The first branch is taken only for negative values, for
            ' example -2.5 becomes -2.
            YMaxS = Fix(YMaxS)
        Else
            YMaxS = Fix(YMaxS + 1.0)
        End If
        ' YMinS is truncated after datum is saved, so a low point of 94.7 gives datum 94.7 and
        ' YMinS 94.
        datum = YMinS
        YMinS = Fix(YMinS)
        ' Scx is read straight after GetScx receives the station range. The right edge is then
        ' pushed to two whole Scx steps past its truncated multiple. Example: Scx 50 and XMaxS 430
        ' give (8 + 2) * 50 = 500; with XMinS 0, XTicks is 11, and because 11 * 50 reaches 500,
        ' XMaxS grows to 550.
        GetScx(XMaxS, XMinS)
        XMaxS = (Fix(XMaxS / Scx) + 2) * Scx
        XTicks = Int((XMaxS - XMinS) / Scx) + 1
        'Ensure XTicks does not extend beyond max X
        If XTicks * Scx >= XMaxS Then XMaxS = XMaxS + Scx
        ' Six ticks is only the starting target; the real count is worked out from the chosen
        ' spacing below.
        YTicks = 6
        ' Metric plots start the axis at the truncated floor; others start one unit lower. TopY
        ' then adds a quarter of the elevation range for the title and labels, so a floor of 95
        ' and a top of 115 give TopY 120.
        If GoMetric Then BottomY = YMinS Else BottomY = Fix(YMinS) - 1 'round down for english
        TopY = YMaxS + (YMaxS - YMinS) * 0.25 'Reserve space above for titles, etc.
        ' Scy starts as one sixth of the range, truncated. dScy then snaps it down to the largest
        ' non-zero multiple of 25, 20, 10, 5, 2 or 1, tried in that order. Example: a range of 99
        ' to 130 gives Scy 5, which is zero at 25, 20 and 10 and stays 5 at the step of 5.
        Scy = Fix((TopY - BottomY) / YTicks)
        Dim dScy As Single = Scy
        dScy = Fix(Scy / 25) * 25
        If dScy = 0.0 Then
            dScy = Fix(Scy / 20) * 20
            If dScy = 0.0 Then
                dScy = Fix(Scy / 10) * 10
                If dScy = 0.0 Then
                    dScy = Fix(Scy / 5) * 5
                    If dScy = 0.0 Then
                        dScy = Fix(Scy / 2) * 2
                        If dScy = 0.0 Then
                            dScy = Fix(Scy)
                            If dScy = 0.0 Then
                                ' This branch is reached only when a sixth of the range is below
                                ' one. Here the untruncated sixth is used: a range of 3 gives 0.5,
                                ' which keeps a spacing of 0.5. A range of 2 gives about 0.33,
                                ' which truncates to zero at the half-unit step and ends at 0.25.
                                Scy = (TopY - BottomY) / YTicks
                                dScy = Fix(Scy / 0.5) * 0.5
                                If dScy = 0.0 Then
                                    dScy = 1.0 / 4.0
                                Else
                                    dScy = 1.0 / 2.0
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' The tick count is worked out again from the snapped spacing, then moved by one: up when
        ' the ticks stop short of TopY, otherwise down. With BottomY 99, TopY 130 and spacing 5, a
        ' count of 6 reaches 129, which is short of 130, so it becomes 7.
        YTicks = (TopY - BottomY) / dScy
        If BottomY + dScy * YTicks < TopY Then
            YTicks += 1
        ElseIf BottomY + dScy * YTicks >= TopY Then
            YTicks -= 1
        End If
        ' From here Scy holds the snapped spacing used by every grid line, tick and label. If two
        ' spacings or more of empty space lie under the floor, the bottom is raised by a step and
        ' one tick is dropped. If the bottom sits at or above the floor, it is lowered by a step
        ' and one tick is added. CInt keeps BottomY whole in both directions.
        Scy = dScy
        'Ensure YMinS is at least 2 yticks from bottom to provide room below
        If BottomY + 2 * Scy <= YMinS Then
            If Scy < 1.0 Then
                BottomY = CInt(BottomY + 1 / Scy * Scy) 'integer value modulus of the decimal spacing
            Else
                BottomY = CInt(BottomY + Scy)
            End If
            YTicks -= 1
        ElseIf BottomY >= YMinS Then
            If Scy < 1.0 Then
                BottomY = CInt(BottomY - 1 / Scy * Scy) 'integer value modulus of the decimal spacing
            Else
                BottomY = CInt(BottomY - Scy)
            End If
            YTicks += 1
        End If
        'Ensure datum is at least 1 yticks above bottom to provide room for exaggeration
        If BottomY + 1 < datum - Scy Then
            ' A second one-unit nudge keeps the true low point, datum, between one unit and one
            ' spacing above the bottom. With BottomY 90, Scy 5 and datum 97, 91 is less than 92,
            ' so BottomY becomes 91. With datum 90, BottomY drops to 89.
            BottomY = BottomY + 1
        ElseIf BottomY >= datum Then
            BottomY = BottomY - 1
        End If
        ' The final YMaxS, YMinS, XMaxS and XMinS are set here, just before the first XCanvasCh
        ' and YCanvasCh calls. The ticked span gets 15 percent headroom above and 22 percent
        ' below, since the BottomY terms cancel to 0.22 of the span, plus 12.5 percent on each
        ' side horizontally. Example: BottomY 90 with a span of 35 gives YMaxS 130.25 and YMinS
        ' 82.3.
        TopY = BottomY + Scy * YTicks
        ' BeginX is taken from the data-range XMinS before the margin is subtracted, so the axes
        ' start at the data and the margin stays outside them.
        BeginX = CInt(XMinS)
        YMaxS = BottomY + 1.15 * (Scy * YTicks)
        YMinS = BottomY - 0.11 * (BottomY + 2 * (Scy * YTicks) - BottomY)
        XMaxS = XMinS + 1.125 * (Scx * XTicks)
        XMinS = XMinS - 0.125 * (Scx * XTicks)
        path = New Path
        sData = ""
        path.Stroke = Brushes.LightGray
        path.StrokeThickness = 1
        path.IsHitTestVisible = False
        ' The number of minor grid lines follows the spacing. Scy 2 gives 4 lines per step. Scy 5
        ' gives 10, which is cut to 5. Scy 25 gives 50, which is halved to 25 and then cut to 5.
        SubDiv = CInt(Scy * 2)  'vertical subdivisions
        If SubDiv > 10 Then SubDiv = SubDiv / 2
        If SubDiv >= 10 Then SubDiv = 5
        X1 = XCanvasCh(BeginX)
        X2 = XCanvasCh(BeginX + XTicks * Scx)
        ' For each major step X, GridY runs from X + 1/SubDiv up to X + 1, so each step's minor
        ' lines end on the next major tick. All minor lines go into one path string that is parsed
        ' once.
        For X = 0 To YTicks - 1
            GridY = X
            For Y = 1 To SubDiv
                GridY = GridY + 1 / SubDiv
                Y1 = YCanvasCh(BottomY + GridY * Scy)
                Y2 = Y1
                ' Numbers are written with the invariant culture, so a locale that uses decimal
                ' commas never feeds commas into Geometry.Parse, which reads commas as separators.
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next
        Next
        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)
        'Plot Y axis and Tick Marks
        path = New Path
        Dim ILabelDy As Integer
        ILabelDy = 0
        sData = ""
        path.Stroke = Brushes.DarkSlateGray
        path.StrokeThickness = 1
        path.IsHitTestVisible = False
        ' XTicks + 1 vertical lines are drawn from just below the bottom (1 percent of the canvas
        ' height) up to TopY, each with a station label centered under it.
        For X = 0 To XTicks
            X1 = XCanvasCh(BeginX + X * Scx)
            Y1 = YCanvasCh(BottomY) + CanvasCh.Height * 0.01
            X2 = X1
            Y2 = YCanvasCh(TopY)
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            TextBlock = New Label
            TextBlock.IsHitTestVisible = False
            ' Each label subtracts one Scx to undo the shift applied to all plotted stations, so
            ' the label under a line matches the station drawn there. Example: BeginX 0 and Scx 50
            ' label the first line -50 and the second 0. Spacings below one get one decimal place.
            Dim ILabel As Single = BeginX + X * Scx - ILabelDy - Scx
            If Scx >= 1 Then
                TextBlock.Content = Format(ILabel, "0")
            Else
                TextBlock.Content = Format(ILabel, "0.0")
            End If
            TextBlock.Foreground = Brushes.Black
            TextBlock.FontFamily = New FontFamily("Arial")
            TextBlock.FontSize = ILeft
            TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = TextBlock.DesiredSize
            Canvas.SetLeft(TextBlock, X1 - 0.5 * textSize.Width) 'center text horizontally
            Canvas.SetTop(TextBlock, Y1)
            CanvasCh.Children.Add(TextBlock)
        Next
        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)
        ' Plot "looking upstream", "x", and "Sta (units)"
        TextBlock = New Label
        ' The axis title reads Sta or X depending on ChType for this section.
        TextBlock.IsHitTestVisible = False
        If ChType(SecNo) = 1 Then
            TextBlock.Content = "Sta (" & UnitFeet & ")"
        Else
            TextBlock.Content = "X (" & UnitFeet & ")"
        End If
        TextBlock.Foreground = Brushes.Black
        TextBlock.FontFamily = New FontFamily("Arial")
        TextBlock.FontSize = ILeft
        TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        textSize = TextBlock.DesiredSize
        ' The station title is centered under the right end of the axis, 1.1 text heights below
        ' the bottom line. The "Looking upstream" note sits at the same height under the left end.
        X1 = XCanvasCh(BeginX + XTicks * Scx * 1.0)
        Y1 = YCanvasCh(BottomY)
        Canvas.SetLeft(TextBlock, X1 - 0.5 * textSize.Width) 'center text horizontally
        Canvas.SetTop(TextBlock, Y1 + 1.1 * textSize.Height) 'below bottom line
        CanvasCh.Children.Add(TextBlock)
        TextBlock = New Label
        TextBlock.IsHitTestVisible = False
        TextBlock.Content = "Looking upstream"
        TextBlock.Foreground = Brushes.Black
        TextBlock.FontFamily = New FontFamily("Arial Italic")
        TextBlock.FontSize = 10
        TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        textSize = TextBlock.DesiredSize
        X1 = XCanvasCh(BeginX)
        Y1 = YCanvasCh(BottomY)
        Canvas.SetLeft(TextBlock, X1)
        Canvas.SetTop(TextBlock, Y1 + 1.1 * textSize.Height) 'below bottom line
        CanvasCh.Children.Add(TextBlock)
        'Plot Horizontal Axis and Divisions
        path = New Path
        sData = ""
        path.Stroke = Brushes.DarkSlateGray
        path.StrokeThickness = 1
        path.IsHitTestVisible = False
        ' Each horizontal line gets two labels: the elevation on the left and, on the right, the
        ' same value minus this section's invert, which is the depth. Both are truncated to two
        ' decimals before UnitFormat is applied, so elevation 105.678 with invert 100 shows 105.67
        ' and 5.67.
        For YT = 0 To YTicks
            X1 = XCanvasCh(BeginX) - CanvasCh.Width * 0.01
            X2 = XCanvasCh(BeginX + XTicks * Scx) + CanvasCh.Width * 0.01
            Y1 = YCanvasCh(BottomY + YT * Scy)
            Y2 = Y1
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            TextBlock = New Label
            TextBlock.Content = Format(Fix((BottomY + YT * Scy) * 100) / 100, UnitFormat)
            TextBlock.Foreground = Brushes.Black
            TextBlock.FontFamily = New FontFamily("Arial")
            TextBlock.FontSize = ILeft
            TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = TextBlock.DesiredSize
            ' The left label ends a fifth of its width before the line and is centered on it
            ' vertically; the right label starts 1 percent of the canvas width past the line's
            ' end.
            Canvas.SetLeft(TextBlock, X1 - 1.2 * textSize.Width)
            Canvas.SetTop(TextBlock, Y1 - 0.5 * textSize.Height) 'center text vertically
            CanvasCh.Children.Add(TextBlock)
            TextBlock = New Label
            TextBlock.IsHitTestVisible = False
            TextBlock.Content = Format(Fix((BottomY + YT * Scy) * 100) / 100 - ChInvEl(SecNo), UnitFormat)
            TextBlock.Foreground = Brushes.Black
            TextBlock.FontFamily = New FontFamily("Arial")
            TextBlock.FontSize = ILeft
            TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = TextBlock.DesiredSize
            Canvas.SetLeft(TextBlock, X2 + CanvasCh.Width * 0.01)
            Canvas.SetTop(TextBlock, Y1 - 0.5 * textSize.Height) 'center text vertically
            CanvasCh.Children.Add(TextBlock)
        Next
        path.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(path)
        ' Write Labels
        TextBlock = New Label
        TextBlock.IsHitTestVisible = False
        TextBlock.Content = "Elev (" & UnitFeet & ")"
        TextBlock.Foreground = Brushes.Black
        TextBlock.FontFamily = New FontFamily("Arial")
        TextBlock.FontSize = ILeft
        TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        textSize = TextBlock.DesiredSize
        ' The Elev and Depth titles sit 1.5 text heights above the top line, one over each
        ' vertical axis.
        X1 = XCanvasCh(BeginX) - CanvasCh.Width * 0.01
        Y1 = YCanvasCh(TopY)
        Canvas.SetLeft(TextBlock, X1 - 1.1 * textSize.Width)
        Canvas.SetTop(TextBlock, Y1 - 1.5 * textSize.Height)
        CanvasCh.Children.Add(TextBlock)
        TextBlock = New Label
        TextBlock.IsHitTestVisible = False
        TextBlock.Content = "Depth (" & UnitFeet & ")"
        TextBlock.Foreground = Brushes.Black
        TextBlock.FontFamily = New FontFamily("Arial")
        TextBlock.FontSize = ILeft
        TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        textSize = TextBlock.DesiredSize
        X1 = XCanvasCh(BeginX + XTicks * Scx)
        Y1 = YCanvasCh(TopY)
        Canvas.SetLeft(TextBlock, X1 - 0.0 * textSize.Width)
        Canvas.SetTop(TextBlock, Y1 - 1.5 * textSize.Height)
        CanvasCh.Children.Add(TextBlock)

        ' The title joins the section type, the number, an optional SecId, the river station in
        ' hundreds-plus form and, with current results, the total flow.
        TextBlock = New Label
        TextBlock.IsHitTestVisible = False
        TextBlock.Content = SectionType(SecNo) & " Section " & SecNo.ToString
        If SecId(SecNo) <> "" Then
            TextBlock.Content = TextBlock.Content & " - " & SecId(SecNo)
        End If
        ' The river station is split into hundreds and a remainder, and a remainder that would
        ' round to 100 carries into the hundreds. Example: 1234.7 gives 12+35, and 1299.6 gives
        ' 13+00 rather than 12+100. Inset is only borrowed here; it is set again before its later
        ' use as a pixel offset.
        Hw = RiverSta(SecNo)
        Inset = Fix(Hw / 100)
        StaR = Hw - (Inset * 100)
        If StaR >= 99.5! Then
            Inset = Inset + 1
            StaR = 0!
        End If
        TextBlock.Content = TextBlock.Content & " - River Sta " & Format(Inset, "0") & "+" & Format(StaR, "00")
        If ResultsAreCurrent Then
            TextBlock.Content = TextBlock.Content & " - " & Format(QTot(SecNo), UnitFormat) & " " & UnitQ
        End If
        TextBlock.Foreground = Brushes.Gray
        TextBlock.FontFamily = New FontFamily("Arial Bold")
        TextBlock.FontSize = 18
        TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        textSize = TextBlock.DesiredSize
        X1 = XCanvasCh(BeginX + XTicks * Scx * 0.5)
        Y1 = YCanvasCh(TopY)
        Canvas.SetLeft(TextBlock, X1 - 0.5 * textSize.Width) 'center text horizontally
        Canvas.SetTop(TextBlock, Y1 - 1.5 * textSize.Height)
        CanvasCh.Children.Add(TextBlock)
        'Render bridge deck
        Select Case SectionType(SecNo)
            ' Toolbar controls are set per section type. Bridge, culvert and weir sections hide
            ' the editing controls, and only bridges show the scour checkbox. Without current
            ' results the structure is drawn here, because the water-surface block that would
            ' otherwise draw it is skipped.
            Case "Bridge"
                ButElAdjust.Visibility = Windows.Visibility.Collapsed
                ElAdjust.Visibility = Windows.Visibility.Collapsed
                ButReverse.Visibility = Windows.Visibility.Collapsed
                BordSep3.Visibility = Windows.Visibility.Collapsed
                BordSep1.Visibility = Windows.Visibility.Collapsed
                BordSep2.Visibility = Windows.Visibility.Collapsed
                ButLOBLeft.Visibility = Windows.Visibility.Collapsed
                ButLOBRt.Visibility = Windows.Visibility.Collapsed
                LabLOB.Visibility = Windows.Visibility.Collapsed
                ButROBLeft.Visibility = Windows.Visibility.Collapsed
                ButROBRt.Visibility = Windows.Visibility.Collapsed
                LabROB.Visibility = Windows.Visibility.Collapsed
                BordSep4.Visibility = Windows.Visibility.Collapsed
                ButAddIneffL.Visibility = Windows.Visibility.Collapsed
                ButAddIneffR.Visibility = Windows.Visibility.Collapsed
                ButDelIneff.Visibility = Windows.Visibility.Collapsed
                BordSep7.Visibility = Windows.Visibility.Collapsed
                ButSECIncrease.Visibility = Windows.Visibility.Collapsed
                LabSEC.Visibility = Windows.Visibility.Collapsed
                ButSECDecrease.Visibility = Windows.Visibility.Collapsed
                CheckScourSec.Visibility = Windows.Visibility.Visible
                CheckShowTIN.Visibility = Windows.Visibility.Collapsed
                If Not ResultsAreCurrent Then DrawBridgeDeck(Scx)

            Case "Culvert", "Weir"
                ButElAdjust.Visibility = Windows.Visibility.Collapsed
                ElAdjust.Visibility = Windows.Visibility.Collapsed
                ButReverse.Visibility = Windows.Visibility.Collapsed
                BordSep3.Visibility = Windows.Visibility.Collapsed
                BordSep1.Visibility = Windows.Visibility.Collapsed
                BordSep2.Visibility = Windows.Visibility.Collapsed
                ButLOBLeft.Visibility = Windows.Visibility.Collapsed
                ButLOBRt.Visibility = Windows.Visibility.Collapsed
                LabLOB.Visibility = Windows.Visibility.Collapsed
                ButROBLeft.Visibility = Windows.Visibility.Collapsed
                ButROBRt.Visibility = Windows.Visibility.Collapsed
                LabROB.Visibility = Windows.Visibility.Collapsed
                BordSep4.Visibility = Windows.Visibility.Collapsed
                ButAddIneffL.Visibility = Windows.Visibility.Collapsed
                ButAddIneffR.Visibility = Windows.Visibility.Collapsed
                ButDelIneff.Visibility = Windows.Visibility.Collapsed
                BordSep7.Visibility = Windows.Visibility.Collapsed
                ButSECIncrease.Visibility = Windows.Visibility.Collapsed
                LabSEC.Visibility = Windows.Visibility.Collapsed
                ButSECDecrease.Visibility = Windows.Visibility.Collapsed
                CheckScourSec.Visibility = Windows.Visibility.Collapsed
                CheckShowTIN.Visibility = Windows.Visibility.Collapsed
                If Not ResultsAreCurrent Then
                    If SectionType(SecNo) = "Culvert" Then
                        DrawCulvert(Scx)
                    Else
                        DrawWeir(Scx)
                    End If
                End If

            Case "Channel"
                ButElAdjust.Visibility = Windows.Visibility.Visible
                ElAdjust.Visibility = Windows.Visibility.Visible
                ButReverse.Visibility = Windows.Visibility.Visible
                CheckCLSta.Visibility = Windows.Visibility.Visible
                BordSep3.Visibility = Windows.Visibility.Visible
                BordSep1.Visibility = Windows.Visibility.Visible
                ButLOBLeft.Visibility = Windows.Visibility.Visible
                ButLOBRt.Visibility = Windows.Visibility.Visible
                LabLOB.Visibility = Windows.Visibility.Visible
                BordSep2.Visibility = Windows.Visibility.Visible
                ButROBLeft.Visibility = Windows.Visibility.Visible
                ButROBRt.Visibility = Windows.Visibility.Visible
                LabROB.Visibility = Windows.Visibility.Visible
                BordSep4.Visibility = Windows.Visibility.Visible
                ButAddIneffL.Visibility = Windows.Visibility.Visible
                ButAddIneffR.Visibility = Windows.Visibility.Visible
                ButDelIneff.Visibility = Windows.Visibility.Visible
                ' With a surface on, the reverse button is hidden and the SEC controls appear. The
                ' TIN checkbox appears only when ShowTIN was set above.
                If SurfaceON Then
                    ButReverse.Visibility = Windows.Visibility.Collapsed
                    BordSep3.Visibility = Windows.Visibility.Collapsed
                    BordSep7.Visibility = Windows.Visibility.Visible
                    ButSECIncrease.Visibility = Windows.Visibility.Visible
                    LabSEC.Visibility = Windows.Visibility.Visible
                    ButSECDecrease.Visibility = Windows.Visibility.Visible
                    If ShowTIN Then
                        CheckShowTIN.Visibility = Windows.Visibility.Visible
                    Else
                        CheckShowTIN.Visibility = Windows.Visibility.Collapsed
                    End If
                Else
                    BordSep7.Visibility = Windows.Visibility.Collapsed
                    ButSECIncrease.Visibility = Windows.Visibility.Collapsed
                    LabSEC.Visibility = Windows.Visibility.Collapsed
                    ButSECDecrease.Visibility = Windows.Visibility.Collapsed
                    CheckShowTIN.Visibility = Windows.Visibility.Collapsed
                End If
                CheckScourSec.Visibility = Windows.Visibility.Collapsed
        End Select
        ' This setting wins over the per-type one for every section type: a surface always
        ' unchecks and hides the centerline box.
        If SurfaceON Then
            CheckCLSta.IsChecked = False
            CheckCLSta.Visibility = Windows.Visibility.Collapsed
        Else
            CheckCLSta.Visibility = Windows.Visibility.Visible
        End If
        ' ScourCount is the number of water-surface passes: two for bridges and culverts, one for
        ' channels and weirs, and none for any other type, which leaves the loop below empty.
        ScourCount = 0
        Select Case SectionType(SecNo)
            Case "Channel"
                ScourCount = 1
            Case "Bridge", "Culvert"
                ScourCount = 2
            Case "Weir"
                ScourCount = 1
        End Select
        ' Render water surface
        If ResultsAreCurrent Then
            ' Any exception while drawing the water surface, structures and centroids is reported
            ' in a message box. Items already added stay on the canvas, and the rest of the plot
            ' is still drawn.
            Try
            ' Passes run from K = ScourCount down to 1. A bridge fills to HgUp first and to HgDn
            ' second. A culvert fills first to HgJ when QOT is positive, else to HgUp, and its
            ' second pass uses a level of zero. Channels and weirs fill to ChHGL once.
            For K = ScourCount To 1 Step -1
                path = New Path
                Select Case SectionType(SecNo)
                    Case "Bridge"
                        If K = 2 Then
                            ChEGLUp = HgUp(SecNo)
                        Else
                            ChEGLUp = HgDn(SecNo)
                        End If
                    Case "Culvert"
                        If K = 2 Then
                            If QOT(SecNo) > 0 Then
                                ChEGLUp = HgJ(SecNo)
                            Else
                                ChEGLUp = HgUp(SecNo)
                            End If
                        Else
                            ChEGLUp = 0.0
                        End If
                    Case "Channel"
                        ChEGLUp = ChHGL(SecNo)
                    Case "Weir"
                        ChEGLUp = ChHGL(SecNo)
                End Select
                ' The level is capped at the first point's elevation. A surface above the left end
                ' therefore starts its fill exactly at point 1, through the equal-elevation case
                ' below.
                If ChEGLUp > StaEl(1, 1, SecNo) Then ChEGLUp = StaEl(1, 1, SecNo)
                HGLProfUp = ChEGLUp
                path = New Path
                path.Stroke = HGLBrush
                path.StrokeThickness = 1
                path.Fill = HGLBrush
                path.Opacity = 0.6
                path.IsHitTestVisible = False
                sData = ""
                Dim sDataZero As String = ""
                InsXEnd = 0 : InsYEnd = 0
                ' Points are walked left to right. Where the level crosses a falling segment, the
                ' crossing is interpolated as a start; where it crosses a rising one, as an end.
                ' Example: from (10, 105) to (20, 95) at level 100, DX is 5 and the start is at
                ' station 15; from (30, 95) to (40, 105), the end is at 35.
                For X = 1 To MaxSecPts
                    If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                        ' The point is below the level. If the previous point was at or above it,
                        ' the ground goes down into the water between them; otherwise the walk is
                        ' already inside the wet stretch and just follows the ground.
                        If ChEGLUp > StaEl(X, 1, SecNo) And X > 1 Then
                            If ChEGLUp <= StaEl(X - 1, 1, SecNo) Then
                                DX = StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                                DX = DX * (ChEGLUp - StaEl(X, 1, SecNo))
                                DX = DX / Math.Abs(StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                                InsYEnd = ChEGLUp
                                InsXEnd = StaEl(X, 0, SecNo) - DX
                                HStart = True
                            Else
                                InsYEnd = StaEl(X, 1, SecNo)
                                InsXEnd = StaEl(X, 0, SecNo)
                                If InsYEnd = ChEGLUp Then HStart = True
                            End If
                        ElseIf ChEGLUp <= StaEl(X, 1, SecNo) And X > 1 And ChEGLUp > StaEl(X - 1, 1, SecNo) Then
                            ' The point is at or above the level and the previous one is below it,
                            ' so the ground climbs out of the water between them; a point exactly
                            ' at the level is used as the end itself.
                            If ChEGLUp < StaEl(X, 1, SecNo) Then
                                DX = StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                                DX = DX * (ChEGLUp - StaEl(X - 1, 1, SecNo))
                                DX = DX / (StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                                InsYEnd = ChEGLUp
                                InsXEnd = StaEl(X - 1, 0, SecNo) + DX
                                LStart = True
                            Else
                                InsYEnd = StaEl(X, 1, SecNo)
                                InsXEnd = StaEl(X, 0, SecNo)
                                LStart = True
                            End If
                        ElseIf ChEGLUp = StaEl(X, 1, SecNo) Then
                            InsYEnd = StaEl(X, 1, SecNo)
                            InsXEnd = StaEl(X, 0, SecNo)
                            HStart = True
                        End If
                        If InsXEnd > 0 Or InsYEnd > 0 Then
                            ' At a start, the path moves to the water edge, InsXBegin keeps that
                            ' station, and the point itself becomes the next vertex, so the ground
                            ' below the water is traced.
                            If HStart Then
                                X1 = InsXEnd + Scx
                                Y1 = InsYEnd
                                sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                                InsXBegin = InsXEnd
                                InsYEnd = StaEl(X, 1, SecNo)
                                InsXEnd = StaEl(X, 0, SecNo)
                                HStart = False
                            End If
                            X2 = InsXEnd + Scx
                            Y2 = InsYEnd
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                            ' At an end, the outline runs from the exit edge back along the water
                            ' level to InsXBegin and closes at the start vertex, making a filled
                            ' polygon. InsYBegin receives the exit station, and the end values are
                            ' zeroed so dry points after it add nothing. The same entry-to-exit
                            ' span is added to sDataZero as a horizontal line at ChEGL.
                            If LStart Then
                                InsYBegin = InsXEnd
                                X2 = InsXBegin + Scx
                                Y2 = InsYEnd
                                sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                                LStart = False
                                sData = sData & " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                                InsXEnd = 0
                                InsYEnd = 0
                                sDataZero = sDataZero & " M " & Convert.ToString(XCanvasCh(InsXBegin + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChEGL(SecNo)), CultureInfo.InvariantCulture)
                                sDataZero = sDataZero & " L " & Convert.ToString(XCanvasCh(InsYBegin + Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(ChEGL(SecNo)), CultureInfo.InvariantCulture)
                            End If
                        End If
                    End If
                Next X
                ' The dashed ChEGL line is drawn only for channel and weir sections with the EGL
                ' box checked.
                If sData <> "" Then
                    path.Data = Geometry.Parse(sData)
                    CanvasCh.Children.Add(path)
                    If CheckEGLCh.IsChecked = True And SectionType(SecNo) <> "Bridge" And SectionType(SecNo) <> "Culvert" Then
                        Dim EGLPath As Path = New Path
                        EGLPath.Stroke = LineColor
                        EGLPath.StrokeThickness = 1
                        EGLPath.StrokeDashArray = LineDashArray
                        EGLPath.Data = Geometry.Parse(sDataZero)
                        CanvasCh.Children.Add(EGLPath)
                    End If
                End If

                ' ChLeft is the uncapped level for this section type, so it can show a surface
                ' that the cap above hid.
                Select Case SectionType(SecNo)
                    Case "Channel"
                        ChLeft = ChHGL(SecNo)
                    Case "Bridge"
                        ChLeft = HgUp(SecNo)
                    Case "Culvert"
                        If QOT(SecNo) > 0 Then
                            ChLeft = HgJ(SecNo)
                        Else
                            ChLeft = HgUp(SecNo)
                        End If
                    Case "Weir"
                        ChLeft = ChHGL(SecNo)
                End Select
                ' On the last pass, if that level is above the left end, a thick line is drawn at
                ' that level across the whole section, from the first point to FindMaxSta. A
                ' warning is placed 1.8 text heights below the bottom line, under the "Looking
                ' upstream" note.
                If ChLeft > StaEl(1, 1, SecNo) And K = 1 Then
                    path = New Path
                    path.Stroke = HGLBrush
                    path.StrokeThickness = 2
                    X1 = StaEl(1, 0, SecNo) + Scx
                    Y1 = ChLeft
                    sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                    X2 = FindMaxSta(SecNo) + Scx
                    Y2 = Y1
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    path.Data = Geometry.Parse(sData)
                    CanvasCh.Children.Add(path)
                    TextBlock = New Label
                    TextBlock.IsHitTestVisible = False
                    TextBlock.Content = "WARNING: Water Surface Exceeds Geometric Channel Data"
                    TextBlock.Foreground = Brushes.Black
                    TextBlock.FontFamily = New FontFamily("Arial Italic")
                    TextBlock.FontSize = 10
                    TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = TextBlock.DesiredSize
                    X1 = XCanvasCh(BeginX)
                    Y1 = YCanvasCh(BottomY)
                    Canvas.SetLeft(TextBlock, X1) 'Left of axis
                    Canvas.SetTop(TextBlock, Y1 + 1.8 * textSize.Height) 'below bottom line
                    CanvasCh.Children.Add(TextBlock)
                End If
                'Render bridge and culvert deck
                If SectionType(SecNo) = "Bridge" And K = 1 Then
                    ' Structures are drawn after their water so they paint over it.
                    ' DrawBridgeScour must run before InsXBegin and InsYBegin are reset, since it
                    ' receives the entry and exit stations of this pass. The culvert is drawn
                    ' after its first pass and the weir after its only pass.
                    If CheckScourSec.IsChecked And ScourD50(SecNo) > 0 Then DrawBridgeScour(HGLProfUp, Scx, InsXBegin, InsYBegin)
                    DrawBridgeDeck(Scx)
                End If
                If SectionType(SecNo) = "Culvert" And K = 2 Then DrawCulvert(Scx)
                If SectionType(SecNo) = "Weir" And K = 1 Then DrawWeir(Scx)
                sData = ""
                InsXBegin = 0 : InsYBegin = 0 : InsXEnd = 0 : InsYEnd = 0
            Next K
            'Render Centroids
            If CheckShowCentroids.IsChecked And ResultsAreCurrent And (CentroidLOBY(SecNo) > 0.0 Or CentroidY(SecNo) > 0.0 Or CentroidROBY(SecNo) > 0.0) _
                            And ((SectionType(SecNo) = "Channel" And ChHGL(SecNo) + 0.0001 >= Cd(SecNo) + ChInvEl(SecNo)) Or SectionType(SecNo) = "Bridge") Then
                ' Centroids are shown for bridges, and for channels whose ChHGL reaches Cd plus
                ' the invert, allowing 0.0001 for rounding. Each dot is 7 pixels, centered on its
                ' station plus Scx.
                Dim ThisCentroid As Ellipse = New Ellipse
                If CentroidLOBY(SecNo) > 0.0 Then
                    ThisCentroid = New Ellipse
                    ThisCentroid.Fill = HGLBrush
                    ThisCentroid.Opacity = 0.7
                    ThisCentroid.Height = 7
                    ThisCentroid.Width = ThisCentroid.Height
                    X1 = XCanvasCh(CentroidLOBX(SecNo) + Scx)
                    ' The centroid depth is measured down from the water level: HgUp for bridges,
                    ' ChHGL otherwise.
                    If SectionType(SecNo) = "Bridge" Then
                        Y1 = YCanvasCh(HgUp(SecNo) - CentroidLOBY(SecNo))
                    Else
                        Y1 = YCanvasCh(ChHGL(SecNo) - CentroidLOBY(SecNo))
                    End If
                    Canvas.SetLeft(ThisCentroid, X1 - 0.5 * ThisCentroid.Width)
                    Canvas.SetTop(ThisCentroid, Y1 - 0.5 * ThisCentroid.Height)
                    CanvasCh.Children.Add(ThisCentroid)
                End If
                If CentroidX(SecNo) > 0.0 Then
                    ThisCentroid = New Ellipse
                    ThisCentroid.Fill = HGLBrush
                    ThisCentroid.Opacity = 0.7
                    ThisCentroid.Height = 7
                    ThisCentroid.Width = ThisCentroid.Height
                    X1 = XCanvasCh(CentroidX(SecNo) + Scx)
                    If SectionType(SecNo) = "Bridge" Then
                        Y1 = YCanvasCh(HgUp(SecNo) - CentroidY(SecNo))
                    Else
                        Y1 = YCanvasCh(ChHGL(SecNo) - CentroidY(SecNo))
                    End If
                    Canvas.SetLeft(ThisCentroid, X1 - 0.5 * ThisCentroid.Width)
                    Canvas.SetTop(ThisCentroid, Y1 - 0.5 * ThisCentroid.Height)
                    CanvasCh.Children.Add(ThisCentroid)
                End If
                If CentroidROBY(SecNo) > 0.0 Then
                    ThisCentroid = New Ellipse
                    ThisCentroid.Fill = HGLBrush
                    ThisCentroid.Opacity = 0.7
                    ThisCentroid.Height = 7
                    ThisCentroid.Width = ThisCentroid.Height
                    X1 = XCanvasCh(CentroidROBX(SecNo) + Scx)
                    If SectionType(SecNo) = "Bridge" Then
                        Y1 = YCanvasCh(HgUp(SecNo) - CentroidROBY(SecNo))
                    Else
                        Y1 = YCanvasCh(ChHGL(SecNo) - CentroidROBY(SecNo))
                    End If
                    Canvas.SetLeft(ThisCentroid, X1 - 0.5 * ThisCentroid.Width)
                    Canvas.SetTop(ThisCentroid, Y1 - 0.5 * ThisCentroid.Height)
                    CanvasCh.Children.Add(ThisCentroid)
                End If
            End If
            Catch ex As Exception
                Msg = "An error occurred during water surface rendering." & vbCr & "Please check channel data for integrity."
                MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK)
            End Try
        End If
        ' Draw ineffective flow areas
        DrawIneffectFlow(HGLProfUp)
        'Draw ground profile as required
        If CheckShowTIN.IsChecked And SurfaceON And ShowTIN Then
            ' The ground profile is drawn only when the box is checked and the difference test set
            ' ShowTIN. It uses the same one-Scx shift as the section.
            Dim ThisPath As Path = New Path
            ThisPath.Stroke = System.Windows.Media.Brushes.DarkGoldenrod
            ThisPath.StrokeThickness = 2
            ThisPath.IsHitTestVisible = False
            Dim nn As Integer = UBound(GrndSta)
            X1 = XCanvasCh(GrndSta(0) + 1 * Scx)
            Y1 = YCanvasCh(GrndEl(0))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            For X = 1 To nn
                X2 = XCanvasCh(GrndSta(X) + 1 * Scx)
                Y2 = YCanvasCh(GrndEl(X))
                If X2 > 0 Or Y2 > 0 Then sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X
            ThisPath.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(ThisPath)
        End If

        'Render face of section
        EmbankPath1 = New Path
        EmbankPath1 = New Path
        ' With current results and no scour view, the outline is a 6-pixel band pushed down 3
        ' pixels, so its upper edge sits on the ground line and it does not cover the water fill.
        ' Otherwise it is a 3-pixel LineColor line with no offset.
        If ResultsAreCurrent Then
            Inset = 3
            EmbankPath1.Stroke = EmbankBrushPlan
            If CheckScourSec.IsChecked = True And ScourD50(SecNo) > 0 Then
                EmbankPath1.Stroke = LineColor
                EmbankPath1.StrokeThickness = 3
                Inset = 0
            Else
                EmbankPath1.StrokeThickness = Inset * 2
            End If
        Else
            EmbankPath1.Stroke = LineColor
            EmbankPath1.StrokeThickness = 3
            Inset = 0
        End If
        EmbankPath1.IsHitTestVisible = False
        'for stepping & plotting discrete XOverbank values must take X and Y from the same point
        X1 = StaEl(1, 0, SecNo) : Y1 = StaEl(1, 1, SecNo)
        sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1) + Inset, CultureInfo.InvariantCulture)
        For X = 1 To MaxSecPts
            X2 = StaEl(X, 0, SecNo) : Y2 = StaEl(X, 1, SecNo)
            If X2 > 0 Or Y2 > 0 Then
                sData = sData & " L " & Convert.ToString(XCanvasCh(X2 + 1 * Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2) + Inset, CultureInfo.InvariantCulture)
                InsXEnd = X2
                InsYEnd = Y2
            End If
        Next X
        ' After the last point with data, the outline runs one more Scx to the right at that
        ' point's elevation.
        X2 = InsXEnd + 2 * Scx
        Y2 = InsYEnd
        sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2) + Inset, CultureInfo.InvariantCulture)
        ' While reversing, the outline's ScaleX is animated from -1 to 1 over 0.75 seconds about
        ' the middle of the plotted range, so the section appears to flip into place.
        If ImReversing Then
            Dim ScaleTrans As New ScaleTransform
            ScaleTrans.CenterX = XCanvasCh(BeginX + Scx * XTicks * 0.5 - Scx * 0.5)
            EmbankPath1.RenderTransform = ScaleTrans
            Dim animation As New Media.Animation.DoubleAnimation
            Dim storyboard As New Media.Animation.Storyboard
            animation.From = -1.0
            animation.To = 1.0
            animation.Duration = New Duration(TimeSpan.FromSeconds(0.75))
            Media.Animation.Storyboard.SetTargetProperty(animation, New PropertyPath("RenderTransform.ScaleX"))
            Media.Animation.Storyboard.SetTarget(animation, EmbankPath1)
            storyboard.Children.Add(animation)
            storyboard.Begin()
        End If
        EmbankPath1.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(EmbankPath1)
        ' A left overbank marker is drawn only for a positive BStaL. Its foot elevation comes from
        ' the section point whose station equals BStaL exactly; with no exact match, Y1 keeps its
        ' previous value.
        If BStaL(SecNo) > 0 Then
            Dim ThisPath As Path = New Path
            sData = ""
            ThisPath.Stroke = Brushes.DarkGreen
            ThisPath.IsHitTestVisible = False
            ThisPath.Opacity = 0.5
            ThisPath.StrokeThickness = 3
            ThisPath.StrokeDashArray = LineDashArray
            X1 = BStaL(SecNo) + Scx
            For X = 1 To MaxSecPts
                If BStaL(SecNo) = StaEl(X, 0, SecNo) Then
                    Y1 = StaEl(X, 1, SecNo)
                    Exit For
                End If
            Next X
            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
            X2 = X1
            ' The marker rises to the water level, ChHGL for channels and HgDn for bridges, but
            ' never below the ground point. Without results it rises to the first point's
            ' elevation. Bridge markers stop at the low chord when one is set, and culvert and
            ' weir markers have zero height.
            Select Case SectionType(SecNo)
                Case "Channel"
                    If ResultsAreCurrent Then
                        Y2 = ChHGL(SecNo)
                        If Y2 < Y1 Then Y2 = Y1
                    Else
                        Y2 = StaEl(1, 1, SecNo)
                    End If
                Case "Bridge"
                    If ResultsAreCurrent Then
                        Y2 = HgDn(SecNo)
                        If Y2 < Y1 Then Y2 = Y1
                    Else
                        Y2 = StaEl(1, 1, SecNo)
                    End If
                    'Limit XOverbank to Low Chord elevation
                    If Y2 > LCrdEl(SecNo) And LCrdEl(SecNo) > 0 Then Y2 = LCrdEl(SecNo)
                Case "Culvert"
                    Y2 = Y1

                Case "Weir"
                    Y2 = Y1
            End Select
            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
            ThisPath.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(ThisPath)
        End If
        ' The right marker follows the same rules and is drawn only when BStaR lies short of the
        ' largest station returned by FindMaxSta.
        If BStaR(SecNo) < FindMaxSta(SecNo) Then
            Dim ThisPath As Path = New Path
            sData = ""
            ThisPath.Stroke = Brushes.DarkGreen
            ThisPath.IsHitTestVisible = False
            ThisPath.Opacity = 0.5
            ThisPath.StrokeThickness = 3
            ThisPath.StrokeDashArray = LineDashArray
            X1 = BStaR(SecNo) + Scx
            For X = 1 To MaxSecPts
                If BStaR(SecNo) = StaEl(X, 0, SecNo) Then
                    Y1 = StaEl(X, 1, SecNo)
                    Exit For
                End If
            Next X
            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
            X2 = X1
            Select Case SectionType(SecNo)
                Case "Channel"
                    If ResultsAreCurrent Then
                        Y2 = ChHGL(SecNo)
                        If Y2 < Y1 Then Y2 = Y1
                    Else
                        Y2 = StaEl(1, 1, SecNo)
                    End If
                Case "Bridge"
                    If ResultsAreCurrent Then
                        Y2 = HgDn(SecNo)
                        If Y2 < Y1 Then Y2 = Y1
                    Else
                        Y2 = StaEl(1, 1, SecNo)
                    End If
                    'Limit XOverbank to Low Chord elevation
                    If Y2 > LCrdEl(SecNo) And LCrdEl(SecNo) > 0 Then Y2 = LCrdEl(SecNo)
                Case "Culvert"
                    Y2 = Y1

                Case "Weir"
                    Y2 = Y1
            End Select
            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
            ThisPath.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(ThisPath)
        End If
        ' The legend runs along the bottom, starting 10 pixels from the left and 15 pixels above
        ' the canvas bottom. Each entry puts its label at X1, then a swatch 4.5 percent of the
        ' canvas width long, and leaves X1 at the swatch end for the next entry. The order of
        ' these blocks is therefore the order on screen.
        X1 = 10.0 : Y1 = CanvasCh.Height - 15.0
        If (BStaL(SecNo) > 0.0 Or BStaR(SecNo) < FindMaxSta(SecNo)) And (SectionType(SecNo) = "Channel" Or SectionType(SecNo) = "Bridge") Then
            TextBlock = New Label
            TextBlock.Content = "Overbank Sta "
            TextBlock.Foreground = Brushes.Black
            TextBlock.FontFamily = New FontFamily("Arial")
            TextBlock.FontSize = ILeft
            TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = TextBlock.DesiredSize
            Canvas.SetLeft(TextBlock, X1)
            Canvas.SetTop(TextBlock, Y1 - textSize.Height * 0.5) 'center text vertically
            CanvasCh.Children.Add(TextBlock)
            'back up one to hook in with end of text
            EmbankPath = New Path
            EmbankPath.Stroke = Brushes.DarkGreen
            EmbankPath.Opacity = 0.5
            EmbankPath.StrokeThickness = 3
            EmbankPath.StrokeDashArray = LineDashArray
            X1 = X1 + textSize.Width
            X2 = X1 + CanvasCh.Width * 0.045
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            EmbankPath.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(EmbankPath)
            X1 = X2
        End If
        ' Ineffective-area entries apply only to channels where both stations of a bank are set.
        ' The left entry reads "Blocked Obstruction" when InEffLB is set; otherwise it reads
        ' "Ineffective Flow Area" and sets BlockedObstructionROB.
        If SectionType(SecNo) = "Channel" Then
            If (StaInEffL(0, SecNo) > 0.0 And StaInEffL(1, SecNo) > 0.0) _
                Or (StaInEffR(0, SecNo) > 0.0 And StaInEffR(1, SecNo) > 0.0) Then
                Dim BlockedObstructionLOB As Boolean = False
                Dim BlockedObstructionROB As Boolean = False
                If StaInEffL(0, SecNo) > 0.0 And StaInEffL(1, SecNo) > 0.0 Then
                    TextBlock = New Label
                    If InEffLB(SecNo) = True Then
                        TextBlock.Content = "  Blocked Obstruction "
                        BlockedObstructionLOB = True
                    Else
                        TextBlock.Content = "  Ineffective Flow Area "
                        BlockedObstructionROB = True
                    End If
                    TextBlock.Foreground = Brushes.Black
                    TextBlock.FontFamily = New FontFamily("Arial")
                    TextBlock.FontSize = ILeft
                    TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = TextBlock.DesiredSize
                    Canvas.SetLeft(TextBlock, X1)
                    Canvas.SetTop(TextBlock, Y1 - textSize.Height * 0.5) 'center text vertically
                    CanvasCh.Children.Add(TextBlock)
                    'back up one to hook in with end of text
                    EmbankPath = New Path
                    If InEffLB(SecNo) = True Then
                        EmbankPath.Stroke = Brushes.Gray
                        EmbankPath.Opacity = 1.0
                    Else
                        EmbankPath.Stroke = Brushes.DarkGreen
                        EmbankPath.Opacity = 0.5
                    End If
                    EmbankPath.StrokeThickness = 5
                    X1 = X1 + textSize.Width
                    X2 = X1 + CanvasCh.Width * 0.045
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    Y2 = Y1
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                    EmbankPath.Data = Geometry.Parse(sData)
                    CanvasCh.Children.Add(EmbankPath)
                    X1 = X2
                End If
                ' The right entry reads "Blocked Obstruction" only when InEffRB is set and the
                ' left entry was not blocked. Otherwise it reads "Ineffective Flow Area", but only
                ' while BlockedObstructionROB is still False. When neither holds, the label is
                ' built but never added. Its swatch colour follows InEffRB.
                If StaInEffR(0, SecNo) > 0.0 And StaInEffR(1, SecNo) > 0.0 Then
                    Dim ShowIneffRB As Boolean = False
                    TextBlock = New Label
                    If InEffRB(SecNo) = True And BlockedObstructionLOB = False Then
                        TextBlock.Content = "  Blocked Obstruction "
                        ShowIneffRB = True
                    ElseIf BlockedObstructionROB = False Then
                        TextBlock.Content = "  Ineffective Flow Area "
                        ShowIneffRB = True
                    End If
                    If ShowIneffRB = True Then
                        TextBlock.Foreground = Brushes.Black
                        TextBlock.FontFamily = New FontFamily("Arial")
                        TextBlock.FontSize = ILeft
                        TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        textSize = TextBlock.DesiredSize
                        Canvas.SetLeft(TextBlock, X1)
                        Canvas.SetTop(TextBlock, Y1 - textSize.Height * 0.5) 'center text vertically
                        CanvasCh.Children.Add(TextBlock)
                        'back up one to hook in with end of text
                        EmbankPath = New Path
                        If InEffRB(SecNo) = True Then
                            EmbankPath.Stroke = Brushes.Gray
                            EmbankPath.Opacity = 1.0
                        Else
                            EmbankPath.Stroke = Brushes.DarkGreen
                            EmbankPath.Opacity = 0.5
                        End If
                        EmbankPath.StrokeThickness = 5
                        X1 = X1 + textSize.Width
                        X2 = X1 + CanvasCh.Width * 0.045
                        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                        Y2 = Y1
                        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                        EmbankPath.Data = Geometry.Parse(sData)
                        CanvasCh.Children.Add(EmbankPath)
                        X1 = X2
                    End If
                End If
            End If
        End If
        ' The water-surface entry appears only with current results and names ProfileName.
        If ResultsAreCurrent Then
            TextBlock = New Label
            TextBlock.Content = "  Water Surface, " & ProfileName & " "
            TextBlock.Foreground = Brushes.Black
            TextBlock.FontFamily = New FontFamily("Arial")
            TextBlock.FontSize = ILeft
            TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = TextBlock.DesiredSize
            Canvas.SetLeft(TextBlock, X1)
            Canvas.SetTop(TextBlock, Y1 - textSize.Height * 0.5) 'center text vertically
            CanvasCh.Children.Add(TextBlock)
            'back up one to hook in with end of text
            EmbankPath = New Path
            EmbankPath.Stroke = HGLBrush
            EmbankPath.Opacity = 0.7
            EmbankPath.StrokeThickness = 5
            X1 = X1 + textSize.Width
            X2 = X1 + CanvasCh.Width * 0.045
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            EmbankPath.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(EmbankPath)
            X1 = X2
        End If
        ' The centroid entry uses the same condition as the centroid dots above, and its swatch is
        ' a single 6-pixel dot.
        If CheckShowCentroids.IsChecked And ResultsAreCurrent And (CentroidLOBY(SecNo) > 0.0 Or CentroidY(SecNo) > 0.0 Or CentroidROBY(SecNo) > 0.0) _
                        And ((SectionType(SecNo) = "Channel" And ChHGL(SecNo) + 0.0001 >= Cd(SecNo) + ChInvEl(SecNo)) Or SectionType(SecNo) = "Bridge") Then
            TextBlock = New Label
            TextBlock.Content = "  Flow Path Centroid  "
            TextBlock.Foreground = Brushes.Black
            TextBlock.FontFamily = New FontFamily("Arial")
            TextBlock.FontSize = ILeft
            TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = TextBlock.DesiredSize
            Canvas.SetLeft(TextBlock, X1)
            Canvas.SetTop(TextBlock, Y1 - textSize.Height * 0.5) 'center text vertically
            CanvasCh.Children.Add(TextBlock)
            Y2 = Y1
            Dim ThisCentroid As Ellipse = New Ellipse
            ThisCentroid = New Ellipse
            ThisCentroid.Stroke = HGLBrush
            ThisCentroid.StrokeThickness = 1
            ThisCentroid.Fill = HGLBrush
            ThisCentroid.Opacity = 0.6
            ThisCentroid.Height = 6
            ThisCentroid.Width = ThisCentroid.Height
            X1 = X1 + textSize.Width
            X2 = X1 + 1.0 * ThisCentroid.Width
            Canvas.SetLeft(ThisCentroid, X1 - 0.5 * ThisCentroid.Width)
            Canvas.SetTop(ThisCentroid, Y1 - 0.5 * ThisCentroid.Height)
            CanvasCh.Children.Add(ThisCentroid)
            'back up one to hook in with end of text
            X1 = X2
        End If
        If CheckEGLCh.IsChecked = True And ResultsAreCurrent Then
            TextBlock = New Label
            TextBlock.Content = "  Energy Grade Line  "
            TextBlock.Foreground = Brushes.Black
            TextBlock.FontFamily = New FontFamily("Arial")
            TextBlock.FontSize = ILeft
            TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = TextBlock.DesiredSize
            Canvas.SetLeft(TextBlock, X1)
            Canvas.SetTop(TextBlock, Y1 - textSize.Height * 0.5) 'center text vertically
            CanvasCh.Children.Add(TextBlock)
            'back up one to hook in with end of text
            EmbankPath = New Path
            EmbankPath.Stroke = Brushes.Gray
            EmbankPath.StrokeThickness = 2
            EmbankPath.StrokeDashArray = LineDashArray
            X1 = X1 + textSize.Width
            X2 = X1 + CanvasCh.Width * 0.045
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            EmbankPath.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(EmbankPath)
            X1 = X2
        End If
        If SurfaceON And ShowTIN Then
            TextBlock = New Label
            TextBlock.Content = "  TIN Surface  "
            TextBlock.Foreground = Brushes.Black
            TextBlock.FontFamily = New FontFamily("Arial")
            TextBlock.FontSize = ILeft
            TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = TextBlock.DesiredSize
            Canvas.SetLeft(TextBlock, X1)
            Canvas.SetTop(TextBlock, Y1 - textSize.Height * 0.5) 'center text vertically
            CanvasCh.Children.Add(TextBlock)
            'back up one to hook in with end of text
            EmbankPath = New Path
            EmbankPath.Stroke = Brushes.DarkGoldenrod
            EmbankPath.StrokeThickness = 2
            X1 = X1 + textSize.Width
            X2 = X1 + CanvasCh.Width * 0.045
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            EmbankPath.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(EmbankPath)
            X1 = X2
        End If
        ' The scour entries need current results, a checked scour box and a positive ScourD50 for
        ' this section.
        If ResultsAreCurrent And CheckScourSec.IsChecked And ScourD50(SecNo) > 0.0 Then
            TextBlock = New Label
            TextBlock.Content = "   Contraction Scour "
            TextBlock.Foreground = Brushes.Black
            TextBlock.FontFamily = New FontFamily("Arial")
            TextBlock.FontSize = ILeft
            TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = TextBlock.DesiredSize
            Canvas.SetLeft(TextBlock, X1)
            Canvas.SetTop(TextBlock, Y1 - textSize.Height * 0.5) 'center text vertically
            CanvasCh.Children.Add(TextBlock)
            'back up one to hook in with end of text
            EmbankPath = New Path
            EmbankPath.Stroke = Brushes.DarkGoldenrod
            EmbankPath.StrokeThickness = 4
            X1 = X1 + textSize.Width
            X2 = X1 + CanvasCh.Width * 0.045
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            EmbankPath.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(EmbankPath)
            X1 = X2
            ' The pier scour entry is added only when at least one pier has a positive scour depth
            ' at this section.
            Dim HasPierScour As Boolean = False
            Dim ViewLink As TextBlock
            For X = 1 To MaxPiers
                If ScourDepthPiers(X, SecNo) > 0.0 Then
                    HasPierScour = True
                    Exit For
                End If
            Next
            If HasPierScour Then
                TextBlock = New Label
                TextBlock.Content = "   Pier Scour "
                TextBlock.Foreground = Brushes.Black
                TextBlock.FontFamily = New FontFamily("Arial")
                TextBlock.FontSize = ILeft
                TextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                textSize = TextBlock.DesiredSize
                Canvas.SetLeft(TextBlock, X1)
                Canvas.SetTop(TextBlock, Y1 - textSize.Height * 0.5) 'center text vertically
                CanvasCh.Children.Add(TextBlock)
                'back up one to hook in with end of text
                EmbankPath = New Path
                EmbankPath.Stroke = Brushes.DarkGoldenrod
                EmbankPath.StrokeThickness = 4
                EmbankPath.StrokeDashArray = LineDashArray
                X1 = X1 + textSize.Width
                X2 = X1 + CanvasCh.Width * 0.045
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                Y2 = Y1
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                EmbankPath.Data = Geometry.Parse(sData)
                CanvasCh.Children.Add(EmbankPath)
            End If
            ' Two links, named Profile and Section, sit near the middle of the canvas at 90
            ' percent of its height. The link for the current view, set by ScourProfView, is light
            ' gray and ignores clicks; the other is gray and clickable.
            ViewLink = New TextBlock
            ViewLink.Text = "Profile"
            ViewLink.Name = "Profile"
            ViewLink.Cursor = System.Windows.Input.Cursors.Hand
            ViewLink.ToolTip = "Click to view bridge scour profile"
            If ScourProfView Then
                ViewLink.Foreground = Brushes.LightGray
                ViewLink.IsHitTestVisible = False
            Else
                ViewLink.Foreground = Brushes.Gray
                ViewLink.IsHitTestVisible = True
            End If
            ViewLink.FontFamily = New FontFamily("Arial Bold")
            ViewLink.FontSize = 18
            ViewLink.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = ViewLink.DesiredSize
            X1 = CanvasCh.Width * 0.5
            Y1 = CanvasCh.Height * 0.9
            Canvas.SetLeft(ViewLink, X1 - 1.9 * textSize.Width)
            Canvas.SetTop(ViewLink, Y1)
            CanvasCh.Children.Add(ViewLink)

            ViewLink = New TextBlock
            ViewLink.Text = "Section"
            ViewLink.Name = "Section"
            ViewLink.Cursor = System.Windows.Input.Cursors.Hand
            ViewLink.ToolTip = "Click to view bridge scour section"
            If ScourProfView Then
                ViewLink.Foreground = Brushes.Gray
                ViewLink.IsHitTestVisible = True
            Else
                ViewLink.Foreground = Brushes.LightGray
                ViewLink.IsHitTestVisible = False
            End If
            ViewLink.FontFamily = New FontFamily("Arial Bold")
            ViewLink.FontSize = 18
            ViewLink.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = ViewLink.DesiredSize
            Canvas.SetLeft(ViewLink, X1 - 0.5 * textSize.Width)
            Canvas.SetTop(ViewLink, Y1)
            CanvasCh.Children.Add(ViewLink)
        End If
        ' With the centerline box checked, a gray line marks half of the largest station, with a
        ' CL label beneath it. A red draggable marker named Centerline marks CLSta, and while
        ' dragging, the marker and its label ignore hit tests.
        If CheckCLSta.IsChecked Then
            Dim CL As Single = FindMaxSta(SecNo) * 0.5
            Dim CLPath As Path = New Path
            CLPath.Stroke = Brushes.Gray
            CLPath.Fill = Brushes.Gray
            CLPath.StrokeThickness = 2
            CLPath.Opacity = 1
            X1 = XCanvasCh(CL + Scx)
            ' Both lines start below the bottom line and stop one spacing below the top, leaving
            ' room for the marker's circle.
            Y1 = YCanvasCh(BottomY) + CanvasCh.Height * 0.025
            X2 = X1
            Y2 = YCanvasCh(TopY - Scy)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            CLPath.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(CLPath)
            Dim textblock2 As TextBlock = New TextBlock
            textblock2.Text = "CL"
            textblock2.Foreground = Brushes.Black
            textblock2.FontFamily = New FontFamily("Arial")
            textblock2.FontSize = ILeft
            textblock2.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = textblock2.DesiredSize
            Canvas.SetLeft(textblock2, X1 - textSize.Width * 0.5)
            Canvas.SetTop(textblock2, Y1 + textSize.Height * 0.5)
            CanvasCh.Children.Add(textblock2)

            CLPath = New Path
            CLPath.Stroke = Brushes.Red
            CLPath.Fill = Brushes.White
            CLPath.StrokeThickness = 3
            CLPath.Opacity = 1
            CLPath.Name = "Centerline"
            CLPath.ToolTip = "Where Cross-Section Intersects Reach" & vbCr & "Drag to move"
            CLPath.Cursor = System.Windows.Input.Cursors.Hand
            If IsDragging Then CLPath.IsHitTestVisible = False
            X1 = XCanvasCh(CLSta(SecNo) + Scx)
            Y1 = YCanvasCh(BottomY) + CanvasCh.Height * 0.01
            X2 = X1
            Y2 = YCanvasCh(TopY - Scy)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            ' The circle is an arc of radius r with the large-arc flag set, running from a point
            ' 0.01 above its end back to that end. An arc whose endpoints coincide is not
            ' rendered, so this small offset gives a near-full circle. The section number is
            ' centered r to the left of the arc start, which puts it over the top of the line.
            Dim r As Single = 16
            X2 = X2 + r
            Y2 = Y2 - r
            sData = sData & " M " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 - 0.01, CultureInfo.InvariantCulture)
            sData = sData & " A " & Convert.ToString(r, CultureInfo.InvariantCulture) & "," & Convert.ToString(r, CultureInfo.InvariantCulture) & ",0,1,0," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            CLPath.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(CLPath)

            textblock2 = New TextBlock

            textblock2.Text = SecNo.ToString
            textblock2.ToolTip = "Where Cross-Section Intersects Reach" & vbCr & "Drag to move"
            textblock2.Name = "Centerline"
            textblock2.Cursor = System.Windows.Input.Cursors.Hand
            textblock2.Foreground = Brushes.Black
            If IsDragging Then textblock2.IsHitTestVisible = False
            textblock2.FontFamily = New FontFamily("Arial")
            textblock2.FontSize = r
            textblock2.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = textblock2.DesiredSize
            Canvas.SetLeft(textblock2, X2 - r - textSize.Width * 0.5)
            Canvas.SetTop(textblock2, Y2 - textSize.Height * 0.5)
            CanvasCh.Children.Add(textblock2)
        End If
        ' Without current results and while not dragging, points are marked with 7-pixel dark red
        ' dots. This happens only for sections with at most 50 points that have both a positive
        ' station and a positive elevation.
        If ResultsAreCurrent = False And Not IsDragging Then
            Dim NumPts As Integer = 0
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SecNo) > 0.0 And StaEl(X, 1, SecNo) > 0.0 Then NumPts = NumPts + 1
            Next
            If NumPts <= 50 Then
                For X = 1 To MaxSecPts
                    X2 = StaEl(X, 0, SecNo) + Scx
                    Y2 = StaEl(X, 1, SecNo)
                    If X2 - Scx > 0 Or Y2 > 0 Then
                        Dim ThisMarker As Ellipse = New Ellipse
                        ThisMarker.IsHitTestVisible = False
                        ThisMarker = New Ellipse
                        ThisMarker.Stroke = Brushes.DarkRed
                        ThisMarker.StrokeThickness = 1
                        ThisMarker.Fill = Brushes.DarkRed
                        ThisMarker.Height = 7
                        ThisMarker.Width = ThisMarker.Height
                        X1 = XCanvasCh(X2)
                        Y1 = YCanvasCh(Y2)
                        Canvas.SetLeft(ThisMarker, X1 - 0.5 * ThisMarker.Width)
                        Canvas.SetTop(ThisMarker, Y1 - 0.5 * ThisMarker.Height)
                        CanvasCh.Children.Add(ThisMarker)
                    End If
                Next X
            End If
        End If
        ' While adjusting, a dashed gray outline pairs this section's stations with the elevations
        ' stored under section index 0 of StaEl. It uses the same shift and the same right-hand
        ' extension as the section face.
        If ImAdjusting Then
            Dim path2 As Path
            path2 = New Path
            path2.Stroke = Brushes.Gray
            path2.StrokeThickness = 2
            path2.StrokeDashArray = LineDashArray
            X1 = StaEl(1, 0, SecNo) : Y1 = StaEl(1, 1, 0)
            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
            For X = 1 To MaxSecPts
                X2 = StaEl(X, 0, SecNo) : Y2 = StaEl(X, 1, 0)
                If X2 > 0 Or Y2 > 0 Then
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2 + 1 * Scx), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    InsXEnd = X2
                    InsYEnd = Y2
                End If
            Next X
            X2 = InsXEnd + 2 * Scx
            Y2 = InsYEnd
            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
            path2.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(path2)
        End If
    End Sub
End Class
