' Hydraulic routines that work on one line (reach) at a time, reading and writing shared per-line
' arrays indexed by line number plus module-level scratch values such as ArchAngle, CenterOffset
' and the EllipCalc search state. EllipCalc finds an elliptical barrel's upstream HGL by stepping
' depth in 5% increments, using the AreaEllip and HREllip ratio tables. ChannelCalc iterates the
' upstream HGL of a trapezoidal channel with ChArea and CritDepthCh. NormalDepthCh, GetPipeHGL and
' GetChannelDepth scan depth in 0.01 steps, and several of them take DischargeCoeff as already
' holding the line's critical depth. CrossConflict tests a crossing segment against a reach in
' plan and elevation, and ComputeApron sizes an outlet riprap apron.
Imports System.Math
Imports System.Windows

Partial Module CalcMod

    ''' <summary>
    ''' Works out reach X for an elliptical section: full-section properties, a critical depth
    ''' snapped to a 5% step of the rise, and downstream values from HgDn. It then searches for the
    ''' upstream HGL that satisfies L·Se_avg + HgDn + HvDn − HvUp. Partly full trials run first,
    ''' then a full-barrel trial, and the critical-depth step is the fallback when the full trial
    ''' lands below the crown or below the downstream HGL.
    ''' </summary>
    Public Sub EllipCalc(ByVal X As Integer)
        ' Keeps the 5% step index of the critical depth so ReComputeUpstreamDepth can jump back to
        ' it.
        Dim Fup As Integer
        Dim i As Single
        Dim tp As Integer
        'Invert Slope of Line
InvSlope:

        ' Positive when the upstream invert is higher; ReachLengths(X) must be nonzero.
        SLInv(X) = (InvU(X) - InvD(X)) / ReachLengths(X)

        'Compute Full Height Area and Hydraulic Radius
Variables:

        ' The constant is π/4, and the area covers BaseNodeCount barrels; e.g. rise 2, span 3 and
        ' one barrel give area 4.712, perimeter 7.854 and HrFull 0.6.
        AreaFull = 0.7853981633974483 * PRise(X) * PSpan(X) * BaseNodeCount(X)

        ' Perimeter per barrel is approximated as π(rise+span)/2; area and perimeter are both
        ' scaled by barrel count, so HrFull is the per-barrel value.
        WpFull = PI * (PRise(X) + PSpan(X)) / 2.0
        WpFull = WpFull * BaseNodeCount(X)
        HrFull = AreaFull / WpFull
        'Compute Trial Critical Depth
CriticalDepth:

        ' Estimate uses flow per barrel: 0.84·span^0.22·(q²/(g·rise²))^0.25, capped at the rise.
        FlowPerBarrel = QCh(X) / BaseNodeCount(X)
        CriticalDepthTerm = FlowPerBarrel ^ 2 / Gravity
        Dim Tpr As Single = (CriticalDepthTerm / PRise(X) ^ 2) ^ 0.25
        DischargeCoeff(X) = 0.84 * PSpan(X) ^ 0.22 * Tpr
        If DischargeCoeff(X) > PRise(X) Then
            DischargeCoeff(X) = PRise(X)
        End If
        ' Rounds the estimate up to the next multiple of 5% of the rise; e.g. rise 2 and estimate
        ' 0.93 give step 10 (depth 1.0), so Fup=10.
        For tp = 1 To 20
            If tp * 0.05 * PRise(X) >= DischargeCoeff(X) Then
                DischargeCoeff(X) = tp * 0.05 * PRise(X)
                Fup = tp
                Exit For
            End If
        Next

        'Check if Downstream Profile is above or below HGL
CheckDownstreamProfile:

        ' A downstream HGL at or above the crown means a full section. Otherwise the first 5% step
        ' whose surface reaches HgDn picks the table ratios, so partial depths are rounded up;
        ' HgDn at or below InvD uses step 1.
        If HgDn(X) >= PRise(X) + InvD(X) Then
            ArDn(X) = AreaFull : HydraulicRadiusDown = HrFull
        Else
            For tp = 1 To 20
                Dim j As Single = tp * 0.05
                i = j * PRise(X)
                If InvD(X) + i >= HgDn(X) Then
                    ArDn(X) = AreaEllip(tp) * AreaFull
                    HydraulicRadiusDown = HREllip(tp) * HrFull
                    Exit For
                End If
            Next
        End If
        ' DepD is the actual depth, not the rounded step, capped at the rise when surcharged.
        DepD(X) = HgDn(X) - InvD(X)
        If DepD(X) > PRise(X) Then
            DepD(X) = PRise(X)
        End If
TryStep1:
        VDn(X) = QCh(X) / ArDn(X)
        HvDn(X) = VDn(X) ^ 2 / (2.0 * Gravity)
        ' Manning friction slope (Q·n/(k·A·R^0.667))², reused as SeDn in every upstream trial.
        SeDn(X) = QCh(X) * ManningN(X) / (ManningCoefficient * ArDn(X) * HydraulicRadiusDown ^ 0.667)
        SeDn(X) = SeDn(X) * SeDn(X)

UpstreamProfile:

        ' Mt=-1 marks the final critical-depth pass. BestDifference and TLess track the closest
        ' trial step, FinishIndex=1 marks the re-run of that step, and SearchMode=1 marks the
        ' full-barrel trial.
        Dim Mt As Integer = 0
        BestDifference = 1000000.0
        FinishIndex = 0 : SearchMode = 0

        ' If the downstream HGL already covers the upstream crown, partly full trials are skipped.
        If HgDn(X) >= PRise(X) + InvU(X) Then GoTo BelowTrialHg
        tp = 0
LoopStart:

        tp = tp + 1
        If tp > 20 Then GoTo UseBestStep
FoundIt:

        Dim p As Single = tp * 0.05
        DepU(X) = p * PRise(X)
        ' Trial depths whose HGL would sit below the downstream HGL are skipped.
        If DepU(X) + InvU(X) < HgDn(X) Then GoTo NextStep
        HgUp(X) = DepU(X) + InvU(X)
UpstreamArea:

        ArUp(X) = AreaEllip(tp) * AreaFull
        HydraulicRadiusUp = HREllip(tp) * HrFull
UpstreamVelocity:

        VUp(X) = QCh(X) / ArUp(X)
UpstreamFriction:

        SeUp(X) = QCh(X) * ManningN(X) / (ManningCoefficient * ArUp(X) * HydraulicRadiusUp ^ 0.667)
        SeUp(X) = SeUp(X) * SeUp(X)
UpstreamVelocityHead:

        HvUp(X) = VUp(X) * VUp(X) / (2 * Gravity)
AverageFriction:

        Seav = (SeUp(X) + SeDn(X)) / 2.0
CompareDepth:

        ' Upstream HGL implied by the energy equation for this trial, compared with the trial HgUp
        ' below.
        DesignDepth22 = ReachLengths(X) * Seav + HgDn(X) + HvDn(X) - HvUp(X)
ReCompute:

        If Mt = -1 Then GoTo Done
        ' Convergence within 2.5% of the rise is accepted only on the re-run of the best step; a
        ' re-run that misses moves on to the full-barrel trial.
        If Abs(HgUp(X) - DesignDepth22) < 0.025 * PRise(X) And FinishIndex = 1 Then GoTo Done

        If FinishIndex = 1 Then GoTo BelowTrialHg
        CurrentDifference = Abs(DesignDepth22 - HgUp(X))
        If CurrentDifference < BestDifference Then
            BestDifference = CurrentDifference
        End If

        ' Ties also update TLess, so among equal mismatches the later, deeper step is kept.
        If BestDifference = CurrentDifference Then
            TLess = tp
        End If
        ' In the full-barrel trial the computed HGL is taken directly instead of stepping further.
        If SearchMode = 1 Then GoTo ComputedBounds15

NextStep:

        GoTo LoopStart

UseBestStep:

        ' After all 20 steps, the step with the smallest mismatch is recomputed with
        ' FinishIndex=1, so ReCompute can accept it or fall through to the full trial.
        FinishIndex = 1
        tp = CInt(TLess)
        GoTo FoundIt

ComputedBounds15:

        ' If the full-barrel result lies below the upstream crown or the downstream HGL, the full
        ' assumption does not hold. The critical-depth step Fup is then run once with Mt=-1, which
        ' ends the search.
        HgUp(X) = DesignDepth22

        If DesignDepth22 < InvU(X) + PRise(X) Or DesignDepth22 < HgDn(X) Then GoTo ReComputeUpstreamDepth
        GoTo Done
BelowTrialHg:

        ' tp=20 makes both tables return 1.0, i.e. full-section area and hydraulic radius.
        tp = 20
        SearchMode = 1
        DepU(X) = PRise(X)
        HgUp(X) = InvU(X) + PRise(X)
        FinishIndex = 0

        GoTo UpstreamArea
ReComputeUpstreamDepth:

        tp = Fup
        Mt = -1
        GoTo FoundIt
Done:

        ' Clears the module-level search values so the next call starts fresh; DepU is capped at
        ' the rise even when HgUp is above the crown.
        CurrentDifference = 0.0 : FinishIndex = 0 : TLess = 0.0
        If DepU(X) > PRise(X) Then DepU(X) = PRise(X)

    End Sub

    ''' <summary>
    ''' Area ratio for depth step S (S×5% of the rise), which EllipCalc multiplies by AreaFull; S
    ''' outside 1–20 returns 0.
    ''' </summary>
    Public Function AreaEllip(ByVal S As Integer) As Single
        Dim Y As Single = 0.0
        Select Case S
            Case 1
                Y = 0.02
            Case 2
                Y = 0.054
            Case 3
                Y = 0.098
            Case 4
                Y = 0.148
            Case 5
                Y = 0.202
            Case 6
                Y = 0.259
            Case 7
                Y = 0.317
            Case 8
                Y = 0.377
            Case 9
                Y = 0.438
            Case 10
                Y = 0.5
            Case 11
                Y = 0.561
            Case 12
                Y = 0.623
            Case 13
                Y = 0.683
            Case 14
                Y = 0.741
            Case 15
                Y = 0.798
            Case 16
                Y = 0.852
            Case 17
                Y = 0.902
            Case 18
                Y = 0.946
            Case 19
                Y = 0.98
            Case 20
                Y = 1.0
        End Select
Exitfunction:

        Return Y
    End Function


    ''' <summary>
    ''' Hydraulic-radius counterpart of AreaEllip, multiplied by HrFull in EllipCalc; S outside 1–20
    ''' returns 0.
    ''' </summary>
    Public Function HREllip(ByVal S As Integer) As Single
        Dim Y As Single = 0.0
        Select Case S
            Case 1
                Y = 0.111
            Case 2
                Y = 0.214
            Case 3
                Y = 0.324
            Case 4
                Y = 0.434
            Case 5
                Y = 0.543
            Case 6
                Y = 0.647
            Case 7
                Y = 0.745
            Case 8
                Y = 0.835
            Case 9
                Y = 0.919
            Case 10
                Y = 1.0
            Case 11
                Y = 1.071
            Case 12
                Y = 1.136
            Case 13
                Y = 1.19
            Case 14
                Y = 1.235
            Case 15
                Y = 1.271
            Case 16
                Y = 1.291
            Case 17
                Y = 1.294
            Case 18
                Y = 1.265
            Case 19
                Y = 1.192
            Case 20
                Y = 1.0
        End Select
Exitfunction:

        Return Y
    End Function


    ''' <summary>
    ''' Trapezoid with bottom width PSpan and side slope InSx horizontal per unit depth on both
    ''' sides: top width is span + 2·InSx·h and area is mean width times h. E.g. span 4, InSx 2, h 1
    ''' give top 8, mean 6, area 6; InSx 0 is a rectangle, span 0 a triangle.
    ''' </summary>
    Public Function ChArea(ByVal h As Single, ByVal CNo As Integer) As Single

        Dim B2, Ac, Wid As Single
