' Runs the hydraulic analysis of one culvert barrel, chosen by the index SNo into shared
' per-barrel arrays. ComputeCulv clears that barrel's results and picks an entrance-loss
' coefficient. It finds critical depth for the shape, lifts the outlet grade line to at least
' invert plus critical depth, then solves the barrel energy balance: inline for circles, in
' BoxCalc for boxes, in ArchCalc for arches. That outlet-control headwater is compared with two
' inlet-control equations, and on request SuperCritCulv locates a hydraulic jump. The routines
' share module-level scratch fields, so they are not reentrant and must run in the order
' ComputeCulv calls them. Circles are described by segment angle, boxes by depth, and arches as
' the upper half of an ellipse twice the rise tall.
Imports System.Windows

Module CulvertMod

#Region "    Dimensions"
    '   culvert channel functions
    Dim Ho As Single
    ''' <summary>
    ''' Target conveyance for the normal-depth scans, Q·n/(ManEq·√slope); a trial depth is accepted
    ''' once A·R^0.667 reaches it.
    ''' </summary>
    Dim Check As Single
    Dim Wp As Single
    ''' <summary>
    ''' Shared trial variable: a central angle in radians for circular and arch sections, a depth
    ''' for box sections; SuperCritCulv resets it before use.
    ''' </summary>
    Dim T As Double
    ''' <summary>
    ''' Half the area of the arch's full ellipse (span by twice the rise), set by ComputeCulv for
    ''' shapes 2 and 3. CriticalArch and ArchCalc subtract it so arch areas count only the part
    ''' above the springline; HalfWP is the matching half arc perimeter.
    ''' </summary>
    Dim HalfArea As Single
    Dim HalfWP As Single
    ''' <summary>
    ''' Critical velocity head plus critical depth, divided by the rise, added into the unsubmerged
    ''' inlet-control ratio; ComputeCulv zeros it before each run.
    ''' </summary>
    Dim HcOvrD As Single
    Dim QBC As Single
    Dim Ndas As Int32
    Dim HrUp As Single
    Dim HrDn As Single

    ''' <summary>
    ''' Search phase flag for the scan loops: 0 while stepping, 1 once the best trial (TLess) is
    ''' being re-evaluated against the tolerance.
    ''' </summary>
    Dim Fin As Int32
    Dim QNb As Single
    Dim Fee As Single
    Dim Tcr As Single
    Dim Tx As Single
    Dim r As Single
    ''' <summary>
    ''' 1 when the barrel is taken as full at the upstream end, so the computed upstream level D22
    ''' is judged directly instead of scanning trials.
    ''' </summary>
    Dim Stp As Int32
    ''' <summary>
    ''' Trial value that gave the smallest mismatch so far; D14 holds that smallest mismatch, D13
    ''' the current one, and D22 the upstream grade-line elevation the energy balance predicts for
    ''' the current trial.
    ''' </summary>
    Dim TLess As Single
    Dim D14 As Single
    Dim D13 As Single
    Dim D22 As Single

#End Region

