Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the plan view of outlet set Rno on SchematicDiagram. It sizes a plan window
    ''' from the active weirs, culverts and chamber, then draws a grid labelled as offsets from
    ''' its centre. Next come the culvert or orifice rows, the structure (headwall, chamber, or
    ''' riser by shape), any restrictor plate, the legend, the Front/Side/Plan texts and, when
    ''' enabled, animated flow arrows. Shapes paint in the order they are added, so later ones
    ''' draw on top. It overwrites the shared fields RiserWid, TotalX, TotalY, xMin, xMax, yMin,
    ''' yMax, CenterY, X, X1, X2, Y1, Y2, sData and aData.
    ''' </summary>
    Private Sub PlotSchematicPlan()
        'Create Schematic Diagram of Outlet Structure
        Dim TextSize As Double = 12
        ' Reused for every label in the method. Each New Label replaces the reference only after
        ' the previous label has been added to SchematicDiagram.Children, so earlier labels stay
        ' on the canvas. Any property set on Lbl after the next New Label reaches only the newest
        ' label, never an earlier one.
        Dim Lbl As Label
        ' Holds the DesiredSize of whichever Label or TextBlock was measured last. Every placement
        ' reads it straight after its own Measure call. If a Measure were moved below the
        ' Canvas.SetLeft or SetTop that uses it, the element would be placed with the previous
        ' element's size.
        Dim LblSize As Size
        ' Outlet index shared by the measuring pass, the culvert height pass, the chamber culvert
        ' pass, the main drawing loop and the ArchFlow scan. Inside the drawing loop the structure
        ' tooltips read WType(z, Rno), so they show the weir type stored at the culvert outlet
        ' currently being drawn, not at the riser weir found in the first pass.
        Dim z As Integer
        ' Lower y half-extent of the weir span. It stays at 0 when no weir matches, and also when
        ' the only matched weir is a Riser, because that case never writes it. The chamber clamp
        ' below then widens the empty span to -1 unit.
        Dim WzH As Single = 0
        ' Upper y half-extent, paired with WzH. The chamber's inner height starts as WzDep minus
        ' WzH, so both must be in the same plan units as WSL. For a 6-unit Rectangular weir they
        ' hold -3 and 3 and give a span of 6.
        Dim WzDep As Single = 0
        ' Row counter for the culvert and orifice stacks. It is also borrowed as the outlet index
        ' in the inner-outlet scan and as the row index of the flow arrows, so its value after any
        ' one loop means nothing to the code that follows.
        Dim r As Integer = 0
        ' Wall thickness in plan units. The riser Select below overrides it for Circular
        ' (0.333) and Box (0.5); Sloped keeps this value.
        Dim RiserWall As Single = (0.5 * SIFeetFactor)
        ' Thickness of the chamber walls, added on every side of the chamber box. It is also
        ' the width of the inner weir wall.
        Dim ChamberWall As Single = (0.3333 * SIFeetFactor)
        ' Structure size along x in plan units. It is kept apart from RiserWid, the y size, so
        ' that sloped risers and capped chambers can be non-square. Every wall, opening, bar and
        ' arrow x position is MidX plus or minus half of it.
        Dim ExtW As Single = 0
        ' Becomes True at the first Riser weir found and is never cleared during the call. It
        ' selects the riser drawing branch, blocks the headwall and chamber branches, moves the
        ' start of the flow arrows and gates the weir inflow arrows at the end.
        Dim RiserOnly As Boolean = False
        ' Used by the Circular riser branch to record that water covers the whole outer circle;
        ' the opening-water tests in that branch read it as Not StopTime. The flow arrow block
        ' later reassigns it from its own level test, so no earlier value carries into the arrows.
        Dim StopTime As Boolean = False
        ' Fill colour for water surfaces. This single instance is shared by every water shape
        ' drawn in this call. Setting its Opacity to 0.45 below therefore also changes the
        ' shapes already painted with it.
        Dim BrownBrush As New SolidColorBrush(Color.FromRgb(37, 141, 218))

        'Schematic of orifices
        Dim OWFill(MaxOutlets, 7) As Single
        Dim ROWFill(MaxOutlets, 7) As Single
        ' These are maxima built up by the loops below, so they must start at zero on each
        ' redraw.
        RiserWid = 0
        TotalX = 0
        TotalY = 0

        ' Stop the repeating arrow animations of the previous drawing before its shapes go.
        For Each child As UIElement In SchematicDiagram.Children
            ' TryCast yields Nothing for children whose RenderTransform is some other type, such
            ' as the dimension labels rotated with a RotateTransform. Only MatrixTransforms are
            ' touched, and no cast exception can occur.
            Dim mt As MatrixTransform = TryCast(child.RenderTransform, MatrixTransform)
            ' Calling BeginAnimation with Nothing removes whatever animation is applied to
            ' MatrixProperty on that transform. Each animated arrow was given its own
            ' MatrixTransform, so this loop reaches every arrow clock started by the previous call
            ' before the shapes are cleared.
            If mt IsNot Nothing Then mt.BeginAnimation(MatrixTransform.MatrixProperty, Nothing)
        Next
        ' Every call starts from an empty canvas.
        SchematicDiagram.Children.Clear()

        ' First pass only measures. Only active weirs with WSL > 0 and WSM set contribute. WzH
        ' and WzDep keep the lower and upper half-extent of the last non-riser weir matched,
        ' because each later match overwrites them.
        For z = 1 To MaxOutlets
            ' VB And does not short-circuit, so WSL, WSM and ActiveWeir are all read for every z
            ' from 1 to MaxOutlets, even for inactive weirs. Each of these arrays must therefore
            ' hold index z for the current Rno.
            If ActiveWeir(z, Rno) = True And WSL(z, Rno) > 0 And WSM(z, Rno) = True Then
                ' Weir types not named below, including an empty type, fall through without
                ' touching any extent, so such weirs play no part in sizing the plot.
                Select Case WType(z, Rno)
                    Case "Riser"
                        RiserOnly = True
                        ' Each Riser match recomputes RiserWid from zero. If several outlets are
                        ' of Riser type, the last one processed sets the structure size, while
                        ' TotalX and TotalY keep the largest extents seen among them.
                        RiserWid = 0
                        ' Declared inside the case, so it restarts at zero for each Riser match.
                        ' It collects the crest length of the other weirs cut into the riser wall,
                        ' which is then added to the riser's own length before conversion to a
                        ' size.
                        Dim WeirRiserGap As Single = 0
                        ' Adds the crest lengths of the other weirs to the riser's own, so the
                        ' riser perimeter covers the main crest plus every weir in its wall.
                        For Y = 2 To MaxOutlets
                            ' Only outlets 2 and up are counted, and each needs WSM set, a
                            ' positive WSEL and WSL, and ActiveWeir. A weir with WSEL 0 is skipped
                            ' even when its length is set.
                            If WSM(Y, Rno) And WSEL(Y, Rno) > 0 And WSL(Y, Rno) > 0 And ActiveWeir(Y, Rno) Then
                                If WType(Y, Rno) = "V-notch" Then
                                    ' For a V-notch, WSL is used as an angle in degrees; this
                                    ' takes half of it in radians. Example: WSL 90 gives 0.785
                                    ' rad, whose tangent is 1.
                                    Dim Angle As Double = (WSL(Y, Rno) * 0.5 * 2 * Math.PI) / 360
                                    ' Top width of the notch at the riser crest WSEL(1): twice
                                    ' the head times the tangent of the half angle. Example:
                                    ' crest 105, notch invert 104 and 90 degrees add 1 x 1 x 2
                                    ' = 2.
                                    WeirRiserGap += (WSEL(1, Rno) - WSEL(Y, Rno)) * Math.Tan(Angle) * 2
                                Else
                                    ' Any type other than V-notch counts by its full crest length.
                                    ' Example: two Rectangular weirs of 1.5 each add 3 to the
                                    ' riser perimeter before it is divided by pi or by 4.
                                    WeirRiserGap += WSL(Y, Rno)
                                End If
                            End If
                        Next
                        ' The rule that turns the perimeter into a size depends on the shape. A
                        ' shape name not listed here leaves RiserWid at the 0 set above, which
                        ' later causes the early exit with a blank canvas.
                        Select Case RiserShape(Rno)
                            Case "Circular"
                                ' Circular walls are drawn thinner than box walls. RiserWall then
                                ' sizes the outer circle, the radial opening marks, the water
                                ' stroke and the start of the weir inflow arrows.
                                RiserWall = 0.333 * SIFeetFactor
                                ' The total crest length is treated as a circumference, so the
                                ' width is length / pi. Example: 12.57 with no gap gives 4.0.
                                RiserWid = (WSL(z, Rno) + WeirRiserGap) / Math.PI
                                ' ExtW equals RiserWid for a Circular riser, so the two Ellipse
                                ' shapes drawn later have equal width and height and come out
                                ' round on the matched-aspect canvas.
                                ExtW = RiserWid
                            Case "Box"
                                RiserWall = 0.5 * SIFeetFactor
                                ' The total crest length is split over four equal sides.
                                ' Example: 16 gives a 4 x 4 box.
                                RiserWid = (WSL(z, Rno) + WeirRiserGap) * 0.25
                                ' A Box riser is square: the same quarter-perimeter serves as ExtW
                                ' and RiserWid, and the dimension labels later print RiserWid for
                                ' both sides.
                                ExtW = RiserWid
                            Case "Sloped"
                                ' Sloped risers take their x width from WSEX and their y
                                ' height from WSL, with no perimeter conversion.
                                ExtW = WSEX(z, Rno)
                                ' Unlike Circular and Box, a Sloped riser ignores WeirRiserGap
                                ' entirely; the lengths of the other weirs do not change its size.
                                RiserWid = WSL(z, Rno)
                        End Select

                        ' TotalX tracks the widest x extent seen so far, and TotalY the
                        ' tallest y extent.
                        If ExtW > TotalX Then TotalX = ExtW
                        If RiserWid > TotalY Then TotalY = RiserWid
                    ' A Rectangular weir sets only the weir span used for chamber sizing; it does
                    ' not raise TotalX or TotalY directly.
                    Case "Rectangular"
                        ' Rectangular weirs are centred on the axis. Example: WSL 6 spans -3
                        ' to 3.
                        WzH = WSL(z, Rno) * -0.5
                        WzDep = WzH + WSL(z, Rno)

                    ' A Broad Crested opening widens with the head above its crest, so its span
                    ' depends on the reference level as well as on WSL.
                    Case "Broad Crested"
                        'how set at crit depth if velocity is picked
                        Dim pLBL As Single
                        If WSM(z, Rno) = True Then
                            ' The riser crest WSEL(1) is the reference level for every weir type
                            ' in this pass, not the weir's own upper elevation.
                            pLBL = WSEL(1, Rno)
                            ' A zero WSEL(1) counts as unset, so the top of pond is used as
                            ' the reference level instead.
                            If pLBL = 0 Then pLBL = CurrentTopOfPond(Rno)
                        Else
                            pLBL = CurrentTopOfPond(Rno)
                        End If

                        ' The head above this crest, scaled by WSEX, widens the opening.
                        ' Example: reference 105, crest 103 and WSEX 0.5 give 1.
                        Dim WeirDelta As Single = pLBL - WSEL(z, Rno)
                        ' WSEX acts as a multiplier on the head. With WSEX 0 the widening is 0 and
                        ' the span falls back to WSL alone.
                        WeirDelta *= WSEX(z, Rno)
                        If WSL(z, Rno) + (WeirDelta * 2.0F) > TotalX And WSM(z, Rno) = False Then TotalX = WSL(z, Rno) + (WeirDelta * 2.0F)
                        ' Example: WSL 6 with a widening of 1 gives WzH -4 and WzDep 4, so
                        ' the widening lands on both sides.
                        WzH = (WSL(z, Rno) * -0.5) - WeirDelta
                        ' WzDep equals minus WzH here, so the span is symmetric about the axis and
                        ' its total is WSL plus twice the widening.
                        WzDep = WzH + (2.0F * WeirDelta) + WSL(z, Rno)

                    Case "Compound"
                        Dim pLBL As Single
                        If WSM(z, Rno) = True Then
                            pLBL = WSEL(1, Rno)
                            If pLBL = 0 Then pLBL = CurrentTopOfPond(Rno)
                        Else
                            pLBL = CurrentTopOfPond(Rno)
                        End If
                        ' Compound extents come from WSL alone; no head is added.
                        WzH = WSL(z, Rno) * -0.5
                        WzDep = WzH + WSL(z, Rno)
                    ' A Cipoletti opening widens by a fixed quarter of the head on each side, with
                    ' no WSEX factor.
                    Case "Cipoletti"
                        Dim pLBL As Single
                        If WSM(z, Rno) = True Then
                            pLBL = WSEL(1, Rno)
                            If pLBL = 0 Then pLBL = CurrentTopOfPond(Rno)
                        Else
                            pLBL = CurrentTopOfPond(Rno)
                        End If
                        ' A quarter of the head is added on each side. Example: head 2 and WSL
                        ' 6 span -3.5 to 3.5.
                        Dim pHead As Single = pLBL - WSEL(z, Rno)
                        ' A reference level below the crest makes the head negative, and the
                        ' quarter then narrows the span instead of widening it.
                        pHead = pHead * 0.25
                        WzH = (WSL(z, Rno) * -0.5) - pHead
                        WzDep = (WSL(z, Rno) * -0.5) + WSL(z, Rno) + pHead
                    Case "V-notch"
                        Dim pLBL As Single
                        If WSM(z, Rno) = True Then
                            pLBL = WSEL(1, Rno)
                            If pLBL = 0 Then pLBL = CurrentTopOfPond(Rno)
                        Else
                            pLBL = CurrentTopOfPond(Rno)
                        End If
                        ' Half the notch angle in radians, with WSL taken as the full angle in
                        ' degrees.
                        Dim Angle As Double = (WSL(z, Rno) * 0.5 * 2 * Math.PI) / 360
                        ' Half-width of the notch at the reference level. Example: 90 degrees
                        ' and head 2 give 2, so the notch spans -2 to 2.
                        Dim WeirWid As Single = (pLBL - WSEL(z, Rno)) * Math.Tan(Angle)
                        ' The notch is centred on the axis, so WzH and WzDep are minus and plus
                        ' the half-width. A head of 0 gives a zero span, which the chamber clamp
                        ' then widens to plus and minus 1 unit.
                        WzH = 0 - WeirWid
                        WzDep = WzH + (2.0F * WeirWid)
                End Select
            End If
        Next

        ' Only culverts 1 to 4 affect the height here; outlets above 4 may still be drawn later,
        ' but never enlarge the plot window.
        For z = 1 To 4
            ' Each culvert from 1 to 4 with rows and size set makes TotalY at least CSN rows
            ' plus one spare row, converted from inches. Example: CSS 24, CSN 3 and
            ' InchesPerFt 12 give (72 + 24) / 12 = 8.
            If ActiveCulv(z, Rno) And CSS(z, Rno) > 0 And CSN(z, Rno) > 0 Then
                If ((CSS(z, Rno) * CSN(z, Rno)) + (CSS(z, Rno))) / InchesPerFt > TotalY Then TotalY = ((CSS(z, Rno) * CSN(z, Rno)) + (CSS(z, Rno))) / InchesPerFt
            End If
        Next

        'Gabion /chamber 
        If StorageType(2, Rno) = True Then
            ' For a chamber, the weir span is widened to at least 1 unit each side of centre
            ' before clearance is added. WzH and WzDep are still 0 if no weir matched above.
            If WzH > -1.0F * SIFeetFactor Then
                WzH = -1.0F * SIFeetFactor
            End If
            If WzDep < 1.0F * SIFeetFactor Then
                WzDep = 1.0F * SIFeetFactor
            End If
            ' Inner width is the weir span plus 0.66 units of clearance. Example: -3 to 3
            ' gives 6.66 before the floors below.
            RiserWid = ((WzDep) - (WzH)) + (0.66 * SIFeetFactor)
            'in feet
            For z = 1 To 4
                ' Only ActiveCulv is tested here. A culvert with CSN or CSS of 0 yields a
                ' requirement of 0 and never raises RiserWid.
                If ActiveCulv(z, Rno) = True Then
                    ' The chamber must also hold every active culvert stack: CSN rows plus
                    ' half a row, converted from inches. Example: CSS 24, CSN 2 and
                    ' InchesPerFt 12 give 4 + 1 = 5.
                    If RiserWid < (CSN(z, Rno) * CSS(z, Rno)) / InchesPerFt + ((CSS(z, Rno) * 0.5) / InchesPerFt) Then RiserWid = (CSN(z, Rno) * CSS(z, Rno)) / InchesPerFt + ((CSS(z, Rno) * 0.5) / InchesPerFt)
                End If
            Next
            ' The chamber is never narrower than 4 units.
            If RiserWid < 4.0F * SIFeetFactor Then
                RiserWid = 4.0F * SIFeetFactor
            End If

            ' ExtW starts as the full chamber height and is then capped, so the chamber box is 4
            ' units wide but can be much taller when culverts or weirs need room.
            ExtW = RiserWid
            ' RiserWid is at least 4 units here, so the cap always leaves ExtW at exactly 4 x
            ' SIFeetFactor; only the y size grows with the outlets.
            If ExtW > 4.0F * SIFeetFactor Then ExtW = 4.0F * SIFeetFactor
            ' TotalX and TotalY keep the larger of the riser and chamber extents, because both
            ' blocks may have run in the same call.
            If ExtW > TotalX Then TotalX = ExtW
            If RiserWid > TotalY Then TotalY = RiserWid
        End If
        'schem
        If TotalX < 4.0F * SIFeetFactor Then TotalX = 4.0F * SIFeetFactor
        ' Both extents get a 4-unit minimum even when nothing was measured.
        If TotalY < 4.0F * SIFeetFactor Then TotalY = 4.0F * SIFeetFactor

        ' Make the window square in plan units so x and y share one scale. It is then enlarged
        ' by half for margin and fitted to the canvas shape.
        If TotalX > TotalY Then
            ' Example: extents of 4 by 8 become 8 by 8.
            TotalY = TotalX
        ElseIf TotalY > TotalX Then
            TotalX = TotalY
        End If

        'plot scaled TOTALS
        TotalX *= 1.5
        TotalY *= 1.5

        ' And binds tighter than Or here. The method exits when a riser was found but has no
        ' size, for example when RiserShape is none of the three shapes handled above, or when
        ' TotalX is zero. The canvas was already cleared, so it stays blank.
        If RiserOnly And (ExtW = 0 Or RiserWid = 0) Or TotalX = 0 Then
            ' The exit comes after the canvas was cleared and the old animations were stopped, so
            ' an unsized riser leaves an empty diagram, never a stale one.
            Exit Sub
        End If
        ' Canvas aspect ratio. SchematicDiagram.Width and Height must be set explicitly: their
        ' WPF default is NaN, which would make every scale below NaN.
        Dim ratio As Double = SchematicDiagram.Width / SchematicDiagram.Height
        ' Widen whichever extent is short so that TotalX / TotalY equals the canvas ratio. One
        ' plan unit then covers the same number of pixels on both axes, which keeps circles
        ' round. Example: ratio 1.5 with 9 x 9 gives 13.5 x 9.
        If TotalX / ratio < TotalY Then
            TotalX = TotalY * ratio
        Else
            TotalY = TotalX / ratio
        End If

        ' CInt rounds half to even, so 13.5 gives 14 and 12.5 gives 12.
        xMax = Fix(CInt(TotalX))
        ' Plan origin of the grid. Rows and columns are counted from 0, and the axis labels
        ' subtract MidX and CenterY so they read as offsets from the structure centre.
        Dim YStart As Single = 0
        ' Left edge of the grid in plan units. It stays 0, so column n sits at n times the major x
        ' step.
        Dim XStart As Single = 0
        ' Assigning to Integer rounds the same way. Example: 9.0 gives 9.
        Dim YEnd As Integer = YStart + TotalY

        ' Row count. It is first copied from the column count and then reworked once the y step
        ' has been rounded.
        Dim Rownum As Integer = 0

        ' Declared Integer, so the y step is in whole units only and can never be 0.5, unlike the
        ' metric x step.
        Dim yMajorScaling As Integer = 1
        ' Single so that the metric table below can use a step of 0.5.
        Dim xMajorScaling As Single
        ' Picks the major x step from the rounded width. Where ranges overlap, the first
        ' matching Case wins, so a metric 4 gets 0.5 and an imperial 12 gets 1. Widths outside
        ' the listed ranges fall back to a step of 1.
        If GoMetric = True Then
            ' The table is chosen by GoMetric. For the same xMax, the metric table gives finer
            ' steps than the imperial one.
            Select Case xMax
                Case 1 To 4
                    xMajorScaling = 0.5
                Case 4 To 8
                    xMajorScaling = 1
                Case 8 To 15
                    xMajorScaling = 2
                Case 15 To 30
                    xMajorScaling = 5
                Case Else
                    xMajorScaling = 1
            End Select

        Else
            ' Imperial steps: 1 up to a width of 12, then 2, 5 and 10 for wider plots up to 100.
            Select Case xMax
                Case 1 To 12
                    xMajorScaling = 1
                Case 12 To 24
                    xMajorScaling = 2
                Case 24 To 50
                    xMajorScaling = 5
                Case 50 To 100
                    xMajorScaling = 10
                Case Else
                    xMajorScaling = 1
            End Select

        End If

        ' Rounds xMax up to the next step strictly above it, so an exact multiple still gains
        ' a step. Example: 14 with step 2 gives 16, and 16 gives 18.
        xMax = (Fix(xMax / xMajorScaling) + 1) * xMajorScaling
        ' Number of major columns. Example: 16 / 2 gives 8.
        Dim xMaxTicks As Integer = Int(xMax / xMajorScaling)
        If (xMaxTicks * xMajorScaling) > xMax Then
            xMax += xMajorScaling
        End If

        ' An even column count puts a grid line on MidX, which is the zero of the axis labels
        ' and the centre of every structure. Example: 7 becomes 8.
        If (xMaxTicks Mod 2) = 0 Then
        Else
            xMaxTicks += 1
        End If

        ' yMin and yMax hold the bare grid bounds only until the padding below replaces them.
        yMin = YStart
        yMax = YEnd

        ' Rows start equal to the columns and are then adjusted to a round y step.
        Rownum = xMaxTicks

        ' YStart is set again before it feeds the step and row arithmetic; it is already 0, so the
        ' grid still starts at the plan origin.
        YStart = 0
        ' Raw y step, truncated. Example: YEnd 9 over 8 rows gives 1.
        yMajorScaling = Fix((YEnd - YStart) / Rownum)

        ' Only a starting value: the rounding below overwrites FinalMajor on every path.
        Dim FinalMajor As Integer = yMajorScaling
        ' Round the step down to a multiple of 10, else 5, else 2, else 1. Examples: 23 gives
        ' 20, 7 gives 5, 3 gives 2, and 1 or 0 gives 1. The floor of 1 keeps the row division
        ' below from dividing by zero.
        FinalMajor = Fix(yMajorScaling / 10) * 10
        If FinalMajor = 0 Then
            FinalMajor = Fix(yMajorScaling / 5) * 5
            If FinalMajor = 0 Then
                FinalMajor = Fix(yMajorScaling / 2) * 2
                If FinalMajor = 0 Then
                    FinalMajor = 1
                End If
            End If
        End If

        ' Integer assignment rounds half to even. Example: YEnd 9 with step 2 gives 4.5, which
        ' becomes 4.
        Rownum = (YEnd - YStart) / FinalMajor
        ' Add a row if the rows fall short of YEnd, or drop one if one row fewer already
        ' passes it. Example: 4 rows of 2 reach only 8 < 9, so there are 5 rows.
        If (YStart + (FinalMajor * Rownum)) < YEnd Then
            Rownum += 1
        ElseIf (YStart + (FinalMajor * (Rownum - 1))) > YEnd Then
            Rownum = (Rownum - 1)
        End If
        ' From here on the rounded step drives every y position: minor lines, major lines, labels,
        ' YEnd and CenterY.
        yMajorScaling = FinalMajor

        ' An even row count puts CenterY on a grid line, for the same reason as the columns.
        ' Example: 5 becomes 6.
        If (Rownum Mod 2) = 0 Then
        Else
            Rownum += 1
        End If

        ' YEnd snaps to the top of the grid. Example: 6 rows of 2 give 12.
        YEnd = YStart + (yMajorScaling * Rownum)

        'reset to display ticks increments
        yMax = YEnd + (0.17 * yMajorScaling * Rownum)
        ' Pads 17 percent of the grid height above and below for the title and labels.
        ' Example: a height of 12 gives yMin -2.04 and yMax 14.04.
        yMin = YStart - (0.17 * yMajorScaling * Rownum)
        ' Pads 8.5 percent of the grid width on each side for the y labels. Example: a width
        ' of 16 gives xMin -1.36 and xMax 17.36.
        xMin = XStart - (0.085 * (xMajorScaling * xMaxTicks))
        xMax = XStart + (1.085 * (xMajorScaling * xMaxTicks))

        ' Padding broke the aspect match, so grow the short span evenly on both sides; xcenter
        ' and ycenter hold spans, not centres. Example: ratio 1.5, x span 18.72 and y span
        ' 16.08. Then x needs 24.12, so 2.7 is added to each side.
        If ((xMax - xMin) / ratio) >= (yMax - yMin) Then
            Dim ycenter As Single = yMax - yMin
            Dim xcenter As Single = (xMax - xMin) / ratio
            yMax += (xcenter - ycenter) * 0.5
            yMin -= (xcenter - ycenter) * 0.5
        Else
            Dim xcenter As Single = (xMax - xMin)
            Dim ycenter As Single = (yMax - yMin) * ratio
            xMax += (ycenter - xcenter) * 0.5
            xMin -= (ycenter - xcenter) * 0.5
        End If

        'vertical lines
        Dim vertLine As New Windows.Shapes.Path

        ' sData is a shared string field. Every shape below resets or reassigns it before building
        ' its own geometry, and some blocks read what an earlier block left in it.
        sData = ""
        vertLine.Stroke = Brushes.LightGray
        vertLine.StrokeThickness = 1
        ' Grid shapes ignore the mouse, so clicks pass through them to the canvas instead of being
        ' taken by a line.
        vertLine.IsHitTestVisible = False
        ' Number of minor lines per major row. It is computed from the rounded y step and then
        ' capped, so tall plots do not get crowded fine lines.
        Dim MajorTicks As Single
        ' Minor lines per row: the step x 4 for metric, x 2 otherwise, halved above 10, and
        ' held to 5 from 10 up. Example: imperial step 2 gives 4; step 10 gives 20, then 10,
        ' then 5.
        If GoMetric = True Then
            MajorTicks = yMajorScaling * 4
        Else
            MajorTicks = yMajorScaling * 2
        End If
        If MajorTicks > 10 Then MajorTicks = MajorTicks / 2
        If MajorTicks >= 10 Then
            MajorTicks = 5
        End If
        ' Grid lines span only the gridded columns, not the padding.
        X1 = XCanvas(XStart)
        X2 = XCanvas(XStart + (xMaxTicks * xMajorScaling))
        ' Position within the grid measured in rows, not plan units; it is scaled by the y step
        ' when converted.
        Dim TickY As Single
        ' This path holds the horizontal minor lines. Each row gets MajorTicks lines at
        ' fractions 1/MajorTicks through 1 of the row, so the last one falls on the next major
        ' line.
        For X = 0 To Rownum - 1
            ' Each row starts its minor lines from its own index. Row 2, for example, places lines
            ' at 2 plus fractions of one row.
            TickY = X
            For Y = 1 To MajorTicks
                TickY += (1 / MajorTicks)
                ' Row position times the y step gives the plan y. Example: row 1, 4 minor lines
                ' and a step of 2 put the first line at 1.25 rows, plan y 2.5.
                Y1 = YCanvas(YStart + (TickY * yMajorScaling))
                Y2 = Y1
                ' InvariantCulture writes a dot as the decimal separator. Under a culture with a
                ' decimal comma, Geometry.Parse would otherwise misread the coordinates; every
                ' path string in this method relies on this formatting.
                sData += " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next

        Next
        ' Geometry.Parse reads the path markup: M starts a new figure and L draws a straight
        ' segment, so each M and L pair becomes a separate line.
        vertLine.Data = Media.Geometry.Parse(sData)
        ' The minor grid is the first child added after the clear, so every later shape paints
        ' over it.
        SchematicDiagram.Children.Add(vertLine)
        'center lines
        Dim newLine3 As New Windows.Shapes.Path
        ' Centre of the grid in plan units. Axis labels read as offsets from here, and
        ' structures are drawn around it. Example: 8 columns of 2 give 8, labelled -8 to 8.
        Dim MidX As Single = XStart + (xMaxTicks * xMajorScaling * 0.5)

        ' Fresh geometry string for the major vertical lines; their x labels are added to the
        ' canvas inside the same loop.
        sData = ""
        newLine3.Stroke = Brushes.DarkSlateGray
        newLine3.StrokeThickness = 1
        newLine3.IsHitTestVisible = False
        ' The loop runs xMaxTicks + 1 times, so both grid edges get a line and a label.
        For X = 0 To xMaxTicks
            'major
            X1 = XCanvas(XStart + (X * xMajorScaling))
            ' Each major line starts 1 percent of the canvas height past YStart, where its
            ' label is placed.
            Y1 = YCanvas(YStart) + (0.01 * SchematicDiagram.Height)
            X2 = X1
            ' Each vertical line ends at the top row line YEnd.
            Y2 = YCanvas(YEnd)

            sData += " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Lbl = New Label
            ' Shows up to two decimals with no trailing zeros. Example: -7.5 shows as "-7.5"
            ' and 4 as "4".
            Lbl.Content = Format(((XStart + (X * xMajorScaling)) - MidX), "0.##")
            Lbl.Foreground = Brushes.Black
            ' A new FontFamily object is built for each label; all of these labels use Arial at
            ' TextSize.
            Lbl.FontFamily = New Media.FontFamily("Arial")
            Lbl.FontSize = TextSize
            ' Measuring with an unbounded size yields DesiredSize before layout, which is
            ' needed to centre a label on a Canvas.
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LblSize = Lbl.DesiredSize
            ' Centred horizontally on its line using the width just measured.
            Canvas.SetLeft(Lbl, X1 - (0.5 * LblSize.Width))
            ' The label's top is placed at the line's start point, 1 percent of the canvas height
            ' past YStart.
            Canvas.SetTop(Lbl, Y1)
            SchematicDiagram.Children.Add(Lbl)

        Next
        newLine3.Data = Media.Geometry.Parse(sData)
        SchematicDiagram.Children.Add(newLine3)

        ' Grid centre in y; the y labels and all structures are placed relative to it.
        CenterY = YStart + ((Rownum * yMajorScaling) * 0.5)
        ' MinXc collects the major horizontal lines; their left and right y labels are added in
        ' the same loop.
        Dim MinXc As New Windows.Shapes.Path

        sData = ""
        MinXc.Stroke = Brushes.DarkSlateGray
        MinXc.StrokeThickness = 1
        MinXc.IsHitTestVisible = False
        Dim m As Integer
        ' The loop runs Rownum + 1 times, so both the bottom and top of the grid get a line and
        ' labels.
        For m = 0 To Rownum
            ' Major horizontal lines extend 1 percent of the canvas width past the grid on
            ' each side.
            X1 = XCanvas(XStart) - (0.01 * SchematicDiagram.Width)
            X2 = XCanvas(XStart + (xMaxTicks * xMajorScaling)) + (0.01 * SchematicDiagram.Width)
            Y1 = YCanvas(YStart + (m * yMajorScaling))
            Y2 = Y1

            sData += " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Lbl = New Label
            ' The left label reads as an offset from CenterY. Example: 6 rows of 2 give CenterY 6
            ' and labels from -6 to 6.
            Lbl.Content = Format(((YStart + (m * yMajorScaling)) - CenterY), "0.##")
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New Media.FontFamily("Arial")
            Lbl.FontSize = TextSize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LblSize = Lbl.DesiredSize
            ' The left label ends 0.2 label-widths before the line; a matching label sits on
            ' the right.
            Canvas.SetLeft(Lbl, X1 - (1.2 * LblSize.Width))
            ' Vertically centred on its line using the measured height.
            Canvas.SetTop(Lbl, Y1 - (0.5 * LblSize.Height))
            SchematicDiagram.Children.Add(Lbl)

            Lbl = New Label
            Lbl.Content = Format(((YStart + (m * yMajorScaling)) - CenterY), "0.##")
            Lbl.Foreground = Brushes.Black
            Lbl.FontFamily = New Media.FontFamily("Arial")
            Lbl.FontSize = TextSize
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LblSize = Lbl.DesiredSize
            ' The right-hand label starts 1 percent of the canvas width beyond the line's right
            ' end.
            Canvas.SetLeft(Lbl, X2 + (0.01 * SchematicDiagram.Width))
            Canvas.SetTop(Lbl, Y1 - (0.5 * LblSize.Height))
            SchematicDiagram.Children.Add(Lbl)

        Next
        MinXc.Data = Media.Geometry.Parse(sData)
        SchematicDiagram.Children.Add(MinXc)

        Lbl = New Label
        ' The title joins Rv(Rno) with fixed text.
        Lbl.Content = Rv(Rno) & " - " & "Pond Outlet Schematic"

        Lbl.Foreground = Brushes.Gray
        Lbl.FontFamily = New Media.FontFamily("Arial")
        Lbl.FontSize = 18
        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LblSize = Lbl.DesiredSize
        ' The title is centred over MidX, 1.5 label heights from the top of the grid.
        X1 = XCanvas((XStart + (xMaxTicks * xMajorScaling * 0.5)))
        Y1 = YCanvas(YEnd)
        Canvas.SetLeft(Lbl, X1 - (0.5 * LblSize.Width))
        ' Placed 1.5 label heights from YEnd, with its centre over MidX.
        Canvas.SetTop(Lbl, Y1 - (1.5 * LblSize.Height))
        SchematicDiagram.Children.Add(Lbl)

        ' Canvas Y of each culvert row, indexed by row number from 1, grown as needed; index 0
        ' stays unused. The flow arrows read these back.
        Dim YArr(CSN(1, Rno)) As Double
        ' Pixel shift of the current row from CenterY, recomputed for each row as stroke width
        ' times RowOffset.
        Dim TickHeight As Single
        ' Row position counted in stroke widths. The Culvert and Orifice cases both advance it.
        Dim RowOffset As Single
        ' Tooltip size text for the current culvert row.
        Dim si As String
        ' Set only in the chamber branch. It decides whether the inner weir wall and its openings
        ' are drawn at all.
        Dim HasInnerOutlets As Boolean
        'plot orifices
        For z = 1 To MaxOutlets
            ' Only active Culvert, Orifice and Perf outlets with CSR > 0 are drawn.
            If (CulvType(z, Rno) = "Culvert" Or CulvType(z, Rno) = "Orifice" Or CulvType(z, Rno) = "Perf") And CSR(z, Rno) > 0 And ActiveCulv(z, Rno) Then
                ' Reset for each outlet, so a case that draws nothing leaves no stale shift for
                ' the next.
                TickHeight = 0 ' INCH
                ' Row offsets are counted in stroke widths and centred on CenterY. The offset
                ' is incremented before each use, so N rows take -(N-1)/2 through (N-1)/2.
                ' Example: 3 rows start at -2 and take -1, 0 and 1. The Orifice case below
                ' continues from this value.
                RowOffset = CSN(z, Rno) - 1
                RowOffset = (RowOffset * -0.5) - 1.0
                Select Case CulvType(z, Rno)
                    Case "Culvert"

                        ' The highest row number gets the most negative offset, and YArr(r)
                        ' keeps that pairing for the flow arrows.
                        If CSN(z, Rno) > UBound(YArr) Then ReDim Preserve YArr(CSN(z, Rno))
                        For r = CSN(z, Rno) To 1 Step -1
                            ' Incremented before use, so the first row drawn gets the first
                            ' offset. Example: 2 rows start at -1.5 and take -0.5 and then 0.5.
                            RowOffset += 1
                            si = ""
                            ' A fresh Line for each row, so each row is its own canvas child with
                            ' its own tooltip and cursor.
                            Dim l3 As New Windows.Shapes.Line
                            ' Every row of every culvert gets this same Name; the Orifice case
                            ' below appends the outlet number instead.
                            l3.Name = "Culvert"

                            l3.Cursor = Cursors.Hand
                            ' Shape 0 shows one size. Other shapes show CSR x CSS as whole
                            ' numbers. Both are followed by UnitIn.
                            If CulvShape(z, Rno) = 0 Then
                                si = Format(CSR(z, Rno), "0.##") & "-" & UnitIn
                            Else
                                si = Format(CSR(z, Rno), "0") & " x " & Format(CSS(z, Rno), "0") & "-" & UnitIn
                            End If

                            ' Shape codes 0, 1 and 2 get a tooltip; any other code leaves the line
                            ' with none.
                            Select Case CulvShape(z, Rno)
                                Case 0
                                    l3.ToolTip = si & " Culvert"
                                Case 1
                                    l3.ToolTip = si & " Rectangular Culvert"
                                Case 2
                                    l3.ToolTip = si & " Elliptical Culvert"
                            End Select
                            ' Pipe size CSS in plan units times pixels per plan unit, so the
                            ' stroke is drawn to scale. Example: CSS 24, InchesPerFt 12 and
                            ' 600 px over 24 units give 50 px.
                            l3.StrokeThickness = (CSS(z, Rno) / InchesPerFt) * SchematicDiagram.Width / (xMax - xMin)
                            ' Round (0) and elliptical (2) pipes use PipeBrush; rectangular (1)
                            ' and any other code use LightGray.
                            If CulvShape(z, Rno) = 0 Or CulvShape(z, Rno) = 2 Then
                                l3.Stroke = PipeBrush
                            Else
                                l3.Stroke = Brushes.LightGray
                            End If

                            ' Offsets are whole stroke widths, so adjacent rows touch without
                            ' gaps.
                            TickHeight = l3.StrokeThickness * RowOffset
                            ' The culvert runs from the structure centre to the right edge of
                            ' the grid.
                            l3.X1 = XCanvas(MidX)
                            ' Canvas y of the row: CenterY converted, then shifted by whole rows
                            ' in pixels.
                            l3.Y1 = YCanvas(CenterY) + TickHeight
                            l3.X2 = XCanvas(MidX + (xMaxTicks * xMajorScaling * 0.5))
                            ' The line is horizontal, so its stroke thickness is the pipe's size
                            ' on the plan.
                            l3.Y2 = l3.Y1
                            SchematicDiagram.Children.Add(l3)
                            ' Stored after the line is drawn, so YArr(r) holds the canvas y of row
                            ' r from the last culvert drawn with that row number.
                            YArr(r) = l3.Y1
                        Next

                        ' A plain headwall is used only when there is no riser, no chamber,
                        ' and outlet 5 is not an active Perf.
                        If Not RiserOnly And Not StorageType(2, Rno) And (CulvType(5, Rno) <> "Perf" Or Not ActiveCulv(5, Rno)) Then

                            ' The culvert rows are already on the canvas, so anything DrawHeadwall
                            ' adds paints above them.
                            DrawHeadwall(MidX, XStart, xMaxTicks, xMajorScaling)

                        ElseIf Not RiserOnly And StorageType(2, Rno) Then
                            ' Outer chamber box, larger than the inner box by ChamberWall on
                            ' every side.
                            Dim StructShape As New Windows.Shapes.Path
                            StructShape.ToolTip = "Chamber Outlet Structure"
                            StructShape.StrokeThickness = 2
                            StructShape.Opacity = 0.8
                            StructShape.Fill = Brushes.LightGray
                            StructShape.Stroke = Brushes.DarkGray
                            ' Y1, Y2, X1 and X2 are shared fields. Here they hold plan values,
                            ' converted only as each point is written into the string.
                            Y1 = CenterY + (RiserWid * 0.5) + ChamberWall
                            Y2 = CenterY - (RiserWid * 0.5) - ChamberWall
                            X1 = MidX - (ExtW * 0.5) - ChamberWall
                            X2 = MidX + (ExtW * 0.5) + ChamberWall
                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                            StructShape.Data = Media.Geometry.Parse(sData)
                            ' The outer box is added first, so the inner box, water and wall marks
                            ' that follow paint on top of it.
                            SchematicDiagram.Children.Add(StructShape)

                            'Gab inside
                            StructShape = New Windows.Shapes.Path
                            StructShape.StrokeThickness = 2
                            StructShape.Opacity = 0.8
                            StructShape.Fill = Brushes.WhiteSmoke
                            StructShape.Stroke = Brushes.DarkGray
                            Y1 = CenterY + (RiserWid * 0.5)
                            Y2 = CenterY - (RiserWid * 0.5)
                            X1 = MidX - (ExtW * 0.5)
                            X2 = MidX + (ExtW * 0.5)
                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                            StructShape.Data = Media.Geometry.Parse(sData)
                            SchematicDiagram.Children.Add(StructShape)

                            ' X is a shared field that is also used as a loop counter, so it
                            ' is reloaded with IdfIndex before each water-surface test.
                            X = IdfIndex
                            ' StructHGCheck.IsChecked is a nullable Boolean. When it is Nothing,
                            ' VB's lifted And can give Nothing, which If treats as False, so no
                            ' water is drawn.
                            If (MaxRiser(0, X) > 0 And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                Dim UseWeirPath As New Windows.Shapes.Path()
                                UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                ' The water fill takes mouse input so that its return-period
                                ' tooltip can show.
                                UseWeirPath.IsHitTestVisible = True
                                UseWeirPath.Fill = BrownBrush
                                BrownBrush.Opacity = 0.45
                                ' Reuses the inner box outline still held in sData, so the
                                ' water fills inside the walls. This must run before sData is
                                ' rebuilt below.
                                UseWeirPath.Data = Media.Geometry.Parse(sData)
                                ' Added after the inner box, so the water paints over the inner
                                ' fill but under the inner wall and the marks added next.
                                SchematicDiagram.Children.Add(UseWeirPath)
                            End If

                            ' The inner weir wall is drawn only if outlets 2 onward include an
                            ' active orifice with CSR > 0 or a weir with WSL > 0.
                            HasInnerOutlets = False
                            For r = 2 To MaxOutlets
                                If CSR(r, Rno) > 0 And ActiveCulv(r, Rno) Then
                                    HasInnerOutlets = True
                                    Exit For
                                End If
                                If ActiveWeir(r, Rno) And WSL(r, Rno) > 0 Then
                                    HasInnerOutlets = True
                                    Exit For
                                End If
                            Next

                            ' When no inner outlet exists, the inner wall and every mark in it are
                            ' skipped.
                            If HasInnerOutlets Then
                                StructShape = New Windows.Shapes.Path()
                                StructShape.ToolTip = "Inside Weir Wall"
                                StructShape.StrokeThickness = 2
                                StructShape.Opacity = 1
                                StructShape.Fill = Brushes.LightGray
                                StructShape.Stroke = Brushes.DarkGray
                                ' The inner wall is ChamberWall wide, centred on MidX, and
                                ' spans the full inner chamber height.
                                X1 = XCanvas(MidX - (0.5 * ChamberWall))
                                Y1 = YCanvas(CenterY + (RiserWid * 0.5))
                                X2 = XCanvas(MidX + (0.5 * ChamberWall))
                                Y2 = YCanvas(CenterY - (RiserWid * 0.5))
                                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                sData += " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                                sData += " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                                StructShape.Data = Media.Geometry.Parse(sData)
                                SchematicDiagram.Children.Add(StructShape)

                                ' Each outlet from 2 can add an orifice mark, a perf bar and a
                                ' weir mark in the same pass, because the three tests are
                                ' independent.
                                For Y = 2 To MaxOutlets
                                    'weir
                                    If CulvType(Y, Rno) = "Orifice" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                        Dim KinkOrifice As New Windows.Shapes.Path
                                        ' Dash pattern of 2 on and 1 off, in multiples of the
                                        ' stroke thickness.
                                        Dim coll2 As Object = New DoubleCollection
                                        coll2.Add(2)
                                        coll2.Add(1)
                                        KinkOrifice.StrokeDashArray = coll2
                                        ' Both the dash pattern and the 2 px width are fixed in
                                        ' pixels and do not scale with the plot.
                                        KinkOrifice.StrokeThickness = 2
                                        KinkOrifice.Stroke = Brushes.Gray
                                        ' Half-height of the orifice stack, CSN rows of CSS,
                                        ' converted from inches. Example: CSS 12, CSN 2 and
                                        ' InchesPerFt 12 put the lines at CenterY +/- 1.
                                        Y1 = CenterY + (CSS(Y, Rno) / InchesPerFt * 0.5) + ((CSN(Y, Rno) - 1.0F) * CSS(Y, Rno) / InchesPerFt * 0.5)
                                        X1 = MidX - (0.5 * ChamberWall)
                                        Y2 = CenterY - (CSS(Y, Rno) / InchesPerFt * 0.5) - ((CSN(Y, Rno) - 1.0F) * CSS(Y, Rno) / InchesPerFt * 0.5)
                                        X2 = MidX + (0.5 * ChamberWall)
                                        ' Two separate segments, one at each edge of the orifice
                                        ' stack, each crossing the wall from X1 to X2.
                                        sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                        sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                        KinkOrifice.Data = Media.Geometry.Parse(sData)
                                        SchematicDiagram.Children.Add(KinkOrifice)

                                    End If
                                    ' A Perf outlet with CSM set draws a bar at the wall centre
                                    ' instead of dashed edges.
                                    If CulvType(Y, Rno) = "Perf" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                        Dim PerfRiser As New Windows.Shapes.Path
                                        PerfRiser.Name = "PerfRiser"
                                        PerfRiser.Cursor = Cursors.Hand
                                        PerfRiser.ToolTip = PerfRiser.Name & " as Orifice Plate"
                                        sData = ""
                                        PerfRiser.Fill = Brushes.SlateGray
                                        PerfRiser.Stroke = Brushes.SlateGray

                                        ' Fixed at 8 px, so the bar looks the same at every plot
                                        ' scale.
                                        PerfRiser.StrokeThickness = 8.0
                                        ' X1 is MidX, so the bar runs along the centre line of the
                                        ' inner wall.
                                        X1 = MidX
                                        ' The bar height comes from outlet 1's CSS, not this
                                        ' outlet's.
                                        Y1 = CenterY + (CSS(1, Rno) * 0.5 / InchesPerFt)
                                        Y2 = CenterY - (CSS(1, Rno) * 0.5 / InchesPerFt)
                                        X2 = X1
                                        sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                        PerfRiser.Data = Media.Geometry.Parse(sData)
                                        SchematicDiagram.Children.Add(PerfRiser)
                                    End If
                                    ' Every active weir with WSM set and positive WSL gets marks,
                                    ' including types that have no case of their own below.
                                    If WSM(Y, Rno) And WSL(Y, Rno) > 0 And ActiveWeir(Y, Rno) Then

                                        Dim KinkWeir As New Windows.Shapes.Path
                                        KinkWeir.StrokeThickness = 2
                                        KinkWeir.Stroke = Brushes.Gray
                                        Select Case WType(Y, Rno)
                                            Case "V-notch"
                                                Dim WeirWid As Single
                                                Dim Angle As Double = (WSL(Y, Rno) * 0.5 * 2 * Math.PI) / 360
                                                ' The reference level is WSEL(1), or the top of pond
                                                ' when that is zero.
                                                Dim pLBL As Single = WSEL(1, Rno)
                                                If pLBL = 0 Then pLBL = CurrentTopOfPond(Rno)
                                                ' Half-width of the notch at the reference level,
                                                ' drawn as two lines either side of a centre line.
                                                WeirWid = (pLBL - WSEL(Y, Rno)) * Math.Tan(Angle)

                                                X1 = MidX - (0.5 * ChamberWall)
                                                X2 = MidX + (0.5 * ChamberWall)
                                                ' The mark at CenterY shows the notch's centre line
                                                ' between its two edge marks.
                                                Y1 = CenterY 'IN FT
                                                sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)

                                                Y1 = CenterY + WeirWid 'IN FT
                                                Y2 = CenterY - WeirWid 'IN FT

                                                sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                ' X served as a loop counter elsewhere, so it is
                                                ' reloaded before Mel, ActiveP and GetReturnPeriod
                                                ' read it as an index.
                                                X = IdfIndex
                                                ' Water shows only when Mel(0, X) is above this
                                                ' notch's WSEL. Its width is computed the same way,
                                                ' at that level.
                                                If (Mel(0, X) > WSEL(Y, Rno) And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                                    Dim WsPath As String
                                                    Dim UseWeirPath As New Windows.Shapes.Path()
                                                    UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                                    UseWeirPath.IsHitTestVisible = True
                                                    UseWeirPath.Fill = BrownBrush
                                                    ' Element opacity multiplies with brush opacity. If
                                                    ' an earlier block set BrownBrush to 0.45, this
                                                    ' water shows at 0.36.
                                                    UseWeirPath.Opacity = 0.8
                                                    Angle = (WSL(Y, Rno) * 0.5 * 2 * Math.PI) / 360
                                                    ' Example: a 90-degree notch with the level 1.5
                                                    ' above it gives a half-width of 1.5.
                                                    WeirWid = (Mel(0, X) - WSEL(Y, Rno)) * Math.Tan(Angle)

                                                    X1 = MidX - (0.5 * ChamberWall)
                                                    X2 = MidX + (0.5 * ChamberWall)
                                                    Y1 = CenterY + WeirWid 'IN FT
                                                    Y2 = CenterY - WeirWid 'IN FT
                                                    ' A closed rectangle across the wall between the two
                                                    ' water edges.
                                                    WsPath = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                    WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                    WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    UseWeirPath.Data = Media.Geometry.Parse(WsPath)
                                                    SchematicDiagram.Children.Add(UseWeirPath)
                                                End If
                                            ' Every weir type other than V-notch first gets marks
                                            ' at plus and minus WSL/2.
                                            Case Else
                                                Y1 = CenterY + (WSL(Y, Rno) * 0.5)
                                                Y2 = CenterY - (WSL(Y, Rno) * 0.5)
                                                X1 = MidX - (0.5 * ChamberWall)
                                                X2 = MidX + (0.5 * ChamberWall)
                                                ' Starts a fresh sData; the marks are the crest
                                                ' edges at +/- WSL/2.
                                                sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                X = IdfIndex
                                                ' Only Rectangular weirs get a water box at the
                                                ' crest width here. Broad Crested, Cipoletti and
                                                ' Compound weirs get their own boxes below.
                                                If (Mel(0, X) > WSEL(Y, Rno) And WType(Y, Rno) = "Rectangular" And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                                    Dim WsPath As String
                                                    Dim UseWeirPath As New Windows.Shapes.Path()
                                                    UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                                    UseWeirPath.IsHitTestVisible = True
                                                    UseWeirPath.Fill = BrownBrush
                                                    UseWeirPath.Opacity = 0.8
                                                    WsPath = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                    WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                    WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    UseWeirPath.Data = Media.Geometry.Parse(WsPath)
                                                    SchematicDiagram.Children.Add(UseWeirPath)
                                                End If
                                                ' The widened marks are appended to sData, so the
                                                ' weir shows both its crest edges and its widened
                                                ' edges.
                                                If WType(Y, Rno) = "Broad Crested" Or WType(Y, Rno) = "Cipoletti" Then
                                                    'how set at crit depth if velocity is picked
                                                    Dim pLBL As Single = WSEL(1, Rno)
                                                    If pLBL = 0 Then pLBL = CurrentTopOfPond(Rno)
                                                    ' Same widening as the first pass: the head times
                                                    ' WSEX for Broad Crested, a quarter of the head for
                                                    ' Cipoletti. Example: a Cipoletti with head 2 and
                                                    ' WSL 6 puts the marks at +/- 3.5.
                                                    Dim WeirDelta As Single = pLBL - WSEL(Y, Rno)
                                                    If WType(Y, Rno) = "Broad Crested" Then
                                                        WeirDelta *= WSEX(Y, Rno)
                                                    Else
                                                        WeirDelta = WeirDelta * 0.25
                                                    End If

                                                    ' Example: Broad Crested with WSL 4, WSEX 0.5 and
                                                    ' head 2 puts the outer marks at CenterY plus and
                                                    ' minus 3.
                                                    Y1 = CenterY + (WSL(Y, Rno) * 0.5) + WeirDelta
                                                    Y2 = CenterY - (WSL(Y, Rno) * 0.5) - WeirDelta
                                                    X1 = MidX - (0.5 * ChamberWall)
                                                    X2 = MidX + (0.5 * ChamberWall)
                                                    sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                    X = IdfIndex
                                                    ' Water shows only when the level passes this weir's
                                                    ' crest.
                                                    If (Mel(0, X) > WSEL(Y, Rno) And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                                        Dim WsPath As String
                                                        Dim UseWeirPath As New Windows.Shapes.Path()
                                                        UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                                        UseWeirPath.IsHitTestVisible = True
                                                        UseWeirPath.Fill = BrownBrush
                                                        UseWeirPath.Opacity = 0.8
                                                        ' Repeats the widening with Mel(0, X) in place of
                                                        ' the reference level, so the water box grows with
                                                        ' that level.
                                                        WeirDelta = Mel(0, X) - WSEL(Y, Rno)
                                                        If WType(Y, Rno) = "Broad Crested" Then
                                                            WeirDelta *= WSEX(Y, Rno)
                                                        Else
                                                            WeirDelta = WeirDelta * 0.25
                                                        End If

                                                        ' Example: a Cipoletti with WSL 6 and the level 4
                                                        ' above its crest widens by 1, so the water spans
                                                        ' CenterY -4 to 4.
                                                        Y1 = CenterY + (WSL(Y, Rno) * 0.5) + WeirDelta
                                                        Y2 = CenterY - (WSL(Y, Rno) * 0.5) - WeirDelta
                                                        WsPath = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        UseWeirPath.Data = Media.Geometry.Parse(WsPath)
                                                        SchematicDiagram.Children.Add(UseWeirPath)
                                                    End If
                                                ElseIf WType(Y, Rno) = "Compound" Then
                                                    ' Compound marks use WSEX for the crest width.
                                                    Y1 = CenterY + (WSEX(Y, Rno) * 0.5)
                                                    Y2 = CenterY - (WSEX(Y, Rno) * 0.5)
                                                    X1 = MidX - (0.5 * ChamberWall)
                                                    X2 = MidX + (0.5 * ChamberWall)
                                                    sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                    X = IdfIndex
                                                    ' Compound water shows once the level passes WSEL.
                                                    ' The box keeps the WSEX span unless the level also
                                                    ' passes WSELUp.
                                                    If (Mel(0, X) > WSEL(Y, Rno) And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                                        ' Above WSELUp the box spans WSL; between WSEL and
                                                        ' WSELUp it keeps the WSEX span.
                                                        If Mel(0, X) > WSELUp(Y, Rno) Then
                                                            'only lower riser w/ tw
                                                            Y1 = CenterY + (WSL(Y, Rno) * 0.5)
                                                            Y2 = CenterY - (WSL(Y, Rno) * 0.5)
                                                        End If
                                                        Dim WsPath As String
                                                        Dim UseWeirPath As New Windows.Shapes.Path()
                                                        UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                                        UseWeirPath.IsHitTestVisible = True
                                                        UseWeirPath.Fill = BrownBrush
                                                        UseWeirPath.Opacity = 0.8
                                                        WsPath = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        UseWeirPath.Data = Media.Geometry.Parse(WsPath)
                                                        SchematicDiagram.Children.Add(UseWeirPath)
                                                    End If
                                                End If
                                        End Select

                                        ' By this point sData holds only this weir's marks,
                                        ' because every branch above either starts or extends
                                        ' it.
                                        KinkWeir.Data = Media.Geometry.Parse(sData)
                                        SchematicDiagram.Children.Add(KinkWeir)
                                    End If
                                Next

                            End If

                            ' Called with UGModel(Rno) right before ChamberBrush is used as the
                            ' fill below.
                            GetChamberBrush(UGModel(Rno))

                            ' The chamber block fills the first grid column.
                            X1 = XCanvas(XStart)
                            ' The block spans one major x step.
                            X2 = XCanvas(XStart + xMajorScaling)
                            ' With UGByManuf set, UGSpan is divided by InchesPerFt; otherwise
                            ' it is used directly as plan units. UGRise below follows the same
                            ' rule.
                            If UGByManuf(Rno) = True Then
                                Y1 = CenterY + (UGSpan(Rno) * 0.5 / InchesPerFt)
                                Y2 = CenterY - (UGSpan(Rno) * 0.5 / InchesPerFt)
                            Else
                                Y1 = CenterY + (UGSpan(Rno) * 0.5)
                                Y2 = CenterY - (UGSpan(Rno) * 0.5)
                            End If
                            ' Clamped to the grid before conversion to canvas coordinates.
                            If Y1 > YEnd Then Y1 = YEnd
                            If Y2 < YStart Then Y2 = YStart

                            ' From here Y1 and Y2 hold canvas values; the plan values are not
                            ' kept.
                            Y1 = YCanvas(Y1)
                            Y2 = YCanvas(Y2)

                            Dim ChamberPath As New Windows.Shapes.Path()
                            ' The block's tooltip comes from ChChartTitle.
                            ChamberPath.ToolTip = ChChartTitle
                            ChamberPath.Opacity = 0.75

                            ChamberPath.Fill = ChamberBrush
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) 'in ft

                            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) 'back in ft

                            ChamberPath.Data = Media.Geometry.Parse(sData)
                            SchematicDiagram.Children.Add(ChamberPath)

                            'Discharge PIpe
                            X1 = XCanvas(XStart + xMajorScaling)
                            X2 = XCanvas(MidX - (ExtW * 0.5))
                            If UGByManuf(Rno) = True Then
                                ' A quarter of UGRise on each side makes the pipe half as tall as
                                ' UGRise. Example: UGRise 24 with InchesPerFt 12 spans CenterY
                                ' plus and minus 0.5.
                                Y1 = YCanvas(CenterY + (UGRise(Rno) * 0.25 / InchesPerFt))
                                Y2 = YCanvas(CenterY - (UGRise(Rno) * 0.25 / InchesPerFt))
                            Else
                                Y1 = YCanvas(CenterY + (UGRise(Rno) * 0.25))
                                Y2 = YCanvas(CenterY - (UGRise(Rno) * 0.25))
                            End If

                            ChamberPath = New Windows.Shapes.Path()
                            ' vbCr puts the second part of the tooltip on its own line.
                            ChamberPath.ToolTip = "Chamber Outlet Pipe" & vbCr & "Size TBD"

                            ChamberPath.Fill = BarBrush
                            ' No outline; the bar shows only as its BarBrush fill.
                            ChamberPath.StrokeThickness = 0
                            ChamberPath.Opacity = 0.75
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) 'in ft

                            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) 'back in ft

                            ChamberPath.Data = Media.Geometry.Parse(sData)
                            SchematicDiagram.Children.Add(ChamberPath)

                        ElseIf RiserOnly Then
                            ' Only Box, Circular and Sloped have branches. Any other shape left
                            ' RiserWid at 0 and exited before drawing started.
                            Select Case RiserShape(Rno)
                                Case "Box"

                                    ' Outline of the outer box. It is kept separately because
                                    ' sData is rebuilt for the inner box.
                                    Dim OuterPath As String = "" 'weir string
                                    Dim KinkRiser As New Windows.Shapes.Path
                                    KinkRiser.Name = "Riser"
                                    KinkRiser.Cursor = Cursors.Hand

                                    ' The tooltip reads WType(z, Rno), the weir type stored at the
                                    ' culvert outlet being drawn.
                                    KinkRiser.ToolTip = WType(z, Rno) & " Structure"
                                    KinkRiser.StrokeThickness = 2
                                    KinkRiser.Opacity = 0.8
                                    KinkRiser.Fill = Brushes.LightGray
                                    KinkRiser.Stroke = Brushes.DarkGray

                                    ' Outer box including the walls; its outline is kept in
                                    ' OuterPath for the overflow water fill.
                                    Y1 = CenterY + (RiserWid * 0.5) + RiserWall
                                    Y2 = CenterY - (RiserWid * 0.5) - RiserWall
                                    X1 = MidX - (ExtW * 0.5) - RiserWall
                                    X2 = MidX + (ExtW * 0.5) + RiserWall
                                    sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)

                                    ' Saved before sData is overwritten by the inner box.
                                    OuterPath = sData
                                    KinkRiser.Data = Media.Geometry.Parse(sData)
                                    SchematicDiagram.Children.Add(KinkRiser)

                                    ' The inner box paints over the outer one, leaving only the
                                    ' RiserWall band visible.
                                    KinkRiser = New Windows.Shapes.Path
                                    KinkRiser.StrokeThickness = 2
                                    KinkRiser.Opacity = 0.8
                                    KinkRiser.Fill = Brushes.WhiteSmoke

                                    KinkRiser.Stroke = Brushes.DarkGray
                                    Y1 = CenterY + (RiserWid * 0.5)
                                    Y2 = CenterY - (RiserWid * 0.5)
                                    X1 = MidX - (ExtW * 0.5)
                                    X2 = MidX + (ExtW * 0.5)
                                    sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)

                                    KinkRiser.Data = Media.Geometry.Parse(sData)
                                    SchematicDiagram.Children.Add(KinkRiser)

                                    ' A thin dimension line; its arrowheads come from the
                                    ' DrawLineArrow calls.
                                    Dim Rbracket As New Windows.Shapes.Path()
                                    Rbracket.Stroke = Brushes.Gray
                                    Rbracket.StrokeThickness = 1
                                    Rbracket.Fill = Brushes.Gray
                                    ' The width dimension sits one third above centre. It is
                                    ' inset 4 px at each end so the arrowheads meet the inner
                                    ' faces.
                                    Y1 = CenterY + (RiserWid * 0.333)
                                    aData = " M " & Convert.ToString(XCanvas(X1) + 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                    aData += " L " & Convert.ToString(XCanvas(X2) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                    ' DrawLineArrow is called once for each direction, so each end
                                    ' of the line gets its own head.
                                    DrawLineArrow(XCanvas(X1) + 4, XCanvas(X2) - 4, YCanvas(Y1), YCanvas(Y1))
                                    DrawLineArrow(XCanvas(X2) - 4, XCanvas(X1) + 4, YCanvas(Y1), YCanvas(Y1))

                                    ' The line itself is added after both DrawLineArrow calls.
                                    Rbracket.Data = Media.Geometry.Parse(aData)
                                    SchematicDiagram.Children.Add(Rbracket)

                                    'MSG LBL
                                    Lbl = New Label
                                    ' Both dimensions print RiserWid, because for a Box ExtW
                                    ' equals RiserWid.
                                    Lbl.Content = Format(RiserWid, UnitFormat) & " (" & UnitFeet & ")"
                                    Lbl.Foreground = Brushes.Gray
                                    Lbl.FontFamily = New Media.FontFamily("Arial")

                                    Lbl.FontSize = TextSize
                                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    LblSize = Lbl.DesiredSize
                                    Canvas.SetLeft(Lbl, (XCanvas(MidX) - (0.5 * LblSize.Width)))
                                    ' The label's bottom edge sits on the dimension line.
                                    Canvas.SetTop(Lbl, (YCanvas(Y1) - (1.0 * LblSize.Height)))
                                    SchematicDiagram.Children.Add(Lbl)

                                    Rbracket = New Windows.Shapes.Path()
                                    Rbracket.Stroke = Brushes.Gray
                                    Rbracket.StrokeThickness = 1
                                    Rbracket.Fill = Brushes.Gray
                                    ' The height dimension sits one third right of centre.
                                    X1 = MidX + (RiserWid * 0.33)
                                    Y1 = CenterY + (RiserWid * 0.5)
                                    Y2 = CenterY - (RiserWid * 0.5)
                                    ' A vertical line, inset 4 px at each end in canvas y.
                                    aData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 4, CultureInfo.InvariantCulture)
                                    aData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) - 4, CultureInfo.InvariantCulture)
                                    DrawLineArrow(XCanvas(X1), XCanvas(X1), YCanvas(Y1) + 4, YCanvas(Y2) - 4)
                                    DrawLineArrow(XCanvas(X1), XCanvas(X1), YCanvas(Y2) - 4, YCanvas(Y1) + 4)

                                    Rbracket.Data = Media.Geometry.Parse(aData)
                                    SchematicDiagram.Children.Add(Rbracket)

                                    'MSG LBL
                                    Lbl = New Label
                                    ' Text uses UnitFormat and the UnitFeet label, the same as the
                                    ' width label.
                                    Lbl.Content = Format(RiserWid, UnitFormat) & " (" & UnitFeet & ")"
                                    Lbl.Foreground = Brushes.Gray
                                    Lbl.FontFamily = New Media.FontFamily("Arial")
                                    Lbl.FontSize = TextSize
                                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    LblSize = Lbl.DesiredSize
                                    ' Rotating -90 degrees about the top-left corner makes the
                                    ' label extend upward by its width and to the right by its
                                    ' height. Top is pushed down half the width so the text
                                    ' centres on CenterY. Left is moved back one height so the
                                    ' text ends at the dimension line.
                                    Canvas.SetLeft(Lbl, XCanvas(X1) - (1.0 * LblSize.Height))
                                    Canvas.SetTop(Lbl, YCanvas(CenterY) + (0.5 * LblSize.Width))
                                    Lbl.RenderTransformOrigin = New Point(0, 0)
                                    Lbl.RenderTransform = New RotateTransform(-90)
                                    SchematicDiagram.Children.Add(Lbl)

                                    ' Reload X before the water test.
                                    X = IdfIndex
                                    ' When this test fails, no fill is drawn and OuterPath keeps
                                    ' the outline. The opening-water tests below need OuterPath to
                                    ' be empty, so they draw nothing either.
                                    If (MaxRiser(0, X) > 0 And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                        'combo of bars and riser 
                                        Dim UseWeirPath As New Windows.Shapes.Path()
                                        UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                        UseWeirPath.IsHitTestVisible = True
                                        UseWeirPath.Fill = BrownBrush
                                        BrownBrush.Opacity = 0.45

                                        ' Above the riser crest WSEL(1), the fill covers the
                                        ' whole structure including the walls. Otherwise it
                                        ' covers the inner box only, and OuterPath is emptied.
                                        ' An empty OuterPath is what lets the wall openings
                                        ' below show their own water.
                                        If Mel(0, X) > WSEL(1, Rno) Then
                                            UseWeirPath.Data = Media.Geometry.Parse(OuterPath)
                                        Else
                                            UseWeirPath.Data = Media.Geometry.Parse(sData)
                                            OuterPath = ""
                                        End If
                                        SchematicDiagram.Children.Add(UseWeirPath)
                                    End If

                                    ' Openings in this riser are marked on its left wall, from the
                                    ' outer face to the inner face.
                                    For Y = 2 To MaxOutlets
                                        'weir
                                        If CulvType(Y, Rno) = "Orifice" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                            Dim KinkOrifice As New Windows.Shapes.Path
                                            Dim coll2 As Object = New DoubleCollection
                                            coll2.Add(2)
                                            coll2.Add(1)
                                            KinkOrifice.StrokeDashArray = coll2
                                            KinkOrifice.StrokeThickness = 2
                                            KinkOrifice.Stroke = Brushes.Gray
                                            Y1 = CenterY + (CSS(Y, Rno) / InchesPerFt * 0.5) + ((CSN(Y, Rno) - 1.0F) * CSS(Y, Rno) / InchesPerFt * 0.5)
                                            ' Orifice marks cross the left wall from its outer
                                            ' face to its inner face.
                                            X1 = MidX - (ExtW * 0.5) - RiserWall
                                            Y2 = CenterY - (CSS(Y, Rno) / InchesPerFt * 0.5) - ((CSN(Y, Rno) - 1.0F) * CSS(Y, Rno) / InchesPerFt * 0.5)
                                            X2 = MidX - (ExtW * 0.5)
                                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                            sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                            KinkOrifice.Data = Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(KinkOrifice)
                                        End If
                                        ' The Perf plate is drawn on the outer left face.
                                        If CulvType(Y, Rno) = "Perf" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                            Dim PerfRiser As New Windows.Shapes.Path
                                            PerfRiser.Name = "PerfRiser"
                                            PerfRiser.Cursor = Cursors.Hand
                                            PerfRiser.ToolTip = PerfRiser.Name & " as Orifice Plate"
                                            sData = ""
                                            PerfRiser.Fill = Brushes.SlateGray
                                            PerfRiser.Stroke = Brushes.SlateGray

                                            PerfRiser.StrokeThickness = 8.0
                                            ' X1 is the outer face of the left wall.
                                            X1 = MidX - (ExtW * 0.5) - RiserWall
                                            ' The plate height comes from outlet 1's CSS, as in
                                            ' the chamber.
                                            Y1 = CenterY + (CSS(1, Rno) * 0.5 / InchesPerFt)
                                            Y2 = CenterY - (CSS(1, Rno) * 0.5 / InchesPerFt)
                                            X2 = X1
                                            ' The plate is drawn on the outer face, 4 px to the
                                            ' left.
                                            sData = " M " & Convert.ToString(XCanvas(X1) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                            sData += " L " & Convert.ToString(XCanvas(X2) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                            PerfRiser.Data = Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(PerfRiser)
                                        End If
                                        ' Weir marks on the left wall; the water for each type
                                        ' follows the same Mel and OuterPath rules.
                                        If WSM(Y, Rno) And WSL(Y, Rno) > 0 And ActiveWeir(Y, Rno) Then
                                            Dim KinkWeir As New Windows.Shapes.Path

                                            KinkWeir.StrokeThickness = 2
                                            KinkWeir.Stroke = Brushes.Gray
                                            Select Case WType(Y, Rno)
                                                ' A V-notch gets marks at CenterY and at its
                                                ' half-width, crossing the left wall.
                                                Case "V-notch"
                                                    Dim WeirWid As Single
                                                    Dim Angle As Double = (WSL(Y, Rno) * 0.5 * 2 * Math.PI) / 360
                                                    Dim pLBL As Single = WSEL(1, Rno)
                                                    If pLBL = 0 Then pLBL = CurrentTopOfPond(Rno)
                                                    WeirWid = (pLBL - WSEL(Y, Rno)) * Math.Tan(Angle)
                                                    X1 = MidX - (ExtW * 0.5) - RiserWall
                                                    X2 = MidX - (ExtW * 0.5)
                                                    Y1 = CenterY 'IN FT
                                                    sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    Y1 = CenterY + WeirWid 'IN FT
                                                    Y2 = CenterY - WeirWid 'IN FT
                                                    sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                    X = IdfIndex
                                                    ' OuterPath is empty only when the fill above ran
                                                    ' with the level at or below WSEL(1).
                                                    If (Mel(0, X) > WSEL(Y, Rno) And OuterPath = "" And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                                        Dim WsPath As String
                                                        Dim UseWeirPath As New Windows.Shapes.Path()
                                                        UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                                        UseWeirPath.IsHitTestVisible = True
                                                        UseWeirPath.Fill = BrownBrush
                                                        UseWeirPath.Opacity = 0.8
                                                        Angle = (WSL(Y, Rno) * 0.5 * 2 * Math.PI) / 360
                                                        WeirWid = (Mel(0, X) - WSEL(Y, Rno)) * Math.Tan(Angle)
                                                        X1 = MidX - (ExtW * 0.5) - RiserWall
                                                        X2 = MidX - (ExtW * 0.5)
                                                        Y1 = CenterY + WeirWid 'IN FT
                                                        Y2 = CenterY - WeirWid 'IN FT

                                                        WsPath = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)

                                                        UseWeirPath.Data = Media.Geometry.Parse(WsPath)
                                                        SchematicDiagram.Children.Add(UseWeirPath)
                                                    End If
                                                Case Else
                                                    ' A weir no longer than the box side is drawn as an
                                                    ' opening in the left wall.
                                                    If WSL(Y, Rno) <= RiserWid Then
                                                        ' Crest edges at plus and minus WSL/2, crossing the
                                                        ' left wall.
                                                        Y1 = CenterY + (WSL(Y, Rno) * 0.5) 'IN FT
                                                        Y2 = CenterY - (WSL(Y, Rno) * 0.5) 'IN FT
                                                        X1 = MidX - (ExtW * 0.5) - RiserWall
                                                        X2 = MidX - (ExtW * 0.5)
                                                        sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                        X = IdfIndex
                                                        ' Only Rectangular weirs get this water box.
                                                        If (Mel(0, X) > WSEL(Y, Rno) And OuterPath = "" And WType(Y, Rno) = "Rectangular" And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                                            Dim WsPath As String
                                                            Dim UseWeirPath As New Windows.Shapes.Path()
                                                            UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                                            UseWeirPath.IsHitTestVisible = True
                                                            UseWeirPath.Fill = BrownBrush
                                                            UseWeirPath.Opacity = 0.8
                                                            WsPath = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                            UseWeirPath.Data = Media.Geometry.Parse(WsPath)
                                                            SchematicDiagram.Children.Add(UseWeirPath)
                                                        End If
                                                    Else
                                                        ' A weir longer than the box side wraps round the
                                                        ' corners. The excess, (WSL - RiserWid) / 2, is
                                                        ' marked along the top and bottom walls from the
                                                        ' left inner corner. Example: WSL 6 on a 4-unit box
                                                        ' gives 1 unit on each wall.
                                                        Y1 = CenterY + (RiserWid * 0.5) + RiserWall
                                                        ' The upper wrapped mark crosses the top wall from
                                                        ' its outer face to its inner face.
                                                        Y2 = CenterY + (RiserWid * 0.5)
                                                        ' X1 is the inner left corner moved right by half
                                                        ' the excess length.
                                                        X1 = MidX - (ExtW * 0.5) + ((WSL(Y, Rno) - RiserWid) * 0.5)
                                                        sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        ' The lower wrapped mark mirrors the upper one on
                                                        ' the bottom wall.
                                                        Y1 = CenterY - (RiserWid * 0.5) - RiserWall
                                                        Y2 = CenterY - (RiserWid * 0.5)

                                                        sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                        'Rectangular only
                                                        X = IdfIndex
                                                        If (Mel(0, X) > WSEL(Y, Rno) And OuterPath = "" And WType(Y, Rno) = "Rectangular" And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                                            Dim WsPath As String
                                                            Dim UseWeirPath As New Windows.Shapes.Path()
                                                            UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                                            UseWeirPath.IsHitTestVisible = True
                                                            UseWeirPath.Fill = BrownBrush
                                                            UseWeirPath.Opacity = 0.8
                                                            ' The water outline traces the left wall plus both
                                                            ' wrapped lengths, out along the outer face and back
                                                            ' along the inner face.
                                                            Y1 = CenterY + (RiserWid * 0.5) + RiserWall
                                                            X1 = MidX - (ExtW * 0.5) - RiserWall
                                                            WsPath = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                            Y2 = Y1

                                                            X2 = MidX - (ExtW * 0.5) + ((WSL(Y, Rno) - RiserWid) * 0.5)

                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            Y2 = CenterY + (RiserWid * 0.5)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            X2 = MidX - (ExtW * 0.5)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            Y2 = CenterY - (RiserWid * 0.5)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            X2 = MidX - (ExtW * 0.5) + ((WSL(Y, Rno) - RiserWid) * 0.5)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            Y2 = CenterY - (RiserWid * 0.5) - RiserWall
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            X2 = X1
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                            UseWeirPath.Data = Media.Geometry.Parse(WsPath)
                                                            SchematicDiagram.Children.Add(UseWeirPath)
                                                        End If
                                                    End If

                                                    ' The widened marks are appended to whatever the
                                                    ' wall branch above left in sData, at the left
                                                    ' wall's x positions.
                                                    If WType(Y, Rno) = "Broad Crested" Or WType(Y, Rno) = "Cipoletti" Then
                                                        Dim pLBL As Single = WSEL(1, Rno)
                                                        If pLBL = 0 Then pLBL = CurrentTopOfPond(Rno)

                                                        ' Same widening rule as the weirs in the inner
                                                        ' chamber wall.
                                                        Dim WeirDelta As Single = pLBL - WSEL(Y, Rno)
                                                        If WType(Y, Rno) = "Broad Crested" Then
                                                            WeirDelta *= WSEX(Y, Rno)
                                                        Else
                                                            WeirDelta = WeirDelta * 0.25
                                                        End If

                                                        ' Example: Broad Crested with WSL 3, WSEX 1 and head
                                                        ' 0.5 puts marks at CenterY plus and minus 2.
                                                        Y1 = CenterY + (WSL(Y, Rno) * 0.5) + WeirDelta
                                                        Y2 = CenterY - (WSL(Y, Rno) * 0.5) - WeirDelta
                                                        X1 = MidX - (ExtW * 0.5) - RiserWall
                                                        X2 = MidX - (ExtW * 0.5)
                                                        sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                        X = IdfIndex
                                                        If (Mel(0, X) > WSEL(Y, Rno) And OuterPath = "" And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                                            Dim WsPath As String
                                                            Dim UseWeirPath As New Windows.Shapes.Path()
                                                            UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                                            UseWeirPath.IsHitTestVisible = True
                                                            UseWeirPath.Fill = BrownBrush
                                                            UseWeirPath.Opacity = 0.8
                                                            WeirDelta = Mel(0, X) - WSEL(Y, Rno)
                                                            If WType(Y, Rno) = "Broad Crested" Then
                                                                WeirDelta *= WSEX(Y, Rno)
                                                            Else
                                                                WeirDelta = WeirDelta * 0.25
                                                            End If

                                                            Y1 = CenterY + (WSL(Y, Rno) * 0.5) + WeirDelta
                                                            Y2 = CenterY - (WSL(Y, Rno) * 0.5) - WeirDelta

                                                            WsPath = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                            UseWeirPath.Data = Media.Geometry.Parse(WsPath)
                                                            SchematicDiagram.Children.Add(UseWeirPath)
                                                        End If
                                                    ElseIf WType(Y, Rno) = "Compound" Then
                                                        ' Compound marks use WSEX for the crest width.
                                                        Y1 = CenterY + (WSEX(Y, Rno) * 0.5)
                                                        Y2 = CenterY - (WSEX(Y, Rno) * 0.5)
                                                        X1 = MidX - (ExtW * 0.5) - RiserWall
                                                        X2 = MidX - (ExtW * 0.5)
                                                        sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                        X = IdfIndex
                                                        If (Mel(0, X) > WSEL(Y, Rno) And OuterPath = "" And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                                            ' Above WSELUp the water spans WSL instead of WSEX.
                                                            If Mel(0, X) > WSELUp(Y, Rno) Then
                                                                Y1 = CenterY + (WSL(Y, Rno) * 0.5)
                                                                Y2 = CenterY - (WSL(Y, Rno) * 0.5)
                                                            End If
                                                            Dim WsPath As String
                                                            Dim UseWeirPath As New Windows.Shapes.Path()
                                                            UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                                            UseWeirPath.IsHitTestVisible = True
                                                            UseWeirPath.Fill = BrownBrush
                                                            UseWeirPath.Opacity = 0.8
                                                            WsPath = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                            WsPath += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                            UseWeirPath.Data = Media.Geometry.Parse(WsPath)
                                                            SchematicDiagram.Children.Add(UseWeirPath)
                                                        End If
                                                    End If
                                            End Select

                                            ' KinkWeir draws every mark collected in sData for
                                            ' this weir.
                                            KinkWeir.Data = Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(KinkWeir)
                                        End If
                                    Next

                                Case "Circular"
                                    ' Cleared for this riser, so only this branch's fill decides
                                    ' whether the opening water shows.
                                    StopTime = False
                                    ' An Ellipse is sized by its bounding box and placed by that
                                    ' box's top-left corner.
                                    Dim StructShape As New Windows.Shapes.Ellipse
                                    StructShape.Name = "Riser"
                                    StructShape.Cursor = Cursors.Hand

                                    StructShape.ToolTip = WType(z, Rno) & " Structure"
                                    StructShape.IsHitTestVisible = True
                                    StructShape.StrokeThickness = 2
                                    StructShape.Opacity = 0.8
                                    StructShape.Fill = Brushes.LightGray
                                    StructShape.Stroke = Brushes.DarkGray

                                    ' Outer circle: the inner width plus one wall on each
                                    ' side.
                                    Y1 = YCanvas(CenterY + (RiserWid * 0.5) + RiserWall)
                                    ' Y1 and Y2 are canvas values here; the box runs from Y1 to
                                    ' Y2.
                                    Y2 = YCanvas(CenterY - (RiserWid * 0.5) - RiserWall)
                                    X1 = XCanvas(MidX - (ExtW * 0.5) - RiserWall)
                                    X2 = XCanvas(MidX + (ExtW * 0.5) + RiserWall)

                                    ' Height is Y2 - Y1, which is non-negative only if YCanvas
                                    ' maps larger plan Y to smaller canvas Y. WPF rejects a
                                    ' negative Height.
                                    StructShape.Height = Y2 - Y1
                                    StructShape.Width = X2 - X1
                                    ' The bounding box's left and top place the ellipse on the
                                    ' canvas.
                                    Canvas.SetLeft(StructShape, X1)
                                    Canvas.SetTop(StructShape, Y1)

                                    SchematicDiagram.Children.Add(StructShape)

                                    'INNER ARCS
                                    StructShape = New Windows.Shapes.Ellipse
                                    StructShape.StrokeThickness = 2
                                    StructShape.Opacity = 0.8
                                    StructShape.Fill = Brushes.WhiteSmoke

                                    StructShape.Stroke = Brushes.DarkGray
                                    Y1 = YCanvas(CenterY + (RiserWid * 0.5))
                                    Y2 = YCanvas(CenterY - (RiserWid * 0.5))
                                    X1 = XCanvas(MidX - (ExtW * 0.5))
                                    X2 = XCanvas(MidX + (ExtW * 0.5))

                                    StructShape.Height = Y2 - Y1
                                    StructShape.Width = X2 - X1
                                    Canvas.SetLeft(StructShape, X1)
                                    Canvas.SetTop(StructShape, Y1)

                                    SchematicDiagram.Children.Add(StructShape)

                                    Dim Rbracket As New Windows.Shapes.Path()
                                    Rbracket.Stroke = Brushes.Gray
                                    Rbracket.StrokeThickness = 1
                                    Rbracket.Fill = Brushes.Gray
                                    ' The diameter dimension is drawn at 0.47 of the width,
                                    ' just inside the inner circle, on a fixed slant through
                                    ' the centre.
                                    Dim RadBra As Double = RiserWid * 0.47
                                    Dim AngRadBra As Double = 1.1780972450961724
                                    ' The two ends mirror each other through (MidX, CenterY), so
                                    ' the line passes through the centre and spans 0.94 of the
                                    ' inner width.
                                    X1 = MidX - (RadBra * Math.Cos(AngRadBra))
                                    Y1 = CenterY - (RadBra * Math.Sin(AngRadBra))
                                    X2 = MidX + (RadBra * Math.Cos(AngRadBra))
                                    Y2 = CenterY + (RadBra * Math.Sin(AngRadBra))
                                    ' The 4 px insets apply to canvas y only.
                                    aData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) + 4, CultureInfo.InvariantCulture)
                                    aData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) - 4, CultureInfo.InvariantCulture)
                                    DrawLineArrow(XCanvas(X1), XCanvas(X2), YCanvas(Y1) + 4, YCanvas(Y2) - 4)
                                    DrawLineArrow(XCanvas(X2), XCanvas(X1), YCanvas(Y2) - 4, YCanvas(Y1) + 4)

                                    Rbracket.Data = Media.Geometry.Parse(aData)
                                    SchematicDiagram.Children.Add(Rbracket)

                                    'MSG LBL
                                    Lbl = New Label

                                    Lbl.Content = Format(RiserWid, UnitFormat) & " (" & UnitFeet & ")"
                                    Lbl.Foreground = Brushes.Gray
                                    Lbl.FontFamily = New Media.FontFamily("Arial")

                                    Lbl.FontSize = TextSize
                                    Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    LblSize = Lbl.DesiredSize
                                    ' The label starts 0.1 of its width left of MidX, with its top
                                    ' at CenterY.
                                    Canvas.SetLeft(Lbl, (XCanvas(MidX) - (0.1 * LblSize.Width)))
                                    Canvas.SetTop(Lbl, YCanvas(CenterY))
                                    SchematicDiagram.Children.Add(Lbl)

                                    X = IdfIndex
                                    ' If the level is above WSEL(1), the outer circle is
                                    ' filled and StopTime is set, which suppresses the
                                    ' per-opening water arcs below. Otherwise only the inner
                                    ' circle is filled.
                                    If (MaxRiser(0, X) > 0 And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                        ' The water is an ellipse, sized like the outer or the
                                        ' inner circle.
                                        Dim WsEllipse As New Windows.Shapes.Ellipse
                                        WsEllipse.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                        WsEllipse.IsHitTestVisible = True
                                        WsEllipse.Fill = BrownBrush
                                        BrownBrush.Opacity = 0.45
                                        'arc only
                                        If Mel(0, X) > WSEL(1, Rno) Then
                                            Y1 = YCanvas(CenterY + (RiserWid * 0.5) + RiserWall)
                                            Y2 = YCanvas(CenterY - (RiserWid * 0.5) - RiserWall)
                                            X1 = XCanvas(MidX - (ExtW * 0.5) - RiserWall)
                                            X2 = XCanvas(MidX + (ExtW * 0.5) + RiserWall)
                                            ' StopTime set here hides the per-opening water arcs
                                            ' drawn below.
                                            StopTime = True
                                            'large
                                        Else
                                            Y1 = YCanvas(CenterY + (RiserWid * 0.5))
                                            Y2 = YCanvas(CenterY - (RiserWid * 0.5))
                                            X1 = XCanvas(MidX - (ExtW * 0.5))
                                            X2 = XCanvas(MidX + (ExtW * 0.5))

                                            StopTime = False
                                        End If
                                        WsEllipse.Height = Y2 - Y1
                                        WsEllipse.Width = X2 - X1
                                        Canvas.SetLeft(WsEllipse, X1)
                                        Canvas.SetTop(WsEllipse, Y1)

                                        SchematicDiagram.Children.Add(WsEllipse)
                                    End If

                                    ' Openings in the circular riser are marked radially on the
                                    ' left side of the wall.
                                    For Y = 2 To MaxOutlets
                                        If CulvType(Y, Rno) = "Orifice" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then

                                            Dim KinkOrifice As New Windows.Shapes.Path
                                            Dim coll2 As Object = New DoubleCollection
                                            coll2.Add(2)
                                            coll2.Add(1)
                                            KinkOrifice.StrokeDashArray = coll2
                                            KinkOrifice.StrokeThickness = 2
                                            KinkOrifice.Stroke = Brushes.Gray
                                            ' Outer radius: half the inner width plus the wall.
                                            Dim RForm As Single = (RiserWid * 0.5) + RiserWall
                                            ' The opening's half-height is treated as an arc
                                            ' along the inner wall: angle in radians = half the
                                            ' stack height / inner radius. Example: CSS 12, CSN
                                            ' 1, InchesPerFt 12 and RiserWid 4 give 0.5 / 2 =
                                            ' 0.25 rad.
                                            Dim mDelta As Double = CSS(Y, Rno) * 0.5 / InchesPerFt / (RiserWid * 0.5)
                                            ' Each extra row adds half a row to the angle on each
                                            ' side. Example: CSS 12, CSN 2, InchesPerFt 12 and
                                            ' RiserWid 4 give 0.25 + 0.25 = 0.5 rad.
                                            mDelta += (CSN(Y, Rno) - 1.0F) * CSS(Y, Rno) * 0.5 / InchesPerFt / (RiserWid * 0.5)
                                            ' Marks run radially from the outer wall to the
                                            ' inner wall on the left side, at plus and minus
                                            ' that angle.
                                            X1 = MidX - (RForm * Math.Cos(mDelta))
                                            Y1 = CenterY + (RForm * Math.Sin(mDelta))
                                            ' RForm changes to the inner radius for the inner end
                                            ' of the same mark.
                                            RForm = (RiserWid * 0.5)
                                            X2 = MidX - (RForm * Math.Cos(mDelta))
                                            Y2 = CenterY + (RForm * Math.Sin(mDelta))

                                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                            ' The lower mark uses minus the same angle.
                                            RForm = (RiserWid * 0.5) + RiserWall
                                            Y1 = CenterY - (RForm * Math.Sin(mDelta))
                                            RForm = (RiserWid * 0.5)
                                            Y2 = CenterY - (RForm * Math.Sin(mDelta))
                                            sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                            KinkOrifice.Data = Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(KinkOrifice)
                                        End If
                                        ' A Perf outlet on a circular riser is drawn as an arc
                                        ' along the outer wall.
                                        If CulvType(Y, Rno) = "Perf" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then

                                            Dim PerfRiser As New Windows.Shapes.Path
                                            PerfRiser.Name = "PerfRiser"
                                            PerfRiser.Cursor = Cursors.Hand
                                            PerfRiser.ToolTip = PerfRiser.Name & " as Orifice Plate"

                                            PerfRiser.Stroke = Brushes.SlateGray

                                            PerfRiser.StrokeThickness = 8.0

                                            Dim RForm As Single = (RiserWid * 0.5) + RiserWall
                                            ' Half of outlet 1's CSS in plan units.
                                            Dim mDelta As Single = CSS(1, Rno) * 0.5 / InchesPerFt
                                            ' This angle uses the chord instead: asin(half of
                                            ' CSS(1) / inner radius). If that half size exceeds
                                            ' the inner radius, Asin returns NaN, and so do the
                                            ' coordinates built from it.
                                            Dim GammZ As Double = Math.Asin(mDelta / (RiserWid * 0.5))
                                            ' The upper end lies on the outer wall at plus GammZ.
                                            X1 = MidX - (RForm * Math.Cos(GammZ))
                                            Y1 = CenterY + (RForm * Math.Sin(GammZ))
                                            X2 = X1
                                            Y2 = CenterY - (RForm * Math.Sin(GammZ))

                                            sData = " M " & Convert.ToString(XCanvas(X1) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                            'angle of line
                                            Dim ThickRad As Double = GammZ * 360 / (2 * Math.PI)
                                            ' Arc radii are converted to pixels separately for
                                            ' each axis.
                                            Dim LengthX As Single = RForm * SchematicDiagram.Width / (xMax - xMin)
                                            ' LengthX and LengthY come out equal because the
                                            ' window was matched to the canvas ratio. The arc is
                                            ' therefore circular on screen, and the rotation angle
                                            ' passed with it has no visible effect.
                                            Dim LengthY As Single = RForm * SchematicDiagram.Height / (yMax - yMin)
                                            ' The arc runs along the outer wall from the upper
                                            ' end to the lower end, 4 px to the left.
                                            sData += " A " & Convert.ToString(LengthX, CultureInfo.InvariantCulture) & "," & Convert.ToString(LengthY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ThickRad, CultureInfo.InvariantCulture) & ",0,0," & Convert.ToString(XCanvas(X2) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                            ' The A command's flags 0,0 ask for the small arc,
                                            ' swept counterclockwise.
                                            PerfRiser.Data = Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(PerfRiser)
                                        End If
                                        If WSM(Y, Rno) And WSL(Y, Rno) > 0 And ActiveWeir(Y, Rno) Then
                                            Dim KinkWeir As New Windows.Shapes.Path

                                            KinkWeir.StrokeThickness = 2
                                            KinkWeir.Stroke = Brushes.Gray
                                            Select Case WType(Y, Rno)
                                                Case "V-notch"
                                                    Dim WeirWid As Single
                                                    Dim Angle As Double = (WSL(Y, Rno) * 0.5 * 2 * Math.PI) / 360
                                                    Dim pLBL As Single = WSEL(1, Rno)
                                                    If pLBL = 0 Then pLBL = CurrentTopOfPond(Rno)
                                                    WeirWid = (pLBL - WSEL(Y, Rno)) * Math.Tan(Angle)
                                                    ' Outer radius, for the outer end of each mark.
                                                    Dim RForm As Single = (RiserWid * 0.5) + RiserWall
                                                    ' The notch half-width becomes an arc angle on the
                                                    ' inner radius. Example: a half-width of 1 on
                                                    ' RiserWid 4 gives 0.5 rad.
                                                    Dim ArcAngle As Double = WeirWid / (RiserWid * 0.5)
                                                    ' The centre mark reuses the box positions MidX -
                                                    ' ExtW/2 - RiserWall to MidX - ExtW/2. With ExtW
                                                    ' equal to RiserWid, this crosses the leftmost point
                                                    ' of the circular wall.
                                                    X1 = MidX - (ExtW * 0.5) - RiserWall
                                                    X2 = MidX - (ExtW * 0.5)
                                                    Y1 = CenterY
                                                    sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    ' The upper mark at plus ArcAngle, from the outer
                                                    ' radius to the inner radius.
                                                    X1 = MidX - (RForm * Math.Cos(ArcAngle))
                                                    Y1 = CenterY + (RForm * Math.Sin(ArcAngle))
                                                    RForm = (RiserWid * 0.5)
                                                    X2 = MidX - (RForm * Math.Cos(ArcAngle))
                                                    Y2 = CenterY + (RForm * Math.Sin(ArcAngle))

                                                    sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                    RForm = (RiserWid * 0.5) + RiserWall
                                                    Y1 = CenterY - (RForm * Math.Sin(ArcAngle))
                                                    RForm = (RiserWid * 0.5)
                                                    Y2 = CenterY - (RForm * Math.Sin(ArcAngle))

                                                    sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                    ' KinkWeir is added inside the V-notch case; Case
                                                    ' Else adds its own after its sub-branches.
                                                    KinkWeir.Data = Media.Geometry.Parse(sData)
                                                    SchematicDiagram.Children.Add(KinkWeir)

                                                    X = IdfIndex
                                                    ' Not StopTime: when water already fills the whole
                                                    ' riser, openings get no separate water arc.
                                                    If (Mel(0, X) > WSEL(Y, Rno) And Not StopTime And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                                        Dim ArcPath As String = ""
                                                        Dim UseWeirPath As New Windows.Shapes.Path()
                                                        UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                                        UseWeirPath.IsHitTestVisible = True
                                                        UseWeirPath.Stroke = BrownBrush
                                                        ' Water is drawn as a stroke along the middle of the
                                                        ' wall, as thick as the wall in pixels.
                                                        UseWeirPath.StrokeThickness = RiserWall * SchematicDiagram.Width / (xMax - xMin)
                                                        UseWeirPath.Opacity = 0.8
                                                        Angle = (WSL(Y, Rno) * 0.5 * 2 * Math.PI) / 360
                                                        ' The half-width at the level Mel(0, X) replaces the
                                                        ' one at the reference level.
                                                        WeirWid = (Mel(0, X) - WSEL(Y, Rno)) * Math.Tan(Angle)
                                                        ' Radius of the middle of the wall.
                                                        RForm = (RiserWid * 0.5) + (RiserWall * 0.5)
                                                        ArcAngle = WeirWid / (RiserWid * 0.5)
                                                        X1 = MidX - (RForm * Math.Cos(ArcAngle))
                                                        Y1 = CenterY + (RForm * Math.Sin(ArcAngle))
                                                        ' X2 equals X1 because the ends mirror across
                                                        ' CenterY.
                                                        X2 = X1
                                                        Y2 = CenterY - (RForm * Math.Sin(ArcAngle))

                                                        ' ArcPath runs from the upper end round the left
                                                        ' side to the lower end.
                                                        ArcPath = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        Dim ThickRad As Double = ArcAngle * 360 / (2 * Math.PI)
                                                        Dim LengthX As Single = RForm * SchematicDiagram.Width / (xMax - xMin)
                                                        Dim LengthY As Single = RForm * SchematicDiagram.Height / (yMax - yMin)
                                                        ArcPath += " A " & Convert.ToString(LengthX, CultureInfo.InvariantCulture) & "," & Convert.ToString(LengthY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ThickRad, CultureInfo.InvariantCulture) & ",0,0," & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                        UseWeirPath.Data = Media.Geometry.Parse(ArcPath)
                                                        SchematicDiagram.Children.Add(UseWeirPath)
                                                    End If
                                                Case Else
                                                    ' HeadDelta is the half-width of the water arc. It
                                                    ' starts at WSL/2, grows by the head at Mel for
                                                    ' Broad Crested and Cipoletti, and is replaced for
                                                    ' Compound.
                                                    Dim HeadDelta As Single = WSL(Y, Rno) * 0.5
                                                    Dim RForm As Single = (RiserWid * 0.5) + RiserWall
                                                    ' Example: WSL 2 on RiserWid 4 gives 1 / 2 = 0.5
                                                    ' rad.
                                                    Dim ArcAngle As Double = WSL(Y, Rno) * 0.5 / (RiserWid * 0.5)
                                                    X1 = MidX - (RForm * Math.Cos(ArcAngle))
                                                    Y1 = CenterY + (RForm * Math.Sin(ArcAngle))
                                                    RForm = (RiserWid * 0.5)
                                                    X2 = MidX - (RForm * Math.Cos(ArcAngle))
                                                    Y2 = CenterY + (RForm * Math.Sin(ArcAngle))

                                                    sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                    RForm = (RiserWid * 0.5) + RiserWall
                                                    Y1 = CenterY - (RForm * Math.Sin(ArcAngle))
                                                    RForm = (RiserWid * 0.5)
                                                    Y2 = CenterY - (RForm * Math.Sin(ArcAngle))

                                                    sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                    ' Broad Crested and Cipoletti add widened marks and
                                                    ' grow HeadDelta.
                                                    If WType(Y, Rno) = "Broad Crested" Or WType(Y, Rno) = "Cipoletti" Then
                                                        'how set at crit depth if velocity is picked
                                                        Dim pLBL As Single = WSEL(1, Rno)
                                                        If pLBL = 0 Then pLBL = CurrentTopOfPond(Rno)

                                                        Dim WeirDelta As Single = 0
                                                        WeirDelta = pLBL - WSEL(Y, Rno)
                                                        If WType(Y, Rno) = "Broad Crested" Then
                                                            WeirDelta *= WSEX(Y, Rno)
                                                        Else
                                                            WeirDelta = WeirDelta * 0.25
                                                        End If

                                                        RForm = (RiserWid * 0.5) + RiserWall
                                                        ' The widened edges sit at (widening + WSL/2) /
                                                        ' inner radius.
                                                        ArcAngle = (WeirDelta + (WSL(Y, Rno) * 0.5)) / (RiserWid * 0.5)
                                                        X1 = MidX - (RForm * Math.Cos(ArcAngle))
                                                        Y1 = CenterY + (RForm * Math.Sin(ArcAngle))
                                                        RForm = (RiserWid * 0.5)
                                                        X2 = MidX - (RForm * Math.Cos(ArcAngle))
                                                        Y2 = CenterY + (RForm * Math.Sin(ArcAngle))

                                                        sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        RForm = (RiserWid * 0.5) + RiserWall
                                                        Y1 = CenterY - (RForm * Math.Sin(ArcAngle))
                                                        RForm = (RiserWid * 0.5)
                                                        Y2 = CenterY - (RForm * Math.Sin(ArcAngle))

                                                        sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                        ' X still holds IdfIndex here, so this is the
                                                        ' widening at level Mel(0, X).
                                                        WeirDelta = Mel(0, X) - WSEL(Y, Rno)
                                                        If WType(Y, Rno) = "Broad Crested" Then
                                                            WeirDelta *= WSEX(Y, Rno)
                                                        Else
                                                            WeirDelta = WeirDelta * 0.25
                                                        End If
                                                        ' Example: a Cipoletti with WSL 2 and the level 2
                                                        ' above its crest gives 1 + 0.5 = 1.5.
                                                        HeadDelta += WeirDelta
                                                    ElseIf WType(Y, Rno) = "Compound" Then
                                                        RForm = (RiserWid * 0.5) + RiserWall
                                                        ' Compound marks sit at the WSEX/2 angle.
                                                        ArcAngle = WSEX(Y, Rno) * 0.5 / (RiserWid * 0.5)
                                                        X1 = MidX - (RForm * Math.Cos(ArcAngle))
                                                        Y1 = CenterY + (RForm * Math.Sin(ArcAngle))
                                                        RForm = (RiserWid * 0.5)
                                                        X2 = MidX - (RForm * Math.Cos(ArcAngle))
                                                        Y2 = CenterY + (RForm * Math.Sin(ArcAngle))

                                                        sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                                        RForm = (RiserWid * 0.5) + RiserWall
                                                        Y1 = CenterY - (RForm * Math.Sin(ArcAngle))
                                                        RForm = (RiserWid * 0.5)
                                                        Y2 = CenterY - (RForm * Math.Sin(ArcAngle))

                                                        sData += " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                        ' Compound arc: none up to WSEL, WSEX/2 between WSEL
                                                        ' and WSELUp, and WSL/2 above WSELUp.
                                                        HeadDelta = 0
                                                        If Mel(0, X) > WSELUp(Y, Rno) Then
                                                            'only lower riser w/ tw
                                                            HeadDelta = (WSL(Y, Rno) * 0.5)
                                                        ElseIf Mel(0, X) > WSEL(Y, Rno) Then
                                                            HeadDelta = (WSEX(Y, Rno) * 0.5)
                                                        End If
                                                    End If
                                                    ' Added after both sub-branches have appended their
                                                    ' marks.
                                                    KinkWeir.Data = Media.Geometry.Parse(sData)
                                                    SchematicDiagram.Children.Add(KinkWeir)

                                                    X = IdfIndex
                                                    ' The same Not StopTime rule as the V-notch applies.
                                                    If (Mel(0, X) > WSEL(Y, Rno) And Not StopTime And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                                        Dim ArcPath As String = ""
                                                        Dim UseWeirPath As New Windows.Shapes.Path()
                                                        UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                                        UseWeirPath.IsHitTestVisible = True
                                                        UseWeirPath.Stroke = BrownBrush
                                                        ' The wall thickness converted to pixels.
                                                        UseWeirPath.StrokeThickness = RiserWall * SchematicDiagram.Width / (xMax - xMin)
                                                        UseWeirPath.Opacity = 0.8

                                                        RForm = (RiserWid * 0.5) + (RiserWall * 0.5)
                                                        ' Example: HeadDelta 1.5 on RiserWid 4 gives 0.75
                                                        ' rad.
                                                        ArcAngle = HeadDelta / (RiserWid * 0.5)
                                                        X1 = MidX - (RForm * Math.Cos(ArcAngle))
                                                        Y1 = CenterY + (RForm * Math.Sin(ArcAngle))
                                                        X2 = X1
                                                        Y2 = CenterY - (RForm * Math.Sin(ArcAngle))

                                                        ArcPath = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                                        Dim ThickRad As Double = ArcAngle * 360 / (2 * Math.PI)
                                                        Dim LengthX As Single = RForm * SchematicDiagram.Width / (xMax - xMin)
                                                        Dim LengthY As Single = RForm * SchematicDiagram.Height / (yMax - yMin)
                                                        ArcPath += " A " & Convert.ToString(LengthX, CultureInfo.InvariantCulture) & "," & Convert.ToString(LengthY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ThickRad, CultureInfo.InvariantCulture) & ",0,0," & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)

                                                        UseWeirPath.Data = Media.Geometry.Parse(ArcPath)
                                                        SchematicDiagram.Children.Add(UseWeirPath)
                                                    End If
                                            End Select
                                        End If
                                    Next

                                Case "Sloped"

                                    ' The sloped riser is a thick outline around the inner box; no
                                    ' separate wall box is added.
                                    Dim StructShape As New Windows.Shapes.Path
                                    StructShape.Name = "Riser"
                                    StructShape.Cursor = Cursors.Hand

                                    StructShape.ToolTip = WType(z, Rno) & " Structure"
                                    ' The outline is not hit-testable while Resize is set.
                                    If Resize = True Then StructShape.IsHitTestVisible = False Else StructShape.IsHitTestVisible = True

                                    ' The 12 px stroke itself shows the wall.
                                    StructShape.StrokeThickness = 12
                                    StructShape.Opacity = 0.9
                                    StructShape.Fill = Brushes.WhiteSmoke
                                    StructShape.Stroke = Brushes.DarkGray
                                    ' Y and X span the inner size only; unlike the Box, no
                                    ' RiserWall is added.
                                    Y1 = CenterY + (RiserWid * 0.5)
                                    Y2 = CenterY - (RiserWid * 0.5)
                                    X1 = MidX - (ExtW * 0.5)
                                    X2 = MidX + (ExtW * 0.5)
                                    ' 12 px outline with its top and bottom edges offset 6 px
                                    ' in y. The last segment ends 6 px past the start point,
                                    ' half the stroke, so the unclosed corner is covered.
                                    sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) - 6, CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) - 6, CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 6, CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 6, CultureInfo.InvariantCulture)
                                    sData += " L " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) - 12, CultureInfo.InvariantCulture)

                                    StructShape.Data = Media.Geometry.Parse(sData)
                                    SchematicDiagram.Children.Add(StructShape)

                                    X = IdfIndex
                                    ' Same water test as the other shapes.
                                    If (MaxRiser(0, X) > 0 And HGLOn And StructHGCheck.IsChecked) And ActiveP(X) Then
                                        Dim UseWeirPath As New Windows.Shapes.Path()
                                        UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                        UseWeirPath.IsHitTestVisible = True
                                        UseWeirPath.Fill = BrownBrush
                                        BrownBrush.Opacity = 0.45

                                        ' Water is inset 6 px at left and right to sit inside
                                        ' the thick outline.
                                        sData = " M " & Convert.ToString(XCanvas(X1) + 6, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) - 0, CultureInfo.InvariantCulture)
                                        sData += " L " & Convert.ToString(XCanvas(X2) - 6, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) - 0, CultureInfo.InvariantCulture)
                                        sData += " L " & Convert.ToString(XCanvas(X2) - 6, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 0, CultureInfo.InvariantCulture)
                                        sData += " L " & Convert.ToString(XCanvas(X1) + 6, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 0, CultureInfo.InvariantCulture)
                                        sData += " L " & Convert.ToString(XCanvas(X1) + 6, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) - 0, CultureInfo.InvariantCulture)

                                        UseWeirPath.Data = Media.Geometry.Parse(sData)

                                        SchematicDiagram.Children.Add(UseWeirPath)
                                    End If
                                    ' Openings are drawn on the left face.
                                    For Y = 2 To MaxOutlets
                                        If CulvType(Y, Rno) = "Orifice" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then
                                            Dim KinkOrifice As New Windows.Shapes.Path
                                            ' 12 px matches the outline's stroke, so the gap
                                            ' covers the wall.
                                            KinkOrifice.StrokeThickness = 12
                                            ' The orifice shows as a 12 px WhiteSmoke gap
                                            ' painted over the left side of the outline.
                                            KinkOrifice.Stroke = Brushes.WhiteSmoke

                                            ' The gap height is this outlet's CSS alone, with no
                                            ' row multiplier.
                                            Y1 = CenterY + (CSS(Y, Rno) / InchesPerFt * 0.5)
                                            X1 = MidX - (ExtW * 0.5)
                                            Y2 = CenterY - (CSS(Y, Rno) / InchesPerFt * 0.5)
                                            X2 = X1
                                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                            KinkOrifice.Data = Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(KinkOrifice)
                                        End If
                                        ' The Perf plate sits on the left face.
                                        If CulvType(Y, Rno) = "Perf" And CSM(Y, Rno) And CSR(Y, Rno) > 0 And ActiveCulv(Y, Rno) Then

                                            Dim PerfRiser As New Windows.Shapes.Path
                                            PerfRiser.Name = "PerfRiser"
                                            PerfRiser.Cursor = Cursors.Hand
                                            PerfRiser.ToolTip = PerfRiser.Name & " as Orifice Plate"
                                            sData = ""
                                            PerfRiser.Fill = Brushes.SlateGray
                                            PerfRiser.Stroke = Brushes.SlateGray

                                            PerfRiser.StrokeThickness = 8.0
                                            X1 = MidX - (ExtW * 0.5)

                                            Y1 = CenterY + (CSS(1, Rno) * 0.5 / InchesPerFt)
                                            Y2 = CenterY - (CSS(1, Rno) * 0.5 / InchesPerFt)
                                            X2 = X1
                                            ' Shifted 4 px left, as on the Box riser.
                                            sData = " M " & Convert.ToString(XCanvas(X1) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                            sData += " L " & Convert.ToString(XCanvas(X2) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                            PerfRiser.Data = Media.Geometry.Parse(sData)
                                            SchematicDiagram.Children.Add(PerfRiser)
                                        End If
                                    Next

                                    ' Reassigned for each bar inside the loop.
                                    Dim KinkRep As New Windows.Shapes.Path
                                    ' One bar per 6 inches of width, plus 2. Example: ExtW 4
                                    ' and InchesPerFt 12 give 4 / 0.5 + 2 = 10.
                                    Dim TotalReps As Integer = CInt(ExtW / (6.0F / InchesPerFt) + 2)
                                    ' With ExtW 0 the count is still 2, so the guard passes.
                                    If TotalReps > 0 Then
                                        ' Sized for 3 slots per rep plus two spare, which covers
                                        ' index X + 1 at the last X the loop reaches.
                                        Dim KinkArrayY(TotalReps * 3 + 1) As Single
                                        Dim KinkArrayX(TotalReps * 3 + 1) As Single
                                        ' Every third array slot is used; X and X + 1 hold the
                                        ' two ends of a bar. The loop draws TotalReps - 1 bars
                                        ' spaced ExtW / (TotalReps - 1), from the left face to
                                        ' one space short of the right face. Example: 10 reps
                                        ' give 9 bars about 0.44 apart. X is the shared field,
                                        ' so it is reloaded with IdfIndex after the loop.
                                        For X = 0 To (TotalReps * 3) - (3 * 2) Step 3
                                            KinkRep = New Windows.Shapes.Path
                                            ' Each bar spans the full inner height.
                                            KinkArrayY(X) = CenterY - (RiserWid * 0.5)

                                            KinkArrayY(X + 1) = CenterY + (RiserWid * 0.5)

                                            KinkArrayX(X) = MidX - (ExtW * 0.5) + (ExtW / ((TotalReps * 3) - 3) * X)
                                            KinkArrayX(X + 1) = KinkArrayX(X)
                                            ' Bars use BarBrushV.
                                            KinkRep.Stroke = BarBrushV
                                            ' Bar stroke equals 2 inches at plot scale.
                                            KinkRep.StrokeThickness = 2.0F / InchesPerFt * SchematicDiagram.Width / (xMax - xMin)
                                            ' Bars are shifted 11 px to the right on the canvas.
                                            sData = " M " & Convert.ToString(XCanvas(KinkArrayX(X)) + 6 + 5, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(KinkArrayY(X)), CultureInfo.InvariantCulture)

                                            ' The second end has the same x, so each bar is
                                            ' vertical.
                                            sData += " L " & Convert.ToString(XCanvas(KinkArrayX(X + 1)) + 6 + 5, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(KinkArrayY(X + 1)), CultureInfo.InvariantCulture)
                                            KinkRep.Data = Media.Geometry.Parse(sData)

                                            SchematicDiagram.Children.Add(KinkRep)
                                        Next

                                    End If
                                    X = IdfIndex
                                    ' This fill tests the level against the crest WSEL(1), not
                                    ' MaxRiser. It is added after the bars, so it paints over
                                    ' them.
                                    If HGLOn And StructHGCheck.IsChecked And Mel(0, X) > WSEL(1, Rno) And ActiveP(X) Then
                                        Dim UseWeirPath As New Windows.Shapes.Path()
                                        UseWeirPath.ToolTip = GetReturnPeriod(X) & "-yr ws"
                                        UseWeirPath.IsHitTestVisible = True
                                        UseWeirPath.Fill = BrownBrush
                                        BrownBrush.Opacity = 0.45
                                        Y1 = CenterY + (RiserWid * 0.5)
                                        Y2 = CenterY - (RiserWid * 0.5)
                                        X1 = MidX - (ExtW * 0.5)
                                        ' Water covers a share of ExtW in proportion to where
                                        ' Mel(0, X) sits between WSEL(1) and WSELUp(1).
                                        ' Example: 100, 102 and a level of 101 with ExtW 4
                                        ' give 2.
                                        Dim RangeX As Single = WSELUp(1, Rno) - WSEL(1, Rno)
                                        Dim Higher As Single
                                        Dim moreX As Single = 0
                                        ' A positive range is needed for the division.
                                        If RangeX > 0 Then
                                            Higher = (Mel(0, X) - WSEL(1, Rno)) * ExtW / RangeX

                                            ' Once the water reaches full width, or when the
                                            ' range is not positive, the box extends 6 px
                                            ' further to cover the right side of the outline.
                                            If Higher > ExtW Then
                                                moreX = 6.0F
                                                Higher = ExtW
                                            End If

                                        Else
                                            ' A zero or negative range fills the full width at
                                            ' once.
                                            Higher = ExtW
                                            moreX = 6.0F

                                        End If
                                        ' X2 is the right edge of the water in plan units.
                                        X2 = X1 + Higher

                                        ' The water box reaches 12 px past the top and bottom
                                        ' edges and 6 px past the left, covering the thick
                                        ' outline.
                                        sData = " M " & Convert.ToString(XCanvas(X1) - 6, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) - 12, CultureInfo.InvariantCulture)
                                        ' moreX extends the box only once the water has reached
                                        ' full width.
                                        sData += " L " & Convert.ToString(XCanvas(X2) + moreX, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) - 12, CultureInfo.InvariantCulture)
                                        sData += " L " & Convert.ToString(XCanvas(X2) + moreX, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 12, CultureInfo.InvariantCulture)
                                        sData += " L " & Convert.ToString(XCanvas(X1) - 6, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2) + 12, CultureInfo.InvariantCulture)
                                        sData += " L " & Convert.ToString(XCanvas(X1) - 6, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1) - 12, CultureInfo.InvariantCulture)

                                        UseWeirPath.Data = Media.Geometry.Parse(sData)
                                        SchematicDiagram.Children.Add(UseWeirPath)

                                    End If
                            End Select
                        End If

                        ' A plate is drawn only when CSRPType(1) is set and CSRP(1) lies
                        ' strictly between CSI(1) and CSI(1) plus CSR(1) converted from
                        ' inches. This runs inside the Culvert case, so it needs a Culvert
                        ' outlet.
                        If CSRPType(1, Rno) > 0 And CSRP(1, Rno) > CSI(1, Rno) And CSRP(1, Rno) < CSI(1, Rno) + CSR(1, Rno) / InchesPerFt Then
                            ' sData starts fresh for the plate.
                            sData = ""
                            Dim restOrifice As New Windows.Shapes.Path
                            ' Fixed at 8 px.
                            restOrifice.StrokeThickness = 8
                            restOrifice.Stroke = Brushes.SlateGray
                            restOrifice.ToolTip = "Restrictor Plate"
                            restOrifice.Name = "Restrictor"
                            ' For a riser, the plate goes on the inner right face.
                            If RiserOnly Then
                                If RiserShape(Rno) = "Circular" Then

                                    ' RadOrif is the inner radius.
                                    Dim RadOrif As Single = RiserWid * 0.5
                                    ' Half chord of the plate: CSN(1)/2 rows plus 0.2 of a
                                    ' row, times CSS(1), converted. Example: CSN 1, CSS 12 and
                                    ' InchesPerFt 12 give 0.7.
                                    Dim chord As Single = ((CSN(1, Rno) * 0.5) + 0.2) * CSS(1, Rno) / InchesPerFt
                                    ' Example: 0.7 on RiserWid 4 gives asin(0.35), about 0.357
                                    ' rad. Past the inner radius, Asin returns NaN.
                                    Dim AngRadian As Double = Math.Asin(chord / (RiserWid * 0.5))
                                    ' Cos is added, so the plate lies on the right side.
                                    X1 = MidX + (RadOrif * Math.Cos(AngRadian))
                                    Y1 = CenterY + (RadOrif * Math.Sin(AngRadian))
                                    X2 = X1
                                    Y2 = CenterY - (RadOrif * Math.Sin(AngRadian))

                                    sData = " M " & Convert.ToString(XCanvas(X1) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                    ' Converted to degrees as the arc rotation, as before.
                                    Dim ThickRad As Double = AngRadian * 360 / (2 * Math.PI)
                                    Dim LengthX As Single = RadOrif * SchematicDiagram.Width / (xMax - xMin)
                                    Dim LengthY As Single = RadOrif * SchematicDiagram.Height / (yMax - yMin)
                                    ' Arc on the right side of the inner wall, sweep flag 1, 4
                                    ' px to the left.
                                    sData += " A " & Convert.ToString(LengthX, CultureInfo.InvariantCulture) & "," & Convert.ToString(LengthY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ThickRad, CultureInfo.InvariantCulture) & ",0,1," & Convert.ToString(XCanvas(X2) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                    'lowerarc
                                    restOrifice.Data = Media.Geometry.Parse(sData)
                                    SchematicDiagram.Children.Add(restOrifice)
                                    ' CSRPType 2 adds an orifice gap in the plate.
                                    If CSRPType(1, Rno) = 2 Then 'orifice
                                        sData = ""
                                        Dim restOrificeM As New Windows.Shapes.Path
                                        ' The orifice gap is painted WhiteSmoke over the
                                        ' plate, 9 px wide to cover the 8 px plate.
                                        restOrificeM.StrokeThickness = 9
                                        restOrificeM.Stroke = Brushes.WhiteSmoke
                                        restOrificeM.ToolTip = "Restrictor Orifice"

                                        RadOrif = RiserWid * 0.5
                                        ' Example: CSRPDia 6 with InchesPerFt 12 gives 0.25.
                                        chord = CSRPDia(1, Rno) * 0.5 / InchesPerFt
                                        AngRadian = Math.Asin(chord / (RiserWid * 0.5))
                                        X1 = MidX + (RadOrif * Math.Cos(AngRadian))
                                        Y1 = CenterY + (RadOrif * Math.Sin(AngRadian))
                                        X2 = X1
                                        Y2 = CenterY - (RadOrif * Math.Sin(AngRadian))
                                        sData = " M " & Convert.ToString(XCanvas(X1) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                        ThickRad = AngRadian * 360 / (2 * Math.PI)
                                        LengthX = RadOrif * SchematicDiagram.Width / (xMax - xMin)
                                        LengthY = RadOrif * SchematicDiagram.Height / (yMax - yMin)
                                        sData += " A " & Convert.ToString(LengthX, CultureInfo.InvariantCulture) & "," & Convert.ToString(LengthY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ThickRad, CultureInfo.InvariantCulture) & ",0,1," & Convert.ToString(XCanvas(X2) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                        'lowerarc
                                        restOrificeM.Data = Media.Geometry.Parse(sData)
                                        SchematicDiagram.Children.Add(restOrificeM)

                                    End If
                                    ' The circular plate is complete. Continue For ends this
                                    ' outlet's pass and skips the straight plate below.
                                    Continue For
                                End If
                                ' The straight plate goes on the right inner face of the riser
                                ' or chamber. For a headwall it goes half of RiserWall inside
                                ' MidX + ExtW/2.
                                X1 = MidX + (ExtW * 0.5)
                            Else
                                ' In a chamber, the plate goes on the inner right face.
                                If StorageType(2, Rno) = True Then
                                    X1 = MidX + (ExtW * 0.5)
                                Else
                                    ' For a headwall, the plate is moved half a wall inward.
                                    X1 = MidX + (ExtW * 0.5) - (RiserWall * 0.5)
                                End If
                            End If
                            ' Same half-height rule as the circular plate: CSN(1)/2 + 0.2 rows
                            ' of CSS(1).
                            Y1 = CenterY + ((CSN(1, Rno) * 0.5) + 0.2) * CSS(1, Rno) / InchesPerFt
                            Y2 = CenterY - ((CSN(1, Rno) * 0.5) + 0.2) * CSS(1, Rno) / InchesPerFt
                            ' The plate is vertical.
                            X2 = X1

                            ' Shifted 4 px left.
                            sData = " M " & Convert.ToString(XCanvas(X1) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvas(X2) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                            restOrifice.Data = Media.Geometry.Parse(sData)
                            SchematicDiagram.Children.Add(restOrifice)
                            If CSRPType(1, Rno) = 2 Then 'orifice
                                sData = ""
                                Dim restOrificeM As New Windows.Shapes.Path
                                ' 8 px, matching the plate's width.
                                restOrificeM.StrokeThickness = 8
                                restOrificeM.Stroke = Brushes.WhiteSmoke
                                restOrificeM.ToolTip = "Restrictor Orifice"
                                ' The gap is CSRPDia(1) tall, converted from inches.
                                Y1 = CenterY + (0.5 * CSRPDia(1, Rno) / InchesPerFt)
                                Y2 = CenterY - (0.5 * CSRPDia(1, Rno) / InchesPerFt)
                                sData = " M " & Convert.ToString(XCanvas(X1) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture)
                                sData += " L " & Convert.ToString(XCanvas(X2) - 4, CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                                restOrificeM.Data = Media.Geometry.Parse(sData)
                                SchematicDiagram.Children.Add(restOrificeM)

                            End If
                        End If

                    ' Orifice rows are drawn as short segments at the wall.
                    Case "Orifice"
                        ' Orifices with CSM set are drawn as wall openings in the loops above
                        ' instead.
                        If Not CSM(z, Rno) Then
                            ' Set once here and rebuilt for each row below.
                            Dim ciBarrelLbl As String = ""
                            If CulvShape(z, Rno) = 0 Then
                                ciBarrelLbl = Format(CSR(z, Rno), "0.##") & "-" & UnitIn
                            Else
                                ciBarrelLbl = Format(CSR(z, Rno), "0") & " x " & Format(CSS(z, Rno), "0") & "-" & UnitIn
                            End If

                            ' Rows run from the top down, continuing the RowOffset values.
                            For r = CSN(z, Rno) To 1 Step -1
                                ' Continues the row offsets set when this outlet entered the
                                ' loop.
                                RowOffset += 1
                                Dim l3 As New Windows.Shapes.Line
                                ' The Name includes z, so rows of different orifices have
                                ' different names.
                                l3.Name = "Orifice" & Format(z, "0")
                                l3.Cursor = Cursors.Hand
                                If CulvShape(z, Rno) = 0 Then
                                    ciBarrelLbl = Format(CSR(z, Rno), "0.##") & "-" & UnitIn
                                Else
                                    ciBarrelLbl = Format(CSR(z, Rno), "0") & " x " & Format(CSS(z, Rno), "0") & "-" & UnitIn
                                End If

                                l3.ToolTip = ciBarrelLbl & " Orifice"

                                ' Same scale rule as the culverts.
                                l3.StrokeThickness = (CSS(z, Rno) / InchesPerFt) * SchematicDiagram.Width / (xMax - xMin)
                                If CulvShape(z, Rno) = 0 Or CulvShape(z, Rno) = 2 Then
                                    l3.Stroke = PipeBrush
                                Else
                                    l3.Stroke = Brushes.LightGray
                                End If
                                ' Partly transparent.
                                l3.Opacity = 0.8
                                TickHeight = l3.StrokeThickness * RowOffset

                                ' Orifice rows are short segments, RiserWall long and centred
                                ' on MidX.
                                l3.X1 = XCanvas(MidX - (RiserWall * 0.5))
                                l3.Y1 = YCanvas(CenterY) + TickHeight
                                l3.X2 = XCanvas(MidX + (RiserWall * 0.5))
                                l3.Y2 = l3.Y1
                                SchematicDiagram.Children.Add(l3)
                            Next
                        End If
                    ' Perf outlets draw a ring.
                    Case "Perf"
                        If Not CSM(z, Rno) Then
                            ' RiserWid is the shared field, so resetting it here also sizes
                            ' the later flow arrows.
                            RiserWid = 2.0F * SIFeetFactor
                            ' Example: CSS 12, CSN 2 and InchesPerFt 12 give 3.
                            Dim RingW As Single = (CSS(1, Rno) * CSN(1, Rno) + CSS(1, Rno)) / InchesPerFt

                            If CSM(z, Rno) And RiserWid < RingW Then
                                RiserWid = RingW
                            End If
                            ' The ring is drawn with a 12 px stroke.
                            Dim rhOrifice As New Windows.Shapes.Ellipse
                            rhOrifice.Name = "PerfRiser"
                            rhOrifice.Cursor = Cursors.Hand
                            rhOrifice.ToolTip = rhOrifice.Name
                            rhOrifice.StrokeThickness = 12
                            rhOrifice.Opacity = 1
                            rhOrifice.Fill = Brushes.LightGray
                            rhOrifice.Stroke = Brushes.DarkGray
                            ' Plan extents of the ring.
                            Y1 = YCanvas(CenterY + (RiserWid * 0.5))
                            Y2 = YCanvas(CenterY - (RiserWid * 0.5))
                            X1 = XCanvas(MidX - (RiserWid * 0.5))
                            X2 = XCanvas(MidX + (RiserWid * 0.5))
                            ' Size taken from the canvas bounding box.
                            rhOrifice.Height = Y2 - Y1
                            rhOrifice.Width = X2 - X1
                            Canvas.SetLeft(rhOrifice, X1)
                            Canvas.SetTop(rhOrifice, Y1)
                            SchematicDiagram.Children.Add(rhOrifice)
                        Else
                            ' A perforated riser with CSM set needs outlet 1 to be active. The
                            ' ring grows to hold outlet 1's rows plus one. Example: CSS 12,
                            ' CSN 3 and InchesPerFt 12 give 4.
                            If ActiveCulv(1, Rno) Then
                                RiserWid = 2.0F * SIFeetFactor
                                Dim RingW As Single = (CSS(1, Rno) * CSN(1, Rno) + CSS(1, Rno)) / InchesPerFt
                                If RiserWid < RingW Then RiserWid = RingW

                                Dim riOrifice As New Windows.Shapes.Ellipse
                                riOrifice.Name = "PerfRiser"
                                riOrifice.Cursor = Cursors.Hand
                                riOrifice.ToolTip = riOrifice.Name
                                riOrifice.StrokeThickness = 12
                                riOrifice.Opacity = 0.8
                                riOrifice.Fill = Brushes.LightGray
                                riOrifice.Stroke = Brushes.DarkGray
                                Y1 = YCanvas(CenterY + (RiserWid * 0.5))
                                Y2 = YCanvas(CenterY - (RiserWid * 0.5))
                                X1 = XCanvas(MidX - (RiserWid * 0.5))
                                X2 = XCanvas(MidX + (RiserWid * 0.5))
                                riOrifice.Height = Y2 - Y1
                                riOrifice.Width = X2 - X1
                                Canvas.SetLeft(riOrifice, X1)
                                Canvas.SetTop(riOrifice, Y1)
                                SchematicDiagram.Children.Add(riOrifice)
                                ' IdfIndex is read directly here, not through X.
                                If (MaxRiser(0, IdfIndex) > 0 And HGLOn And StructHGCheck.IsChecked) And ActiveP(IdfIndex) Then
                                    riOrifice = New Windows.Shapes.Ellipse
                                    riOrifice.Name = "PerfRiser"
                                    riOrifice.Cursor = Cursors.Hand
                                    riOrifice.ToolTip = riOrifice.Name
                                    riOrifice.StrokeThickness = 0
                                    ' Element opacity multiplies with BrownBrush's own opacity.
                                    riOrifice.Opacity = 0.45
                                    riOrifice.Fill = BrownBrush
                                    ' The water ellipse is inset 12 px, the ring's stroke
                                    ' width, so it sits inside the ring.
                                    Y1 = YCanvas(CenterY + (RiserWid * 0.5)) + 12
                                    Y2 = YCanvas(CenterY - (RiserWid * 0.5)) - 12
                                    X1 = XCanvas(MidX - (RiserWid * 0.5)) + 12
                                    X2 = XCanvas(MidX + (RiserWid * 0.5)) - 12
                                    riOrifice.Height = Y2 - Y1
                                    riOrifice.Width = X2 - X1
                                    Canvas.SetLeft(riOrifice, X1)
                                    Canvas.SetTop(riOrifice, Y1)
                                    SchematicDiagram.Children.Add(riOrifice)
                                End If
                            End If
                        End If
                End Select
            End If
        Next

        'print path
        X = IdfIndex
        ' The legend needs only ActiveP and HGLOn, not StructHGCheck.
        If ActiveP(X) And HGLOn Then
            ' Same colour as the water fills, so the legend mark matches them.
            Dim row4 As New SolidColorBrush(Color.FromRgb(37, 141, 218))
            Lbl = New Label
            Lbl.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"
            ' Two repeated characters in the water colour form the legend mark.
            Lbl.Content = Chr(151) & Chr(151)
            Lbl.Foreground = row4
            ' "Arial Bold" is passed as the font family name.
            Lbl.FontFamily = New Media.FontFamily("Arial Bold")
            Lbl.FontSize = 18
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LblSize = Lbl.DesiredSize
            ' The legend sits 5 percent from the left and 95 percent down; the text follows
            ' the mark by the mark's measured width.
            Dim row3 As Double = 0.05 * SchematicDiagram.Width
            Dim row4M As Double = 0.95 * SchematicDiagram.Height
            Canvas.SetLeft(Lbl, row3)
            Canvas.SetTop(Lbl, row4M)
            SchematicDiagram.Children.Add(Lbl)

            row3 += LblSize.Width
            ' Return-period text for the legend.
            Dim row4P2 As String = GetReturnPeriod(X)
            Lbl = New Label
            Lbl.Content = row4P2 & "-yr Water Surface"
            Lbl.ToolTip = "<-- Select Return Period by clicking on Trial Route Table"
            Lbl.Foreground = Brushes.DarkSlateGray
            Lbl.FontFamily = New Media.FontFamily("Arial")
            Lbl.FontSize = 14
            Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            LblSize = Lbl.DesiredSize
            Canvas.SetLeft(Lbl, row3)
            Canvas.SetTop(Lbl, row4M)
            SchematicDiagram.Children.Add(Lbl)
        End If

        'Tooltips
        Lbl = New Label
        ' Hint shown at the bottom right.
        Lbl.Content = "Click on a structure to select."
        Lbl.Foreground = Brushes.Black
        Lbl.FontFamily = New Media.FontFamily("Arial Italic")
        Lbl.FontSize = 11

        Lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LblSize = Lbl.DesiredSize
        ' The hint is right-aligned with a 1.5 percent margin.
        X1 = (SchematicDiagram.Width - (0.015 * SchematicDiagram.Width) - LblSize.Width)
        ' Placed 95 percent of the way down.
        Y1 = (0.95 * SchematicDiagram.Height)
        Canvas.SetLeft(Lbl, X1)
        Canvas.SetTop(Lbl, Y1)
        SchematicDiagram.Children.Add(Lbl)

        ' View texts named Front, Side and Plan. Plan is LightGray while the other two are
        ' Gray. Front ends left of centre, Side is centred, and Plan starts one width right of
        ' centre.
        Dim ViewText As TextBlock = New TextBlock
        ViewText.Text = "Front"
        ' Each view text's Name matches its Text.
        ViewText.Name = "Front"
        ViewText.Cursor = Cursors.Hand
        ViewText.IsHitTestVisible = True
        ViewText.Foreground = Brushes.Gray
        ViewText.FontFamily = New Media.FontFamily("Arial Bold")
        ViewText.FontSize = 18
        ViewText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LblSize = ViewText.DesiredSize
        ' X1 and Y1 are reused as the canvas centre x and the text row.
        X1 = (SchematicDiagram.Width * 0.5)
        Y1 = (SchematicDiagram.Height * 0.95)
        Canvas.SetLeft(ViewText, X1 - (1.9 * LblSize.Width))
        Canvas.SetTop(ViewText, Y1)
        SchematicDiagram.Children.Add(ViewText)

        ViewText = New TextBlock
        ViewText.Text = "Side"
        ViewText.Name = "Side"
        ViewText.Cursor = Cursors.Hand
        ViewText.IsHitTestVisible = True
        ViewText.Foreground = Brushes.Gray
        ViewText.FontFamily = New Media.FontFamily("Arial Bold")
        ViewText.FontSize = 18
        ViewText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LblSize = ViewText.DesiredSize
        ' Side is centred on X1.
        Canvas.SetLeft(ViewText, X1 - (0.5 * LblSize.Width))
        Canvas.SetTop(ViewText, Y1)
        SchematicDiagram.Children.Add(ViewText)

        ViewText = New TextBlock
        ViewText.Text = "Plan"
        ViewText.Name = "Plan"
        ViewText.Cursor = Cursors.Hand
        ViewText.IsHitTestVisible = True
        ViewText.Foreground = Brushes.LightGray
        ViewText.FontFamily = New Media.FontFamily("Arial Bold")
        ViewText.FontSize = 18
        ViewText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        LblSize = ViewText.DesiredSize
        ' Plan starts one width right of centre.
        Canvas.SetLeft(ViewText, X1 + (1.0 * LblSize.Width))
        Canvas.SetTop(ViewText, Y1)
        SchematicDiagram.Children.Add(ViewText)

        ' Flow arrows need HGLOn, a checked FlowPathCheck, and Mel(0, IdfIndex) above Ele(0,
        ' Rno). They also need a route to draw: a plain outlet 1 culvert, a chamber, a riser
        ' with WSM(1), or a Perf outlet 5.
        If (HGLOn And FlowPathCheck.IsChecked) And Mel(0, IdfIndex) > Ele(0, Rno) And ((Not RiserOnly And ActiveCulv(1, Rno) And CSS(1, Rno) > 0 And CSN(1, Rno) > 0) Or (StorageType(2, Rno) And Not RiserOnly) Or (RiserOnly And WSM(1, Rno)) Or CulvType(5, Rno) = "Perf") Then
            ' Same colour as the water fills.
            Dim row5 As New SolidColorBrush(Color.FromRgb(37, 141, 218))
            ' Control points of the bend.
            Dim RiserX1 As Single = 0
            Dim RiserX2 As Single = 0
            Dim RiserY1 As Single = 0
            Dim RiserY2 As Single = 0
            ' From here on, StopTime means the level is above the riser crest WSEL(1).
            If Mel(0, IdfIndex) > WSEL(1, Rno) Then
                StopTime = True
            Else
                StopTime = False
            End If
            ' TickWidth is half a unit.
            Dim TickWidth As Single = (0.5 * SIFeetFactor)
            ' For a plain headwall the bend is made half a unit long.
            If Not RiserOnly And Not StorageType(2, Rno) And ActiveCulv(1, Rno) And CSS(1, Rno) > 0 And CSN(1, Rno) > 0 Then ExtW = TickWidth
            ' Index into QCulv and QWeir.
            Dim RiserN As Integer = 0
            ' RiserN becomes the first pond point at or above the level. If no point reaches
            ' it, the For leaves RiserN at PondPts + 1. RiserN indexes QCulv and QWeir below.
            For RiserN = 1 To PondPts
                If Ele(RiserN, Rno) >= Mel(0, IdfIndex) Then Exit For
            Next
            ' Becomes True only through the scan below.
            Dim ArchFlow As Boolean = False
            ' ArchFlow means one of outlets 2 to 4 has CSM set, a size, and positive QCulv at
            ' RiserN.
            For z = 2 To 4
                ' Comparison binds tighter than Not in VB, so this reads CSS <> 0.
                If ActiveCulv(z, Rno) And Not CSS(z, Rno) = 0 And CSM(z, Rno) And QCulv(RiserN, z, Rno) > 0 Then ArchFlow = True
            Next
            ' One arrow path per row of outlet 1.
            For r = 1 To CSN(1, Rno)
                ' sData starts fresh for each row.
                sData = ""
                ' Arrows start at the chamber's outer wall, or 1.5 TickWidth left of MidX for
                ' a headwall. For a riser they start at MidX when the level is over the crest
                ' and ArchFlow is not set; otherwise at the riser's outer left wall.
                If Not RiserOnly And StorageType(2, Rno) Then
                    ' For a chamber, the arrow starts at its outer left wall.
                    X1 = XCanvas(MidX - (ExtW * 0.5) - ChamberWall)
                ElseIf Not RiserOnly And Not StorageType(2, Rno) And (CulvType(5, Rno) <> "Perf" Or Not ActiveCulv(5, Rno)) Then
                    ' For a headwall, the arrow starts left of MidX.
                    X1 = XCanvas(MidX - (TickWidth * 1.5))
                Else
                    If StopTime And Not ArchFlow Then
                        ' Starting at MidX makes the straight part zero length.
                        X1 = XCanvas(MidX)
                    Else
                        X1 = XCanvas(MidX - (ExtW * 0.5) - RiserWall)
                    End If
                End If

                ' The arrow comes straight in along CenterY to MidX.
                Y1 = YCanvas(CenterY)
                Y2 = Y1
                ' The straight part ends at MidX.
                X2 = XCanvas(MidX)
                ' RiserX1 and RiserY1 mark the start of the bend.
                RiserX1 = X2
                RiserY1 = Y1
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                ' Then a cubic bend, with both control points a quarter of ExtW right of MidX:
                ' the first at CenterY, the second at the row's height. It ends half of ExtW
                ' right of MidX and runs straight on to the grid edge.
                X2 = XCanvas(MidX + (ExtW * 0.5))
                ' Row heights come from the culvert loop through YArr. A row that loop did not
                ' draw leaves 0 here.
                Y2 = YArr(r)
                RiserX1 = XCanvas(MidX + (ExtW * 0.25))
                RiserY2 = Y2
                RiserX2 = RiserX1
                ' C takes two control points and then the end point.
                sData += " C " & Convert.ToString(RiserX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(RiserY1, CultureInfo.InvariantCulture) & "," & Convert.ToString(RiserX2, CultureInfo.InvariantCulture) & "," & Convert.ToString(RiserY2, CultureInfo.InvariantCulture) & "," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                X2 = XCanvas(MidX + (xMaxTicks * xMajorScaling * 0.5))
                sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                ' The visible trace of the arrow's route.
                Dim RiserPath2 As New Windows.Shapes.Path
                RiserPath2.Stroke = row5
                ' Drawn at half opacity.
                RiserPath2.Opacity = 0.5
                RiserPath2.StrokeThickness = 1
                RiserPath2.Data = Media.Geometry.Parse(sData)
                ' The animation follows a frozen copy of the path's geometry. The visible path
                ' is added first, so the arrow paints over it.
                Dim axByAnimatedBallPathGeometry As New PathGeometry()
                axByAnimatedBallPathGeometry.AddGeometry(RiserPath2.Data)
                ' Freeze makes the geometry read-only before the animation uses it.
                axByAnimatedBallPathGeometry.Freeze()

                SchematicDiagram.Children.Add(RiserPath2)
                Dim PumpPump As New Windows.Shapes.Path
                ' The arrow shape is filled red.
                PumpPump.Fill = Brushes.Red
                ' The arrow shape points along +x with its tip at 10, and
                ' DoesRotateWithTangent turns it along the path. Each arrow repeats forever at
                ' 4 s per pass.
                PumpPump.Data = Media.Geometry.Parse("M 0 0 L -2 -8 L 10 0 L -2 8 L 0 0")

                ' Each arrow gets its own MatrixTransform; the cleanup loop at the start of the
                ' next call stops these.
                Dim AnimateMatrixTransform As New MatrixTransform()
                PumpPump.RenderTransform = AnimateMatrixTransform
                SchematicDiagram.Children.Add(PumpPump)

                Dim AnimateMPP As MatrixAnimationUsingPath = New MatrixAnimationUsingPath()
                ' 4 s per pass.
                AnimateMPP.Duration = TimeSpan.FromSeconds(4)
                AnimateMPP.RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
                AnimateMPP.PathGeometry = axByAnimatedBallPathGeometry
                AnimateMPP.DoesRotateWithTangent = True
                ' The animation starts immediately.
                AnimateMatrixTransform.BeginAnimation(MatrixTransform.MatrixProperty, AnimateMPP)
            Next
            ' Weir inflow arrows appear only for a riser outside a chamber, with the level
            ' over its crest and positive QWeir for outlet 1 at RiserN.
            If RiserOnly And Not StorageType(2, Rno) And StopTime And QWeir(RiserN, 1, Rno) > 0 Then
                'draw 2 weird paths
                Select Case RiserShape(Rno)
                    Case "Circular"
                        Dim p As Double = 0
                        Dim RForm As Single
                        ' Radial arrows every eighth of a turn, running from outside the wall
                        ' to a quarter-wall inside the inner face.
                        Do
                            ' Each arrow starts outside the wall.
                            RForm = (RiserWid * 0.5) + RiserWall
                            X1 = MidX - (RForm * Math.Cos(p))
                            Y1 = CenterY + (RForm * Math.Sin(p))
                            ' Each arrow ends a quarter wall inside the inner face.
                            RForm = (RiserWid * 0.5) - (0.25 * RiserWall)
                            X2 = MidX - (RForm * Math.Cos(p))
                            Y2 = CenterY + (RForm * Math.Sin(p))
                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y1), CultureInfo.InvariantCulture) 'IN FT
                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas(Y2), CultureInfo.InvariantCulture)
                            Dim PumpPath As New Windows.Shapes.Path
                            PumpPath.Stroke = row5
                            PumpPath.Opacity = 0.5
                            PumpPath.StrokeThickness = 1
                            PumpPath.Data = Media.Geometry.Parse(sData)
                            Dim axByAnimatedBallPathGeometry As New PathGeometry()
                            axByAnimatedBallPathGeometry.AddGeometry(PumpPath.Data)
                            axByAnimatedBallPathGeometry.Freeze()

                            Dim PumpPump As New Windows.Shapes.Path
                            PumpPump.Fill = Brushes.Red
                            PumpPump.Data = Media.Geometry.Parse("M 0 0 L -2 -8 L 10 0 L -2 8 L 0 0")

                            Dim AnimateMatrixTransform As New MatrixTransform()
                            PumpPump.RenderTransform = AnimateMatrixTransform
                            SchematicDiagram.Children.Add(PumpPump)

                            Dim AnimateMPP As MatrixAnimationUsingPath = New MatrixAnimationUsingPath()
                            ' Weir arrows take 2 s per pass, half the time of the culvert
                            ' arrows.
                            AnimateMPP.Duration = TimeSpan.FromSeconds(2)
                            AnimateMPP.RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
                            AnimateMPP.PathGeometry = axByAnimatedBallPathGeometry
                            AnimateMPP.DoesRotateWithTangent = True
                            AnimateMatrixTransform.BeginAnimation(MatrixTransform.MatrixProperty, AnimateMPP)
                            p += 0.7853981633974483
                        Loop While p <= 6.283185307179586
                    Case "Box"
                        ' Three arrows per side, at -1/4, 0 and 1/4 of RiserWid from centre,
                        ' each stopping 10 px past the inner face. Sides are drawn top,
                        ' bottom, right, then left.
                        Dim Frac As Single = (-2 / 8.0F)
                        Do
                            ' Arrows cross the top wall.
                            X1 = XCanvas(MidX + (RiserWid * Frac))
                            Y1 = YCanvas(CenterY + (RiserWid * 0.5) + RiserWall)
                            X2 = X1
                            ' Each ends 10 px past the inner face in canvas y.
                            Y2 = YCanvas(CenterY + (RiserWid * 0.5)) + 10
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Dim PumpPath As New Windows.Shapes.Path
                            PumpPath.Stroke = row5
                            PumpPath.Opacity = 0.5
                            PumpPath.StrokeThickness = 1
                            PumpPath.Data = Media.Geometry.Parse(sData)
                            Dim axByAnimatedBallPathGeometry As New PathGeometry()
                            axByAnimatedBallPathGeometry.AddGeometry(PumpPath.Data)
                            axByAnimatedBallPathGeometry.Freeze()

                            Dim PumpPump As New Windows.Shapes.Path
                            PumpPump.Fill = Brushes.Red
                            PumpPump.Data = Media.Geometry.Parse("M 0 0 L -2 -8 L 10 0 L -2 8 L 0 0")

                            Dim AnimateMatrixTransform As New MatrixTransform()
                            PumpPump.RenderTransform = AnimateMatrixTransform
                            SchematicDiagram.Children.Add(PumpPump)

                            Dim AnimateMPP As MatrixAnimationUsingPath = New MatrixAnimationUsingPath()
                            AnimateMPP.Duration = TimeSpan.FromSeconds(2)
                            AnimateMPP.RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
                            AnimateMPP.PathGeometry = axByAnimatedBallPathGeometry
                            AnimateMPP.DoesRotateWithTangent = True
                            AnimateMatrixTransform.BeginAnimation(MatrixTransform.MatrixProperty, AnimateMPP)
                            Frac += (2 / 8.0F)
                        Loop While Frac <= 0.25F

                        ' Bottom wall.
                        Frac = (-2 / 8.0F)
                        Do
                            X1 = XCanvas(MidX + (RiserWid * Frac))
                            Y1 = YCanvas(CenterY - (RiserWid * 0.5) - RiserWall)
                            X2 = X1
                            Y2 = YCanvas(CenterY - (RiserWid * 0.5)) - 10
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Dim PumpPath As New Windows.Shapes.Path
                            PumpPath.Stroke = row5
                            PumpPath.Opacity = 0.5
                            PumpPath.StrokeThickness = 1
                            PumpPath.Data = Media.Geometry.Parse(sData)
                            Dim axByAnimatedBallPathGeometry As New PathGeometry()
                            axByAnimatedBallPathGeometry.AddGeometry(PumpPath.Data)
                            axByAnimatedBallPathGeometry.Freeze()

                            Dim PumpPump As New Windows.Shapes.Path
                            PumpPump.Fill = Brushes.Red
                            PumpPump.Data = Media.Geometry.Parse("M 0 0 L -2 -8 L 10 0 L -2 8 L 0 0")

                            Dim AnimateMatrixTransform As New MatrixTransform()
                            PumpPump.RenderTransform = AnimateMatrixTransform
                            SchematicDiagram.Children.Add(PumpPump)

                            Dim AnimateMPP As MatrixAnimationUsingPath = New MatrixAnimationUsingPath()
                            AnimateMPP.Duration = TimeSpan.FromSeconds(2)
                            AnimateMPP.RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
                            AnimateMPP.PathGeometry = axByAnimatedBallPathGeometry
                            AnimateMPP.DoesRotateWithTangent = True
                            AnimateMatrixTransform.BeginAnimation(MatrixTransform.MatrixProperty, AnimateMPP)
                            Frac += (2 / 8.0F)
                        Loop While Frac <= 0.25F

                        Frac = (-2 / 8.0F)
                        Do
                            ' Right wall.
                            X1 = XCanvas(MidX + (RiserWid * 0.5) + RiserWall)
                            Y1 = YCanvas(CenterY + (RiserWid * Frac))
                            X2 = XCanvas(MidX + (RiserWid * 0.5)) - 10
                            Y2 = Y1
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Dim PumpPath As New Windows.Shapes.Path
                            PumpPath.Stroke = row5
                            PumpPath.Opacity = 0.5
                            PumpPath.StrokeThickness = 1
                            PumpPath.Data = Media.Geometry.Parse(sData)
                            Dim axByAnimatedBallPathGeometry As New PathGeometry()
                            axByAnimatedBallPathGeometry.AddGeometry(PumpPath.Data)
                            axByAnimatedBallPathGeometry.Freeze()

                            Dim PumpPump As New Windows.Shapes.Path
                            PumpPump.Fill = Brushes.Red
                            PumpPump.Data = Media.Geometry.Parse("M 0 0 L -2 -8 L 10 0 L -2 8 L 0 0")

                            Dim AnimateMatrixTransform As New MatrixTransform()
                            PumpPump.RenderTransform = AnimateMatrixTransform
                            SchematicDiagram.Children.Add(PumpPump)

                            Dim AnimateMPP As MatrixAnimationUsingPath = New MatrixAnimationUsingPath()
                            AnimateMPP.Duration = TimeSpan.FromSeconds(2)
                            AnimateMPP.RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
                            AnimateMPP.PathGeometry = axByAnimatedBallPathGeometry
                            AnimateMPP.DoesRotateWithTangent = True
                            AnimateMatrixTransform.BeginAnimation(MatrixTransform.MatrixProperty, AnimateMPP)
                            Frac += (2 / 8.0F)
                        Loop While Frac <= 0.25F

                        Frac = (-2 / 8.0F)
                        Do
                            ' Left wall.
                            X1 = XCanvas(MidX - (RiserWid * 0.5) - RiserWall)
                            Y1 = YCanvas(CenterY + (RiserWid * Frac))
                            X2 = XCanvas(MidX - (RiserWid * 0.5)) + 10
                            Y2 = Y1
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Dim PumpPath As New Windows.Shapes.Path
                            PumpPath.Stroke = row5
                            PumpPath.Opacity = 0.5
                            PumpPath.StrokeThickness = 1
                            PumpPath.Data = Media.Geometry.Parse(sData)
                            Dim axByAnimatedBallPathGeometry As New PathGeometry()
                            axByAnimatedBallPathGeometry.AddGeometry(PumpPath.Data)
                            axByAnimatedBallPathGeometry.Freeze()

                            Dim PumpPump As New Windows.Shapes.Path
                            PumpPump.Fill = Brushes.Red
                            PumpPump.Data = Media.Geometry.Parse("M 0 0 L -2 -8 L 10 0 L -2 8 L 0 0")

                            Dim AnimateMatrixTransform As New MatrixTransform()
                            PumpPump.RenderTransform = AnimateMatrixTransform
                            SchematicDiagram.Children.Add(PumpPump)

                            Dim AnimateMPP As MatrixAnimationUsingPath = New MatrixAnimationUsingPath()
                            AnimateMPP.Duration = TimeSpan.FromSeconds(2)
                            AnimateMPP.RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
                            AnimateMPP.PathGeometry = axByAnimatedBallPathGeometry
                            AnimateMPP.DoesRotateWithTangent = True
                            AnimateMatrixTransform.BeginAnimation(MatrixTransform.MatrixProperty, AnimateMPP)
                            Frac += (2 / 8.0F)
                        Loop While Frac <= 0.25F

                    Case "Sloped"
                        ' Same water-edge share as the sloped water fill. Arrows on the top
                        ' and bottom walls stop at the water edge.
                        Dim RangeX As Single = WSELUp(1, Rno) - WSEL(1, Rno)
                        Dim Higher As Single
                        If RangeX > 0 Then
                            ' X still holds IdfIndex from the legend block.
                            Higher = (Mel(0, X) - WSEL(1, Rno)) * ExtW / RangeX
                        Else
                            Higher = ExtW
                        End If
                        ' Water edge in plan x.
                        Dim WaterEdge As Single = MidX - (0.5 * ExtW) + Higher
                        ' Positions run from -0.4 to 0.4 of ExtW in steps of 0.2.
                        Dim Frac As Single = (-4 / 10.0F)
                        Do
                            X1 = MidX + (ExtW * Frac)
                            ' Frac only grows, so once one position passes WaterEdge every later
                            ' one does too, and Exit Do ends this side.
                            If X1 > WaterEdge Then Exit Do
                            Y1 = YCanvas(CenterY + (RiserWid * 0.5) + RiserWall)
                            X2 = X1
                            Y2 = YCanvas(CenterY + (RiserWid * 0.5)) + 10
                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Dim PumpPath As New Windows.Shapes.Path
                            PumpPath.Stroke = row5
                            PumpPath.Opacity = 0.5
                            PumpPath.StrokeThickness = 1
                            PumpPath.Data = Media.Geometry.Parse(sData)
                            Dim axByAnimatedBallPathGeometry As New PathGeometry()
                            axByAnimatedBallPathGeometry.AddGeometry(PumpPath.Data)
                            axByAnimatedBallPathGeometry.Freeze()

                            Dim PumpPump As New Windows.Shapes.Path
                            PumpPump.Fill = Brushes.Red
                            PumpPump.Data = Media.Geometry.Parse("M 0 0 L -2 -8 L 10 0 L -2 8 L 0 0")

                            Dim AnimateMatrixTransform As New MatrixTransform()
                            PumpPump.RenderTransform = AnimateMatrixTransform
                            SchematicDiagram.Children.Add(PumpPump)

                            Dim AnimateMPP As MatrixAnimationUsingPath = New MatrixAnimationUsingPath()
                            AnimateMPP.Duration = TimeSpan.FromSeconds(2)
                            AnimateMPP.RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
                            AnimateMPP.PathGeometry = axByAnimatedBallPathGeometry
                            AnimateMPP.DoesRotateWithTangent = True
                            AnimateMatrixTransform.BeginAnimation(MatrixTransform.MatrixProperty, AnimateMPP)
                            Frac += (2 / 10.0F)
                        Loop While Frac <= 0.4F

                        Frac = (-4 / 10.0F)
                        Do
                            X1 = MidX + (ExtW * Frac)
                            ' Same rule for the bottom wall.
                            If X1 > WaterEdge Then Exit Do
                            Y1 = YCanvas(CenterY - (RiserWid * 0.5) - RiserWall)
                            X2 = X1
                            Y2 = YCanvas(CenterY - (RiserWid * 0.5)) - 10
                            sData = " M " & Convert.ToString(XCanvas(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(XCanvas(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Dim PumpPath As New Windows.Shapes.Path
                            PumpPath.Stroke = row5
                            PumpPath.Opacity = 0.5
                            PumpPath.StrokeThickness = 1
                            PumpPath.Data = Media.Geometry.Parse(sData)
                            Dim axByAnimatedBallPathGeometry As New PathGeometry()
                            axByAnimatedBallPathGeometry.AddGeometry(PumpPath.Data)
                            axByAnimatedBallPathGeometry.Freeze()

                            Dim PumpPump As New Windows.Shapes.Path
                            PumpPump.Fill = Brushes.Red
                            PumpPump.Data = Media.Geometry.Parse("M 0 0 L -2 -8 L 10 0 L -2 8 L 0 0")

                            Dim AnimateMatrixTransform As New MatrixTransform()
                            PumpPump.RenderTransform = AnimateMatrixTransform
                            SchematicDiagram.Children.Add(PumpPump)

                            Dim AnimateMPP As MatrixAnimationUsingPath = New MatrixAnimationUsingPath()
                            AnimateMPP.Duration = TimeSpan.FromSeconds(2)
                            AnimateMPP.RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
                            AnimateMPP.PathGeometry = axByAnimatedBallPathGeometry
                            AnimateMPP.DoesRotateWithTangent = True
                            AnimateMatrixTransform.BeginAnimation(MatrixTransform.MatrixProperty, AnimateMPP)
                            Frac += (2 / 10.0F)
                        Loop While Frac <= 0.4F

                        Frac = (-4 / 10.0F)
                        Do
                            X1 = MidX + (ExtW * 0.5) + RiserWall
                            ' This test does not depend on Frac: all right-side arrows show
                            ' only once the water edge has passed the right inner face.
                            If MidX + (ExtW * 0.5) > WaterEdge Then Exit Do
                            Y1 = YCanvas(CenterY + (RiserWid * Frac))
                            X2 = XCanvas(MidX + (ExtW * 0.5)) - 10
                            ' X1 is converted to canvas only after the plan-unit test above.
                            X1 = XCanvas(X1)
                            Y2 = Y1
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Dim PumpPath As New Windows.Shapes.Path
                            PumpPath.Stroke = row5
                            PumpPath.Opacity = 0.5
                            PumpPath.StrokeThickness = 1
                            PumpPath.Data = Media.Geometry.Parse(sData)
                            Dim axByAnimatedBallPathGeometry As New PathGeometry()
                            axByAnimatedBallPathGeometry.AddGeometry(PumpPath.Data)
                            axByAnimatedBallPathGeometry.Freeze()

                            Dim PumpPump As New Windows.Shapes.Path
                            PumpPump.Fill = Brushes.Red
                            PumpPump.Data = Media.Geometry.Parse("M 0 0 L -2 -8 L 10 0 L -2 8 L 0 0")

                            Dim AnimateMatrixTransform As New MatrixTransform()
                            PumpPump.RenderTransform = AnimateMatrixTransform
                            SchematicDiagram.Children.Add(PumpPump)

                            Dim AnimateMPP As MatrixAnimationUsingPath = New MatrixAnimationUsingPath()
                            AnimateMPP.Duration = TimeSpan.FromSeconds(2)
                            AnimateMPP.RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
                            AnimateMPP.PathGeometry = axByAnimatedBallPathGeometry
                            AnimateMPP.DoesRotateWithTangent = True
                            AnimateMatrixTransform.BeginAnimation(MatrixTransform.MatrixProperty, AnimateMPP)
                            Frac += (2 / 10.0F)
                        Loop While Frac <= 0.4F

                        ' Left-side arrows are always drawn.
                        Frac = (-4 / 10.0F)
                        Do
                            X1 = XCanvas(MidX - (ExtW * 0.5) - RiserWall)
                            Y1 = YCanvas(CenterY + (RiserWid * Frac))
                            X2 = XCanvas(MidX - (ExtW * 0.5)) + 10
                            Y2 = Y1
                            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                            sData += " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                            Dim PumpPath As New Windows.Shapes.Path
                            PumpPath.Stroke = row5
                            PumpPath.Opacity = 0.5
                            PumpPath.StrokeThickness = 1
                            PumpPath.Data = Media.Geometry.Parse(sData)
                            Dim axByAnimatedBallPathGeometry As New PathGeometry()
                            axByAnimatedBallPathGeometry.AddGeometry(PumpPath.Data)
                            axByAnimatedBallPathGeometry.Freeze()

                            Dim PumpPump As New Windows.Shapes.Path
                            PumpPump.Fill = Brushes.Red
                            PumpPump.Data = Media.Geometry.Parse("M 0 0 L -2 -8 L 10 0 L -2 8 L 0 0")

                            Dim AnimateMatrixTransform As New MatrixTransform()
                            PumpPump.RenderTransform = AnimateMatrixTransform
                            SchematicDiagram.Children.Add(PumpPump)

                            Dim AnimateMPP As MatrixAnimationUsingPath = New MatrixAnimationUsingPath()
                            AnimateMPP.Duration = TimeSpan.FromSeconds(2)
                            AnimateMPP.RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
                            AnimateMPP.PathGeometry = axByAnimatedBallPathGeometry
                            AnimateMPP.DoesRotateWithTangent = True
                            AnimateMatrixTransform.BeginAnimation(MatrixTransform.MatrixProperty, AnimateMPP)
                            Frac += (2 / 10.0F)
                        Loop While Frac <= 0.4F

                End Select

            End If

        End If

    End Sub

End Class
