' Computes water-surface (HgJ, HgJa) and energy (EgJ, EgJa) elevations at the junction of line J.
' It does this through an inlet-control headwater check, two alternative junction-loss methods,
' and an adjustment of a line's downstream hydraulic grade against the energy of the junction it
' drains into. All routines share module arrays indexed by line number, such as QCh, PRise, PSpan,
' LType, InvU, InvD, HvUp, EgU and DnsLn. Lines feeding junction J are found by scanning J+1
' through LastLineNo for DnsLn equal to J, so inflow lines must carry higher numbers than the line
' they feed. ComputeInletControl only raises whatever HgJ(J) already holds, and StartingHG reads
' EgJ of the downstream line, so both rely on those values being set first.
Partial Module CalcMod

    ''' <summary>
    ''' Builds the headwater for line J in two forms, submerged and unsubmerged, each as a depth
    ''' ratio times the rise. It keeps the higher of the two and, when that exceeds HgJ(J), marks
    ''' inlet control and overrides all four junction grades.
    ''' </summary>
    Public Sub ComputeInletControl(ByVal J As Integer)
        Dim BarrelArea, SubmergedC, SubmergedY, UnsubmergedK, UnsubmergedM, SlopeTerm As Single
        Dim SubmergedHW As Single = 0
        Dim UnsubmergedHW As Single = 0
        Dim Ku As Single
        ' Ku scales discharge inside both headwater equations; it is 1.811 when GoMetric is set
        ' and 1 otherwise.
        If GoMetric Then Ku = 1.811 Else Ku = 1
        Dim CriticalEnergy As Single = 0
        ' CriticalEnergy is the velocity head at ArDn plus DischargeCoeff(J), divided by the rise.
        ' For example, Q=10, ArDn=5, Gravity=32.2 gives 0.062; adding 1.2 and dividing by a rise
        ' of 3 gives 0.421, which the unsubmerged form adds.
        CriticalEnergy = (QCh(J) / ArDn(J)) ^ 2 / (2 * Gravity)
        CriticalEnergy = (CriticalEnergy + DischargeCoeff(J)) / PRise(J)
        InlControl(J) = False
        Dim InletHGL As Single
        Dim Material As Integer = 0
        ' Uses a reference comparison, so Material is 1 only when LineBrush is the very MetalBrush
        ' object; every other brush falls back to 0.
        If LineBrush Is ConcreteBrush Then
            Material = 0
        ElseIf LineBrush Is MetalBrush Then
            Material = 1
        Else
            Material = 0
        End If

        ' Full barrel area by shape: 0 is a circle from the rise, 1 is rise times span, 2 is an
        ' ellipse, and 4 reduces to pi times span times rise over 4. Any other LType leaves the
        ' area at 0. A 3 ft circle gives 7.07; with BaseNodeCount 2 the result is 14.14.
        Select Case LType(J)
            Case 0
                BarrelArea = Math.PI / 4 * PRise(J) ^ 2
            Case 1
                BarrelArea = PRise(J) * PSpan(J)
            Case 2
                BarrelArea = Math.PI / 4 * PRise(J) * PSpan(J)
            Case 4
                BarrelArea = Math.PI * PSpan(J) * PRise(J) * 2 * 0.25 * 0.5
        End Select
        BarrelArea = BarrelArea * BaseNodeCount(J)

        ' Submerged inlet coefficients by edge and barrel shape
        Select Case InlEdge(J)
            ' Edges 0, 1 and 3 take -0.5 times SLInv as the slope term; edge 2 takes +0.7.
            ' Material matters only for circular lines under edges 0 and 1. An unlisted InlEdge or
            ' LType leaves the coefficients at their default of 0.
            Case 0
                SlopeTerm = SLInv(J) * -0.5
                Select Case LType(J)
                    Case 0
                        Select Case Material
                            Case 1, 2
                                SubmergedC = 0.0553
                                SubmergedY = 0.54
                            Case Else
                                SubmergedC = 0.0317
                                SubmergedY = 0.69
                        End Select
                    Case 1
                        SubmergedC = 0.0419
                        SubmergedY = 0.64
                    Case 2
                        SubmergedC = 0.0317
                        SubmergedY = 0.69
                    Case 4
                        SubmergedC = 0.0496
                        SubmergedY = 0.57
                End Select
            Case 1
                SlopeTerm = SLInv(J) * -0.5
                Select Case LType(J)
                    Case 0
                        Select Case Material
                            Case 1, 2
                                SubmergedC = 0.0379
                                SubmergedY = 0.69
                            Case Else
                                SubmergedC = 0.0398
                                SubmergedY = 0.67
                        End Select
                    Case 1
                        SubmergedC = 0.04
                        SubmergedY = 0.8
                    Case 2
                        SubmergedC = 0.0398
                        SubmergedY = 0.67
                    Case 4
                        SubmergedC = 0.0379
                        SubmergedY = 0.69
                End Select
            Case 2
                SlopeTerm = SLInv(J) * 0.7
                Select Case LType(J)
                    Case 0
                        SubmergedC = 0.0463
                        SubmergedY = 0.75
                    Case 1
                        SubmergedC = 0.0463
                        SubmergedY = 0.75
                    Case 2
                        SubmergedC = 0.0463
                        SubmergedY = 0.77
                    Case 4
                        SubmergedC = 0.0463
                        SubmergedY = 0.75
                End Select
            Case 3
                SlopeTerm = SLInv(J) * -0.5
                Select Case LType(J)
                    Case 0
                        SubmergedC = 0.03
                        SubmergedY = 0.74
                    Case 1
                        SubmergedC = 0.0327
                        SubmergedY = 0.75
                    Case 2
                        SubmergedC = 0.0368
                        SubmergedY = 0.83
                    Case 4
                        SubmergedC = 0.0269
                        SubmergedY = 0.77
                End Select
        End Select

        ' Submerged ratio is c·(Ku·Q/(A·√D))² + Y + slope term. Take Q=50, A=7.07, D=3, c=0.0317,
        ' Y=0.69 and SLInv=0.01: the bracket is 4.08, squared 16.67, times c gives 0.528. Adding Y
        ' and the slope term gives 1.214, a headwater of 3.64.
        Dim HwRatio As Single = SubmergedC * (Ku * QCh(J) / (BarrelArea * PRise(J) ^ 0.5)) ^ 2
        HwRatio = HwRatio + SubmergedY + SlopeTerm
        ' The submerged headwater counts only when upstream HGL plus velocity head reaches the
        ' crown InvU+PRise. Otherwise it is 0, so the unsubmerged value decides.
        If HgUp(J) + 1 * HvUp(J) >= InvU(J) + PRise(J) Then SubmergedHW = HwRatio * PRise(J) Else SubmergedHW = 0

        ' Unsubmerged inlet coefficients by edge and barrel shape
        Select Case InlEdge(J)
            Case 0
                SlopeTerm = SLInv(J) * -0.5
                Select Case LType(J)
                    Case 0
                        Select Case Material
                            Case 1, 2
                                UnsubmergedK = 0.034
                                UnsubmergedM = 1.5
                            Case Else
                                UnsubmergedK = 0.0045
                                UnsubmergedM = 2
                        End Select
                    Case 1
                        UnsubmergedK = 0.0145
                        UnsubmergedM = 1.75
                    Case 2
                        UnsubmergedK = 0.0045
                        UnsubmergedM = 2
                    Case 4
                        UnsubmergedK = 0.034
                        UnsubmergedM = 1.5
                End Select
            Case 1
                SlopeTerm = SLInv(J) * -0.5
                Select Case LType(J)
                    Case 0
                        Select Case Material
                            Case 1, 2
                                UnsubmergedK = 0.0078
                                UnsubmergedM = 2
                            Case Else
                                UnsubmergedK = 0.0098
                                UnsubmergedM = 2
                        End Select
                    Case 1
                        UnsubmergedK = 0.061
                        UnsubmergedM = 0.75
                    Case 2
                        UnsubmergedK = 0.0098
                        UnsubmergedM = 2
                    Case 4
                        UnsubmergedK = 0.0083
                        UnsubmergedM = 2
                End Select
            Case 2
                SlopeTerm = SLInv(J) * 0.7
                Select Case LType(J)
                    Case 0
                        UnsubmergedK = 0.021
                        UnsubmergedM = 1.33
                    Case 1
                        UnsubmergedK = 0.021
                        UnsubmergedM = 1.33
                    Case 2
                        UnsubmergedK = 0.021
                        UnsubmergedM = 1.33
                    Case 4
                        UnsubmergedK = 0.03
                        UnsubmergedM = 1
                End Select
            Case 3
                SlopeTerm = SLInv(J) * -0.5
                Select Case LType(J)
                    Case 0
                        UnsubmergedK = 0.0018
                        UnsubmergedM = 2.5
                    Case 1
                        ' For edge 3 on box and elliptical lines, both the slope term and
                        ' CriticalEnergy are dropped, leaving the bare K·(…)^M form.
                        SlopeTerm = 0
                        CriticalEnergy = 0
                        UnsubmergedK = 0.498
                        UnsubmergedM = 0.667
                    Case 2
                        SlopeTerm = 0
                        CriticalEnergy = 0
                        UnsubmergedK = 0.536
                        UnsubmergedM = 0.622
                    Case 4
                        UnsubmergedK = 0.003
                        UnsubmergedM = 2
                End Select
        End Select

        ' Unsubmerged ratio is CriticalEnergy + K·(Ku·Q/(A·√D))^M + slope term. With the numbers
        ' above, K=0.0045 and M=2, the middle term is 0.075. Adding 0.421 and -0.005 gives 0.491,
        ' a headwater of 1.47.
        HwRatio = CriticalEnergy + UnsubmergedK * (Ku * QCh(J) / (BarrelArea * PRise(J) ^ 0.5)) ^ UnsubmergedM
        HwRatio += SlopeTerm
        UnsubmergedHW = HwRatio * PRise(J)
        ' The larger headwater is measured up from the upstream invert InvU(J).
        If UnsubmergedHW > SubmergedHW Then InletHGL = InvU(J) + UnsubmergedHW Else InletHGL = InvU(J) + SubmergedHW
        If InletHGL > HgJ(J) Then InlControl(J) = True Else InlControl(J) = False
        ' Under inlet control, the HGL and EGL at the junction both become the headwater
        ' elevation, with no velocity head added.
        If InlControl(J) Then
            HgJ(J) = InletHGL
            HgJa(J) = HgJ(J)
            EgJ(J) = HgJ(J)
            EgJa(J) = EgJ(J)
        End If
        ' Whether or not inlet control applies, the junction energy is never left below EgU(J).
        If EgU(J) > EgJ(J) Then
            EgJ(J) = EgU(J)
            EgJa(J) = EgJ(J)
        End If
    End Sub


    ''' <summary>
    ''' Adds three losses: an exit loss Tho, an inflow loss THi from the dominant upstream line, and
    ''' the largest bend loss THb. It then scales the sum for plunging flow and manhole shaping,
    ''' sets the junction grades, and records the breakdown in AASHTOLoss(J).
    ''' </summary>
    Sub AASHTOJncLoss(ByVal J As Integer)
        Dim Tho As Single = 0
        Dim THi As Single = 0
        Dim THb As Single = 0
        Dim THj As Single = 0
        Dim tVmax As Single = 0
        Dim tH As Single = 0
        Dim tNormal As Single = 0
        Dim tarea As Single = 0
        Dim tV As Single = 0
        Dim ti As Integer = 0
        Dim tVt As Single = 0
        Dim thetai As Single = 0
        Dim thetatt As Single = 0
        Dim BendLine As Integer = 0
        Dim thetati As Single = 0
        Dim bPlunge As Boolean = False
        Dim bKShape As Boolean = False

        ' The exit loss is 0.3·HvUp, lowered to 0.25·HvUp as soon as any line drains into J.
        Tho = 0.3 * HvUp(J)

        For ti = J + 1 To LastLineNo
            If DnsLn(ti) = J Then
                Tho = 0.25 * HvUp(J)
                Exit For
            End If
        Next ti

        ' Plunging is flagged when an inlet of type 1 to 6 takes at least 20 percent of QCh(J) as
        ' Qc(J).
        Select Case Inltype(J)
            Case 1, 2, 3, 4, 5, 6
                If Qc(J) >= 0.2 * QCh(J) Then
                    bPlunge = True
                End If
        End Select

        ' Plunging is also flagged when an upstream line carrying at least 20 percent of QCh(J)
        ' has its outlet invert above J's crown.
        For ti = J + 1 To LastLineNo
            If DnsLn(ti) = J Then
                If QCh(ti) >= 0.2 * QCh(J) Then
                    If InvD(ti) > InvU(J) + PRise(J) Then
                        bPlunge = True
                        Exit For
                    End If
                End If
            End If
        Next ti

        ' Determine from Benching box if the manhole is shaped
        Select Case Benching(J)
            ' A Benching string not listed here leaves bKShape False.
            Case "Depressed"
                bKShape = False
            Case "Flat"
                bKShape = False
            Case "Half Benched"
                bKShape = True
            Case "Full Benched"
                bKShape = True
            Case "Improved"
                bKShape = True
        End Select

        THi = 0
        THb = 0
        THj = 0
        tVmax = 0
        thetati = 0
        tNormal = 0
        ti = 0
        thetatt = 0

        For Iti As Integer = J + 1 To LastLineNo
            ' Every inflow pass feeds two separate maxima: the inflow loss keyed on Q·V, and the
            ' bend loss.
            If DnsLn(Iti) = J And Not LType(Iti) = 3 Then  'looks to see if the line is a DnsLn, and that the line is not terminal

                ' A zero outlet invert or zero rise skips the depth work and uses VD as the
                ' velocity.
                If InvD(Iti) > 0 And PRise(Iti) > 0 Then
                    ' If junction energy plus exit loss reaches 90 percent of the inflow rise
                    ' above its outlet invert, the pipe is taken as full. Otherwise the shape's
                    ' depth routines run and the depth is the larger of NDepth and DischargeCoeff.
                    If EgU(J) + Tho >= InvD(Iti) + 0.9 * PRise(Iti) Then
                        tH = PRise(Iti)
                    Else
                        Select Case LType(Iti)
                            Case 0
                                NormalDepth(Iti)
                                CriticalDepth(Iti)
                            Case 1
                                NormalDepthBox(Iti)
                                ' Box critical depth is (q²/g)^0.333 with q per barrel per unit
                                ' span, capped at the rise. For Q=40, one barrel and span 4, q=10
                                ' and the depth is about 1.46.
                                Dim VelBox As Single = (QCh(Iti) / BaseNodeCount(Iti) / PSpan(Iti)) ^ 2
                                DischargeCoeff(Iti) = (VelBox / Gravity) ^ 0.333
                                If DischargeCoeff(Iti) > PRise(Iti) Then DischargeCoeff(Iti) = PRise(Iti)
                            Case 2
                                FlowPerBarrel = QCh(Iti) / BaseNodeCount(Iti)
                                NormalDepthEll(Iti)
                                ' Ellipse critical depth is 0.84·span^0.22·((Q²/g)/rise²)^0.25 per
                                ' barrel, capped at the rise.
                                CriticalDepthTerm = FlowPerBarrel ^ 2 / Gravity
                                Dim FF As Single
                                FF = (CriticalDepthTerm / (PRise(Iti) ^ 2)) ^ (1 / 4)
                                DischargeCoeff(Iti) = 0.84 * (PSpan(Iti) ^ 0.22) * FF
                                If DischargeCoeff(Iti) > PRise(Iti) Then DischargeCoeff(Iti) = PRise(Iti)
                                ' Rounds the ellipse critical depth up to the next 5 percent step
                                ' of the rise; with rise 2, 0.93 becomes 1.0.
                                For li As Integer = 1 To 20
                                    If li * 0.05 * PRise(Iti) >= DischargeCoeff(Iti) Then
                                        FlowDepth = li * 0.05 * PRise(Iti)
                                        If FlowDepth > PRise(Iti) Then FlowDepth = PRise(Iti)
                                        DischargeCoeff(Iti) = FlowDepth
                                        Exit For
                                    End If
                                Next li
                            Case 4
                                NormalDepthArch(Iti)
                                CriticalArch(Iti)
                        End Select
                        tH = NDepth(Iti)
                        If tH < DischargeCoeff(Iti) Then tH = DischargeCoeff(Iti)
                    End If

                    Select Case LType(Iti)
                        Case 0
                            If tH >= PRise(Iti) Then
                                tarea = PRise(Iti) * PRise(Iti) * 0.78525 * BaseNodeCount(Iti)
                            Else
                                ' CenterOffset is the height of the circle's center above the
                                ' water surface. A negative value means the water is above center,
                                ' so the wetted angle passes pi.
                                CenterOffset = PRise(Iti) * 0.5 - tH
                                HalfChord = (((PRise(Iti) * 0.5) ^ 2 - (CenterOffset * CenterOffset)) ^ 0.5)
                                Select Case CenterOffset
                                    Case = 0
                                        ArchAngle = 3.1415927
                                    Case Is < 0
                                        CenterOffset = CenterOffset * -1
                                        ArchAngle = Math.PI + 2 * Math.Atan(CenterOffset / HalfChord)
                                    Case Else
                                        ArchAngle = 2 * Math.Atan(HalfChord / CenterOffset)
                                End Select
                                ' Segment area is D²/8·(θ−sinθ). With D=2 and depth 1, θ=pi and
                                ' the area is 1.571, half the circle.
                                tarea = PRise(Iti) * PRise(Iti) * 0.125 * (ArchAngle - Math.Sin(ArchAngle))
                                tarea = tarea * BaseNodeCount(Iti)
                            End If
                            ' A zero area falls back to VD so the division never runs on zero.
                            If tarea > 0 Then
                                tV = QCh(Iti) / tarea
                            Else
                                tV = VD
                            End If

                        Case 1
                            If tH >= PRise(Iti) Then
                                tarea = PRise(Iti) * PSpan(Iti) * BaseNodeCount(Iti)
                            Else
                                tarea = PSpan(Iti) * tH * BaseNodeCount(Iti)
                            End If
                            If tarea > 0 Then tV = QCh(Iti) / tarea Else tV = VD

                        Case 2
                            AreaFull = Math.PI * PRise(Iti) * PSpan(Iti) * 0.25 * BaseNodeCount(Iti)
                            If tH >= PRise(Iti) Then
                                tarea = AreaFull
                            Else
                                ' Partial ellipse area is the AreaEllip fraction at the first 5
                                ' percent step at or above the depth, times the full area.
                                For li As Integer = 1 To 20
                                    If li * 0.05 * PRise(Iti) >= tH Then
                                        tarea = AreaEllip(li) * AreaFull
                                        Exit For
                                    End If
                                Next li
                            End If
                            If tarea > 0 Then tV = QCh(Iti) / tarea Else tV = VD

                        Case 4
                            AreaFull = Math.PI * PSpan(Iti) * PRise(Iti) * 2 * 0.25 * 0.5
                            AreaFull = AreaFull * BaseNodeCount(Iti)
                            If tH >= PRise(Iti) Then
                                tarea = AreaFull
                            Else
                                tarea = ArchArea(Iti, tH)
                            End If

                            If tarea > 0 Then tV = QCh(Iti) / tarea Else tV = VD

                    End Select

                Else
                    tV = VD
                    tNormal = 0
                End If

                ' tVt is discharge times velocity. The line with the largest product among those
                ' carrying over 10 percent of QCh(J) sets THi and is kept in ti.
                tVt = QCh(Iti) * tV

                If tVt > tVmax And QCh(Iti) > 0.1 * QCh(J) Then
                    tVmax = tVt
                    ti = Iti
                    thetati = tV
                    tNormal = tH
                    ' With V=6 and g=32.2, THi is 0.35·36/64.4 = 0.196.
                    THi = 0.35 * (tV ^ 2) / (2 * Gravity)
                End If

                ' Bend loss coefficient from the deflection angle
                If Ang(Iti) = 0 Then
                    thetai = 0
                ElseIf Math.Abs(Ang(Iti)) >= 0 And Math.Abs(Ang(Iti)) <= 5 Then
                    thetai = 0.06
                ElseIf Math.Abs(Ang(Iti)) >= 5 And Math.Abs(Ang(Iti)) <= 10 Then
                    thetai = 0.13
                ElseIf Math.Abs(Ang(Iti)) >= 10 And Math.Abs(Ang(Iti)) <= 15 Then
                    thetai = 0.19
                ElseIf Math.Abs(Ang(Iti)) >= 15 And Math.Abs(Ang(Iti)) <= 20 Then
                    thetai = 0.25
                ElseIf Math.Abs(Ang(Iti)) >= 20 And Math.Abs(Ang(Iti)) <= 25 Then
                    thetai = 0.3
                ElseIf Math.Abs(Ang(Iti)) >= 25 And Math.Abs(Ang(Iti)) <= 30 Then
                    thetai = 0.35
                ElseIf Math.Abs(Ang(Iti)) >= 30 And Math.Abs(Ang(Iti)) <= 40 Then
                    thetai = 0.43
                ElseIf Math.Abs(Ang(Iti)) >= 40 And Math.Abs(Ang(Iti)) <= 50 Then
                    thetai = 0.5
                ElseIf Math.Abs(Ang(Iti)) >= 50 And Math.Abs(Ang(Iti)) <= 60 Then
                    thetai = 0.56
                ElseIf Math.Abs(Ang(Iti)) >= 60 And Math.Abs(Ang(Iti)) <= 70 Then
                    thetai = 0.61
                ElseIf Math.Abs(Ang(Iti)) >= 70 And Math.Abs(Ang(Iti)) <= 80 Then
                    thetai = 0.66
                Else
                    thetai = 0.7
                End If

                ' Bend loss uses this line's own velocity; only the largest across inflows is
                ' kept, along with its line number.
                thetatt = thetai * (tV ^ 2) / (2 * Gravity)
                If thetatt > THb Then
                    THb = thetatt
                    BendLine = Iti
                End If
            End If
        Next Iti

        THj = Tho + THi + THb

        ' Both factors can apply, so a plunging inflow into a shaped manhole gets 1.3·0.5 = 0.65
        ' times the summed loss.
        If bPlunge = True Then THj = THj * 1.3
        If bKShape = True Then THj = THj * 0.5

        ' ViDepth marks whether the governing inflow velocity came from critical, normal or full
        ' depth, within 0.001. If no branch matches, the previous mark is kept.
        If ti = 0 Then
            AASHTOLoss(J).ViDepth = ""
        ElseIf Math.Abs(tNormal - DischargeCoeff(ti)) <= 0.001 And tNormal < PRise(ti) Then
            AASHTOLoss(J).ViDepth = "ᶜ"
        ElseIf Math.Abs(tNormal - NDepth(ti)) <= 0.001 And tNormal < PRise(ti) Then
            AASHTOLoss(J).ViDepth = "ⁿ"
        ElseIf tNormal >= PRise(ti) Then
            AASHTOLoss(J).ViDepth = "ᶠ"
        End If

        ' The junction HGL shifts the downstream HGL by the line's energy change plus THj; the
        ' junction EGL is EgU plus THj.
        HgJ(J) = HgDn(J) + (EgU(J) - EgD(J)) + THj
        HgJa(J) = HgJ(J)
        EgJ(J) = EgU(J) + THj
        EgJa(J) = EgJ(J)
        AASHTOLoss(J).Ho = Tho
        AASHTOLoss(J).Qi = QCh(ti)
        AASHTOLoss(J).Vi = thetati
        AASHTOLoss(J).Hi = THi
        AASHTOLoss(J).Hb = THb
        AASHTOLoss(J).Plunge = bPlunge
        AASHTOLoss(J).Shape = bKShape
        AASHTOLoss(J).BendLossLine = BendLine
        AASHTOLoss(J).HiLossLine = ti

    End Sub


    ''' <summary>
    ''' Junction energy depth above InvU is the largest of three estimates, floored at zero and at
    ''' EgU. Benching, inflow-angle and plunging coefficients then scale the rise above EgU into the
    ''' adjusted EgJa and HgJa.
    ''' </summary>
    Public Sub HEC22JncLoss(ByVal J As Integer)
        Dim Area As Single
        Dim V2gc, Eo, FrLoss, Vo As Single
        ' V2gc is the depth of EgU above the invert plus an entrance loss of EntLossCoeff times
        ' the upstream velocity head.
        Dim MHKi As Single = EgU(J) - InvU(J)
        V2gc = MHKi + EntLossCoeff * HvUp(J)

        Select Case LType(J)
            Case 0, 2
                Area = Math.PI / 4 * PRise(J) * PSpan(J) * BaseNodeCount(J)
            Case 1
                Area = PRise(J) * PSpan(J) * BaseNodeCount(J)
            Case 4
                Area = Math.PI * PSpan(J) * PRise(J) * 2 * 0.25 * 0.5 * BaseNodeCount(J)
        End Select

        ' Vo is Q/(A·√(g·D)). With Q=30, A=7.07 and D=3, Vo=0.432, Eo=0.56 and FrLoss is about
        ' 2.74, so FrLoss would govern.
        Vo = QCh(J) / (Area * (Gravity * PRise(J)) ^ 0.5)
        Eo = PRise(J) * Vo ^ 2
        FrLoss = 1.6 * PRise(J) * Vo ^ 0.67

        Dim Kx(2) As Single
        Kx(0) = V2gc
        Kx(1) = Eo
        Kx(2) = FrLoss

        Dim Kx1 As Single = Kx(0)
        Dim BenchK, AngleK, PlungeK, DepthRatio, QSum, QAngleSum, PlungeRatio, PlungeHeight, PipeDia, PlungeQ, RimElev, AddedLoss As Single
        ' Takes the largest of the three estimates; a negative result is then floored to zero.
        For p2p As Integer = 1 To 2
            If Kx(p2p) > Kx1 Then
                Kx1 = Kx(p2p)
            End If
        Next

        If Kx1 < 0 Then Kx1 = 0

        EgJ(J) = InvU(J) + Kx1

        If EgJ(J) < EgU(J) Then EgJ(J) = EgU(J)

        ' The junction HGL sits one upstream velocity head below the junction EGL.
        HgJ(J) = EgJ(J) - HvUp(J)

        BenchK = 0
        AngleK = 0
        PlungeK = 0
        ' DepthRatio is the junction energy rise above EgU, measured in rises. Ratios above 2.5
        ' and below 1 use fixed coefficients; ratios in between use a straight line in (DepthRatio
        ' − 1) that runs from the below-1 value at 1 to the above-2.5 value at 2.5. Depressed and
        ' Flat are constant in every range, and an unlisted Benching value leaves 0.
        DepthRatio = (EgJ(J) - EgU(J)) / PRise(J)

        ' Benching coefficient from the relative depth in the manhole
        Select Case DepthRatio
            Case Is > 2.5
                Select Case Benching(J)
                    Case "Depressed"
                        BenchK = 0
                    Case "Flat"
                        BenchK = -0.05
                    Case "Half Benched"
                        BenchK = -0.05
                    Case "Full Benched"
                        BenchK = -0.25
                    Case "Improved"
                        BenchK = -0.6
                End Select
            Case Is < 1
                Select Case Benching(J)
                    Case "Depressed"
                        BenchK = 0
                    Case "Flat"
                        BenchK = -0.05
                    Case "Half Benched"
                        BenchK = -0.85
                    Case "Full Benched"
                        BenchK = -0.93
                    Case "Improved"
                        BenchK = -0.98
                End Select
            Case Else
                Select Case Benching(J)
                    Case "Depressed"
                        BenchK = 0
                    Case "Flat"
                        BenchK = -0.05
                    Case "Half Benched"
                        ' At a ratio of 1.75, Half Benched gives -0.85+0.533·0.75 = -0.45. Exactly
                        ' 2.5 lands here and gives -0.05, matching the upper range.
                        BenchK = -0.85 + 0.5333333333333333 * (DepthRatio - 1)
                    Case "Full Benched"
                        BenchK = -0.93 + 0.45333333333333337 * (DepthRatio - 1)
                    Case "Improved"
                        BenchK = -0.98 + 0.25333333333333335 * (DepthRatio - 1)
                End Select
        End Select

        ' Angle coefficient from the flow weighted inflow angles
        QSum = 0
        QAngleSum = 0
        For Iti As Integer = J + 1 To LastLineNo
            ' Only inflows whose outlet invert lies below the junction HGL are counted. Each is
            ' weighted by its discharge and by 180 minus its deflection angle.
            If DnsLn(Iti) = J And InvD(Iti) < HgJ(J) And Inltype(J) = 0 Then
                QSum += QCh(Iti)
                QAngleSum = QAngleSum + QCh(Iti) * (180 - Math.Abs(Ang(Iti)))
            End If
        Next
        Dim MeanAngle As Single
        If QSum <= 0 Or QAngleSum <= 0 Then
            AngleK = 0
        Else
            MeanAngle = QAngleSum / QSum * Math.PI / 180
            ' A straight inflow averages 180 degrees, and cos(90°)=0 gives no angle loss. A single
            ' 90-degree inflow carrying all of QCh gives 4.5·cos(45°) = 3.18.
            AngleK = 4.5 * (QSum / QCh(J)) * Math.Cos(MeanAngle / 2)
        End If

        ' Plunging flow coefficient
        PlungeRatio = 0
        PlungeHeight = 0
        PipeDia = PRise(J)
        PlungeQ = 0
        ' When EndElevations is zero, the rim defaults to the crown plus MCV.
        RimElev = EndElevations(J)
        If EndElevations(J) = 0 Then RimElev = InvU(J) + PRise(J) + MCV
        Select Case Inltype(J)
            Case 0
                ' Each inflow's drop to the outlet invert is capped at ten rises. The junction
                ' energy depth is subtracted, the result is expressed in rises and floored at
                ' zero, then weighted by the inflow's discharge.
                For Iti As Integer = J + 1 To LastLineNo
                    If DnsLn(Iti) = J Then
                        PlungeHeight = InvD(Iti) - InvU(J)
                        If PlungeHeight > 10 * PipeDia Then PlungeHeight = 10 * PipeDia
                        PlungeRatio = (PlungeHeight - (EgJ(J) - InvU(J))) / PipeDia
                        If PlungeRatio < 0 Then PlungeRatio = 0
                        PlungeQ += QCh(Iti) * PlungeRatio
                    End If
                Next
            Case 1 To 6
                ' Inlet types 1 to 6 measure the drop from the rim and weight it by Qc(J); the
                ' ratio is not floored in this branch.
                PlungeHeight = RimElev - InvU(J)
                If PlungeHeight > 10 * PipeDia Then PlungeHeight = 10 * PipeDia
                PlungeRatio = (PlungeHeight - (EgJ(J) - InvU(J))) / PipeDia
                PlungeQ = Qc(J) * PlungeRatio
            Case Else
                PlungeHeight = 0
                PlungeRatio = 0
                PlungeQ = 0
        End Select
        PlungeK = PlungeQ / QCh(J)

        ' The summed coefficients scale the rise of the junction energy above EgU. The adjusted
        ' energy is floored at EgU, and its HGL is again one velocity head lower.
        AddedLoss = (BenchK + AngleK + PlungeK) * (EgJ(J) - EgU(J))
        EgJa(J) = EgJ(J) + AddedLoss
        If EgJa(J) < EgU(J) Then EgJa(J) = EgU(J)
        HgJa(J) = EgJa(J) - HvUp(J)
    End Sub

    ''' <summary>
    ''' Raises HgDn(J) so the line's downstream end matches the energy of the junction it drains
    ''' into, EgJ(DnsLn(J)). Full-flow ends solve HgDn = EgJ − V²/2g only when they fall short.
    ''' Partial-flow circular and box ends search upward from critical depth for a depth whose
    ''' specific energy elevation matches within 0.01·SiFeetFactor.
    ''' </summary>
    Public Sub StartingHG(ByVal J As Integer)
        Dim Elev As Single
        Dim Velocity As Single
        Dim FlowArea As Single
        Select Case LType(J)
            Case 0
                FlowDepth = HgDn(J) - InvD(J)
                If FlowDepth >= PRise(J) Then
                    FlowArea = PRise(J) * PRise(J) * 0.78525 * BaseNodeCount(J)
                    Velocity = QCh(J) / FlowArea
                    Elev = HgDn(J)
                    ' Already at or above the downstream junction energy, the HGL is left
                    ' unchanged.
                    If Elev + (Velocity ^ 2 / (2 * Gravity)) >= EgJ(DnsLn(J)) Then Exit Sub
                    HgDn(J) = EgJ(DnsLn(J)) - (Velocity ^ 2 / (2 * Gravity))
                Else
                    CriticalDepth(J)
                    ' Steps the wetted central angle by 0.01 from just above the critical angle.
                    ' The depth is D/2·(1−cos(θ/2)), so θ=pi gives half the rise.
                    For ArchAngle = CriticalAngle + 0.01 To 6.28 Step 0.01
                        FlowDepth = (PRise(J) * 0.5 * (1 - Math.Cos(ArchAngle * 0.5)))
                        Elev = FlowDepth + InvD(J)
                        FlowArea = PRise(J) * PRise(J) * 0.125 * (ArchAngle - Math.Sin(ArchAngle))
                        FlowArea = FlowArea * BaseNodeCount(J)
                        Velocity = QCh(J) / FlowArea
                        If Math.Abs(Elev + (Velocity ^ 2 / (2 * Gravity)) - EgJ(DnsLn(J))) < 0.01 * SiFeetFactor Then
                            ' A match only raises HgDn, never lowers it.
                            If Elev > HgDn(J) Then HgDn(J) = Elev
                            Exit For
                        End If
                    Next ArchAngle
                    ' Running past 6.28 means no match was found, so the full-flow check is
                    ' applied instead.
                    If ArchAngle > 6.28 Then
                        FlowArea = PRise(J) * PRise(J) * 0.78525 * BaseNodeCount(J)
                        Velocity = QCh(J) / FlowArea
                        Elev = HgDn(J)
                        If Elev + (Velocity ^ 2 / (2 * Gravity)) >= EgJ(DnsLn(J)) Then Exit Sub
                        HgDn(J) = EgJ(DnsLn(J)) - (Velocity ^ 2 / (2 * Gravity))
                    End If
                End If

            Case 1
                FlowDepth = HgDn(J) - InvD(J)
                If FlowDepth >= PRise(J) Then
                    FlowArea = PRise(J) * PSpan(J) * BaseNodeCount(J)
                    Velocity = QCh(J) / FlowArea
                    Elev = HgDn(J)
                    If Elev + (Velocity ^ 2 / (2 * Gravity)) >= EgJ(DnsLn(J)) Then Exit Sub
                    HgDn(J) = EgJ(DnsLn(J)) - (Velocity ^ 2 / (2 * Gravity))
                Else
                    ' Box critical depth reuses FlowDepth for the squared unit discharge before
                    ' capping at the rise.
                    FlowDepth = (QCh(J) / BaseNodeCount(J) / PSpan(J)) ^ 2
                    DischargeCoeff(J) = (FlowDepth / Gravity) ^ 0.333
                    If DischargeCoeff(J) > PRise(J) Then DischargeCoeff(J) = PRise(J)
                    ' ArchAngle holds a trial depth here, stepped by 0.01 from just above critical
                    ' depth up to the rise.
                    For ArchAngle = DischargeCoeff(J) + 0.001 To PRise(J) Step 0.01
                        Elev = ArchAngle + InvD(J)
                        FlowArea = ArchAngle * PSpan(J) * BaseNodeCount(J)
                        Velocity = QCh(J) / FlowArea
                        If Math.Abs(Elev + (Velocity ^ 2 / (2 * Gravity)) - EgJ(DnsLn(J))) < 0.01 * SiFeetFactor Then
                            If Elev > HgDn(J) Then HgDn(J) = Elev
                            Exit For
                        End If
                    Next ArchAngle
                    ' Falls back to full flow when the depth search reached the rise or critical
                    ' depth was already capped there.
                    If ArchAngle >= PRise(J) Or DischargeCoeff(J) = PRise(J) Then
                        FlowArea = PRise(J) * PSpan(J) * BaseNodeCount(J)
                        Velocity = QCh(J) / FlowArea
                        Elev = HgDn(J)
                        If Elev + (Velocity ^ 2 / (2 * Gravity)) >= EgJ(DnsLn(J)) Then Exit Sub
                        HgDn(J) = EgJ(DnsLn(J)) - (Velocity ^ 2 / (2 * Gravity))
                    End If
                End If

            Case 2

        End Select
    End Sub


End Module