#Region "   Culvert Geometry procedures"
    ''' <summary>
    ''' Maps the stored shape code to its display label; codes outside 0 to 3 return an empty
    ''' string.
    ''' </summary>
    Public Function GetCulvShape(C As Int32) As String
        Dim st As String = ""

        Select Case C
            Case 0
                st = "Circular"
            Case 1
                st = "Rectangular"
            Case 2
                st = "Arch"
            Case 3
                st = "Arch - OB"
        End Select
        Return st
    End Function

    ''' <summary>
    ''' Maps the inlet edge code to its label; codes outside 0 to 3 return an empty string.
    ''' </summary>
    Public Function GetInletEdge(C As Int32) As String
        Dim st As String = ""
        Select Case C
            Case 0
                st = "Projecting"
            Case 1
                st = "Square Edge/ Hdwall"
            Case 2
                st = "Mitered to Slope"
            Case 3
                st = "Beveled"
        End Select
        Return st
    End Function

    ''' <summary>
    ''' Maps the material code to its label; codes outside 0 to 5 return an empty string.
    ''' </summary>
    Public Function GetCulvMaterial(C As Int32) As String
        Dim st As String = ""
        Select Case C
            Case 0
                st = "Concrete"
            Case 1
                st = "Corrugated Steel"
            Case 2
                st = "Corrugated Aluminum"
            Case 3
                st = "PVC"
            Case 4
                st = "HDPE"
            Case 5
                st = "Corrugated Poly"
        End Select
        Return st
    End Function

    ''' <summary>
    ''' Sets the shared entrance-loss coefficient JLC from the inlet edge code, and for edge 0 also
    ''' from the shape code; ComputeCulv multiplies the upstream velocity head by it. Under edge 0,
    ''' shape codes other than 0, 1, 2, 3 and 5 leave JLC unchanged, as do edge codes outside 0 to
    ''' 3, so it keeps the last value set.
    ''' </summary>
    Public Sub GetJLC(SNo As Int32)

        Select Case InlEdge(SNo)
            Case 0
                Select Case CuShape(SNo)
                    Case 2, 3
                        JLC = 0.9
                    Case 0, 1, 5
                        JLC = 0.5
                End Select
            Case 1
                JLC = 0.5
            Case 2
                JLC = 0.7
            Case 3
                JLC = 0.2
        End Select

    End Sub

    ''' <summary>
    ''' Steps the segment angle T from 0.5 rad by 0.01, computing depth dh = D/2·(1−cos(T/2)), area
    ''' A = D²/8·(T−sin T) and Ho = dh + Q²/(2·g·A²). The scan stops at the first angle where Ho
    ''' grows, just past its minimum, so Cd, ArDn and Tcr all describe that stopping angle. For
    ''' example T = π gives dh = D/2 and half the full area. With zero flow Ho is just dh, which
    ''' rises at once, so the scan stops at T = 0.51.
    ''' </summary>
    Public Sub CriticalDepth(SNo As Int32)

        Dim dh As Single
        Ho = 100000

        T = 0.5

        While T <= 6.28
            dh = PRise(SNo) * 0.5 * (1 - Math.Cos(T * 0.5))
            Dim dhc As Single = Ho
            ArDn(SNo) = PRise(SNo) * PRise(SNo) * 0.125 * (T - Math.Sin(T))
            Ho = dh + QCh(SNo) * QCh(SNo) / (2 * g * ArDn(SNo) * ArDn(SNo))
            Tcr = T
            ' The T > 0.5 guard keeps the first step, whose predecessor is the large seed, from
            ' being judged.
            If Ho > dhc And T > 0.5 Then Exit While
            T += 0.01
        End While

        If T > 6.28 Then
            Cd(SNo) = PRise(SNo)
            ArDn(SNo) = Math.PI * PRise(SNo) ^ 2 * 0.25
        End If
        Ndas = 0

        Cd(SNo) = dh
        ' Dividing by the rise makes the ratio dimensionless so ComputeCulv can add it to the
        ' other headwater-to-rise terms.
        HcOvrD = (QCh(SNo) / ArDn(SNo)) ^ 2 / (2 * g)
        HcOvrD = (HcOvrD + Cd(SNo)) / PRise(SNo)

    End Sub
    ''' <summary>
    ''' Finds uniform-flow depth in a circular barrel by stepping the angle from 0.05 rad and
    ''' accepting the first angle whose A·R^0.667 reaches Check, with R = D/4·(1−sin T/T). The slope
    ''' is the invert drop over the barrel length BrWid. A flat or adverse slope, or a scan that
    ''' never reaches Check, reports the full rise. On success ArDn keeps the accepted area.
    ''' </summary>
    Public Sub NormalDepth(SNo As Int32)
        Dim Depth As Single
        SLInv(SNo) = (InvU(SNo) - InvD(SNo)) / BrWid(SNo)

        If SLInv(SNo) <= 0 Then
            Ndepth(SNo) = PRise(SNo)
            Exit Sub
        End If
        Check = QCh(SNo) * NvCh(SNo) / (ManEq * SLInv(SNo) ^ 0.5)
        T = 0.05
        While T <= 6.283
            Depth = PRise(SNo) / 2 * (1 - Math.Cos(T / 2))
            ArDn(SNo) = PRise(SNo) ^ 2 / 8 * (T - Math.Sin(T))
            HrDn = PRise(SNo) / 4 * (1 - Math.Sin(T) / T)
            If ArDn(SNo) * HrDn ^ 0.667 >= Check Then
                Ndepth(SNo) = Depth
                Exit Sub
            End If
            T += 0.01
        End While
        T = 2 * Math.PI
        Depth = PRise(SNo)
        Ndepth(SNo) = Depth
    End Sub
    ''' <summary>
    ''' Box counterpart that steps depth by 0.02 up to the rise. The wetted perimeter is 2·depth +
    ''' span, and the top is added only at full depth. A non-positive slope, or no depth reaching
    ''' Check, gives the full rise and full area.
    ''' </summary>
    Public Sub NormalDepthBox(SNo As Int32)
        Dim Depth As Single
        SLInv(SNo) = (InvU(SNo) - InvD(SNo)) / BrWid(SNo)
        If SLInv(SNo) <= 0 Then
            Ndepth(SNo) = PRise(SNo)
            ArDn(SNo) = PRise(SNo) * PSpan(SNo)
            Exit Sub
        End If
        Check = QCh(SNo) * NvCh(SNo) / (ManEq * SLInv(SNo) ^ 0.5)
        Dim c As Double = PRise(SNo)
        T = 0.02
        While T <= c
            ArDn(SNo) = T * PSpan(SNo)
            If T >= PRise(SNo) Then
                Wp = 2 * PRise(SNo) + 2 * PSpan(SNo)
            Else
                Wp = 2 * T + PSpan(SNo)
            End If
            HrDn = ArDn(SNo) / Wp
            If ArDn(SNo) * HrDn ^ 0.667 >= Check Then
                Ndepth(SNo) = T
                Exit Sub
            End If
            T += 0.02
        End While

        T = PRise(SNo)
        Depth = PRise(SNo)
        Ndepth(SNo) = Depth
        ArDn(SNo) = PRise(SNo) * PSpan(SNo)
    End Sub
    ''' <summary>
    ''' Arch normal depth on the half-ellipse model. r is a height in an ellipse of height h =
    ''' 2·rise, stepped by 0.01 from just above the springline, and depth is r − h/2. Area is the
    ''' ellipse segment below r minus the lower half pdp, with roughness from GetCompNv. SLInv is
    ''' read, not computed, so it must already hold this barrel's slope. When the slope is not
    ''' positive, the loop stops once the area reaches half the ellipse. The loop variable r is
    ''' local and shadows the module field r.
    ''' </summary>
    Public Sub NormalDepthArch(SNo As Int32)
        Dim pdp As Single
        Dim ar As Single
        Dim h As Single = PRise(SNo) * 2
        Dim s As Single = PSpan(SNo)

        pdp = Math.PI * h * s * 0.25 * 0.5

        For r As Single = 0.5 * h + 0.05 To h Step 0.01
            Ndepth(SNo) = r - 0.5 * h
            ar = h * s / 4 * (Math.Acos(1 - 2 * r / h) - (1 - 2 * r / h) * Math.Sqrt(4 * r / h - 4 * r ^ 2 / h ^ 2))
            ar -= pdp
            If SLInv(SNo) > 0 Then
                Check = QCh(SNo) * GetCompNv(SNo, r) / (ManEq * SLInv(SNo) ^ 0.5)
                HrDn = ar / WpArch(SNo, r)
            Else
                Check = pdp
                HrDn = 1
            End If
            If ar * HrDn ^ 0.667 >= Check Then Exit Sub

        Next
    End Sub

    ''' <summary>
    ''' Critical depth for arch shapes by the same minimum search as CriticalDepth. The angle starts
    ''' just past π, the springline. Depth and area are measured above it by subtracting h/2 and
    ''' HalfArea, so ComputeCulv must set HalfArea first. The area uses span·h/8·(T−sin T), the
    ''' circle-segment formula stretched to the ellipse's width. At the end Tcr is overwritten with
    ''' the depth Cd, not the angle.
    ''' </summary>
    Public Sub CriticalArch(SNo As Int32)
        Dim dh As Single
        Dim hgc As Single
        Dim h As Single

        Ho = 100000
        h = PRise(SNo) * 2
        T = Math.PI + 0.01

        While T <= 6.283
            dh = h * 0.5 * (1 - Math.Cos(T * 0.5))
            dh -= h * 0.5
            hgc = Ho
            ArDn(SNo) = PSpan(SNo) * h * 0.125 * (T - Math.Sin(T))
            ArDn(SNo) -= HalfArea
            Ho = dh + QCh(SNo) * QCh(SNo) / (2 * g * ArDn(SNo) * ArDn(SNo))
            Tcr = T
            If Ho > hgc And T > Math.PI + 0.01 Then Exit While
            T += 0.01
        End While
        Ndas = 0
        Cd(SNo) = dh

        Tcr = Cd(SNo)
        HcOvrD = (QCh(SNo) / ArDn(SNo)) ^ 2 / (2 * g)
        HcOvrD = (HcOvrD + Cd(SNo)) / PRise(SNo)

    End Sub

    ''' <summary>
    ''' WS1 is the downstream water-surface elevation and DoSuper enables the supercritical jump
    ''' check. Every result array for SNo is zeroed first, so values from an earlier run never
    ''' survive into this one.
    ''' </summary>
    Public Sub ComputeCulv(SNo As Int32, WS1 As Single, DoSuper As Boolean)
        ' computes culvert water rise and outlet velocity
        Dim MinDepth As Single = 0.05
        Dim Ar As Single

        VelCh(SNo) = 0
        HgDn(SNo) = 0
        HgUp(SNo) = 0
        HvDn(SNo) = 0
        HvUp(SNo) = 0
        HgJ(SNo) = 0
        ChEGL(SNo) = 0
        EgD(SNo) = 0
        EgU(SNo) = 0
        EgJ(SNo) = 0
        SeDn(SNo) = 0
        SeUp(SNo) = 0
        ArDn(SNo) = 0
        ArUp(SNo) = 0
        TotConvey(SNo) = 0
        DepD(SNo) = 0
        DepU(SNo) = 0
        Cd(SNo) = 0
        Ndepth(SNo) = 0
        InletControl(SNo) = 0
        InlControl(SNo) = False
        HgJ2(SNo) = 0
        HgJ1(SNo) = 0
        JmpLoc(SNo) = 0
        JmpLen(SNo) = 0
        Jump(SNo) = False

        Try

10:
            HcOvrD = 0
            Dim Hio As Single = 0

            HgJ2(SNo) = 0
            HgJ1(SNo) = 0
            HvJ2(SNo) = 0
            HvJ1(SNo) = 0
            JmpLoc(SNo) = 0
            JmpLen(SNo) = 0
            Jump(SNo) = False

            Ho = 1000000
            ' JLC must be set before the headwater step near the end, which multiplies HvUp by it.
            GetJLC(SNo)
            ' HalfArea and HalfWP must be set before CriticalArch and ArchCalc, which subtract or
            ' add them.
            If CuShape(SNo) = 2 Or CuShape(SNo) = 3 Then
                HalfArea = Math.PI * PSpan(SNo) * PRise(SNo) * 2 * 0.25 * 0.5
                HalfWP = Math.PI * (PSpan(SNo) + PRise(SNo) * 2) * 0.5 * 0.5
            End If

            ' The outlet grade line starts at the given water surface; each shape branch then
            ' raises it to at least invert plus critical depth, so the calculations never start
            ' from a supercritical outlet level.
            HgDn(SNo) = WS1
            Select Case CuShape(SNo)
                Case 0
                    '***compute critical depth
                    ' parts of circle
                Case 1
                    '   varying top
                    QBC = (QCh(SNo) / PSpan(SNo)) ^ 2
                    ' Box critical depth in closed form: the cube root (0.333 exponent) of q²/g
                    ' with q = Q/span, capped at the rise. For example Q = 60 and span 4 give q =
                    ' 15 and q² = 225 before dividing by g.
                    Cd(SNo) = (QBC / g) ^ 0.333
                    If Cd(SNo) > PRise(SNo) Then Cd(SNo) = PRise(SNo)
                    HcOvrD = (QCh(SNo) / (PSpan(SNo) * Cd(SNo))) ^ 2 / (2 * g)
                    HcOvrD = (HcOvrD + Cd(SNo)) / PRise(SNo)
                    Ndas = 0
                    If HgDn(SNo) < InvD(SNo) + Cd(SNo) Then
                        HgDn(SNo) = InvD(SNo) + Cd(SNo)
                    End If
                    ' BoxCalc and ArchCalc fill HgUp and DepU themselves, so those shapes jump
                    ' past the circular search to label 429.
                    BoxCalc(SNo)
                Case 2, 3
                    CriticalArch(SNo)
                    If HgDn(SNo) < InvD(SNo) + Cd(SNo) Then
                        HgDn(SNo) = InvD(SNo) + Cd(SNo)
                    End If
                    ArchCalc(SNo)
            End Select
            If CuShape(SNo) <> 0 Then GoTo 429

            Dim D2 As Single
            CriticalDepth(SNo)

            If HgDn(SNo) < InvD(SNo) + Cd(SNo) Then
                HgDn(SNo) = InvD(SNo) + Cd(SNo)
            End If
