' Sizes storm-drain pipes, sets their inverts and slopes, and solves for gutter spread at inlets,
' critical depth, and normal depth and velocity in circular, box, elliptical, open-channel and
' arch sections. Every routine takes an index J into shared module arrays and writes its results
' back into those arrays or into shared scalars such as GutterVel, FrontalFlowRatio, Check and
' ArchAngle. Most solvers step a depth or angle upward until a Manning-type capacity reaches the
' target flow, and keep the last step if none does. NormalDepthEll, NormalDepthArch, and the
' ellipse, channel and arch cases of GetNormalDepVel read SLInv(J) without computing it, so it
' must be set first, for example by NormalDepth, NormalDepthBox or SetInverts.
Imports System.Math

Partial Module CalcMod


#Region "Inlets"

    'GtW and InletSpread are the gutter width and spread of a rectangular vertical-face inlet.
    '*****************************************************************************************
    Public Sub InletSpreadCalc(ByVal J As Int32, ByVal TQ As Single)

        'Local variables and constanst
        '***********************************************************************
        Dim A, Z, Depth, Area As Single
        Dim Gw, Gd, X As Single
        Dim Xmin As Single

        ' Only the step changes with the unit mode; the upper bound of 5 is the same in both.
        If GoMetric Then Xmin = 0.0001 Else Xmin = 0.001

        ' Gw is the depth drop across the depressed gutter width, for example DepSlope 0.0833 and
        ' InGw 2 give 0.167.
        Gw = DepSlope * InGw(J)

        'Assume the inlet spread is no more than Z=5 feet.
        'This loop starts at X=0.001', increments 0.001' and
        'ends at X=5'.
        '***********************************************************************
        For X = Xmin To 5 Step Xmin

            Depth = X
            ' Z is the depth left at the outer edge of the gutter width; a negative value means
            ' the water surface ends inside the gutter.
            Z = X - Gw
            If Z < 0 Then

                'The gutterflow stays in the catch basin gutter.
                Z = 0
                Area = 0
                ' Triangular-gutter form of Manning's equation, with capacity proportional to
                ' depth^(8/3) and inversely proportional to cross slope.
                A = GutterKc * (Depth ^ 2.67) * (InGs(J) ^ 0.5)
                A = A / (GutterNv(J) * DepSlope)

            Else
                'The gutterflow has exceeded the catch basin gutter.
                Area = GutterKc * (Z ^ 2.67) * (InGs(J) ^ 0.5)
                Area = Area / (GutterNv(J) * InSx(J))
                ' Composite section: the gutter triangle at DepSlope minus its part below depth Z,
                ' plus the outer triangle of depth Z at road slope InSx. For example, Depth 0.25
                ' with Gw 0.167 leaves Z 0.083 for the outer part.
                A = GutterKc * ((Depth ^ 2.67) - (Z ^ 2.67)) * (InGs(J) ^ 0.5)
                A = A / (GutterNv(J) * DepSlope)
            End If

            ' Stops at the first depth whose total capacity reaches TQ. If none does, Depth and Z
            ' keep the values from the last pass near 5, not the loop counter.
            If A + Area >= TQ Then Exit For


        Next X

        If Z > 0 Then
            'The gutterflow has exceeded the catch basin gutter.
            InletSpread(J) = Z / InSx(J) + InGw(J)
            ' Flow area is built from the outer triangle, the rectangle over the gutter width, and
            ' the depressed triangle. With Z 0.083, InSx 0.02 and InGw 2, this gives about 0.173 +
            ' 0.167 + 0.083 = 0.423.
            Gd = Z * (InletSpread(J) - InGw(J)) * 0.5
            Gd += Z * InGw(J)
            Gd += (Depth - Z) * InGw(J) * 0.5
        Else
            'The gutterflow remains in the catch basin gutter.
            InletSpread(J) = Depth / DepSlope
            Gd = Depth * InletSpread(J) * 0.5
        End If

        InletDepth(J) = Depth
        ' Mean velocity is the flow divided by the area just found.
        GutterVel = TQ / Gd

        ' GutterCalc then overwrites GutterVel and FrontalFlowRatio, but InletSpread and
        ' InletDepth keep the values set here.
        GutterCalc(J, TQ)
    End Sub

#End Region


