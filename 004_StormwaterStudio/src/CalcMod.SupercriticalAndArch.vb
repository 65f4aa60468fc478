Option Strict Off
Option Explicit On
Imports System.Math

Partial Module CalcMod

    ''' <summary>
    ''' Two-pass slice search over one reach. The first pass steps up from the downstream node and
    ''' the second steps down from the upstream node. The momentum of the two profiles is then
    ''' compared to find a jump. Results go back through the node arrays indexed by X.
    ''' </summary>
    Public Sub SuperCrit(ByVal X As Integer, ByVal Tcr As Single) 'X = downstream node, Tcr is depth on weir at critical flow or drop or riser height

        Dim Q, A, AJmp As Single        'velocity, area and water surface at the downstream section
        Dim V, AUp As Single            'velocity and area at the upstream section
        Dim I As Integer
        Dim Y As Integer
        Dim C As Single
        Dim TMax As Single              'largest angle (or depth) tried in the search
        Dim Sj, Su, Vj, hchg, boost As Single
        Dim CC, aa As Single            'centroid depth and top width

        Dim Nst As Integer
        ' The reach is cut into 100 equal slices, so a 200 ft reach is stepped every 2 ft.
        Nst = 100 'number of slices for calc

        'This sub computes the energy grade and jump from the user data

        'avalable: Tcr from the weir crest
        'it is used for the drop height and the overtopping of the manhole

        'set variables
        CurrentDifference = 0.0 'head difference
        BestDifference = 0.0 'minimum head difference
        DesignDepth22 = 0.0 'computed head
        TLess = 0.0 'angle (or depth) giving the minimum head difference
        FinishIndex = 0
        SearchMode = 0
        ArchAngle = 0.0
        HalfChord = 0.0
        FlowDepth = 0.0     'depth in chamber

        Dim WSEim1 As Single 'water surface of the section being solved
        Dim Dist As Single 'invert elevation at a slice end
        Dim Ds As Single 'invert elevation at a slice end

        Dim Tol As Single 'tolerance for Calc

        If GoMetric = True Then
            Tol = 0.015
        Else
            Tol = 0.05
        End If

        Dim DepUp(Nst), Dep(Nst), RUp(Nst), R(Nst), VhUp(Nst), VhDn(Nst) As Single

        Dep(0) = DepD(X)
        A = ArDn(X)     'area
        Q = VDn(X)      'velocity
        AJmp = HgDn(X)  'wse at downstream end of barrel

        For I = 1 To Nst
            'inverts at both ends of the slice
            Dist = InvD(X) + SLInv(X) * (I - 1) / Nst * ReachLengths(X)
            Ds = InvD(X) + SLInv(X) * I / Nst * ReachLengths(X)

            FlowDepth = Dep(I - 1) 'first calc use input dep

            'env Type
            Select Case LType(X)
                Case 0
                    ' For circular sections the search variable is the central angle in radians,
                    ' capped just under 2π. For box and channel it is the depth itself, capped at
                    ' PRise.
                    TMax = 6.28
                    If FlowDepth >= PRise(X) Then
                        ' 0.78525 stands in for π/4, so a D = 2 pipe gives 3.141 per barrel.
                        A = PRise(X) * PRise(X) * 0.78525 * BaseNodeCount(X)
                        ArchAngle = 2 * PI
                    Else
                        ' C is the height of the pipe centre above the water surface. It is
                        ' negative when the pipe is more than half full, which selects the π +
                        ' 2·atan branch below.
                        C = PRise(X) * 0.5 - FlowDepth
                        HalfChord = ((PRise(X) * 0.5) ^ 2 - C * C) ^ 0.5

                        'solve for the angle T from the depth H
                        Select Case C
                            Case 0
                                ArchAngle = PI
                            Case Is < 0
                                C = C * -1
                                ArchAngle = PI + 2 * Atan(C / HalfChord)
                            Case Else
                                ArchAngle = 2 * Atan(HalfChord / C)
                        End Select

                        ' Circular segment area D²/8 × (θ - sin θ), times the number of barrels. θ
                        ' = π gives πD²/8, half the pipe.
                        A = PRise(X) * PRise(X) * 0.125 * (ArchAngle - Sin(ArchAngle)) * BaseNodeCount(X)
                    End If
                    ' Gives D/4 when θ = 2π, the full-pipe hydraulic radius.
                    HydraulicRadiusDown = PRise(X) * 0.25 * (1 - Sin(ArchAngle) / ArchAngle)

                Case 1
                    TMax = PRise(X)
                    If FlowDepth >= PRise(X) Then
                        A = PRise(X) * PSpan(X) * BaseNodeCount(X)
                        WettedPerimeter = (2 * PRise(X) + 2 * PSpan(X)) * BaseNodeCount(X)
                    Else
                        A = FlowDepth * PSpan(X) * BaseNodeCount(X)
                        WettedPerimeter = (2 * FlowDepth + PSpan(X)) * BaseNodeCount(X)
                    End If
                    HydraulicRadiusDown = A / WettedPerimeter
                    ' For box and channel the passed-in Tcr is replaced by DischargeCoeff(X) and
                    ' used as a depth. Only the circular case uses the caller's Tcr, and there it
                    ' is treated as an angle.
                    Tcr = DischargeCoeff(X)

                Case 3
                    TMax = PRise(X)
                    A = ChArea(FlowDepth, X)
                    If InSx(X) = 0 Then
                        WettedPerimeter = PSpan(X) + 2 * FlowDepth
                    Else
                        If PSpan(X) = 0 Then
                            'side slope trapezoid
                            WettedPerimeter = 2 * FlowDepth * (1 + InSx(X) ^ 2) ^ 0.5
                        Else
                            WettedPerimeter = PSpan(X) + 2 * FlowDepth * (1 + InSx(X) ^ 2) ^ 0.5
                        End If
                    End If
                    HydraulicRadiusDown = A / WettedPerimeter
                    Tcr = DischargeCoeff(X)
            End Select

            Q = QCh(X) / A

            ' Manning friction slope, squared on the next line: S = (Q·n /
            ' (ManningCoefficient·A·R^0.667))².
            Sj = QCh(X) * ManningN(X) / (ManningCoefficient * A * HydraulicRadiusDown ^ 0.667)
            Sj = Sj * Sj 'net slope squared

            Vj = Q * Q / (2 * Gravity)            'velocity head at spcrit
            Dep(I) = Dep(I - 1)                  'depth to match
            If Dep(I) > PRise(X) Then Dep(I) = PRise(X) 'closing flow section

            'A completely filled section starts at the full angle
            If AJmp >= PRise(X) + Ds Then ArchAngle = 2 * PI

            FinishIndex = 0 'flag for energy grade to inv plus height of drop
            TLess = 0 'depth

            BestDifference = 10000000   'minimum energy match
            If AJmp >= PRise(X) + Ds Then SearchMode = 1 Else SearchMode = 0

            'Compute the water depth in the downstream chamber
            If AJmp >= PRise(X) + Ds Then GoTo setWSEim1

            ' The first value tried is Tcr + 0.01, because deltaT increments before testing. Tcr
            ' itself is only reached again through restartCrit.
            ArchAngle = Tcr 'start partial flow at critical depth
            GoTo deltaT
tst:
            'increment the partial flow angle
            ArchAngle = ArchAngle + 0.01
setDep:
            If LType(X) = 1 Or LType(X) = 3 Then
                'H is solved from T=Depth in
                FlowDepth = ArchAngle
                ' A zero depth would give zero area and make V = QCh/AUp divide by zero, so Tcr is
                ' used instead.
                If FlowDepth = 0 Then FlowDepth = Tcr
            Else
                ' Depth from central angle: y = D/2 × (1 - cos(θ/2)). θ = π gives D/2 and θ = 2π
                ' gives D.
                FlowDepth = PRise(X) * 0.5 * (1 - Cos(ArchAngle * 0.5))
            End If 'lType(X) = 1
            'water surface in structure from depth and inv.
            WSEim1 = FlowDepth + Ds  'inv = bottom of cross section

            GoTo setGeom

setWSEim1:
            WSEim1 = AJmp

            'compute water surface elevation for a cross section
setGeom:

            'u/s Section: get geometry etc.
            If LType(X) = 1 Then 'box
                If FlowDepth >= PRise(X) Then
                    AUp = PRise(X) * PSpan(X) * BaseNodeCount(X)
                    WettedPerimeter = (2 * PRise(X) + 2 * PSpan(X)) * BaseNodeCount(X)
                Else
                    AUp = FlowDepth * PSpan(X) * BaseNodeCount(X)
                    WettedPerimeter = (2 * FlowDepth + PSpan(X)) * BaseNodeCount(X)
                End If
                HydraulicRadiusUp = AUp / WettedPerimeter

            ElseIf LType(X) = 3 Then  'trap
                AUp = ChArea(FlowDepth, X)
                If InSx(X) = 0 Then
                    WettedPerimeter = PSpan(X) + 2 * FlowDepth
                Else
                    If PSpan(X) = 0 Then
                        'side slope trapezoid
                        WettedPerimeter = 2 * FlowDepth * (1 + InSx(X) ^ 2) ^ 0.5
                    Else
                        WettedPerimeter = PSpan(X) + 2 * FlowDepth * (1 + InSx(X) ^ 2) ^ 0.5
                    End If
                End If
                HydraulicRadiusUp = AUp / WettedPerimeter

            Else  'circular
                AUp = PRise(X) * PRise(X) * 0.125 * (ArchAngle - Sin(ArchAngle))
                AUp = AUp * BaseNodeCount(X)
                HydraulicRadiusUp = PRise(X) * 0.25 * (1 - Sin(ArchAngle) / ArchAngle)
            End If 'lType

            V = QCh(X) / AUp

            Su = QCh(X) * ManningN(X) / (ManningCoefficient * AUp * HydraulicRadiusUp ^ 0.667)
            Su = Su * Su 'net slope squared
            hchg = V ^ 2 / (2 * Gravity)
            boost = (Su + Sj) * 0.5
            ' Energy balance over one slice: upstream WSE = downstream WSE + downstream velocity
            ' head - upstream velocity head + (ReachLengths/Nst) × average friction slope. For
            ' example, a 2 ft slice with an average slope of 0.005 adds 0.01 to the grade.
            DesignDepth22 = ReachLengths(X) / Nst * boost + AJmp + Vj - hchg

            ' A trial exactly at Tcr comes only from a restart, and it is accepted without any
            ' tolerance test.
            If ArchAngle = Tcr Then GoTo setHeadLoc
            ' After the scan, FinishIndex = 1 and the angle is the best one found. If it is still
            ' outside Tol, the section is forced full at fullSection.
            If Abs(WSEim1 - DesignDepth22) < Tol And FinishIndex = 1 Then GoTo setHeadLoc

            If FinishIndex = 1 Then GoTo fullSection

            CurrentDifference = Abs(DesignDepth22 - WSEim1)

            If CurrentDifference < BestDifference Then BestDifference = CurrentDifference
            ' TLess follows the smallest mismatch so far. On equal mismatches the later, larger
            ' angle wins.
            If BestDifference = CurrentDifference Then TLess = ArchAngle

            'test for if energy overtops
            If SearchMode = 1 Then GoTo overtop
deltaT:
            ' The scan stops once the angle passes TMax. The best trial, TLess, is then re-run
            ' once through setDep.
            If ArchAngle <= TMax Then GoTo tst
            FinishIndex = 1
            ArchAngle = TLess 'rewrite
            GoTo setDep

overtop:
            WSEim1 = DesignDepth22
            ' A full-section grade that falls below the crown or below the downstream surface is
            ' not accepted, and the search restarts at Tcr.
            If DesignDepth22 < Ds + PRise(X) Or DesignDepth22 < AJmp Then GoTo restartCrit
            GoTo setHeadLoc

fullSection:
            If LType(X) = 1 Or LType(X) = 3 Then
                'box, chanel
                'This will cause the energy grade to overtop the box which will flag the jump subroutine
                ArchAngle = PRise(X)
                FlowDepth = PRise(X)
            Else
                'circular conduit, it is assumed that the energy grade is higher than the circular conduit and
                'thus a full pipe state - restore the pipe to full for next pass
                ArchAngle = 2 * PI
            End If
            SearchMode = 1
            WSEim1 = Ds + PRise(X)
            FinishIndex = 0
            GoTo setGeom

restartCrit:
            'Energy overtopped
            'Must restart at crit
            ArchAngle = Tcr
            GoTo setDep

setHeadLoc:
            CurrentDifference = 0.0
            FinishIndex = 0
            TLess = 0.0
            Dep(I) = WSEim1 - Ds               'what is the depth in the chamber? Used for next pass

            If Dep(I) > PRise(X) Then Dep(I) = PRise(X) 'closing flow section for the energy grade if the EG is > Rise

            If LType(X) = 1 Then 'box centroid
                CC = Dep(I) * 0.5  'for rectangle
                ' When surcharged, the centroid term becomes the whole pressure head above the
                ' slice invert.
                If WSEim1 - Ds > Dep(I) Then CC = WSEim1 - Ds
            ElseIf LType(X) = 3 Then 'trap centroid
                If InSx(X) = 0.0 Then
                    CC = Dep(I) * 0.5   'for rectangle
                ElseIf PSpan(X) = 0 Then
                    'side slope trapezoid
                    CC = Dep(I) * 2 / 3
                Else
                    'triangle  bottom trapeziod
                    aa = PSpan(X) + InSx(X) * Dep(I) + InSx(X) * Dep(I)
                    ' CC is the centroid height above the invert, where aa is the top width. For
                    ' example, b = 4, side slope 2 and y = 1 give aa = 8 and CC = 1/3 × 20/12 ≈
                    ' 0.556.
                    CC = Dep(I) / 3
                    CC = CC * ((PSpan(X) + 2 * aa) / (PSpan(X) + aa))
                End If 'InSx(X) = 0.0
                If WSEim1 - Ds > Dep(I) Then CC = WSEim1 - Ds
            Else
                CC = GetCentroid(Dep(I) / PRise(X))
                CC = CC * PRise(X)
                If WSEim1 - Ds > Dep(I) Then CC = WSEim1 - Ds
            End If 'LType

            'solve for Momentum
            R(I) = QCh(X) ^ 2 / (Gravity * AUp)
            R(I) = R(I) + CC * AUp

            'velocity head of the slice
            VhDn(I) = V ^ 2 / (2 * Gravity)

            'up should be same as down for next pass
            AJmp = WSEim1
        Next

        'Second pass: work down the reach from the upstream node
        DepUp(0) = HgUp(X) - InvU(X)
        AUp = ArUp(X)
        V = VUp(X)
        ' The second pass starts with the surface at DischargeCoeff(X) above the upstream invert.
        WSEim1 = DischargeCoeff(X) + InvU(X)

        For I = 1 To Nst
            ' In this pass Ds is the upper end of the slice and Dist the lower end, the reverse of
            ' the first pass.
            Ds = InvU(X) - SLInv(X) * (I - 1) / Nst * ReachLengths(X)
            Dist = InvU(X) - SLInv(X) * I / Nst * ReachLengths(X)

            FlowDepth = DepUp(I - 1)

            Select Case LType(X)
                Case 0
                    TMax = 6.28
                    If FlowDepth >= PRise(X) Then
                        AUp = PRise(X) * PRise(X) * 0.78525 * BaseNodeCount(X)
                        ArchAngle = 2 * PI
                    Else
                        C = PRise(X) * 0.5 - FlowDepth
                        HalfChord = ((PRise(X) * 0.5) ^ 2 - C * C) ^ 0.5

                        'solve for the angle T from the depth H
                        Select Case C
                            Case 0
                                ArchAngle = PI
                            Case Is < 0
                                C = C * -1
                                ArchAngle = PI + 2 * Atan(C / HalfChord)
                            Case Else
                                ArchAngle = 2 * Atan(HalfChord / C)
                        End Select

                        AUp = PRise(X) * PRise(X) * 0.125 * (ArchAngle - Sin(ArchAngle))
                        AUp = AUp * BaseNodeCount(X)
                    End If
                    HydraulicRadiusUp = PRise(X) * 0.25 * (1 - Sin(ArchAngle) / ArchAngle)

                Case 1
                    TMax = PRise(X)
                    If FlowDepth >= PRise(X) Then
                        AUp = PRise(X) * PSpan(X) * BaseNodeCount(X)
                        WettedPerimeter = (2 * PRise(X) + 2 * PSpan(X)) * BaseNodeCount(X)
                    Else
                        AUp = FlowDepth * PSpan(X) * BaseNodeCount(X)
                        WettedPerimeter = (2 * FlowDepth + PSpan(X)) * BaseNodeCount(X)
                    End If
                    HydraulicRadiusUp = AUp / WettedPerimeter
                    Tcr = DischargeCoeff(X)

                Case 3
                    TMax = PRise(X)
                    AUp = ChArea(FlowDepth, X)
                    If InSx(X) = 0 Then
                        WettedPerimeter = PSpan(X) + 2 * FlowDepth
                    Else
                        If PSpan(X) = 0 Then
                            'side slope trapezoid
                            WettedPerimeter = 2 * FlowDepth * (1 + InSx(X) ^ 2) ^ 0.5
                        Else
                            WettedPerimeter = PSpan(X) + 2 * FlowDepth * (1 + InSx(X) ^ 2) ^ 0.5
                        End If
                    End If
                    HydraulicRadiusUp = AUp / WettedPerimeter
                    Tcr = DischargeCoeff(X)
            End Select

            V = QCh(X) / AUp

            Su = QCh(X) * ManningN(X) / (ManningCoefficient * AUp * HydraulicRadiusUp ^ 0.667)
            Su = Su * Su 'net slope squared

            hchg = V * V / (2 * Gravity)
            DepUp(I) = DepUp(I - 1)
            If DepUp(I) > PRise(X) Then DepUp(I) = PRise(X)

            FinishIndex = 0
            TLess = 0
            BestDifference = 10000000
            SearchMode = 0
            ' Trials run from 0 up to Tcr in steps of 0.01, so only depths or angles below Tcr are
            ' tested.
            ArchAngle = 0
            GoTo upDeltaT
upTst:
            ArchAngle = ArchAngle + 0.01
upSetDep:
            If LType(X) = 1 Or LType(X) = 3 Then
                FlowDepth = ArchAngle
            Else
                FlowDepth = PRise(X) * 0.5 * (1 - Cos(ArchAngle * 0.5))
            End If
            AJmp = FlowDepth + Dist

            'd/s Section: get geometry etc.
            If LType(X) = 1 Then 'box
                If FlowDepth >= PRise(X) Then
                    A = PRise(X) * PSpan(X) * BaseNodeCount(X)
                    WettedPerimeter = (2 * PRise(X) + 2 * PSpan(X)) * BaseNodeCount(X)
                Else
                    A = FlowDepth * PSpan(X) * BaseNodeCount(X)
                    WettedPerimeter = (2 * FlowDepth + PSpan(X)) * BaseNodeCount(X)
                End If
                HydraulicRadiusDown = A / WettedPerimeter

            ElseIf LType(X) = 3 Then  'trap
                A = ChArea(FlowDepth, X)
                If InSx(X) = 0 Then
                    WettedPerimeter = PSpan(X) + 2 * FlowDepth
                Else
                    If PSpan(X) = 0 Then
                        'side slope trapezoid
                        WettedPerimeter = 2 * FlowDepth * (1 + InSx(X) ^ 2) ^ 0.5
                    Else
                        WettedPerimeter = PSpan(X) + 2 * FlowDepth * (1 + InSx(X) ^ 2) ^ 0.5
                    End If
                End If
                HydraulicRadiusDown = A / WettedPerimeter

            Else  'circular
                A = PRise(X) * PRise(X) * 0.125 * (ArchAngle - Sin(ArchAngle))
                A = A * BaseNodeCount(X)
                HydraulicRadiusDown = PRise(X) * 0.25 * (1 - Sin(ArchAngle) / ArchAngle)
            End If 'lType

            Q = QCh(X) / A

            Sj = QCh(X) * ManningN(X) / (ManningCoefficient * A * HydraulicRadiusDown ^ 0.667)
            Sj = Sj * Sj 'net slope squared
            Vj = Q ^ 2 / (2 * Gravity)
            boost = (Sj + Su) * 0.5
            ' Same balance worked downstream: the friction loss is subtracted and the upstream
            ' velocity head is added.
            DesignDepth22 = WSEim1 + hchg - Vj - ReachLengths(X) / Nst * boost

            If ArchAngle = Tcr Then GoTo upHeadLoc
            ' After the scan the best trial is taken as it is, with no tolerance check.
            If FinishIndex = 1 Then GoTo upHeadLoc

            CurrentDifference = Abs(DesignDepth22 - AJmp)
            If CurrentDifference < BestDifference Then
                BestDifference = CurrentDifference
                TLess = ArchAngle
            End If

            If SearchMode = 1 Then GoTo upOvertop
upDeltaT:
            If ArchAngle <= Tcr - 0.01 Then GoTo upTst
            FinishIndex = 1
            ArchAngle = TLess
            GoTo upSetDep

upOvertop:
            AJmp = DesignDepth22
            ' A full grade is kept only when it is at or above the crown and not above the
            ' upstream surface. Otherwise the search restarts at Tcr.
            If Not (DesignDepth22 < Dist + PRise(X) Or DesignDepth22 > WSEim1) Then GoTo upHeadLoc
            ArchAngle = Tcr
            GoTo upSetDep

upHeadLoc:
            CurrentDifference = 0.0
            FinishIndex = 0
            TLess = 0.0
            DepUp(I) = AJmp - Dist
            If DepUp(I) > PRise(X) Then DepUp(I) = PRise(X)

            If LType(X) = 1 Then 'box centroid
                CC = DepUp(I) * 0.5
            ElseIf LType(X) = 3 Then 'trap centroid
                If InSx(X) = 0.0 Then
                    CC = DepUp(I) * 0.5
                ElseIf PSpan(X) = 0 Then
                    'side slope trapezoid
                    CC = DepUp(I) * 2 / 3
                Else
                    'triangle  bottom trapeziod
                    aa = PSpan(X) + InSx(X) * DepUp(I) + InSx(X) * DepUp(I)
                    CC = DepUp(I) / 3
                    CC = CC * ((PSpan(X) + 2 * aa) / (PSpan(X) + aa))
                End If
            Else
                CC = GetCentroid(DepUp(I) / PRise(X))
                CC = CC * PRise(X)
            End If 'LType

            'solve for Momentum
            RUp(I) = QCh(X) ^ 2 / (Gravity * A)
            RUp(I) = RUp(I) + CC * A

            VhUp(I) = Q ^ 2 / (2 * Gravity)

            WSEim1 = AJmp
        Next

        HgJ2(X) = 0
        HgJ1(X) = 0
        JmpLoc(X) = 0
        JmpLen(X) = 0
        Jump(X) = False
        HvJ2(X) = 0
        HvJ1(X) = 0

        'Compute conditions for the hydraulic jump
        'search the slices for a match of momentum between the two passes
        For I = Nst - 1 To 1 Step -1
            Y = Nst - I
            ' A jump is placed at the first slice where the first-pass momentum R reaches or
            ' exceeds the second-pass momentum RUp.
            If R(I) >= RUp(Y) Then

                ' Distance from the downstream node. For example, I = 30 on a 200 ft reach gives
                ' 60 ft.
                JmpLoc(X) = I / Nst * ReachLengths(X)
                ' The jump length is five times the slice depth, so a depth of 1.2 gives 6.
                JmpLen(X) = Dep(I) * 5

                'no jump if it does not fit in the reach
                If JmpLoc(X) + JmpLen(X) > ReachLengths(X) - ReachLengths(X) / Nst Then
                    JmpLoc(X) = 0
                    JmpLen(X) = 0
                    Exit For
                End If
                'assign values to globals to return them to calling sub
                If I = 0 Then 'jump starts inside chamber
                    HgJ2(X) = HgDn(X)
                    HvJ2(X) = HvDn(X)
                Else
                    HgJ2(X) = InvD(X) + SLInv(X) * JmpLoc(X) + Dep(I)
                    HvJ2(X) = VhDn(I)
                End If
                HgJ1(X) = InvD(X) + SLInv(X) * (JmpLoc(X) + JmpLen(X)) + DepUp(Y)
                HvJ1(X) = VhUp(Y)

                Jump(X) = True
                ' Leaving here skips the downstream values below, so they are only rewritten when
                ' no jump is found.
                Exit Sub
            End If
        Next

        'Energy grade computed
        'Return values to main calling sub

        HgDn(X) = AJmp
        VDn(X) = Q
        DepD(X) = AJmp - InvD(X)
        ArDn(X) = A
        HvDn(X) = Q * Q / (2 * Gravity)

    End Sub 'crit


    ''' <summary>
    ''' Arch modelled as the upper half of an ellipse, span PSpan and height 2·PRise. Depth is
    ''' shifted by PRise so the ellipse-segment formula applies, then the lower half Ae is removed.
    ''' H = 0 gives acos(0) = π/2 and an area equal to Ae, so the result is 0.
    ''' </summary>
    Function ArchArea(X As Integer, H As Single) As Single
        'Area of flow in an arch section for the depth H
        Dim Rs, Ri, Area, Ae As Single

        Ri = PRise(X) * 2
        Rs = PSpan(X)

        'Ae is the area of the full circle
        Ae = PI * PSpan(X) * PRise(X) * 2 * 0.25 * 0.5

        ' Depths above the rise are clamped, so the area never exceeds the full arch.
        If H > PRise(X) Then H = PRise(X)
        If H = PRise(X) Then
            Area = Ae
        Else
            H = PRise(X) + H
            Area = Ri * Rs / 4 * (Acos(1 - 2 * H / Ri) - (1 - 2 * H / Ri) * Sqrt((4 * H / Ri) - (4 * H ^ 2 / Ri ^ 2)))
            Area = Area - Ae
        End If
        ArchArea = Area * BaseNodeCount(X)

    End Function

    ''' <summary>
    ''' Finds the upstream water surface of an arch reach from the downstream one. It scans depths
    ''' upward until the energy balance closes within Dt.
    ''' </summary>
    Sub ArchCalc(X As Integer)
        'This subroutine will determine the flow condition for the downstream trans-chamber resulting from the check flow at
        ' the upstream node and the downstream inverts of each node

        Dim Rs, Ri, Dt, Ze As Single
        Dim Nc As Single
        Dim Tr, Tp As Single
        Dim SeAvg As Single

        Ri = PRise(X) * 2
        Rs = PSpan(X)
        Nc = ManningN(X)
        If GoMetric = True Then
            Dt = 0.02 'tolerance for energy grade elevation computations
        Else
            Dt = 0.05
        End If

        Tr = PI * PSpan(X) * PRise(X) * 2 * 0.25 * 0.5 'full area of the arch for circular
        Tp = PI * (PSpan(X) + PRise(X) * 2) * 0.5 * 0.5 'full perimeter of the arch for circular

        'Compute the hydraulic radius
        DepD(X) = HgDn(X) - InvD(X) 'downstream depth
        ' Ze keeps the unclamped depth for the partial-flow area below.
        Ze = DepD(X) 'dummy copy of downstream ele
        If DepD(X) > PRise(X) Then DepD(X) = PRise(X) 'arch will close the flooded condition

        If DepD(X) = PRise(X) Then
            ArDn(X) = Tr 'flow will be closing flow or greater for the downstream node
            ' A closed arch also counts the span along the invert in the wetted perimeter.
            WettedPerimeter = Tp + PSpan(X)
            Ze = PRise(X) * 2
        Else
            Ze = PRise(X) + Ze
            ArDn(X) = Ri * Rs / 4 * (Acos(1 - 2 * Ze / Ri) - (1 - 2 * Ze / Ri) * Sqrt((4 * Ze / Ri) - (4 * (Ze ^ 2) / (Ri ^ 2))))
            ArDn(X) = ArDn(X) - Tr
            WettedPerimeter = WpArch(X, Ze)
        End If
        ArDn(X) = ArDn(X) * BaseNodeCount(X) 'need in ft.
        WettedPerimeter = WettedPerimeter * BaseNodeCount(X)
        HydraulicRadiusDown = ArDn(X) / WettedPerimeter 'hydraulic radius
        VDn(X) = QCh(X) / ArDn(X)
        SeDn(X) = (QCh(X) * ManningN(X) / (ManningCoefficient * ArDn(X) * HydraulicRadiusDown ^ 0.667)) ^ 2
        HvDn(X) = VDn(X) ^ 2 / (2 * Gravity)

        'Compute the upstream flow condition
        FinishIndex = 0 'flag for energy grade to inv plus height of drop
        TLess = 0.0 'depth
        BestDifference = 1000000 'minimum energy match
        CriticalAngle = DischargeCoeff(X) 'depth at brink, try to force the smallest head difference with Cd

        If HgDn(X) >= PRise(X) + InvU(X) Then SearchMode = 1 Else SearchMode = 0 'flag to identify if the energy etc has overtopped the drop structure
        ' When the downstream grade is at or above the crown at the upstream invert, both ends
        ' share one hydraulic grade.
        If HgDn(X) >= PRise(X) + InvU(X) Then GoTo DnClosed

        Ze = HgDn(X) - InvU(X)
        ' The scan never starts below DischargeCoeff(X).
        If Ze < DischargeCoeff(X) Then Ze = DischargeCoeff(X)

        ArchAngle = Ze + 0.001 'start depth at water depth at branch
        GoTo DeltaT