325:
            D2 = HgDn(SNo) - InvD(SNo)
            Dim ThDn As Single
            ' At or above the crown the outlet section is full: full circular area and angle 2π.
            If D2 >= PRise(SNo) Then
                ArDn(SNo) = PRise(SNo) * PRise(SNo) * 0.78525
                ThDn = 2 * Math.PI
            Else
                ' Converts outlet depth D2 to the segment angle: Ar is the distance from the
                ' centre down to the surface and Tx the half chord. For example D = 2 and D2 = 0.5
                ' give Ar = 0.5, Tx ≈ 0.866, ThDn = 2·atan(1.732) ≈ 2.094 rad and area 0.5·(2.094
                ' − 0.866) ≈ 0.614. A surface above the centre makes Ar negative, so π is added.
                Ar = PRise(SNo) * 0.5 - D2
                Tx = ((PRise(SNo) * 0.5) ^ 2 - Ar * Ar) ^ 0.5
                Select Case Ar
                    Case 0
                        ThDn = Math.PI
                    Case Is < 0
                        Ar *= -1
                        ThDn = Math.PI + 2 * Math.Atan(Ar / Tx)
                    Case Else
                        ThDn = 2 * Math.Atan(Tx / Ar)
                End Select
                ArDn(SNo) = PRise(SNo) * PRise(SNo) * 0.125 * (ThDn - Math.Sin(ThDn))
            End If

            HrDn = PRise(SNo) * 0.25 * (1 - Math.Sin(ThDn) / ThDn)
            VDn(SNo) = QCh(SNo) / ArDn(SNo)
            ' Friction slope in Manning's form, Q·n/(ManEq·A·R^0.667), squared on the next line.
            SeDn(SNo) = QCh(SNo) * NvCh(SNo) / (ManEq * ArDn(SNo) * HrDn ^ 0.667)
            SeDn(SNo) = SeDn(SNo) * SeDn(SNo)
            HvDn(SNo) = VDn(SNo) * VDn(SNo) / (2 * g)
            DepD(SNo) = HgDn(SNo) - InvD(SNo)
            If DepD(SNo) > PRise(SNo) Then DepD(SNo) = PRise(SNo)
            '1/22/99 Set theta up to 2 pi for full flow conditions
            If HgDn(SNo) >= PRise(SNo) + InvU(SNo) Then ThDn = 2 * Math.PI

            ' Fin and TLess start clear and D14 huge, so the first mismatch becomes the best. Stp
            ' = 1 when the outlet level reaches the upstream crown; the barrel is then taken as
            ' full and no angle scan is done.
            Fin = 0
            TLess = 0
            D14 = 10000000
            If HgDn(SNo) >= PRise(SNo) + InvU(SNo) Then
                Stp = 1
            Else
                Stp = 0
            End If
            '  interval to hit hg up for backwater
            '**start at critical depth and go toward greater depth
            '   this gets ho up and we can test for hj
            If HgDn(SNo) >= PRise(SNo) + InvU(SNo) Then GoTo 365

            ' The scan starts at the critical angle; TestAngle steps to Tcr + 0.01 before the
            ' first evaluation and continues by 0.01 rad while the angle is at most 6.28.
            ThDn = Tcr

            GoTo TestAngle
NextAngle:
            ThDn += 0.01
355:
            ' Label 355 turns the trial angle into an upstream depth and grade-line elevation,
            ' then label 370 evaluates that trial.
            D2 = PRise(SNo) * 0.5 * (1 - Math.Cos(ThDn * 0.5))
            HgUp(SNo) = D2 + InvU(SNo)
            GoTo 370
365:
            HgUp(SNo) = HgDn(SNo)
370:
            ' Upstream section for the trial: area, hydraulic radius, velocity, friction slope and
            ' velocity head. TotConvey keeps ManEq·A·R^0.667/n for the last trial evaluated.
            ArUp(SNo) = PRise(SNo) * PRise(SNo) * 0.125 * (ThDn - Math.Sin(ThDn))
            HrUp = PRise(SNo) * 0.25 * (1 - Math.Sin(ThDn) / ThDn)
            VUp(SNo) = QCh(SNo) / ArUp(SNo)
            SeUp(SNo) = QCh(SNo) * NvCh(SNo) / (ManEq * ArUp(SNo) * HrUp ^ 0.667)
            SeUp(SNo) = SeUp(SNo) * SeUp(SNo)
            TotConvey(SNo) = ManEq * ArUp(SNo) * HrUp ^ 0.667
            TotConvey(SNo) = TotConvey(SNo) / NvCh(SNo)
            HvUp(SNo) = VUp(SNo) * VUp(SNo) / (2 * g)
            Dim avSe As Single
            avSe = (SeUp(SNo) + SeDn(SNo)) * 0.5
            SLInv(SNo) = (InvU(SNo) - InvD(SNo)) / BrWid(SNo)
            ' Whole-barrel energy balance: the upstream grade line implied by the trial equals the
            ' outlet grade line plus length times average friction slope plus outlet velocity head
            ' minus upstream velocity head. The search wants the trial whose own HgUp matches this
            ' D22.
            D22 = BrWid(SNo) * avSe + HgDn(SNo) + HvDn(SNo) - HvUp(SNo)
            ' Exits: reaching the critical angle accepts critical depth. After the scan, with Fin
            ' = 1, the best trial is accepted if within MinDepth; otherwise control goes to the
            ' full-barrel trial at 421.
            If ThDn = Tcr Then GoTo 424
            If Math.Abs(HgUp(SNo) - D22) < MinDepth And Fin = 1 Then GoTo 424
            If Fin = 1 Then GoTo 421
            ' D14 = D13 holds right after the update exactly when this trial is the best so far or
            ' tied, so on ties TLess moves to the later angle.
            D13 = Math.Abs(D22 - HgUp(SNo))
            If D13 < D14 Then D14 = D13
            If D14 = D13 Then TLess = ThDn
            ' With the barrel already full, D22 is taken directly at 420 without scanning.
            If Stp = 1 Then GoTo 420
TestAngle:
            ' When the scan runs past 6.28, the best angle TLess is re-evaluated once with Fin = 1
            ' for the tolerance test.
            If ThDn <= 6.28 Then GoTo NextAngle
            Fin = 1
            ThDn = TLess
            GoTo 355
420:
            ' The full-flow result D22 is kept unless it lies below the upstream crown or below
            ' the outlet level; in that case the search falls back to the critical angle and
            ' leaves through the ThDn = Tcr test.
            HgUp(SNo) = D22
            If D22 < InvU(SNo) + PRise(SNo) Or D22 < HgDn(SNo) Then GoTo 422
            GoTo 424

421:
            ' No part-full angle balanced within tolerance, so the barrel is tried full: angle 2π,
            ' upstream level at the crown, and Stp = 1 so the recomputed D22 is judged at 420.
            ThDn = 2 * Math.PI
            Stp = 1
            HgUp(SNo) = InvU(SNo) + PRise(SNo)
            Fin = 0
            GoTo 370
422:
            ThDn = Tcr
            GoTo 355
424:
            D13 = 0
            Fin = 0
            TLess = 0
            ' DepU can exceed the rise here; it is capped after label 429.
            DepU(SNo) = HgUp(SNo) - InvU(SNo)