Variables:

        B2 = PSpan(CNo) + InSx(CNo) * h + (InSx(CNo) * h)
        Wid = (B2 + PSpan(CNo)) / 2
        Ac = Wid * h
        ChArea = Ac


    End Function 'End Function ChArea


    ''' <summary>
    ''' Finds an arch's critical depth by minimising specific energy D + q²/(2gA²) per barrel. The
    ''' arch is taken as the upper half of an ellipse PSpan wide and 2·PRise high: area is the
    ''' segment area for ArchAngle minus the lower-half area Ac, and D is measured above the spring
    ''' line.
    ''' </summary>
    Public Sub CriticalArch(ByVal J As Integer)


        Dim FF, A As Single
        Dim Bv, Ac, D, Du As Single


        FF = 100000.0
        A = PRise(J) * 2.0  'Pipe Diameter
        Bv = QCh(J) / BaseNodeCount(J)
        Ac = PI * PSpan(J) * PRise(J) * 2 * 0.25 * 0.5   'Area Of Half Pipe

        ArchAngle = 3.1515927
        ' Angle starts near π (water at the spring line) and grows 0.01 rad per pass. The loop
        ' stops at the first pass whose energy exceeds the previous one, or past 2π; Du starts at
        ' 100000, so the first pass cannot stop it.
        Do
            D = A * 0.5 * (1 - Cos(ArchAngle * 0.5))
            D = D - (A * 0.5)
            Du = FF
            ' ArDn(J) is overwritten each pass, so it ends as the area at the returned depth.
            ArDn(J) = PSpan(J) * A * 0.125 * (ArchAngle - Sin(ArchAngle))
            ArDn(J) = ArDn(J) - (Ac)

            FF = D + (Bv * Bv / (2 * Gravity * ArDn(J) * ArDn(J)))
            CriticalAngle = ArchAngle
            If FF > Du And ArchAngle > 3.151592653589793 Then GoTo NoICantFindIt
            ArchAngle = ArchAngle + 0.01F
            If ArchAngle > 6.283F Then GoTo NoICantFindIt
        Loop