LoopUpStream:
        ArchAngle = ArchAngle + 0.01 'increment the depth
SetDepth:
        HgUp(X) = ArchAngle + InvU(X) 'water depth in structure from energy grade to inv.
        GoTo UstreamGeom
DnClosed:
        'Does not close on the downstream section, so the hydraulic grades will be the same for both sections
        HgUp(X) = HgDn(X)

UstreamGeom:
        'u/s Section: get geometry etc.
        DepU(X) = HgUp(X) - InvU(X)
        If DepU(X) > PRise(X) Then DepU(X) = PRise(X) 'closing flow section for the energy grade if the EG is > Rise
        If DepU(X) = PRise(X) Then
            ArUp(X) = Tr
            WettedPerimeter = Tp + PSpan(X)
            Ze = PRise(X) * 2
        Else
            Ze = PRise(X) + DepU(X)
            ArUp(X) = Ri * Rs / 4 * (Acos(1 - 2 * Ze / Ri) - (1 - 2 * Ze / Ri) * Sqrt((4 * Ze / Ri) - (4 * (Ze ^ 2) / (Ri ^ 2))))
            ArUp(X) = ArUp(X) - Tr
            WettedPerimeter = WpArch(X, Ze)
        End If

        ArUp(X) = ArUp(X) * BaseNodeCount(X) 'need in ft.
        WettedPerimeter = WettedPerimeter * BaseNodeCount(X)
        HydraulicRadiusUp = ArUp(X) / WettedPerimeter 'hydraulic radius
        VUp(X) = QCh(X) / ArUp(X)
        SeUp(X) = (QCh(X) * ManningN(X) / (ManningCoefficient * ArUp(X) * HydraulicRadiusUp ^ 0.667)) ^ 2
        HvUp(X) = VUp(X) ^ 2 / (2 * Gravity)

        'Compute energy slope for the reach
        SeAvg = (SeUp(X) + SeDn(X)) / 2
        ' For example, inverts 101 and 100 on a 200 ft reach give 0.005.
        SLInv(X) = (InvU(X) - InvD(X)) / ReachLengths(X) 'this should not be necessary, but is required for 13 structure
        ' Energy balance over the whole reach: upstream grade = downstream grade + downstream
        ' velocity head - upstream velocity head + length × average Se.
        DesignDepth22 = ReachLengths(X) * SeAvg + HgDn(X) + HvDn(X) - HvUp(X)
        If ArchAngle = CriticalAngle Then GoTo SetHeadLoc
        If Abs(HgUp(X) - DesignDepth22) < Dt And FinishIndex = 1 Then GoTo SetHeadLoc
        If FinishIndex = 1 Then GoTo FullRise

        CurrentDifference = Abs(DesignDepth22 - HgUp(X))
        If CurrentDifference < BestDifference Then BestDifference = CurrentDifference
        If BestDifference = CurrentDifference Then TLess = ArchAngle

        'test for if energy grade overtops the u/s invert plus the structure's rise, which indicates the hydraulic grades are the same for both structures
        If SearchMode = 1 Then GoTo TestU