#Region "Curb inlet"

    ''' <summary>
    ''' Searches depth in a trapezoid with bottom width InGw(J) and a horizontal run of 1/InSw(J)
    ''' per unit depth on each side, using the full Manning equation with hydraulic radius.
    ''' </summary>
    Public Sub SpreadDrop(ByVal J As Int32, ByVal TQ As Single)

        'Local variables and constanst
        '***********************************************************************
        Dim Sx, Sw, q As Single
        Dim Gw As Single
        Dim P, y As Single
        Dim Xmin As Single

        If GoMetric Then Xmin = 0.001 Else Xmin = 0.01

        'Assume the gutter flow does not exceed Y=10'.
        'This loop starts at Y=0.01' and increments 0.01'
        'until it ends at Y=10'.
        '***********************************************************************
        For y = Xmin To 10 * SiFeetFactor Step Xmin

            ' These do not depend on y but are recomputed on each pass.
            Sw = 1 / InSw(J)
            Gw = InGw(J)
            ' Wetted perimeter is the bottom plus two sloped sides of length y·sqrt(1+Sw²). For
            ' example, Gw 2, Sw 4 and y 0.5 give 2 + 4.12 = 6.12.
            P = Gw + 2 * y * (1 + Sw ^ 2) ^ 0.5
            ' Sx holds the flow area here, not a slope; the same example gives 1 + 1 = 2.
            Sx = Gw * y + Sw * y ^ 2
            q = Sx / P

            'Calculate the flowrate:
            q = q ^ 0.67
            q = q * InGs(J) ^ 0.5
            q *= Sx
            ' Completes Q = (ManningCoefficient/n)·A·R^0.67·S^0.5 with A = Sx and R = Sx/P.
            q = q * ManningCoefficient / GutterNv(J)

            If q >= TQ Then Exit For

        Next y

        ' Spread is the bottom width plus twice the depth divided by the road cross slope InSx(J).
        InletSpread(J) = 2 * y / InSx(J) + InGw(J)
        InletDepth(J) = y
        ' Sx still holds the flow area at the depth where the search stopped.
        GutterVel = TQ / Sx

        ' Ratio of GtW(J) to the bottom width plus one side's horizontal run at depth y.
        FrontalFlowRatio = GtW(J) / (InGw(J) + y * Sw)

    End Sub

#End Region