NoICantFindIt:

        Ndas = 0
        ' When the loop stops on an energy increase, the depth kept is one 0.01 rad step past the
        ' minimum.
        DischargeCoeff(J) = D
        CriticalAngle = DischargeCoeff(J)


    End Sub


    ''' <summary>
    ''' Critical depth for rectangular, triangular and trapezoidal channels, built from r = Q²/g.
    ''' </summary>
    Public Function CritDepthCh(ByVal Q As Single, ByVal CNo As Integer) As Single
        ' Calculate critical depth for channels.
        Dim r, ht, mx, C1 As Single
Variables:

        r = Q ^ 2 / Gravity

InitialSection:

        ' Rectangle: (Q²/(g·b²))^(1/3); e.g. b=4, Q=40 and Gravity 32.2 give r≈49.7, ratio ≈3.11,
        ' depth ≈1.46.
        If InSx(CNo) = 0.0 And PSpan(CNo) > 0.0 Then
            ht = (r / (PSpan(CNo) ^ 2)) ^ 0.333
        Else
            ' Triangle: (2Q²/(g·z²))^0.2.
            If PSpan(CNo) = 0.0 And InSx(CNo) > 0.0 Then
                ht = (2.0 * r / (InSx(CNo) ^ 2)) ^ 0.2
            Else

                'Initialize variables.
                C1 = Q / (PSpan(CNo) ^ 2.5)
                ' For a trapezoid with small Q/b^2.5 the rectangular formula is used; otherwise a
                ' direct empirical fit in r, z and b is applied with no iteration.
                If C1 < 0.1 Then
                    ht = (r / (PSpan(CNo) ^ 2)) ^ 0.333
                    GoTo ChEnd
                End If
                mx = (InSx(CNo) ^ 0.75) * (PSpan(CNo) ^ 1.25)
                ht = r / mx
                ht = ht ^ 0.27
                ht = ht * 0.81
                ht = ht - (PSpan(CNo) / (30 * InSx(CNo)))
            End If
        End If
ChEnd: CritDepthCh = ht

    End Function    ' End function CritDepthCh

    ''' <summary>
    ''' Scans depth upward in 0.01 steps to the top and returns the first depth whose section factor
    ''' A·R^0.667 reaches Q·n/(k·√S), also storing it in NDepth(CNo). The result is rounded up to
    ''' the 0.01 grid.
    ''' </summary>
    Public Function NormalDepthCh(ByVal Q As Single, ByVal CNo As Integer) As Single
        Dim vl, ht, rt, ar, wp, ss As Single