DeltaT:
        If ArchAngle <= PRise(X) Then GoTo LoopUpStream
        FinishIndex = 1
        ArchAngle = TLess 'rewrite
        ' TLess stays 0 only when no depth was tried, because the start was already above the
        ' rise. The search then falls back to the brink depth.
        If ArchAngle = 0 Then GoTo RestartCrit
        GoTo SetDepth

TestU:
        HgUp(X) = DesignDepth22
        If DesignDepth22 < InvU(X) + PRise(X) Or DesignDepth22 < HgDn(X) Then GoTo RestartCrit
        GoTo SetHeadLoc

FullRise:
        ArchAngle = PRise(X) 'This will cause the energy grade to overtop the box which will flag the jump routine, so can flag the jump with one sub
        SearchMode = 1
        HgUp(X) = InvU(X) + PRise(X)
        FinishIndex = 0
        GoTo UstreamGeom

RestartCrit:
        'Energy overtopped
        'Must restart at crit
        ArchAngle = CriticalAngle
        GoTo SetDepth

SetHeadLoc:
        CurrentDifference = 0
        FinishIndex = 0
        TLess = 0
        DepU(X) = HgUp(X) - InvU(X) 'what is the depth in the chamber?
    End Sub

    ''' <summary>
    ''' Same upstream depth search as ArchCalc, for rectangular boxes.
    ''' </summary>
    Sub BoxCalc(X As Integer)
        'This subroutine will determine the flow condition for the downstream trans-chamber resulting from the check flow at
        ' the upstream node and the downstream inverts of each node

        Dim Dt As Single

        If GoMetric = True Then
            Dt = 0.02 'tolerance for energy grade elevation computations
        Else
            Dt = 0.05
        End If

        'Compute the hydraulic radius
        DepD(X) = HgDn(X) - InvD(X) 'downstream depth
        If DepD(X) > PRise(X) Then DepD(X) = PRise(X) 'box will close the flooded condition
        ArDn(X) = DepD(X) * PSpan(X) * BaseNodeCount(X)

        ' A full box counts the top as wetted. For example, rise 4 and span 6 give a perimeter of
        ' 20, an area of 24 and R = 1.2.
        If DepD(X) = PRise(X) Then
            'box will close
            WettedPerimeter = (2 * DepD(X) + 2 * PSpan(X))
        Else
            WettedPerimeter = (2 * DepD(X) + PSpan(X))
        End If
        WettedPerimeter = WettedPerimeter * BaseNodeCount(X) 'adjust to get width
        HydraulicRadiusDown = ArDn(X) / WettedPerimeter 'hydraulic radius
        VDn(X) = QCh(X) / ArDn(X)
        SeDn(X) = (QCh(X) * ManningN(X) / (ManningCoefficient * ArDn(X) * HydraulicRadiusDown ^ 0.667)) ^ 2
        HvDn(X) = VDn(X) ^ 2 / (2 * Gravity)
        'Compute the upstream flow condition
        FinishIndex = 0 'flag for energy grade to inv plus height of drop
        TLess = 0.0 'depth
        BestDifference = 1000000 'minimum energy match
        CriticalAngle = DischargeCoeff(X) 'depth at brink, try to using this criteria will tend to produce to smallest results

        If HgDn(X) >= PRise(X) + InvU(X) Then
            SearchMode = 1
            GoTo DepNext
        End If

        SearchMode = 0 'flag to identify if the energy etc has overtopped the drop structure
        FlowDepth = HgDn(X) - InvU(X)
        If FlowDepth < DischargeCoeff(X) Then FlowDepth = DischargeCoeff(X) 'start depth at water depth at branch
        ArchAngle = FlowDepth + 0.001
        GoTo CompEGH
DepLoop:
        ArchAngle = ArchAngle + 0.01 'increment the depth
DepSet:
        'water depth in structure from energy grade to inv.
        HgUp(X) = ArchAngle + InvU(X)
        GoTo UstrGeom
DepNext:
        'Does not close on the downstream section, so the hydraulic grades will be the same for both sections
        HgUp(X) = HgDn(X)
UstrGeom:
        DepU(X) = HgUp(X) - InvU(X) 'what is the depth in the chamber?
        If DepU(X) > PRise(X) Then DepU(X) = PRise(X) 'closing flow section for the energy grade if the EG is > Rise
        ArUp(X) = DepU(X) * PSpan(X) * BaseNodeCount(X)
        If DepU(X) = PRise(X) Then
            WettedPerimeter = (2 * DepU(X) + 2 * PSpan(X))
        Else
            WettedPerimeter = (2 * DepU(X) + PSpan(X))
        End If
        WettedPerimeter = WettedPerimeter * BaseNodeCount(X)
        HydraulicRadiusUp = ArUp(X) / WettedPerimeter 'hydraulic radius
        VUp(X) = QCh(X) / ArUp(X)
        SeUp(X) = (QCh(X) * ManningN(X) / (ManningCoefficient * ArUp(X) * HydraulicRadiusUp ^ 0.667)) ^ 2
        HvUp(X) = VUp(X) ^ 2 / (2 * Gravity)
        Seav = (SeUp(X) + SeDn(X)) / 2
        SLInv(X) = (InvU(X) - InvD(X)) / ReachLengths(X)
        DesignDepth22 = ReachLengths(X) * Seav + HgDn(X) + HvDn(X) - HvUp(X)
        If ArchAngle = CriticalAngle Then GoTo DepTst
        If Abs(HgUp(X) - DesignDepth22) < Dt And FinishIndex = 1 Then GoTo DepTst
        If FinishIndex = 1 Then GoTo FullRise

        CurrentDifference = Abs(DesignDepth22 - HgUp(X))
        If CurrentDifference < BestDifference Then
            BestDifference = CurrentDifference
            TLess = ArchAngle
        End If
        If SearchMode = 1 Then GoTo UstrTst
CompEGH:
        If ArchAngle <= PRise(X) Then GoTo DepLoop
        FinishIndex = 1
        ArchAngle = TLess 'rewrite
        ' A zero TLess means no depth was tried, so the brink depth is used.
        If ArchAngle = 0 Then GoTo CrtDep
        GoTo DepSet

UstrTst:
        HgUp(X) = DesignDepth22
        If DesignDepth22 < InvU(X) + PRise(X) Or DesignDepth22 < HgDn(X) Then GoTo CrtDep
        GoTo DepTst

FullRise:
        ArchAngle = PRise(X)
        SearchMode = 1
        HgUp(X) = InvU(X) + PRise(X)
        FinishIndex = 0
        GoTo UstrGeom

CrtDep:
        ArchAngle = CriticalAngle
        GoTo DepSet
DepTst:
        CurrentDifference = 0
        FinishIndex = 0
        TLess = 0
        DepU(X) = HgUp(X) - InvU(X) 'what is the depth in the chamber?
    End Sub
End Module