#Region "Gutter"

    ''' <summary>
    ''' Uses the same composite-gutter search as InletSpreadCalc, but the gutter triangle uses
    ''' InSw(J) in place of DepSlope and the results go to the Gutter arrays. It also reports the
    ''' share of flow carried within the gutter width.
    ''' </summary>
    Public Sub GutterCalc(ByVal J As Int32, ByVal TQ As Single)

        'Local variables and constanst
        '***********************************************************************
        Dim Z, AIn, Area As Single
        Dim Sx As Single
        Dim Y, d, W As Single
        Dim Xmin As Single

        If GoMetric Then Xmin = 0.0001 Else Xmin = 0.001

        ' Sx holds a depth here: the drop across the gutter width at slope InSw(J).
        Sx = InSw(J) * InGw(J)

        'Assume the inlet spread is no more than Y=5 feet.
        'This loop starts at Y=0.001', increments 0.001' and
        'ends at Y=5'.
        '***********************************************************************
        For Y = Xmin To 5 Step Xmin

            d = Y
            Z = Y - Sx
            If Z < 0 Then

                'The gutterflow stays in the catch basin gutter.
                Z = 0
                Area = 0
                AIn = GutterKc * (d ^ 2.67) * (InGs(J) ^ 0.5)
                AIn = AIn / (GutterNv(J) * InSw(J))
            Else
                'The gutterflow has exceeded the catch basin gutter.
                Area = GutterKc * (Z ^ 2.67) * (InGs(J) ^ 0.5)
                Area = Area / (GutterNv(J) * InSx(J))
                AIn = GutterKc * ((d ^ 2.67) - (Z ^ 2.67)) * (InGs(J) ^ 0.5)
                AIn = AIn / (GutterNv(J) * InSw(J))
            End If

            ' If no depth reaches TQ, d, Z, AIn and Area keep the values from the last pass.
            If AIn + Area >= TQ Then Exit For

        Next Y

        ' Share of the flow inside the gutter width, for example AIn 1.2 of TQ 2 gives 0.6. TQ
        ' must be nonzero for a finite ratio.
        FrontalFlowRatio = AIn / TQ

        If Z > 0 Then
            'The gutterflow has exceeded the catch basin gutter.
            GutterSpread(J) = Z / InSx(J) + InGw(J)
            ' Flow area is the outer triangle plus the rectangle of depth Z over the gutter,
            ' followed by the depressed triangle on the next line.
            W = Z * (GutterSpread(J) - InGw(J)) * 0.5 : W += Z * InGw(J)
            W += (d - Z) * InGw(J) * 0.5
        Else
            'The gutterflow remains in the catch basin gutter.
            GutterSpread(J) = d / InSw(J)
            W = d * GutterSpread(J) * 0.5
        End If

        GutterDepth(J) = d
        GutterVel = TQ / W

        ' In VB, And binds tighter than Or, so this is true for type 2 regardless of GtW, or for
        ' type 3 with GtW greater than 0.
        If Inltype(J) = 2 Or Inltype(J) = 3 And GtW(J) > 0 Then
            Dim A, c, B, d1, q As Single
            ' A is the depth drop across the grate width at slope InSw, and c is the horizontal
            ' leg of a right triangle with hypotenuse GtW. For example, GtW 2 and InSw 0.0833 give
            ' A 0.167 and c 1.993.
            A = InSw(J) * GtW(J)
            c = (GtW(J) ^ 2 - A ^ 2) ^ 0.5
            B = A * c * 0.5
            d1 = 0
            Y = GutterDepth(J) - A
            ' Above the triangle, a rectangle of height GutterDepth−A over width c is added.
            If Y > 0 Then d1 = Y * c
            ' Frontal flow is the mean velocity TQ/W times the area over the grate, capped at TQ,
            ' so the ratio never exceeds 1.
            q = TQ / W * (B + d1)
            If q > TQ Then q = TQ
            FrontalFlowRatio = q / TQ
        End If

    End Sub

    ''' <summary>
    ''' Repeats the GutterCalc search with coarser steps and returns only the spread, leaving shared
    ''' state untouched.
    ''' </summary>
    Public Function BypassSpread(ByVal J As Int32, ByVal TQ As Single) As Single

        'Local variables and constanst
        '***********************************************************************
        Dim Z, AIn, Area As Single
        Dim Sx As Single
        Dim Y, d As Single
        Dim Xmin As Single

        ' Zero flow returns zero spread directly instead of giving one step of depth.
        If TQ = 0 Then Return 0

        If GoMetric Then Xmin = 0.001 Else Xmin = 0.01

        Sx = InSw(J) * InGw(J)

        'Assume the inlet spread is no more than Y=5 feet.
        'This loop starts at Y=0.01', increments 0.01' and
        'ends at Y=5'.
        '***********************************************************************
        For Y = Xmin To 5 Step Xmin

            d = Y
            Z = Y - Sx
            If Z < 0 Then
                'The gutterflow stays in the catch basin gutter.
                Z = 0
                Area = 0
                AIn = GutterKc * (d ^ 2.67) * (InGs(J) ^ 0.5)
                AIn = AIn / (GutterNv(J) * InSw(J))
            Else
                'The gutterflow has exceeded the catch basin gutter.
                Area = GutterKc * (Z ^ 2.67) * (InGs(J) ^ 0.5)
                Area = Area / (GutterNv(J) * InSx(J))
                AIn = GutterKc * ((d ^ 2.67) - (Z ^ 2.67)) * (InGs(J) ^ 0.5)
                AIn = AIn / (GutterNv(J) * InSw(J))
            End If

            If AIn + Area >= TQ Then Exit For

        Next Y

        ' When the search ends without reaching TQ, the spread comes from the last depth tried.
        If Z > 0 Then
            'The gutterflow has exceeded the catch basin gutter.
            Return Z / InSx(J) + InGw(J)
        Else
            'The gutterflow remains in the catch basin gutter.
            Return d / InSw(J)
        End If

    End Function

    ''' <summary>
    ''' Repeats the SpreadDrop trapezoid search and returns only the spread. It has no zero-flow
    ''' shortcut, so TQ 0 stops at the first step and returns 2·Xmin/InSx + InGw.
    ''' </summary>
    Public Function BypassSpreadDrop(ByVal J As Int32, ByVal TQ As Single) As Single

        Dim Gx, Gw, P, q, y, Area As Single
        Dim Xmin As Single

        If GoMetric Then Xmin = 0.001 Else Xmin = 0.01

        'Assume the gutter flow does not exceed Y=10'.
        'This loop starts at Y=0.01' and increments 0.01'
        'until it ends at Y=10'.
        '***********************************************************************
        For y = Xmin To 10 * SiFeetFactor Step Xmin

            Gx = 1 / InSw(J)
            Gw = InGw(J)
            P = Gw + 2 * y * (1 + Gx ^ 2) ^ 0.5
            Area = Gw * y + Gx * y ^ 2
            q = Area / P
            q = q ^ 0.67
            q *= InGs(J) ^ 0.5
            q *= Area
            q = q * ManningCoefficient / GutterNv(J)

            If q >= TQ Then Exit For

        Next y

        Return 2 * y / InSx(J) + InGw(J)

    End Function

#End Region


    ''' <summary>
    ''' Estimates critical depth in a circular barrel. It first uses a closed-form estimate from
    ''' (Q²/g)^0.25. If that exceeds 0.85 of the rise, it instead searches the central angle for
    ''' minimum specific energy. Otherwise it converts the estimated depth to its central angle.
    ''' </summary>
    Public Sub CriticalDepth(ByVal J As Int32)
        FlowPerBarrel = QCh(J) / BaseNodeCount(J)
        CriticalDepthTerm = FlowPerBarrel * FlowPerBarrel / Gravity
        CriticalDepthTerm = CriticalDepthTerm ^ 0.25
        FlowDepth = 1.01 / PRise(J) ^ 0.26
        FlowDepth *= CriticalDepthTerm
        If FlowDepth / PRise(J) > 0.85 Then
            ArchAngle = 0.25
            Do
                ' Depth of a circular segment with central angle θ is D/2·(1−cos(θ/2)).
                FlowDepth = PRise(J) * 0.5 * (1 - Cos(ArchAngle * 0.5))

                ' The previous energy is saved before it is recomputed, so the test below compares
                ' successive steps.
                PreviousSpecificHead = HeadOutlet 'assign value for checking as nodes are done in order
                ' Segment area is D²/8·(θ−sinθ), scaled by the barrel count.
                ArDn(J) = PRise(J) * PRise(J) * 0.125 * (ArchAngle - Sin(ArchAngle))
                ArDn(J) *= BaseNodeCount(J)
                ' Specific energy y + Q²/(2gA²) uses the total flow with the total area.
                HeadOutlet = FlowDepth + QCh(J) * QCh(J) / (2 * Gravity * ArDn(J) * ArDn(J))
                CriticalAngle = ArchAngle

                ' Energy falls and then rises through its minimum at critical flow. The search
                ' exits at the first rise once the angle passes 0.5 rad, so the first steps cannot
                ' stop it.
                If HeadOutlet > PreviousSpecificHead And ArchAngle > 0.5 Then
                    Exit Do
                End If
                ArchAngle += 0.01
            Loop While ArchAngle <= 6.28
        Else
            ' CenterOffset is the distance from the water surface down to the center; it is
            ' negative when the depth exceeds half the rise.
            CenterOffset = PRise(J) * 0.5 - FlowDepth
            HalfChord = (PRise(J) * 0.5 * PRise(J) * 0.5 - CenterOffset * CenterOffset) ^ 0.5
            ' Converts depth to central angle. For example, rise 2 and depth 0.5 give offset 0.5,
            ' half chord 0.866 and angle 2·atan(1.732) = 2.094 rad.
            Select Case CenterOffset

                Case Is = 0
                    ArchAngle = PI
                    CriticalAngle = ArchAngle
                Case Is < 0
                    CenterOffset *= -1
                    ArchAngle = PI + 2 * Atan(CenterOffset / HalfChord)
                    CriticalAngle = ArchAngle
                Case Else
                    ArchAngle = 2 * Atan(HalfChord / CenterOffset)
                    CriticalAngle = ArchAngle
            End Select
        End If
        Ndas = 0
        ' The critical depth is stored in DischargeCoeff(J), which GetNormalDepVel uses as the
        ' depth for flat or adverse channels.
        DischargeCoeff(J) = FlowDepth
    End Sub

    ''' <summary>
    ''' Dispatches on LType(J) to a per-shape normal-depth search that writes NDepth and NDepthVel
    ''' but not ArDn. Cases 0 and 1 compute the slope themselves; the other cases read SLInv(J).
    ''' </summary>
    Public Sub GetNormalDepVel(ByVal J As Int32)
        Dim Sl, AreaDn As Single
        Select Case LType(J)
            Case 0
                Sl = (InvU(J) - InvD(J)) / ReachLengths(J)
                ' A flat or adverse slope has no normal depth, so the section is reported full
                ' with zero velocity.
                If Sl <= 0 Then
                    NDepth(J) = PRise(J)
                    NDepthVel(J) = 0
                Else
                    ' Check is the required conveyance term A·R^0.667 from Manning's equation
                    ' solved for Q.
                    Check = QCh(J) * ManningN(J) / (ManningCoefficient * Sl ^ 0.5)
                    ArchAngle = 0.05
                    Do
                        FlowDepth = PRise(J) / 2 * (1 - Cos(ArchAngle / 2))
                        AreaDn = (PRise(J) ^ 2 / 8) * (ArchAngle - Sin(ArchAngle))
                        AreaDn *= BaseNodeCount(J)
                        'Hradius Calculation
                        HydraulicRadiusDown = PRise(J) / 4 * (1 - Sin(ArchAngle) / ArchAngle)
                        If AreaDn * HydraulicRadiusDown ^ 0.667 >= Check Then
                            NDepth(J) = FlowDepth
                            NDepthVel(J) = QCh(J) / AreaDn
                            Exit Sub
                        End If
                        ArchAngle += 0.001
                    Loop While ArchAngle <= 6.283
                    ' If no angle up to 2π satisfies Check, the pipe is taken as flowing full.
                    ArchAngle = 2 * PI
                    FlowDepth = PRise(J)
                    NDepth(J) = FlowDepth
                    AreaDn = PI * (PRise(J) ^ 2) * 0.25 * BaseNodeCount(J)
                    NDepthVel(J) = QCh(J) / AreaDn
                End If
            Case 1
                Sl = (InvU(J) - InvD(J)) / ReachLengths(J)
                If Sl <= 0 Then
                    NDepth(J) = PRise(J)
                    NDepthVel(J) = 0
                Else
                    Check = QCh(J) * ManningN(J) / (ManningCoefficient * Sl ^ 0.5) 'Checking value to satisfy MannGeqn
                    ' In this case ArchAngle is used as a trial depth, stepped 0.01 up to the
                    ' rise.
                    Dim DpS = PRise(J)
                    ArchAngle = 0.01

                    While ArchAngle <= DpS
                        'basic equations for area & perimeter-Normal Depth
                        AreaDn = ArchAngle * PSpan(J) * BaseNodeCount(J)
                        If ArchAngle >= PRise(J) Then
                            ' At full depth the top is added to the perimeter; below it, only the
                            ' bottom and two sides count.
                            WettedPerimeter = 2 * PRise(J) + 2 * PSpan(J)
                        Else
                            WettedPerimeter = 2 * ArchAngle + PSpan(J)
                        End If
                        ' Dividing by the barrel count gives a per-barrel radius. For example,
                        ' span 4 and depth 1 give A 4, P 6 and R 0.667.
                        HydraulicRadiusDown = AreaDn / (WettedPerimeter * BaseNodeCount(J))
                        If AreaDn * HydraulicRadiusDown ^ 0.667 >= Check Then
                            NDepth(J) = ArchAngle
                            NDepthVel(J) = QCh(J) / AreaDn
                            Exit Sub
                        End If
                        ArchAngle += 0.01
                    End While
                    ArchAngle = PRise(J)
                    NDepth(J) = ArchAngle
                    AreaDn = PRise(J) * PSpan(J) * BaseNodeCount(J)
                    NDepthVel(J) = QCh(J) / AreaDn
                End If
            Case 2              'Manning solution for ellipse
                ' The ellipse case works per barrel: Check uses per-barrel flow and AreaFull is
                ' one barrel.
                FlowPerBarrel = QCh(J) / BaseNodeCount(J)
                AreaFull = PI * PRise(J) * PSpan(J) * 0.25
                WpFull = PI * (PRise(J) + PSpan(J)) / 2
                WpFull = WpFull 'unit value ...(Actual width is calculated by multiplying number of barrels)
                HrFull = AreaFull / WpFull
                If SLInv(J) > 0 Then
                    Check = FlowPerBarrel * ManningN(J) / (ManningCoefficient * SLInv(J) ^ 0.5)    'Qp*nv / (ke*sqrt(S))
                Else
                    ' With no positive slope, Check becomes the full area, so the search runs
                    ' until the tabulated area reaches it.
                    Check = AreaFull
                End If

                Dim A As Int32
                ' Steps depth in twentieths of the rise, taking the area from the AreaEllip
                ' fraction times the full area.
                For A = 1 To 20
                    NDepth(J) = A * 0.05 * PRise(J)
                    AreaDn = AreaEllip(A) * AreaFull
                    NDepthVel(J) = FlowPerBarrel / AreaDn
                    If AreaDn >= Check Then Exit For
                Next
                If SLInv(J) <= 0 Then NDepthVel(J) = 0

            Case 3
                If SLInv(J) <= 0 Then
                    ' The depth left in DischargeCoeff(J) by CriticalDepth is used when the slope
                    ' gives no normal depth.
                    NDepth(J) = DischargeCoeff(J)
                    NDepthVel(J) = 0
                Else
                    Dim ChkVal As Single = QCh(J) * ManningN(J) / (ManningCoefficient * SLInv(J) ^ 0.5) 'Checking value to satisfy MannGeqn
                    Dim y, B, Rr, Area As Single
                    Dim DpS = PRise(J)
                    For y = 0.01 To DpS Step 0.01
                        Area = ChArea(y, J)
                        ' Perimeter is the bottom plus two sides of length y·sqrt(1+InSx²). InSx 0
                        ' gives vertical sides, and span 0 gives a triangle. For example, span 4,
                        ' InSx 2 and y 1 give 8.47.
                        If InSx(J) = 0 Then
                            B = (PSpan(J) + 2 * y)
                        Else
                            If PSpan(J) = 0 Then
                                B = 2 * y * (1 + InSx(J) ^ 2) ^ 0.5 'Base is invert then this is side2
                            Else
                                B = (PSpan(J) + 2 * y * (1 + InSx(J) ^ 2) ^ (0.5))
                            End If
                        End If
                        Rr = Area / B

                        If Area * Rr ^ 0.667 >= ChkVal Then
                            NDepth(J) = y
                            NDepthVel(J) = QCh(J) / Area
                            Exit Sub
                        End If
                    Next y
                    NDepth(J) = PRise(J)
                    Area = ChArea(PRise(J), J)
                    NDepthVel(J) = QCh(J) / Area
                End If

            Case 4
                Dim NdArea As Single = 0
                Dim BotCh As Single = 0
                ' The arch is treated as the upper half of an ellipse whose full height is twice
                ' the rise, so NdArea is half the ellipse area.
                Dim hch As Single = PRise(J) * 2
                Dim wch As Single = PSpan(J)
                Dim yi As Single = 0
                Dim Qb As Single = QCh(J) / BaseNodeCount(J)
                ' area of the corrugated  half circle whole arch
                NdArea = PI / 4 * hch * wch * 0.5

                ' yi is measured from the ellipse bottom and starts 0.05 above the springline;
                ' NDepth is the depth above that line.
                For yi = (0.5 * hch + 0.05) To hch Step 0.01 ' rise of arch
                    NDepth(J) = yi - 0.5 * hch
                    ' Ellipse segment area up to yi, which equals π·h·w/4 at yi = hch; subtracting
                    ' the lower half leaves the flow area in the arch.
                    BotCh = hch * wch / 4 * (Acos(1 - 2 * yi / hch) - (1 - 2 * yi / hch) * Sqrt(4 * yi / hch - 4 * (yi ^ 2) / hch ^ 2))
                    BotCh = BotCh - NdArea
                    If SLInv(J) > 0 Then
                        Check = Qb * ManningN(J) / (ManningCoefficient * SLInv(J) ^ 0.5) 'Qp*nv / (ke*sqrt(S))
                        HydraulicRadiusDown = BotCh / WpArch(J, yi)
                    Else
                        ' With no positive slope, R is set to 1 and Check to the full arch area,
                        ' so the search stops when the area fills the arch.
                        Check = NdArea
                        HydraulicRadiusDown = 1
                    End If

                    If BotCh * HydraulicRadiusDown ^ 0.667 >= Check Then
                        AreaDn = BotCh * BaseNodeCount(J)
                        NDepthVel(J) = Qb / AreaDn
                        ' If no step satisfies Check, NDepth keeps the last step and NDepthVel
                        ' keeps its previous value.
                        Exit For
                    End If
                Next yi
        End Select
    End Sub

    ''' <summary>
    ''' Circular normal depth as in GetNormalDepVel case 0, but it also stores the slope in SLInv
    ''' and the flow area in ArDn.
    ''' </summary>
    Public Sub NormalDepth(ByVal J As Int32)
        SLInv(J) = (InvU(J) - InvD(J)) / ReachLengths(J)
        If SLInv(J) <= 0 Then
            NDepth(J) = PRise(J)
            ArDn(J) = PI * (PRise(J) ^ 2) * 0.25 * BaseNodeCount(J)
            NDepthVel(J) = QCh(J) / ArDn(J)
        Else
            Check = QCh(J) * ManningN(J) / (ManningCoefficient * SLInv(J) ^ 0.5)
            ArchAngle = 0.05
            Do
                FlowDepth = PRise(J) / 2 * (1 - Cos(ArchAngle / 2))
                ArDn(J) = (PRise(J) ^ 2 / 8) * (ArchAngle - Sin(ArchAngle))
                ArDn(J) *= BaseNodeCount(J)
                'Hradius Calculation
                HydraulicRadiusDown = PRise(J) / 4 * (1 - Sin(ArchAngle) / ArchAngle)
                If ArDn(J) * HydraulicRadiusDown ^ 0.667 >= Check Then
                    NDepth(J) = FlowDepth
                    NDepthVel(J) = QCh(J) / ArDn(J)
                    Exit Sub
                End If
                ArchAngle += 0.001
            Loop While ArchAngle <= 6.283
            ArchAngle = 2 * PI
            FlowDepth = PRise(J)
            NDepth(J) = FlowDepth
            ArDn(J) = PI * (PRise(J) ^ 2) * 0.25 * BaseNodeCount(J)
            NDepthVel(J) = QCh(J) / ArDn(J)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the ellipse case of GetNormalDepVel, area and Check here use totals across barrels,
    ''' and no velocity is set.
    ''' </summary>
    Public Sub NormalDepthEll(ByVal J As Int32)
        FlowPerBarrel = QCh(J) / BaseNodeCount(J)
        AreaFull = PI * PRise(J) * PSpan(J) * 0.25 * BaseNodeCount(J)
        WpFull = PI * (PRise(J) + PSpan(J)) / 2
        WpFull *= BaseNodeCount(J)
        HrFull = AreaFull / WpFull
        If SLInv(J) > 0 Then
            Check = QCh(J) * ManningN(J) / (ManningCoefficient * SLInv(J) ^ 0.5)         'Qp*nv / (ke*sqrt(S))
        Else
            Check = AreaFull
        End If
        Dim A As Int32
        For A = 1 To 20
            NDepth(J) = A * 0.05 * PRise(J)
            ArDn(J) = AreaEllip(A) * AreaFull
            If ArDn(J) >= Check Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Box normal depth as in GetNormalDepVel case 1, storing the area in ArDn and setting no
    ''' velocity.
    ''' </summary>
    Public Sub NormalDepthBox(ByVal J As Int32)
        SLInv(J) = (InvU(J) - InvD(J)) / ReachLengths(J)
        If SLInv(J) <= 0 Then
            NDepth(J) = PRise(J)
            ArDn(J) = PRise(J) * PSpan(J) * BaseNodeCount(J)
        Else
            Check = QCh(J) * ManningN(J) / (ManningCoefficient * SLInv(J) ^ 0.5)
            Dim DpS = PRise(J)
            ArchAngle = 0.01

            While ArchAngle <= DpS
                'basic equations for area & perimeter-Normal Depth
                ArDn(J) = ArchAngle * PSpan(J) * BaseNodeCount(J)
                If ArchAngle >= PRise(J) Then
                    WettedPerimeter = 2 * PRise(J) + 2 * PSpan(J)
                Else
                    WettedPerimeter = 2 * ArchAngle + PSpan(J)
                End If
                HydraulicRadiusDown = ArDn(J) / (WettedPerimeter * BaseNodeCount(J))
                If ArDn(J) * HydraulicRadiusDown ^ 0.667 >= Check Then
                    NDepth(J) = ArchAngle
                    Exit Sub
                End If
                ArchAngle += 0.01
            End While
            ArchAngle = PRise(J)
            NDepth(J) = ArchAngle
            ArDn(J) = PRise(J) * PSpan(J) * BaseNodeCount(J)
        End If
    End Sub

    ''' <summary>
    ''' Arch normal depth as in GetNormalDepVel case 4. ArDn is written only when a step satisfies
    ''' Check.
    ''' </summary>
    Public Sub NormalDepthArch(ByVal J As Int32)
        Dim Barea, BotCh, Ydep As Single
        Dim Hch As Single = PRise(J) * 2
        Dim Wch As Single = PSpan(J)
        Dim yy As Single
        Dim Qb As Single = QCh(J) / BaseNodeCount(J)
        ' area of the corrugated  half circle whole arch
        Barea = PI / 4 * Hch * Wch * 0.5
        Ydep = 0.5 * Hch + 0.05
        For yy = Ydep To Hch Step 0.01 ' rise of arch
            NDepth(J) = yy - 0.5 * Hch
            BotCh = Hch * Wch / 4 * (Acos(1 - 2 * yy / Hch) - (1 - 2 * yy / Hch) * Sqrt(4 * yy / Hch - 4 * (yy ^ 2) / Hch ^ 2))
            BotCh = BotCh - Barea
            If SLInv(J) > 0 Then
                Check = Qb * ManningN(J) / (ManningCoefficient * SLInv(J) ^ 0.5) 'Qp*nv / (ke*sqrt(S))
                HydraulicRadiusDown = BotCh / WpArch(J, yy)
            Else
                Check = Barea
                HydraulicRadiusDown = 1
            End If

            If BotCh * HydraulicRadiusDown ^ 0.667 >= Check Then
                ArDn(J) = BotCh * BaseNodeCount(J)
                Exit For
            End If
        Next yy

    End Sub

    ''' <summary>
    ''' Wetted perimeter of the arch at level h, measured in the doubled-height frame used by the
    ''' callers. It is the arc of mean diameter dia below the water plus the span as the floor.
    ''' </summary>
    Public Function WpArch(ByVal J As Int32, ByVal h As Single) As Single
        Dim yw, theta As Double
        Dim Xy As Single
        Dim dia As Double = (PRise(J) + PSpan(J) * 0.5) * 0.5
        yw = PRise(J)
        Xy = yw * 2 - h
        ' theta is the central angle of the dry arc above the water. At h = 2·rise it is 0, giving
        ' π·dia + span; at h = rise it is π, leaving only the span.
        theta = 2 * Acos((yw - Xy) / yw)
        WpArch = dia * theta
        WpArch = PI * dia - WpArch
        WpArch += PSpan(J)
    End Function

    Public Sub PipeSize(ByVal J As Int32)
        Dim DiaMin, Wid As Single
        Dim Size As Int32

        ' Diameter from continuity at design velocity VD: D = sqrt(4Q/(πV)) per barrel. For
        ' example, Q 10 and VD 3 give 2.06 ft.
        DiaMin = (QCh(J) / BaseNodeCount(J) * 4 / (PI * VD)) ^ 0.5

        If GoMetric Then
            'millimeters
            Wid = DiaMin * 1000
            ' Large sizes are truncated to the size step with Int. Mid sizes are rounded with
            ' CInt, which rounds halves to even. Below 150 the size stays 0 until it is raised to
            ' MnPS.
            If Wid >= 2550 Then
                Size = CInt(Int(Wid / 300))
                Size *= 300
            ElseIf Wid >= 950 Then
                Size = CInt(Int(Wid / 150))
                Size *= 150
            ElseIf Wid >= 150 Then
                Size = CInt(Wid / 75)
                Size *= 75
            End If

            ' Each omitted size is replaced by the next smaller standard size.
            If Size = 525 And Omit21 Then Size = 450
            If Size = 675 And Omit27 Then Size = 600
            If Size = 825 And Omit33 Then Size = 750

            If Size < MnPS Then Size = CInt(MnPS)
            If Size > MxPS Then Size = CInt(MxPS)
        Else
            'feet
            Wid = DiaMin * InchesPerFt
            ' Continuing the example, 24.7 in falls in the 3-inch band, and CInt(8.24)·3 gives 24.
            If Wid >= 37.5 Then
                Size = CInt(Int(Wid / 6))
                Size *= 6
            ElseIf Wid >= 10.5 Then
                Size = CInt(Wid / 3)
                Size *= 3
            Else
                Size = CInt(Int(Wid / 2))
                Size *= 2
            End If

            If Size = 21 And Omit21 Then Size = 18
            If Size = 27 And Omit27 Then Size = 24
            If Size = 33 And Omit33 Then Size = 30


            If Size < MnPS Then Size = CInt(MnPS)
            If Size > MxPS Then Size = CInt(MxPS)
        End If
        PRise(J) = Size / InchesPerFt
        PSpan(J) = PRise(J)

        ' When pipe decreases are not allowed, a pipe is capped at its downstream line's rise,
        ' provided that rise is set.
        If PipeDecrease = False Then
            If PRise(J) > PRise(DnsLn(J)) And PRise(DnsLn(J)) > 0 Then PRise(J) = PRise(DnsLn(J))
            PSpan(J) = PRise(J)
        End If

    End Sub

    Public Sub SetInverts(ByVal J As Int32)

        ' An outfall line with no downstream invert takes its hydraulic grade minus the pipe rise.
        ' A result of exactly 0 is then replaced by 0.001.
        If DnsLn(J) = 0 And InvD(J) = 0 Then InvD(J) = HgDn(J) - PRise(J)
        If InvD(J) = 0 And DnsLn(J) = 0 Then InvD(J) = 0.001

        Dim Area, Radius As Single

        ' Full-flow hydraulic radius per shape; for a circle, A/(πD) equals D/4.
        Select Case LType(J)
            Case 0, 2
                Area = PI / 4 * PRise(J) * PSpan(J)
                Radius = Area / (PI * PRise(J))
            Case 1
                Area = PRise(J) * PSpan(J)
                WettedPerimeter = 2 * PRise(J) + 2 * PSpan(J)
                Radius = Area / WettedPerimeter
            Case 4
                Area = PI * PRise(J) * 2 * PSpan(J) * 0.25 * 0.5
                WettedPerimeter = PI * (PRise(J) * 2 + PSpan(J)) / 2 * 0.5
                WettedPerimeter += PSpan(J)
                Radius = Area / WettedPerimeter
        End Select

        Radius ^= 0.667
        ' Manning solved for slope, S = (V·n/(k·R^0.667))². For example, VD 3, n 0.013, k 1.486
        ' and R 0.5 give about 0.0017, or 0.17%.
        SLInv(J) = VD * ManningN(J) / (ManningCoefficient * Radius)
        SLInv(J) ^= 2
        ' MinSlope and MaxSlope are percentages, hence the factor of 100.
        If SLInv(J) * 100 < MinSlope Then
            SLInv(J) = MinSlope / 100
        ElseIf SLInv(J) * 100 > MaxSlope Then
            SLInv(J) = MaxSlope / 100
        End If

        If DnsLn(J) = 0 Then
            InvU(J) = InvD(J) + ReachLengths(J) * SLInv(J)
        Else
            Dim Ip As Single
            Ip = InvU(DnsLn(J))
            ' Pipes of equal rise get an extra ElevDrop at the junction.
            If PRise(J) = PRise(DnsLn(J)) Then Ip += ElevDrop

            ' Align 0 matches the crowns; for example, Ip 100, downstream rise 2 and rise 1.5 give
            ' 100.5. Align 1 matches the inverts. Either applies only when InvD is still unset.
            If InvD(J) = 0 And Align = 0 Then
                InvD(J) = Ip + PRise(DnsLn(J)) - PRise(J)
            End If
            If InvD(J) = 0 And Align = 1 Then
                InvD(J) = Ip
            End If
            InvU(J) = InvD(J) + ReachLengths(J) * SLInv(J)
        End If

    End Sub

End Module
