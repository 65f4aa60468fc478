''' <summary>
''' Builds each pond's stage-discharge table and routes inflow hydrographs through it.
''' ComputeDischarge sums culvert, weir, riser, exfiltration and known flows per stage row into Dis.
''' When multi-stage outlets are flagged, it replaces culvert 1's flow through MultiStage, which
''' searches for a riser water level Hc using MultiStage2 and SlopedWeirQ. ComputePondRoute then
''' steps each active return period through the Acst and Dis rows; for connected ponds it calls
''' InterConnect every step to route into the lower pond and rebuild the upper table under the new
''' tailwater. The routines share the loop index X, Hc, Dtw, QInlet and global arrays, so call order
''' matters.
''' </summary>
Module PondCalcs

    ''' <summary>
    ''' One entry per time step: the inflow at the step and the step before, plus the carried term
    ''' from the previous step. ComputePondRoute clears it with ReDim for every return period, so
    ''' nothing carries from one event into the next.
    ''' </summary>
    Private S2(Pts) As Single 'Storage factor for pond routing.

    ''' <summary>
    ''' Set as the For counter inside MultiStage and read by MultiStage2 during the same trial, so
    ''' the two must run in that order. After the search it holds the level that is stored in
    ''' RiserHG.
    ''' </summary>
    Private Hc As Double 'Riser water level for multi-stage culvert computations
    ''' <summary>
    ''' Written per stage row by ComputeDischarge and per trial level by MultiStage.
    ''' RestrictorPlateQ then reads it as the head whenever tailwater governs, so the plate flow
    ''' uses the depth its caller set just before.
    ''' </summary>
    Private Dtw As Single 'Depth of tailwater at a given water depth in pond
    ''' <summary>
    ''' Shared by MultiStage2 and SlopedWeirQ; each overwrites it before comparing it with the weir
    ''' flow, so no value carries between calls.
    ''' </summary>
    Private QInlet As Single  'Riser orifice flow
    Private HInlet As Single 'Head acting on riser orifice
    ''' <summary>
    ''' Lower pond inflow term for the current step, set in InterConnect; ComputePondRoute resets it
    ''' and InterS2M at the start of a connected run.
    ''' </summary>
    Private InterS2 As Single  'For pond-pond interconnections
    Private InterS2M As Single 'For pond-pond interconnections
    ''' <summary>
    ''' Lower pond level from the previous step; InterConnect compares each new level against it to
    ''' decide whether the upper pond table must be rebuilt.
    ''' </summary>
    Private InterTw As Single 'For pond-pond interconnections

    ''' <summary>
    ''' Fills the nine rows between each tenth stage row of KnownQ by equal steps and adds the
    ''' result to Dis, so it must run after the outlet flows are summed. Example: KnownQ(0)=0,
    ''' KnownQ(10)=5 and Stag(10)&gt;0 give Incr 0.5, so rows 1 to 9 become 0.5, 1.0 and so on up to
    ''' 4.5. Rows already holding a value are kept and the next row builds on them. Rows above the
    ''' last multiple of ten are not visited by the fill loop.
    ''' </summary>
    Public Sub KnownQs(ByVal RvNo As Integer)
        Dim Subtotal As Single
        Dim Incr As Single

        Dim IMax As Integer
        IMax = PondPts
        X = 10 'Increments of 10
        Do While X <= IMax
            Subtotal = KnownQ(X, RvNo) - KnownQ(X - 10, RvNo)
            Incr = Subtotal / 10
            ' Interpolation runs only when the tenth row has a stage and a non-zero known flow.
            ' Otherwise a flat or falling subtotal clears the nine rows, and a rising one leaves
            ' them as entered.
            If Stag(X, RvNo) > 0 And KnownQ(X, RvNo) <> 0 Then
                For Y = X - 9 To X - 1
                    If KnownQ(Y, RvNo) = 0 Then KnownQ(Y, RvNo) = KnownQ(Y - 1, RvNo) + Incr
                Next
            ElseIf Subtotal <= 0 Then
                For Y = X - 9 To X - 1
                    KnownQ(Y, RvNo) = 0
                Next
            End If
            X = X + 10
        Loop
        'Combine known Q with overflow Q:
        For X = 0 To PondPts
            ' ComputeDischarge zeroes Dis before rebuilding, so this addition happens once per
            ' rebuild; calling KnownQs a second time without that reset would count the known flow
            ' twice.
            Dis(X, RvNo) = Dis(X, RvNo) + KnownQ(X, RvNo)
        Next
    End Sub


    ''' <summary>
    ''' Integrates the ellipse width from its bottom up to depth H with the trapezoid rule over 100
    ''' slices; the width at height y from the centre is 2a·sqrt(1 − y²/b²). Callers keep H within
    ''' the rise, because a larger H pushes y past b and the square root argument negative. Example:
    ''' Span 4, Rise 2 and H 1 give the lower half, close to π·2·1/2 ≈ 3.14.
    ''' </summary>
    Public Function EllipticalSegmentArea(ByVal Span As Double, ByVal Rise As Double, ByVal H As Double) As Double
        ' Segmented approach with 100 segments
        Dim a As Double = Span / 2
        Dim b As Double = Rise / 2
        Dim nu As Integer = 100
        Dim y1 As Double = -b
        Dim y2 As Double = -b + H
        Dim dy As Double = (y2 - y1) / nu
        Dim Area As Double = 0.0
        ' Runs nu + 1 points so both ends are sampled; the end widths get half weight, and the
        ' bottom width is zero because y1 equals −b.
        For i As Integer = 0 To nu
            Dim y As Double = y1 + i * dy
            Dim x As Double = a * Math.Sqrt(1 - y * y / (b * b))
            Dim L As Double = 2 * x
            If i = 0 Or i = nu Then
                Area += L / 2
            Else
                Area += L
            End If
        Next
        ' Multiplying once by the slice height turns the weighted width sum into an area in the
        ' same square units as Span and Rise.
        Area *= dy
        Return Area
    End Function

    ''' <summary>
    ''' Returns a factor for a depth index from 1 to 20, which callers compute as depth over five
    ''' percent of the rise and multiply by the full-section hydraulic radius. Indexes 10 and 20
    ''' both return 1.0, and any index outside 1 to 20 returns 0.
    ''' </summary>
    Public Function HREllip(ByVal S As Integer) As Single
        Dim HR As Single = 0
        Select Case S
            Case 1
                HR = 0.111
            Case 2
                HR = 0.214
            Case 3
                HR = 0.324
            Case 4
                HR = 0.434
            Case 5
                HR = 0.543
            Case 6
                HR = 0.647
            Case 7
                HR = 0.745
            Case 8
                HR = 0.835
            Case 9
                HR = 0.919
            Case 10
                HR = 1.0
            Case 11
                HR = 1.071
            Case 12
                HR = 1.136
            Case 13
                HR = 1.19
            Case 14
                HR = 1.235
            Case 15
                HR = 1.271
            Case 16
                HR = 1.291
            Case 17
                HR = 1.294
            Case 18
                HR = 1.265
            Case 19
                HR = 1.192
            Case 20
                HR = 1.0
        End Select
        Return HR
    End Function

    ''' <summary>
    ''' Rebuilds the Dis column of pond Rno from scratch. Every outlet slot contributes its culvert
    ''' and weir flow at each stage row; exfiltration, the multi-stage correction for culvert 1 and
    ''' known flows are then layered on in that order. Regime and WeirRegime record which control
    ''' governed each outlet at each row.
    ''' </summary>
    Public Sub ComputeDischarge(ByVal Rno As Integer, ByVal TailW As Single)
        'Computes pond flow rates through culverts and weirs for each stage of the pond table.
        'If TailW = 0 - compute without tailwater.
        'If TailW > 0 - apply the tailwater depth at each stage.

        Dim D As Integer
        Dim Dc As Single 'Depth of water above culvert invert.
        Dim WetPerim As Single 'Wetted perimeter of culvert.
        Dim Ac As Single 'Area of culvert flow.
        Dim Ht As Single 'Hydraulic radius of culvert flow.
        Dim Cov As Single 'Depth of flow in a partly full circular culvert.
        Dim Tht As Double 'Central angle of flow in a circular culvert.
        Dim Ah As Single  'Head difference between culvert inlet and outlet.
        Dim InvOut As Single 'Culvert outlet invert.
        Dim dpth As Single 'Head on culvert outlet.
        Dim hfw As Single 'Culvert loss factor.
        Dim QPond As Single 'Culvert flow under outlet control.
        Dim Dw As Single 'Depth of water above weir crest.
        Dim DtwWeir As Single 'Depth of tailwater above weir crest.
        Dim DwL As Single 'Depth of water above upper weir crest.
        Dim AP As Single  'Area of weir flow.
        'Initialize flow rates:
        For D = 1 To MaxOutlets 'Loop for multiple outlets.
            ' Every per-stage output for this pond is cleared before accumulation; the pond-wide
            ' arrays are cleared once per outlet pass, which leaves them zero just the same.
            For X = 0 To PondPts
                WeirRegime(X, D, Rno) = Nothing
                QCulv(X, D, Rno) = 0
                QWeir(X, D, Rno) = 0
                VelCulv(X, D, Rno) = 0
                VelWeir(X, D, Rno) = 0
                QExfil(X, Rno) = 0
                Dis(X, Rno) = 0
                RiserHG(X, Rno) = 0
                Regime(X, D, Rno) = Nothing
            Next
        Next
        For X = 0 To PondPts
            ' Dtw is the depth of pond water above the tailwater at this row: with TailW 101.0 and
            ' Ele 102.5 it is 1.5, and with the pond below the tailwater it snaps to 0.
            If TailW > 0 Then
                Dtw = Ele(X, Rno) - TailW
                If Dtw < 0.0001 Then Dtw = 0
            Else
                Dtw = 0
            End If
            For D = 1 To MaxOutlets
                'CIRCULAR, ELLIPTICAL OR RECTANGULAR CULVERT FLOW MODULE
                If CSR(D, Rno) > 0 And CSS(D, Rno) > 0 And CSM(D, Rno) = False And ActiveCulv(D, Rno) = True Then
                    'GENERAL CULVERT FLOW MODULE:**********************************************************************************
                    If D < MaxOutlets Then
                        ' The last outlet slot is not treated as a culvert but takes the weir-like
                        ' branch further down. Slots below it use the culvert geometry here, which
                        ' needs positive rise and span, no multi-stage flag and an active culvert.
                        Ht = 0
                        Ac = 0
                        ' Depth above the inlet invert in feet; CSS and CSR are divided by
                        ' InchesPerFt throughout, so they are held in inches.
                        Dc = Ele(X, Rno) - CSI(D, Rno)
                        If Dc <= 0 Then Dc = 0
                        If Dc > 0 And CSS(D, Rno) > 0 Then
                            ' CulvShape 0 is circular and 2 elliptical; any other value falls to
                            ' the rectangular formulas.
                            If CulvShape(D, Rno) = 0 Then
                                ' Full-flow geometry uses the rise as diameter: for a 2 ft pipe
                                ' the area is about 3.14, the perimeter about 6.28 and Ht 0.5, a
                                ' quarter of the diameter.
                                WetPerim = 3.141592653589793 * CSR(D, Rno) / InchesPerFt 'Outlet circumference
                                If Dc >= CSR(D, Rno) / InchesPerFt And CSR(D, Rno) > 0 Then
                                    Ac = 0.7853 * CSS(D, Rno) ^ 2 / InchesPerFt ^ 2
                                    Ht = Ac / WetPerim
                                Else
                                    ' For partial flow the central angle grows in steps of π/1000
                                    ' until the segment depth CSS/2·(1 − cos(θ/2)) reaches Dc; the
                                    ' segment area and hydraulic radius are then taken at that
                                    ' angle. At half depth θ is near π, giving half the full area
                                    ' and an Ht of a quarter diameter. The divisor 48 turns a
                                    ' quarter of CSS from inches into feet.
                                    For Tht = 0.0031415926535897933 To Math.PI * 2 Step 0.0031415926535897933
                                        Cov = CSS(D, Rno) * 0.5 * (1 - Math.Cos(Tht * 0.5))
                                        If Cov / InchesPerFt >= Dc Then
                                            Ac = CSS(D, Rno) ^ 2 * 0.125 * (Tht - Math.Sin(Tht)) / InchesPerFt ^ 2
                                            Ht = CSS(D, Rno) / 48 * (1 - Math.Sin(Tht) / Tht)
                                            Exit For
                                        End If
                                    Next
                                End If

                            ElseIf CulvShape(D, Rno) = 2 Then
                                'Elliptical culvert:
                                Dim SpanFt As Double = CSS(D, Rno) / InchesPerFt
                                Dim RiseFt As Double = CSR(D, Rno) / InchesPerFt
                                Dim Aell As Single = 3.141592653589793 * SpanFt / 2 * RiseFt / 2 'Full area
                                Dim Pell As Single = 3.141592653589793 * (SpanFt / 2 + RiseFt / 2) 'Full perimeter
                                Dim hrell As Single = Aell / Pell 'Full hydraulic radius
                                Dim hrfrac As Single = 0.0 'Hydraulic radius fraction

                                ' The full ellipse uses area π·a·b and the perimeter approximation
                                ' π·(a + b); their ratio is the full hydraulic radius that partial
                                ' depths scale.
                                If Dc >= RiseFt And RiseFt > 0 Then
                                    ' PIPE IS FULL
                                    Ac = Aell
                                    Ht = hrell
                                Else
                                    Ac = EllipticalSegmentArea(SpanFt, RiseFt, Dc)

                                    If Ac > Aell Then Ac = Aell

                                    ' The depth is expressed in twentieths of the rise and rounded
                                    ' by CInt, which rounds halves to even. Example: Dc 0.7 in a 2
                                    ' ft rise gives 7, so Ht becomes HREllip(7) times the full
                                    ' radius. The index is then held between 1 and 20, so a wetted
                                    ' section never gets a zero lookup.
                                    Dim hrpercent As Integer = CInt(Dc / (0.05 * RiseFt))

                                    If hrpercent < 1 And Ac > 0 Then hrpercent = 1
                                    If hrpercent > 20 Then hrpercent = 20

                                    Ht = HREllip(hrpercent) * hrell
                                End If

                            Else
                                'Rectangular culvert:
                                Ac = CSS(D, Rno) * Dc / InchesPerFt
                                ' Below the crown the perimeter is the floor plus two wetted
                                ' walls. The area caps at span times rise once the depth exceeds
                                ' the rise, and the perimeter switches to the full box outline at
                                ' the same depth.
                                WetPerim = Dc * 2 + CSS(D, Rno) / InchesPerFt
                                If Dc > CSR(D, Rno) / InchesPerFt Then Ac = CSS(D, Rno) * CSR(D, Rno) / InchesPerFt ^ 2 'Squared
                                If Dc >= CSR(D, Rno) / InchesPerFt Then WetPerim = (CSS(D, Rno) * 2 + CSR(D, Rno) * 2) / InchesPerFt
                                Ht = Ac / WetPerim
                            End If
                        End If

                        ' The inlet head is measured to the mid-height of the opening once the
                        ' barrel is full, or taken as half the depth when it is not: a 2 ft rise
                        ' with Dc 3 gives Ah 2, and Dc 1 gives 0.5. A tailwater above that
                        ' reference level replaces the head with Dtw, the pond-to-tailwater
                        ' difference.
                        If Dc >= CSR(D, Rno) / InchesPerFt Then
                            Ah = Dc - CSR(D, Rno) * 0.5 / InchesPerFt
                            If TailW > CSI(D, Rno) + CSR(D, Rno) * 0.5 / InchesPerFt Then Ah = Dtw
                        Else
                            Ah = Dc * 0.5
                            If TailW >= (CSI(D, Rno) + Dc) Then Ah = Dtw
                        End If
                        If Ah < 0 Then Ah = 0
                        ' Orifice equation for inlet control, scaled by CSC and CSN; the
                        ' outlet-control flow is computed next and the smaller one wins.
                        QCulv(X, D, Rno) = CSC(D, Rno) * Ac * (2 * Gravity * Ah) ^ 0.5 * CSN(D, Rno)
                        If QCulv(X, D, Rno) < 0 Then QCulv(X, D, Rno) = 0

                        'Manning's equation module for culvert outlet control
                        InvOut = CSI(D, Rno) - (SINV(D, Rno) * 0.01 * RL(D, Rno))
                        ' InvOut drops the inlet invert by SINV percent of the length RL: CSI 100,
                        ' SINV 2 and RL 50 give 99. Above the crown, the head runs from the outlet
                        ' invert to the pond level less the rise. Below the crown, the expression
                        ' reduces to CSI − InvOut, the fall of the barrel alone.
                        If Ele(X, Rno) > CSI(D, Rno) + CSR(D, Rno) / InchesPerFt Then
                            dpth = Ele(X, Rno) - InvOut - CSR(D, Rno) / InchesPerFt
                        Else
                            dpth = Ele(X, Rno) - InvOut - (Ele(X, Rno) - CSI(D, Rno))
                        End If
                        If dpth < 0 Then dpth = 0
                        ' A tailwater above the outlet invert limits this head to Dtw when that is
                        ' smaller.
                        If TailW > InvOut And TailW > 0 Then
                            If Dtw < dpth Then
                                dpth = Dtw
                            End If
                        End If
                        If dpth < 0 Then dpth = 0
                        ' Ht is raised to 1.33 once, here, and feeds the loss factor; with no
                        ' length or no hydraulic radius, QPond is zero and inlet control decides
                        ' alone.
                        Ht = (Ht) ^ 1.33
                        If Ht > 0 And RL(D, Rno) > 0 Then
                            hfw = 1.5 + 29 * NV(D, Rno) ^ 2 * RL(D, Rno) / Ht
                            'Pond's outlet
                            QPond = Ac * (2 * Gravity * dpth / hfw) ^ 0.5 * CSN(D, Rno)
                        Else
                            QPond = 0
                        End If

                        ' Restrictor plates are honoured only on outlet 1. Type 1 sits between
                        ' invert and crown and replaces the inlet-control flow once water is above
                        ' the plate. Type 2 is an inlet orifice that must fit inside the barrel;
                        ' it replaces both flows and zeroes QPond, so the row reads as inlet
                        ' control.
                        If D = 1 And CSRPType(D, Rno) > 0 Then
                            Select Case CSRPType(D, Rno)
                                Case 1 'Restrictor Plate at Outlet
                                    If CSRP(D, Rno) > CSI(D, Rno) And CSRP(D, Rno) < (CSI(D, Rno) + (CSR(D, Rno) / InchesPerFt)) Then
                                        If Dc > (CSRP(D, Rno) - CSI(D, Rno)) Then
                                            QCulv(X, D, Rno) = RestrictorPlateQ(Rno, D, Dc, TailW)
                                        End If
                                    End If
                                Case 2 'Restrictor Plate at Inlet
                                    If CSRPDia(D, Rno) > 0 And CSRP(D, Rno) >= CSI(D, Rno) And CSRP(D, Rno) + CSRPDia(D, Rno) / InchesPerFt <= (CSI(D, Rno) + CSR(D, Rno) / InchesPerFt) Then
                                        If Ele(X, Rno) > CSRP(D, Rno) Then
                                            QCulv(X, D, Rno) = RestrictorPlateQ(Rno, D, Ele(X, Rno) - CSRP(D, Rno), TailW)
                                            QPond = 0
                                        Else
                                            QCulv(X, D, Rno) = 0
                                            QPond = 0
                                        End If
                                    End If
                            End Select
                        End If

                        'DETERMINE CONTROLLING DISCHARGE
                        If QPond = 0 And QCulv(X, D, Rno) = 0 Then
                            ' The controlling flow is the smaller positive one: QCulv 12 and QPond
                            ' 8 give "oc" with 8, while QCulv 5 and QPond 8 give "ic" with 5; both
                            ' zero leaves no regime.
                            Regime(X, D, Rno) = Nothing
                        ElseIf QPond = 0 And QCulv(X, D, Rno) > 0 Then
                            Regime(X, D, Rno) = "ic"
                        ElseIf QCulv(X, D, Rno) = 0 And QPond > 0 Then
                            Regime(X, D, Rno) = "oc"
                            QCulv(X, D, Rno) = QPond
                        ElseIf QCulv(X, D, Rno) > 0 And QPond > 0 Then
                            If QCulv(X, D, Rno) < QPond Then
                                Regime(X, D, Rno) = "ic"
                            Else
                                Regime(X, D, Rno) = "oc"
                                QCulv(X, D, Rno) = QPond
                            End If
                        End If
                        'END CULVERT FLOW MODULE: ***************************************************************

                        'CALCULATE FLOW VELOCITY THROUGH CULVERT:
                        VelCulv(X, D, Rno) = 0
                        ' Barrel velocity is only computed for outlet 1, as the controlling flow
                        ' over the wetted area times CSN.
                        If Ac > 0 And D = 1 Then VelCulv(X, D, Rno) = QCulv(X, D, Rno) / (Ac * CSN(D, Rno))

                    Else       'Computes a weir flow
                        ' The last slot uses a full-section area times CSN: circular when span
                        ' equals rise, rectangular otherwise. Its depth is measured from the
                        ' tailwater instead of the invert when the tailwater is at or above the
                        ' invert. The flow C·2·A·sqrt(2g)·Dc^1.5 is divided by 3·RL and is zero
                        ' when RL is not positive.
                        Ht = 0
                        Ac = 0
                        Dc = Ele(X, Rno) - CSI(D, Rno)
                        If TailW >= CSI(D, Rno) Then
                            Dc = Ele(X, Rno) - TailW
                        Else
                            Dc = Ele(X, Rno) - CSI(D, Rno)
                        End If

                        If Dc <= 0 Then Dc = 0
                        If Dc > 0 And CSS(D, Rno) > 0 Then
                            If CSS(D, Rno) = CSR(D, Rno) Then
                                Ac = 0.7853 * CSS(D, Rno) ^ 2 / InchesPerFt ^ 2 'Squared
                            Else
                                Ac = CSS(D, Rno) * CSR(D, Rno) / InchesPerFt ^ 2 'Squared
                            End If
                            Ac = Ac * CSN(D, Rno)
                        End If

                        QCulv(X, D, Rno) = CSC(D, Rno) * 2 * Ac * (2 * Gravity) ^ 0.5 * (Dc) ^ 1.5
                        If RL(D, Rno) > 0 Then
                            QCulv(X, D, Rno) = QCulv(X, D, Rno) / (3 * RL(D, Rno))
                        Else
                            QCulv(X, D, Rno) = 0
                        End If
                        Regime(X, D, Rno) = Nothing
                    End If
                Else
                    Regime(X, D, Rno) = Nothing
                    QCulv(X, D, Rno) = 0
                    VelCulv(X, D, Rno) = 0
                End If

                'WEIR FLOW MODULE: ******************************************************
                If WSEL(D, Rno) > 0 And WSM(D, Rno) = False And Ele(X, Rno) > TailW And ActiveWeir(D, Rno) = True Then
                    ' Weir flow is only computed for a positive crest that is active and not
                    ' multi-stage, with the pond above the tailwater. That last gate keeps Dw
                    ' larger than DtwWeir, so the submergence base below stays positive.
                    Dw = Ele(X, Rno) - WSEL(D, Rno)
                    DtwWeir = 0
                    If TailW > WSEL(D, Rno) And WSEL(D, Rno) > 0 Then
                        DtwWeir = TailW - WSEL(D, Rno)
                    End If
                    If Dw < 0 Then Dw = 0
                    ' Compound weirs pass the WSEX-wide notch over the lower crest and the
                    ' remaining WSL − WSEX over WSELUp. Broad-crested weirs add two end terms in
                    ' Dw^2.5, and V-notch uses Dw^2.5 alone. Sloped risers get zero here, and an
                    ' unlisted type keeps the zero set at the start.
                    Select Case WType(D, Rno)
                        Case "Rectangular"
                            QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * Dw ^ 1.5
                        Case "Compound"
                            QWeir(X, D, Rno) = WSC(D, Rno) * WSEX(D, Rno) * Dw ^ 1.5
                            DwL = Ele(X, Rno) - WSELUp(D, Rno)
                            If DwL < 0 Then DwL = 0
                            QWeir(X, D, Rno) = QWeir(X, D, Rno) + WSC(D, Rno) * (WSL(D, Rno) - WSEX(D, Rno)) * DwL ^ 1.5
                        Case "Cipoletti"
                            QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * Dw ^ 1.5
                        Case "Broad Crested"
                            QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * Dw ^ 1.5
                            QWeir(X, D, Rno) = QWeir(X, D, Rno) + 2 * (0.4 * WSC(D, Rno) * WSEX(D, Rno) * Dw ^ 2.5)
                        Case ""
                            QWeir(X, D, Rno) = 0
                        Case "V-notch"
                            QWeir(X, D, Rno) = WSC(D, Rno) * Dw ^ 2.5
                        Case "Riser"
                            Select Case RiserShape(Rno)
                                Case "Circular", "Box"
                                    QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * Dw ^ 1.5
                                Case "Sloped"
                                    QWeir(X, D, Rno) = 0
                                Case Else
                                    QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * Dw ^ 1.5
                            End Select
                    End Select

                    ' Submergence factor (1 − (DtwWeir/Dw)^1.5)^0.385: with Dw 1.0 and DtwWeir 0.5
                    ' the flow keeps about 85 percent, and WeirRegime gains an "s".
                    If DtwWeir > 0 Then
                        QWeir(X, D, Rno) = QWeir(X, D, Rno) * (1 - (DtwWeir / Dw) ^ 1.5) ^ 0.385
                        WeirRegime(X, D, Rno) = WeirRegime(X, D, Rno) & "s"
                    End If
                    VelWeir(X, D, Rno) = 0
                    ' AP is the flow area used for velocity; only rectangular, Cipoletti and
                    ' broad-crested types get one, so other types report zero velocity.
                    AP = 0
                    Select Case WType(D, Rno)
                        Case "Rectangular"
                            AP = WSL(D, Rno) * Dw
                        Case "Cipoletti"
                            'Trapezoidal extra area with 1/4 to 1 sides assumed:
                            AP = WSL(D, Rno) * Dw + (0.25 * Dw ^ 2)
                        Case "Broad Crested"
                            AP = WSL(D, Rno) * Dw + WSEX(D, Rno) * Dw
                        Case Else
                            VelWeir(X, D, Rno) = 0
                    End Select
                    If AP > 0 Then VelWeir(X, D, Rno) = QWeir(X, D, Rno) / AP
                Else
                    QWeir(X, D, Rno) = 0
                    VelWeir(X, D, Rno) = 0
                End If
                ' Each outlet adds to the same row total, and the negative clamp runs after every
                ' outlet.
                Dis(X, Rno) = Dis(X, Rno) + QCulv(X, D, Rno) + QWeir(X, D, Rno)
                If Dis(X, Rno) < 0 Then Dis(X, Rno) = 0
            Next D
        Next X
        ' Exfiltration is added after all outlets, so it lands on the finished outlet flows but
        ' before known flows.
        If ExfilRate(Rno) <> 0 Then ComputeExfiltration(Rno)
        ' And binds tighter than Or, so each flag pairs with its own active check. If any
        ' multi-stage culvert 2 to 5 or weir 1 to 4 is active, culvert 1's direct flow is backed
        ' out of Dis. MultiStage then replaces it, coupling culvert 1 to the multi-stage outlets
        ' through the riser level.
        If CSM(2, Rno) And ActiveCulv(2, Rno) Or CSM(3, Rno) And ActiveCulv(3, Rno) Or CSM(4, Rno) And ActiveCulv(4, Rno) Or CSM(5, Rno) And ActiveCulv(5, Rno) Or WSM(1, Rno) And ActiveWeir(1, Rno) Or WSM(2, Rno) And ActiveWeir(2, Rno) Or _
        WSM(3, Rno) And ActiveWeir(3, Rno) Or WSM(4, Rno) And ActiveWeir(4, Rno) Then
            D = 1
            For X = 0 To PondPts
                Dis(X, Rno) = Dis(X, Rno) - QCulv(X, D, Rno)
                QCulv(X, D, Rno) = 0
                VelCulv(X, D, Rno) = 0
                Regime(X, D, Rno) = Nothing
            Next X
            ' MultiStage does not set velocities, so ComputeCulvVel recomputes them from the final
            ' flows. Without a culvert type, culvert 1 stays at zero.
            If ActiveCulv(D, Rno) = True And CulvType(1, Rno) <> Nothing Then
                MultiStage(Rno, D, TailW)
                ComputeCulvVel(Rno)
            End If
        End If
        ' Known flows come last, on top of every computed flow.
        KnownQs(Rno)
    End Sub

    ''' <summary>
    ''' For each stage row, the riser level Hc climbs from startEle in 0.01 steps. At every trial,
    ''' culvert 1's flow is found with Hc as its headwater, and MultiStage2 finds how much the
    ''' multi-stage outlets pass from the pond into the riser. The first Hc at which culvert 1
    ''' carries at least that inflow is refined twice, at 0.001 and then 0.0001. The smaller of the
    ''' two flows at the final level is added to Dis, and Hc is stored in RiserHG.
    ''' </summary>
    Public Sub MultiStage(ByVal RvNo As Integer, ByVal D As Integer, ByVal TailW As Single)
        'For each pond stage, searches the riser water level at which the first culvert
        'carries the flow of the multi-stage outlets, refining the stage increment.
        Dim Ystage As Boolean
        ' Ystage survives from one stage row to the next: once a row finds no balance and culvert
        ' 1 flows, later rows start at their own pond level and skip MultiStage2, so culvert 1
        ' alone governs above that point. ZFound and Y2Stage mark the first and second refinement
        ' passes within a row.
        Dim Y2Stage As Boolean
        Dim ZFound As Boolean
        Dim QFound As Boolean
        Dim Dc As Single 'Depth of water above culvert invert.
        Dim WetPerim As Single 'Wetted perimeter of culvert.
        Dim Ac As Single 'Area of culvert flow.
        Dim Ht As Single 'Hydraulic radius of culvert flow.
        Dim Cov As Single 'Depth of flow in a partly full circular culvert.
        Dim Tht As Double 'Central angle of flow in a circular culvert.
        Dim Ah As Single  'Head difference between culvert inlet and outlet.
        Dim Qe As Single 'Culvert flow under inlet control.
        Dim startEle As Single
        Dim StageIncr As Single
        Dim QpOnly As Single
        Dim MoreStore As Single 'Flow carried by the multi-stage outlets.
        Dim InvOut As Single
        Dim dpth As Single
        Dim hfw As Single
        Dim QPond As Single

        'Start at the culvert invert or the pond bottom:
        If CSI(D, RvNo) < Ele(0, RvNo) And CSI(D, RvNo) > 0 Then
            ' The invert is used only when it is positive and lies below the pond bottom
            ' elevation; otherwise the pond bottom is the lowest trial level.
            startEle = CSI(D, RvNo)
        Else
            startEle = Ele(0, RvNo)
        End If

        ' A tailwater above the start level raises it, so no trial level sits below the tailwater.
        If TailW > 0 Then
            If startEle < TailW Then startEle = TailW
        End If

        For X = 1 To PondPts
            QpOnly = 0
            StageIncr = 0.01  'Initial stage increment
            ZFound = False
            Y2Stage = False
            ' Rows at or below the start level skip the search, so their Dis keeps what was summed
            ' before, without culvert 1.
            If startEle < Ele(X, RvNo) Then
                If Ystage Then
                    startEle = Ele(X, RvNo)
                End If
                Do
                    MoreStore = 0
                    QFound = False
                    ' Hc is the module field, so MultiStage2 sees each trial value. When the loop
                    ' runs out, Hc has already stepped one increment past the pond level.
                    For Hc = startEle To Ele(X, RvNo) Step StageIncr
                        D = 1
                        QPond = 0
                        Qe = 0
                        Ht = 0
                        Ac = 0
                        If TailW > 0 Then  ' tailwater is specified
                            Dtw = Hc - TailW
                            If Dtw < 0 Then Dtw = 0
                        Else
                            Dtw = 0
                        End If
                        ' Culvert 1 geometry repeats ComputeDischarge's, but with Hc in place of
                        ' the pond level so the barrel sees the riser water; its angle sweep uses
                        ' coarser π/100 steps.
                        Dc = Hc - CSI(D, RvNo)
                        If Dc <= 0 Then Dc = 0
                        If Dc > 0 And CSS(D, RvNo) > 0 And CSR(D, RvNo) > 0 Then
                            If CulvShape(D, RvNo) = 0 Then
                                WetPerim = 3.141592653589793 * CSR(D, RvNo) / InchesPerFt
                                If Dc >= CSR(D, RvNo) / InchesPerFt And CSR(D, RvNo) > 0 Then
                                    Ac = 0.7853 * CSS(D, RvNo) ^ 2 / InchesPerFt ^ 2
                                    Ht = Ac / WetPerim
                                Else
                                    For Tht = 0.031415926535897934 To Math.PI * 2 Step 0.031415926535897934
                                        Cov = CSS(D, RvNo) * 0.5 * (1 - Math.Cos(Tht / 2))
                                        If Cov / InchesPerFt >= Dc Then
                                            Ac = CSS(D, RvNo) ^ 2 * 0.125 * (Tht - Math.Sin(Tht)) / InchesPerFt ^ 2
                                            Ht = CSS(D, RvNo) / 48 * (1 - Math.Sin(Tht) / Tht)
                                            Exit For
                                        End If
                                    Next
                                End If

                            ElseIf CulvShape(D, RvNo) = 2 Then
                                'Elliptical culvert:
                                Dim SpanFt As Double = CSS(D, RvNo) / InchesPerFt
                                Dim RiseFt As Double = CSR(D, RvNo) / InchesPerFt
                                Dim Aell As Single = 3.141592653589793 * SpanFt / 2 * RiseFt / 2 'Full area
                                Dim Pell As Single = 3.141592653589793 * (SpanFt / 2 + RiseFt / 2) 'Full perimeter
                                Dim hrell As Single = Aell / Pell 'Full hydraulic radius
                                Dim hrfrac As Single = 0.0 'Hydraulic radius fraction

                                If Dc >= RiseFt And RiseFt > 0 Then
                                    ' PIPE IS FULL
                                    Ac = Aell
                                    Ht = hrell
                                Else
                                    Ac = EllipticalSegmentArea(SpanFt, RiseFt, Dc)
                                    If Ac > Aell Then Ac = Aell

                                    Dim hrpercent As Integer = CInt(Dc / (0.05 * RiseFt))

                                    If hrpercent < 1 And Ac > 0 Then hrpercent = 1
                                    If hrpercent > 20 Then hrpercent = 20

                                    Ht = HREllip(hrpercent) * hrell
                                End If

                            Else
                                Ac = CSS(D, RvNo) * Dc / InchesPerFt
                                WetPerim = Dc * 2 + CSS(D, RvNo) / InchesPerFt
                                If Dc > CSR(D, RvNo) / InchesPerFt Then Ac = CSS(D, RvNo) * CSR(D, RvNo) / InchesPerFt ^ 2
                                If Dc >= CSR(D, RvNo) / InchesPerFt Then
                                    WetPerim = (CSS(D, RvNo) * 2 + CSR(D, RvNo) * 2) / InchesPerFt
                                End If
                                Ht = Ac / WetPerim
                            End If
                        End If

                        If Dc >= CSR(D, RvNo) / InchesPerFt Then
                            Ah = Dc - CSR(D, RvNo) * 0.5 / InchesPerFt
                        Else
                            Ah = Dc * 0.5
                        End If
                        ' Here the tailwater caps the inlet head whenever Dtw is smaller and a
                        ' tailwater is set, with no reference-level test.
                        If Dtw < Ah And TailW > 0 Then Ah = Dtw
                        If Ah < 0 Then Ah = 0
                        Qe = CSC(D, RvNo) * Ac * (2 * Gravity * Ah) ^ 0.5 * CSN(D, RvNo)
                        If Qe < 0 Then Qe = 0

                        'Manning's equation module for culvert outlet control
                        InvOut = CSI(D, RvNo) - (SINV(D, RvNo) * 0.01 * RL(D, RvNo))
                        If Hc > CSI(D, RvNo) + CSR(D, RvNo) / InchesPerFt Then
                            dpth = Hc - InvOut - CSR(D, RvNo) / InchesPerFt
                        Else
                            dpth = Hc - InvOut - (Hc - CSI(D, RvNo))
                        End If
                        If dpth < 0 Then dpth = 0
                        If TailW > InvOut And TailW > 0 Then
                            If Dtw < dpth Then dpth = Dtw
                        End If
                        If dpth < 0 Then dpth = 0
                        Ht = (Ht) ^ 1.33
                        If Ht > 0 And RL(D, RvNo) > 0 Then
                            hfw = 1.5 + 29 * NV(D, RvNo) ^ 2 * RL(D, RvNo) / Ht
                            QPond = Ac * (2 * Gravity * dpth / hfw) ^ 0.5 * CSN(D, RvNo)
                        Else
                            QPond = 0
                        End If
                        If QPond < 0 Then QPond = 0
                        ' The type 2 plate is entered when the pond is above the plate and is
                        ' given the riser depth Hc − CSRP; RestrictorPlateQ clamps a non-positive
                        ' depth to zero.
                        If D = 1 And CSRPType(D, RvNo) > 0 Then
                            Select Case CSRPType(D, RvNo)
                                Case 1 'Restrictor Plate at Outlet
                                    If CSRP(D, RvNo) > CSI(D, RvNo) And CSRP(D, RvNo) < (CSI(D, RvNo) + (CSR(D, RvNo) / InchesPerFt)) Then
                                        If Dc > (CSRP(D, RvNo) - CSI(D, RvNo)) Then Qe = RestrictorPlateQ(RvNo, D, Dc, TailW)
                                    End If
                                Case 2 'Restrictor Plate at Inlet
                                    If CSRPDia(D, RvNo) > 0 And CSRP(D, RvNo) >= CSI(D, RvNo) And CSRP(D, RvNo) + CSRPDia(D, RvNo) / InchesPerFt <= (CSI(D, RvNo) + CSR(D, RvNo) / InchesPerFt) Then
                                        If Ele(X, RvNo) > CSRP(D, RvNo) Then
                                            Qe = RestrictorPlateQ(RvNo, D, (Hc - CSRP(D, RvNo)), TailW)
                                            QPond = 0
                                        End If
                                    End If
                            End Select
                        End If
                        ' Outlet control is taken only when QPond is positive and smaller than Qe;
                        ' otherwise inlet control applies, and a zero flow leaves no regime.
                        If QPond < Qe And QPond > 0 Then
                            QCulv(X, D, RvNo) = QPond
                            Regime(X, D, RvNo) = "oc"
                        Else
                            QCulv(X, D, RvNo) = Qe
                            Regime(X, D, RvNo) = "ic"
                        End If
                        If QCulv(X, D, RvNo) = 0 Then Regime(X, D, RvNo) = Nothing

                        ' QpOnly keeps the multi-stage total of the previous trial before
                        ' MoreStore is summed anew from multi-stage culverts above 1 and every
                        ' multi-stage weir.
                        If Not Ystage Then
                            MultiStage2(RvNo)
                            QpOnly = MoreStore
                            'Total flow of the multi-stage outlets:
                            MoreStore = 0
                            For D = 1 To MaxOutlets
                                If CSM(D, RvNo) And D > 1 Then
                                    MoreStore = MoreStore + QCulv(X, D, RvNo)
                                End If
                                If WSM(D, RvNo) Then
                                    MoreStore = MoreStore + QWeir(X, D, RvNo)
                                End If
                            Next D
                            ' Balance is reached once culvert 1 can take everything entering the
                            ' riser. Example: at Hc 101.37 culvert 1 passes 6.2 while the outlets
                            ' pass 6.0, so the 0.01 pass stops there.
                            If QCulv(X, 1, RvNo) >= MoreStore Then
                                QFound = True
                                Exit For
                            End If
                        End If

                    Next 'Hc (Riser water level)
                    ' A pass that ends without balance falls back on culvert 1 alone if any of
                    ' three holds: the row is already in its second refinement, the loop landed
                    ' exactly on the pond level, or an earlier row took this path. Culvert 1 must
                    ' also flow. The row's multi-stage flows are then cleared, and Ystage carries
                    ' the choice to later rows.
                    If Not QFound Then
                        If Y2Stage Or Hc = Ele(X, RvNo) Or Ystage Then
                            If QCulv(X, 1, RvNo) > 0 Then
                                Ystage = True
                                Dis(X, RvNo) = Dis(X, RvNo) + QCulv(X, 1, RvNo)
                                RiserHG(X, RvNo) = Hc
                                For D = 1 To MaxOutlets
                                    If CSM(D, RvNo) And D > 1 Then
                                        QCulv(X, D, RvNo) = 0
                                    End If
                                    If WSM(D, RvNo) Then
                                        QWeir(X, D, RvNo) = 0
                                    End If
                                Next D
                                Exit Do
                            End If
                        End If
                    End If
                    ' Reaching this point clears Ystage. Each pass that does not exit backs up one
                    ' increment from where it stopped and searches again more finely. Example: a
                    ' balance at 101.37 restarts at 101.36 with 0.001 steps, one at 101.364
                    ' restarts at 101.363 with 0.0001 steps, and the third pass settles the row.
                    Ystage = False
                    'Back up one step and search again with a smaller increment:
                    If ZFound Then
                        If Y2Stage Then
                            ' On the third pass the row takes the smaller of culvert 1 and the
                            ' multi-stage total. The total is written back into QCulv, so velocity
                            ' work later uses the same flow.
                            If QCulv(X, 1, RvNo) < MoreStore Then
                                Dis(X, RvNo) = Dis(X, RvNo) + QCulv(X, 1, RvNo)
                            Else
                                Dis(X, RvNo) = Dis(X, RvNo) + MoreStore
                                QCulv(X, 1, RvNo) = MoreStore
                            End If
                            RiserHG(X, RvNo) = Hc
                            Exit Do
                        End If
                        Y2Stage = True
                        startEle = Hc - StageIncr
                        ' Backing up never goes below the pond bottom.
                        If startEle < Ele(0, RvNo) Then startEle = Ele(0, RvNo)
                        StageIncr = 0.0001
                    Else
                        ZFound = True
                        startEle = Hc - StageIncr
                        If startEle < Ele(0, RvNo) Then startEle = Ele(0, RvNo)
                        StageIncr = 0.001
                    End If
                Loop
            End If
            If Dis(X, RvNo) < 0 Then Dis(X, RvNo) = 0
        Next X
    End Sub

    ''' <summary>
    ''' Used only by MultiStage for the current row X and trial level Hc. It writes QCulv and QWeir
    ''' for every multi-stage outlet, which MultiStage then sums. The local Dtw here is the riser
    ''' water above a weir crest and hides the module field of the same name.
    ''' </summary>
    Public Sub MultiStage2(ByVal RvNo As Integer)
        'Computes flow through the multi-stage culverts and weirs at pond stage X
        'for the riser water level Hc.

        Dim Dw As Single 'Depth of water above weir crest.
        Dim Dtw As Single 'Depth of riser water above weir crest.
        Dim Dc As Single 'Depth of water above culvert invert.
        Dim WetPerim As Single 'Wetted perimeter of culvert.
        Dim Ac As Single 'Area of culvert flow.
        Dim Ht As Single 'Hydraulic radius of culvert flow.
        Dim Cov As Single 'Depth of flow in a partly full circular culvert.
        Dim Tht As Double 'Central angle of flow in a circular culvert.
        Dim Ah As Single  'Head difference between culvert inlet and outlet.
        Dim DwL As Single 'Depth of water above upper weir crest.

        Dim D As Integer

        For D = 1 To MaxOutlets
            If CSM(D, RvNo) And D > 1 And ActiveCulv(D, RvNo) = True Then
                If D < MaxOutlets Then
                    Ht = 0
                    Ac = 0
                    ' Depth and geometry use the pond level, since these culverts take water from
                    ' the pond side.
                    Dc = Ele(X, RvNo) - CSI(D, RvNo) 'Depth of water above Invert
                    If Dc <= 0 Then Dc = 0
                    If Dc > 0 And CSS(D, RvNo) > 0 Then
                        If CulvShape(D, RvNo) = 0 Then
                            WetPerim = 3.141592653589793 * CSR(D, RvNo) / InchesPerFt
                            If Dc >= CSR(D, RvNo) / InchesPerFt And CSR(D, RvNo) > 0 Then
                                Ac = 0.7853 * CSS(D, RvNo) ^ 2 / InchesPerFt ^ 2
                                Ht = Ac / WetPerim
                            Else
                                For Tht = 0.031415926535897934 To Math.PI * 2 Step 0.031415926535897934
                                    Cov = CSS(D, RvNo) * 0.5 * (1 - Math.Cos(Tht / 2))
                                    If Cov / InchesPerFt >= Dc Then
                                        Ac = CSS(D, RvNo) ^ 2 * 0.125 * (Tht - Math.Sin(Tht)) / InchesPerFt ^ 2
                                        Ht = CSS(D, RvNo) / 48 * (1 - Math.Sin(Tht) / Tht)
                                        Exit For
                                    End If
                                Next
                            End If
                        Else
                            'Rectangular culvert:
                            Ac = CSS(D, RvNo) * Dc / InchesPerFt
                            WetPerim = Dc * 2 + CSS(D, RvNo) / InchesPerFt
                            If Dc > CSR(D, RvNo) / InchesPerFt Then Ac = CSS(D, RvNo) * CSR(D, RvNo) / InchesPerFt ^ 2
                            If Dc >= CSR(D, RvNo) / InchesPerFt Then
                                WetPerim = (CSS(D, RvNo) * 2 + CSR(D, RvNo) * 2) / InchesPerFt
                            End If
                            Ht = Ac / WetPerim
                        End If
                    End If
                    ' The head is the usual inlet head until the riser water rises above the
                    ' culvert's reference level; then it becomes the pond-to-riser difference.
                    ' Example: pond 103, Hc 102.4, invert 101 and rise 1 ft give Dc 2 and a head
                    ' of 1.5, but Hc is above 101.5, so Ah is 0.6.
                    If Dc >= CSR(D, RvNo) / InchesPerFt Then
                        Ah = Dc - CSR(D, RvNo) * 0.5 / InchesPerFt
                        If Hc > CSI(D, RvNo) + CSR(D, RvNo) * 0.5 / InchesPerFt Then
                            Ah = Ele(X, RvNo) - Hc
                        End If
                    Else
                        Ah = Dc * 0.5
                        If Hc > (CSI(D, RvNo) + Ah) Then
                            Ah = Ele(X, RvNo) - Hc
                        End If
                    End If
                    If Ah < 0 Then Ah = 0

                    'Flow for each culvert in the culvert table
                    QCulv(X, D, RvNo) = CSC(D, RvNo) * Ac * (2 * Gravity * Ah) ^ 0.5 * CSN(D, RvNo)
                    If QCulv(X, D, RvNo) < 0 Then QCulv(X, D, RvNo) = 0
                    If QCulv(X, D, RvNo) = 0 Then
                        Regime(X, D, RvNo) = Nothing
                    Else
                        Regime(X, D, RvNo) = "ic"
                    End If
                Else
                    'Computes a weir flow
                    Ht = 0
                    Ac = 0
                    ' The last slot measures depth from the riser level once Hc is above its
                    ' invert, otherwise from its invert.
                    If Hc > CSI(D, RvNo) Then
                        Dc = Ele(X, RvNo) - Hc
                    Else
                        Dc = Ele(X, RvNo) - CSI(D, RvNo)
                    End If
                    If Dc <= 0 Then Dc = 0
                    If Dc > 0 And CSS(D, RvNo) > 0 Then
                        If CSS(D, RvNo) = CSR(D, RvNo) Then
                            Ac = 0.7853 * CSS(D, RvNo) ^ 2 / InchesPerFt ^ 2 'Squared
                        Else
                            Ac = CSS(D, RvNo) * CSR(D, RvNo) / InchesPerFt ^ 2 'Squared
                        End If
                        Ac = Ac * CSN(D, RvNo)
                    End If

                    QCulv(X, D, RvNo) = CSC(D, RvNo) * 2 * Ac * (2 * Gravity) ^ 0.5 * (Dc) ^ 1.5
                    If RL(D, RvNo) > 0 Then
                        QCulv(X, D, RvNo) = QCulv(X, D, RvNo) / (3 * RL(D, RvNo))
                    Else
                        QCulv(X, D, RvNo) = 0
                    End If
                    Regime(X, D, RvNo) = Nothing
                End If
            End If
            If WSM(D, RvNo) And ActiveWeir(D, RvNo) = True Then

                'WEIR FLOW MODULE GIVEN RISER STAGE:  To be used to develop stage-Q table for weirs
                Dw = Ele(X, RvNo) - WSEL(D, RvNo) ' Depth of water above weir crest
                If Dw < 0 Then Dw = 0
                ' Dtw is how far the riser water stands above this crest, zero when it is lower;
                ' it gates the orifice check and drives submergence below.
                If WSM(D, RvNo) And Hc > WSEL(D, RvNo) Then
                    Dtw = Hc - WSEL(D, RvNo)
                Else
                    Dtw = 0
                End If
                WeirRegime(X, D, RvNo) = Nothing
                Select Case WType(D, RvNo)
                    Case "Rectangular"
                        QWeir(X, D, RvNo) = WSC(D, RvNo) * WSL(D, RvNo) * Dw ^ 1.5
                    Case "Compound"
                        QWeir(X, D, RvNo) = WSC(D, RvNo) * WSEX(D, RvNo) * Dw ^ 1.5
                        DwL = Ele(X, RvNo) - WSELUp(D, RvNo)
                        If DwL < 0 Then DwL = 0
                        QWeir(X, D, RvNo) = QWeir(X, D, RvNo) + WSC(D, RvNo) * (WSL(D, RvNo) - WSEX(D, RvNo)) * DwL ^ 1.5
                    Case "Riser"
                        Select Case RiserShape(RvNo)
                            Case "Circular", "Box"
                                QWeir(X, D, RvNo) = WSC(D, RvNo) * WSL(D, RvNo) * Dw ^ 1.5
                                'Orifice control at the riser inlet:
                                If Dw > 0 And Dtw = 0 Then
                                    ' WSL is treated as a perimeter: WSL²/(4π) is the area of a
                                    ' circle with that circumference, and (WSL/4)² a square with
                                    ' that perimeter. The orifice flow replaces the weir flow only
                                    ' when it is smaller and Dw reaches HInlet, and only while the
                                    ' riser water is below the crest.
                                    If RiserShape(RvNo) = "Circular" Then
                                        QInlet = 0.67 * WSL(D, RvNo) ^ 2 / (4 * 3.141592653589793)
                                    Else
                                        QInlet = 0.67 * (WSL(D, RvNo) * 0.25) ^ 2
                                    End If
                                    QInlet = QInlet * (2 * Gravity * Dw) ^ 0.5
                                    HInlet = 0.67 * (2 * Gravity) ^ 0.5 * WSL(D, RvNo)
                                    HInlet = HInlet / (4 * 3.141592653589793 * WSC(D, RvNo))
                                    If QInlet < QWeir(X, D, RvNo) And Dw >= HInlet Then
                                        QWeir(X, D, RvNo) = QInlet
                                        WeirRegime(X, D, RvNo) = "ic"
                                    End If
                                End If
                            Case "Sloped"
                                ' SlopedWeirQ sets QWeir and WeirRegime for this row directly and
                                ' may overwrite QInlet.
                                SlopedWeirQ(RvNo, D)
                        End Select
                    Case "Cipoletti"
                        QWeir(X, D, RvNo) = WSC(D, RvNo) * WSL(D, RvNo) * Dw ^ 1.5
                    Case "Broad Crested"
                        QWeir(X, D, RvNo) = WSC(D, RvNo) * WSL(D, RvNo) * Dw ^ 1.5
                        QWeir(X, D, RvNo) = QWeir(X, D, RvNo) + 2 * (0.4 * WSC(D, RvNo) * WSEX(D, RvNo) * Dw ^ 2.5)
                    Case ""
                        QWeir(X, D, RvNo) = 0
                    ' Any other named type, V-notch included, uses Dw^2.5.
                    Case Else
                        QWeir(X, D, RvNo) = WSC(D, RvNo) * Dw ^ 2.5
                End Select
                'Submergence by the riser water level:
                If WType(D, RvNo) <> "Riser" Then
                    ' Riser-type weirs skip this factor. For the others, with Hc at the pond level
                    ' Dtw equals Dw and the weir passes nothing.
                    If Dtw > 0 Then
                        QWeir(X, D, RvNo) = QWeir(X, D, RvNo) * (1 - (Dtw / Dw) ^ 1.5) ^ 0.385
                        WeirRegime(X, D, RvNo) = WeirRegime(X, D, RvNo) & "s"
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recomputes culvert 1 velocities after MultiStage has changed its flows. With no slope the
    ''' full barrel area is used. Otherwise the required section factor Ye = Q/CSN ·
    ''' NV/(ManEq·sqrt(slope)) is found, and depth or angle rises until A·R^0.667 reaches it, giving
    ''' velocity Q/(A·CSN). A search that reaches the top uses the full area.
    ''' </summary>
    Public Sub ComputeCulvVel(ByVal RvNo As Integer)
        'Get average velocities through CSO1:
        Dim Ao As Single 'Flow area through CSO1
        ' SINV is a percent, so 2 becomes 0.02 here.
        Dim SINV1 As Single = SINV(1, RvNo) * 0.01
        Dim Ye As Single = 0
        Dim Ro As Single 'Flow hydraulic radius
        Dim Cov As Single 'Depth of flow in circular culvert
        Dim Tht As Single 'Central angle of flow in circular culvert

        Dim Perim As Single

        Dim Rmax As Single
        ' Rmax and CSRp both hold the rise in feet; the circular branch uses Rmax as the diameter.
        Rmax = CSR(1, RvNo) / InchesPerFt
        Dim CSSp As Single
        CSSp = CSS(1, RvNo) / InchesPerFt
        Dim CSRp As Single
        CSRp = CSR(1, RvNo) / InchesPerFt

        Dim Dy As Single

        Dim HRnum As Integer


        For X = 0 To PondPts
            If QCulv(X, 1, RvNo) > 0 Then
                If CulvShape(1, RvNo) = 0 Then
                    'Get average velocities through circular culvert:
                    If SINV1 <= 0 Then
                        Ao = Math.PI * Rmax ^ 2 * 0.25 * CSN(1, RvNo)
                        VelCulv(X, 1, RvNo) = QCulv(X, 1, RvNo) / Ao
                    Else
                        Ye = QCulv(X, 1, RvNo) / CSN(1, RvNo) * NV(1, RvNo) / (ManEq * SINV1 ^ 0.5)
                        ' In the circular branch Perim holds the hydraulic radius, diameter/4·(1 −
                        ' sinθ/θ), so Ao·Perim^0.667 is the section factor; the angle steps by
                        ' 0.001 up to just under 2π.
                        For Tht = 0.05 To 6.283 Step 0.001
                            Cov = Rmax / 2 * (1 - Math.Cos(Tht / 2))
                            Ao = Rmax ^ 2 / 8 * (Tht - Math.Sin(Tht))
                            Perim = Rmax / 4 * (1 - Math.Sin(Tht) / Tht)
                            If Ao * Perim ^ 0.667 >= Ye Then
                                VelCulv(X, 1, RvNo) = QCulv(X, 1, RvNo) / (Ao * CSN(1, RvNo))
                                Exit For
                            End If
                        Next
                        ' Cov keeps its last value: a search that ran to its end leaves Cov at
                        ' about the full rise, and the full-barrel velocity then overrides.
                        If Cov >= Rmax Then
                            Ao = Math.PI * Rmax ^ 2 * 0.25 * CSN(1, RvNo)
                            VelCulv(X, 1, RvNo) = QCulv(X, 1, RvNo) / Ao
                        End If

                    End If

                ElseIf CulvShape(1, RvNo) = 2 Then
                    Dim Aell As Single = Math.PI * CSSp / 2 * CSRp / 2
                    Dim Pell As Single = Math.PI * ((CSSp / 2) + (CSRp / 2))

                    Dim hrell As Single = Aell / Pell
                    Dim hrfrac As Single = 0.0

                    'Get average velocities through elliptical culvert:

                    If SINV1 <= 0 Then
                        Ao = Aell * CSN(1, RvNo)
                        VelCulv(X, 1, RvNo) = QCulv(X, 1, RvNo) / Ao
                    Else
                        Ye = QCulv(X, 1, RvNo) / CSN(1, RvNo) * NV(1, RvNo) / (ManEq * SINV1 ^ 0.5)
                        ' Depth steps of 0.01 ft; Perim again stands for a hydraulic radius from
                        ' HREllip, indexed as in ComputeDischarge.
                        For Dy = 0.01 To CSRp Step 0.01
                            Ao = EllipticalSegmentArea(CSSp, CSRp, Dy)
                            If Ao > Aell Then Ao = Aell

                            HRnum = CInt(Dy / (0.05 * CSRp))

                            If HRnum < 1 And Ao > 0 Then HRnum = 1
                            If HRnum > 20 Then HRnum = 20

                            Perim = HREllip(HRnum) * hrell

                            If Ao * Perim ^ 0.667 >= Ye Then
                                VelCulv(X, 1, RvNo) = QCulv(X, 1, RvNo) / (Ao * CSN(1, RvNo))
                                Exit For
                            End If
                        Next
                        ' After a loop that did not exit, Dy sits one step past the rise, so the
                        ' full section is used.
                        If Dy >= CSRp Then
                            Ao = Aell * CSN(1, RvNo)
                            VelCulv(X, 1, RvNo) = QCulv(X, 1, RvNo) / Ao
                        End If
                    End If
                Else
                    'RECTANGULAR CULVERT
                    If SINV1 <= 0 Then
                        Ao = CSSp * CSRp * CSN(1, RvNo)
                        VelCulv(X, 1, RvNo) = QCulv(X, 1, RvNo) / Ao
                    Else
                        Ye = QCulv(X, 1, RvNo) / CSN(1, RvNo) * NV(1, RvNo) / (ManEq * SINV1 ^ 0.5)
                        For Dy = 0.01 To CSRp Step 0.01
                            ' Ao is the wetted rectangle and Ro its hydraulic radius; the
                            ' perimeter counts the top only once the depth reaches the rise.
                            Ao = Dy * CSSp
                            If Dy >= Rmax Then
                                Perim = 2 * Rmax + 2 * CSSp
                            Else
                                Perim = 2 * Dy + CSSp
                            End If
                            Ro = Ao / Perim
                            If Ao * Ro ^ 0.667 >= Ye Then
                                VelCulv(X, 1, RvNo) = QCulv(X, 1, RvNo) / (Ao * CSN(1, RvNo))
                                Exit For
                            End If
                        Next
                        ' A search that ran to its end leaves Dy past the rise, so the full box
                        ' area applies.
                        If Dy >= Rmax Then
                            Ao = CSSp * CSRp * CSN(1, RvNo)
                            VelCulv(X, 1, RvNo) = QCulv(X, 1, RvNo) / Ao
                        End If
                    End If
                End If
            Else
                VelCulv(X, 1, RvNo) = 0
            End If
        Next
    End Sub


    ''' <summary>
    ''' Computes exfiltration at every tenth stage row from the wetted area Cta and the rate, makes
    ''' it rise with stage, fills the rows between by equal steps, and adds the result to Dis.
    ''' Example: Cta 10,000 sq ft at 2 in/hr gives 10000·2/(12·3600) ≈ 0.46 cfs.
    ''' </summary>
    Public Sub ComputeExfiltration(ByVal RvNo As Integer)
        'Exfiltration from the pond area at each stage, using the exfiltration rate.
        Dim MinPerHr As Double = 1 / (InchesPerFt * 3600) 'Converts inches per hour to feet per second.
        Dim Subtotal As Single
        Dim Incr As Single
        For X = 0 To PondPts Step 10
            QExfil(X, RvNo) = Cta(X, RvNo) * ExfilRate(RvNo) * MinPerHr
            ' A tenth row whose value does not exceed the one ten rows below is lifted just above
            ' it by 0.001·SIQFactor, so each filled segment has a positive step.
            If X >= 10 Then
                If QExfil(X, RvNo) > 0 Then
                    If QExfil(X, RvNo) <= QExfil(X - 10, RvNo) Then QExfil(X, RvNo) = QExfil(X - 10, RvNo) + (0.001 * SIQFactor)
                End If
            End If
        Next X
        Dim IMax As Integer
        IMax = PondPts
        X = 10 'Increments of 10
        Do While X <= IMax
            Subtotal = QExfil(X, RvNo) - QExfil(X - 10, RvNo)
            Incr = Subtotal / 10
            ' The nine rows between are filled only when the tenth row has a stage; each step is a
            ' tenth of the difference, so row X − 1 ends one step short of row X.
            If Stag(X, RvNo) > 0 Then
                For Y = X - 9 To X - 1
                    QExfil(Y, RvNo) = QExfil(Y - 1, RvNo) + Incr
                Next
            End If
            X = X + 10
        Loop
        ' Row 0 is forced to zero after filling, so the pond bottom carries no exfiltration.
        QExfil(0, RvNo) = 0
        'Combine exfiltration with overflow Q:
        For X = 0 To PondPts
            Dis(X, RvNo) = Dis(X, RvNo) + QExfil(X, RvNo)
        Next
    End Sub


    ''' <summary>
    ''' For each active return period, walks the time steps with S2 = inflow now + inflow before +
    ''' S1. Each row's routing function is 2·storage/Δt + outflow. The first row reaching S2 gives
    ''' the outflow by interpolation, and S1 = S2 − 2·outflow carries forward. Afterwards it derives
    ''' peak flow, storage, peak elevation, volume, stage over time and exfiltration.
    ''' </summary>
    Public Sub ComputePondRoute(ByVal Skip As Boolean) 'Performs a storage-routing through the pond.
        Dim S1 As Single
        Dim iHyd As Single
        Dim Isum As Single
        Dim DepthAbove As Single
        Dim Mpeak2 As Single

        Dim DS As Single
        Dim DI As Single

        Dim RouteFun1 As Single
        Dim RouteFun2 As Single

        Dim DeltaS As Single
        Dim DeltaQ As Single

        Dim Q As Integer
        Dim X2 As Integer
        Dim FI As Integer

        ' Inflow A must point to a hydrograph numbered from 1 to HNo − 1; otherwise results for
        ' every return period are blanked and NoSolution is raised.
        If InflowA(HNo) <= 0 Or InflowA(HNo) >= HNo Then
            'Set zero discharge for an input error:
            System.Windows.MessageBox.Show("Invalid inflow hydrograph", "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
            NoSolution = True
            BatchRun = False
            For X = 1 To Idf
                Tpk(HNo, X) = 0 : Qpk(HNo, X) = 0
                For Y = 0 To Pts : EvT(Y, HNo, X) = 0 : InH(Y, HNo, X) = 0 : IEvT(Y, HNo, X) = 0 : Hyd(Y, HNo, X) = 0 : Next Y
            Next X
            Exit Sub
        End If

        ' A connected run clears the interconnection terms and rebuilds the lower pond table
        ' without tailwater when one was set.
        If PondConnect(HNo) Then 'Compute from upstream pond outflow.
            InterS2 = 0 : InterS2M = 0 : InterTw = 0
            If Tail(LowerRn(HNo)) > 0 Then ComputeDischarge(LowerRn(HNo), 0)
        End If

        ' Routing options below 3 use one table without tailwater for all return periods; option 3
        ' rebuilds it per return period with the fixed tailwater FPFixedTW.
        If RoutOpt(HNo) < 3 Then ComputeDischarge(Rn(HNo), 0)

        For FIndex = 1 To Idf
            If ActiveP(FIndex) = True Then
                If RoutOpt(HNo) = 3 Then ComputeDischarge(Rn(HNo), FPFixedTW(HNo, FIndex)) 'Set FP tailwater to boundary elevation.
                ReDim S2(Pts)
                ReDim ConvolvedFlow(Pts)
                ' S1, the carried term, starts at zero, so every event begins with the pond at its
                ' starting elevation.
                S1 = 0 : Mpeak2 = 0 : Isum = 0
                RouteFun1 = 0 : RouteFun2 = 0 : DeltaQ = 0 : DepthAbove = 0 : DeltaS = 0 : iHyd = 0
                Hyd(0, HNo, FIndex) = 0 : Hyd(0, InflowA(HNo), FIndex) = 0 'zero first point

                Mstor(HNo, FIndex) = 0 : Mel(HNo, FIndex) = 0 : MaxRiser(HNo, FIndex) = 0

                Tpk(HNo, FIndex) = 0 : Vol(HNo, FIndex) = 0 : Qpk(HNo, FIndex) = 0
                CenterOfMass(HNo, FIndex, 0) = 0 : CenterOfMass(HNo, FIndex, 1) = 0
                Dim DSRef As Single = 0
                For X = 1 To Pts
                    ' Storage in the routing function is measured from StartElev, so rows below
                    ' the starting elevation are never searched.
                    S2(X) = Hyd(X - 1, InflowA(HNo), FIndex) + Hyd(X, InflowA(HNo), FIndex) + S1
                    If S2(X) < 0 Then S2(X) = 0

                    ' Finds the first row whose 2·storage/Δt + outflow reaches S2, with Δt =
                    ' Dur·60 seconds. RouteFun2 is the same function one row lower, and DSRef
                    ' keeps the last positive storage for the failure message.
                    For Q = StartElev(HNo) + 1 To PondPts
                        'Q is each row of the stage-storage-discharge table.
                        DS = Acst(Q, Rn(HNo)) - Acst(StartElev(HNo), Rn(HNo))
                        DI = Acst(Q - 1, Rn(HNo)) - Acst(StartElev(HNo), Rn(HNo))

                        RouteFun1 = 2 * DS / (Dur * 60) + Dis(Q, Rn(HNo))
                        RouteFun2 = 2 * DI / (Dur * 60) + Dis(Q - 1, Rn(HNo))

                        If DS > 0 Then DSRef = DS
                        If RouteFun1 >= S2(X) Then
                            Exit For
                        End If
                    Next
                    ' Running off the top row means the table cannot absorb this step's inflow.
                    ' The message reports volumes up to this step and an estimate of the
                    ' shortfall, and then this and every later return period are blanked.
                    If Q > PondPts Then
                        'The pond could not route the inflow at time step X.

                        Dim TimeHrs As Single
                        Dim EventOut As Single
                        Dim EventIn As Single
                        Dim QInAtX As Single
                        Dim QOutAtX As Single
                        Dim AdditionalInterVol As Single
                        Dim HydLabel As String

                        Dim i As Integer
                        For i = 0 To X
                            EventIn += Hyd(i, InflowA(HNo), FIndex) * Dur * 60
                            EventOut += Hyd(i, HNo, FIndex) * Dur * 60
                        Next

                        TimeHrs = X * Dur / 60
                        QInAtX = Hyd(X, InflowA(HNo), FIndex)
                        QOutAtX = Hyd(X - 1, HNo, FIndex)

                        AdditionalInterVol = 0

                        ' The shortfall sums, over the remaining steps, each inflow's excess over
                        ' the last computed outflow times the step length.
                        For i = X + 1 To Pts - 1
                            If Hyd(i, InflowA(HNo), FIndex) > QOutAtX Then
                                AdditionalInterVol = AdditionalInterVol + ((Hyd(i, InflowA(HNo), FIndex) - QOutAtX) * Dur * 60)
                            End If
                        Next

                        HydLabel = HydName(HNo)
                        If HydNamePrefix(HNo) > 0 Then HydLabel = GetHydNamePrefix(HydNamePrefix(HNo)) & " " & HydLabel

                        Msg = "Hydrograph " & InflowA(HNo).ToString & " could not be routed through " & Rv(Rn(HNo)) & " Pond."
                        Msg &= vbCr & "Available pond storage and/or discharge is insufficient."
                        Msg &= vbCr & vbCr & "Return Period: " & GetReturnPeriod(FIndex) & "-Yr"
                        Msg &= vbCr & vbCr & "Where it failed:" & vbCr
                        Msg &= vbCr & "Time: " & Format(TimeHrs, "0.00") & " hrs (" & Format(TimeHrs * 60, "0") & " min)"
                        Msg &= vbCr & "Q In: " & Format(QInAtX, UnitFormat) & " " & UnitQ
                        Msg &= vbCr & "Volume In: " & Format(EventIn, AcreFormat) & " " & UnitVol
                        Msg &= vbCr 'Blank line
                        Msg &= vbCr & "Q Out: " & Format(QOutAtX, UnitFormat) & " " & UnitQ
                        Msg &= vbCr & "Volume Consumed by Pond: " & Format(DSRef, AcreFormat) & " " & UnitVol
                        Msg &= vbCr & "Volume of Q Out: " & Format(EventOut, AcreFormat) & " " & UnitVol
                        Msg &= vbCr & "Total Volume Out: " & Format(DSRef + EventOut, AcreFormat) & " " & UnitVol
                        Msg &= vbCr 'This is a blank line.
                        Msg &= vbCr & "Estimated Additional Volume* Required: " & Format(AdditionalInterVol, AcreFormat) & " " & UnitVol
                        Msg &= vbCr 'This is a blank line.
                        Msg &= vbCr & "* Any combination of pond storage and outflow volume."

                        System.Windows.MessageBox.Show(Msg, "CALCULATION INTERRUPTION AT HYDROGRAPH " & HNo.ToString, System.Windows.MessageBoxButton.OK)

                        NoSolution = True
                        BatchRun = False

                        For FI = FIndex To Idf
                            Tpk(HNo, FI) = 0 : Qpk(HNo, FI) = 0

                            Mstor(HNo, FI) = 0 : Mel(HNo, FI) = 0

                            Vol(HNo, FI) = 0
                            For Y = 0 To Pts : EvT(Y, HNo, FI) = 0 : Hyd(Y, HNo, FI) = 0 : Next Y

                        Next FI

                        Exit Sub

                    End If
                    ' DepthAbove is the outflow rise across the row and DeltaQ the slope of
                    ' outflow against the routing function. Example: RouteFun2 10 with Dis 2 and
                    ' RouteFun1 20 with Dis 5, with S2 14, give DeltaQ 0.3 and outflow 2 + 0.3·4 =
                    ' 3.2. The carried S1 is then 14 − 6.4 = 7.6.
                    DepthAbove = Dis(Q, Rn(HNo)) - Dis(Q - 1, Rn(HNo))
                    DeltaS = RouteFun1 - RouteFun2
                    If DeltaS <= 0 Then
                        DeltaQ = 0
                    Else
                        DeltaQ = DepthAbove / DeltaS
                    End If

                    iHyd = Dis(Q - 1, Rn(HNo)) + DeltaQ * (S2(X) - RouteFun2)
                    ' Outflows under 0.001·SIQFactor are dropped to zero.
                    If iHyd < 0.001 * SIQFactor Then iHyd = 0
                    Hyd(X, HNo, FIndex) = iHyd

                    S1 = S2(X) - 2 * Hyd(X, HNo, FIndex)
                    ConvolvedFlow(X) = S1
                    If Hyd(X, HNo, FIndex) > Mpeak2 Then
                        Mpeak2 = Hyd(X, HNo, FIndex)
                        Tpk(HNo, FIndex) = X * Dur
                    End If
                    ' Isum keeps the largest S2 of the event for the storage estimate below.
                    If S2(X) > Isum Then Isum = S2(X)

                    If PondConnect(HNo) Then 'Compute from upstream pond outflow.
                        'Route the outflow through the downstream pond.
                        X2 = X
                        ' X2 holds the time step because InterConnect may rebuild the upper table
                        ' through ComputeDischarge, whose loops reuse X; X is written back
                        ' afterwards. Exfiltration is removed first, so the lower pond receives
                        ' the net outflow.
                        If ExfilRate(Rn(HNo)) > 0 Then
                            RemoveExfilInter()
                        End If
                        InterConnect() 'Perform the routing of internal connection.
                        ' A lower-pond failure restores the tailwater-free table and blanks every
                        ' return period, including ones already routed.
                        If NoSolution = True Then
                            BatchRun = False
                            'Set zero discharge for an input error:
                            ComputeDischarge(Rn(HNo), 0)
                            For FI = 1 To Idf
                                Tpk(HNo, FI) = 0 : Qpk(HNo, FI) = 0
                                Mstor(HNo, FI) = 0 : Mel(HNo, FI) = 0
                                Vol(HNo, FI) = 0
                                For Y = 0 To Pts : EvT(Y, HNo, FI) = 0 : InH(Y, HNo, FI) = 0 : IEvT(Y, HNo, FI) = 0 : Hyd(Y, HNo, FI) = 0 : Next Y
                            Next FI
                            Exit Sub
                        Else
                            X = X2
                        End If
                    End If
                Next X
                ' After the event the upper table is rebuilt without tailwater, so the next return
                ' period does not begin with the last step's tailwater.
                If PondConnect(HNo) Then ComputeDischarge(Rn(HNo), 0) 'Recompute downstream pond with no TW.
                Qpk(HNo, FIndex) = Mpeak2

                ' An outflow peak above the inflow peak by more than 0.1·SIQFactor only warns, and
                ' batch runs pass Skip to silence it.
                If Qpk(HNo, FIndex) - Qpk(InflowA(HNo), FIndex) > 0.1 * SIQFactor Then
                    If Skip = False Then
                        Msg = "Outflow exceeds inflow by " & Format(0.1 * SIQFactor, UnitFormat) & " (" & UnitQ & ")."
                        Msg &= " This is a warning only. You should try increasing the number of stage points or decreasing Time Interval."
                        System.Windows.MessageBox.Show(Msg, "Calculation Warning for Hydrograph " & Str(HNo) & ", " & GetReturnPeriod(FIndex) & "-yr return period.", System.Windows.MessageBoxButton.OK)
                    End If
                End If

                'Estimated storage required:
                Mstor(HNo, FIndex) = (Isum - Mpeak2) * Dur * 30

                'Add storage at the starting elevation:
                Mstor(HNo, FIndex) = Mstor(HNo, FIndex) + Acst(StartElev(HNo), Rn(HNo))

                ' Mstor above takes half of the largest routing value less the peak outflow over a
                ' Dur·60 second step, hence Dur·30. The peak elevation is read from the discharge
                ' column at Qpk, or from the storage column at Mstor when there is no outflow.
                If Qpk(HNo, FIndex) > 0 Then 'Get index X=1,2,3... of the segment encompasing Qpk:
                    For X = 1 To PondPts
                        If Dis(X, Rn(HNo)) >= Qpk(HNo, FIndex) Then Exit For
                    Next
                Else 'Get index X=1,2,3... of the segment encompasing Mstor:
                    For X = 1 To PondPts
                        If Acst(X, Rn(HNo)) >= Mstor(HNo, FIndex) Then Exit For
                    Next
                End If

                ' A peak beyond the table clamps to the top segment, so the interpolation extends
                ' it. Example: Dis 4 at 101.0 and 8 at 101.5 with Qpk 6 give Mel 101.25.
                If X > PondPts Then X = PondPts
                DI = Dis(X, Rn(HNo)) - Dis(X - 1, Rn(HNo))
                If DI = 0 And Qpk(HNo, FIndex) = 0 Then 'If outflow is zero, use available storage.
                    DS = Acst(X, Rn(HNo)) - Acst(X - 1, Rn(HNo))
                    DepthAbove = Ele(X, Rn(HNo)) - Ele(X - 1, Rn(HNo))
                    Mel(HNo, FIndex) = DepthAbove * (Mstor(HNo, FIndex) - Acst(X - 1, Rn(HNo))) / DS + Ele(X - 1, Rn(HNo))
                Else 'If there is outlet flow, use outflow.
                    DepthAbove = Ele(X, Rn(HNo)) - Ele(X - 1, Rn(HNo))
                    Mel(HNo, FIndex) = DepthAbove * (Qpk(HNo, FIndex) - Dis(X - 1, Rn(HNo))) / DI + Ele(X - 1, Rn(HNo))
                End If

                'Maximum water level at the riser.
                MaxRiser(HNo, FIndex) = RiserHG(X, Rn(HNo))
                ' When the riser level at the upper row exceeds the peak elevation, the row below
                ' is used.
                If MaxRiser(HNo, FIndex) > Mel(HNo, FIndex) And X > 0 Then MaxRiser(HNo, FIndex) = RiserHG(X - 1, Rn(HNo))

                'Compute total discharge volume:
                Vol(HNo, FIndex) = 0
                ' Volume sums every step but the last, each flow times Dur·60 seconds.
                For X = 0 To Pts - 1
                    Vol(HNo, FIndex) += Hyd(X, HNo, FIndex) * Dur * 60
                Next

                CalcCenterOfMass(HNo)

                'Stage over time.
                ComputeElvTime(HNo, FIndex)

                'Routing under exfiltration effects.
                If PondConnect(HNo) = False Then
                    ' Exfiltration is removed after the elevation trace, so EvT reflects the
                    ' routed outflow. When it is also taken out of the hydrograph, volume, peak
                    ' and peak time are recounted; connected runs remove it per step instead.
                    If ExfilRate(Rn(HNo)) > 0 Then
                        RemoveExfil(FIndex)
                        If ExtractExfilOutflow(Rn(HNo)) = True Then
                            'Recompute total discharge volume:
                            Vol(HNo, FIndex) = 0 : Qpk(HNo, FIndex) = 0 : Tpk(HNo, FIndex) = 0
                            For X = 0 To Pts - 1
                                Vol(HNo, FIndex) += Hyd(X, HNo, FIndex) * Dur * 60
                                If Hyd(X, HNo, FIndex) > Qpk(HNo, FIndex) Then
                                    Qpk(HNo, FIndex) = Hyd(X, HNo, FIndex)
                                    Tpk(HNo, FIndex) = X * Dur
                                End If
                            Next
                            CalcCenterOfMass(HNo)
                        End If
                    End If
                End If
            Else 'Inactive hydrograph.
                ' Inactive return periods are zeroed, so results from an earlier run do not
                ' remain.
                Mstor(HNo, FIndex) = 0
                Mel(HNo, FIndex) = 0
                Qpk(HNo, FIndex) = 0
                For X = 0 To Pts : InH(X, HNo, FIndex) = 0 : IEvT(X, HNo, FIndex) = 0 : Hyd(X, HNo, FIndex) = 0 : Next
                Vol(HNo, FIndex) = 0 : Tpk(HNo, FIndex) = 0
                CenterOfMass(HNo, FIndex, 0) = 0 : CenterOfMass(HNo, FIndex, 1) = 0
            End If
        Next FIndex
    End Sub


    ''' <summary>
    ''' InterS1 is Static and keeps its value between calls across time steps; it starts at zero on
    ''' the first time step of each event.
    ''' Reads module X, HNo and FIndex.
    ''' </summary>
    Public Sub InterConnect()
        'Routes the upper pond outflow through the lower pond at time step X and
        'recomputes the upper pond discharge under the lower pond tailwater.
        Static InterS1 As Single 'Lower pond storage term carried to the next time step.
        If X = 1 Then InterS1 = 0 'First time step of an event starts the lower pond empty.

        Dim RouteFun1Int As Single = 0
        Dim RouteFun2Int As Single = 0
        Dim DeltaQ As Single = 0
        Dim DepthAboveInt As Single = 0
        Dim DeltaS As Single = 0
        Dim DischargeS2 As Single = 0 'Discharge from the lower pond
        Dim DifEle As Single = 0

        Dim DSInt As Single
        Dim DIInt As Single
        Dim NewTw As Single 'Lower pond water level
        Dim iHydInt As Single

        Dim Row As Integer
        Dim X2 As Integer

        ' The lower pond's inflow pair is this pond's outflow at steps X − 1 and X, plus the
        ' second inflow when one is set, read through the shared X, HNo and FIndex.
        iHydInt = Hyd(X - 1, HNo, FIndex) + Hyd(X, HNo, FIndex)

        If InflowB(HNo) > 0 Then iHydInt = iHydInt + _
            Hyd(X - 1, InflowB(HNo), FIndex) + Hyd(X, InflowB(HNo), FIndex)

        InterS2 = iHydInt + InterS1
        If InterS2 < 0 Then InterS2 = 0
        ' Same row search as ComputePondRoute, run on the lower pond table with storage measured
        ' from row 0 rather than a starting elevation.
        For Row = 1 To PondPts
            DSInt = Acst(Row, LowerRn(HNo)) - Acst(0, LowerRn(HNo))
            DIInt = Acst(Row - 1, LowerRn(HNo)) - Acst(0, LowerRn(HNo))
            RouteFun1Int = 2 * DSInt / (Dur * 60) + Dis(Row, LowerRn(HNo))
            RouteFun2Int = 2 * DIInt / (Dur * 60) + Dis(Row - 1, LowerRn(HNo))

            If RouteFun1Int >= InterS2 Then Exit For
        Next

        ' Failure zeroes this event's outflow and stage trace and sets NoSolution, which
        ' ComputePondRoute checks right after the call.
        If Row > PondPts Then
            Msg = "No solution to Hydrograph" & Str(HNo) & ", " & GetReturnPeriod(FIndex) & _
                  "-yr return period. Check lower pond data. Storage or discharge may be insufficient."
            System.Windows.MessageBox.Show(Msg, "Interconnected Pond Calculation", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            NoSolution = True : BatchRun = False
            Tpk(HNo, FIndex) = 0 : Qpk(HNo, FIndex) = 0
            For Y = 0 To Pts : EvT(Y, HNo, FIndex) = 0 : Hyd(Y, HNo, FIndex) = 0 : Next

        Else

            ' Interpolates the lower pond's outflow exactly as the main routing does.
            DepthAboveInt = Dis(Row, LowerRn(HNo)) - Dis(Row - 1, LowerRn(HNo))
            DeltaS = RouteFun1Int - RouteFun2Int
            If DeltaS <= 0 Then
                DeltaQ = 0
            Else
                DeltaQ = DepthAboveInt / DeltaS
            End If

            'Discharge from the lower pond
            DischargeS2 = Dis(Row - 1, LowerRn(HNo)) + DeltaQ * (InterS2 - RouteFun2Int)

            If DischargeS2 < 0.001 Then DischargeS2 = 0

            ' InterS1 is the lower pond's carried term for the next step.
            InterS1 = InterS2 - 2 * DischargeS2
            If DischargeS2 > 0 Then
                ' The lower pond level is read from its discharge column at DischargeS2. Example:
                ' Dis 1 at 98.0 and 3 at 98.4 with an outflow of 2 give NewTw 98.2.
                For X2 = 1 To PondPts
                    If Dis(X2, LowerRn(HNo)) >= DischargeS2 Then Exit For 'Find the discharge range that encompasses DischargeS2.
                Next
                If X2 > PondPts Then X2 = PondPts
                DepthAboveInt = Dis(X2, LowerRn(HNo)) - Dis(X2 - 1, LowerRn(HNo))

                If DepthAboveInt = 0 And DischargeS2 = 0 Then
                    DSInt = Acst(X2, LowerRn(HNo)) - Acst(X2 - 1, LowerRn(HNo))
                    DifEle = Ele(X2, LowerRn(HNo)) - Ele(X2 - 1, LowerRn(HNo))
                    NewTw = DifEle * (Mstor(HNo, FIndex) - Acst(X2 - 1, LowerRn(HNo))) / DSInt + Ele(X2 - 1, LowerRn(HNo))
                Else
                    'Lower pond water level at Q = DischargeS2:
                    DifEle = Ele(X2, LowerRn(HNo)) - Ele(X2 - 1, LowerRn(HNo))
                    NewTw = DifEle * (DischargeS2 - Dis(X2 - 1, LowerRn(HNo))) / DepthAboveInt + Ele(X2 - 1, LowerRn(HNo))
                End If
                If NewTw < 0 Then NewTw = 0
            Else
                NewTw = 0
            End If

            ' The upper table is rebuilt under the new tailwater only when the level moved by at
            ' least 0.001·SIFeetFactor since the previous step and the lower pond discharges;
            ' otherwise the level is only recorded.
            If Math.Abs(NewTw - InterTw) >= 0.001 * SIFeetFactor And DischargeS2 > 0 Then
                'Recompute the upper pond discharge under the new tailwater:
                InterTw = NewTw
                ComputeDischarge(Rn(HNo), NewTw)
            Else
                InterTw = NewTw
            End If

        End If

    End Sub

    ''' <summary>
    ''' Gives the pond elevation at each step from a volume balance: cumulative inflow minus
    ''' cumulative outflow plus starting storage, interpolated in the Acst and Ele columns. Example:
    ''' 50,000 in, 20,000 out and 10,000 at the start give 40,000, which lies between rows of 30,000
    ''' at 101 and 50,000 at 102, so the level is 101.5. Mel only rises here, so a stage peak above
    ''' the outflow-based estimate replaces it.
    ''' </summary>
    Public Sub ComputeElvTime(ByVal HydNo2 As Integer, ByVal FI As Integer)
        'Stage over time by linear interpolation in the stage-storage table.
        Dim Isum As Single = 0 'Cumulative of inflow
        Dim Osum As Single = 0 'Cumulative of outflow
        Dim ChangeE As Single 'Storage in the pond at the time step.
        Dim Pt As Integer
        Dim DS As Single
        Dim DifEle As Single
        Dim i As Integer
        For i = 0 To Pts - 1
            EvT(i, HydNo2, FI) = 0
            Isum = Isum + Hyd(i, InflowA(HydNo2), FI) * Dur * 60
            Osum = Osum + Hyd(i, HydNo2, FI) * Dur * 60
            ChangeE = Isum - Osum + Acst(StartElev(HydNo2), Rn(HydNo2))
            For Pt = 1 To PondPts
                If Acst(Pt, Rn(HydNo2)) >= ChangeE Then Exit For
            Next Pt
            ' Storage beyond the table uses the top segment, and a flat segment returns the upper
            ' row's elevation.
            If Pt > PondPts Then Pt = PondPts
            DS = Acst(Pt, Rn(HydNo2)) - Acst(Pt - 1, Rn(HydNo2))
            DifEle = Ele(Pt, Rn(HydNo2)) - Ele(Pt - 1, Rn(HydNo2))
            If DS > 0 Then
                EvT(i, HydNo2, FI) = DifEle * (ChangeE - Acst(Pt - 1, Rn(HydNo2))) / DS + Ele(Pt - 1, Rn(HydNo2))
            Else
                EvT(i, HydNo2, FI) = Ele(Pt, Rn(HydNo2))
            End If

            'Recompute Mel(HydNo2) based on EvT:
            If EvT(i, HydNo2, FI) > Mel(HydNo2, FI) Then Mel(HydNo2, FI) = EvT(i, HydNo2, FI)
        Next
        ' Step 0 is set to the starting elevation after the loop, overriding the computed value.
        EvT(0, HydNo2, FI) = Ele(StartElev(HydNo2), Rn(HydNo2))
    End Sub

    ''' <summary>
    ''' Same balance as ComputeElvTime, but written into hydrograph slot 0 of Hyd instead of EvT.
    ''' </summary>
    Public Sub ComputeElvTimeOld(ByVal HydNo2 As Integer, ByVal FI As Integer)
        'Stage over time by linear interpolation in the stage-storage table, stored in Hyd(i, 0, FI).
        Dim Isum As Single = 0 'Cumulative of inflow
        Dim Osum As Single = 0 'Cumulative of outflow
        Dim ChangeE As Single 'Storage in the pond at the time step.
        Dim Pt As Integer
        Dim DS As Single
        Dim DifEle As Single
        Dim i As Integer
        For i = 0 To Pts - 1
            Hyd(i, 0, FI) = 0
            Isum = Isum + Hyd(i, InflowA(HydNo2), FI) * Dur * 60
            Osum = Osum + Hyd(i, HydNo2, FI) * Dur * 60
            ChangeE = Isum - Osum + Acst(StartElev(HydNo2), Rn(HydNo2))
            For Pt = 1 To PondPts
                If Acst(Pt, Rn(HydNo2)) >= ChangeE Then Exit For
            Next Pt
            If Pt > PondPts Then Pt = PondPts
            DS = Acst(Pt, Rn(HydNo2)) - Acst(Pt - 1, Rn(HydNo2))
            DifEle = Ele(Pt, Rn(HydNo2)) - Ele(Pt - 1, Rn(HydNo2))
            If DS > 0 Then
                Hyd(i, 0, FI) = DifEle * (ChangeE - Acst(Pt - 1, Rn(HydNo2))) / DS + Ele(Pt - 1, Rn(HydNo2))
            Else
                Hyd(i, 0, FI) = Ele(Pt, Rn(HydNo2))
            End If

            If Hyd(i, 0, FI) > Mel(HydNo2, FI) Then Mel(HydNo2, FI) = Hyd(i, 0, FI)
        Next
        Hyd(0, 0, FI) = Ele(StartElev(HydNo2), Rn(HydNo2))
    End Sub

    ''' <summary>
    ''' For each step, maps the outflow to a stage through Dis and Stag, then that stage to an
    ''' exfiltration rate through Stag and QExfil, and records it in HExfil. The rate is subtracted
    ''' from the outflow only when ExtractExfilOutflow is set for the pond. Example: outflow 3
    ''' between Dis 2 at stage 1.0 and 4 at 1.5 gives stage 1.25, and QExfil 0.2 at 1.0 and 0.3 at
    ''' 1.5 then give 0.25.
    ''' </summary>
    Public Sub RemoveExfil(ByVal FRIndex As Integer)
        'Simulate exfiltration within a storm event.
        Dim Dis1 As Single
        Dim DifDis As Single
        Dim DifStag As Single
        Dim DifDis1 As Single
        Dim DifStag1 As Single
        Dim Stag1 As Single
        Dim QExfilLocal As Single
        Dim PExfil As Integer
        Dim Rexfil As Integer
        For X = 0 To Pts : HExfil(X, FRIndex) = 0 : Next X

        Rexfil = Rn(HNo)
        For X = 0 To Pts
            Dis1 = Hyd(X, HNo, FRIndex)
            For PExfil = 1 To PondPts
                If Dis(PExfil, Rexfil) >= Dis1 Then Exit For
            Next PExfil
            If PExfil > PondPts Then PExfil = PondPts
            DifDis = Dis(PExfil, Rexfil) - Dis(PExfil - 1, Rexfil)
            DifStag = Stag(PExfil, Rexfil) - Stag(PExfil - 1, Rexfil)
            DifDis1 = Dis1 - Dis(PExfil - 1, Rexfil)
            ' A flat discharge segment puts the stage at the lower row.
            If DifDis > 0 Then DifStag1 = DifStag / DifDis * DifDis1 Else DifStag1 = 0
            Stag1 = Stag(PExfil - 1, Rexfil) + DifStag1
            'Find stage in a new storage table Qexfil-Stag:
            For PExfil = 1 To PondPts
                ' The second search uses a strict comparison, so a stage equal to a row falls into
                ' the segment above it.
                If Stag(PExfil, Rexfil) > Stag1 Then Exit For
            Next PExfil
            If PExfil > PondPts Then PExfil = PondPts
            DifStag = Stag(PExfil, Rexfil) - Stag(PExfil - 1, Rexfil)
            DifDis = QExfil(PExfil, Rexfil) - QExfil(PExfil - 1, Rexfil)
            DifStag1 = Stag1 - Stag(PExfil - 1, Rexfil)
            If DifStag > 0 Then DifDis1 = DifStag1 * (DifDis / DifStag) Else DifDis1 = 0
            QExfilLocal = QExfil(PExfil - 1, Rexfil) + DifDis1
            If QExfilLocal < 0 Then QExfilLocal = 0
            ' HExfil keeps the rate whether or not it is subtracted.
            If ExtractExfilOutflow(Rn(HNo)) = True Then Hyd(X, HNo, FRIndex) = Hyd(X, HNo, FRIndex) - QExfilLocal
            HExfil(X, FRIndex) = QExfilLocal
        Next X
    End Sub

    ''' <summary>
    ''' Single-step form of RemoveExfil for step X of the current event. It subtracts
    ''' unconditionally and keeps no HExfil record, and ComputePondRoute calls it just before
    ''' InterConnect.
    ''' </summary>
    Public Sub RemoveExfilInter()
        'Simulate exfiltration within a storm event.
        Dim Dis1 As Single
        Dim DifDis As Single
        Dim DifStag As Single
        Dim DifDis1 As Single
        Dim DifStag1 As Single
        Dim Stag1 As Single
        Dim QExfilLocal As Single
        Dim PExfil As Integer
        Dim Rexfil As Integer


        Rexfil = Rn(HNo)

        Dis1 = Hyd(X, HNo, FIndex)
        For PExfil = 1 To PondPts
            If Dis(PExfil, Rexfil) >= Dis1 Then Exit For
        Next PExfil
        If PExfil > PondPts Then PExfil = PondPts
        DifDis = Dis(PExfil, Rexfil) - Dis(PExfil - 1, Rexfil)
        DifStag = Stag(PExfil, Rexfil) - Stag(PExfil - 1, Rexfil)
        DifDis1 = Dis1 - Dis(PExfil - 1, Rexfil)
        If DifDis > 0 Then DifStag1 = DifStag / DifDis * DifDis1 Else DifStag1 = 0
        Stag1 = Stag(PExfil - 1, Rexfil) + DifStag1
        'Find stage in a new storage table Qexfil-Stag:
        For PExfil = 1 To PondPts
            If Stag(PExfil, Rexfil) > Stag1 Then Exit For
        Next PExfil
        If PExfil > PondPts Then PExfil = PondPts
        DifStag = Stag(PExfil, Rexfil) - Stag(PExfil - 1, Rexfil)
        DifDis = QExfil(PExfil, Rexfil) - QExfil(PExfil - 1, Rexfil)
        DifStag1 = Stag1 - Stag(PExfil - 1, Rexfil)
        If DifStag > 0 Then DifDis1 = DifStag1 * (DifDis / DifStag) Else DifDis1 = 0
        QExfilLocal = QExfil(PExfil - 1, Rexfil) + DifDis1
        If QExfilLocal < 0 Then QExfilLocal = 0
        Hyd(X, HNo, FIndex) = Hyd(X, HNo, FIndex) - QExfilLocal
    End Sub

    ''' <summary>
    ''' HNo and X are untyped parameters that hide the shared names; X here is the return-period
    ''' index. A five-point moving average is applied only to steps after the peak; terms at index 0
    ''' or below are skipped, but the divisor stays five. Entries past Pts − iSM are never assigned
    ''' in QSm, so those last steps are written back as zero. Tpk keeps the unsmoothed peak time
    ''' while Qpk is recounted.
    ''' </summary>
    Public Sub Smooth(ByVal HNo, ByVal X) 'Smooths the flat peak.
        Dim iSM As Integer = 2  'Number of minutes of moving average.
        Dim Sum As Single
        Dim QSm(Pts) As Single
        Dim i As Integer
        QSm(0) = Hyd(0, HNo, X)
        QSm(1) = Hyd(1, HNo, X)
        If ActiveP(X) = False Then Exit Sub

        'Determine discharge peak:
        Qpk(HNo, X) = 0 : Tpk(HNo, X) = 0
        For Y = 0 To Pts - 1
            If Hyd(Y, HNo, X) > Qpk(HNo, X) Then
                Qpk(HNo, X) = Hyd(Y, HNo, X) : Tpk(HNo, X) = Y * Dur
            End If
        Next

        'Apply moving average:
        For Y = 0 To Pts - iSM
            ' Example: with Tpk at 60 and Dur 5, step 13 becomes the mean of steps 11 to 15.
            If Y * Dur > Tpk(HNo, X) Then
                Sum = 0
                For i = Y - iSM To Y + iSM
                    If i > 0 Then Sum = Sum + Hyd(i, HNo, X)
                Next i
                Sum = Sum / (iSM * 2 + 1)
                QSm(Y) = Sum
            Else
                QSm(Y) = Hyd(Y, HNo, X)
            End If
        Next
        Qpk(HNo, X) = 0
        For Y = 0 To Pts  'Reassign discharge values
            Hyd(Y, HNo, X) = QSm(Y)
            If QSm(Y) > Qpk(HNo, X) Then Qpk(HNo, X) = QSm(Y)
        Next
    End Sub

    ''' <summary>
    ''' Routes this hydrograph's outflow through the lower pond as a second run. It saves the upper
    ''' results into the In arrays, smooths the outflow, and puts it, plus the second inflow, into
    ''' inflow A's slot. It then points Rn(HNo) at the lower pond and routes with PondConnect off
    ''' and warnings skipped. Qtemp holds the original inflow A so it can be put back, along with Rn
    ''' and the flag.
    ''' </summary>
    Public Sub ComputeConnectedRoute()
        ReDim Qtemp(Pts, Idf)

        'Temporarily change Rn(HNo) to another index, LowerRn(HNo).
        'This will allow the underlying subroutines to run smoothly.
        RNBak = Rn(HNo)
        Rn(HNo) = LowerRn(HNo)
        For X = 1 To Idf

            InMEL(HNo, X) = Mel(HNo, X)
            InMSTOR(HNo, X) = Mstor(HNo, X)

            'Smooths the hydrograph peak flow.
            Smooth(HNo, X)

            ' Taken after Smooth, so InQPK holds the smoothed peak while InMEL and InMSTOR come
            ' from before it.
            InQPK(HNo, X) = Qpk(HNo, X)

            'Store HNo hyd in Qtemp().
            'Store inflow in first neighbor in HNo hyd for routine continuity:
            For Y = 0 To Pts
                Qtemp(Y, X) = Hyd(Y, InflowA(HNo), X)
                Hyd(Y, InflowA(HNo), X) = Hyd(Y, HNo, X)
                If InflowB(HNo) > 0 Then Hyd(Y, InflowA(HNo), X) = _
                    Hyd(Y, InflowA(HNo), X) + Hyd(Y, InflowB(HNo), X)

                'Store Hyd(),EvT for multiple areas:
                InH(Y, HNo, X) = Hyd(Y, HNo, X)
                IEvT(Y, HNo, X) = EvT(Y, HNo, X)
            Next
        Next


        'Compute pond-routing here.
        PondConnect(HNo) = False
        ' PondConnect must be off during this call, or ComputePondRoute would route into the lower
        ' pond again through InterConnect.
        ComputePondRoute(True)

        For X = 1 To Idf
            For Y = 0 To Pts
                Hyd(Y, InflowA(HNo), X) = Qtemp(Y, X)
            Next Y
        Next
        'Restore Rn(HNo) to original value:
        Rn(HNo) = RNBak
        PondConnect(HNo) = True
    End Sub

    ''' <summary>
    ''' Maps a storage method index to its label; anything outside 0 to 3 gives "Unknown".
    ''' </summary>
    Public Function GetStorageType(ByVal StorIndex As Integer) As String
        Select Case StorIndex
            Case 0 : Return "Contours"
            Case 1 : Return "Trapezoid"
            Case 2 : Return "UG Chambers"
            Case 3 : Return "Manual"
            Case Else : Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' Accumulates, from the bottom row up, the seconds each storage increment needs to drain at
    ''' the average outflow of its two bounding rows, then converts to hours. Example: 3,600 cu ft
    ''' between rows discharging 0.8 and 1.2 takes 3,600 s, one hour. Increments averaging under
    ''' 0.01·SIQFactor add no time, and the loop stops at the first row above the bottom with zero
    ''' stage.
    ''' </summary>
    Public Sub ComputeDrawDown(ByVal RvNo As Integer)
        'Computes the pond drawdown time after a storm.
        Dim DA As Single
        Dim DIAvg As Single
        Dim Qavg As Single = 0 : Dim H As Single = 0
        Dim Tsec As Single
        For X = 0 To PondPts : DrawDnTm(X, RvNo) = 0 : Next
        For X = 1 To PondPts
            If Stag(X, RvNo) = 0 Then Exit For
            DA = Acst(X, RvNo) - Acst(X - 1, RvNo)
            DIAvg = Dis(X, RvNo) + Dis(X - 1, RvNo)
            DIAvg = DIAvg / 2 'Average outflow
            If DIAvg >= 0.01 * SIQFactor Then Tsec = DA / DIAvg Else Tsec = 0
            DrawDnTm(X, RvNo) = DrawDnTm(X - 1, RvNo) + Tsec
        Next
        For X = 0 To PondPts : DrawDnTm(X, RvNo) = DrawDnTm(X, RvNo) / 3600 : Next X 'To hours
    End Sub

    ''' <summary>
    ''' Called from ComputeDischarge and MultiStage after they have set Dtw for the current level;
    ''' Dtw is used as the head whenever tailwater governs. Type 1 is a plate across the barrel
    ''' leaving an opening PlateDepth high. Type 2 is a circular orifice of diameter CSRPDia whose
    ''' bottom sits at CSRP. Any other type gives zero.
    ''' </summary>
    Public Function RestrictorPlateQ(ByVal RvNo As Integer, ByVal D As Integer, ByVal DWS As Single, ByVal TailW As Single) As Single
        'Orifice discharge through a restrictor plate.
        'DWS = depth of water surface above restrictor invert
        Dim h As Double = 0 'Central angle of flow.
        Dim Cov As Single = 0 'Depth of flow in a circular opening.
        Dim Ac As Single = 0 'Area of orifice flow.
        Dim Head As Single = 0 'Head on the orifice.
        Dim PlateDepth As Single = 0 'Height of the restrictor plate above the culvert invert.
        Select Case CSRPType(D, RvNo)
            Case 1 'Restrictor Plate at Outlet
                PlateDepth = CSRP(D, RvNo) - CSI(D, RvNo)
                ' The head is taken to the middle of the opening once it is submerged, otherwise
                ' as half the depth: PlateDepth 0.5 and DWS 2 give 1.75, and DWS 0.3 gives 0.15.
                If DWS >= PlateDepth Then
                    Head = DWS - PlateDepth * 0.5
                    If TailW > (CSI(D, RvNo) + PlateDepth * 0.5) Then Head = Dtw
                Else
                    Head = DWS * 0.5
                    If TailW >= (CSI(D, RvNo) + DWS) Then Head = Dtw
                End If
                If Head < 0 Then
                    RestrictorPlateQ = 0
                Else
                    If CulvShape(D, RvNo) = 0 Then 'Circular culvert
                        ' The opening area is the circular segment up to the plate height, found
                        ' by stepping the angle in π/100 increments; a rectangular barrel uses
                        ' span times the smaller of depth and plate height.
                        For h = 0.031415926535897934 To Math.PI * 2 Step 0.031415926535897934
                            Cov = CSS(D, RvNo) * 0.5 * (1 - Math.Cos(h / 2))
                            If Cov / InchesPerFt >= PlateDepth Then
                                Ac = CSS(D, RvNo) ^ 2 * 0.125 * (h - Math.Sin(h)) / InchesPerFt ^ 2
                                Exit For
                            End If
                        Next
                    Else   'Rectangular culvert
                        Ac = CSS(D, RvNo) * DWS / InchesPerFt
                        If DWS >= PlateDepth Then Ac = CSS(D, RvNo) / InchesPerFt * PlateDepth
                    End If
                    RestrictorPlateQ = CSC(D, RvNo) * Ac * (2 * Gravity * Head) ^ 0.5 * CSN(D, RvNo)
                    If RestrictorPlateQ < 0 Then RestrictorPlateQ = 0
                End If
            Case 2 'Restrictor Plate at Inlet
                If DWS <= 0 Then DWS = 0
                If DWS > 0 Then
                    ' A covered orifice uses the full circle area, and a partly covered one the
                    ' segment found by an angle sweep in π/1000 steps.
                    If DWS >= CSRPDia(D, RvNo) / InchesPerFt Then
                        Ac = 0.7853 * CSRPDia(D, RvNo) ^ 2 / InchesPerFt ^ 2
                    Else
                        For h = 0.0031415926535897933 To Math.PI * 2 Step 0.0031415926535897933
                            Cov = CSRPDia(D, RvNo) * 0.5 * (1 - Math.Cos(h / 2))
                            If Cov / InchesPerFt >= DWS Then
                                Ac = CSRPDia(D, RvNo) ^ 2 * 0.125 * (h - Math.Sin(h)) / InchesPerFt ^ 2
                                Exit For
                            End If
                        Next
                    End If
                End If

                If DWS >= CSRPDia(D, RvNo) / InchesPerFt Then
                    Head = DWS - CSRPDia(D, RvNo) * 0.5 / InchesPerFt
                    If TailW > (CSRP(D, RvNo) + CSRPDia(D, RvNo) * 0.5 / InchesPerFt) Then Head = Dtw
                Else
                    Head = DWS * 0.5
                    If TailW >= CSRP(D, RvNo) + DWS Then Head = Dtw
                End If
                If Head < 0 Then Head = 0
                ' Unlike type 1, this flow is not scaled by CSN, and a negative head is clamped to
                ' zero rather than ending the calculation early.
                RestrictorPlateQ = CSC(D, RvNo) * Ac * (2 * Gravity * Head) ^ 0.5
                If RestrictorPlateQ < 0 Then
                    RestrictorPlateQ = 0
                End If
            Case Else
                RestrictorPlateQ = 0
        End Select
    End Function

    ''' <summary>
    ''' The level crest of width WC and two end terms at the angle atan(Y1/WE) each follow their own
    ''' law. Once the water passes the upper crest, flow over it is added, and an orifice limit with
    ''' area WC·WE caps the total.
    ''' </summary>
    Private Sub SlopedWeirQ(ByVal RvNo As Integer, ByVal D As Integer)
        'Compute hydraulics of a sloped weir at pond stage X.
        ' Y1 is the difference in elevation between the upper and lower weir crests.
        ' Yd is the depth of water above the lower weir crest.
        Dim S As Double
        Dim Y1 As Single
        Dim Yd As Single
        Dim WC As Single
        Dim WE As Single
        Dim Q1D As Single
        Dim Q2D As Single
        Dim Q3D As Single
        Dim BernHead As Single

        Y1 = WSELUp(D, RvNo) - WSEL(D, RvNo) 'Crest difference in elevation.
        Yd = Ele(X, RvNo) - WSEL(D, RvNo) 'Depth of water above lower weir crest.
        WC = WSL(D, RvNo) 'Weir crest width.
        WE = WSEX(D, RvNo) 'Width of the sloped ends of the weir.
        If Yd < 0 Then Yd = 0
        S = Math.Atan(Y1 / WSEX(D, RvNo)) 'Slope angle of the weir ends.

        ' S is zero when both crests are level; the whole perimeter 2·WC + 2·WE then acts as one
        ' crest.
        If S = 0 Then
            QWeir(X, D, RvNo) = 0.67 * WSClog(D, RvNo) * WSC(D, RvNo) * (2 * WC + 2 * WE) * Math.Sqrt(2 * Gravity) * Yd ^ 1.5
        Else
            If Yd < Y1 Then
                Q1D = 0.67 * WSClog(D, RvNo) * WSC(D, RvNo) * WC * Math.Sqrt(2 * Gravity) * Yd ^ 1.5

                ' Below the upper crest each end is wetted over Yd/tan(S) horizontally, so its
                ' term grows with Yd^2.5.
                Q2D = 0.267 * WSClog(D, RvNo) * WSC(D, RvNo) * Math.Sqrt(2 * Gravity) * Yd / Math.Tan(S) * Yd ^ 1.5

                QWeir(X, D, RvNo) = 2 * Q2D + Q1D

                WeirRegime(X, D, RvNo) = ""
            Else
                Q1D = 0.67 * WSClog(D, RvNo) * WSC(D, RvNo) * WC * Math.Sqrt(2 * Gravity) * Yd ^ 1.5

                ' With the ends overtopped, each end term uses (Yd^2.5 − (Yd − Y1)^2.5)/Y1 over
                ' the sloped run; Yd ≥ Y1 keeps the upper-crest head Ele − WSELUp non-negative.
                Q2D = 0.267 * WSClog(D, RvNo) * WSC(D, RvNo) * Math.Sqrt(2 * Gravity) * WE * Math.Cos(S) * ((Yd ^ 2.5 - (Yd - Y1) ^ 2.5) / Y1)

                'Flow over the upper crest
                Q3D = 0.67 * WSClog(D, RvNo) * WSC(D, RvNo) * WC * Math.Sqrt(2 * Gravity) * (Ele(X, RvNo) - WSELUp(D, RvNo)) ^ 1.5

                'Flow over the weir
                QWeir(X, D, RvNo) = 2 * Q2D + Q1D + Q3D

                WeirRegime(X, D, RvNo) = "s"

                ' The orifice head is measured to the midpoint of the sloped rise, and the orifice
                ' flow replaces the weir total only when smaller. Example: a pond 0.4 above the
                ' upper crest with Y1 1.0 gives a head of 0.9.
                BernHead = Ele(X, RvNo) - WSELUp(D, RvNo) + 0.5 * Y1

                QInlet = DefaultOrificeCoeff * (WC * WE) * Math.Sqrt(2 * Gravity * BernHead)

                If QInlet < QWeir(X, D, RvNo) Then 'Orifice flow controls
                    QWeir(X, D, RvNo) = QInlet
                    WeirRegime(X, D, RvNo) = "ic"
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Interpolates the elevation holding fspvol in the storage column and returns its depth above
    ''' row 0. Example: 20,000 between 15,000 at 101 and 25,000 at 102 gives 101.5, reported as 1.5
    ''' for a bottom at 100. A volume beyond the table extends the top segment, and a zero or
    ''' negative volume returns 0. It uses the shared X as its counter, so calling it inside a loop
    ''' over X moves that loop.
    ''' </summary>
    Public Function GetFSPStage(ByVal fspvol As Single, ByVal PndNo As Integer) As Single
        'Get fsp elevation based on volume.
        Dim DV As Single
        Dim DifEle As Single
        If fspvol > 0 Then
            For X = 1 To PondPts 'Find V between Acst(X-1,RvNo) and Acst(X,RvNo):
                If Acst(X, PndNo) > fspvol Then Exit For
            Next
            If X > PondPts Then X = PondPts
            DV = Acst(X, PndNo) - Acst(X - 1, PndNo)
            DifEle = Ele(X, PndNo) - Ele(X - 1, PndNo)
            If DV > 0 Then
                GetFSPStage = DifEle * (fspvol - Acst(X - 1, PndNo)) / DV + Ele(X - 1, PndNo)
            Else
                GetFSPStage = Ele(X, PndNo)
            End If
            GetFSPStage = GetFSPStage - Ele(0, PndNo) 'Convert to depth above the pond bottom.
        Else
            GetFSPStage = 0
        End If
    End Function

    ''' <summary>
    ''' Storage at an elevation, interpolated back from the upper row: with rows 101 at 15,000 and
    ''' 102 at 25,000, elevation 101.5 gives 25,000 − 0.5·10,000 = 20,000. Above the top row the
    ''' last segment is extended, and a flat segment returns the upper row's volume.
    ''' </summary>
    Public Function GetVolFromStage(ByVal UGElev As Single, ByVal PndNo As Integer) As Single
        'Get storage volume in cubic feet for a specified elevation.
        Dim DV As Single
        Dim DifEle As Single
        Dim H As Single
        If UGElev > 0 Then
            For X = 1 To PondPts ' Finds elevation between Ele(X-1,PndNo) and Ele(X,PndNo)
                If Ele(X, PndNo) > UGElev Then Exit For

            Next
            If X > PondPts Then X = PondPts
            DifEle = Ele(X, PndNo) - Ele(X - 1, PndNo)
            DV = Acst(X, PndNo) - Acst(X - 1, PndNo)
            H = Ele(X, PndNo) - UGElev
            If DV > 0 Then
                GetVolFromStage = Acst(X, PndNo) - H * DV / DifEle
            Else
                GetVolFromStage = Acst(X, PndNo)
            End If
        Else
            GetVolFromStage = 0
        End If
    End Function

    ''' <summary>
    ''' Discharge at elevation E for the pond selected by the shared Rno, interpolated in the Dis
    ''' column; zero or negative E returns 0.
    ''' </summary>
    Public Function GetQatElev(ByVal E As Single) As Single
        'Get discharge in ft^3/s for a specified elevation inside a pond.
        Dim DifDis As Single
        Dim DifEle As Single
        If E > 0 Then
            For X = 1 To PondPts ' Finds elevation between Ele(X-1,Rno) and Ele(X,Rno):
                If Ele(X, Rno) > E Then Exit For
            Next
            If X > PondPts Then X = PondPts
            DifDis = Dis(X, Rno) - Dis(X - 1, Rno)
            DifEle = Ele(X, Rno) - Ele(X - 1, Rno)
            If DifEle > 0 Then
                GetQatElev = (DifDis * (E - Ele(X - 1, Rno)) / DifEle) + Dis(X - 1, Rno)
            Else
                GetQatElev = Dis(X, Rno)
            End If
        Else
            GetQatElev = 0
        End If
    End Function

    ''' <summary>
    ''' Interpolates the drawdown hours stored by ComputeDrawDown, so that must run first for the
    ''' pond. Example: stage 1.25 between 1.0 at 2 hours and 1.5 at 3 hours gives 2.5 hours.
    ''' </summary>
    Public Function GetDrainTime(ByVal stageT As Single, ByVal PndNo As Integer) As Single
        'Get drawdown time in hours for a given stage during cleanout.
        Dim DifStg As Single
        Dim DifTm As Single
        For X = 1 To PondPts ' Finds stage between Stag(X-1,PndNo) and Stag(X,PndNo):
            If Stag(X, PndNo) > stageT Then Exit For
        Next
        If X > PondPts Then X = PondPts
        DifStg = Stag(X, PndNo) - Stag(X - 1, PndNo)
        DifTm = DrawDnTm(X, PndNo) - DrawDnTm(X - 1, PndNo)
        If DifStg > 0 Then
            GetDrainTime = (DifTm * ((stageT - Stag(X - 1, PndNo)) / DifStg)) + DrawDnTm(X - 1, PndNo)
        Else
            GetDrainTime = DrawDnTm(X, PndNo)
        End If
    End Function

    ''' <summary>
    ''' Converter (an AxisConverter) of the stage axis that the pond report's stage-storage chart
    ''' hangs on its elevation axis: the stage of an elevation above the bottom of pond PndNo.
    ''' </summary>
    Public Function GetElevFromStorage(ByVal Elevation As Double, ByVal PndNo As Integer) As Double
        ' Example: with row 0 at 100.0, an elevation of 103.25 gives 3.25; elevations below the
        ' bottom come out negative, and the storage column is not consulted.
        Return Elevation - Ele(0, PndNo)
    End Function

End Module