429:
            If DepU(SNo) > PRise(SNo) Then DepU(SNo) = PRise(SNo)

            Dim Pd1 As Single = 0
            Dim Pd2 As Single = 0
            Select Case CuShape(SNo)

                Case 0
                    ' Ar now holds the full barrel area for the inlet equations: πD²/4 for a
                    ' circle, rise·span for a box, and π/4·rise·span for arches.
                    Ar = Math.PI * 0.25 * PRise(SNo) ^ 2

                Case 1
                    Ar = PRise(SNo) * PSpan(SNo)

                Case 2, 3
                    Ar = Math.PI * 0.25 * PRise(SNo) * PSpan(SNo)
            End Select
            'inlet control section
            Select Case InlEdge(SNo)
                ' Submerged inlet coefficients HDS5c and HDS5y are chosen by edge and shape, and
                ' for circles under edges 0 and 1 also by material, where codes 1 and 2 get their
                ' own pair. Hio is a slope term: −0.5·slope for edges 0, 1 and 3, and +0.7·slope
                ' for edge 2.
                Case 0
                    Hio = SLInv(SNo) * -0.5

                    Select Case CuShape(SNo)
                        Case 0
                            Select Case CulvMat(SNo)
                                Case 1, 2
                                    HDS5c = 0.0553
                                    HDS5y = 0.54
                                Case Else
                                    HDS5c = 0.0317
                                    HDS5y = 0.69
                            End Select
                        Case 1
                            HDS5c = 0.0419
                            HDS5y = 0.64
                        Case 2, 3, 4
                            HDS5c = 0.0496
                            HDS5y = 0.57
                        Case 5
                            HDS5c = 0.0317
                            HDS5y = 0.69
                    End Select
                Case 1
                    Hio = SLInv(SNo) * -0.5

                    Select Case CuShape(SNo)
                        Case 0
                            Select Case CulvMat(SNo)
                                Case 1, 2
                                    HDS5c = 0.0379
                                    HDS5y = 0.69
                                Case Else
                                    HDS5c = 0.0398
                                    HDS5y = 0.67
                            End Select
                        Case 1
                            HDS5c = 0.04
                            HDS5y = 0.8
                        Case 2, 3, 4
                            HDS5c = 0.0379
                            HDS5y = 0.69
                        Case 5
                            HDS5c = 0.0398
                            HDS5y = 0.67
                    End Select

                Case 2
                    Hio = SLInv(SNo) * 0.7
                    Select Case CuShape(SNo)
                        Case 0
                            HDS5c = 0.0463
                            HDS5y = 0.75
                        Case 1
                            HDS5c = 0.0463
                            HDS5y = 0.75
                        Case 2, 3, 4
                            HDS5c = 0.0463
                            HDS5y = 0.75
                        Case 5
                            HDS5c = 0.0463
                            HDS5y = 0.77
                    End Select
                Case 3
                    Hio = SLInv(SNo) * -0.5

                    Select Case CuShape(SNo)
                        Case 0
                            HDS5c = 0.03
                            HDS5y = 0.74
                        Case 1
                            HDS5c = 0.0327
                            HDS5y = 0.75
                        Case 2, 3, 4
                            HDS5c = 0.0269
                            HDS5y = 0.77

                        Case 5
                            HDS5c = 0.0368
                            HDS5y = 0.83
                    End Select
            End Select

            ' Submerged ratio HW/D = HDS5c·(Ku·Q/(A·D^0.5))² + HDS5y + Hio. It becomes Pd1 only
            ' when the upstream grade line plus velocity head reaches the inlet crown; otherwise
            ' Pd1 is zero and the unsubmerged form wins below.
            D2 = HDS5c * (Ku * QCh(SNo) / (Ar * PRise(SNo) ^ 0.5)) ^ 2
            D2 = D2 + HDS5y + Hio
            If HgUp(SNo) + 1 * HvUp(SNo) >= InvU(SNo) + PRise(SNo) Then
                Pd1 = D2 * PRise(SNo)
            Else
                Pd1 = 0
            End If
            ' Unsubmerged coefficients HDS5K and HDS5M use the same keys. For edge 3 with shape
            ' codes 1 or 5, Hio and HcOvrD are zeroed, so the ratio becomes
            ' HDS5K·(Ku·Q/(A·D^0.5))^HDS5M alone.
            Select Case InlEdge(SNo)
                Case 0
                    Hio = SLInv(SNo) * -0.5
                    Select Case CuShape(SNo)
                        Case 0
                            Select Case CulvMat(SNo)
                                Case 1, 2
                                    HDS5K = 0.034
                                    HDS5M = 1.5
                                Case Else
                                    HDS5K = 0.0045
                                    HDS5M = 2
                            End Select

                        Case 1
                            HDS5K = 0.0145
                            HDS5M = 1.75
                        Case 2, 3, 4
                            HDS5K = 0.034
                            HDS5M = 1.5
                        Case 5
                            HDS5K = 0.0045
                            HDS5M = 2
                    End Select
                Case 1
                    Hio = SLInv(SNo) * -0.5
                    Select Case CuShape(SNo)
                        Case 0
                            Select Case CulvMat(SNo)
                                Case 1, 2
                                    HDS5K = 0.0078
                                    HDS5M = 2
                                Case Else
                                    HDS5K = 0.0098
                                    HDS5M = 2
                            End Select

                        Case 1
                            HDS5K = 0.061
                            HDS5M = 0.75
                        Case 2, 3, 4
                            HDS5K = 0.0083
                            HDS5M = 2
                        Case 5
                            HDS5K = 0.0098
                            HDS5M = 2
                    End Select
                Case 2
                    Hio = SLInv(SNo) * 0.7
                    Select Case CuShape(SNo)
                        Case 0
                            HDS5K = 0.021
                            HDS5M = 1.33
                        Case 1
                            HDS5K = 0.021
                            HDS5M = 1.33
                        Case 2, 3, 4
                            HDS5K = 0.03
                            HDS5M = 1
                        Case 5
                            HDS5K = 0.021
                            HDS5M = 1.33
                    End Select
                Case 3
                    Hio = SLInv(SNo) * -0.5
                    Select Case CuShape(SNo)
                        Case 0
                            HDS5K = 0.0018
                            HDS5M = 2.5
                        Case 1
                            Hio = 0
                            HcOvrD = 0
                            HDS5K = 0.498
                            HDS5M = 0.667
                        Case 2, 3, 4
                            HDS5K = 0.003
                            HDS5M = 2
                        Case 5
                            Hio = 0
                            HcOvrD = 0
                            HDS5K = 0.536
                            HDS5M = 0.622
                    End Select
            End Select
            ' Unsubmerged ratio with a worked case: box, edge 1 (K = 0.061, M = 0.75), flow term
            ' 2, HcOvrD 0.6 and slope 0.01. Then 2^0.75 ≈ 1.682, times K ≈ 0.103, plus 0.6, minus
            ' 0.005 gives ≈ 0.698. With rise 4, Pd2 ≈ 2.79 above the inlet invert.
            D2 = HcOvrD + HDS5K * (Ku * QCh(SNo) / (Ar * PRise(SNo) ^ 0.5)) ^ HDS5M
            D2 = D2 + Hio
            Pd2 = D2 * PRise(SNo)
            ' The inlet-control headwater is the inlet invert plus the larger of the two forms.
            If Pd2 > Pd1 Then
                InletControl(SNo) = InvU(SNo) + Pd2
            Else
                InletControl(SNo) = InvU(SNo) + Pd1
            End If
            ' Inlet control governs when its headwater exceeds the outlet-control headwater, the
            ' upstream grade line plus the entrance loss JLC·HvUp. Under outlet control EgJ adds
            ' the remaining velocity head, and in every case EgJ is raised to at least EgU.
            If InletControl(SNo) > HgUp(SNo) + JLC * HvUp(SNo) Then
                InlControl(SNo) = True
            Else
                InlControl(SNo) = False
            End If
            If InlControl(SNo) = True Then
                HgJ(SNo) = InletControl(SNo)
                EgJ(SNo) = HgJ(SNo)
            Else
                HgJ(SNo) = HgUp(SNo) + JLC * HvUp(SNo)
                EgJ(SNo) = HgJ(SNo) + (1 - JLC) * HvUp(SNo)
            End If
            EgD(SNo) = HgDn(SNo) + HvDn(SNo)
            EgU(SNo) = HgUp(SNo) + HvUp(SNo)
            If EgU(SNo) > EgJ(SNo) Then EgJ(SNo) = EgU(SNo)
            ' The jump check runs only for circular and box barrels, only when requested, and only
            ' when the upstream level came out at critical depth within 0.01·SIFt.
            If CuShape(SNo) <= 1 And DoSuper = True Then
                If Math.Abs(HgUp(SNo) - (InvU(SNo) + Cd(SNo))) < 0.01 * SIFt Then
                    ' Recomputes Cd and the angle Tcr passed on. This also overwrites Cd; the
                    ' outlet ArDn is kept.
                    If CuShape(SNo) = 0 Then
                        Ar = ArDn(SNo)
                        CriticalDepth(SNo)
                        ArDn(SNo) = Ar
                    End If
                    SuperCritCulv(SNo, Tcr)
                End If
            End If
        Catch
            ' Any exception in the block ends the run here, and the result arrays keep whatever
            ' was set before it.
            Msg = "An error occurred during calculations."
            MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK)
        End Try

    End Sub
    ''' <summary>
    ''' Outlet-control backwater for a box barrel, with the same structure as the circular search
    ''' but trial T is a depth stepped by 0.01 up to the rise. It expects ComputeCulv to have set Cd
    ''' and raised HgDn to at least invert plus Cd. MinDepth is 0.02 in metric units and 0.05
    ''' otherwise.
    ''' </summary>
    Public Sub BoxCalc(SNO As Int32)

        Dim D20 As Single
        Dim MinDepth As Single

        If GoMetric = True Then
            MinDepth = 0.02
        Else
            MinDepth = 0.05
        End If

        ' Outlet depth is capped at the rise, and the top joins the wetted perimeter only when
        ' full. For example span 3 and depth 1 give A = 3, Wp = 5, R = 0.6.
        DepD(SNO) = HgDn(SNO) - InvD(SNO)
        If DepD(SNO) > PRise(SNO) Then DepD(SNO) = PRise(SNO)
        ArDn(SNO) = DepD(SNO) * PSpan(SNO)
        If DepD(SNO) = PRise(SNO) Then
            Wp = 2 * DepD(SNO) + 2 * PSpan(SNO)
        Else
            Wp = 2 * DepD(SNO) + PSpan(SNO)
        End If
        HrDn = ArDn(SNO) / Wp
        VDn(SNO) = QCh(SNO) / ArDn(SNO)

        SeDn(SNO) = (QCh(SNO) * NvCh(SNO) / (ManEq * ArDn(SNO) * HrDn ^ 0.667)) ^ 2
        HvDn(SNO) = VDn(SNO) ^ 2 / (2 * g)
        Fin = 0
        TLess = 0
        D14 = 1000000
        ' Tcr holds critical depth here, so a trial equal to it is the accept-critical exit below.
        Tcr = Cd(SNO)
        '1 -  interval to hit hg up for backwater
        If HgDn(SNO) >= PRise(SNO) + InvU(SNO) Then
            Stp = 1
            GoTo 350
        Else
            '0 - Normal interval
            Stp = 0
            ' The scan starts at the larger of outlet-over-upstream-invert and critical depth, and
            ' label 380 adds 0.01 before the first trial; for example D20 = 1.2 gives 1.211. If
            ' that start is already past the rise, TLess stays 0 and the search goes straight to
            ' critical depth at 395.
            D20 = HgDn(SNO) - InvU(SNO)
            If D20 < Cd(SNO) Then
                D20 = Cd(SNO)
            End If
            ' 1/21/99 added 0.001 to avoid divide by 0 in normal depth calculations
            T = D20 + 0.001
        End If
        GoTo 380