Variables:

        vl = SLInv(CNo)
        ' With a flat or adverse slope, results are flagged stale and the critical depth already
        ' in DischargeCoeff is returned; NDepth is left unchanged.
        If vl <= 0.0 Then
            ResultsAreCurrent = False
            Msg = "Cannot compute Normal Depth on Line " & CNo.ToString & vbCr & "Invalid Channel Slope"
            Msg = Msg & vbCr & "Critical Depth Assumed"
            MessageBox.Show(Msg, "Invalid Channel Slope", MessageBoxButton.OK, MessageBoxImage.Hand)
            NormalDepthCh = DischargeCoeff(CNo)
            GoTo MethodExit
        End If
        ss = Q * ManningN(CNo) / (ManningCoefficient * (vl ^ 0.5))
        ' The wetted-perimeter branches mirror ChArea's rectangle, triangle and trapezoid cases.
        For ht = 0.01 To PRise(CNo) Step 0.01
            ar = ChArea(ht, CNo)
            If InSx(CNo) = 0.0 Then
                wp = PSpan(CNo) + 2.0 * ht
            Else
                If PSpan(CNo) = 0.0 Then
                    wp = 2.0 * ht * ((1.0 + (InSx(CNo) ^ 2)) ^ 0.5)
                Else
                    wp = PSpan(CNo) + (2.0 * ht * ((1.0 + (InSx(CNo) ^ 2)) ^ 0.5))
                End If
            End If
            rt = ar / wp
            If ar * (rt ^ 0.667) >= ss Then
                NormalDepthCh = ht
                NDepth(CNo) = ht
                GoTo MethodExit
            End If
        Next ht
        ' No depth up to the top carries the flow, so the top of channel is returned after a
        ' warning.
        Msg = "Cannot compute Normal Depth on Line " & CNo.ToString & vbCr & "Normal depth exceeded top of channel"
        Msg = Msg & vbCr & "Full Depth Assumed"
        MessageBox.Show(Msg, "Normal Depth for Channel", MessageBoxButton.OK, MessageBoxImage.Hand)
        NormalDepthCh = PRise(CNo)
        NDepth(CNo) = NormalDepthCh

