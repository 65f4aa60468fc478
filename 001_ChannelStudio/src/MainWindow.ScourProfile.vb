' Draws the contraction scour profile of one bridge section onto the CanvasCh canvas, reading the
' class-level section arrays at SecNo. PlotScourProfBr first clears the canvas. It then works out
' the elevation range from the invert, the deepest scour and the chord and water levels, and
' rounds that range into tick spacings stored in shared scale fields. Every later drawing step
' passes its coordinates through XCanvasCh and YCanvasCh after those fields are set, so the setup
' must come first. It then draws the grid, both axes and the titles, and hides the editing
' controls. When results are current it adds the water surface, scoured bed, original ground,
' dimension arrows and flow arrow, and in every case it adds the bridge deck, the legend and the
' Profile and Section switches.
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.Math
Imports System.Security.Permissions
Imports System.Windows.Media.Animation
Imports System.Deployment.Application
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Reads and overwrites shared fields (Z, X, Y, X1 through Y2, sData, and the scale and tick
    ''' fields), so callers should not rely on their values afterwards; Z ends equal to SecNo. When
    ''' results are current the arrays are also read at Z - 1 and Z + 1, so the section needs a
    ''' neighbour on each side within array bounds.
    ''' </summary>
    Private Sub PlotScourProfBr()

        ' This draws the bridge scour profile once per section on canvasch
        ' plot limits are based on the assumption that the highest water will be at the upstream (entrance) cross section

        CanvasCh.Children.Clear()

        Dim SaveSecNo As Integer, SaveZ As Integer

        SaveSecNo = SecNo

        ' SaveZ takes SecNo, so restoring Z from it further down leaves Z on the viewed section.
        SaveZ = SecNo
        Z = SecNo

        Dim ScourSc As Single
        ScourSc = 0.75        'The constraint for the scour depth

        Dim llb As Label    'label object
        Dim labsz As Size       ' label size
        Dim labfsize As Double = 12

        Dim scourdepth, scourdepthpier As Single

        scourdepth = 0
        scourdepthpier = 0

        ' Setup the plot area

        yMinS = 1000000   ' Set initial plot limits
        ' yMinS starts very high so the invert always replaces it, and yMaxS starts at zero so any
        ' positive chord or water elevation raises it.
        yMaxS = 0
        ' The x range covers only the bridge width. The reaches to the neighbouring sections are
        ' later clamped to two tick spacings so they fit in the left margin and past the right
        ' face.
        xMaxS = BrWid(Z) * 1.0
        xMinS = 0          ' set beginning of x scale

        ' a constraint on how high the plot Y limits is the deepest bottom of pier

        If ChInvEl(Z) < yMinS Then
            yMinS = ChInvEl(Z)
        End If

        ' scourdepth becomes the largest of the five abutment and bed scour depths, compared one
        ' at a time; negative depths never take it below zero.
        If ScourDepthAbutL(Z) > scourdepth Then scourdepth = ScourDepthAbutL(Z)
        If ScourDepthBedLOB(Z) > scourdepth Then scourdepth = ScourDepthBedLOB(Z)
        If ScourDepthBedCh(Z) > scourdepth Then scourdepth = ScourDepthBedCh(Z)
        If ScourDepthBedROB(Z) > scourdepth Then scourdepth = ScourDepthBedROB(Z)
        If ScourDepthAbutR(Z) > scourdepth Then scourdepth = ScourDepthAbutR(Z)

        ' take account of the deepest bottom of pier
        For X = 1 To MaxPiers
            ' The deepest pier scour over the MaxPiers slots is kept apart and then added, so the
            ' floor allows for both together. Example: bed 3.2, pier 5.0 and invert 92.0 give
            ' yMinS 83.8.
            If ScourDepthPiers(X, Z) > scourdepthpier Then scourdepthpier = ScourDepthPiers(X, Z)
        Next

        scourdepth = scourdepth + scourdepthpier
        yMinS = yMinS - scourdepth

        ' Returns with the canvas already cleared when the bridge width is zero or less, when the
        ' lowest elevation is at or below zero, or when SecNo is 0 (Nothing for an Integer is 0).
        If xMaxS <= 0 Or yMinS <= 0 Or SecNo = Nothing Then ' If invalid cross section or equal to the next cross section
            Exit Sub
        End If

        ' =============================================================================
        ' The profile will be plotted for the cross section at the upstream end of the bridge section

        If HCrdEl(SecNo) > yMaxS Then
            ' The top limit is the high chord at the viewed section, raised to the upstream water
            ' level only when results are current.
            yMaxS = HCrdEl(SecNo)
        End If

        If ResultsAreCurrent And HgUp(SecNo) > yMaxS Then
            yMaxS = HgUp(SecNo)
        End If

        ' For positive elevations this always takes the Else branch, moving yMaxS to the next
        ' whole number; a whole value also goes up by one. Example: 121.4 gives 122, and 122.0
        ' gives 123.
        If Fix(yMaxS + 1) - yMaxS > 1 Then
            yMaxS = Fix(yMaxS)
        Else
            yMaxS = Fix(yMaxS + 1)
        End If


        ' Fix truncates toward zero, so a positive minimum such as 91.7 drops to 91.
        yMinS = Fix(yMinS)

        ' GET AXIS SCALE X
        GetScx(xMaxS, xMinS)

        ' Scx is read right after GetScx and used as the x tick spacing from here on. The right
        ' limit is padded to two whole spacings past the bridge: BrWid 43 with Scx 10 gives (4 +
        ' 2) * 10 = 60, and XTicks = 6 + 2 = 8.
        xMaxS = (Fix(xMaxS / Scx) + 2) * Scx  ' makes a little empty space at the right
        XTicks = Int(xMaxS / Scx) + 2

        ' With XTicks counted two beyond the padded limit, this test holds for a positive spacing
        ' and pushes xMaxS out one more spacing, from 60 to 70 in the example.
        If XTicks * Scx >= xMaxS Then xMaxS = xMaxS + Scx

        ' Y AXIS SCALE
        YTicks = 6

        ' Metric units keep the truncated minimum as the floor; otherwise the floor goes one unit
        ' below it. Example: yMinS 91 gives BottomY 90.
        If GoMetric Then
            BottomY = CInt(yMinS)
        Else
            BottomY = Fix(yMinS) - 1
        End If

        ' Adds a quarter of the elevation range above the top for headroom: yMaxS 122 and yMinS 91
        ' give CInt(129.75) = 130.
        TopY = CInt(yMaxS + (yMaxS - yMinS) * 0.25)

        ' A first spacing from six equal intervals, truncated: (130 - 90) / 6 gives 6.
        Scy = Fix((TopY - BottomY) / YTicks)

        Dim TestScy As Single
        TestScy = Scy

        ' The cascade takes the largest step among 25, 20, 10, 5, 2 and 1 that fits in Scy and
        ' rounds Scy down to a multiple of it; a spacing of 6 gives 5 at the 5 step. When even
        ' Fix(Scy) is zero, as for a range under six units, 0.5 is used so the division below
        ' never sees zero.
        TestScy = Fix(Scy / 25) * 25
        If TestScy = 0 Then

            TestScy = Fix(Scy / 20) * 20
            If TestScy = 0 Then

                TestScy = Fix(Scy / 10) * 10
                If TestScy = 0 Then

                    TestScy = Fix(Scy / 5) * 5
                    If TestScy = 0 Then

                        TestScy = Fix(Scy / 2) * 2
                        If TestScy = 0 Then
                            TestScy = Fix(Scy)
                            If TestScy = 0 Then
                                TestScy = 0.5
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Test to see if lengthening the Y tick length can reach out to the max Y limit, and not more than one tick length away
        YTicks = CInt((TopY - BottomY) / TestScy)
        ' Recounts ticks for the chosen spacing and then adjusts by one. In the example 40 / 5
        ' gives 8, and since 90 + 5 * 8 = 130 is not below TopY the count drops to 7. A count that
        ' falls short gains one instead, so the top tick ends within one spacing of TopY.
        If (BottomY + (TestScy * YTicks)) < TopY Then
            YTicks = YTicks + 1
        ElseIf (BottomY + (TestScy * YTicks)) >= TopY Then
            YTicks = YTicks - 1
        End If

        Scy = TestScy

        ' If the floor sits two or more spacings below the data minimum, it is raised one spacing
        ' and a tick is removed. If the floor is not below the minimum, it is lowered one spacing
        ' and a tick is added. For Scy under 1 the step (1 / Scy) * Scy is 1. With BottomY 90 and
        ' yMinS 91, neither test holds.
        If BottomY + (2 * Scy) <= yMinS Then
            If Scy < 1 Then
                BottomY = CInt(BottomY + (1 / Scy) * Scy)
            Else
                BottomY = CInt(BottomY + Scy)
            End If
            YTicks = YTicks - 1

        ElseIf BottomY >= yMinS Then
            If Scy < 1 Then
                BottomY = CInt(BottomY - (1 / Scy) * Scy)
            Else
                BottomY = CInt(BottomY - Scy)
            End If
            YTicks = YTicks + 1
        End If

        ' TopY is recomputed to fall exactly on the last tick: 90 + 5 * 7 = 125.
        TopY = CInt(BottomY + Scy * YTicks)

        'make left scale be an integer
        BeginX = CInt(xMinS)

        ' REDEFINE SCALE LIMITS FOR FINAL DISPLAY OF DATA
        ' leave a little room at the top for the annotation label
        yMaxS = BottomY + 1.15 * (Scy * YTicks)
        ' The final y limits add 15 percent of the tick span above the floor's span and 11 percent
        ' of twice the span below the floor: 90 + 1.15 * 35 = 130.25 and 90 - 0.11 * 70 = 82.3.
        yMinS = BottomY - 0.11 * ((BottomY + (2 * (Scy * YTicks))) - BottomY)

        ' leave a little room at the right for the annotation label
        xMaxS = xMinS + 1.125 * (Scx * XTicks)
        ' The x limits widen by one eighth of the tick span on each side, using xMinS before it
        ' changes: with 8 ticks of 10 the range becomes -10 to 90.
        xMinS = xMinS - 0.125 * (Scx * XTicks)

        ' =============================================================================
        ' DRAW GRID LINES without TICKS
        Dim sX As Path = New Path
        ' sData is one shared string, reset before each path is built.
        sData = ""
        sX.Stroke = Brushes.LightGray
        sX.StrokeThickness = 1
        ' Hit testing is turned off on decorative shapes so they do not take mouse input meant for
        ' the elements under them.
        sX.IsHitTestVisible = False

        ' DRAW Horizontal GRID LINES
        Dim NumY As Single = CInt(Scy * 2)    ' number of grid lines from marker to marker
        ' NumY is the number of minor lines per tick interval, taken from twice the spacing and
        ' capped at 5. A spacing of 5 gives 10, which the second test turns into 5. A spacing of
        ' 25 gives 50, halved to 25, then set to 5. A spacing of 2 gives 4, and 0.5 gives 1.
        If NumY > 10 Then NumY = NumY / 2

        If NumY >= 10 Then NumY = 5

        Dim tY As Single

        ' Grid lines run from the left tick to the last x tick and do not reach into the margins.
        X1 = XCanvasCh(BeginX)
        X2 = XCanvasCh(BeginX + XTicks * Scx)
        ' Within each tick interval tY steps from X by 1 / NumY. The lines fall at fractions of
        ' the interval, and the last one lands on the next tick; the bottom tick itself gets no
        ' grid line here.
        For X = 0 To YTicks - 1
            tY = X
            For Y = 1 To CInt(NumY)
                tY = tY + (1 / NumY)
                Y1 = YCanvasCh(BottomY + tY * Scy)
                Y2 = Y1

                ' Coordinates are written with the invariant culture so the decimal mark is always
                ' a period. Geometry.Parse reads the path mini-language that way, and a comma
                ' decimal would be taken as a separator.
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next
        Next

        ' All grid segments share one Path built from many M and L pairs, rather than one shape
        ' per line.
        sX.Data = Geometry.Parse(sData)
        'add Path to CanvasCh 
        CanvasCh.Children.Add(sX)

        ' DRAW X AXIS TICKS AND SCALE

        ' create a Line  object
        Dim sY As Path = New Path  'line object for x axis
        ' AxisOffsetStaX puts the left face of the bridge two x spacings in from the left tick,
        ' leaving room for the reach to the previous section; with BeginX 0 and Scx 10 it is 20.
        Dim AxisOffsetStaX As Integer = CInt(BeginX + Scx * 2)
        sData = ""
        sY.Stroke = Brushes.DarkSlateGray
        sY.StrokeThickness = 1
        sY.IsHitTestVisible = False

        ' DRAW AXIS TICKS AND SCALE
        Dim TVal As Single

        ' One vertical tick line for each x tick from 0 to XTicks inclusive, running from one
        ' percent of the canvas height beyond the floor up to TopY.
        For X = 0 To XTicks
            X1 = XCanvasCh(BeginX + X * Scx)
            Y1 = YCanvasCh(BottomY) + 0.01 * CanvasCh.Height
            X2 = X1
            Y2 = YCanvasCh(TopY)

            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


            llb = New Label
            llb.IsHitTestVisible = False
            ' Tick labels are shifted so zero reads at AxisOffsetStaX: ticks at 0, 10 and 20 read
            ' -20, -10 and 0, and positions across the bridge read as positive.
            TVal = BeginX + X * Scx - AxisOffsetStaX
            ' Spacings of one or more show whole numbers, and smaller spacings keep one decimal.
            If Scx >= 1 Then
                llb.Content = Format(TVal, "0")
            Else
                llb.Content = Format(TVal, "0.0")
            End If
            llb.Foreground = Brushes.Black
            llb.FontFamily = New FontFamily("Arial")
            llb.FontSize = labfsize
            ' Measuring against an unbounded size fills DesiredSize before layout, and that size
            ' is used to centre the label on its tick.
            llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labsz = llb.DesiredSize

            Canvas.SetLeft(llb, X1 - 0.5 * labsz.Width)
            Canvas.SetTop(llb, Y1)
            CanvasCh.Children.Add(llb)

        Next

        sY.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(sY)

        ' "X" axis label
        llb = New Label
        llb.IsHitTestVisible = False
        llb.Content = "X (" & UnitFeet & ")"
        llb.Foreground = Brushes.Black
        llb.FontFamily = New FontFamily("Arial")
        llb.FontSize = labfsize
        llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labsz = llb.DesiredSize
        ' The x axis title sits under the last tick, one and a tenth label heights past the floor.
        X1 = XCanvasCh(BeginX + XTicks * Scx * 1)
        Y1 = YCanvasCh(BottomY)

        Canvas.SetLeft(llb, X1 - 0.5 * labsz.Width)
        Canvas.SetTop(llb, Y1 + 1.1 * labsz.Height)
        CanvasCh.Children.Add(llb)

        ' =============================================================================
        ' DRAW AND LABEL Y AXIS TICKS AND SCALE

        Dim sZ As Path = New Path  'line object for y axis
        sData = ""

        sZ.Stroke = Brushes.DarkSlateGray
        sZ.StrokeThickness = 1
        sZ.IsHitTestVisible = False

        ' DRAW AXIS TICKS AND SCALE                               
        Dim YTickNo As Integer
        For YTickNo = 0 To YTicks
            ' One horizontal tick line for each tick from BottomY to TopY, extending one percent
            ' of the canvas width past the grid on both sides.
            X1 = XCanvasCh(BeginX) - 0.01 * CanvasCh.Width
            X2 = XCanvasCh(BeginX + XTicks * Scx) + 0.01 * CanvasCh.Width
            Y1 = YCanvasCh(BottomY + YTickNo * Scy)
            Y2 = Y1

            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


            llb = New Label
            ' Fix on the value times 100 truncates the elevation to two decimals before
            ' formatting, so 92.347 shows as 92.34.
            llb.Content = Format(Fix((BottomY + YTickNo * Scy) * 100) / 100, UnitFormat)
            llb.Foreground = Brushes.Black
            llb.FontFamily = New FontFamily("Arial")
            llb.FontSize = labfsize
            llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labsz = llb.DesiredSize

            Canvas.SetLeft(llb, X1 - 1.2 * labsz.Width)
            Canvas.SetTop(llb, Y1 - 0.5 * labsz.Height)
            CanvasCh.Children.Add(llb)

            llb = New Label
            llb.IsHitTestVisible = False
            ' The right-hand scale shows the same tick elevation less the invert of the viewed
            ' section, so the invert reads zero, ticks above it read positive and ticks below it
            ' read negative.
            llb.Content = Format(Fix((BottomY + YTickNo * Scy) * 100) / 100 - ChInvEl(SecNo), UnitFormat)
            llb.Foreground = Brushes.Black
            llb.FontFamily = New FontFamily("Arial")
            llb.FontSize = labfsize
            llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labsz = llb.DesiredSize

            ' Placed one percent of the canvas width beyond the right end of the tick line.
            Canvas.SetLeft(llb, X2 + 0.01 * CanvasCh.Width)
            Canvas.SetTop(llb, Y1 - 0.5 * labsz.Height)
            CanvasCh.Children.Add(llb)

        Next

        sZ.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(sZ)

        ' "Elevation" axis label
        llb = New Label
        llb.IsHitTestVisible = False
        llb.Content = "Elev (" & UnitFeet & ")"
        llb.Foreground = Brushes.Black
        llb.FontFamily = New FontFamily("Arial")
        llb.FontSize = labfsize
        llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labsz = llb.DesiredSize

        X1 = XCanvasCh(BeginX) - 0.01 * CanvasCh.Width
        Y1 = YCanvasCh(TopY)

        Canvas.SetLeft(llb, X1 - 1.1 * labsz.Width)
        Canvas.SetTop(llb, Y1 - 1.5 * labsz.Height)
        CanvasCh.Children.Add(llb)

        ' Label "Depth" 
        llb = New Label
        llb.IsHitTestVisible = False
        llb.Content = "Depth (" & UnitFeet & ")"
        llb.Foreground = Brushes.Black
        llb.FontFamily = New FontFamily("Arial")
        llb.FontSize = labfsize
        llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labsz = llb.DesiredSize

        X1 = XCanvasCh(BeginX + XTicks * Scx)
        Y1 = YCanvasCh(TopY)

        ' The Depth title lines up with the right end of the grid above TopY and heads the
        ' right-hand scale.
        Canvas.SetLeft(llb, X1 - 0 * labsz.Width)
        Canvas.SetTop(llb, Y1 - 1.5 * labsz.Height)
        CanvasCh.Children.Add(llb)

        ' add an annotation label " Section number @ river station
        '===============================================
        llb = New Label
        llb.IsHitTestVisible = False
        llb.Content = " Contraction Scour Profile @ Section " & SecNo.ToString
        ' The section id is added only when one is set.
        If SecId(SecNo) <> "" Then llb.Content = llb.Content & " - " & SecId(SecNo)

        Dim LabSta As Single = RiverSta(SecNo)
        ' The river station is split into hundreds and a remainder: 1234.5 gives intpart 12 and
        ' deltapart 34.5.
        Dim intpart As Integer = CInt(Fix(LabSta / 100))
        Dim deltapart As Single = LabSta - intpart * 100

        llb.Foreground = Brushes.Gray
        llb.FontFamily = New FontFamily("Arial Bold")
        llb.FontSize = 18

        llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labsz = llb.DesiredSize
        ' The title is centred over the middle of the x tick span, one and a half label heights
        ' above TopY.
        X1 = XCanvasCh(CSng(BeginX + XTicks * Scx * 0.5))
        Y1 = YCanvasCh(TopY)

        Canvas.SetLeft(llb, X1 - 0.5 * labsz.Width)
        Canvas.SetTop(llb, Y1 - 1.5 * labsz.Height)
        CanvasCh.Children.Add(llb)

        ' turn off all controls except the pavement and piers controls
        ButElAdjust.Visibility = Visibility.Collapsed
        ' The elevation, bank station, ineffective area and section stepping controls are
        ' collapsed in this view.
        ElAdjust.Visibility = Visibility.Collapsed
        ButReverse.Visibility = Visibility.Collapsed
        BordSep3.Visibility = Visibility.Collapsed
        BordSep1.Visibility = Visibility.Collapsed
        BordSep2.Visibility = Visibility.Collapsed
        ButLOBLeft.Visibility = Visibility.Collapsed
        ButLOBRt.Visibility = Visibility.Collapsed
        LabLOB.Visibility = Visibility.Collapsed
        ButROBLeft.Visibility = Visibility.Collapsed
        ButROBRt.Visibility = Visibility.Collapsed
        LabROB.Visibility = Visibility.Collapsed
        BordSep4.Visibility = Visibility.Collapsed
        ButAddIneffL.Visibility = Visibility.Collapsed
        ButAddIneffR.Visibility = Visibility.Collapsed
        ButDelIneff.Visibility = Visibility.Collapsed
        BordSep7.Visibility = Visibility.Collapsed
        ButSECIncrease.Visibility = Visibility.Collapsed
        LabSEC.Visibility = Visibility.Collapsed
        ButSECDecrease.Visibility = Visibility.Collapsed

        ' CheckScourSec is the one control this method makes visible.
        CheckScourSec.Visibility = Visibility.Visible

        ' =============================================================================
        '  The section being viewed
        Z = SaveZ

        ' DRAW THE BRIDGE FILL BUT DON'T TURN ON THE LITTLE BOX BESIDE IT
        ' SO THAT CLICKING DOES NOTHING

        'add Path
        Dim pf As Path

        ' The water, bed, original ground, dimensions and flow arrow need hydraulic results, so
        ' they are drawn only when ResultsAreCurrent. The bridge and legend below are drawn in
        ' either case.
        If ResultsAreCurrent Then

            ' Plot the entrance WS to upstream face of bridge fill

            sData = ""

            pf = New Path
            ' The water area is one semi-transparent path. It starts at the surface of the
            ' previous section, passes through the bridge and down to the next section, then comes
            ' back along the scoured bed.
            pf.Opacity = 0.6
            pf.Stroke = HGLBrush
            pf.Fill = HGLBrush

            ' Length of the left reach: the station difference to the previous section less half
            ' the bridge width, clamped to between 0 and 2 * Scx so it never starts left of
            ' BeginX. Stations 500 and 420 with BrWid 40 give 60, which is clamped to 20 when Scx
            ' is 10.
            Dim LOBOBbr As Single = RiverSta(Z) - RiverSta(Z - 1) - BrWid(Z) * 0.5
            If LOBOBbr < 0 Then LOBOBbr = 0
            If LOBOBbr > 2 * Scx Then
                LOBOBbr = 2 * Scx
            End If

            ' start a line from the prev WS (downstream side) to upstream face of fill

            X1 = XCanvasCh(AxisOffsetStaX - LOBOBbr)
            ' X1 and Y1 hold the start point until the final L segment returns to it.
            Y1 = YCanvasCh(ChHGL(Z - 1))

            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            ' create a curve from prev WS (downstream side) to upstream  face of fill bottom (at hw)
            Dim cb1x, cb1y, cb2x, cb2y As Single
            ' The first curve leaves the previous level ChHGL(Z - 1) and eases to HgDn at the left
            ' face. Both control points sit one spacing left of the face, so the curve starts and
            ' arrives flat.
            cb1y = YCanvasCh(ChHGL(Z - 1))
            cb1x = XCanvasCh(AxisOffsetStaX - Scx)
            cb2y = YCanvasCh(HgDn(Z))
            cb2x = cb1x
            X2 = XCanvasCh(AxisOffsetStaX)
            Y2 = cb2y
            sData = sData & " C " & Convert.ToString(cb1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' if the water is below the low chord, draw a "S" shape and end it at the water elevation at the top of the upstream face of the fill

            If HgDn(Z) < LCrdEl(Z) And HgUp(Z) >= LCrdEl(Z) Then  ' draw a "S" shape and end it at the water elevation at the top of the upstream face of the fill
                ' This branch covers downstream water below the low chord with upstream water at
                ' or above it. An S segment with its control point at HgDn three quarters across
                ' the bridge ends at the low chord on the right face.
                cb1y = YCanvasCh(HgDn(Z))
                cb1x = XCanvasCh(AxisOffsetStaX + BrWid(Z) * 0.75)
                Y2 = YCanvasCh(LCrdEl(Z))
                X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))

                sData = sData & " S " & Convert.ToString(cb1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


                ' Overtopping. The outline climbs the right face to the high chord and runs left
                ' along it, past the left face by the overtop depth scaled by the canvas aspect
                ' ratio. An S curve then brings it down to HgUp at 15 percent across the bridge.
                If HgUp(Z) > HCrdEl(Z) Then  'draw up the face
                    X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))
                    Y2 = YCanvasCh(HCrdEl(Z))

                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    ' draw hw over bridge
                    X2 = XCanvasCh(AxisOffsetStaX - (HgUp(Z) - HCrdEl(Z)) * CanvasCh.ActualWidth / CanvasCh.ActualHeight)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    cb1y = YCanvasCh(HgUp(Z))
                    cb1x = CSng(X2)

                    X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z) * 0.15)
                    Y2 = YCanvasCh(HgUp(Z))

                    sData = sData & " S " & Convert.ToString(cb1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                End If

                ' Go to the bridge bottom at the downstream side of the abutment
                X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))
                ' The segment ends at HgUp on the right face, where the downstream curve below
                ' begins.
                Y2 = YCanvasCh(HgUp(Z))

                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ElseIf HgUp(Z) <= HCrdEl(Z) Then
                ' if the water is below the high chord elevation, draw a "C" shape and end it at the water elevation at the downstream side of the opposite abutment
                ' all these points are in the band between the two flow depth lines

                cb1y = YCanvasCh(HgDn(Z))
                ' Reached when HgUp is at or below the high chord and the first case did not
                ' apply. A C curve is pulled toward HgDn and then HgUp at mid bridge and ends at
                ' HgUp on the right face.
                cb1x = XCanvasCh(AxisOffsetStaX + BrWid(Z) * 0.5)

                cb2y = YCanvasCh(HgUp(Z))
                cb2x = cb1x

                Y2 = YCanvasCh(HgUp(Z))
                X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))

                sData = sData & " C " & Convert.ToString(cb1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ElseIf HgDn(Z) > HCrdEl(Z) And HgUp(Z) > HCrdEl(Z) Then

                ' if the water is over the high chord elevation, draw a "C" shape and end it at the water elevation at the downstream side of the opposite abutment
                ' all these two points are above the high chord

                cb1y = YCanvasCh(HgDn(Z))
                ' With both levels above the high chord, the same C curve is used as in the
                ' previous case.
                cb1x = XCanvasCh(AxisOffsetStaX + BrWid(Z) * 0.5)

                cb2y = YCanvasCh(HgUp(Z))
                cb2x = cb1x

                Y2 = YCanvasCh(HgUp(Z))
                X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))

                sData = sData & " C " & Convert.ToString(cb1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ElseIf HgDn(Z) >= LCrdEl(Z) And HgDn(Z) <= HCrdEl(Z) And HgUp(Z) >= LCrdEl(Z) Then

                ' draw to upstream face bottom
                Y2 = YCanvasCh(HgDn(Z))
                ' Reached only when HgDn lies between the chords and HgUp is above the high chord,
                ' because the earlier branches take every other ordering. A straight run at HgDn
                ' reaches the right face, followed by the overtopping outline.
                X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                If HgUp(Z) > HCrdEl(Z) Then  'draw up the face
                    X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))
                    Y2 = YCanvasCh(HCrdEl(Z))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    ' draw hw over bridge
                    X2 = XCanvasCh(AxisOffsetStaX - (HgUp(Z) - HCrdEl(Z)) * CanvasCh.ActualWidth / CanvasCh.ActualHeight)
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    cb1y = YCanvasCh(HgUp(Z))
                    cb1x = CSng(X2)

                    X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z) * 0.15)
                    Y2 = YCanvasCh(HgUp(Z))

                    sData = sData & " S " & Convert.ToString(cb1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                End If

                ' Go to the water depth at the opposite abutment
                X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))
                Y2 = YCanvasCh(HgUp(Z))

                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            End If

            ' Plot the line from bridge face to first water surface downstream

            Dim LOCHX As Single
            Dim LOCHY As Single
            ' LOCHX is the right face in plot units. LOCHY holds a horizontal length: the reach to
            ' the next section less half the bridge width, clamped to between 0 and 2 * Scx like
            ' the left reach.
            LOCHX = AxisOffsetStaX + BrWid(Z)
            LOCHY = CSng(RiverSta(Z + 1) - RiverSta(Z) - BrWid(Z) * 0.5)

            If LOCHY < 0 Then LOCHY = 0
            If LOCHY > 2 * Scx Then LOCHY = 2 * Scx

            ' A C curve from HgUp at the right face drops to ChHGL(Z + 1) at the end of the right
            ' reach, with both control points at mid reach.
            cb1y = YCanvasCh(HgUp(Z))
            cb1x = XCanvasCh(CSng(LOCHX + 0.5 * LOCHY))
            cb2y = YCanvasCh(ChHGL(Z + 1))
            cb2x = cb1x
            X2 = XCanvasCh(LOCHX + LOCHY)
            Y2 = cb2y

            sData = sData & " C " & Convert.ToString(cb1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' The outline then goes down to the next section's invert and back to the right face
            ' at this section's invert, so the bottom of the water region follows the bed.
            Y2 = YCanvasCh(ChInvEl(Z + 1))   ' to invert below section 2 thalweg
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))   ' to invert below section 1 thalweg
            Y2 = YCanvasCh(ChInvEl(Z))

            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Thalweg invert at the scour profile
            cb1y = YCanvasCh(ChInvEl(Z))
            ' The scour dip is a C curve from the invert at the right face, with control points
            ' 0.654 of the width across. It reaches the invert less ScourDepthBedCh at 0.154 of
            ' the width; with BrWid 40 the bottom lands 6.16 in from the left face.
            cb1x = XCanvasCh(CSng(AxisOffsetStaX + 0.654 * BrWid(Z)))
            cb2y = YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z))
            cb2x = cb1x
            X2 = XCanvasCh(CSng(AxisOffsetStaX + 0.154 * BrWid(Z)))
            Y2 = YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z))

            sData = sData & " C " & Convert.ToString(cb1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Back under the bridge
            cb1x = XCanvasCh(CSng(AxisOffsetStaX - LOBOBbr * 0.5))
            ' A second C curve rises from the scour bottom to the invert at the left end of the
            ' reach, with control points halfway along the left reach.
            cb1y = YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z))
            cb2x = cb1x
            cb2y = YCanvasCh(ChInvEl(Z))
            X2 = XCanvasCh(AxisOffsetStaX - LOBOBbr)
            Y2 = YCanvasCh(ChInvEl(Z))

            sData = sData & " C " & Convert.ToString(cb1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' close the path
            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            ' add it to the canvas
            pf.Data = Geometry.Parse(sData)
            ' The water is added before the bed, ground line and bridge, so those shapes draw over
            ' it.
            CanvasCh.Children.Add(pf)

            ' =============================================================================
            ' DRAW LEVEE, THALWEG AND CHANNEL BOTTOM
            sData = ""
            Dim pz As Path

            ' fill the channel with bed particles of d50 diameter
            pz = New Path
            ' The bed fill shares the right-hand outline and scour curves with the lower edge of
            ' the water, so the two meet along the scoured bed.
            pz.Opacity = 0.7
            pz.Stroke = ChannelBottomBrush
            pz.Fill = ChannelBottomBrush  ' color bottom material
            ' D50 is shown with up to four decimals, and the # placeholders drop trailing zeros.
            pz.ToolTip = "Bed Material, D50 = " & Format(ScourD50(Z), "0.####") & " (" & UnitInch & ")"

            X1 = XCanvasCh(AxisOffsetStaX - LOBOBbr)
            Y1 = YCanvasCh(ChInvEl(Z))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            ' Add prev and present invert elevations with a vertical line between them and add that to the polygon

            X2 = X1   ' down to the bottom of the plot
            ' Offset one pixel from the floor line so the fill edge stays inside the plot.
            Y2 = YCanvasCh(BottomY) - 1

            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(LOCHX + LOCHY)

            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Y2 = YCanvasCh(ChInvEl(Z + 1))   ' to invert below section 2 thalweg
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


            X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))   ' to invert below section 1 thalweg
            Y2 = YCanvasCh(ChInvEl(Z))    ' below first section

            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Thalweg invert at the scour profile
            cb1y = YCanvasCh(ChInvEl(Z))
            cb1x = XCanvasCh(CSng(AxisOffsetStaX + 0.654 * BrWid(Z)))
            cb2y = YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z))
            cb2x = cb1x
            X2 = XCanvasCh(CSng(AxisOffsetStaX + 0.154 * BrWid(Z)))
            Y2 = YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z))

            sData = sData & " C " & Convert.ToString(cb1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' Back under the bridge
            cb1x = XCanvasCh(CSng(AxisOffsetStaX - LOBOBbr * 0.5))
            cb1y = YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z))
            cb2x = cb1x
            cb2y = YCanvasCh(ChInvEl(Z))
            X2 = XCanvasCh(AxisOffsetStaX - LOBOBbr)
            Y2 = YCanvasCh(ChInvEl(Z))

            sData = sData & " C " & Convert.ToString(cb1x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb1y, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2x, CultureInfo.InvariantCulture) & "," & Convert.ToString(cb2y, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


            ' The figure ends after the last curve without a closing segment; the fill closes it
            ' back to the start point at the left end.
            pz.Data = Geometry.Parse(sData)
            'add Path to CanvasCh 
            CanvasCh.Children.Add(pz)

            ' =====================================
            ' draw the original ground outline
            sData = ""
            Dim ptb As Path
            ptb = New Path

            ' The dashed ground line keeps the invert straight and unscoured across the bridge, so
            ' the gap between it and the bed fill shows the scour.
            ptb.Stroke = LineColor
            ptb.StrokeThickness = 2
            ptb.StrokeDashArray = LineDashArray

            X1 = XCanvasCh(AxisOffsetStaX - LOBOBbr)
            Y1 = YCanvasCh(ChInvEl(Z))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)


            X2 = XCanvasCh(AxisOffsetStaX)   ' to the upstream face of the bridge
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))   ' to the downstream face of the bridge
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(LOCHX + LOCHY)   ' to invert below the next section
            Y2 = YCanvasCh(ChInvEl(Z + 1))
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ptb.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(ptb)

            ' =============================================================================
            ' dimension arrows for the channel scour depth
            Dim pa As Path
            pa = New Path
            ' Dimension markings appear only for a positive channel scour depth.
            If ScourDepthBedCh(Z) > 0 Then
                pa.Stroke = Brushes.Black
                pa.Fill = Brushes.Black
                pa.StrokeThickness = 1

                X1 = XCanvasCh(CSng(AxisOffsetStaX + 0.154 * BrWid(Z)))
                ' The dimension line is inset 5 pixels from the invert and 4 from the scour bottom
                ' so the heads clear the outlines.
                Y1 = YCanvasCh(ChInvEl(Z)) + 5
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                X2 = X1
                Y2 = YCanvasCh(ChInvEl(Z) - ScourDepthBedCh(Z)) - 4
                sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                ' DrawLineArrow is called twice with the end points swapped, once for each end of
                ' the dimension line.
                DrawLineArrow(X1, X2, Y1, Y2)
                DrawLineArrow(X2, X1, Y2, Y1)

                pa.Data = Geometry.Parse(sData)

                llb = New Label
                llb.Content = Format(ScourDepthBedCh(Z), UnitFormat) & " (" & UnitFeet & ")"
                llb.Foreground = Brushes.Black
                llb.FontFamily = New FontFamily("Arial")
                llb.FontSize = labfsize
                llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                labsz = llb.DesiredSize

                ' show the arrow and its label only where there is room for the label
                If Y2 - Y1 + 5 + 4 > labsz.Height Then
                    ' The test adds back the 9 pixels of inset to get the full span between the
                    ' invert and the scour bottom. When that span is not taller than the label,
                    ' neither the line nor the label is added.
                    CanvasCh.Children.Add(pa)
                    Canvas.SetLeft(llb, X2)
                    Canvas.SetTop(llb, Y1 + (Y2 - Y1) * 0.5 - labsz.Height * 0.5)
                    CanvasCh.Children.Add(llb)
                End If

                ' pressure flow: arrows for the depth of the downstream water below the low chord
                If HgUp(Z) > LCrdEl(Z) And HgDn(Z) < LCrdEl(Z) Then
                    ' Pressure flow with downstream water below the low chord. A leader is drawn
                    ' at the low chord left of the bridge, then an arrow from just past it toward
                    ' three quarters of the way to the high chord. An arrow of the same pixel
                    ' length is drawn from HgDn, and together they mark the gap between HgDn and
                    ' the low chord.
                    pa = New Path
                    pa.Stroke = Brushes.Black
                    pa.Fill = Brushes.Black
                    pa.StrokeThickness = 1

                    X1 = XCanvasCh(AxisOffsetStaX) - 8
                    Y1 = YCanvasCh(LCrdEl(Z))
                    sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    X2 = XCanvasCh(CSng(AxisOffsetStaX - Scx * 0.7))
                    Y2 = Y1
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    X1 = XCanvasCh(CSng(AxisOffsetStaX - Scx * 0.5))
                    Y1 = Y1 - 5
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    X2 = X1
                    Y2 = YCanvasCh(CSng(LCrdEl(Z) + (HCrdEl(Z) - LCrdEl(Z)) * 0.75))
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    DrawLineArrow(X1, X2, Y1, Y2)

                    ' Dy is the pixel length of the first vertical arrow, reused so the second one
                    ' matches it.
                    Dy = Y1 - Y2

                    X1 = XCanvasCh(CSng(AxisOffsetStaX - Scx * 0.5))
                    Y1 = YCanvasCh(HgDn(Z)) + 1
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                    X2 = X1
                    Y2 = Y1 + Dy
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                    DrawLineArrow(X1, X2, Y1, Y2)

                    pa.Data = Geometry.Parse(sData)
                    CanvasCh.Children.Add(pa)

                    llb = New Label
                    ' The value is the low chord less HgDn: a low chord of 100.0 and HgDn of 97.5
                    ' give 2.5, shown in UnitFormat.
                    llb.Content = Format(LCrdEl(Z) - HgDn(Z), UnitFormat) & " (" & UnitFeet & ")"
                    llb.Foreground = Brushes.Black
                    llb.FontFamily = New FontFamily("Arial")
                    llb.FontSize = labfsize
                    llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    labsz = llb.DesiredSize

                    X2 = XCanvasCh(CSng(AxisOffsetStaX - Scx * 0.5))
                    Y2 = YCanvasCh(CSng(LCrdEl(Z) + (HCrdEl(Z) - LCrdEl(Z)) * 0.75))

                    Canvas.SetLeft(llb, X2 - labsz.Width * 0.5)
                    Canvas.SetTop(llb, Y2 - labsz.Height * 1)
                    CanvasCh.Children.Add(llb)
                End If
            End If

            ' flow arrow through the bridge opening
            pa = New Path
            pa.Stroke = HGLBrush
            pa.Fill = HGLBrush
            pa.StrokeThickness = 6

            ' The flow arrow spans 45 to 55 percent of the bridge width at half the flow depth.
            ' The depth is measured from the invert to the lower of HgUp and the low chord, so
            ' invert 90, HgUp 98 and low chord 100 give 94.
            X1 = XCanvasCh(CSng(AxisOffsetStaX + BrWid(Z) * 0.45))
            If LCrdEl(Z) > HgUp(Z) Then
                Y1 = YCanvasCh(CSng(ChInvEl(Z) + (HgUp(Z) - ChInvEl(Z)) * 0.5))
            Else
                Y1 = YCanvasCh(CSng(ChInvEl(Z) + (LCrdEl(Z) - ChInvEl(Z)) * 0.5))
            End If
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            X2 = XCanvasCh(CSng(AxisOffsetStaX + BrWid(Z) * 0.55))
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            DrawLineArrow(X1, X2, Y1, Y2)

            pa.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(pa)

            llb = New Label
            ' The label shows QTot(Z) less QOT(Z) in UnitQ.
            llb.Content = Format(QTot(Z) - QOT(Z), UnitFormat) & " (" & UnitQ & ")"
            llb.Foreground = LineColor
            llb.FontFamily = New FontFamily("Arial")
            llb.FontSize = labfsize
            llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labsz = llb.DesiredSize

            Canvas.SetLeft(llb, X2)
            Canvas.SetTop(llb, Y1 + (Y2 - Y1) * 0.5 - labsz.Height * 0.5)
            CanvasCh.Children.Add(llb)
        End If

        ' =============================================================================
        ' ADD BRIDGE POLYGON
        Dim pb As Path = New Path
        sData = ""
        ' The bridge is a rectangle from the high chord down to the low chord across the full
        ' width. It is drawn with or without results and added after the water so it covers it.
        pb.Opacity = 1
        pb.Stroke = Brushes.Gray
        pb.Fill = AbutBrush
        pb.StrokeThickness = 1
        ' Z was restored from SaveZ above, so the tooltip names the viewed section.
        pb.ToolTip = "Bridge Deck at Section " & Z.ToString

        ' START THE STRUCTURE LINE AT the upper left ( along the high cord )
        X1 = XCanvasCh(AxisOffsetStaX)              ' Left side top of bridge
        Y1 = YCanvasCh(HCrdEl(Z))

        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

        ' from left to right along the high chord elevation
        X2 = XCanvasCh(AxisOffsetStaX + BrWid(Z))
        Y2 = Y1

        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        ' down the right side to the low chord elevation
        Y2 = YCanvasCh(LCrdEl(Z))
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        ' close the polyline right to left along the low chord elevation
        X2 = X1

        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)


        pb.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(pb)

        ' Add bridge deck
        Dim sB As Path = New Path
        ' The deck stroke is 10 pixels thick, inset 5 percent from each face and drawn 4 pixels
        ' off the high chord line.
        sB.Stroke = PavementColor
        sB.StrokeThickness = 10
        sB.IsHitTestVisible = False
        sB.Opacity = 0.8

        sData = ""
        X1 = XCanvasCh(CSng(AxisOffsetStaX + BrWid(Z) * 0.05))
        Y1 = YCanvasCh(HCrdEl(Z))
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1 + 4, CultureInfo.InvariantCulture)
        X2 = XCanvasCh(CSng(AxisOffsetStaX + BrWid(Z) * 0.95))
        Y2 = Y1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2 + 4, CultureInfo.InvariantCulture)

        sB.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(sB)

        ' add a label for the bridge
        llb = New Label
        llb.Content = "Bridge Deck"
        llb.Foreground = Brushes.DimGray
        llb.FontFamily = New FontFamily("Arial")
        llb.FontSize = labfsize
        llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labsz = llb.DesiredSize
        X2 = XCanvasCh(CSng(AxisOffsetStaX + BrWid(Z) * 0.5))
        ' The deck label is centred across the width, midway between the two chords.
        Y2 = YCanvasCh(CSng(LCrdEl(Z) + (HCrdEl(Z) - LCrdEl(Z)) * 0.5))

        Canvas.SetLeft(llb, X2 - labsz.Width * 0.5)
        Canvas.SetTop(llb, Y2 - labsz.Height * 0.5)
        CanvasCh.Children.Add(llb)

        ' add a label for a set of piers not shown
        For X = 1 To MaxPiers
            ' A single note appears when any pier slot has a positive first PierStaWid entry; Exit
            ' For stops at the first match.
            If PierStaWid(X, 1, Z) > 0 Then
                llb = New Label
                llb.Content = "Piers not shown"
                llb.Foreground = Brushes.Black
                llb.FontFamily = New FontFamily("Arial Italic")
                llb.FontSize = labfsize
                llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                labsz = llb.DesiredSize

                ' Right-aligned 10 pixels in from the right edge of the canvas, on the legend row.
                X1 = CanvasCh.Width - 10
                Y1 = CanvasCh.Height - 15

                Canvas.SetLeft(llb, X1 - labsz.Width)
                Canvas.SetTop(llb, Y1 - labsz.Height * 0.5)
                CanvasCh.Children.Add(llb)
                Exit For
            End If
        Next

        ' add an annotation label for the original ground
        X1 = 10
        ' The legend row sits 15 pixels above the bottom edge. Items are placed left to right,
        ' each starting where the one before ends.
        Y1 = CanvasCh.Height - 15
        llb = New Label
        llb.Content = "Original ground "
        llb.Foreground = Brushes.Black
        llb.FontFamily = New FontFamily("Arial")
        llb.FontSize = labfsize
        llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labsz = llb.DesiredSize

        Canvas.SetLeft(llb, X1)
        Canvas.SetTop(llb, Y1 - labsz.Height * 0.5)
        CanvasCh.Children.Add(llb)

        ' draw the original ground line
        Dim ptd As Path
        ptd = New Path

        ptd.Stroke = LineColor
        ptd.StrokeThickness = 2
        ptd.StrokeDashArray = LineDashArray

        ' The sample line starts at the label's right edge and is 4.5 percent of the canvas width
        ' long.
        X1 = X1 + labsz.Width
        X2 = X1 + 0.045 * CanvasCh.Width
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

        Y2 = Y1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        ptd.Data = Geometry.Parse(sData)
        CanvasCh.Children.Add(ptd)

        ' add a annotation label for the water surface elevation
        X1 = X2
        ' The water and scour legend items appear only with current results, matching the shapes
        ' drawn above.
        If ResultsAreCurrent Then
            llb = New Label
            llb.Content = "  Water Surface, " & ProfileName & " "
            llb.Foreground = Brushes.Black
            llb.FontFamily = New FontFamily("Arial")
            llb.FontSize = labfsize
            llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labsz = llb.DesiredSize

            Canvas.SetLeft(llb, X1)
            Canvas.SetTop(llb, Y1 - labsz.Height * 0.5)
            CanvasCh.Children.Add(llb)

            ' draw the water surface line
            ptd = New Path
            ptd.Stroke = HGLBrush
            ptd.Opacity = 0.7
            ptd.StrokeThickness = 5

            X1 = X1 + labsz.Width
            X2 = X1 + 0.045 * CanvasCh.Width
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ptd.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(ptd)

            X1 = X2
            llb = New Label
            llb.Content = "   Contraction Scour Ch, D50 = " & Format(ScourD50(Z), "0.####") & " (" & UnitInch & ") "
            llb.Foreground = Brushes.Black
            llb.FontFamily = New FontFamily("Arial")
            llb.FontSize = labfsize
            llb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            labsz = llb.DesiredSize

            Canvas.SetLeft(llb, X1)
            Canvas.SetTop(llb, Y1 - labsz.Height * 0.5)
            CanvasCh.Children.Add(llb)

            ' draw the channel area line
            ptd = New Path

            ptd.Opacity = 0.7
            ptd.Stroke = ChannelBottomBrush
            ptd.StrokeThickness = 5

            X1 = X1 + labsz.Width
            X2 = X1 + 0.045 * CanvasCh.Width
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ptd.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(ptd)
        End If

        ' ========================================
        ' add an annotation text block for the going to profile view
        Dim tbm As TextBlock = New TextBlock()
        tbm.Text = "Profile"
        tbm.Name = "Profile"
        tbm.Cursor = Input.Cursors.Hand
        tbm.ToolTip = "Click to view bridge scour profile"

        ' When ScourProfView is True, Profile is greyed out and not hit-testable and Section is
        ' active; otherwise the roles swap. Only the block for the other view responds to the
        ' mouse.
        If ScourProfView Then
            tbm.Foreground = Brushes.LightGray
            tbm.IsHitTestVisible = False
        Else
            tbm.Foreground = Brushes.Gray
            tbm.IsHitTestVisible = True
        End If

        tbm.FontFamily = New FontFamily("Arial Bold")
        tbm.FontSize = 18

        ' Measure before Arrange
        tbm.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ' Measuring first gives DesiredSize for placement, because the block has not yet been
        ' through layout.
        labsz = tbm.DesiredSize

        ' Set the TextBlock position
        X1 = CanvasCh.Width * 0.5
        Y1 = CanvasCh.Height * 0.9

        ' Both blocks share a row at 90 percent of the canvas height. Profile is shifted left of
        ' centre by 1.9 of its own width while Section is centred, which keeps them apart.
        Canvas.SetLeft(tbm, X1 - 1.9 * labsz.Width)
        Canvas.SetTop(tbm, Y1)
        CanvasCh.Children.Add(tbm)

        ' ========================================
        ' add an annotation text block for the going to section view

        tbm = New TextBlock()
        tbm.Text = "Section"
        tbm.Name = "Section"
        tbm.Cursor = Input.Cursors.Hand
        tbm.ToolTip = "Click to view bridge scour section"

        If ScourProfView Then
            tbm.Foreground = Brushes.Gray
            tbm.IsHitTestVisible = True
        Else
            tbm.Foreground = Brushes.LightGray
            tbm.IsHitTestVisible = False
        End If
        tbm.FontFamily = New FontFamily("Arial Bold")
        tbm.FontSize = 18

        ' Measure before Arrange
        tbm.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labsz = tbm.DesiredSize

        Canvas.SetLeft(tbm, X1 - 0.5 * labsz.Width)
        Canvas.SetTop(tbm, Y1)
        CanvasCh.Children.Add(tbm)

    End Sub

End Class