335:
        T += 0.01
340:
        HgUp(SNO) = T + InvU(SNO)

        GoTo 360

350:
        HgUp(SNO) = HgDn(SNO)
360:
        DepU(SNO) = HgUp(SNO) - InvU(SNO)
        If DepU(SNO) > PRise(SNO) Then DepU(SNO) = PRise(SNO)
        ArUp(SNO) = DepU(SNO) * PSpan(SNO)

        If DepU(SNO) = PRise(SNO) Then
            Wp = 2 * DepU(SNO) + 2 * PSpan(SNO)
        Else
            Wp = 2 * DepU(SNO) + PSpan(SNO)
        End If
        HrUp = ArUp(SNO) / Wp
        VUp(SNO) = QCh(SNO) / ArUp(SNO)
        SeUp(SNO) = (QCh(SNO) * NvCh(SNO) / (ManEq * ArUp(SNO) * HrUp ^ 0.667)) ^ 2
        HvUp(SNO) = VUp(SNO) ^ 2 / (2 * g)
        Dim AvgSe As Single

        AvgSe = (SeUp(SNO) + SeDn(SNO)) / 2
        SLInv(SNO) = (InvU(SNO) - InvD(SNO)) / BrWid(SNO)
        ' Same whole-barrel energy balance as the circular case; D22 is the upstream grade line
        ' implied by the trial depth.
        D22 = BrWid(SNO) * AvgSe + HgDn(SNO) + HvDn(SNO) - HvUp(SNO)
        '1 -  if still trying to get HG up
        '2 - Try for HG DOWN as end

        If T = Tcr Then GoTo 400
        ' Exit rules match the circular search: critical is accepted, the best trial is accepted
        ' within MinDepth, and otherwise the full-box trial at 375 is tried.
        If Math.Abs(HgUp(SNO) - D22) < MinDepth And Fin = 1 Then GoTo 400
        If Fin = 1 Then GoTo 375
        D13 = Math.Abs(D22 - HgUp(SNO))
        ' Only a strictly smaller mismatch replaces TLess, so ties keep the earlier, shallower
        ' depth.
        If D13 < D14 Then
            D14 = D13
            TLess = T
        End If
        '1 -  We are already on the second part, going for HGUP.
        If Stp = 1 Then GoTo 390
380:
        If T <= PRise(SNO) Then GoTo 335
        Fin = 1
        T = TLess
        If T = 0 Then GoTo 395
        GoTo 340
390:
        ' The full-box result is kept only if it is at least the upstream crown and the outlet
        ' level; otherwise the search falls back to critical depth.
        HgUp(SNO) = D22
        If D22 < InvU(SNO) + PRise(SNO) Or D22 < HgDn(SNO) Then GoTo 395
        GoTo 400
375:
        T = PRise(SNO)
        Stp = 1
        HgUp(SNO) = InvU(SNO) + PRise(SNO)
        Fin = 0
        GoTo 360
395:
        T = Tcr

        GoTo 340