MethodExit:

    End Function    ' End Function NormalDepthCh

    ''' <summary>
    ''' For a circular barrel of diameter PRise, finds a depth whose energy (depth + invert +
    ''' velocity head) is within 0.02 of WSEGL and returns WSEGL minus that velocity head, an HGL
    ''' elevation. The scan starts 0.01 above the larger of normal and critical depth; 0 signals
    ''' that no depth up to the crown matched.
    ''' </summary>
    Public Function GetPipeHGL(ByVal WSEGL As Single, ByVal LNo As Integer) As Single
        Dim H, A, V, VHd As Single
IProfileLimits:
        Dim MinDep As Single = NDepth(LNo)
        If DischargeCoeff(LNo) > MinDep Then MinDep = DischargeCoeff(LNo)

        For H = MinDep + 0.01 To PRise(LNo) Step 0.01
            ' CenterOffset is the centre-to-surface distance, positive below the centre. The angle
            ' is 2·atan(halfchord/offset) below the centre and π + 2·atan(offset/halfchord) above
            ' it; these module-level values are also used by CriticalArch.
            CenterOffset = (PRise(LNo) * 0.5) - H

            HalfChord = ((PRise(LNo) / 2) ^ 2 - CenterOffset * CenterOffset) ^ 0.5
AngleT:

            If CenterOffset = 0.0 Then
                ArchAngle = PI
                GoTo CentralAngle
            Else
                If CenterOffset < 0.0 Then
                    CenterOffset = CenterOffset * -1.0
                    ArchAngle = PI + (2.0 * Atan(CenterOffset / HalfChord))
                Else
                    ArchAngle = 2 * Atan(HalfChord / CenterOffset)
                End If
                GoTo CentralAngle
            End If
ComputeArea:

CentralAngle:

            ' Segment area D²/8·(θ − sin θ) times barrel count; at mid-depth θ=π gives half the
            ' circle, πD²/8.
            A = PRise(LNo) * PRise(LNo) * 0.125 * (ArchAngle - Sin(ArchAngle))
            A = A * BaseNodeCount(LNo)
ComputeVel:

            V = QCh(LNo) / A
ComputeVelHead:

            VHd = V ^ 2 / (2.0 * Gravity)
            If Abs(VHd + H + InvD(LNo) - WSEGL) <= 0.02 Then
                GetPipeHGL = WSEGL - VHd
                GoTo SimpleExit
            End If
        Next H
        GetPipeHGL = 0.0
SimpleExit:


    End Function    ' End Function GetPipeHGL

    ''' <summary>
    ''' Scans from 0.01 above critical depth (DischargeCoeff) and returns WSEGL minus the velocity
    ''' head at the first depth whose energy reaches WSEGL, an HGL elevation rather than a depth. If
    ''' the top is reached first, it warns, sets ErrorCalcStop and returns 0.
    ''' </summary>
    Public Function GetChannelDepth(ByVal WSEGL As Single, ByVal CNo As Integer) As Single
        Dim H, a4, v4 As Single
        GetChannelDepth = 0.0
        For H = DischargeCoeff(CNo) + 0.01 To PRise(CNo) Step 0.01
            a4 = ChArea(H, CNo)
            v4 = QCh(CNo) / a4
            If (v4 ^ 2 / (2.0 * Gravity)) + H + InvD(CNo) >= WSEGL Then
                GetChannelDepth = WSEGL - (v4 ^ 2 / (2.0 * Gravity))
                GoTo LastExit
            End If
        Next H
        Msg = "Channel was overtopped at Line " & CNo.ToString & vbCr & "HGL exceeded top of Channel"
        MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK, MessageBoxImage.Hand)
        ErrorCalcStop = True
LastExit:

    End Function    ' End Function GetChannelDepth

    ''' <summary>
    ''' Standard-step balance for a channel reach: downstream values come from HgDn, and the
    ''' upstream HGL is iterated until the energy equation closes within Tolr. EgU, EgJ and EgJa get
    ''' the upstream energy grade, and DischargeCoeff(CNo) bounds every trial before it is
    ''' recomputed.
    ''' </summary>
    Public Sub ChannelCalc(ByVal CNo As Integer)
        Dim wp, hr, sf1, sf2, va, k1, k2, s, UP, he, dh, t3 As Single
        Dim vh1, vh2 As Single
        Dim Cntr, Mcntr As Integer
        Dim UseCritical As Boolean
Variables:
        Cntr = 0
        Mcntr = 25

        Dim Tolr As Single
        ' HGL convergence tolerance, tighter for metric units.
        If GoMetric Then
            Tolr = 0.004
        Else
            Tolr = 0.015
        End If

DownProfile:

        DepD(CNo) = HgDn(CNo) - InvD(CNo)
        ArDn(CNo) = ChArea(DepD(CNo), CNo)
        VDn(CNo) = QCh(CNo) / ArDn(CNo)
        HvDn(CNo) = (VDn(CNo) ^ 2) / (2.0 * Gravity)
        vh1 = HvDn(CNo)
        EgD(CNo) = HgDn(CNo) + HvDn(CNo)
        ' s keeps the downstream HGL for the energy equation.
        s = HgDn(CNo)

DownstreamFrictionSlope:

        If InSx(CNo) = 0.0 Then
            wp = PSpan(CNo) + 2.0 * DepD(CNo)
        ElseIf PSpan(CNo) = 0.0 Then
            wp = 2.0 * DepD(CNo) * ((1.0 + (InSx(CNo) ^ 2)) ^ 0.5)
        Else
            wp = PSpan(CNo) + (2.0 * DepD(CNo) * ((1.0 + (InSx(CNo) ^ 2)) ^ 0.5))
        End If
        hr = ArDn(CNo) / wp
        ' Conveyance K = k·A·R^0.667/n, so friction slope is (Q/K)².
        k1 = ManningCoefficient * ArDn(CNo) * (hr ^ 0.667)
        k1 = k1 / ManningN(CNo)
        sf1 = (QCh(CNo) / k1) ^ 2

InitialGuess:        'Set Trial HGL

        ' First trial assumes the upstream depth equals the downstream depth.
        UP = InvU(CNo) + DepD(CNo)

        Do
            'Compute Values for Upstream Section
            ArUp(CNo) = ChArea(UP - InvU(CNo), CNo)
            DepU(CNo) = UP - InvU(CNo)
            VUp(CNo) = QCh(CNo) / ArUp(CNo)
            HvUp(CNo) = (VUp(CNo) ^ 2) / (2.0 * Gravity)
            vh2 = HvUp(CNo)

            'Wetted perimeter upstream Section
            If InSx(CNo) = 0.0 Then
                wp = PSpan(CNo) + 2.0 * DepU(CNo)
            ElseIf PSpan(CNo) = 0.0 Then
                wp = 2.0 * DepU(CNo) * ((1.0 + (InSx(CNo) ^ 2)) ^ 0.5)
            Else
                wp = PSpan(CNo) + (2.0 * DepU(CNo) * ((1.0 + (InSx(CNo) ^ 2)) ^ 0.5))
            End If
            hr = ArUp(CNo) / wp
            k2 = ManningCoefficient * ArUp(CNo) * (hr ^ 0.667)
            k2 = k2 / ManningN(CNo)
            sf2 = (QCh(CNo) / k2) ^ 2

            '   Compute Head Loss
            va = (sf1 + sf2) * 0.5
            ' Friction loss is the mean of downstream and upstream slopes times the reach length.
            t3 = ReachLengths(CNo) * va
            Cntr = Cntr + 1

            'Compute HGL and Compare to trial
            he = s + vh1 + t3 - vh2
            ' Computed HGL = downstream HGL + downstream velocity head + friction loss − upstream
            ' velocity head; dh is its mismatch with the trial.
            dh = he - UP
            If Abs(dh) <= Tolr Or UseCritical Then
                ' A converged HGL above the channel top on a positive slope is replaced by
                ' critical depth, and the upstream energy is rebuilt from it.
                If UP > InvU(CNo) + PRise(CNo) And SLInv(CNo) > 0.0 Then
                    DischargeCoeff(CNo) = CritDepthCh(QCh(CNo), CNo)
                    HgUp(CNo) = DischargeCoeff(CNo) + InvU(CNo)
                    DepU(CNo) = HgUp(CNo) - InvU(CNo)
                    ArUp(CNo) = ChArea(DepU(CNo), CNo)
                    VUp(CNo) = QCh(CNo) / ArUp(CNo)
                    HvUp(CNo) = (VUp(CNo) ^ 2) / (2.0 * Gravity)
                    EgU(CNo) = HgUp(CNo) + HvUp(CNo)
                    EgJ(CNo) = EgU(CNo)
                    EgJa(CNo) = EgU(CNo)
                    Exit Do
                End If
                UseCritical = False
                HgUp(CNo) = UP
                EgU(CNo) = UP + vh2
                EgJ(CNo) = EgU(CNo)
                EgJa(CNo) = EgU(CNo)
                Exit Do
            End If
            ' Half-step relaxation, e.g. trial 100.0 and computed 100.4 move the trial to 100.2;
            ' trials never drop below the critical-depth HGL.
            UP = UP + dh * 0.5
            If UP < DischargeCoeff(CNo) + InvU(CNo) Then UP = DischargeCoeff(CNo) + InvU(CNo)
            ' After 25 passes the trial is set to critical depth, and UseCritical forces
            ' acceptance on the next pass, which bounds the loop.
            If Not (Cntr < Mcntr) Then
                DischargeCoeff(CNo) = CritDepthCh(QCh(CNo), CNo)
                UP = DischargeCoeff(CNo) + InvU(CNo)
                UseCritical = True
            End If
        Loop

    End Sub


    ''' <summary>
    ''' Tests whether the crossing segment (X1,Y1)–(X2,Y2) meets the plan line of reach L, and if so
    ''' whether their elevation ranges overlap there. Results go to Crossing's Conflict fields and
    ''' DoTheyCrash.
    ''' </summary>
    Public Sub CrossConflict(ByVal L As Integer)

        Dim S1, S2 As System.Windows.Point
        S1.X = Crossing.X1
        S1.Y = Crossing.Y1
        S2.X = Crossing.X2
        S2.Y = Crossing.Y2
        Dim L1, L2 As System.Windows.Point

        L1.X = ReachStartXs(L)
        L1.Y = YcrdD(L)
        L2.X = ReachEndXs(L)
        L2.Y = Ycrd(L)

        Dim A1, A2, B1, B2, C1, C2 As Double

        A1 = S2.Y - S1.Y
        A2 = S2.X - S1.X
        ' Kept nonzero because the intersection Y below divides by it, so a crossing with equal X
        ' ends is treated as nearly vertical.
        If A2 = 0 Then A2 = 0.001

        B1 = L2.Y - L1.Y
        B2 = L2.X - L1.X
        C1 = L1.X - S1.X

        C2 = L1.Y - S1.Y

        Dim T, N As Double
        ' With directions (A2,A1) for the crossing and (B2,B1) for the reach, N is the parameter
        ' along the crossing and N1 along the reach; both in 0–1 means the segments meet. Parallel
        ' lines make T zero, and the Double divisions yield infinity or NaN, so no conflict is
        ' reported.
        T = B2 * A1 - A2 * B1
        N = (B2 * C2 - B1 * C1) / T

        Dim N1 As Double

        N1 = (A2 * C2 - A1 * C1) / T

        If N >= 0 And N <= 1 And N1 >= 0 And N1 <= 1 Then

            Dim X, Y As Double
            X = (C2 * A2 * B2 + A1 * B2 * S1.X - B1 * A2 * L1.X) / (A1 * B2 - B1 * A2)
            Y = S1.Y + (A1 / A2 * (X - S1.X))

            Crossing.ConflictX = X
            Crossing.ConflictY = Y
            Crossing.ConflictZ = 0
            Crossing.DoTheyCrash = False

            'Check if Pipe and Channel Conflict

            Dim ChanLn, Dx, Dy As Double
            Dim ZSlope, ZC1, ZCTop, ZC, ZPNext As Single
            ChanLn = 0
            ZSlope = 0
            ZC1 = 0
            ZCTop = 0
            ZC = 0
            ZPNext = 0
            'Get channel line ZSlope
GetChSlope:

            ' Crossing bottom is interpolated along its plan length from Z1 to Z2, and ZCTop adds
            ' Ht; a zero-length crossing leaves both at 0.
            Dx = S2.X - S1.X
            Dy = S2.Y - S1.Y
            ChanLn = Math.Sqrt(Dx ^ 2 + Dy ^ 2)
            If ChanLn > 0 Then

                ZSlope = (Crossing.Z2 - Crossing.Z1) / ChanLn
                'Compute ZC1, ZCTop
                Dx = X - S1.X
                Dy = Y - S1.Y

                ChanLn = Math.Sqrt(Dx ^ 2 + Dy ^ 2)

                ZC1 = Crossing.Z1 + (ChanLn * ZSlope)
                ZCTop = ZC1 + Crossing.Ht

                Crossing.ConflictZ = ZC1

            End If

            'Compute Pipe Elevation at Conflict Point
            Dx = X - ReachStartXs(L)
            ' Pipe invert at the point is InvD plus the plan distance from (ReachStartXs, YcrdD)
            ' times SLInv.
            Dy = Y - YcrdD(L)
            ChanLn = Math.Sqrt(Dx ^ 2 + Dy ^ 2)

            ZC = InvD(L) + ChanLn * SLInv(L)

            'Compute Pipe Elevation at Conflict Point 1 - Pipe Rise
            ZPNext = ZC + PRise(L)

            Crossing.ConflictLineDist = ChanLn
            ' Ranges overlap when the pipe crown is at or above the crossing bottom and the invert
            ' is at or below its top; e.g. pipe 100–102 and crossing 101–104 conflict.
            If ZPNext >= ZC1 And ZC <= ZCTop Then
                Crossing.DoTheyCrash = True
            Else
                Crossing.DoTheyCrash = False
            End If
        Else
            Crossing.ConflictX = 0
            Crossing.ConflictY = 0
            Crossing.ConflictZ = 0
            Crossing.DoTheyCrash = False
        End If

    End Sub


    ''' <summary>
    ''' Sizes an outlet apron: a median stone size from rise, flow and tailwater depth is snapped to
    ''' one of six classes that set stone size, length and thickness. Apron widths, flow depth and
    ''' velocity follow.
    ''' </summary>
    Public Sub ComputeApron(ByVal Q As Single, ByVal LineNo As Integer)

        Dim D As Single
        D = PRise(LineNo)
        Dim Dep As Single
        Dep = DepD(LineNo)
        ' Tailwater depth is floored at 0.4 of the rise; e.g. rise 3 and DepD 0.5 use 1.2.
        If Dep < D * 0.4 Then
            Dep = D * 0.4
        End If
        ' D50 = 0.2·D·(Q/(√g·D^2.5))^1.33·(D/TW), scaled by InchesPerFt and rounded to a whole
        ' number by CInt (half to even).
        ScourApronD50(LineNo) = 0.2 * D * Math.Pow(Q / (Math.Pow(Gravity, 0.5) * Math.Pow(D, 2.5)), 1.33)
        ScourApronD50(LineNo) = ScourApronD50(LineNo) * (D / Dep)

        ScourApronD50(LineNo) = ScourApronD50(LineNo) * InchesPerFt

        ScourApronD50(LineNo) = CInt(ScourApronD50(LineNo))

CheckFPS:
        If GoMetric Then GoTo CheckMet

SizeFPS:
        ' Cases are tested in order, so a value takes the first class whose limit it does not
        ' exceed; e.g. 7 gives class 3, D50 10, length 5·D and thickness 24.
        Select Case ScourApronD50(LineNo)
            Case Is <= 5.0
                ScourApronClass(LineNo) = 1
                ScourApronD50(LineNo) = 5.0
                ScourApronL(LineNo) = 4 * D
                ScourApronD(LineNo) = CInt(3.5 * ScourApronD50(LineNo))

            Case Is <= 6.0
                ScourApronClass(LineNo) = 2
                ScourApronD50(LineNo) = 6.0
                ScourApronL(LineNo) = 4 * D
                ScourApronD(LineNo) = CInt(3.3 * ScourApronD50(LineNo))

            Case Is <= 10.0
                ScourApronClass(LineNo) = 3
                ScourApronD50(LineNo) = 10.0
                ScourApronL(LineNo) = 5 * D
                ScourApronD(LineNo) = CInt(2.4 * ScourApronD50(LineNo))

            Case Is <= 14.0
                ScourApronClass(LineNo) = 4
                ScourApronD50(LineNo) = 14.0
                ScourApronL(LineNo) = 6 * D
                ScourApronD(LineNo) = CInt(2.2 * ScourApronD50(LineNo))

            Case Is <= 20.0
                ScourApronClass(LineNo) = 5
                ScourApronD50(LineNo) = 20.0
                ScourApronL(LineNo) = 7 * D
                ScourApronD(LineNo) = CInt(2.0 * ScourApronD50(LineNo))

            Case Is > 20.0
                ScourApronClass(LineNo) = 6
                ScourApronD50(LineNo) = 22.0
                ScourApronL(LineNo) = 8 * D
                ScourApronD(LineNo) = CInt(2.0 * ScourApronD50(LineNo))
        End Select

        GoTo ComputeWidths

CheckMet:
        If Not GoMetric Then GoTo ComputeWidths

SizeMet:
        ' Metric limits follow the same six-class pattern with their own sizes.
        Select Case ScourApronD50(LineNo)
            Case Is <= 125
                ScourApronClass(LineNo) = 1
                ScourApronD50(LineNo) = 125
                ScourApronL(LineNo) = 4 * D
                ScourApronD(LineNo) = CInt(3.5 * ScourApronD50(LineNo))

            Case Is <= 150
                ScourApronClass(LineNo) = 2
                ScourApronD50(LineNo) = 150
                ScourApronL(LineNo) = 4 * D
                ScourApronD(LineNo) = CInt(3.3 * ScourApronD50(LineNo))

            Case Is <= 250
                ScourApronClass(LineNo) = 3
                ScourApronD50(LineNo) = 250
                ScourApronL(LineNo) = 5 * D
                ScourApronD(LineNo) = CInt(2.4 * ScourApronD50(LineNo))

            Case Is <= 350
                ScourApronClass(LineNo) = 4
                ScourApronD50(LineNo) = 350
                ScourApronL(LineNo) = 6 * D
                ScourApronD(LineNo) = CInt(2.2 * ScourApronD50(LineNo))

            Case Is <= 500
                ScourApronClass(LineNo) = 5
                ScourApronD50(LineNo) = 500
                ScourApronL(LineNo) = 7 * D
                ScourApronD(LineNo) = CInt(2.0 * ScourApronD50(LineNo))

            Case Is > 500
                ScourApronClass(LineNo) = 6
                ScourApronD50(LineNo) = 550
                ScourApronL(LineNo) = 8 * D
                ScourApronD(LineNo) = CInt(2.0 * ScourApronD50(LineNo))
        End Select

ComputeWidths:

        ' Upstream width is the barrels' total span plus two spans; the apron flares by 0.67 of
        ' its length downstream.
        ScourApronWUp(LineNo) = PSpan(LineNo) * (BaseNodeCount(LineNo) + 2)
        ScourApronW(LineNo) = ScourApronWUp(LineNo) + 0.67 * ScourApronL(LineNo)
        ' Q is replaced by the line's flow here, so the argument affects only the stone size.
        Q = QCh(LineNo)

ComputeRock:
        If GoMetric Then
            ' Apron flow depth comes from unit discharge Q/W with a unit-dependent coefficient; a
            ' higher starting HGL (StartHG read with Val) over the invert replaces it. Velocity is
            ' Q over that depth times the downstream width.
            ScourApronWd(LineNo) = 0.467 * ((Q / ScourApronW(LineNo)) ^ 0.67)
        Else
            ScourApronWd(LineNo) = 0.314 * ((Q / ScourApronW(LineNo)) ^ 0.67)
        End If
        If Val(StartHG(LineNo)) > InvD(LineNo) + ScourApronWd(LineNo) Then
            ScourApronWd(LineNo) = Val(StartHG(LineNo)) - InvD(LineNo)
        End If
        ScourApronVel(LineNo) = Q / (ScourApronWd(LineNo) * ScourApronW(LineNo))

    End Sub          ' End Sub ComputeApron

End Module
