Imports System.Math
Imports System.Windows

''' <summary>
''' Outlet, routing and drawdown calculations. Most routines read and write module-level indexes (X,
''' Y, Rno, HNo, FIndex), so a call made inside a loop over X can move that loop's index.
''' </summary>
Module PondCalcs
    Dim S2(Pts) As Single
    Dim Hc As Double
    ''' <summary>
    ''' Depth of the pond or riser level above tailwater. ComputeDischarge sets it for each stage
    ''' and MultiStage for each riser level; RestrictorPlateQ reads it and does not compute its own.
    ''' </summary>
    Dim Dtw As Single
    Dim QInlet As Single, HInlet As Single
    Dim InterS2 As Single, InterS2M As Single
    ''' <summary>
    ''' Carries the lower pond's 2S/dt - O from one connected-routing step to the next.
    ''' </summary>
    Dim Backcheck As Object


    ''' <summary>
    ''' Fills stage points between every tenth point with equal steps of the Known-Q discharge.
    ''' Example: KnownQ 0 at point 0 and 5 at point 10 give 0.5, 1.0 ... 4.5 at points 1 to 9. Each
    ''' point builds on the one below, so Y must ascend.
    ''' </summary>
    Sub KnownQs()
        'Knowns translates the discharges on the Known-Q pondrouting config straight to outflow stage points
        Dim Zone As Single, ZoneInt As Single

        For X = 10 To PondPts Step 10
            Zone = KnownQ(X, Rno) - KnownQ(X - 10, Rno)
            ZoneInt = Zone / 10
            If Stag(X, Rno) > 0 And KnownQ(X, Rno) <> 0 Then
                For Y = X - 9 To X - 1
                    KnownQ(Y, Rno) = KnownQ(Y - 1, Rno) + ZoneInt
                Next Y
            ElseIf Zone <= 0 Then
                For Y = X - 9 To X - 1
                    KnownQ(Y, Rno) = 0
                Next Y
            End If
        Next X

        ' Adds on top of whatever Dis already holds. ComputeDischarge calls this last, so known
        ' flows stack on outlets and exfiltration.
        For X = 0 To PondPts
            Dis(X, Rno) = Dis(X, Rno) + KnownQ(X, Rno) ' Dis is reused from CalcDis but affected by intervalic Qs independent of SI
        Next X

    End Sub


    Public Sub ComputeDischarge()
        Dim HO As Single, Theta As Double, L As Single
        Dim A As Single, WP As Single, R As Single
        Dim D As Integer, HV As Single, ht As Single, N1 As Single, QO As Single
        Dim Const4 As Single, AboveWSel As Single

        ' Clears every outlet's results for every stage before summing again. Dis is accumulated
        ' below, so a stale value would double count.
        For D = 1 To MaxOutlets
            For X = 0 To PondPts
                Regime(X, D, Rno) = Nothing
                WeirRegime(X, D, Rno) = Nothing ' Changed this 2-5-15
                QCulv(X, D, Rno) = 0
                QWeir(X, D, Rno) = 0
                VelCulv(X, D, Rno) = 0
                VelWeir(X, D, Rno) = 0
                QExfil(X, Rno) = 0
                Dis(X, Rno) = 0
                RiserHG(X, Rno) = 0
            Next X
        Next D

        For X = 0 To PondPts
            If Tail(Rno) > 0 Then
                ' Tailwater of 0 means none. Depths below 0.0001 ft count as zero.
                Dtw = Ele(X, Rno) - Tail(Rno)
                If Dtw < 0.0001 Then Dtw = 0
            Else
                Dtw = 0
            End If

            For D = 1 To MaxOutlets
                If CSR(D, Rno) > 0 And CSM(D, Rno) = False And ActiveCulv(D, Rno) Then
                    ' Every outlet index below MaxOutlets is a circular or box barrel. The last
                    ' index takes the formula in the Else branch.
                    If D < MaxOutlets Then ' if a normal circular or box culvert
                        R = 0 : A = 0
                        HO = Ele(X, Rno) - CSI(D, Rno)
                        If HO <= 0 Then HO = 0
                        If HO > 0 And CSS(D, Rno) > 0 Then
                            If CSS(D, Rno) = CSR(D, Rno) Then
                                WP = PI * CSR(D, Rno) / InchesPerFt
                                If HO >= CSR(D, Rno) / InchesPerFt And CSR(D, Rno) > 0 Then
                                    ' 0.7853 is about pi/4, the full-pipe area: a 24 in pipe gives
                                    ' 0.7853 * 576 / 144 = 3.14 sq ft.
                                    A = 0.7853 * CSS(D, Rno) ^ 2 / (InchesPerFt ^ 2)
                                    R = A / WP
                                Else
                                    ' Part-full circle: steps the central angle until the flow
                                    ' depth L, in inches, reaches HO. A is the segment area D^2/8
                                    ' (theta - sin theta). R is D/4 (1 - sin theta / theta), with
                                    ' 48 being 4 times 12 inches, giving feet.
                                    For Theta = PI / 1000 To 2 * PI Step PI / 1000
                                        L = CSS(D, Rno) * 0.5 * (1 - Cos(Theta * 0.5)) ' height of the flow from the bottom of the circle (full flow condition)
                                        If L / InchesPerFt >= HO Then
                                            A = CSS(D, Rno) ^ 2 * 0.125 * (Theta - Sin(Theta)) / InchesPerFt ^ 2
                                            R = (CSS(D, Rno) / 48) * (1 - Sin(Theta) / Theta)
                                            Exit For
                                        End If
                                    Next Theta
                                End If
                            Else 'Box
                                A = CSS(D, Rno) * HO / InchesPerFt
                                WP = HO * 2 + (CSS(D, Rno) / InchesPerFt)
                                If HO > CSR(D, Rno) / InchesPerFt Then
                                    A = CSS(D, Rno) * CSR(D, Rno) / InchesPerFt ^ 2
                                End If
                                If HO >= CSR(D, Rno) / InchesPerFt Then
                                    WP = (CSS(D, Rno) * 2 + CSR(D, Rno) * 2) / InchesPerFt
                                End If
                                R = A / WP
                            End If
                        End If
                        ' Difference between circular and box culvert: The rise R is the height of the box from the bottom.
                        ' Where for a circular culvert, it measures from where the dia is the widest and the center of gravity.
                        ' This is circumventing the problem by making the dia the length and reducing this effectively halving
                        ' to a radius. This statement makes it so that if full then it cancels out. If not full then it rises up
                        ' a half of the diameter
                        If HO >= CSR(D, Rno) / InchesPerFt Then
                            L = HO - (CSR(D, Rno) * 0.5 / InchesPerFt)
                            If Tail(Rno) > CSI(D, Rno) + (CSR(D, Rno) * 0.5 / InchesPerFt) Then L = Dtw
                        Else
                            L = HO * 0.5
                            If Tail(Rno) >= CSI(D, Rno) + HO Then L = Dtw
                        End If
                        If L < 0 Then L = 0 'added 3-20-09
                        ' Inlet-control orifice flow C A sqrt(2 g h), scaled by CSN. h is measured
                        ' to the centroid, or is Dtw when tailwater stands above it.
                        QCulv(X, D, Rno) = CSC(D, Rno) * A * (2 * g * L) ^ 0.5 * CSN(D, Rno)
                        If QCulv(X, D, Rno) < 0 Then QCulv(X, D, Rno) = 0
                        ' Outlet-end invert elevation: upstream invert minus slope in percent
                        ' times barrel length.
                        HV = CSI(D, Rno) - (SINV(D, Rno) * 0.01 * RL(D, Rno))
                        If Ele(X, Rno) > CSI(D, Rno) + CSR(D, Rno) / InchesPerFt Then
                            ht = Ele(X, Rno) - HV - (CSR(D, Rno) / InchesPerFt)
                        Else
                            ht = Ele(X, Rno) - HV - (Ele(X, Rno) - CSI(D, Rno))
                        End If
                        If ht < 0 Then ht = 0
                        If Tail(Rno) > HV And Tail(Rno) > 0 And Dtw < ht Then ht = Dtw

                        If ht < 0 Then ht = 0
                        ' Outlet-control loss factor 1.5 + 29 n^2 L / R^(4/3) in foot units, the
                        ' 1.5 being entrance plus exit losses. R = 0 or RL = 0 gives no
                        ' outlet-control flow, which avoids dividing by zero.
                        R = R ^ 1.33
                        If R > 0 And RL(D, Rno) > 0 Then

                            N1 = 1.5 + ((29 * NV(D, Rno) ^ 2) * RL(D, Rno) / R)
                            QO = A * ((2 * g * ht / N1) ^ 0.5) * CSN(D, Rno)
                        Else
                            QO = 0
                        End If
                        ' Code to implement restrictor plate
                        If D = 1 And CSRP(D, Rno) > CSI(D, Rno) And CSRP(D, Rno) < CSI(D, Rno) + (CSR(D, Rno) / InchesPerFt) Then
                            If HO > CSRP(D, Rno) - CSI(D, Rno) Then QCulv(X, D, Rno) = RestrictorPlateQ(D, HO)
                        End If
                        ' The lower of inlet and outlet control governs, and its label is kept.
                        ' Zero outlet-control flow leaves inlet control in place.
                        If QO = 0 And QCulv(X, D, Rno) = 0 Then
                            Regime(X, D, Rno) = Nothing ' None
                        ElseIf QO = 0 And QCulv(X, D, Rno) > 0 Then
                            Regime(X, D, Rno) = "ic" ' Inlet Control
                        ElseIf QCulv(X, D, Rno) = 0 And QO > 0 Then
                            Regime(X, D, Rno) = "oc" ' Outlet Control
                            QCulv(X, D, Rno) = QO
                        ElseIf QCulv(X, D, Rno) > 0 And QO > 0 Then
                            If QCulv(X, D, Rno) < QO Then
                                Regime(X, D, Rno) = "ic" ' Inlet Control
                            Else
                                Regime(X, D, Rno) = "oc" ' Outlet Control
                                QCulv(X, D, Rno) = QO
                            End If
                        End If
                        VelCulv(X, D, Rno) = 0
                        ' Velocity is reported only for outlet 1.
                        If A > 0 And D = 1 Then VelCulv(X, D, Rno) = QCulv(X, D, Rno) / (A * CSN(D, Rno))
                    Else ' if an ordinary weir
                        R = 0 : A = 0
                        HO = Ele(X, Rno) - CSI(D, Rno)
                        ' Head is taken from the tailwater instead of the invert once the
                        ' tailwater reaches the invert.
                        If Tail(Rno) >= CSI(D, Rno) Then
                            HO = Ele(X, Rno) - Tail(Rno)
                        Else
                            HO = Ele(X, Rno) - CSI(D, Rno)
                        End If
                        If HO <= 0 Then HO = 0
                        If HO > 0 And CSS(D, Rno) > 0 Then
                            If CSS(D, Rno) = CSR(D, Rno) Then
                                A = 0.7853 * CSS(D, Rno) ^ 2 / (InchesPerFt ^ 2)
                            Else
                                A = CSS(D, Rno) * CSR(D, Rno) / (InchesPerFt ^ 2)
                            End If
                            A = A * CSN(D, Rno)
                        End If
                        QCulv(X, D, Rno) = CSC(D, Rno) * 2 * A * (2 * g) ^ 0.5 * HO ^ (3 / 2)
                        ' RL of zero gives zero flow rather than a division by zero.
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
                'Culvert Q is done. Below is the weir calcs.
                If WSEL(D, Rno) > 0 And WSM(D, Rno) = False And Ele(X, Rno) > Tail(Rno) And ActiveWeir(D, Rno) Then
                    HO = Ele(X, Rno) - WSEL(D, Rno)
                    L = 0
                    If Tail(Rno) > WSEL(D, Rno) And WSEL(D, Rno) > 0 Then L = Tail(Rno) - WSEL(D, Rno)
                    If HO < 0 Then HO = 0
                    Select Case WType(D, Rno)
                        Case "Rectangular"
                            QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * HO ^ 1.5
                        Case "Compound"
                            'First box of data
                            QWeir(X, D, Rno) = WSC(D, Rno) * WSEX(D, Rno) * HO ^ 1.5
                            'Second box
                            AboveWSel = Ele(X, Rno) - WSELUp(D, Rno)
                            If AboveWSel < 0 Then AboveWSel = 0
                            ' Compound weir: width WSEX acts above WSEL, and the remaining width
                            ' WSL - WSEX acts only above WSELUp.
                            QWeir(X, D, Rno) = QWeir(X, D, Rno) + WSC(D, Rno) * (WSL(D, Rno) - WSEX(D, Rno)) * AboveWSel ^ 1.5
                        Case "Cipoletti"
                            QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * HO ^ 1.5
                        Case "Broad Crested"
                            QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * HO ^ 1.5
                            QWeir(X, D, Rno) = QWeir(X, D, Rno) + 2 * ((2 / 5) * WSC(D, Rno) * WSEX(D, Rno) * HO ^ (5 / 2))
                        Case "Riser"
                            Select Case RiserShape(Rno)
                                Case "Circular", "Box"
                                    QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * HO ^ 1.5
                                Case "Sloped"
                                    QWeir(X, D, Rno) = 0 ' SlopedWeirQ will handle the sloped riser weir
                                Case Else
                                    QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * HO ^ 1.5
                            End Select
                        Case "" 'Pipe (obsolete)
                            QWeir(X, D, Rno) = 0
                        Case "V-notch"
                            ' V-notch flow depends on head alone. WSL is not used.
                            QWeir(X, D, Rno) = WSC(D, Rno) * HO ^ 2.5
                    End Select
                    If L > 0 Then 'Correction for submergence
                        ' Villemonte submergence factor (1 - (H2/H1)^1.5)^0.385. L < HO keeps the
                        ' base of the power positive. "s" marks the submerged regime.
                        QWeir(X, D, Rno) = QWeir(X, D, Rno) * (1 - (L / HO) ^ 1.5) ^ 0.385
                        WeirRegime(X, D, Rno) = WeirRegime(X, D, Rno) + "s"
                    End If
                    VelWeir(X, D, Rno) = 0
                    Const4 = 0
                    Select Case WType(D, Rno)
                        Case "Rectangular"
                            Const4 = WSL(D, Rno) * HO
                        Case "Cipoletti"
                            Const4 = WSL(D, Rno) * HO + 0.25 * HO ^ 2
                        Case "Broad Crested"
                            Const4 = WSL(D, Rno) * HO + WSEX(D, Rno) * HO
                        Case Else
                            VelWeir(X, D, Rno) = 0
                    End Select
                    ' Velocity is flow over flow area. Types without an area formula report zero.
                    If Const4 > 0 Then VelWeir(X, D, Rno) = QWeir(X, D, Rno) / Const4
                Else
                    QWeir(X, D, Rno) = 0
                    VelWeir(X, D, Rno) = 0
                End If
                Dis(X, Rno) = Dis(X, Rno) + QCulv(X, D, Rno) + QWeir(X, D, Rno)
                ' Total discharge per stage never goes negative.
                If Dis(X, Rno) < 0 Then Dis(X, Rno) = 0
            Next D
        Next X

        ' Exfiltration is added after the outlets, so it becomes part of Dis and the routing sees
        ' it as outflow.
        If ExfilRate(Rno) <> 0 Then ComputeExfiltration()
        'Take care of multistage if check boxes are checked
        If ((CSM(2, Rno) And ActiveCulv(2, Rno)) Or (CSM(3, Rno) And ActiveCulv(3, Rno)) Or _
            (CSM(4, Rno) And ActiveCulv(4, Rno)) Or _
            (WSM(1, Rno) And ActiveWeir(1, Rno)) Or (WSM(2, Rno) And ActiveWeir(2, Rno)) Or _
           (WSM(3, Rno) And ActiveWeir(3, Rno)) Or (WSM(4, Rno) And ActiveWeir(4, Rno))) Then
            ' then clear the primary culvert (#1)

            D = 1
            For X = 0 To PondPts
                Regime(X, D, Rno) = Nothing
                ' Outlet 1's standalone flow is taken back out of Dis before MultiStage adds the
                ' staged result, otherwise it would count twice.
                Dis(X, Rno) = Dis(X, Rno) - QCulv(X, D, Rno)
                QCulv(X, D, Rno) = 0
            Next X
            ' then add the multistaged culvert Q back into Q
            If ActiveCulv(D, Rno) = True And CulvType(1, Rno) <> Nothing Then Call MultiStage(D)
        End If
        ' Code below handles any known-Q pond routings
        Call KnownQs()
    End Sub
    ''' <summary>
    ''' Finds the water level Hc inside the riser at which barrel 1 passes what the staged outlets
    ''' deliver into it. The level is stepped up by 0.01, then 0.001, then 0.0001, each finer pass
    ''' starting one step below the last crossing. Staged outlets were left out of Dis in
    ''' ComputeDischarge, so the single amount added here stands for the whole staged system.
    ''' </summary>
    Public Sub MultiStage(ByVal D As Integer)
        Dim QO As Single, QT As Single, IterZ As Boolean, IterY As Boolean, FineIter As Boolean
        Dim HVert As Single, IterInterval As Single

        Dim HO As Single, Theta As Double, L As Single
        Dim A As Single, WP As Single, R As Single
        Dim QC As Single, QOutlet As Single, InvE As Single, ht As Single, N1 As Single

        If CSI(D, Rno) < Ele(0, Rno) And CSI(D, Rno) > 0 Then
            HVert = CSI(D, Rno)
        Else
            HVert = Ele(0, Rno)
        End If
        If Tail(Rno) > 0 And HVert < Tail(Rno) Then HVert = Tail(Rno)
        ' IterY is not reset for each stage. Once a stage ends with barrel 1 carrying the flow,
        ' the next stage evaluates barrel 1 only at the pond stage, without the balance against
        ' the staged outlets.
        For X = 1 To PondPts ' this is really weird, looping thru with both X and D

            QT = 0
            IterInterval = 0.01
            IterZ = False
            FineIter = False
            ' Adds nothing for a stage at or below the barrel invert or the tailwater.
            If HVert >= Ele(X, Rno) Then GoTo NextStage ' 8-11-14
            ' Try to find solution in the normal range of .01' steps 
            If IterY Then HVert = Ele(X, Rno)
            Do
                QO = 0

                For Hc = HVert To Ele(X, Rno) Step IterInterval
                    ' MultiStage2 and the balance loop below reuse D as a loop counter, so D is
                    ' set back to outlet 1 on every riser level tried.
                    D = 1
                    QOutlet = 0 : QC = 0
                    R = 0 : A = 0
                    If Tail(Rno) > 0 Then
                        Dtw = Hc - Tail(Rno)
                        If Dtw < 0 Then Dtw = 0
                    Else
                        Dtw = 0
                    End If
                    HO = Hc - CSI(D, Rno)
                    If HO <= 0 Then HO = 0
                    If HO > 0 And CSS(D, Rno) > 0 Then
                        If CSS(D, Rno) = CSR(D, Rno) Then
                            WP = PI * CSR(D, Rno) / InchesPerFt
                            If HO >= CSR(D, Rno) / InchesPerFt And CSR(D, Rno) > 0 Then
                                A = 0.7853 * CSS(D, Rno) ^ 2 / (InchesPerFt ^ 2)
                                R = A / WP
                            Else
                                For Theta = PI / 100 To 2 * PI Step PI / 100
                                    L = CSS(D, Rno) * 0.5 * (1 - Cos(Theta * 0.5)) ' height of the flow from the bottom of the circle (full flow condition)
                                    If L / InchesPerFt >= HO Then
                                        A = CSS(D, Rno) ^ 2 * 0.125 * (Theta - Sin(Theta)) / InchesPerFt ^ 2
                                        R = (CSS(D, Rno) / 48) * (1 - Sin(Theta) / Theta)
                                        Exit For
                                    End If
                                Next Theta
                            End If
                        Else 'Box
                            A = CSS(D, Rno) * HO / InchesPerFt
                            WP = HO * 2 + (CSS(D, Rno) / InchesPerFt)
                            If HO > CSR(D, Rno) / InchesPerFt Then
                                A = CSS(D, Rno) * CSR(D, Rno) / InchesPerFt ^ 2
                            End If
                            If HO >= CSR(D, Rno) / InchesPerFt Then
                                WP = (CSS(D, Rno) * 2 + CSR(D, Rno) * 2) / InchesPerFt
                            End If
                            R = A / WP
                        End If
                    End If
                    ' Difference between circular and box culvert: The rise R is the height of the box from the bottom.
                    ' Where for a circular culvert, it measures from where the dia is the widest and the center of gravity.
                    ' This is circumventing the problem by making the dia the length and reducing this effectively halving
                    ' to a radius. This statement makes it so that if full then it cancels out. If not full then it rises up
                    ' a half of the diameter
                    If HO >= CSR(D, Rno) / InchesPerFt Then
                        L = HO - (CSR(D, Rno) * 0.5 / InchesPerFt)
                    Else
                        L = HO * 0.5
                    End If
                    If Dtw < L And Tail(Rno) > 0 Then L = Dtw
                    If L < 0 Then L = 0 'added 3-20-09
                    QC = CSC(D, Rno) * A * (2 * g * L) ^ 0.5 * CSN(D, Rno)
                    If QC < 0 Then QC = 0
                    InvE = CSI(D, Rno) - (SINV(D, Rno) * 0.01 * RL(D, Rno))
                    'Changed below starting 5-4-08
                    If Hc > CSI(D, Rno) + (CSR(D, Rno) / InchesPerFt) Then
                        ht = Hc - InvE - (CSR(D, Rno) / InchesPerFt)
                    Else
                        ht = Hc - InvE - (Hc - CSI(D, Rno))
                    End If
                    If ht < 0 Then ht = 0
                    If Tail(Rno) > InvE And Tail(Rno) > 0 And Dtw < ht Then ht = Dtw
                    If ht < 0 Then ht = 0 'added 3-20-09
                    R = R ^ 1.33
                    If R > 0 And RL(D, Rno) > 0 Then
                        N1 = 1.5 + ((29 * NV(D, Rno) ^ 2) * RL(D, Rno) / R)
                        QOutlet = A * ((2 * g * ht / N1) ^ 0.5) * CSN(D, Rno)
                    Else
                        QOutlet = 0
                    End If
                    If QOutlet < 0 Then QOutlet = 0 ' added 3-20-09
                    ' Code to implement restrictor plate
                    If D = 1 And CSRP(D, Rno) > CSI(D, Rno) And CSRP(D, Rno) < CSI(D, Rno) + (CSR(D, Rno) / InchesPerFt) Then
                        If HO > CSRP(D, Rno) - CSI(D, Rno) Then
                            QC = RestrictorPlateQ(D, HO)
                        End If
                    End If
                    If QOutlet < QC And QOutlet > 0 Then
                        QCulv(X, D, Rno) = QOutlet
                        Regime(X, D, Rno) = "oc"
                    Else
                        QCulv(X, D, Rno) = QC
                        Regime(X, D, Rno) = "ic"
                    End If

                    If QCulv(X, D, Rno) = 0 Then Regime(X, D, Rno) = Nothing

                    ' Added to switch over ortifice flow if main weir data is included 9-26-12
                    If IterY = False Then
                        MultiStage2()
                        QT = QO : QO = 0
                        For D = 1 To MaxOutlets
                            If CSM(D, Rno) And D > 1 Then QO = QO + QCulv(X, D, Rno)
                            If WSM(D, Rno) Then QO = QO + QWeir(X, D, Rno)
                        Next D
                        ' The first riser level at which barrel 1 can carry at least the staged
                        ' inflow is the crossing point for this pass.
                        If QCulv(X, 1, Rno) >= QO Then GoTo OrificeFlow
                    End If
                Next Hc
                If FineIter = False And Hc <> Ele(X, Rno) And IterY = False Then GoTo OrificeFlow
                If QCulv(X, 1, Rno) > 0 Then
                    IterY = True
                    Dis(X, Rno) = Dis(X, Rno) + QCulv(X, 1, Rno)
                    RiserHG(X, Rno) = Hc
                    For D = 1 To MaxOutlets
                        If CSM(D, Rno) And D > 1 Then QCulv(X, D, Rno) = 0
                        If WSM(D, Rno) Then QWeir(X, D, Rno) = 0
                    Next D
                    Exit Do
                End If
OrificeFlow:
                IterY = False
                If IterZ Then
                    ' On the finest pass the smaller of barrel flow and staged inflow governs, and
                    ' Hc is kept as the riser hydraulic grade for this stage.
                    If FineIter Then
                        If QCulv(X, 1, Rno) < QO Then
                            Dis(X, Rno) = Dis(X, Rno) + QCulv(X, 1, Rno)
                        Else
                            Dis(X, Rno) = Dis(X, Rno) + QO
                        End If
                        RiserHG(X, Rno) = Hc
                        Exit Do
                    Else
                        FineIter = True
                        ' Backs up one coarse step, but never below the pond bottom, and searches
                        ' again with a tenfold finer step.
                        HVert = Hc - IterInterval
                        If HVert < Ele(0, Rno) Then HVert = Ele(0, Rno)
                        IterInterval = 0.0001
                    End If
                Else
                    IterZ = True
                    HVert = Hc - IterInterval
                    If HVert < Ele(0, Rno) Then HVert = Ele(0, Rno)
                    IterInterval = 0.001
                End If
            Loop
NextStage:
            If Dis(X, Rno) < 0 Then Dis(X, Rno) = 0
        Next X
    End Sub


    ''' <summary>
    ''' Flow from the staged outlets into the riser for pond stage Ele(X) and riser level Hc, both
    ''' taken from module-level values. Orifices see head Ele - Hc once Hc rises above their
    ''' centroid. Weirs use Hc above the crest as the downstream depth for submergence.
    ''' </summary>
    Sub MultiStage2()
        Dim D As Integer, L As Single
        Dim A As Single, WP As Single, R As Single
        Dim HO As Single, Theta As Double
        Dim Const4 As Single, AboveWSel As Single

        For D = 1 To MaxOutlets
            If CSM(D, Rno) And D > 1 And ActiveCulv(D, Rno) Then
                If D < MaxOutlets Then
                    R = 0 : A = 0
                    HO = Ele(X, Rno) - CSI(D, Rno)
                    If HO <= 0 Then HO = 0
                    If HO > 0 And CSS(D, Rno) > 0 Then
                        If CSS(D, Rno) = CSR(D, Rno) Then
                            WP = PI * CSR(D, Rno) / InchesPerFt
                            If HO >= CSR(D, Rno) / InchesPerFt And CSR(D, Rno) > 0 Then
                                A = 0.7853 * CSS(D, Rno) ^ 2 / (InchesPerFt ^ 2)
                                R = A / WP
                            Else
                                For Theta = PI / 100 To 2 * PI Step PI / 100
                                    L = CSS(D, Rno) * 0.5 * (1 - Cos(Theta * 0.5)) ' height of the flow from the bottom of the circle (full flow condition)
                                    If L / InchesPerFt >= HO Then
                                        A = CSS(D, Rno) ^ 2 * 0.125 * (Theta - Sin(Theta)) / InchesPerFt ^ 2
                                        R = (CSS(D, Rno) / 48) * (1 - Sin(Theta) / Theta)
                                        Exit For
                                    End If
                                Next Theta
                            End If
                        Else 'Box
                            A = CSS(D, Rno) * HO / InchesPerFt
                            WP = HO * 2 + (CSS(D, Rno) / InchesPerFt)
                            If HO > CSR(D, Rno) / InchesPerFt Then
                                A = CSS(D, Rno) * CSR(D, Rno) / InchesPerFt ^ 2
                            End If
                            If HO >= CSR(D, Rno) / InchesPerFt Then
                                WP = (CSS(D, Rno) * 2 + CSR(D, Rno) * 2) / InchesPerFt
                            End If
                            R = A / WP
                        End If
                    End If
                    ' Difference between circular and box culvert: The rise R is the height of the box from the bottom.
                    ' Where for a circular culvert, it measures from where the dia is the widest and the center of gravity.
                    ' This is circumventing the problem by making the dia the length and reducing this effectively halving
                    ' to a radius. This statement makes it so that if full then it cancels out. If not full then it rises up
                    ' a half of the diameter
                    If HO >= CSR(D, Rno) / InchesPerFt Then
                        L = HO - (CSR(D, Rno) * 0.5 / InchesPerFt)
                        If Hc > CSI(D, Rno) + (CSR(D, Rno) * 0.5 / InchesPerFt) Then L = Ele(X, Rno) - Hc
                    Else
                        L = HO * 0.5
                        If Hc > CSI(D, Rno) + L Then L = Ele(X, Rno) - Hc
                    End If
                    If L < 0 Then L = 0 'added 3-20-09
                    QCulv(X, D, Rno) = CSC(D, Rno) * A * (2 * g * L) ^ 0.5 * CSN(D, Rno)
                    If QCulv(X, D, Rno) < 0 Then QCulv(X, D, Rno) = 0
                    If QCulv(X, D, Rno) = 0 Then
                        Regime(X, D, Rno) = Nothing
                    Else
                        Regime(X, D, Rno) = "ic"
                    End If
                Else
                    R = 0 : A = 0
                    If Hc > CSI(D, Rno) Then
                        HO = Ele(X, Rno) - Hc
                    Else
                        HO = Ele(X, Rno) - CSI(D, Rno)
                    End If
                    If HO <= 0 Then HO = 0
                    If HO > 0 And CSS(D, Rno) > 0 Then
                        If CSS(D, Rno) = CSR(D, Rno) Then
                            A = 0.7853 * CSS(D, Rno) ^ 2 / (InchesPerFt ^ 2)
                        Else
                            A = CSS(D, Rno) * CSR(D, Rno) / (InchesPerFt ^ 2)
                        End If
                        A = A * CSN(D, Rno)
                    End If
                    QCulv(X, D, Rno) = CSC(D, Rno) * 2 * A * (2 * g) ^ 0.5 * HO ^ (3 / 2)
                    If RL(D, Rno) > 0 Then
                        QCulv(X, D, Rno) = QCulv(X, D, Rno) / (3 * RL(D, Rno))
                    Else
                        QCulv(X, D, Rno) = 0
                    End If
                    Regime(X, D, Rno) = Nothing
                End If
            End If
            'Weir stuff below
            If WSM(D, Rno) And ActiveWeir(D, Rno) Then
                HO = Ele(X, Rno) - WSEL(D, Rno)
                If HO < 0 Then HO = 0
                If WSM(D, Rno) And Hc > WSEL(D, Rno) Then
                    Const4 = Hc - WSEL(D, Rno)
                Else
                    Const4 = 0
                End If
                WeirRegime(X, D, Rno) = Nothing
                Select Case WType(D, Rno)
                    Case "Rectangular"
                        QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * HO ^ 1.5
                    Case "Compound"
                        'First box of data
                        QWeir(X, D, Rno) = WSC(D, Rno) * WSEX(D, Rno) * HO ^ 1.5
                        'Second box
                        AboveWSel = Ele(X, Rno) - WSELUp(D, Rno)
                        If AboveWSel < 0 Then AboveWSel = 0
                        QWeir(X, D, Rno) = QWeir(X, D, Rno) + WSC(D, Rno) * (WSL(D, Rno) - WSEX(D, Rno)) * AboveWSel ^ 1.5
                    Case "Riser"
                        Select Case RiserShape(Rno)
                            Case "Circular", "Box"
                                QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * HO ^ 1.5
                                If HO > 0 And Const4 = 0 Then 'inlet control bounds
                                    If RiserShape(Rno) = "Circular" Then
                                        ' Orifice limit at the riser throat. WSL is the riser
                                        ' perimeter, so a circle has area WSL^2 / (4 pi): a
                                        ' perimeter of 12.57 ft gives 12.57 sq ft. A box has side
                                        ' WSL / 4. This limit applies only while the riser is not
                                        ' submerged (Const4 = 0).
                                        QInlet = 0.67 * WSL(D, Rno) ^ 2 / (4 * PI)
                                    Else
                                        QInlet = 0.67 * ((WSL(D, Rno) * 0.25) ^ 2)
                                    End If
                                    QInlet = QInlet * (2 * g * HO) ^ 0.5
                                    HInlet = 0.67 * ((2 * g) ^ 0.5) * WSL(D, Rno)
                                    HInlet = HInlet / (4 * PI * WSC(D, Rno))  ' changed 1-17-15
                                    If QInlet < QWeir(X, D, Rno) And HO >= HInlet Then
                                        QWeir(X, D, Rno) = QInlet
                                        WeirRegime(X, D, Rno) = "ic"
                                    End If
                                End If
                            Case "Sloped"
                                SlopedWeirQ(D)
                        End Select
                    Case "Cipoletti"
                        QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * HO ^ 1.5
                    Case "Broad Crested"
                        QWeir(X, D, Rno) = WSC(D, Rno) * WSL(D, Rno) * HO ^ 1.5
                        QWeir(X, D, Rno) = QWeir(X, D, Rno) + 2 * ((2 / 5) * WSC(D, Rno) * WSEX(D, Rno) * HO ^ (5 / 2))
                    Case "" 'Pipe (obsolete)
                        QWeir(X, D, Rno) = 0
                    Case Else
                        QWeir(X, D, Rno) = WSC(D, Rno) * HO ^ (5 / 2)
                        'Add adjustment for submergence below
                End Select
                If RiserShape(Rno) <> "Sloped" Then 'sloped riser handled in deeper sub
                    If Const4 > 0 Then
                        ' Const4 is at most HO here, because Hc never passes the pond stage, so
                        ' the ratio stays at or below 1.
                        QWeir(X, D, Rno) = QWeir(X, D, Rno) * (1 - (Const4 / HO) ^ 1.5) ^ 0.385
                        WeirRegime(X, D, Rno) = WeirRegime(X, D, Rno) + "s"
                    End If
                End If
            End If
        Next D
    End Sub


    Public Sub ComputeExfiltration()
        ' Cta = the calculated area of the trapezoidal performing area of the pond if it contains water. 
        ' Calculated in sub CTa.
        Dim ExFr As Double = 1 / (InchesPerFt * 3600)
        Dim ExfilZ As Single, ExfilR As Single
        For X = 0 To PondPts Step 10
            QExfil(X, Rno) = Cta(X, Rno) * ExfilRate(Rno) * ExFr
            ' From testing, it appears that the pond routing method is not entirely accurate when it comes to exfiltration,
            ' producing overly large outflow hydrographs. I'm making an adjustment here using a modifiable constant, SIQFactor,
            ' which can be set in the .INI file. The purpose of this is to correct the inflow hydrograph directly,
            ' not to mess with the routing formula. This strategy will change the mass balance and should be corrected elsewhere.
            ' 7/23/08
            If X >= 10 And QExfil(X, Rno) > 0 Then
                If QExfil(X, Rno) <= QExfil(X - 10, Rno) Then QExfil(X, Rno) = QExfil(X - 10, Rno) + 0.001 * SIQFactor
            End If
        Next X

        For X = 10 To PondPts Step 10
            ExfilZ = QExfil(X, Rno) - QExfil(X - 10, Rno)
            ExfilR = ExfilZ / 10
            ' Intermediate points are filled only where a stage is defined. Each builds on the one
            ' below.
            If Stag(X, Rno) > 0 Then
                For Y = X - 9 To X - 1
                    QExfil(Y, Rno) = QExfil(Y - 1, Rno) + ExfilR
                Next Y
            End If
        Next X
        QExfil(0, Rno) = 0 ' It seems to make sense starting last 4-22-09

        For X = 0 To PondPts
            Dis(X, Rno) = Dis(X, Rno) + QExfil(X, Rno)
        Next X
    End Sub


    Public Sub ComputePondRoute(ByVal Skip As Boolean)
        ' Run Skip = false for interactive runs where the warning dialog will pop up.
        ' Skip = true for batch runs

        Dim J As Integer
        Dim SD As Single, SSQ As Single, ShA As Single, SID As Single, SDXV As Single, R As Single
        Dim DXV As Single, DS2 As Single, QOut As Single, DEle As Single
        Dim AStor As Single, AStorM As Single
        Dim V As Integer, ILoc As Integer
        Dim PondTail As Single

        ' The inflow must be a positive hydrograph number below this one, so it is computed first.
        ' Otherwise all results for this hydrograph are cleared.
        If InflowA(HNo) <= 0 Or InflowA(HNo) >= HNo Then
            MessageBox.Show("Invalid inflow hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            NoSolution = True
            BatchRun = False
            For X = 1 To Idf ' Fixed the need for this ugly temp routing fix here
                Tpk(HNo, X) = 0
                Qpk(HNo, X) = 0
                For Y = 0 To Pts
                    Hyd(Y, HNo, X) = 0
                    Hyd(Y, 0, X) = 0
                    InH(Y, HNo, X) = 0
                    IEvT(Y, HNo, X) = 0
                Next Y
            Next X
            Exit Sub
        End If
        ' For connected ponds the upper pond's own tailwater is set aside. InterConnect replaces
        ' it each step with the lower pond level, and every exit path restores it.
        If PondConnect(HNo) = True Then
            InterS2 = 0 : InterS2M = 0
            PondTail = Tail(Rn(HNo))
            Tail(Rn(HNo)) = 0
        End If

        For FIndex = 1 To Idf
            If ActiveP(FIndex) Then
                ' ReDim clears S2 and i for each return period.
                ReDim S2(Pts)
                ReDim i(Pts)
                Backcheck = 0
                SD = 0 : SSQ = 0 : ShA = 0 : SID = 0 : SDXV = 0 : R = 0 : DXV = 0 : DS2 = 0 : QOut = 0 : DEle = 0
                Hyd(0, HNo, FIndex) = 0
                Hyd(0, InflowA(HNo), FIndex) = 0
                Mstor(HNo, FIndex) = 0
                Mel(HNo, FIndex) = 0
                MaxRiser(HNo, FIndex) = 0
                Tpk(HNo, FIndex) = 0
                Vol(HNo, FIndex) = 0
                Qpk(HNo, FIndex) = 0

                CenterOfMass(HNo, FIndex, 0) = 0
                CenterOfMass(HNo, FIndex, 1) = 0

                For X = 1 To Pts
                    'Solve for the sum of the two storage vectors
                    'The S2 vector is reused as the dependent routing variable that converges to the number the other storage variable
                    'must equal in order to balance the inflow and outflows
                    S2(X) = Hyd(X - 1, InflowA(HNo), FIndex) + Hyd(X, InflowA(HNo), FIndex) + SD

                    If S2(X) < 0 Then S2(X) = 0

                    ' Finds the first stage whose 2S/dt + O reaches S2. Storage is measured above
                    ' StartElev and dt is Dur minutes in seconds. If no stage reaches it, J ends
                    ' past PondPts and the pond has overtopped.
                    For J = StartElev(HNo) + 1 To PondPts  'was Stag(Index)
                        'Find bounds of constant
                        'These bounds relate the variable in the storage equation to the independent variable in the outflow relationship
                        AStor = Acst(J, Rn(HNo)) - Acst(StartElev(HNo), Rn(HNo))
                        AStorM = Acst(J - 1, Rn(HNo)) - Acst(StartElev(HNo), Rn(HNo))
                        SID = 2 * AStor / (Dur * 60) + Dis(J, Rn(HNo))

                        SDXV = 2 * AStorM / (Dur * 60) + Dis(J - 1, Rn(HNo))
                        If SID >= S2(X) Then Exit For 'Move on
                    Next J
                    If J > PondPts Then
                        Msg = "We're sorry. We could not route Hydrograph" & Str(HNo) & ", " & GetReturnPeriod(FIndex) & "-yr, through " & Rv(Rn(HNo)) & " Pond." & vbCr & vbCr & "Here's what happened: The maximum elevation exceeded the top of the pond." & vbCr & "Available storage and/or discharge is insufficient."
                        MessageBox.Show(Msg, "Calculation Interruption", MessageBoxButton.OK)
                        NoSolution = True
                        BatchRun = False
                        ' Clears this and all later return periods, then restores the tailwater,
                        ' so no partial results remain.
                        For V = FIndex To Idf ' Fixed the need for this ugly temp routing fix
                            Tpk(HNo, V) = 0
                            Qpk(HNo, V) = 0
                            Mstor(HNo, V) = 0
                            Mel(HNo, V) = 0
                            Vol(HNo, V) = 0
                            For Y = 0 To Pts
                                Hyd(Y, HNo, V) = 0
                                Hyd(Y, 0, V) = 0
                            Next Y
                        Next V
                        If PondConnect(HNo) = True Then Tail(Rn(HNo)) = PondTail
                        Exit Sub
                    End If
                    DXV = Dis(J, Rn(HNo)) - Dis(J - 1, Rn(HNo))
                    DS2 = SID - SDXV
                    ' A flat or falling bracket gives R = 0, so the outflow holds at the lower
                    ' point.
                    If DS2 <= 0 Then R = 0 Else R = DXV / DS2
                    ' Linear interpolation of outflow inside the bracket. Example: bracket values
                    ' 12 and 16 with outflows 2 and 3, and S2 = 14, give R = 0.25 and QOut = 2.5.
                    ' SD then becomes 14 - 5 = 9 for the next step.
                    QOut = Dis(J - 1, Rn(HNo)) + R * (S2(X) - SDXV)
                    If QOut < 0.001 Then QOut = 0
                    Hyd(X, HNo, FIndex) = QOut
                    SD = S2(X) - 2 * Hyd(X, HNo, FIndex)
                    i(X) = SD
                    If Hyd(X, HNo, FIndex) > SSQ Then 'Tpk here
                        SSQ = Hyd(X, HNo, FIndex)
                        Tpk(HNo, FIndex) = X * Dur
                    End If
                    If S2(X) > ShA Then ShA = S2(X)

                    'Added P-connected code below
                    If PondConnect(HNo) = True Then
                        ILoc = X

                        If ExfilRate(Rn(HNo)) > 0 Then RemoveExfilInter()
                        InterConnect()
                        If NoSolution Then
                            BatchRun = False
                            Tail(Rn(HNo)) = PondTail
                            ' Rebuilds the stage-discharge table with the restored tailwater
                            ' before leaving.
                            ComputeDischarge()
                            For V = 1 To Idf ' If interconnect did not succeed, then blank out everything
                                Tpk(HNo, V) = 0
                                Qpk(HNo, V) = 0
                                Mstor(HNo, V) = 0
                                Mel(HNo, V) = 0
                                Vol(HNo, V) = 0
                                For Y = 0 To Pts
                                    Hyd(Y, HNo, V) = 0
                                    Hyd(Y, 0, V) = 0
                                    InH(Y, HNo, V) = 0
                                    IEvT(Y, HNo, V) = 0
                                Next Y
                            Next V
                            Exit Sub
                        Else
                            ' InterConnect can call ComputeDischarge, which loops over the
                            ' module-level X, so the routing step index is put back here before
                            ' Next X advances it.
                            X = ILoc
                        End If
                    End If
                    'New code ends here
                Next X

                If PondConnect(HNo) = True Then
                    Tail(Rn(HNo)) = PondTail ' Moved this from below because the discharge calc below screwed up the outflow
                    ' Rebuilds the stage-discharge table with the real tailwater, since
                    ' InterConnect left it at the lower pond's last level.
                    ComputeDischarge() ' Added 12-8-09
                End If
                Qpk(HNo, FIndex) = SSQ

                ' Outflow may not exceed inflow by more than 0.1 * SIQFactor without a warning,
                ' and the warning is skipped for batch runs.
                If Qpk(HNo, FIndex) - Qpk(InflowA(HNo), FIndex) > 0.1 * SIQFactor And Skip = False Then
                    Msg = "Outflow exceeds inflow by " & Format(0.1 * SIQFactor, UnitFormat) & " (" & UnitQ & "). This is a warning only. You should try increasing the number of stage points or decreasing Time Interval."
                    MessageBox.Show(Msg, "Calculation Warning for Hydrograph " & Str(HNo) & ", " & GetReturnPeriod(FIndex) & "-yr return period.", MessageBoxButton.OK)
                End If

                ' ShA - SSQ stands for 2S/dt at the peak, and dt/2 is Dur * 30 seconds, so this is
                ' peak storage above StartElev. The next line adds the storage already held below
                ' StartElev.
                Mstor(HNo, FIndex) = (ShA - SSQ) * Dur * 30
                Mstor(HNo, FIndex) = Mstor(HNo, FIndex) + Acst(StartElev(HNo), Rn(HNo))
                ' Find bounds to interpolate best elevation
                If Qpk(HNo, FIndex) > 0 Then
                    For X = 1 To PondPts
                        If Dis(X, Rn(HNo)) >= Qpk(HNo, FIndex) Then Exit For
                    Next X
                Else
                    For X = 1 To PondPts
                        If Acst(X, Rn(HNo)) >= Mstor(HNo, FIndex) Then Exit For
                    Next X
                End If

                ' Index is the index value next highest to max discharge (end). So x may be > Pts which would
                ' cause a program abort.
                If X > PondPts Then X = PondPts
                ' interpolate
                DS2 = Dis(X, Rn(HNo)) - Dis(X - 1, Rn(HNo))
                If DS2 = 0 And Qpk(HNo, FIndex) = 0 Then ' Avoid divide by zero. This can happen if Known-Q ends on a zero and hydrograph never reaches above Dis value
                    DS2 = Acst(X, Rn(HNo)) - Acst(X - 1, Rn(HNo))
                    DEle = Ele(X, Rn(HNo)) - Ele(X - 1, Rn(HNo))
                    Mel(HNo, FIndex) = DEle * (Mstor(HNo, FIndex) - Acst(X - 1, Rn(HNo))) / DS2 + Ele(X - 1, Rn(HNo))
                Else
                    DEle = Ele(X, Rn(HNo)) - Ele(X - 1, Rn(HNo))
                    Mel(HNo, FIndex) = DEle * (Qpk(HNo, FIndex) - Dis(X - 1, Rn(HNo))) / DS2 + Ele(X - 1, Rn(HNo))
                End If

                MaxRiser(HNo, FIndex) = RiserHG(X, Rn(HNo))
                ' If the riser grade at the bracket top lies above the peak elevation, the one
                ' below is used.
                If MaxRiser(HNo, FIndex) > Mel(HNo, FIndex) And X > 0 Then ' Fixed a bug. 4/16/08
                    MaxRiser(HNo, FIndex) = RiserHG(X - 1, Rn(HNo))

                End If
                ' Added 2-24-14
                Vol(HNo, FIndex) = 0
                ' Outflow volume is the sum of Q times dt over all steps.
                For X = 0 To Pts - 1
                    Vol(HNo, FIndex) = Vol(HNo, FIndex) + Hyd(X, HNo, FIndex) * Dur * 60
                Next X
                ' end add
                Call CalcCenterOfMass(HNo)
                ComputeElvTime(HNo, FIndex)
                If PondConnect(HNo) = False Then
                    If ExfilRate(Rn(HNo)) > 0 Then
                        ' Takes exfiltration back out of the outflow. Peak, time to peak and
                        ' volume are then recounted from the reduced hydrograph.
                        RemoveExfil(FIndex)
                        If ExtractExfilOutflow(Rn(HNo)) Then
                            ' Recalculate volume and center of mass
                            Vol(HNo, FIndex) = 0 : Qpk(HNo, FIndex) = 0 : Tpk(HNo, FIndex) = 0
                            For X = 0 To Pts - 1
                                Vol(HNo, FIndex) = Vol(HNo, FIndex) + Hyd(X, HNo, FIndex) * Dur * 60
                                If Hyd(X, HNo, FIndex) > Qpk(HNo, FIndex) Then
                                    Qpk(HNo, FIndex) = Hyd(X, HNo, FIndex)
                                    Tpk(HNo, FIndex) = X * Dur
                                End If
                            Next X
                            CalcCenterOfMass(HNo)
                        End If
                    End If
                End If

            Else 'End of Activep
                Mstor(HNo, FIndex) = 0 ' This should speed things up when doing uncertainty analysis
                Mel(HNo, FIndex) = 0 ' or we could assign a zero in the AddDataRows sub!
                Qpk(HNo, FIndex) = 0
                For X = 0 To Pts
                    Hyd(X, HNo, FIndex) = 0
                    InH(X, HNo, FIndex) = 0
                    IEvT(X, HNo, FIndex) = 0
                Next X
                Vol(HNo, FIndex) = 0
                Tpk(HNo, FIndex) = 0

                CenterOfMass(HNo, FIndex, 0) = 0
                CenterOfMass(HNo, FIndex, 1) = 0
            End If 'End of Active

        Next FIndex

    End Sub

    ''' <summary>
    ''' Routes this step's upper pond outflow, plus InflowB, through the lower pond by the same
    ''' storage indication. Lower pond storage is measured from its first point. The resulting lower
    ''' pond level becomes the upper pond's tailwater.
    ''' </summary>
    Public Sub InterConnect()
        Dim DS2 As Single, DXV As Single, R As Single, SDXV As Single, DEle As Single

        Dim S1 As Single, S2M As Single, S2 As Single, AStor As Single, AStorM As Single
        Dim Ele2 As Single
        Dim J As Integer, K As Integer

        S1 = 0 : S2M = 0 : R = 0 : DXV = 0 : DS2 = 0 : SDXV = 0 : DEle = 0
        S2 = Hyd(X - 1, HNo, FIndex) + Hyd(X, HNo, FIndex)
        If InflowB(HNo) > 0 Then S2 = S2 + Hyd(X - 1, InflowB(HNo), FIndex) + Hyd(X, InflowB(HNo), FIndex)

        InterS2 = S2 + Backcheck ' remember that S2M corresponds to S1 !
        If InterS2 < 0 Then InterS2 = 0

        ' Find bounds of constant
        For J = 1 To PondPts
            AStor = Acst(J, LowerRn(HNo)) - Acst(0, LowerRn(HNo))
            AStorM = Acst(J - 1, LowerRn(HNo)) - Acst(0, LowerRn(HNo))
            S1 = 2 * AStor / (Dur * 60) + Dis(J, LowerRn(HNo))
            S2M = 2 * AStorM / (Dur * 60) + Dis(J - 1, LowerRn(HNo))
            ' No bracket means the lower pond overtops. NoSolution makes ComputePondRoute stop.
            If S1 >= InterS2 Then Exit For ' watch this!
        Next J

        If J > PondPts Then
            Msg = "No solution to Hydrograph" & Str(HNo) & ", " & GetReturnPeriod(FIndex) & "-yr return period. Check lower pond data. Storage or discharge may be insufficient."
            MessageBox.Show(Msg, "Interconnected Pond Calculation", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            NoSolution = True
            BatchRun = False
            Tpk(HNo, FIndex) = 0
            Qpk(HNo, FIndex) = 0
            For Y = 0 To Pts
                Hyd(Y, HNo, FIndex) = 0
                Hyd(Y, 0, FIndex) = 0
            Next Y
            'Code above corrects everything of this hydrograph
            Exit Sub
        End If
        DXV = Dis(J, LowerRn(HNo)) - Dis(J - 1, LowerRn(HNo))
        DS2 = S1 - S2M
        If DS2 <= 0 Then R = 0 Else R = DXV / DS2
        SDXV = Dis(J - 1, LowerRn(HNo)) + R * (InterS2 - S2M)
        If SDXV < 0.001 Then SDXV = 0

        Backcheck = InterS2 - 2 * SDXV
        If SDXV > 0 Then
            ' Find bounds to interpolate best elevation
            For K = 1 To PondPts
                If Dis(K, LowerRn(HNo)) >= SDXV Then Exit For
            Next K
            If K > PondPts Then K = PondPts
            DS2 = Dis(K, LowerRn(HNo)) - Dis(K - 1, LowerRn(HNo))
            If DS2 = 0 And SDXV = 0 Then ' Avoid divide by zero. This can happen if Known-Q ends on a zero and hydrograph never reaches abvoe Dis value
                DS2 = Acst(K, LowerRn(HNo)) - Acst(K - 1, LowerRn(HNo))
                DEle = Ele(K, LowerRn(HNo)) - Ele(K - 1, LowerRn(HNo))
                Ele2 = DEle * (Mstor(HNo, FIndex) - Acst(K - 1, LowerRn(HNo))) / DS2 + Ele(K - 1, LowerRn(HNo))
            Else
                DEle = Ele(K, LowerRn(HNo)) - Ele(K - 1, LowerRn(HNo))
                Ele2 = DEle * (SDXV - Dis(K - 1, LowerRn(HNo))) / DS2 + Ele(K - 1, LowerRn(HNo))
            End If
            If Ele2 < 0 Then Ele2 = 0 ' redundant
        Else
            Ele2 = 0
        End If

        ' The discharge table is rebuilt only when the tailwater moves by 0.001 ft or more. This
        ' rebuild moves the module-level X.
        If Math.Abs(Ele2 - Tail(Rn(HNo))) >= 0.001 And SDXV > 0 Then
            Tail(Rn(HNo)) = Ele2 ' 1-29-15
            ComputeDischarge() ' I AM ASSUMING THIS IS NECESSARY
            ' Update: or else we get the lower pond ignoring the hi pond's tailwater correction for the rest of the run.
        Else
            Tail(Rn(HNo)) = Ele2 ' Temp fix 1-29-15
        End If
    End Sub
    ''' <summary>
    ''' Builds the stage time series in slot 0 of Hyd. Volout sums the inflow and Volin the routed
    ''' outflow, so Stor is net inflow plus starting storage. Dis here is a local elevation step and
    ''' hides the discharge table.
    ''' </summary>
    Public Sub ComputeElvTime(ByVal HydNo As Integer, ByVal FI As Integer)
        Dim Volout As Single, Volin As Single, Stor As Single, Dif As Single, Dis As Single
        Dim X As Integer, J As Integer

        Volout = 0
        Volin = 0
        For X = 0 To Pts - 1
            Hyd(X, 0, FI) = 0 'I have to do this or screw things up elsewhere! I wonder why
            Volout = Volout + Hyd(X, InflowA(HydNo), FI) * Dur * 60
            Volin = Volin + Hyd(X, HydNo, FI) * Dur * 60
            Stor = Volout - Volin + Acst(StartElev(HydNo), Rn(HydNo))
            For J = 1 To PondPts
                If Acst(J, Rn(HydNo)) >= Stor Then Exit For
            Next J
            If J > PondPts Then J = PondPts
            Dif = Acst(J, Rn(HydNo)) - Acst(J - 1, Rn(HydNo))
            Dis = Ele(J, Rn(HydNo)) - Ele(J - 1, Rn(HydNo))
            If Dif > 0 Then
                Hyd(X, 0, FI) = Dis * (Stor - Acst(J - 1, Rn(HydNo))) / Dif + Ele(J - 1, Rn(HydNo))
            Else
                Hyd(X, 0, FI) = Ele(J, Rn(HydNo))
            End If
            ' Mel is only raised here, never lowered.
            If Hyd(X, 0, FI) > Mel(HydNo, FI) Then Mel(HydNo, FI) = Hyd(X, 0, FI)
        Next X
        Hyd(0, 0, FI) = Ele(MainMod.StartElev(HydNo), Rn(HydNo)) ' Makes upper left of chart look better
    End Sub
    ''' <summary>
    ''' For each time step, finds the stage that gives the routed outflow on the Dis curve, then
    ''' reads exfiltration at that stage. It records the value in HExfil and subtracts it only when
    ''' ExtractExfilOutflow is set.
    ''' </summary>
    Public Sub RemoveExfil(ByVal FRIndex As Integer)

        Dim Zn As Single, Oz As Single, x3 As Single, y3 As Single, x4 As Single
        Dim Watch As Single, C2 As Single
        Dim H4 As Integer, J As Integer

        ' FRIndex was Index is the formally matching index before port
        ' Below is not your run-of-the-mill interpolation formula.
        ' instead of finding the best elevation, we are finding the 
        ' best discharge along the Stage/Q curve.

        ' HExfil array has been dimensioned, modified to include a second dimension for Index, and initialized in the
        ' RouteHydrograph module using CalcExfil. It keeps account of how many acre feet of water have been lost from
        ' the pond over time.

        For X = 0 To Pts
            HExfil(X, FRIndex) = 0
        Next X

        H4 = Rn(HNo)

        For X = 0 To Pts

            Oz = Hyd(X, HNo, FRIndex)
            For J = 1 To PondPts
                If Dis(J, H4) >= Oz Then Exit For
            Next J
            If J > PondPts Then J = PondPts

            Zn = Dis(J, H4) - Dis(J - 1, H4)
            x3 = Stag(J, H4) - Stag(J - 1, H4)
            y3 = Oz - Dis(J - 1, H4)
            If Zn > 0 Then x4 = x3 / Zn * y3 Else x4 = 0
            'Interpolation of the volume is done below
            Watch = Stag(J - 1, H4) + x4
            For J = 1 To PondPts
                If Stag(J, H4) > Watch Then Exit For
                'Watch it with sub Ele1. It doesn't always perform well.
            Next J
            If J > PondPts Then J = PondPts
            x3 = Stag(J, H4) - Stag(J - 1, H4)
            Zn = QExfil(J, H4) - QExfil(J - 1, H4)
            x4 = Watch - Stag(J - 1, H4)
            If x3 > 0 Then y3 = x4 * (Zn / x3) Else y3 = 0
            C2 = QExfil(J - 1, H4) + y3
            ' Exfiltration is never taken as negative.
            If C2 < 0 Then C2 = 0
            If ExtractExfilOutflow(Rn(HNo)) Then Hyd(X, HNo, FRIndex) = Hyd(X, HNo, FRIndex) - C2
            HExfil(X, FRIndex) = C2
        Next X
    End Sub
    ' Second removeexfil sub for use with PondConectP
    Public Sub RemoveExfilInter()

        Dim Zn As Single, Oz As Single, x3 As Single, y3 As Single, x4 As Single
        Dim Watch As Single, C2 As Single
        Dim H4 As Integer, J As Integer

        ' Code below takes the well-known code above and revises it for adaptation here.

        H4 = Rn(HNo)

        Oz = Hyd(X, HNo, FIndex)
        For J = 1 To PondPts
            If Dis(J, H4) >= Oz Then Exit For
        Next J
        If J > PondPts Then J = PondPts

        Zn = Dis(J, H4) - Dis(J - 1, H4)
        x3 = Stag(J, H4) - Stag(J - 1, H4)
        y3 = Oz - Dis(J - 1, H4)
        If Zn > 0 Then x4 = x3 / Zn * y3 Else x4 = 0
        'Interpolation of the volume is done below
        Watch = Stag(J - 1, H4) + x4
        For J = 1 To PondPts
            If Stag(J, H4) > Watch Then Exit For
            'Watch it with sub Ele1. It doesn't always perform well.
        Next J
        If J > PondPts Then J = PondPts
        x3 = Stag(J, H4) - Stag(J - 1, H4)
        Zn = QExfil(J, H4) - QExfil(J - 1, H4)
        x4 = Watch - Stag(J - 1, H4)
        If x3 > 0 Then y3 = x4 * (Zn / x3) Else y3 = 0
        C2 = QExfil(J - 1, H4) + y3
        If C2 < 0 Then C2 = 0

        Hyd(X, HNo, FIndex) = Hyd(X, HNo, FIndex) - C2
    End Sub

    ''' <summary>
    ''' Five-point moving average applied only after the time to peak, so the rising limb and peak
    ''' time stay. Indices at or below zero add nothing but the divisor stays 5. Points after Pts -
    ''' Ns stay at zero.
    ''' </summary>
    Sub Smooth(HNo, X)
        Dim I As Integer
        Dim Ns As Integer ' number of smoothing points minus one to be averaged on either side of the central elemental point
        Ns = 2
        Dim Qs As Single, QTemp(Pts) As Single ' Temp vector
        QTemp(0) = Hyd(0, HNo, X)
        QTemp(1) = Hyd(1, HNo, X)

        If ActiveP(X) = False Then Exit Sub

        ' line below inserted 2-7-13 34
        Qpk(HNo, X) = 0
        Tpk(HNo, X) = 0
        For Y = 0 To Pts - 1
            If Hyd(Y, HNo, X) > Qpk(HNo, X) Then
                Qpk(HNo, X) = Hyd(Y, HNo, X)
                Tpk(HNo, X) = Y * Dur
            End If
        Next Y

        For Y = 0 To Pts - Ns
            If Y * Dur > Tpk(HNo, X) Then
                Qs = 0
                For I = Y - Ns To Y + Ns
                    If I > 0 Then Qs = Qs + Hyd(I, HNo, X)
                Next I
                Qs = Qs / (Ns * 2 + 1)
                QTemp(Y) = Qs
            Else
                QTemp(Y) = Hyd(Y, HNo, X)
            End If
        Next Y

        Qpk(HNo, X) = 0
        For Y = 0 To Pts
            Hyd(Y, HNo, X) = QTemp(Y)
            ' find max
            If QTemp(Y) > Qpk(HNo, X) Then Qpk(HNo, X) = QTemp(Y)
        Next Y

    End Sub
    ''' <summary>
    ''' Routes the smoothed upper pond outflow through the lower pond. Rn and the inflow hydrograph
    ''' are swapped in, and the upper pond results are saved to In* arrays before routing overwrites
    ''' Hyd. The inflow, Rn and PondConnect are all restored afterwards.
    ''' </summary>
    Public Sub ComputeConnectedRoute()
        ReDim Qtemp(Pts, Idf)
        RNBak = Rn(HNo)
        Rn(HNo) = LowerRn(HNo)
        For X = 1 To Idf
            InMEL(HNo, X) = Mel(HNo, X)
            InMSTOR(HNo, X) = Mstor(HNo, X)
            Call Smooth(HNo, X)
            InQPK(HNo, X) = Qpk(HNo, X)
            For Y = 0 To Pts
                Qtemp(Y, X) = Hyd(Y, InflowA(HNo), X)
                Hyd(Y, InflowA(HNo), X) = Hyd(Y, HNo, X)
                If InflowB(HNo) > 0 Then
                    Hyd(Y, InflowA(HNo), X) = Hyd(Y, InflowA(HNo), X) + Hyd(Y, InflowB(HNo), X)
                End If
                InH(Y, HNo, X) = Hyd(Y, HNo, X)
                IEvT(Y, HNo, X) = Hyd(Y, 0, X)
            Next Y
        Next X
        ' PondConnect off stops ComputePondRoute from calling InterConnect on this pass.
        PondConnect(HNo) = False
        Call ComputePondRoute(True)
        For X = 1 To Idf
            For Y = 0 To Pts
                Hyd(Y, InflowA(HNo), X) = Qtemp(Y, X) ' restores inow hydrograph
            Next Y
        Next X
        Rn(HNo) = RNBak
        PondConnect(HNo) = True

    End Sub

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
    ''' Drawdown time from each stage is the sum of storage increment over average outflow, in
    ''' seconds then hours. Example: 3600 cu ft at an average of 1 cfs adds 1 hour.
    ''' </summary>
    Sub ComputeDrawDown()
        Dim Zn As Single, Plusy As Single, Fifteen As Single, A As Single, Ar As Single = 0

        For X = 0 To PondPts
            DrawDnTm(X, Rno) = 0
        Next X
        Plusy = 0
        For X = 0 To PondPts
            ' Ar ends as the storage at the highest defined stage with no discharge, the volume
            ' that never drains.
            If Dis(X, Rno) <= 0 And Stag(X, Rno) > 0 Then Ar = Acst(X, Rno)
        Next X
        For X = 1 To PondPts
            If Stag(X, Rno) = 0 Then Exit For
            Zn = Acst(X, Rno) - Acst(X - 1, Rno)
            Zn = Zn + Plusy
            Fifteen = Dis(X, Rno) + Dis(X - 1, Rno)
            Fifteen = Fifteen * 0.5
            ' Intervals averaging below 0.005 * SIQFactor get no time. Their storage above Ar is
            ' carried into the next interval that does drain.
            If Fifteen >= 0.005 * MainMod.SIQFactor Then ' was 1.000001
                A = Zn / Fifteen
                Plusy = 0
            Else
                A = 0
                Plusy = Acst(X, Rno) - Ar
            End If
            DrawDnTm(X, Rno) = DrawDnTm(X - 1, Rno) + A
        Next X

        For X = 0 To PondPts
            DrawDnTm(X, Rno) = DrawDnTm(X, Rno) / 3600
        Next X
    End Sub

    ''' <summary>
    ''' Flow under a restrictor plate of opening height SHeight. Head goes to the middle of the
    ''' opening, or is Dtw from the caller when tailwater covers it. The circle area is the segment
    ''' up to the plate height.
    ''' </summary>
    Function RestrictorPlateQ(ByVal D As Integer, ByVal DWS As Single) As Single
        Dim Theta As Double, A As Single, SHeight As Single, QC As Single, HO As Single, L As Single
        SHeight = CSRP(D, Rno) - CSI(D, Rno) ' height of culvert downstream of the restriction

        If DWS >= SHeight Then
            HO = DWS - (SHeight * 0.5)
            If Tail(Rno) > CSI(D, Rno) + (SHeight * 0.5) Then HO = Dtw
        Else
            HO = DWS * 0.5
            If Tail(Rno) >= CSI(D, Rno) + DWS Then HO = Dtw
        End If
        ' Only negative head returns zero. Zero head still goes through the area calculation and
        ' yields zero flow.
        If HO < 0 Then
            Return 0
        Else
            If CSS(D, Rno) = CSR(D, Rno) Then
                For Theta = PI / 100 To 2 * PI Step PI / 100
                    L = CSS(D, Rno) * 0.5 * (1 - Cos(Theta * 0.5)) ' height of the flow from the bottom of the circle (full flow condition)
                    If L / InchesPerFt >= SHeight Then
                        ' Critical changes were made along the line below.
                        A = CSS(D, Rno) ^ 2 * 0.125 * (Theta - Sin(Theta)) / InchesPerFt ^ 2
                        Exit For
                    End If
                Next Theta
            Else 'Box
                A = CSS(D, Rno) * DWS / InchesPerFt
                If DWS >= SHeight Then A = CSS(D, Rno) / InchesPerFt * SHeight
            End If

            ' The code below is directly from Sheet 7 of 7 in original workbook
            QC = CSC(D, Rno) * A * (2 * g * HO) ^ 0.5 * CSN(D, Rno)
            If QC < 0 Then QC = 0
            Return QC
        End If
    End Function
    ''' <summary>
    ''' Riser with a sloped crest from WSEL up to WSELUp over length WSEX. A zero slope is a level
    ''' crest on perimeter 2 (SHeight + SLength). Above WSELUp the flow is capped by an orifice at
    ''' mid-slope.
    ''' </summary>
    Private Sub SlopedWeirQ(ByVal D)
        Dim HD As Single, Angle As Double, SHeight As Single, SLength As Single, DH As Single, Hin As Single
        Dim QTrouble As Single, WSLSubHgt As Single, SubHgtChk As Single

        ' Code Below is bulkier than it really should be. It is laid out this way simply as an extension of MultiStage sub

        HD = WSELUp(D, Rno) - WSEL(D, Rno)
        DH = Ele(X, Rno) - WSEL(D, Rno)
        SHeight = WSL(D, Rno)
        SLength = WSEX(D, Rno)
        If DH < 0 Then DH = 0
        ' The flow through segment of the weir
        Angle = Atan(HD / WSEX(D, Rno))
        If Angle = 0 Then ' horizontal (no sloped section) c(2(b1 + b2))(d - b. Note- d here is height of tank outlet (SHeight)
            QWeir(X, D, Rno) = 0.67 * WSClog(D, Rno) * WSC(D, Rno) * (2 * SHeight + 2 * SLength) * Sqrt(2 * g) * DH ^ 1.5
        Else
            If DH < HD Then
                SubHgtChk = 0.67 * WSClog(D, Rno) * WSC(D, Rno) * SHeight * Sqrt(2 * g) * DH ^ 1.5
                QTrouble = 0.267 * WSClog(D, Rno) * WSC(D, Rno) * Sqrt(2 * g) * DH / Tan(Angle) * DH ^ 1.5
                QWeir(X, D, Rno) = 2 * QTrouble + SubHgtChk
                WeirRegime(X, D, Rno) = ""
            Else
                SubHgtChk = 0.67 * WSClog(D, Rno) * WSC(D, Rno) * SHeight * Sqrt(2 * g) * DH ^ 1.5
                QTrouble = 0.267 * WSClog(D, Rno) * WSC(D, Rno) * Sqrt(2 * g) * SLength * Cos(Angle) * (((DH ^ 2.5) - ((DH - HD) ^ 2.5)) / HD)
                WSLSubHgt = 0.67 * WSClog(D, Rno) * WSC(D, Rno) * SHeight * Sqrt(2 * g) * (Ele(X, Rno) - WSELUp(D, Rno)) ^ 1.5
                QWeir(X, D, Rno) = 2 * QTrouble + SubHgtChk + WSLSubHgt
                WeirRegime(X, D, Rno) = "s"
                'orifice flow
                Hin = Ele(X, Rno) - WSELUp(D, Rno) + 0.5 * HD
                QInlet = DefaultOrificeCoeff * (SHeight * SLength) * Sqrt(2 * g * Hin)
                If QInlet < QWeir(X, D, Rno) Then
                    QWeir(X, D, Rno) = QInlet
                    WeirRegime(X, D, Rno) = "ic"
                End If
            End If
        End If

    End Sub

    Function GetFSPStage(ByVal fspvol As Single, ByVal PndNo As Integer) As Single
        Dim Zn As Single, Zn2 As Single

        ' +++ Find the flood storage allowance stage +++
        ' Flawless run 4/25/03 Q=996
        If fspvol > 0 Then
            For X = 1 To PondPts
                If Acst(X, PndNo) > fspvol Then Exit For
            Next X
            If X > PondPts Then X = PondPts
            Zn = Acst(X, PndNo) - Acst(X - 1, PndNo)
            Zn2 = Ele(X, PndNo) - Ele(X - 1, PndNo)
            If Zn > 0 Then
                GetFSPStage = Zn2 * (fspvol - Acst(X - 1, PndNo)) / Zn + Ele(X - 1, PndNo)
            Else
                GetFSPStage = Ele(X, PndNo)
            End If
            ' Returns depth above the pond bottom, not elevation. Zero or negative volume returns
            ' 0. The loop uses the module-level X.
            GetFSPStage = GetFSPStage - Ele(0, PndNo) ' reduce top elv of pond to flood depth
        Else
            GetFSPStage = 0
        End If

    End Function
    ''' <summary>
    ''' Interpolates drawdown hours at a stage from DrawDnTm, so ComputeDrawDown must run first. It
    ''' uses the module-level X.
    ''' </summary>
    Function GetDrainTime(ByVal stageT As Single, ByVal PndNo As Integer) As Single
        Dim Zn As Single, Zn2 As Single
        ' Shorten 1-day and 4-day run by having this routine do the time infill
        For X = 1 To PondPts
            If Stag(X, PndNo) > stageT Then Exit For
        Next X
        If X > PondPts Then X = PondPts
        Zn = Stag(X, PndNo) - Stag(X - 1, PndNo)
        Zn2 = DrawDnTm(X, PndNo) - DrawDnTm(X - 1, PndNo)
        If Zn > 0 Then
            Return Zn2 * (stageT - Stag(X - 1, PndNo)) / Zn + DrawDnTm(X - 1, PndNo)
        Else
            Return DrawDnTm(X, PndNo)
        End If
    End Function
End Module