400:
        D13 = 0
        Fin = 0
        TLess = 0
        ' DepU can exceed the rise here; ComputeCulv caps it after label 429.
        DepU(SNO) = HgUp(SNO) - InvU(SNO)
    End Sub

    ''' <summary>
    ''' Outlet-control backwater for the arch shapes on the half-ellipse model. A depth above the
    ''' springline becomes a height D20 = rise + depth in an ellipse of height H = 2·rise. Areas are
    ''' ellipse segments minus HalfArea, perimeters come from WpArch and roughness from GetCompNv.
    ''' The scan is BoxCalc's depth search, and HalfArea and HalfWP must already be set by
    ''' ComputeCulv.
    ''' </summary>
    Public Sub ArchCalc(SNo As Int32)

        '   finds elevations for arch and arch-elipse
        Dim D20 As Single
        Dim AvSe As Single
        Dim H As Single
        Dim S As Single
        Dim Manning As Single
        Dim MinDepth As Single

        If GoMetric = True Then
            MinDepth = 0.02
        Else
            MinDepth = 0.05
        End If

        H = PRise(SNo) * 2
        S = PSpan(SNo)
        Manning = NvCh(SNo)
        '    DOWNSTREAM CALCS
        DepD(SNo) = HgDn(SNo) - InvD(SNo)
        D20 = DepD(SNo)
        If DepD(SNo) > PRise(SNo) Then DepD(SNo) = PRise(SNo)
        ' Full arch: half the ellipse area and the whole arc plus the bottom span as perimeter;
        ' D20 becomes the full ellipse height so GetCompNv sees the full arc.
        If DepD(SNo) = PRise(SNo) Then
            ArDn(SNo) = HalfArea
            Wp = HalfWP + PSpan(SNo)
            D20 = PRise(SNo) * 2
        Else
            D20 = PRise(SNo) + D20
            ' Check of the segment formula: D20 = H/2 makes the Acos term π/2 and the root term
            ' zero, giving π·H·S/8. That is exactly HalfArea, so zero depth gives zero area.
            ArDn(SNo) = H * S / 4 * (Math.Acos(1 - 2 * D20 / H) - (1 - 2 * D20 / H) * Math.Sqrt(4 * D20 / H - 4 * D20 ^ 2 / H ^ 2))
            ArDn(SNo) -= HalfArea
            Wp = WpArch(SNo, D20)
        End If

        HrDn = ArDn(SNo) / Wp
        VDn(SNo) = QCh(SNo) / ArDn(SNo)
        '    COMPOSITE N
        SeDn(SNo) = (QCh(SNo) * GetCompNv(SNo, D20) / (ManEq * ArDn(SNo) * HrDn ^ 0.667)) ^ 2
        HvDn(SNo) = VDn(SNo) ^ 2 / (2 * g)
        Fin = 0
        TLess = 0
        D14 = 1000000
        Tcr = Cd(SNo)
        '     1 - interval to hit hg up for backwater
        If HgDn(SNo) >= PRise(SNo) + InvU(SNo) Then
            Stp = 1
        Else
            '    0 - Normal interval
            Stp = 0
        End If

        If HgDn(SNo) >= PRise(SNo) + InvU(SNo) Then GoTo 360

        D20 = HgDn(SNo) - InvU(SNo)
        If D20 < Cd(SNo) Then
            D20 = Cd(SNo)
        End If
        ' The start is just above the larger of outlet-over-upstream-invert and critical depth, as
        ' in BoxCalc.
        T = D20 + 0.001
        GoTo 380
345:
        T += 0.01
350:
        HgUp(SNo) = T + InvU(SNo)
        GoTo 365
360:
        HgUp(SNo) = HgDn(SNo)
365:
        DepU(SNo) = HgUp(SNo) - InvU(SNo)
        If DepU(SNo) > PRise(SNo) Then DepU(SNo) = PRise(SNo)
        If DepU(SNo) = PRise(SNo) Then
            ArUp(SNo) = HalfArea
            Wp = HalfWP + PSpan(SNo)
            D20 = PRise(SNo) * 2
        Else
            D20 = PRise(SNo) + DepU(SNo)
            ArUp(SNo) = H * S / 4 * (Math.Acos(1 - 2 * D20 / H) - (1 - 2 * D20 / H) * Math.Sqrt(4 * D20 / H - 4 * D20 ^ 2 / H ^ 2))
            ArUp(SNo) = ArUp(SNo) - HalfArea
            Wp = WpArch(SNo, D20)
        End If
        HrUp = ArUp(SNo) / Wp
        VUp(SNo) = QCh(SNo) / ArUp(SNo)
        SeUp(SNo) = (QCh(SNo) * GetCompNv(SNo, D20) / (ManEq * ArUp(SNo) * HrUp ^ 0.667)) ^ 2
        HvUp(SNo) = (VUp(SNo) ^ 2) / (2 * g)
        AvSe = (SeUp(SNo) + SeDn(SNo)) / 2
        '    COMPUTE HG UP
        SLInv(SNo) = (InvU(SNo) - InvD(SNo)) / BrWid(SNo)
        D22 = BrWid(SNo) * AvSe + HgDn(SNo) + HvDn(SNo) - HvUp(SNo)
        If T = Tcr Then GoTo 400 '    1 - Try for correct hg up
        If Math.Abs(HgUp(SNo) - D22) < MinDepth And Fin = 1 Then GoTo 400
        If Fin = 1 Then GoTo 375 '    2 - Try for critical Egl
        D13 = Math.Abs(D22 - HgUp(SNo))
        ' The D14 = D13 test makes ties move TLess to the later depth here, unlike BoxCalc.
        If D13 < D14 Then D14 = D13
        If D14 = D13 Then TLess = T

        If Stp = 1 Then GoTo 390
380:
        If T <= PRise(SNo) Then GoTo 345
        Fin = 1
        T = TLess
        ' An empty scan leaves TLess at 0 and sends the search to critical depth.
        If T = 0 Then GoTo 395
        GoTo 350
390:
        HgUp(SNo) = D22
        If D22 < InvU(SNo) + PRise(SNo) Or D22 < HgDn(SNo) Then GoTo 395
        GoTo 400
375:
        T = PRise(SNo)
        Stp = 1
        HgUp(SNo) = InvU(SNo) + PRise(SNo)
        Fin = 0
        GoTo 365
395:
        T = Tcr
        GoTo 350
400:
        D13 = 0
        Fin = 0
        TLess = 0

        DepU(SNo) = HgUp(SNo) - InvU(SNo)
    End Sub
    ''' <summary>
    ''' Builds two ten-reach profiles: a subcritical one stepped upstream from the outlet, and a
    ''' supercritical one stepped downstream from critical depth at the inlet. At each station it
    ''' records the momentum function Q²/(g·A) + centroid depth·A and places the jump where those
    ''' momenta meet. The Tcr parameter shadows the module field: for circles it is the critical
    ''' angle, and for boxes it is replaced by Cd inside the loops. The shared search fields are
    ''' reset first because ComputeCulv leaves them set.
    ''' </summary>
    Public Sub SuperCritCulv(X As Int32, Tcr As Single)

        '       supercritical analysis inside the barrel
        Dim ThetaMax As Single
        Dim Ar As Single, AreaUp As Single, AreaDn As Single, VelUp As Single, VelDn As Single
        Dim HvDnX As Single, HvUpX As Single, SfDn As Single, SfUp As Single, AvSe As Single
        Dim HgDnSta As Single, HgUpSta As Single, InvDnSta As Single, InvUpSta As Single
        Dim MinDiff As Single
        Dim Opp As Int32
        Dim Dep As Single, Cent As Single
        Dim I As Int32
        'number of reaches along the barrel
        Dim NSteps As Int32 = 10

        D13 = 0
        D14 = 0
        D22 = 0
        TLess = 0
        Fin = 0
        Stp = 0
        T = 0
        Tx = 0
        Dep = 0
        If GoMetric Then
            MinDiff = 0.015
        Else
            MinDiff = 0.05
        End If

        Dim DepUp(NSteps) As Single
        Dim DepDn(NSteps) As Single
        Dim MomUp(NSteps) As Single
        Dim MomDn(NSteps) As Single
        Dim HvUpSta(NSteps) As Single
        Dim HvDnSta(NSteps) As Single

        ' backwater profile from the outlet toward the inlet
        DepDn(0) = DepD(X)
        AreaDn = ArDn(X)
        VelDn = VDn(X)
        HgDnSta = HgDn(X)
        For I = 1 To NSteps
            InvDnSta = InvD(X) + SLInv(X) * (I - 1) / NSteps * BrWid(X)
            InvUpSta = InvD(X) + SLInv(X) * I / NSteps * BrWid(X)
            Dep = DepDn(I - 1)
            Select Case CuShape(X)
                Case 0
                    ' ThetaMax bounds the scan: an angle near 2π for circles, or the rise for
                    ' boxes, where T is a depth.
                    ThetaMax = 6.28
                    If Dep >= PRise(X) Then
                        AreaDn = PRise(X) * PRise(X) * 0.78525
                        T = 2 * Math.PI
                    Else
                        Ar = PRise(X) * 0.5 - Dep
                        Tx = ((PRise(X) * 0.5) ^ 2 - Ar * Ar) ^ 0.5
                        Select Case Ar
                            Case 0
                                T = Math.PI
                            Case Is < 0
                                Ar *= -1
                                T = Math.PI + 2 * Math.Atan(Ar / Tx)
                            Case Else
                                T = 2 * Math.Atan(Tx / Ar)
                        End Select
                        AreaDn = PRise(X) * PRise(X) * 0.125 * (T - Math.Sin(T))
                    End If
                    HrDn = PRise(X) * 0.25 * (1 - Math.Sin(T) / T)
                Case 1
                    ThetaMax = PRise(X)
                    If Dep >= PRise(X) Then
                        AreaDn = PRise(X) * PSpan(X)
                        Wp = 2 * PRise(X) + 2 * PSpan(X)
                    Else
                        AreaDn = Dep * PSpan(X)
                        Wp = 2 * Dep + PSpan(X)
                    End If
                    HrDn = AreaDn / Wp
                    Tcr = Cd(X)
            End Select
            VelDn = QCh(X) / AreaDn
            SfDn = QCh(X) * NvCh(X) / (ManEq * AreaDn * HrDn ^ 0.667)
            SfDn *= SfDn
            HvDnX = VelDn * VelDn / (2 * g)
            DepDn(I) = DepDn(I - 1)
            If DepDn(I) > PRise(X) Then DepDn(I) = PRise(X)
            If HgDnSta >= PRise(X) + InvUpSta Then T = 2 * Math.PI
            Fin = 0
            TLess = 0
            D14 = 10000000
            If HgDnSta >= PRise(X) + InvUpSta Then
                Stp = 1
            Else
                Stp = 0
            End If
            ' When the downstream station's level reaches the crown at the reach's upstream end,
            ' the reach is taken as full and D22 is judged directly at label 125.
            If HgDnSta >= PRise(X) + InvUpSta Then GoTo 110
            T = Tcr
            GoTo 120
100:
            T += 0.01
105:
            If CuShape(X) = 1 Then
                Dep = T
                If Dep = 0 Then Dep = Tcr
            Else
                Dep = PRise(X) * 0.5 * (1 - Math.Cos(T * 0.5))
            End If
            HgUpSta = Dep + InvUpSta
            GoTo 115
110:
            HgUpSta = HgDnSta
115:
            If CuShape(X) = 1 Then
                If Dep >= PRise(X) Then
                    AreaUp = PRise(X) * PSpan(X)
                    Wp = 2 * PRise(X) + 2 * PSpan(X)
                Else
                    AreaUp = Dep * PSpan(X)
                    Wp = 2 * Dep + PSpan(X)
                End If
                HrUp = AreaUp / Wp
            Else
                AreaUp = PRise(X) * PRise(X) * 0.125 * (T - Math.Sin(T))
                HrUp = PRise(X) * 0.25 * (1 - Math.Sin(T) / T)
            End If
            VelUp = QCh(X) / AreaUp
            SfUp = QCh(X) * NvCh(X) / (ManEq * AreaUp * HrUp ^ 0.667)
            SfUp *= SfUp
            HvUpX = VelUp ^ 2 / (2 * g)
            AvSe = (SfUp + SfDn) * 0.5
            ' Reach balance: upstream grade line = downstream grade line + downstream velocity
            ' head − upstream velocity head + reach length × average friction slope.
            D22 = BrWid(X) / NSteps * AvSe + HgDnSta + HvDnX - HvUpX
            If T = Tcr Then GoTo 140
            If Math.Abs(HgUpSta - D22) < MinDiff And Fin = 1 Then GoTo 140
            If Fin = 1 Then GoTo 130
            D13 = Math.Abs(D22 - HgUpSta)
            If D13 < D14 Then D14 = D13
            If D14 = D13 Then TLess = T
            If Stp = 1 Then GoTo 125
120:
            If T <= ThetaMax Then GoTo 100
            Fin = 1
            T = TLess
            GoTo 105
125:
            HgUpSta = D22
            If D22 < InvUpSta + PRise(X) Or D22 < HgDnSta Then GoTo 135
            GoTo 140
130:
            If CuShape(X) = 1 Then
                T = PRise(X)
            Else
                T = 2 * Math.PI
            End If
            Stp = 1
            HgUpSta = InvUpSta + PRise(X)
            Fin = 0
            GoTo 115
135:
            T = Tcr
            GoTo 105
140:
            D13 = 0
            Fin = 0
            TLess = 0
            ' The capped depth becomes this station's result, and the next reach starts from this
            ' station's grade line.
            DepDn(I) = HgUpSta - InvUpSta
            If DepDn(I) > PRise(X) Then DepDn(I) = PRise(X)
            ' Centroid depth is half the depth for a box, or the tabulated fraction times the
            ' diameter for a circle; when the grade line is above the crown, the full pressure
            ' head replaces it.
            If CuShape(X) = 1 Then
                Cent = DepDn(I) * 0.5
                If HgUpSta - InvUpSta > DepDn(I) Then Cent = HgUpSta - InvUpSta
            Else
                Cent = GetCentroid(DepDn(I) / PRise(X))
                Cent *= PRise(X)
                If HgUpSta - InvUpSta > DepDn(I) Then Cent = HgUpSta - InvUpSta
            End If
            MomDn(I) = QCh(X) ^ 2 / (g * AreaUp)
            MomDn(I) = MomDn(I) + Cent * AreaUp
            HvDnSta(I) = VelUp ^ 2 / (2 * g)
            HgDnSta = HgUpSta
        Next

        ' supercritical profile from the inlet toward the outlet
        DepUp(0) = HgUp(X) - InvU(X)
        AreaUp = ArUp(X)
        VelUp = VUp(X)
        HgUpSta = Cd(X) + InvU(X)
        For I = 1 To NSteps
            InvUpSta = InvU(X) - SLInv(X) * (I - 1) / NSteps * BrWid(X)
            InvDnSta = InvU(X) - SLInv(X) * I / NSteps * BrWid(X)
            Dep = DepUp(I - 1)
            Select Case CuShape(X)
                Case 0
                    ThetaMax = 6.28
                    If Dep >= PRise(X) Then
                        AreaUp = PRise(X) * PRise(X) * 0.78525
                        T = 2 * Math.PI
                    Else
                        Ar = PRise(X) * 0.5 - Dep
                        Tx = ((PRise(X) * 0.5) ^ 2 - Ar * Ar) ^ 0.5
                        Select Case Ar
                            Case 0
                                T = Math.PI
                            Case Is < 0
                                Ar *= -1
                                T = Math.PI + 2 * Math.Atan(Ar / Tx)
                            Case Else
                                T = 2 * Math.Atan(Tx / Ar)
                        End Select
                        AreaUp = PRise(X) * PRise(X) * 0.125 * (T - Math.Sin(T))
                    End If
                    HrUp = PRise(X) * 0.25 * (1 - Math.Sin(T) / T)
                Case 1
                    ThetaMax = PRise(X)
                    If Dep >= PRise(X) Then
                        AreaUp = PRise(X) * PSpan(X)
                        Wp = 2 * PRise(X) + 2 * PSpan(X)
                    Else
                        AreaUp = Dep * PSpan(X)
                        Wp = 2 * Dep + PSpan(X)
                    End If
                    HrUp = AreaUp / Wp
                    Tcr = Cd(X)
            End Select
            VelUp = QCh(X) / AreaUp
            SfUp = QCh(X) * NvCh(X) / (ManEq * AreaUp * HrUp ^ 0.667)
            SfUp *= SfUp
            HvUpX = VelUp * VelUp / (2 * g)
            DepUp(I) = DepUp(I - 1)
            If DepUp(I) > PRise(X) Then DepUp(I) = PRise(X)
            Fin = 0
            TLess = 0
            D14 = 10000000
            Stp = 0
            ' T starts at 0, so the first trial is 0.01: a depth for boxes, an angle in radians
            ' for circles.
            T = 0
            GoTo 230
210:
            T += 0.01
220:
            If CuShape(X) = 1 Then
                Dep = T
            Else
                Dep = PRise(X) * 0.5 * (1 - Math.Cos(T * 0.5))
            End If
            HgDnSta = Dep + InvDnSta
            If CuShape(X) = 1 Then
                If Dep >= PRise(X) Then
                    AreaDn = PRise(X) * PSpan(X)
                    Wp = 2 * PRise(X) + 2 * PSpan(X)
                Else
                    AreaDn = Dep * PSpan(X)
                    Wp = 2 * Dep + PSpan(X)
                End If
                HrDn = AreaDn / Wp
            Else
                AreaDn = PRise(X) * PRise(X) * 0.125 * (T - Math.Sin(T))
                HrDn = PRise(X) * 0.25 * (1 - Math.Sin(T) / T)
            End If
            VelDn = QCh(X) / AreaDn
            SfDn = QCh(X) * NvCh(X) / (ManEq * AreaDn * HrDn ^ 0.667)
            SfDn *= SfDn
            HvDnX = VelDn ^ 2 / (2 * g)
            AvSe = (SfDn + SfUp) * 0.5
            ' Downstream form of the balance: downstream grade line = upstream grade line +
            ' upstream velocity head − downstream velocity head − reach length × average friction
            ' slope.
            D22 = HgUpSta + HvUpX - HvDnX - BrWid(X) / NSteps * AvSe
            If T = Tcr Then GoTo 250
            If Fin = 1 Then GoTo 250
            D13 = Math.Abs(D22 - HgDnSta)
            If D13 < D14 Then
                D14 = D13
                TLess = T
            End If
            If Stp = 1 Then GoTo 240
230:
            If T <= Tcr - 0.01 Then GoTo 210
            Fin = 1
            T = TLess
            GoTo 220
240:
            HgDnSta = D22
            If D22 < InvDnSta + PRise(X) Or D22 > HgUpSta Then
                T = Tcr
                GoTo 220
            End If
250:
            D13 = 0
            Fin = 0
            TLess = 0
            DepUp(I) = HgDnSta - InvDnSta
            If DepUp(I) > PRise(X) Then DepUp(I) = PRise(X)
            If CuShape(X) = 1 Then
                Cent = DepUp(I) * 0.5
            Else
                Cent = GetCentroid(DepUp(I) / PRise(X))
                Cent *= PRise(X)
            End If
            MomUp(I) = QCh(X) ^ 2 / (g * AreaDn)
            MomUp(I) = MomUp(I) + Cent * AreaDn
            HvUpSta(I) = VelDn ^ 2 / (2 * g)
            HgUpSta = HgDnSta
        Next

        HgJ2(X) = 0
        HgJ1(X) = 0
        JmpLoc(X) = 0
        JmpLen(X) = 0
        Jump(X) = False
        HvJ2(X) = 0
        HvJ1(X) = 0

        ' locate the hydraulic jump where the momenta of both profiles meet
        For I = NSteps - 1 To 1 Step -1
            Opp = NSteps - I
            If MomDn(I) >= MomUp(Opp) Then
                JmpLoc(X) = I / NSteps * BrWid(X)
                ' Jump length is five times the subcritical depth; if location plus length passes
                ' L − L/10, no jump is recorded and the routine ends. For example depth 1.2 gives
                ' length 6, and 30 + 6 = 36 fits within 90.
                JmpLen(X) = DepDn(I) * 5
                If JmpLoc(X) + JmpLen(X) > BrWid(X) - BrWid(X) / NSteps Then
                    JmpLoc(X) = 0
                    JmpLen(X) = 0
                    Exit Sub
                End If
                If I = 0 Then
                    HgJ2(X) = HgDn(X)
                    HvJ2(X) = HvDn(X)
                Else
                    ' HgJ2 and HvJ2 describe the subcritical side at the jump location. HgJ1 and
                    ' HvJ1 describe the supercritical side one jump length further from the
                    ' outlet, with both elevations raised from the outlet invert along the slope.
                    HgJ2(X) = InvD(X) + SLInv(X) * JmpLoc(X) + DepDn(I)
                    HvJ2(X) = HvDnSta(I)
                End If
                HgJ1(X) = InvD(X) + SLInv(X) * (JmpLoc(X) + JmpLen(X)) + DepUp(Opp)
                HvJ1(X) = HvUpSta(Opp)
                Jump(X) = True
                Exit Sub
            End If
        Next

        ' With no momentum crossing, an outlet that was raised exactly to critical takes the last
        ' supercritical station's values. Otherwise a jump is placed at the first subcritical
        ' station within 0.01·SIFt of critical depth, its length clipped to end 2·SIFt short of
        ' the barrel end and never negative.
        If HgDn(X) = InvD(X) + Cd(X) Then
            HgDn(X) = HgDnSta
            VDn(X) = VelDn
            DepD(X) = HgDnSta - InvD(X)
            ArDn(X) = AreaDn
            HvDn(X) = VelDn * VelDn / (2 * g)
            EgD(X) = HgDn(X) + HvDn(X)
        Else
            For I = 1 To NSteps - 1
                If Math.Abs(DepDn(I) - Cd(X)) <= 0.01 * SIFt Then
                    JmpLoc(X) = I / NSteps * BrWid(X)
                    JmpLen(X) = DepDn(I) * 5
                    If JmpLoc(X) + JmpLen(X) > BrWid(X) - 2 * SIFt Then JmpLen(X) = BrWid(X) - JmpLoc(X) - 2 * SIFt
                    If JmpLen(X) < 0 Then JmpLen(X) = 0
                    HgJ2(X) = InvD(X) + SLInv(X) * JmpLoc(X) + DepDn(I)
                    HvJ2(X) = HvDnSta(I)
                    HgJ1(X) = InvD(X) + SLInv(X) * (JmpLoc(X) + JmpLen(X)) + DepUp(NSteps - I)
                    HvJ1(X) = HvUpSta(NSteps - I)
                    Jump(X) = True
                    Exit For
                End If
            Next
        End If

    End Sub

#End Region

#Region "  Functions"
    ''' <summary>
    ''' Looks up the centroid fraction for a depth-to-diameter ratio at the nearest whole percent.
    ''' The implicit conversion rounds, so 0.424 reads index 42 and 0.426 reads index 43, and the
    ''' caller multiplies the result by the diameter.
    ''' </summary>
    Function GetCentroid(Cy As Single) As Single
        Dim IC As Int32
        IC = Cy * 100
        ' y as % of depth
        ' c as %  of depth * depth
        Return Centroid(IC)

    End Function

    ''' <summary>
    ''' For shape 3, blends the wall n over its wetted arc (WpArch − span) with the open-bottom n
    ''' from the application settings over the span. Each n^1.5 is weighted by its perimeter and the
    ''' average is raised to 0.667; other shapes use NvCh as is. For example arc 6 at 0.024 and span
    ''' 4 at 0.030 give about 0.0264.
    ''' </summary>
    Public Function GetCompNv(SNo As Int32, h As Single) As Single
        Dim F1 As Single
        Dim NObm As Single = My.Settings.nvOpenBottom
        Dim nv As Single

        If CuShape(SNo) = 3 Then
            F1 = WpArch(SNo, h) - PSpan(SNo)
            nv = F1 * NvCh(SNo) ^ 1.5 + PSpan(SNo) * NObm ^ 1.5
            nv /= F1 + PSpan(SNo)
            nv = nv ^ 0.667
        Else
            nv = NvCh(SNo)
        End If

        Return nv

    End Function

    ''' <summary>
    ''' Wetted perimeter at ellipse height h, between the rise and twice the rise. The arc uses a
    ''' mean radius dply, the average of the rise and half the span, so the full arc is π·dply. The
    ''' dry part is dply·sthe with sthe = 2·acos((h − rise)/rise), and the span is always added. For
    ''' example rise 2, span 6, h = 3 give dply = 2.5, sthe ≈ 2.094, arc ≈ 2.618 and a result of ≈
    ''' 8.618. At h = rise only the span remains.
    ''' </summary>
    Public Function WpArch(SNo As Int32, h As Single) As Single
        Dim F1 As Single
        Dim dply As Double
        Dim WpArm As Single
        dply = (PRise(SNo) + PSpan(SNo) * 0.5) * 0.5
        WpArm = PRise(SNo)
        F1 = WpArm * 2 - h
        Dim sthe As Double = 2 * Math.Acos((CDbl(WpArm) - F1) / WpArm)
        'Sthe = same angle defined for the Area equation
        F1 = dply * sthe
        ' F1 = Wetted perimeter as part of the
        ' elliptical shaped elbow
        'PI R squared * The angle that matches x percentage of the perimeter.
        WpArm = Math.PI * dply - F1
        ' Wparm = WpArc Remainder of the perimeter of the ellipse not within the elbow.
        WpArm += PSpan(SNo)
        ' The rectangle perimeter
        WpArch = WpArm

    End Function

#End Region

End Module
