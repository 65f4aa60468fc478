' Computes the hydraulic and energy grade lines for every line of a storm sewer network in one
' call to Calc. It walks the lines in ascending number. For each line it takes the downstream HGL
' from the junction values already stored for its downstream line, finds the upstream HGL by
' shape, then adds junction losses. Results live in module-level arrays shared with the shape
' routines and FlowCalc. After FlowCalc the whole pass can rerun, and a weir step can reprocess
' one line in place. Capacities, normal-depth velocities and an optional supercritical correction
' follow.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Partial Module CalcMod

    ''' <summary>
    ''' Takes no arguments and returns nothing: it reads geometry and flows from module arrays,
    ''' writes results back into them, and reports failure only through ErrorCalcStop, which callers
    ''' need to check after it returns.
    ''' </summary>
    Public Sub Calc()

        Dim bb As Integer
        ' True only while the weir overtopping loop is re-running the current line, so the jump
        ' back to StartLine ends at LineFinished inside that loop instead of starting a fresh weir
        ' search.
        Dim WeirCalcAlready As Boolean = False
        Dim AreaCirc As Single
        Dim T As Single
        Dim Area As Single
        Dim Const12 As Single
        Dim Const34 As Single
        Dim HgHGL As Single
        Dim ExitQ As Single
        ' Convergence tolerance used by the circular-pipe upstream search when accepting its best
        ' angle: 0.015 in metric units, 0.05 otherwise.
        Dim g As Single
        Dim n As Integer, L As Integer

        ' Hold the last DivRatio values tried by the diversion balancing after the pass; as locals
        ' they survive every GoTo loop1 restart within this call but start at zero on each new
        ' call.
        Dim QueSave As Single = 0
        Dim Que As Single = 0
        Dim HoldChangeDiv As Single = 0

        If GoMetric = True Then
            g = 0.015
        Else
            g = 0.05
        End If

        ' These arrays are cleared once per call, not once per pass, so passes restarted by GoTo
        ' loop1 still see the previous pass's junction values for lines not yet recomputed. HvJ2,
        ' HvJ1, VDn and VUp are not re-dimensioned here and keep their earlier contents until
        ' overwritten.
        ReDim HgDn(Max)
        ReDim HgUp(Max)
        ReDim HvDn(Max)
        ReDim HvUp(Max)
        ReDim HgJ(Max)
        ReDim HgJa(Max)

        ReDim EgD(Max)
        ReDim EgU(Max)
        ReDim EgJ(Max)
        ReDim EgJa(Max)

        ReDim SeDn(Max) : ReDim SeUp(Max)
        ReDim ArDn(Max) : ReDim ArUp(Max)
        ReDim DepD(Max) : ReDim DepU(Max)
        ReDim DischargeCoeff(Max)
        ReDim NDepth(Max)
        ReDim NDepthVel(Max)
        ReDim HgJ2(Max)
        ReDim HgJ1(Max)
        ReDim JmpLoc(Max)
        ReDim JmpLen(Max)
        ReDim Jump(Max)

        Try

        ' Records the lowest-numbered diversion line; zero means none and turns off the balancing
        ' block after the pass. Clearing DoneDiv here lets balancing run at least once.
        Dim StoreUpperLink As Integer = 0
        For CursorX = 1 To LastLineNo
            If IsDiversion(CursorX) Then
                StoreUpperLink = CursorX
                DoneDiv = False
                Exit For
            End If
        Next

        ' Syst counts flow passes; with Cap = 2 the pass is repeated after FlowCalc until Syst
        ' reaches 3, giving at most three passes per balancing round.
        Syst = 1

loop1:

        bb = 10
        ' set active range of processed lines
        Dim FirstActiveCalcLine As Integer = 1
        ' Both line loops in this method use this range, which covers every line.
        Dim LastActiveCalcLine As Integer = LastLineNo

        ' Lines go in ascending number. A line reads EgJa and HgJa of its downstream line, which
        ' reflect this pass only if that line has a lower number; otherwise they hold last pass's
        ' values, or zero just after the ReDim.
        For CursorX = FirstActiveCalcLine To LastActiveCalcLine   ' step 1   x = line counter

StartLine:
            ' StartLine is re-entered from the weir loop with a reduced QCh, so the per-line jump
            ' fields are cleared here rather than before the loop.
            bb = 20
            HgJ2(CursorX) = 0
            HgJ1(CursorX) = 0
            HvJ2(CursorX) = 0
            HvJ1(CursorX) = 0
            JmpLoc(CursorX) = 0
            JmpLen(CursorX) = 0
            Jump(CursorX) = False

            HeadOutlet = 1000000


            ' Only do HGL calcs if there is incoming Q 
            If QCh(CursorX) > 0 Then
                ' Variables -  upstream pipe elements ****************************************************************************
                If BaseNodeCount(CursorX) < 1 Then BaseNodeCount(CursorX) = 1
                ' A zero rise makes this call PipeSize and flag the project as needing a save;
                ' zero inverts do the same with SetInverts. BaseNodeCount, the barrel count used
                ' as a divisor throughout, was just forced to at least 1.
                If PRise(CursorX) = 0 Then PipeSize(CursorX) : INeedSaved.ProjectFile = True
                If InvD(CursorX) = 0 Or InvU(CursorX) = 0 Then SetInverts(CursorX) : INeedSaved.ProjectFile = True
                ' With no downstream line there is no junction to read, so the downstream HGL
                ' comes from the StartHG setting of this line.
                If DnsLn(CursorX) = 0 Then 'NO DOWNSTREAM LINE
                    HgHGL = 0

                    ' Each shape first fixes its critical depth in DischargeCoeff, which the
                    ' StartHG cases below use both as a floor and in the (dc+D)/2 value.
                    Select Case LType(CursorX)
                        Case Is = 0 'Circular Pipe
                            ' For circular pipes this case relies on these calls for the
                            ' DischargeCoeff and NDepth values read below.
                            NormalDepth(CursorX)
                            CriticalDepth(CursorX)
                        Case Is = 1 'box
                            NormalDepthBox(CursorX)
                            ' Box critical depth: flow per barrel per unit of span, squared, over
                            ' Gravity, raised to 0.333 and capped at the rise. For example 60 over
                            ' 2 barrels with span 5 gives 6, so 36/Gravity before the root.
                            AreaCirc = (((QCh(CursorX) / BaseNodeCount(CursorX)) / PSpan(CursorX)) ^ 2)
                            DischargeCoeff(CursorX) = (AreaCirc / Gravity) ^ 0.333
                            If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)
                        Case Is = 2 'Ellip
                            FlowPerBarrel = QCh(CursorX) / BaseNodeCount(CursorX)
                            NormalDepthEll(CursorX)
                            CriticalDepthTerm = ((FlowPerBarrel ^ 2) / Gravity)
                            ' T is the fourth root of (per-barrel Q squared over Gravity) divided
                            ' by rise squared; 0.84 times span^0.22 times T gives the ellipse
                            ' critical depth, capped at the rise.
                            T = ((CriticalDepthTerm / (PRise(CursorX) ^ 2)) ^ (1 / 4))
                            DischargeCoeff(CursorX) = 0.84 * PSpan(CursorX) ^ (0.22) * T
                            If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)

                            ' Rounds critical depth up to the first multiple of 5% of the rise at
                            ' or above it: rise 4 and depth 1.3 stop at n = 7, giving 1.4.
                            For n = 1 To 20
                                If ((n * 0.05) * PRise(CursorX)) >= DischargeCoeff(CursorX) Then
                                    FlowDepth = ((n * 0.05) * PRise(CursorX))
                                    If FlowDepth > PRise(CursorX) Then FlowDepth = PRise(CursorX)
                                    DischargeCoeff(CursorX) = FlowDepth
                                    Exit For
                                End If
                            Next

                        Case Is = 3 'Trap chan
                            ' CritDepthCh returns the channel's critical depth directly from the
                            ' flow.
                            DischargeCoeff(CursorX) = CritDepthCh(QCh(CursorX), CursorX)
                        Case Is = 4
                            NormalDepthArch(CursorX)
                            CriticalArch(CursorX)
                            If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)
                    End Select

                    ' Midpoint between critical depth and rise, truncated rather than rounded to
                    ' three decimals: invert 100, dc 1.2345 and rise 3 give 2.11725, cut to 2.117,
                    ' so 102.117. Only the (dc+D)/2 setting uses it.
                    HgHGL = InvD(CursorX) + Fix(((DischargeCoeff(CursorX) + PRise(CursorX)) * 0.5 * 1000)) / 1000
                    ' StartHG holds either one of three keywords or a typed elevation.
                    Select Case StartHG(CursorX)
                        Case Is = "(dc+D)/2"
                            HgDn(CursorX) = HgHGL
                        Case Is = "Crown"
                            HgDn(CursorX) = InvD(CursorX) + PRise(CursorX)
                        Case Is = "Normal"
                            ' Normal uses normal depth but never below critical depth for closed
                            ' shapes; channels use NormalDepthCh with no critical floor.
                            Select Case LType(CursorX)
                                Case Is = 0, 1, 2, 4 'circ, box, ell, arch
                                    HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)
                                    If HgDn(CursorX) < InvD(CursorX) + DischargeCoeff(CursorX) Then HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                                Case Is = 3 'Trap chan
                                    HgDn(CursorX) = InvD(CursorX) + NormalDepthCh(QCh(CursorX), CursorX)
                            End Select
                        Case Else
                            ' Any other text is read by Val as an elevation; text not starting
                            ' with a number gives 0, which the next line lifts to invert plus
                            ' critical depth.
                            HgDn(CursorX) = Val(StartHG(CursorX))
                            If HgDn(CursorX) < InvD(CursorX) + DischargeCoeff(CursorX) Then HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                    End Select

                Else 'END NO DOWNSTREAM LINE ***************************************************

                    ' Variables -  downstream pipe elements *************************************************************************
                    If LType(CursorX) = 3 Then
                        ' Channels take their downstream HGL from GetChannelDepth applied to the
                        ' downstream junction energy, floored at critical depth; a channel error
                        ' ends the whole calculation.
                        DischargeCoeff(CursorX) = CritDepthCh(QCh(CursorX), CursorX)
                        HgDn(CursorX) = GetChannelDepth(EgJa(DnsLn(CursorX)), CursorX)
                        If HgDn(CursorX) < InvD(CursorX) + DischargeCoeff(CursorX) Then HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                        If ErrorCalcStop = True Then Exit Sub
                    Else
                        ' Exit loss applies only under the default method; suppressed losses, a
                        ' downstream inlet type 8 or AASHTO mode make it zero. ExitLossCoeff 1.0
                        ' with HvDn 0.4 would add 0.4 to EgD below.
                        If SuppressJL = True Or Inltype(DnsLn(CursorX)) = 8 Or UseAASHTO = True Then ExitQ = 0 Else ExitQ = ExitLossCoeff
                        ' Downstream junction energy above this invert means tailwater reaches the
                        ' pipe; otherwise the final Else (the jump condition) ignores tailwater
                        ' and uses normal or critical depth.
                        If EgJa(DnsLn(CursorX)) > InvD(CursorX) Then
                            ' Downstream junction HGL at or above this crown means the outlet runs
                            ' full, so the full-bore area sets the velocity head.
                            If HgJa(DnsLn(CursorX)) >= InvD(CursorX) + PRise(CursorX) Then

                                Select Case LType(CursorX)
                                    Case Is = 0
                                        ' Full area and wetted perimeter per shape, both times the
                                        ' barrel count; the arch takes half an ellipse of twice
                                        ' the rise, plus the flat span for the perimeter.
                                        ArDn(CursorX) = PI * PRise(CursorX) * PSpan(CursorX) * 0.25 * BaseNodeCount(CursorX)       'area of circle
                                        WettedPerimeter = PI * PRise(CursorX) * BaseNodeCount(CursorX)
                                        HydraulicRadiusDown = ArDn(CursorX) / WettedPerimeter
                                    Case Is = 1 : ArDn(CursorX) = PRise(CursorX) * PSpan(CursorX) * BaseNodeCount(CursorX) 'area of box
                                        WettedPerimeter = (2 * PRise(CursorX) + 2 * PSpan(CursorX)) * BaseNodeCount(CursorX)          'wetted perimeter of box
                                        HydraulicRadiusDown = ArDn(CursorX) / WettedPerimeter
                                    Case Is = 2 : ArDn(CursorX) = PI * PRise(CursorX) * PSpan(CursorX) * 0.25 * BaseNodeCount(CursorX) 'area of ellipse
                                        WpFull = PI * (PRise(CursorX) + PSpan(CursorX)) / 2
                                        WpFull = WpFull * BaseNodeCount(CursorX)
                                        HydraulicRadiusDown = ArDn(CursorX) / WpFull
                                    Case Is = 4 : ArDn(CursorX) = PI * PRise(CursorX) * 2 * PSpan(CursorX) * 0.25 * 0.5 * BaseNodeCount(CursorX)   'area of arch ID = 4
                                        WpFull = PI * (PRise(CursorX) * 2 + PSpan(CursorX)) / 2 * 0.5
                                        WpFull = WpFull + PSpan(CursorX)
                                        WpFull = WpFull * BaseNodeCount(CursorX)
                                        HydraulicRadiusDown = ArDn(CursorX) / WpFull
                                End Select


                                ' Energy carries across from the downstream junction plus the exit
                                ' loss, and the HGL is that energy less the full-flow velocity
                                ' head.
                                VDn(CursorX) = QCh(CursorX) / ArDn(CursorX)
                                HvDn(CursorX) = (VDn(CursorX) ^ 2) / (2 * Gravity)

                                EgD(CursorX) = EgJa(DnsLn(CursorX)) + ExitQ * HvDn(CursorX)
                                HgDn(CursorX) = EgD(CursorX) - HvDn(CursorX)

                                ' AASHTO mode recomputes critical depth per shape here and lifts
                                ' the HGL to at least invert plus critical depth.
                                If UseAASHTO = True Then
                                    Select Case LType(CursorX)
                                        Case Is = 0
                                            CriticalDepth(CursorX)
                                        Case Is = 1
                                            AreaCirc = (((QCh(CursorX) / BaseNodeCount(CursorX)) / PSpan(CursorX)) ^ 2)
                                            DischargeCoeff(CursorX) = (AreaCirc / Gravity) ^ 0.333
                                            If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)
                                        Case Is = 2
                                            FlowPerBarrel = QCh(CursorX) / BaseNodeCount(CursorX)
                                            CriticalDepthTerm = ((FlowPerBarrel ^ 2) / Gravity)
                                            T = ((CriticalDepthTerm / (PRise(CursorX) ^ 2)) ^ (1 / 4))
                                            DischargeCoeff(CursorX) = 0.84 * PSpan(CursorX) ^ (0.22) * T
                                            If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)
                                            For n = 1 To 20
                                                If ((n * 0.05) * PRise(CursorX)) >= DischargeCoeff(CursorX) Then
                                                    DischargeCoeff(CursorX) = ((n * 0.05) * PRise(CursorX))
                                                    Exit For
                                                End If
                                            Next
                                        Case Is = 4
                                            CriticalArch(CursorX)
                                            If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)
                                    End Select
                                    If HgDn(CursorX) - InvD(CursorX) < DischargeCoeff(CursorX) Then HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                                End If

                            Else


                                ' Tailwater is above the invert but below the crown: each shape
                                ' compares the downstream energy with invert plus critical and
                                ' normal depth to choose its starting HGL.
                                Select Case LType(CursorX)
                                    Case Is = 0 'Circ pipe
                                        CriticalDepth(CursorX)
                                        NormalDepth(CursorX)

                                        ' If the downstream energy does not exceed either depth,
                                        ' tailwater does not control and HgDn is invert plus the
                                        ' larger of normal and critical depth; NDepth 0.8 and dc
                                        ' 1.1 give invert + 1.1.
                                        If EgJa(DnsLn(CursorX)) <= InvD(CursorX) + DischargeCoeff(CursorX) Or EgJa(DnsLn(CursorX)) <= InvD(CursorX) + NDepth(CursorX) Then
                                            If NDepth(CursorX) < DischargeCoeff(CursorX) Then
                                                HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                                            Else
                                                HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)
                                            End If
                                        Else
                                            If EgJa(DnsLn(CursorX)) > InvD(CursorX) + DischargeCoeff(CursorX) And EgJa(DnsLn(CursorX)) <= InvD(CursorX) + NDepth(CursorX) And NDepth(CursorX) > DischargeCoeff(CursorX) Then
                                                VDn(CursorX) = QCh(CursorX) / ArDn(CursorX)
                                                HvDn(CursorX) = (VDn(CursorX) ^ 2) / (2 * Gravity)
                                                HoldChangeDiv = EgJa(DnsLn(CursorX)) + ExitQ * HvDn(CursorX)
                                                EgD(CursorX) = InvD(CursorX) + NDepth(CursorX) + HvDn(CursorX)
                                                If HoldChangeDiv > EgD(CursorX) Then EgD(CursorX) = HoldChangeDiv
                                                HgDn(CursorX) = EgD(CursorX) - HvDn(CursorX)

                                            Else


                                                ' Otherwise the start is the downstream junction HGL
                                                ' for a type 8 downstream inlet or in AASHTO mode,
                                                ' and its energy grade otherwise; the flow area at
                                                ' that level then gives the velocity head.
                                                If Inltype(DnsLn(CursorX)) = 8 Then
                                                    HgDn(CursorX) = HgJa(DnsLn(CursorX))
                                                Else
                                                    If UseAASHTO = True Then         '2021-04-07
                                                        HgDn(CursorX) = HgJa(DnsLn(CursorX))
                                                    Else
                                                        HgDn(CursorX) = EgJa(DnsLn(CursorX))
                                                    End If
                                                End If


                                                FlowDepth = HgDn(CursorX) - InvD(CursorX)

                                                If FlowDepth >= PRise(CursorX) Then
                                                    ' At or above the crown the full-bore area, rise
                                                    ' squared times 0.78525 per barrel, is used.
                                                    ArDn(CursorX) = PRise(CursorX) * PRise(CursorX) * 0.78525 * BaseNodeCount(CursorX)
                                                Else
                                                    ' Circular segment from depth: CenterOffset is
                                                    ' radius minus depth, HalfChord half the surface
                                                    ' width, ArchAngle the wetted central angle. Rise 2,
                                                    ' depth 1.5: offset -0.5 flips to 0.5, HalfChord
                                                    ' 0.866, angle about 4.19, area 0.5·(4.19 + 0.866) ≈
                                                    ' 2.53 per barrel.
                                                    CenterOffset = PRise(CursorX) * 0.5 - FlowDepth
                                                    HalfChord = ((PRise(CursorX) * 0.5) ^ 2 - CenterOffset * CenterOffset) ^ 0.5

                                                    Select Case CenterOffset
                                                        Case Is = 0
                                                            ArchAngle = PI
                                                        Case Is < 0
                                                            CenterOffset = CenterOffset * -1
                                                            ArchAngle = PI + 2 * Math.Atan(CenterOffset / HalfChord)
                                                        Case Else
                                                            ArchAngle = 2 * Math.Atan(HalfChord / CenterOffset)
                                                    End Select
                                                    ArDn(CursorX) = PRise(CursorX) * PRise(CursorX) * 0.125 * (ArchAngle - Math.Sin(ArchAngle))
                                                    ArDn(CursorX) = ArDn(CursorX) * BaseNodeCount(CursorX)
                                                End If

                                                VDn(CursorX) = QCh(CursorX) / ArDn(CursorX)
                                                HvDn(CursorX) = (VDn(CursorX) ^ 2) / (2 * Gravity)

                                                ' A type 8 downstream inlet with the same slope and
                                                ' rise passes the HGL straight through: these two
                                                ' lines set EgD and leave HgDn as it was.
                                                If Inltype(DnsLn(CursorX)) = 8 And (SLInv(DnsLn(CursorX)) = SLInv(CursorX)) And (PRise(DnsLn(CursorX)) = PRise(CursorX)) Then
                                                    EgD(CursorX) = HgDn(CursorX) + HvDn(CursorX)
                                                    HgDn(CursorX) = EgD(CursorX) - HvDn(CursorX)

                                                Else 'standard condition defaults

                                                    ' In AASHTO mode energy follows from the chosen HGL
                                                    ' and is raised to the downstream junction energy
                                                    ' only if more than 0.01·SiFeetFactor below it; then
                                                    ' a nonzero GetPipeHGL result replaces the HGL.
                                                    If UseAASHTO = True Then         '2021-04-07

                                                        EgD(CursorX) = HgDn(CursorX) + HvDn(CursorX)
                                                        If EgD(CursorX) + 0.01 * SiFeetFactor < EgJa(DnsLn(CursorX)) Then
                                                            EgD(CursorX) = EgJa(DnsLn(CursorX))
                                                            HgDn(CursorX) = EgD(CursorX) - HvDn(CursorX)
                                                            AreaCirc = GetPipeHGL(EgD(CursorX), CursorX)
                                                            If AreaCirc <> 0 Then HgDn(CursorX) = AreaCirc
                                                        End If


                                                    Else
                                                        ' Default method: energy is junction energy plus
                                                        ' exit loss, and a nonzero GetPipeHGL result for
                                                        ' that energy replaces the HGL; AreaCirc is only a
                                                        ' temporary here.
                                                        EgD(CursorX) = EgJa(DnsLn(CursorX)) + ExitQ * HvDn(CursorX)
                                                        HgDn(CursorX) = EgD(CursorX) - HvDn(CursorX)
                                                        AreaCirc = GetPipeHGL(EgD(CursorX), CursorX)
                                                        If AreaCirc <> 0 Then HgDn(CursorX) = AreaCirc
                                                    End If
                                                End If

                                                '2021-04-02
                                                If HgDn(CursorX) < InvD(CursorX) + NDepth(CursorX) Then HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)
                                                ' After every method the HGL is kept at or above
                                                ' both invert plus normal depth and invert plus
                                                ' critical depth.
                                                If HgDn(CursorX) < InvD(CursorX) + DischargeCoeff(CursorX) Then HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)

                                            End If
                                        End If


                                    Case Is = 1 'box
                                        ' Same box critical depth as in the outlet case,
                                        ' recomputed because DischargeCoeff may hold an older
                                        ' value from a previous pass.
                                        AreaCirc = (((QCh(CursorX) / BaseNodeCount(CursorX)) / PSpan(CursorX)) ^ 2)
                                        DischargeCoeff(CursorX) = (AreaCirc / Gravity) ^ 0.333
                                        If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)
                                        NormalDepthBox(CursorX)   ' includes Ndas
                                        Ndas = 0

                                        If EgJa(DnsLn(CursorX)) <= InvD(CursorX) + DischargeCoeff(CursorX) Or EgJa(DnsLn(CursorX)) <= InvD(CursorX) + NDepth(CursorX) Then
                                            If NDepth(CursorX) < DischargeCoeff(CursorX) Then
                                                HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                                            Else
                                                HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)
                                            End If
                                        Else
                                            If EgJa(DnsLn(CursorX)) > InvD(CursorX) + DischargeCoeff(CursorX) And EgJa(DnsLn(CursorX)) <= InvD(CursorX) + NDepth(CursorX) And NDepth(CursorX) > DischargeCoeff(CursorX) Then
                                                VDn(CursorX) = QCh(CursorX) / ArDn(CursorX)
                                                HvDn(CursorX) = (VDn(CursorX) ^ 2) / (2 * Gravity)
                                                HoldChangeDiv = EgJa(DnsLn(CursorX)) + ExitQ * HvDn(CursorX)
                                                EgD(CursorX) = InvD(CursorX) + NDepth(CursorX) + HvDn(CursorX)
                                                If HoldChangeDiv > EgD(CursorX) Then EgD(CursorX) = HoldChangeDiv
                                                HgDn(CursorX) = EgD(CursorX) - HvDn(CursorX)
                                            Else

                                                HgDn(CursorX) = EgJa(DnsLn(CursorX))
                                                FlowDepth = HgDn(CursorX) - InvD(CursorX)
                                                If FlowDepth >= PRise(CursorX) Then FlowDepth = PRise(CursorX)
                                                ArDn(CursorX) = PSpan(CursorX) * FlowDepth
                                                ArDn(CursorX) = ArDn(CursorX) * BaseNodeCount(CursorX)
                                            End If
                                        End If
                                        ' These lines recompute HgDn from the downstream energy
                                        ' whichever branch ran above, using the ArDn now held; the
                                        ' floors below then restore at least normal and critical
                                        ' depth, so the earlier choices matter only through those
                                        ' floors.
                                        VDn(CursorX) = QCh(CursorX) / ArDn(CursorX)
                                        HvDn(CursorX) = (VDn(CursorX) ^ 2) / (2 * Gravity)
                                        EgD(CursorX) = EgJa(DnsLn(CursorX)) + ExitQ * HvDn(CursorX)
                                        HgDn(CursorX) = EgD(CursorX) - HvDn(CursorX)

                                        If HgDn(CursorX) < InvD(CursorX) + NDepth(CursorX) Then HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)

                                        ' added 2021-12-08
                                        If HgDn(CursorX) < InvD(CursorX) + DischargeCoeff(CursorX) Then HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)

                                    Case Is = 2 'ellip
                                        FlowPerBarrel = QCh(CursorX) / BaseNodeCount(CursorX)
                                        CriticalDepthTerm = ((FlowPerBarrel ^ 2) / Gravity)
                                        T = ((CriticalDepthTerm / (PRise(CursorX) ^ 2)) ^ (1 / 4))
                                        DischargeCoeff(CursorX) = 0.84 * PSpan(CursorX) ^ (0.22) * T
                                        If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)
                                        For n = 1 To 20
                                            If ((n * 0.05) * PRise(CursorX)) >= DischargeCoeff(CursorX) Then
                                                DischargeCoeff(CursorX) = ((n * 0.05) * PRise(CursorX))
                                                Exit For
                                            End If
                                        Next

                                        ' Full ellipse area and perimeter, times barrels, feed
                                        ' both the normal-depth search and the full-depth
                                        ' tailwater area.
                                        AreaFull = PI * PRise(CursorX) * PSpan(CursorX) * 0.25 * BaseNodeCount(CursorX)
                                        WpFull = PI * (PRise(CursorX) + PSpan(CursorX)) / 2
                                        WpFull = WpFull * BaseNodeCount(CursorX)
                                        HrFull = AreaFull / WpFull

                                        If SLInv(CursorX) > 0 Then
                                            ' Check is per-barrel Q·n/(ManningCoefficient·√S); the
                                            ' loop steps depth by 5% of rise, takes area as
                                            ' AreaEllip(n) times full area and stops at the first
                                            ' area reaching Check, else ends at the full rise.
                                            ' Zero or adverse slope uses the full area.
                                            Check = (FlowPerBarrel * ManningN(CursorX)) / (ManningCoefficient * SLInv(CursorX) ^ 0.5)
                                        Else
                                            Check = AreaFull
                                        End If

                                        For n = 1 To 20
                                            NDepth(CursorX) = n * 0.05 * PRise(CursorX)
                                            ArDn(CursorX) = AreaEllip(n) * AreaFull
                                            If ArDn(CursorX) >= Check Then
                                                Exit For
                                            End If
                                        Next

                                        If EgJa(DnsLn(CursorX)) <= InvD(CursorX) + DischargeCoeff(CursorX) Or EgJa(DnsLn(CursorX)) <= InvD(CursorX) + NDepth(CursorX) Then
                                            If NDepth(CursorX) < DischargeCoeff(CursorX) Then
                                                HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                                            Else
                                                HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)
                                            End If
                                        Else
                                            If EgJa(DnsLn(CursorX)) > InvD(CursorX) + DischargeCoeff(CursorX) And EgJa(DnsLn(CursorX)) <= InvD(CursorX) + NDepth(CursorX) And NDepth(CursorX) > DischargeCoeff(CursorX) Then
                                                VDn(CursorX) = QCh(CursorX) / ArDn(CursorX)
                                                HvDn(CursorX) = (VDn(CursorX) ^ 2) / (2 * Gravity)
                                                HoldChangeDiv = EgJa(DnsLn(CursorX)) + ExitQ * HvDn(CursorX)
                                                EgD(CursorX) = InvD(CursorX) + NDepth(CursorX) + HvDn(CursorX)
                                                If HoldChangeDiv > EgD(CursorX) Then EgD(CursorX) = HoldChangeDiv
                                                HgDn(CursorX) = EgD(CursorX) - HvDn(CursorX)
                                            Else

                                                ' Tailwater area is the full area at or above the
                                                ' crown, otherwise the AreaEllip fraction at the
                                                ' depth rounded up to the next 5% step: rise 4 and
                                                ' depth 1.3 use n = 7.
                                                HgDn(CursorX) = EgJa(DnsLn(CursorX))
                                                FlowDepth = HgDn(CursorX) - InvD(CursorX)
                                                If FlowDepth >= PRise(CursorX) Then
                                                    ArDn(CursorX) = AreaFull
                                                Else
                                                    For n = 1 To 20
                                                        If ((n * 0.05) * PRise(CursorX)) >= FlowDepth Then
                                                            ArDn(CursorX) = AreaEllip(n) * AreaFull
                                                            Exit For
                                                        End If
                                                    Next
                                                End If

                                                VDn(CursorX) = QCh(CursorX) / ArDn(CursorX)
                                                HvDn(CursorX) = (VDn(CursorX) ^ 2) / (2 * Gravity)
                                                EgD(CursorX) = EgJa(DnsLn(CursorX)) + ExitQ * HvDn(CursorX)
                                                HgDn(CursorX) = EgD(CursorX) - HvDn(CursorX)
                                                If HgDn(CursorX) < InvD(CursorX) + NDepth(CursorX) Then HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)

                                                ' added 2021-12-08
                                                If HgDn(CursorX) < InvD(CursorX) + DischargeCoeff(CursorX) Then HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)

                                            End If
                                        End If

                                    Case Is = 4
                                        CriticalArch(CursorX)
                                        If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)
                                        NormalDepthArch(CursorX)
                                        ' Arch follows the same selection rules as the circular
                                        ' and box cases, with ArchArea giving the partial
                                        ' tailwater area.
                                        If EgJa(DnsLn(CursorX)) <= InvD(CursorX) + DischargeCoeff(CursorX) Or EgJa(DnsLn(CursorX)) <= InvD(CursorX) + NDepth(CursorX) Then
                                            If NDepth(CursorX) < DischargeCoeff(CursorX) Then
                                                HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                                            Else
                                                HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)
                                            End If
                                        Else
                                            If EgJa(DnsLn(CursorX)) > InvD(CursorX) + DischargeCoeff(CursorX) And EgJa(DnsLn(CursorX)) <= InvD(CursorX) + NDepth(CursorX) And NDepth(CursorX) > DischargeCoeff(CursorX) Then
                                                VDn(CursorX) = QCh(CursorX) / ArDn(CursorX)
                                                HvDn(CursorX) = (VDn(CursorX) ^ 2) / (2 * Gravity)
                                                HoldChangeDiv = EgJa(DnsLn(CursorX)) + ExitQ * HvDn(CursorX)
                                                EgD(CursorX) = InvD(CursorX) + NDepth(CursorX) + HvDn(CursorX)
                                                If HoldChangeDiv > EgD(CursorX) Then EgD(CursorX) = HoldChangeDiv
                                                HgDn(CursorX) = EgD(CursorX) - HvDn(CursorX)
                                            Else
                                                ' Full arch area is half an ellipse with twice the
                                                ' rise and the given span, times barrels.
                                                AreaFull = PI * PRise(CursorX) * 2 * PSpan(CursorX) * 0.25 * BaseNodeCount(CursorX) * 0.5
                                                HgDn(CursorX) = EgJa(DnsLn(CursorX))
                                                FlowDepth = HgDn(CursorX) - InvD(CursorX)
                                                If FlowDepth >= PRise(CursorX) Then
                                                    ArDn(CursorX) = AreaFull
                                                Else
                                                    ArDn(CursorX) = ArchArea(CursorX, FlowDepth)
                                                End If
                                                VDn(CursorX) = QCh(CursorX) / ArDn(CursorX)
                                                HvDn(CursorX) = (VDn(CursorX) ^ 2) / (2 * Gravity)
                                                EgD(CursorX) = EgJa(DnsLn(CursorX)) + ExitQ * HvDn(CursorX)
                                                HgDn(CursorX) = EgD(CursorX) - HvDn(CursorX)
                                                If HgDn(CursorX) < InvD(CursorX) + NDepth(CursorX) Then HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)
                                                If HgDn(CursorX) < InvD(CursorX) + DischargeCoeff(CursorX) Then HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                                            End If
                                        End If
                                End Select
                            End If
                        Else
                            ' jump condition

                            Select Case LType(CursorX)
                                ' Free outlet: HgDn is invert plus the larger of normal and
                                ' critical depth, the same rule as the low-tailwater branches.
                                Case Is = 0
                                    CriticalDepth(CursorX)
                                    NormalDepth(CursorX)
                                    If NDepth(CursorX) < DischargeCoeff(CursorX) Then
                                        HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                                    Else
                                        HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)
                                    End If

                                Case Is = 1
                                    AreaCirc = (((QCh(CursorX) / BaseNodeCount(CursorX)) / PSpan(CursorX)) ^ 2)
                                    DischargeCoeff(CursorX) = (AreaCirc / Gravity) ^ 0.333
                                    If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)
                                    NormalDepthBox(CursorX)   ' includes Ndas
                                    Ndas = 0
                                    If NDepth(CursorX) < DischargeCoeff(CursorX) Then
                                        HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                                    Else
                                        HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)
                                    End If

                                Case Is = 2
                                    FlowPerBarrel = QCh(CursorX) / BaseNodeCount(CursorX)
                                    CriticalDepthTerm = ((FlowPerBarrel ^ 2) / Gravity)
                                    T = ((CriticalDepthTerm / (PRise(CursorX) ^ 2)) ^ (1 / 4))
                                    DischargeCoeff(CursorX) = 0.84 * PSpan(CursorX) ^ (0.22) * T
                                    If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)
                                    For n = 1 To 20
                                        If ((n * 0.05) * PRise(CursorX)) >= DischargeCoeff(CursorX) Then
                                            DischargeCoeff(CursorX) = ((n * 0.05) * PRise(CursorX))
                                            Exit For
                                        End If
                                    Next

                                    AreaFull = PI * PRise(CursorX) * PSpan(CursorX) * 0.25 * BaseNodeCount(CursorX)
                                    WpFull = PI * (PRise(CursorX) + PSpan(CursorX)) / 2
                                    WpFull = WpFull * BaseNodeCount(CursorX)
                                    HrFull = AreaFull / WpFull

                                    If SLInv(CursorX) > 0 Then
                                        Check = (FlowPerBarrel * ManningN(CursorX)) / (ManningCoefficient * SLInv(CursorX) ^ 0.5)
                                    Else
                                        Check = AreaFull
                                    End If

                                    For n = 1 To 20
                                        NDepth(CursorX) = n * 0.05 * PRise(CursorX)
                                        ArDn(CursorX) = AreaEllip(n) * AreaFull
                                        If ArDn(CursorX) >= Check Then
                                            Exit For
                                        End If
                                    Next

                                    ' Ellipse normal depth comes from the same 5% stepping as
                                    ' above, then the larger of normal and critical depth is used.
                                    HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)
                                    If DischargeCoeff(CursorX) > NDepth(CursorX) Then HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)

                                Case Is = 4
                                    CriticalArch(CursorX)
                                    NormalDepthArch(CursorX)
                                    If NDepth(CursorX) < DischargeCoeff(CursorX) Then
                                        HgDn(CursorX) = InvD(CursorX) + DischargeCoeff(CursorX)
                                    Else
                                        HgDn(CursorX) = InvD(CursorX) + NDepth(CursorX)
                                    End If
                            End Select
                        End If
                    End If

                End If 'no DOWNSTREAM LINE END ***************************************************************************************


                ' Upstream end by shape. Only the circular case is computed inline; the code after
                ' this Select reads HgUp, HvUp and DepU for every shape, and for non-circular
                ' shapes this method does not set them.
                Select Case LType(CursorX)

                    Case Is = 0 'CIRCULAR PIPE ***********************************************************************************************    CIRCULAR PIPE

                        CriticalDepth(CursorX)

                        ' Downstream state: area from HgDn, then hydraulic radius from the wetted
                        ' angle, Manning friction slope, velocity head, and depth capped at the
                        ' rise.
                        FlowDepth = HgDn(CursorX) - InvD(CursorX)


                        If FlowDepth >= PRise(CursorX) Then                                                                              'DOWNSTREAM  LINE
                            ArDn(CursorX) = PRise(CursorX) * PRise(CursorX) * 0.78525 * BaseNodeCount(CursorX)
                            ArchAngle = (2 * PI)
                        Else
                            CenterOffset = PRise(CursorX) * 0.5 - FlowDepth
                            HalfChord = ((PRise(CursorX) * 0.5) ^ 2 - CenterOffset * CenterOffset) ^ 0.5

                            Select Case CenterOffset
                                Case Is = 0
                                    ArchAngle = PI
                                Case Is < 0
                                    CenterOffset = CenterOffset * -1
                                    ArchAngle = PI + 2 * Math.Atan(CenterOffset / HalfChord)
                                Case Else
                                    ArchAngle = 2 * Math.Atan(HalfChord / CenterOffset)
                            End Select
                            ArDn(CursorX) = PRise(CursorX) * PRise(CursorX) * 0.125 * (ArchAngle - Math.Sin(ArchAngle))
                            ArDn(CursorX) = ArDn(CursorX) * BaseNodeCount(CursorX)
                        End If


                        ' R = rise/4·(1 − sin θ/θ); both θ = π and θ = 2π give rise/4.
                        HydraulicRadiusDown = PRise(CursorX) * 0.25 * (1 - Math.Sin(ArchAngle) / ArchAngle)
                        VDn(CursorX) = QCh(CursorX) / ArDn(CursorX)
                        ' Friction slope is (Q·n / (ManningCoefficient·A·R^0.667)) squared, the
                        ' Manning equation solved for slope over all barrels together.
                        SeDn(CursorX) = (QCh(CursorX) * ManningN(CursorX) / (ManningCoefficient * ArDn(CursorX) * HydraulicRadiusDown ^ 0.667))
                        SeDn(CursorX) = SeDn(CursorX) * SeDn(CursorX)
                        HvDn(CursorX) = (VDn(CursorX) * VDn(CursorX)) / (2 * Gravity)
                        DepD(CursorX) = HgDn(CursorX) - InvD(CursorX)                                                                     'DOWNSTREAM  LINE
                        If DepD(CursorX) > PRise(CursorX) Then DepD(CursorX) = PRise(CursorX)                                                      'DOWNSTREAM  LINE

                        ' Search state: TLess keeps the angle with the smallest mismatch so far,
                        ' BestDifference that mismatch, and FinishIndex marks the single
                        ' re-evaluation at TLess.
                        FinishIndex = 0
                        TLess = 0
                        BestDifference = 10000000


                        ' Downstream HGL above the upstream crown means full flow: mode 1 starts
                        ' at a full angle with HgUp = HgDn and goes straight to the energy
                        ' balance. Otherwise mode 0 sweeps upward from CriticalAngle as left after
                        ' the CriticalDepth call above.
                        If HgDn(CursorX) >= PRise(CursorX) + InvU(CursorX) Then
                            SearchMode = 1 : ArchAngle = (2 * PI) : HgUp(CursorX) = HgDn(CursorX)
                            GoTo tx2
                        Else
                            SearchMode = 0 : ArchAngle = CriticalAngle
                            GoTo tx3
                        End If

txLoop0:
                        ' Each step adds 0.01 rad and converts the angle to depth by rise/2·(1 −
                        ' cos θ/2): θ = π gives half the rise, 2π the full rise.
                        ArchAngle = ArchAngle + 0.01
txLoop1:
                        bb = 355
                        FlowDepth = PRise(CursorX) * 0.5 * (1 - Math.Cos(ArchAngle * 0.5))
                        HgUp(CursorX) = FlowDepth + InvU(CursorX)
tx2:

                        bb = 370
                        ' Upstream area, hydraulic radius, friction slope and velocity head for
                        ' the trial angle, mirroring the downstream computation.
                        ArUp(CursorX) = PRise(CursorX) * PRise(CursorX) * 0.125 * (ArchAngle - Math.Sin(ArchAngle))
                        ArUp(CursorX) = ArUp(CursorX) * BaseNodeCount(CursorX)
                        HydraulicRadiusUp = PRise(CursorX) * 0.25 * (1 - Math.Sin(ArchAngle) / ArchAngle)
                        VUp(CursorX) = QCh(CursorX) / ArUp(CursorX)
                        SeUp(CursorX) = (QCh(CursorX) * ManningN(CursorX) / (ManningCoefficient * ArUp(CursorX) * HydraulicRadiusUp ^ 0.667))
                        SeUp(CursorX) = SeUp(CursorX) * SeUp(CursorX)
                        HvUp(CursorX) = (VUp(CursorX) * VUp(CursorX)) / (2 * Gravity)

                        Seav = (SeUp(CursorX) + SeDn(CursorX)) / 2 '             Average Slope Between Nodes
                        ' Invert slope is refreshed from the inverts and reach length on every
                        ' trial; the capacity loop later reads it.
                        SLInv(CursorX) = (InvU(CursorX) - InvD(CursorX)) / ReachLengths(CursorX)

                        ' Energy balance target: downstream HGL plus downstream velocity head plus
                        ' reach length times the average friction slope, minus upstream velocity
                        ' head. A trial is good when HgUp matches DesignDepth22.
                        DesignDepth22 = ReachLengths(CursorX) * Seav + HgDn(CursorX) + HvDn(CursorX) - HvUp(CursorX)
                        ' Arriving here at CriticalAngle follows the TSet fallback and ends the
                        ' search with HgUp at critical depth.
                        If ArchAngle = CriticalAngle Then GoTo Tcontinue
                        ' After the sweep the best angle is accepted when its mismatch is under g;
                        ' otherwise Tfinal retries the pipe as full.
                        If Math.Abs(HgUp(CursorX) - DesignDepth22) < g And FinishIndex = 1 Then GoTo Tcontinue
                        If FinishIndex = 1 Then GoTo Tfinal


TXClose:
                        ' Keeps the closest trial; the first trial always replaces the 10000000
                        ' start value.
                        CurrentDifference = Math.Abs(DesignDepth22 - HgUp(CursorX))
                        If CurrentDifference < BestDifference Then
                            BestDifference = CurrentDifference
                            TLess = ArchAngle
                        End If

                        If SearchMode = 1 Then GoTo TSet
tx3:
                        ' Mode 0 keeps sweeping until the angle passes 6.28, just under a full
                        ' circle, then re-evaluates once at TLess.
                        If ArchAngle <= 6.28 Then GoTo txLoop0
                        FinishIndex = 1
                        ArchAngle = TLess
                        GoTo txLoop1
' Full-pipe result: HgUp takes the target directly. If that is below the upstream crown or the
' downstream HGL, full flow is rejected and the pipe falls back to the critical angle.
TSet:
                        bb = 420
                        HgUp(CursorX) = DesignDepth22

                        If DesignDepth22 < InvU(CursorX) + PRise(CursorX) Or DesignDepth22 < HgDn(CursorX) Then ArchAngle = CriticalAngle : GoTo txLoop1
                        GoTo Tcontinue
' No partial angle balanced within g, so the full-pipe case is tried with HgUp starting at the
' upstream crown.
Tfinal:

                        bb = 421
                        ArchAngle = (2 * PI) : SearchMode = 1
                        HgUp(CursorX) = InvU(CursorX) + PRise(CursorX)
                        FinishIndex = 0
                        GoTo tx2

Tcontinue:
                        bb = 424
                        CurrentDifference = 0
                        FinishIndex = 0
                        TLess = 0
                        ' DepU is not capped here; the cap to the rise after the Select applies to
                        ' every shape.
                        DepU(CursorX) = HgUp(CursorX) - InvU(CursorX)

                    Case Is = 1 'BOX **************************************************************************************************  BOX                  

                        ' Box critical depth is refreshed before BoxCalc, by the same formula as
                        ' the downstream cases.
                        AreaCirc = (((QCh(CursorX) / BaseNodeCount(CursorX)) / PSpan(CursorX)) ^ 2)
                        DischargeCoeff(CursorX) = (AreaCirc / Gravity) ^ 0.333
                        If DischargeCoeff(CursorX) > PRise(CursorX) Then DischargeCoeff(CursorX) = PRise(CursorX)
                        BoxCalc(CursorX)

                    Case Is = 2 'Ellip *******************************************************************************************    Ellipse

                        EllipCalc(CursorX)

                    Case Is = 3 'Irr. Chan *************************************************************************************   IRREGULAR CHANNEL (Was Trap Chan)

                        ChannelCalc(CursorX)

                        ' ChannelCalc reports failure through ErrorCalcStop; leaving here skips
                        ' the remaining lines and passes.
                        If ErrorCalcStop = True Then Exit Sub 'bailed during ChannelCalc

                    Case Is = 4 'Arch
                        CriticalArch(CursorX)
                        ArchCalc(CursorX)
                End Select

                If DepU(CursorX) > PRise(CursorX) Then DepU(CursorX) = PRise(CursorX)


                ' Energy at both ends is HGL plus velocity head; the junction values below start
                ' from EgU and HgUp.
                EgD(CursorX) = HgDn(CursorX) + HvDn(CursorX)
                EgU(CursorX) = HgUp(CursorX) + HvUp(CursorX)


                ' Losses apply only when not suppressed and not a channel, and then when upstream
                ' depth, truncated to three decimals, exceeds critical depth, or for inlet type 7
                ' or AASHTO mode. Depth 1.2349 against dc 1.2341 both truncate to 1.234, so no
                ' loss.
                If SuppressJL = False And LType(CursorX) <> 3 Then '2021-07-01       standards as of 2021-01-xx
                    If Fix(DepU(CursorX) * 1000) / 1000 > Fix(DischargeCoeff(CursorX) * 1000) / 1000 Or Inltype(CursorX) = 7 Or UseAASHTO = True Then
                        ' Inlet types below 7 get their junction values from the AASHTO or HEC22
                        ' junction loss routine.
                        If Inltype(CursorX) < 7 Then
                            If UseAASHTO = True Then
                                AASHTOJncLoss(CursorX)
                            Else
                                HEC22JncLoss(CursorX)
                            End If

                        ElseIf Inltype(CursorX) = 7 Then

                            ' Type 7 adds 0.3·HvUp under AASHTO, also stored in AASHTOLoss.Ho, or
                            ' GeteLoss·HvUp otherwise; HvUp 0.5 gives 0.15 under AASHTO. The
                            ' junction HGL is that raised energy less HvUp.
                            Dim HGLLoss As Single = 0
                            If UseAASHTO = True Then
                                HGLLoss = 0.3 * HvUp(CursorX)
                                AASHTOLoss(CursorX).Ho = HGLLoss
                            Else
                                HGLLoss = GeteLoss(CursorX) * HvUp(CursorX)
                                AASHTOLoss(CursorX).Ho = 0
                            End If

                            EgJ(CursorX) = EgU(CursorX) + HGLLoss
                            EgJa(CursorX) = EgJ(CursorX)
                            HgJ(CursorX) = EgJ(CursorX) - HvUp(CursorX)
                            HgJa(CursorX) = HgJ(CursorX)
                            InlControl(CursorX) = False
                            If ICCheck = True Then ComputeInletControl(CursorX)
                        ElseIf Inltype(CursorX) = 8 Then
                            ' A type 8 line that some diversion names as its mate uses the regular
                            ' junction routine instead of the bend loss below.
                            Dim IsDivPresent As Boolean = False
                            For L = 1 To LastLineNo
                                If IsDiversion(L) And DivMateLine(L) = CursorX Then
                                    IsDivPresent = True
                                    Exit For
                                End If
                            Next

                            If IsDivPresent Then
                                If UseAASHTO = True Then
                                    AASHTOJncLoss(CursorX)
                                Else
                                    HEC22JncLoss(CursorX)
                                End If
                            Else
                                Dim PipeDropAngle As Single = 0
                                Dim eLoss As Single
                                ' Bend loss is 0.0033 per degree of the largest absolute Ang among
                                ' higher-numbered lines draining here, times HvUp: 45 gives
                                ' 0.1485·HvUp; with no such line the loss is zero.
                                For L = CursorX + 1 To LastLineNo
                                    If DnsLn(L) = CursorX And (Math.Abs(Ang(L)) > PipeDropAngle) Then
                                        PipeDropAngle = Math.Abs(Ang(L))
                                    End If
                                Next
                                eLoss = 0.0033 * Math.Abs(PipeDropAngle) * HvUp(CursorX)
                                EgJ(CursorX) = EgU(CursorX) + eLoss
                                EgJa(CursorX) = EgJ(CursorX)
                                HgJ(CursorX) = EgJ(CursorX) - HvUp(CursorX)
                                HgJa(CursorX) = HgJ(CursorX)
                            End If
                        End If
                    Else
                        ' No loss added: junction energy and HGL equal the upstream end.
                        EgJ(CursorX) = EgU(CursorX)
                        EgJa(CursorX) = EgU(CursorX)
                        HgJ(CursorX) = HgUp(CursorX)
                        HgJa(CursorX) = HgUp(CursorX)
                    End If
                Else
                    ' Same passthrough for channels and when losses are suppressed; inlet control
                    ' is still checked for type 7 when ICCheck is set.
                    EgJ(CursorX) = EgU(CursorX)
                    EgJa(CursorX) = EgU(CursorX)
                    HgJ(CursorX) = HgUp(CursorX)
                    HgJa(CursorX) = HgUp(CursorX)
                    If Inltype(CursorX) = 7 And ICCheck = True Then
                        InlControl(CursorX) = False
                        ComputeInletControl(CursorX)
                    End If
                End If
            Else    ' no incoming Q to X line

                ' Without flow the HGL and energy lie on the inverts and every hydraulic output is
                ' zeroed, so a line upstream reading this line's EgJa sees this line's upstream
                ' invert.
                HgDn(CursorX) = InvD(CursorX)
                HgUp(CursorX) = InvU(CursorX)
                HvDn(CursorX) = 0
                HvUp(CursorX) = 0
                HgJ(CursorX) = HgUp(CursorX)
                HgJa(CursorX) = HgUp(CursorX)
                EgD(CursorX) = HgDn(CursorX)
                EgU(CursorX) = HgUp(CursorX)
                EgJ(CursorX) = HgUp(CursorX)
                EgJa(CursorX) = HgUp(CursorX)
                SeDn(CursorX) = 0              'Zero out these inputs so outputs are not in line table
                SeUp(CursorX) = 0              '   "
                ArDn(CursorX) = 0
                ArUp(CursorX) = 0
                DepD(CursorX) = 0
                DepU(CursorX) = 0
                DischargeCoeff(CursorX) = 0
                NDepth(CursorX) = 0
                NDepthVel(CursorX) = 0
                HgJ2(CursorX) = 0
                HgJ1(CursorX) = 0
                JmpLoc(CursorX) = 0
                JmpLen(CursorX) = 0
                Jump(CursorX) = False
            End If

            ' During the weir loop the line has just been recomputed with less flow; this returns
            ' into the loop to test convergence instead of starting another weir search.
            If WeirCalcAlready = True Then GoTo LineFinished

            'NonZero FlowCap
            If Inltype(CursorX) = 7 And WeirOvertop(CursorX) = 1 And WeirLen(CursorX) > 0 And HgJa(CursorX) > WeirElev(CursorX) + 0.01 * SiFeetFactor Then

                ' Weir overtopping: the trial level starts at the crest and rises 0.001 per step,
                ' scaled by SiFeetFactor in metric. Each step diverts Qby =
                ' ComboWeirCoefficient·WeirLen·head^1.5 from the saved flow, and GoTo StartLine
                ' recomputes this whole line with the reduced QCh.
                WeirCalcAlready = True
                Dim NewHgJa, Increment, Qsave1 As Single
                NewHgJa = WeirElev(CursorX)
                Increment = 0.001
                If GoMetric = True Then Increment = Increment * SiFeetFactor

                Qsave1 = QCh(CursorX)
                ' Stops once the trial level reaches the recomputed HgJa or comes within
                ' 0.01·SiFeetFactor of it. With WeirLen 10 and head 0.1, the diverted flow is
                ' ComboWeirCoefficient·10·0.0316.
                Do Until NewHgJa >= HgJa(CursorX) Or Math.Abs(NewHgJa - HgJa(CursorX)) <= 0.01 * SiFeetFactor
                    NewHgJa = NewHgJa + Increment
                    Qby(CursorX) = ComboWeirCoefficient * WeirLen(CursorX) * (NewHgJa - WeirElev(CursorX)) ^ 1.5
                    QCh(CursorX) = Qsave1 - Qby(CursorX)
                    Qc(CursorX) = QCh(CursorX)
                    GoTo StartLine
LineFinished:
                    bb = 500
                    If ErrorCalcStop = True Then NewHgJa = HgJa(CursorX) : Exit Do
                Loop

                WeirCalcAlready = False
                ' On a calculation error the original flow comes back and the bypass, gutter and
                ' inlet outputs are cleared.
                If ErrorCalcStop = True Then QCh(CursorX) = Qsave1 : Qc(CursorX) = 0 : Qby(CursorX) = 0 : GutterDepth(CursorX) = 0 : InletDepth(CursorX) = 0 : GutterSpread(CursorX) = 0 : InletSpread(CursorX) = 0 : GoTo ExitNonZeroFCage
                ' On success the reduced flow stands, and gutter and inlet depth and spread report
                ' the head over the crest and the weir length.
                QCh(CursorX) = Qc(CursorX)
                GutterDepth(CursorX) = HgJa(CursorX) - WeirElev(CursorX)
                InletDepth(CursorX) = GutterDepth(CursorX)
                GutterSpread(CursorX) = WeirLen(CursorX)
                InletSpread(CursorX) = GutterSpread(CursorX)

ExitNonZeroFCage:
            End If


        Next CursorX

        ' second calculation for all flow changes
        If Cap = 2 And Syst < 3 Then
            ' With Cap = 2, FlowCalc recomputes flows and the whole pass restarts; starting from
            ' Syst = 1 this gives three passes at most.
            Syst = Syst + 1
            FlowCalc()
            If ErrorCalcStop = True Then Exit Sub
            GoTo loop1
        Else

            ' code to 'iterate' on ForceFlow depths until parent and divergence lines converge and result is good

            If StoreUpperLink > 0 And StoreUpperLink <= LastLineNo And DoneDiv = False Then ' 2023-02-01
                Dim DepthDiff As Single
                ' Balancing compares the junction HGLs of the first diversion line and its mate;
                ' within 0.075·SiFeetFactor it ends, else DivRatio rises 0.01 when the diversion
                ' line is higher and falls 0.01 otherwise.
                DepthDiff = HgJa(StoreUpperLink) - HgJa(DivMateLine(StoreUpperLink))

                If Math.Abs(DepthDiff) > 0.075 * SiFeetFactor Then


                    Dim Que1 As Single
                    Dim QueSave1 As Single

                    Que1 = DepthDiff

                    If Que1 > 0 Then
                        DivRatio = DivRatio + 0.01
                    Else
                        DivRatio = DivRatio - 0.01
                    End If

                    ' Que is the newest ratio and QueSave1 the one two steps back. A return to
                    ' within 0.01 of that older value, as in 0.50, 0.51, 0.50, stops the
                    ' oscillation; the zero start values keep the first rounds going.
                    QueSave1 = QueSave
                    QueSave = Que
                    Que = DivRatio


                    Dim HGDiff As Single = Math.Abs(QueSave1 - Que)

                    ' An in-range ratio that is still moving reruns FlowCalc and restarts at pass
                    ' 1.
                    If DivRatio <= 1 And DivRatio > 0 And Math.Abs(QueSave1 - Que) > 0.01 Then                         'equal Qs at Invert of parent and divergence line junction

                        FlowCalc()
                        Syst = 1 'reBegin iterations on DisConvey 
                        GoTo loop1


                    Else 'divratio is zero, test for negative or excessive divratios

                        ' A ratio pushed below 0 or above 1 is clamped and DoneDiv set, so one
                        ' last FlowCalc pass runs and then skips balancing; an in-range ratio that
                        ' stopped moving, or exactly 0, ends here with no rerun.
                        If DivRatio < 0 Then DivRatio = 0 : DoneDiv = True Else If DivRatio > 1 Then DivRatio = 1 : DoneDiv = True
                        If DoneDiv = False Then GoTo IterationCalcDone
                        FlowCalc()
                        Syst = 1 'reBegin iterations on DisConvey 
                        GoTo loop1

                    End If
                Else
                    GoTo IterationCalcDone
                End If
            End If
        End If


        'fallout here for parent/divline convergance
IterationCalcDone:
        ' Cleared so the next call to Calc can balance again.
        DoneDiv = False

        ' rest of code again affects all lines - going to parent div line first...


        For CursorX = FirstActiveCalcLine To LastActiveCalcLine    ' step 1   x = line counter


            ' Full-flow Manning capacity per shape, zero for flat or adverse slope, times the
            ' barrel count for every shape except the channel.
            If LType(CursorX) = 0 Then

                If SLInv(CursorX) > 0 Then
                    ' Circular capacity is rise^2.667·√S divided by n and by ManholeDiameter,
                    ' which serves only as a divisor here.
                    QCap(CursorX) = (PRise(CursorX) ^ 2.667) * (SLInv(CursorX) ^ (1 / 2)) / (ManningN(CursorX) * ManholeDiameter)
                Else
                    QCap(CursorX) = 0
                End If

                QCap(CursorX) = QCap(CursorX) * BaseNodeCount(CursorX)

                ' Depth at mid-reach is mean HGL minus mean invert: inverts 100 and 102 with HGLs
                ' 101.5 and 103.1 give 102.3 − 101 = 1.3; Area then uses the same segment geometry
                ' as before.
                Const12 = InvD(CursorX) + (InvU(CursorX) - InvD(CursorX)) * 0.5               ' invert middle
                Const34 = HgDn(CursorX) + (HgUp(CursorX) - HgDn(CursorX)) * 0.5               ' midpoint /2

                FlowDepth = Const34 - Const12 '           = depth to midpoint

                If FlowDepth >= PRise(CursorX) Then
                    Area = PRise(CursorX) * PRise(CursorX) * 0.78525
                    ArchAngle = (2 * PI)
                Else
                    CenterOffset = PRise(CursorX) * 0.5 - FlowDepth
                    HalfChord = ((PRise(CursorX) * 0.5) ^ 2 - CenterOffset * CenterOffset) ^ 0.5
                    Select Case CenterOffset
                        Case Is = 0
                            ArchAngle = PI
                        Case Is < 0
                            CenterOffset = CenterOffset * -1
                            ArchAngle = PI + 2 * Math.Atan(CenterOffset / HalfChord)
                        Case Else
                            ArchAngle = 2 * Math.Atan(HalfChord / CenterOffset)
                    End Select


                    Area = PRise(CursorX) * PRise(CursorX) * 0.125 * (ArchAngle - Math.Sin(ArchAngle))
                End If

                Area = Area * BaseNodeCount(CursorX)

            ElseIf LType(CursorX) = 1 Then 'BOX

                If SLInv(CursorX) > 0 Then
                    ' Box capacity uses area rise·span and hydraulic radius area over the full
                    ' perimeter of one barrel.
                    QCap(CursorX) = ((ManningCoefficient * (PRise(CursorX) * PSpan(CursorX)) * ((PRise(CursorX) * PSpan(CursorX) / (2 * PRise(CursorX) + 2 * PSpan(CursorX))) ^ 0.667) * SLInv(CursorX) ^ (1 / 2)) / ManningN(CursorX))
                Else
                    QCap(CursorX) = 0
                End If

                QCap(CursorX) = QCap(CursorX) * BaseNodeCount(CursorX)

            ElseIf LType(CursorX) = 2 Then 'ELLIP

                AreaFull = PI * 0.25 * PRise(CursorX) * PSpan(CursorX)
                WpFull = PI * (PRise(CursorX) + PSpan(CursorX)) / 2
                HrFull = AreaFull / WpFull

                If SLInv(CursorX) > 0 Then
                    QCap(CursorX) = ManningCoefficient * AreaFull * (HrFull ^ 0.667) * SLInv(CursorX) ^ (1 / 2) / ManningN(CursorX)
                Else
                    QCap(CursorX) = 0
                End If

                QCap(CursorX) = QCap(CursorX) * BaseNodeCount(CursorX)
            ElseIf LType(CursorX) = 3 Then    'Trap chan

                AreaFull = ChArea(PRise(CursorX), CursorX)

                ' Zero InSx gives vertical sides; zero bottom width gives a triangle; otherwise
                ' bottom width plus two sloped sides of length rise·√(1+InSx²).
                If InSx(CursorX) = 0 Then
                    WpFull = PSpan(CursorX) + 2 * PRise(CursorX)
                ElseIf PSpan(CursorX) = 0 Then    '2021-11-01
                    WpFull = 2 * PRise(CursorX) * (1 + InSx(CursorX) ^ 2) ^ (0.5)
                Else
                    WpFull = PSpan(CursorX) + 2 * PRise(CursorX) * (1 + InSx(CursorX) ^ 2) ^ (0.5)
                End If

                HrFull = AreaFull / WpFull

                If SLInv(CursorX) > 0 Then
                    QCap(CursorX) = ManningCoefficient * AreaFull * (HrFull ^ 0.667) * SLInv(CursorX) ^ (1 / 2) / ManningN(CursorX)
                Else
                    QCap(CursorX) = 0
                End If
            ElseIf LType(CursorX) = 4 Then 'Arch
                ' Arch capacity uses the same half-ellipse area and perimeter as the downstream
                ' full-flow case.
                AreaFull = PI * 0.25 * PRise(CursorX) * 2 * PSpan(CursorX) * 0.5
                WpFull = PI * (PRise(CursorX) * 2 + PSpan(CursorX)) / 2 * 0.5
                WpFull = WpFull + PSpan(CursorX)
                HrFull = AreaFull / WpFull

                If SLInv(CursorX) > 0 Then
                    QCap(CursorX) = ManningCoefficient * AreaFull * (HrFull ^ 0.667) * SLInv(CursorX) ^ (1 / 2) / ManningN(CursorX)
                Else
                    QCap(CursorX) = 0
                End If

                QCap(CursorX) = QCap(CursorX) * BaseNodeCount(CursorX)
            End If

            ' Runs for every line after its capacity is set, whatever its flow.
            GetNormalDepVel(CursorX)

        Next CursorX

        ' Optional pass over circular, box and channel lines only. It picks lines whose upstream
        ' HGL is within 0.01·SiFeetFactor of invert plus critical while the downstream depth is
        ' more than 0.001 above critical. It also picks circular lines whose downstream depth is
        ' at critical with 0 < normal < critical.
        If ComputeSuper = True Then

            For CursorX = FirstActiveCalcLine To LastActiveCalcLine  ' step 1   x = line counter

                ' code to test for and correct a supercrit flow anomaly grade in one pipe that results in an Hvdn header loss
                If LType(CursorX) <> 2 And LType(CursorX) <> 4 Then
                If (Math.Abs(HgUp(CursorX) - (InvU(CursorX) + DischargeCoeff(CursorX))) < 0.01 * SiFeetFactor And DepD(CursorX) > DischargeCoeff(CursorX) + 0.001) _
                Or (LType(CursorX) = 0 And Math.Abs(DepD(CursorX) - DischargeCoeff(CursorX)) < 0.01 * SiFeetFactor And NDepth(CursorX) < DischargeCoeff(CursorX) And NDepth(CursorX) > 0) Then

                    ' ArDn is saved and restored around the critical-depth recomputation so that
                    ' call cannot change it; the CritDepthCh result is not stored, and box lines
                    ' recompute nothing before SuperCrit.
                    Area = ArDn(CursorX)
                    If LType(CursorX) = 0 Then CriticalDepth(CursorX) Else If LType(CursorX) = 3 Then CritDepthCh(QCh(CursorX), CursorX)
                    ArDn(CursorX) = Area

                    SuperCrit(CursorX, CriticalAngle)

                End If
                End If

            Next CursorX

        End If

        Catch ex As Exception
        ' Any exception in the calculation lands here; CursorX still names the line in progress,
        ' and ErrorCalcStop tells callers the results are incomplete.
        Msg = "Looks like an HGL calculation error occurred on Line " & Format(CursorX, "##0") & "." & Chr(13)
        Msg = Msg & "Please check line data for integrity and/or zero Qs."
        MessageBox.Show(Msg, "HGL Calculation Error", MessageBoxButton.OK)
        ErrorCalcStop = True
        End Try
    End Sub

End Module
