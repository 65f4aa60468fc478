' Computes open-channel and culvert hydraulics for the channel selected by the shared index ChNo.
' Geometry is read from shared arrays, and results are written into slot 0 of arrays such as
' ChArea, ChQ and ChYc. ComputeChannel is the entry point: depending on ChMethod it finds
' discharge from a depth or depth from a discharge with Manning's equation, may first size the
' section through DesignMe, and then calls ChCritical. Each Manning evaluation goes through
' ComputeArea, which overwrites slot 0 of ChArea, ChWp and ChTopWid. ComputeChCoords builds the
' StaEl station-elevation points that ComputeArea reads for user-defined sections. Errors show a
' message box and set ErrorCalcStop.
Imports System.Windows

Module Channel


    ''' <summary>
    ''' Maps the ChType codes 1 to 9 to display names; any other code returns an empty string.
    ''' </summary>
    Function GetChShape(C As Integer) As String

        Dim Ans As String = ""

        Select Case C

            Case 1
                Ans = "Rectangular"
            Case 2
                Ans = "Trapezoidal"
            Case 3
                Ans = "Triangular"
            Case 4
                Ans = "User-defined"
            Case 5
                Ans = "Parabolic"
            Case 6
                Ans = "Circular Pipe"
            Case 7
                Ans = "Rectangular Pipe"
            Case 8
                Ans = "Elliptical Pipe"
            Case 9
                Ans = "Arch Pipe"

        End Select

        Return Ans

    End Function

    ''' <summary>
    ''' Fills slot 0 of the result arrays for channel ChNo. ChMethod 0 and 2 take a depth (the D
    ''' argument, or ChKnownD for 2) and compute discharge. ChMethod 1 and 3 take ChQ as given and
    ''' search for normal depth, and 1 first sizes a section that has no dimensions yet. Manning
    ''' discharge is ManningEquationConstant·A·(A/P)^0.667·√S / n, with S = ChSlinv × 0.01, so a
    ''' ChSlinv of 0.5 becomes 0.005.
    ''' </summary>
    Sub ComputeChannel(D As Single)
        Dim A0 As Single 'static ch area
        Dim P0 As Single 'STATIC CHANNEL WETTED PERI
        Dim B0 As Single 'STATIC CH TOP WIDTH
        Dim SS, DepWid As Single
        'set first entries in arrays
        ChDepth(ChNo, Int(0)) = 0.0!
        ' These resets, together with the ChDepth reset just before them, mean a depth search that
        ' never succeeds leaves ChDepth at zero. The failure check in Case 1, 3 relies on that
        ' zero.
        ChArea(ChNo, Int(0)) = 0.0!
        ChVel(ChNo, 0) = 0.0!
        ChWp(ChNo, Int(0)) = 0.0!
        ChYc(ChNo, Int(0)) = 0.0!
        ChTopWid(ChNo, 0) = 0.0!
        ChEGL(ChNo, 0) = 0.0!
        Shear(ChNo, 0) = 0.0!

        Select Case ChMethod(ChNo)
            Case 0 'computed ch flow (stage known)

                ComputeArea(D)
                ' For user-defined sections, ComputeArea only accumulates CompNV, the sum of
                ' wetted segment length × n^1.5. Dividing that sum by the total wetted perimeter
                ' and raising it to 0.667 gives the composite n used below, which is also copied
                ' to ChCNV.
                If ChType(ChNo) = 4 Then
                    ChNvc(ChNo) = Math.Pow((CompNV(ChNo) / ChWp(ChNo, 0)), 0.667)
                    ChCNV(ChNo, 0) = ChNvc(ChNo)
                End If
                SS = ManningEquationConstant * ChArea(ChNo, 0) * Math.Pow((ChArea(ChNo, 0) / ChWp(ChNo, 0)), 0.667)
                SS *= Math.Pow((ChSlinv(ChNo) * 0.01), 0.5)
                SS /= ChNvc(ChNo)
                ChQ(ChNo, 0) = SS
                ChDepth(ChNo, 0) = D
                ChVel(ChNo, 0) = ChQ(ChNo, 0) / ChArea(ChNo, 0)
                ' Energy grade is depth plus velocity head v²/2g; shear is UnitWeightWater × depth
                ' × slope, using the flow depth as the length.
                ChEGL(ChNo, 0) = ChDepth(ChNo, 0) + (Math.Pow(ChVel(ChNo, 0), 2)) / (2 * Gravity)
                Shear(ChNo, 0) = UnitWeightWater * ChDepth(ChNo, 0) * ChSlinv(ChNo) * 0.01
                ' ChCritical calls ComputeArea repeatedly and leaves the slot-0 geometry at the
                ' critical depth. The normal-depth area, perimeter and top width are therefore
                ' saved here and restored after it.
                A0 = ChArea(ChNo, 0)
                P0 = ChWp(ChNo, 0)
                B0 = ChTopWid(ChNo, 0)
                'compute critical depth
                ChCritical()
                ChArea(ChNo, 0) = A0
                ChWp(ChNo, 0) = P0
                ChTopWid(ChNo, 0) = B0
            Case 1, 3 'computed depth (discharge known)

                ' Design mode sizes the section only while its width, or its diameter for circular
                ' pipes, is still zero, so a size the user entered is kept; types 3 and 4 are
                ' never sized.
                If ChMethod(ChNo) = 1 Then 'compute design
                    Select Case ChType(ChNo)
                        Case 1, 2, 5, 7, 8, 9 'TRAP And RECT, PARAB
                            If ChBWidth(ChNo) = 0 Then DesignMe(ChQ(ChNo, 0))
                        Case 6
                            If ChDepthDia(ChNo) = 0 Then DesignMe(ChQ(ChNo, 0))
                    End Select

                End If

                ' Critical depth is found before the depth search so that the search's last
                ' ComputeArea call is the one at the accepted depth. Running ChCritical afterwards
                ' would leave the slot-0 geometry at critical depth instead.
                ChCritical()
                Dim mystep As Single = 0.01
                Select Case ChType(ChNo)
                    Case 1, 2, 3, 4, 5
                        ' Open-channel types store total depth in base units, while pipe types
                        ' store rise or diameter in the smaller unit, hence the division by
                        ' InchesPerFt.
                        DepWid = ChDepthDia(ChNo)
                    Case 6, 7, 8, 9
                        DepWid = ChDepthDia(ChNo) / InchesPerFt
                End Select


                ' This is a linear scan in 0.01 steps up to full depth. The first depth whose
                ' Manning discharge reaches ChQ is accepted, so the result is rounded up to the
                ' step. D is the ByVal argument reused as the loop variable. After a full loop it
                ' ends one step past DepWid; for example, with DepWid 2 it stops near 2.01.
                For D = mystep To DepWid + 0.001 Step mystep
                    ComputeArea(D)
                    If ChType(ChNo) = 4 Then
                        ChNvc(ChNo) = Math.Pow((CompNV(ChNo) / ChWp(ChNo, 0)), 0.667)
                        ChCNV(ChNo, 0) = ChNvc(ChNo)
                    End If
                    SS = ManningEquationConstant * ChArea(ChNo, 0) * Math.Pow((ChArea(ChNo, 0) / ChWp(ChNo, 0)), 0.667)
                    SS *= Math.Pow((ChSlinv(ChNo) * 0.01), 0.5)
                    SS /= ChNvc(ChNo)
                    If SS >= ChQ(ChNo, 0) Then
                        ChDepth(ChNo, 0) = D
                        ChVel(ChNo, 0) = ChQ(ChNo, 0) / ChArea(ChNo, 0)
                        ChEGL(ChNo, 0) = ChDepth(ChNo, 0) + (Math.Pow(ChVel(ChNo, 0), 2)) / (2 * Gravity)
                        Shear(ChNo, 0) = UnitWeightWater * ChDepth(ChNo, 0) * ChSlinv(ChNo) * 0.01
                        Exit For
                    End If
                Next

                ' There are two failure cases. In the first, the accepted depth lies above full
                ' depth, which the 0.001 margin or rounding allows. In the second, no depth was
                ' found: ChDepth is still zero from the reset and D has run past DepWid. Both show
                ' a message and set ErrorCalcStop.
                If ChDepth(ChNo, 0) > DepWid Then 'check against ch width or Diam
                    'exceeded channel width or diameter , do message
                    Select Case ChType(ChNo)
                        Case 1, 2, 3, 4, 5
                            Msg = "Total depth exceeded. Try smaller Q or larger Total Depth."
                        Case 6
                            Msg = "Computed depth exceeded the pipe Diameter. Try smaller Q or larger pipe size."
                        Case 7, 8, 9
                            Msg = "Computed depth exceeded the pipe Rise. Try smaller Q or larger pipe size."
                    End Select
                    'message exceeded ch width
                    MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    'show grid, don't draw profile
                    ErrorCalcStop = True
                ElseIf ChDepth(ChNo, 0) = 0.0 And D > DepWid Then
                    'exceeded channel width or diameter , do message
                    Select Case ChType(ChNo)
                        Case 1, 2, 3, 4, 5
                            Msg = "Total depth exceeded. Try smaller Q or larger Total Depth."
                        Case 6
                            Msg = "Computed depth exceeded the pipe Diameter. Try smaller Q or larger pipe size."
                        Case 7, 8, 9
                            Msg = "Computed depth exceeded the pipe Rise. Try smaller Q or larger pipe size."
                    End Select
                    'message exceeded ch width
                    MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    'show grid, don't draw profile
                    ErrorCalcStop = True
                Else
                    'OK
                End If

            ' Works the same way as Case 0, except that the depth comes from ChKnownD instead of
            ' the D argument.
            Case 2 'known depth
                Select Case ChType(ChNo)
                    Case 1, 2, 3, 4, 5
                        DepWid = ChDepthDia(ChNo)
                    Case 6, 7, 8, 9
                        DepWid = ChDepthDia(ChNo) / InchesPerFt
                End Select
                D = ChKnownD(ChNo)
                ComputeArea(D)
                If ChType(ChNo) = 4 Then
                    ChNvc(ChNo) = Math.Pow((CompNV(ChNo) / ChWp(ChNo, 0)), 0.667)
                    ChCNV(ChNo, 0) = ChNvc(ChNo)
                End If
                SS = ManningEquationConstant * ChArea(ChNo, 0) * Math.Pow((ChArea(ChNo, 0) / ChWp(ChNo, 0)), 0.667)
                SS *= Math.Pow((ChSlinv(ChNo) * 0.01), 0.5)
                SS /= ChNvc(ChNo)
                ChQ(ChNo, 0) = SS
                ChDepth(ChNo, 0) = D
                ChVel(ChNo, 0) = ChQ(ChNo, 0) / ChArea(ChNo, 0)
                ChEGL(ChNo, 0) = ChDepth(ChNo, 0) + (Math.Pow(ChVel(ChNo, 0), 2)) / (2 * Gravity)
                Shear(ChNo, 0) = UnitWeightWater * ChDepth(ChNo, 0) * ChSlinv(ChNo) * 0.01
                A0 = ChArea(ChNo, 0)
                P0 = ChWp(ChNo, 0)
                B0 = ChTopWid(ChNo, 0)
                'compute critical depth
                ChCritical()
                ChArea(ChNo, 0) = A0
                ChWp(ChNo, 0) = P0
                ChTopWid(ChNo, 0) = B0

        End Select


    End Sub

    ''' <summary>
    ''' Sizes the current section for discharge Q by trial. Types 1, 2 and 5 widen the bottom width
    ''' from zero in steps of 0.1×SIFeetFactor, evaluating Manning at full depth ChDepthDia, and
    ''' stop once capacity reaches Q or after 3001 tries. The width found is therefore the first
    ''' step multiple that carries Q; for example, a need of 2.35 gives 2.4 when the step is 0.1.
    ''' Circular pipes round an estimated diameter to a size step. Types 7–9 widen the span at full
    ''' rise.
    ''' </summary>
    Private Sub DesignMe(Q As Single)
        Dim BW, AA, Q1, K, FF1, W, PipeSize As Single
        Dim n As Integer
        n = 0
        Select Case ChType(ChNo)
            Case 1, 2, 5 'rect, trap or parab
                FF1 = 0.1 * SIFeetFactor
                'iterate in FF1 (feet or meter) increments
                Do
                    BW += FF1
                    ChBWidth(ChNo) = BW 'set width
                    ComputeArea(ChDepthDia(ChNo))
                    n += 1
                    Q1 = ManningEquationConstant * ChArea(ChNo, 0) * Math.Pow((ChArea(ChNo, 0) / ChWp(ChNo, 0)), 0.667)
                    Q1 *= Math.Pow((ChSlinv(ChNo) * 0.01), 0.5)
                    Q1 /= ChNvc(ChNo)
                Loop Until Q1 >= Q Or n > 3000

                ' Open sections get new StaEl points for the new width; the pipe branches below do
                ' not rebuild them.
                ComputeChCoords()
            Case 6 'cpipe
                ' The initial diameter in base units comes from the full-pipe Manning relation
                ' solved for diameter: (Q·n·ManningPipeDiameter/√S)^0.375.
                W = Q * ChNvc(ChNo) * ManningPipeDiameter
                W /= Math.Pow((ChSlinv(ChNo) * 0.01), 0.5)
                W = Math.Pow(W, 0.375)
                ' Each pass rounds W to a size step stored in ChDepthDia and checks its full-flow
                ' capacity K = D^2.667·√S/(n·ManningPipeDiameter). If K is below Q, W grows by one
                ' smallest step and the pass repeats.
                Do
                    If GoMetric = True Then
                        PipeSize = W * 1000.0!
                        ' Metric sizes are in mm. Above 2550 they are truncated to a multiple of
                        ' 300, above 950 truncated to a multiple of 150, and above 150 rounded to
                        ' the nearest 75 (CInt rounds, Int truncates). For example, 1234 becomes
                        ' 1200 and 400 becomes 375.
                        If (PipeSize >= 2550.0!) Then
                            AA = Int(PipeSize / 300.0!)
                            AA *= 300.0!
                        ElseIf (PipeSize >= 950.0!) Then
                            AA = Int(PipeSize / 150.0!)
                            AA *= 150.0!
                        ElseIf (PipeSize >= 150.0!) Then
                            AA = CInt(PipeSize / 75.0!)
                            AA *= 75.0!
                        End If
                        ChDepthDia(ChNo) = AA
                        K = Math.Pow((AA / InchesPerFt), 2.667) * Math.Pow((ChSlinv(ChNo) * 0.01), 0.5) / (ChNvc(ChNo) * ManningPipeDiameter)
                        If K >= Q Then Exit Do
                        W += (75.0! / InchesPerFt)
                    Else
                        PipeSize = W * InchesPerFt
                        ' Imperial sizes are in inches. From 37.5 up they are truncated to a
                        ' multiple of 6, from 10.5 up rounded to the nearest 3, and below that
                        ' truncated to a multiple of 2. For example, 40 becomes 36, 22.8 becomes
                        ' 24 and 8.9 becomes 8.
                        If (PipeSize >= (5.0! * 7.5!)) Then
                            AA = Int(PipeSize / 6.0!)
                            AA *= 6.0!
                        ElseIf (PipeSize >= (1.0! * 10.5!)) Then
                            AA = CInt(PipeSize / 3)
                            AA *= 3.0!
                        Else
                            AA = Int(PipeSize / 2.0!)
                            AA *= 2.0!
                        End If
                        ChDepthDia(ChNo) = AA
                        K = Math.Pow((AA / InchesPerFt), 2.667) * Math.Pow((ChSlinv(ChNo) * 0.01), 0.5) / (ChNvc(ChNo) * ManningPipeDiameter)
                        If K >= Q Then Exit Do
                        ' W advances by 2 inches, so in the 6-inch band several passes can round
                        ' to the same size before it steps up.
                        W += (2.0! / InchesPerFt)
                    End If
                Loop

            ' Pipe types 7–9 keep the rise fixed and widen the span (ChBWidth, in the smaller
            ' unit) by 1 per try, evaluating Manning at full rise.
            Case 7, 8, 9
                FF1 = 1.0!
                Do
                    BW += FF1
                    ChBWidth(ChNo) = BW
                    ComputeArea(ChDepthDia(ChNo) / InchesPerFt)
                    n += 1
                    Q1 = ManningEquationConstant * ChArea(ChNo, 0) * Math.Pow((ChArea(ChNo, 0) / ChWp(ChNo, 0)), 0.667)
                    Q1 *= Math.Pow((ChSlinv(ChNo) * 0.01), 0.5)
                    Q1 /= ChNvc(ChNo)
                Loop Until Q1 >= Q Or n > 3000
        End Select
    End Sub

    ''' <summary>
    ''' Sets ChYc(ChNo, 0) from ChQ(ChNo, 0), so discharge must already be set. Elliptical and arch
    ''' pipes use their own routines. All other types scan depth upward in steps of 0.005 (metric)
    ''' or 0.01 until A³/T ≥ Q²/g, the critical-flow condition, and fall back to full depth if no
    ''' step qualifies. The scan overwrites slot 0 of ChArea, ChWp and ChTopWid.
    ''' </summary>
    Sub ChCritical()
        Dim A_, B_ As Single
        Dim CY As Single
        Dim DepWid As Single : Dim Dd As Single
        Dim TW As Single
        Select Case ChType(ChNo)
            Case 1, 2, 3, 4, 5
                DepWid = ChDepthDia(ChNo)
            Case 6, 7
                DepWid = ChDepthDia(ChNo) / InchesPerFt
            Case 8 'ellip
                DepWid = ChDepthDia(ChNo) / InchesPerFt
                TW = ChBWidth(ChNo) / InchesPerFt
                ' Elliptical pipes use a closed-form expression in Q²/g, rise and span, capped at
                ' the rise. ComputeArea always reports their top width as 0, which the A³/T scan
                ' below could not use.
                A_ = Math.Pow(ChQ(ChNo, 0), 2) / Gravity
                B_ = Math.Pow((A_ / Math.Pow(DepWid, 2)), 0.25)
                ChYc(ChNo, 0) = 0.84 * Math.Pow(TW, 0.22) * B_
                If ChYc(ChNo, 0) > DepWid Then ChYc(ChNo, 0) = DepWid
                Exit Sub
            Case 9 'archpipe 
                CriticalArch()
                Exit Sub
        End Select

        If GoMetric = True Then
            CY = 0.005
        Else
            CY = 0.01
        End If
        ' Example: a rectangle with b = 2 and Q = 8, with g taken as 32.2, gives Q²/g = 1.99. A³/T
        ' = 4d³ first reaches that at d = 0.80 (0.79 gives 1.97), so Yc = 0.80.
        For Dd = CY To DepWid + 0.001 Step CY
            ComputeArea(Dd)
            A_ = (Math.Pow(ChArea(ChNo, 0), 3) / ChTopWid(ChNo, 0))
            B_ = (Math.Pow(ChQ(ChNo, 0), 2) / Gravity)
            If A_ >= B_ Then
                ChYc(ChNo, 0) = Dd
                Exit Sub
            End If
        Next

        ChYc(ChNo, 0) = DepWid

    End Sub

    Private Sub CriticalArch()
        'OLD old type 9 Yc compute
        Dim DD As Single = ChDepthDia(ChNo) / InchesPerFt
        Dim T As Single = ChBWidth(ChNo) / InchesPerFt
        Dim Y As Single
        Dim A1 As Single = (Math.PI * T * DD * 2 * 0.25) * 0.5
        Dim B1 As Double = (Math.PI * (T + (DD * 2)) * 0.5) * 0.5
        Dim A, I, O As Single
        Dim Angle1 As Double
        Y = 100000.0F
        A = ChDepthDia(ChNo) / InchesPerFt * 2.0F
        T = ChBWidth(ChNo) / InchesPerFt
        Angle1 = Math.PI + 0.01 'just past angle of 180 deg (arch may not be wide)
        Do

            I = (A * 0.5) * (1 - System.Math.Cos(Angle1 * 0.5))
            I = I - A * 0.5
            O = Y
            ChArea(ChNo, 0) = T * A * 0.125 * (Angle1 - System.Math.Sin(Angle1))
            ChArea(ChNo, 0) = ChArea(ChNo, 0) - A1
            Y = I + (ChQ(ChNo, 0) * ChQ(ChNo, 0)) / (2.0! * Gravity * ChArea(ChNo, 0) * ChArea(ChNo, 0))
            ' Energy has started rising, so the previous step was the minimum. Requiring an angle
            ' beyond the first one stops the 100000 seed in Y from ending the loop on its first
            ' pass.
            If Y > O And Angle1 > (Math.PI + 0.01) Then Exit Do
            Angle1 += 0.01
        Loop Until Angle1 > 6.283

        ChYc(ChNo, 0) = I
        If ChYc(ChNo, 0) > DD Then ChYc(ChNo, 0) = DD
    End Sub


    ''' <summary>
    ''' Writes the area, wetted perimeter and top width of the current section at depth D into slot
    ''' 0 of ChArea, ChWp and ChTopWid. Inside, B is the wetted perimeter, T the top width, and P a
    ''' hydraulic radius A/B used only where a branch needs it. Pipe dimensions are divided by
    ''' InchesPerFt, while open-channel dimensions are used as stored. Elliptical and arch pipes
    ''' always report top width 0, and circular pipes only when full.
    ''' </summary>
    Sub ComputeArea(D As Single)
        Dim A, P, B As Single
        Dim Z1, Z2, Bo As Single
        Dim Tx, Ty, SD, SC, A1, Wsq, W, T, TW, Dc, T1 As Single
        Dim Dphi As Double
        Dim X1 As Integer
        'SD = Eq D Ellip
        'SC = HR Ellip
        'A1 = area ellip pipe sec
        'returns ChArea, ChWp, ChTopWid based on given D
        Select Case ChType(ChNo)
            Case 1 'rect
                Bo = ChBWidth(ChNo)
                A = Bo * D
                P = (Bo * D) / (Bo + 2.0! * D)
                B = 2.0! * D + Bo
                T = Bo
            Case 2 'trap
                Bo = ChBWidth(ChNo)
                Z1 = SideSlopeL(ChNo)
                Z2 = SideSlopeR(ChNo)
                ' Area is the rectangle over the bottom width plus a triangle of D²·z/2 on each
                ' side. Each sloped side has length D·√(z²+1).
                A = Math.Pow(D, 2) * Z1 * 0.5 + D * Bo + (Math.Pow(D, 2) * Z2 * 0.5)
                B = Math.Pow(Math.Pow((Z1 * D), 2) + Math.Pow(D, 2), 0.5) _
                    + Bo + Math.Pow(Math.Pow((Z2 * D), 2) + Math.Pow(D, 2), 0.5)
                P = A / B
                T = Z1 * D + Bo + Z2 * D
            Case 3 'tri
                Z1 = SideSlopeL(ChNo)
                Z2 = SideSlopeR(ChNo)
                A = Math.Pow(D, 2) * Z1 * 0.5 + (Math.Pow(D, 2) * Z2 * 0.5)
                B = Math.Pow(Math.Pow((Z1 * D), 2) + Math.Pow(D, 2), 0.5) _
                    + Math.Pow(Math.Pow((Z2 * D), 2) + Math.Pow(D, 2), 0.5)
                P = A / B
                T = D * (Z1 + Z2)
            Case 4 'user defined
                A = 0.0!
                T = 0.0!
                B = 0.0!
                CompNV(ChNo) = 0.0!
                ' DepK is the water-surface elevation. StaEl(i, 0) is the station and StaEl(i, 1)
                ' the elevation, and a point with both zero is skipped as unused. Each segment
                ' from point i−1 to point i adds its wet horizontal run L to T, its area
                ' L·(XS+F)/2 to A, its wetted slope length S to B, and S·n^1.5 to CompNV.
                Dim DepK As Single = D + ChInvEl(ChNo)
                Dim F, S, L, RS, XS, DA As Single
                Dim DS As Single
                'loop thru all defined stations to get channel properties
                For SharedIndex = 1 To MaxUserPts
                    If StaEl(SharedIndex, 0, ChNo) > 0.0! Or _
                    StaEl(SharedIndex, 1, ChNo) > 0.0! Then
                        If DepK > StaEl(SharedIndex, 1, ChNo) And SharedIndex > 1 Then
                            XS = (DepK - StaEl(SharedIndex, 1, ChNo)) 'L
                            ' The water is above point i but not above point i−1, so only the low
                            ' end of this falling segment is wet. DS is the dry horizontal run
                            ' from point i−1, found by similar triangles, and F = 0 at the
                            ' waterline. Example: points (0, 10) and (4, 6) with DepK = 8 give DS
                            ' = 2, L = 2, XS = 2, S = 2.83 and area 2.
                            If DepK <= StaEl(SharedIndex - 1, 1, ChNo) Then
                                DS = StaEl(SharedIndex, 0, ChNo) - StaEl(SharedIndex - 1, 0, ChNo)
                                DS *= StaEl(SharedIndex - 1, 1, ChNo) - DepK
                                DS /= Math.Abs(StaEl(SharedIndex, 1, ChNo) - StaEl(SharedIndex - 1, 1, ChNo))
                                F = 0.0!
                                L = StaEl(SharedIndex, 0, ChNo) - (StaEl(SharedIndex - 1, 0, ChNo) + DS)
                                S = Math.Pow(Math.Pow(L, 2) + Math.Pow(XS, 2), 0.5)
                                B += S
                            Else
                                ' Both ends are under water: F and XS are the depths at points i−1
                                ' and i over the full horizontal run.
                                F = DepK - StaEl(SharedIndex - 1, 1, ChNo)
                                L = StaEl(SharedIndex, 0, ChNo) - StaEl(SharedIndex - 1, 0, ChNo)
                                S = Math.Pow(Math.Pow(L, 2) + Math.Pow((XS - F), 2), 0.5)
                                B += S
                            End If
                            RS = (XS + F) * 0.5
                            DA = L * RS
                            A += DA
                            T += L
                            CompNV(ChNo) += (S * Math.Pow(ChUNvc(SharedIndex, ChNo), 1.5))
                        ElseIf DepK <= StaEl(SharedIndex, 1, ChNo) And SharedIndex > 1 And DepK > StaEl(SharedIndex - 1, 1, ChNo) Then
                            F = DepK - StaEl(SharedIndex - 1, 1, ChNo)
                            If DepK <= StaEl(SharedIndex, 1, ChNo) Then
                                DS = StaEl(SharedIndex, 0, ChNo) - StaEl(SharedIndex - 1, 0, ChNo)
                                DS *= StaEl(SharedIndex, 1, ChNo) - DepK
                                DS /= StaEl(SharedIndex, 1, ChNo) - StaEl(SharedIndex - 1, 1, ChNo)
                                XS = 0.0!
                                L = StaEl(SharedIndex, 0, ChNo) - DS - StaEl(SharedIndex - 1, 0, ChNo)
                                S = Math.Pow(Math.Pow(L, 2) + Math.Pow(F, 2), 0.5)
                                B += S
                            Else
                                XS = DepK - StaEl(SharedIndex, 1, ChNo)
                                L = StaEl(SharedIndex, 0, ChNo) - StaEl(SharedIndex - 1, 0, ChNo)
                                S = Math.Pow(Math.Pow(L, 2) + Math.Pow((XS - F), 2), 0.5)
                                B += S
                            End If
                            RS = (XS + F) * 0.5
                            DA = L * RS
                            A += DA
                            T += L
                            CompNV(ChNo) += S * Math.Pow(ChUNvc(SharedIndex, ChNo), 1.5)
                        End If
                    End If
                Next
            Case 5 'parabolic
                Bo = ChBWidth(ChNo)
                ' Wsq is the coefficient a of the bank curve z = a·x², chosen so that at half the
                ' width ChBWidth the curve reaches ChDepthDia. The top width at depth D is then
                ' 2·√(D/a).
                Wsq = 4.0! * ChDepthDia(ChNo) / Math.Pow(Bo, 2)
                T = 2.0! * Math.Sqrt(D / Wsq)
                A = 2 / 3 * T * D
                ' Area is two-thirds of top width × depth, and the wetted perimeter uses the
                ' approximation T + 8D²/(3T).
                B = T + 8 / 3 * Math.Pow(D, 2) / T
                P = 2 / 3 * D
            Case 6 'cpipe
                W = ChDepthDia(ChNo) / InchesPerFt
                If (D >= W) Then
                    A = W * W * 0.78525
                    T = 0.0!
                    B = W * Math.PI
                Else
                    ' Dc is the distance from the pipe centre down to the water surface, negative
                    ' when the pipe is more than half full. Tx is the half chord, and Dphi is the
                    ' central angle of the wetted arc. Example: W = 2 and D = 1 give Dc = 0, Dphi
                    ' = π, area π/2, top width 2 and perimeter π.
                    Dc = (W * 0.5) - D
                    Tx = (Math.Pow(Math.Pow(W * 0.5, 2) - (Dc * Dc), 0.5))
                    Dphi = 0.0
                    T1 = Dc
                    If T1 = 0.0! Then
                        Dphi = Math.PI
                    ElseIf T1 < 0.0! Then
                        Dc *= -1.0!
                        Dphi = Math.PI + 2.0 * Math.Atan(Dc / Tx)
                    Else
                        Dphi = 2.0 * Math.Atan(Tx / Dc)
                    End If
                    A = W * W * 0.125 * (Dphi - Math.Sin(Dphi))
                    T = 2.0! * Math.Sqrt(D * (W - D))
                    B = Dphi * 0.5 * W
                End If
            Case 7 'rect pipe
                'W is the Rise, Tx holds actual D for this cut
                W = ChDepthDia(ChNo) / InchesPerFt
                Tx = D
                ' Depth is clamped at the rise, so above the rise the area stays full and the top
                ' width stays equal to the span.
                If Tx > W Then Tx = W 'force depth to Rise
                Bo = ChBWidth(ChNo) / InchesPerFt
                A = Bo * Tx
                P = (Bo * Tx) / (Bo + 2.0! * Tx)
                B = 2.0! * Tx + Bo
                T = Bo
            Case 8 'ellip
                Ty = D
                W = ChDepthDia(ChNo) / InchesPerFt
                TW = ChBWidth(ChNo) / InchesPerFt
                ' A1 is the full ellipse area and SD an approximate perimeter, so SC = A1/SD is
                ' the full-section hydraulic radius.
                A1 = Math.PI / 4.0! * W * TW
                SD = Math.PI * (W + TW) / 2.0! 'Ellipse (Equivalent Circle)
                SC = A1 / SD
                If D >= W Then
                    A = A1
                    B = SD
                    T = 0.0!
                Else
                    A = W * TW / 4.0! * (Math.Acos(1.0! - (2.0! * Ty / W)) - (1.0! - 2.0! * Ty / W) * _
                    Math.Sqrt(4.0! * Ty / W - 4.0! * (Math.Pow(Ty, 2)) / (Math.Pow(W, 2))))
                    ' The partial hydraulic radius is SC times a factor looked up in 5% steps of
                    ' the rise, using the first X1 with X1·0.05·W ≥ Ty. Example: Ty = 0.27·W picks
                    ' X1 = 6. The wetted perimeter then follows as A/P.
                    For X1 = 1 To 20
                        If (X1 * 0.05 * W >= Ty) Then
                            P = HREllip(X1) * SC
                            Exit For
                        End If
                    Next
                    B = A / P
                    T = 0.0!
                End If
            Case 9 'archpipe
                Ty = D 'depth above Invert
                W = ChDepthDia(ChNo) / InchesPerFt 'Rise of arch
                TW = ChBWidth(ChNo) / InchesPerFt 'Span of arch
                ' The arch is modelled as the upper half of an ellipse with span TW and height
                ' twice the rise. A1 is the area of the lower half, which is removed from the
                ' ellipse segment area, and B1 is half the approximate ellipse perimeter.
                A1 = (Math.PI * TW * W * 2 * 0.25) * 0.5 'deduct area of pipe below invert
                Dim B1 As Double = (Math.PI * (TW + W * 2) * 0.5) * 0.5
                W *= 2.0!
                Ty = D
                If D >= (ChDepthDia(ChNo) / InchesPerFt) Then
                    A = A1
                    ' A full arch takes the half-ellipse area, and its perimeter is the curved
                    ' half plus the flat span along the invert.
                    B = (B1 + TW)
                    T = 0.0!
                Else
                    ' Ty is shifted by the rise so that it is measured from the bottom of the
                    ' doubled ellipse, as the segment formula and WpArch expect.
                    Ty = ChDepthDia(ChNo) / InchesPerFt + Ty
                    A = TW * W / 4.0! * (Math.Acos(1.0! - (2.0! * Ty / W)) - (1.0! - 2.0! * Ty / W) * _
                    Math.Sqrt(4.0! * Ty / W - 4.0! * (Math.Pow(Ty, 2)) / (Math.Pow(W, 2))))
                    A -= A1
                    B = WpArch(Ty)
                    T = 0.0!
                End If
        End Select
        ChArea(ChNo, 0) = A
        ChWp(ChNo, 0) = B
        ChTopWid(ChNo, 0) = T

    End Sub

    ''' <summary>
    ''' Returns the wetted perimeter of a partly full arch for h, the height above the bottom of the
    ''' doubled ellipse, which runs from the rise to twice the rise. Y is a mean radius built from
    ''' the rise and half the span, R is the central angle of the dry arc, and P = Y·(π − R) + span.
    ''' At h = rise, R = π and P is the span alone. At h = 2·rise, R = 0 and P = π·Y + span,
    ''' matching ComputeArea's full value.
    ''' </summary>
    Function WpArch(h As Single) As Single
        Dim P As Single
        Dim Y, W As Double
        Dim G As Single
        'H = depth above Invert
        Dim R As Double
        Dim Dd As Single = ChDepthDia(ChNo) / InchesPerFt
        Dim T As Single = ChBWidth(ChNo) / InchesPerFt
        Y = (Dd + (T * 0.5)) * 0.5
        W = Dd
        G = W * 2 - h
        R = 2 * Math.Acos((W - G) / W)
        P = Y * R
        P = Math.PI * Y - P
        P += T
        WpArch = P
    End Function

    ''' <summary>
    ''' Returns the factor for table positions 1 to 20 that ComputeArea uses for the elliptical
    ''' hydraulic radius; any other index gives 0.
    ''' </summary>
    Function HREllip(S As Integer) As Single
        Dim X As Single = 0
        Select Case S
            Case 1
                X = 0.111
            Case 2
                X = 0.214
            Case 3
                X = 0.324
            Case 4
                X = 0.434
            Case 5
                X = 0.543
            Case 6
                X = 0.647
            Case 7
                X = 0.745
            Case 8
                X = 0.835
            Case 9
                X = 0.919
            Case 10
                X = 1.0
            Case 11
                X = 1.071
            Case 12
                X = 1.136
            Case 13
                X = 1.19
            Case 14
                X = 1.235
            Case 15
                X = 1.271
            Case 16
                X = 1.291
            Case 17
                X = 1.294
            Case 18
                X = 1.265
            Case 19
                X = 1.192
            Case 20
                X = 1.0
        End Select
        HREllip = X
    End Function

    ''' <summary>
    ''' Rebuilds or validates StaEl, the station-elevation points of the current section. Types 1–3
    ''' get four points. User-defined data is checked, and ChInvEl and ChDepthDia are derived from
    ''' it. Parabolic sections get 40 sampled points.
    ''' </summary>
    Public Sub ComputeChCoords()
        Select Case ChType(ChNo)
            Case 1, 2, 3
                ' All points are cleared first so that leftovers from an earlier shape are not
                ' read as used points.
                For SharedIndex = 1 To MaxUserPts
                    StaEl(SharedIndex, 0, ChNo) = 0.0!
                    StaEl(SharedIndex, 1, ChNo) = 0.0!
                Next
                ' The points run left top, left toe, right toe, right top, with stations built
                ' from side slope × depth and the bottom width. Example: depth 2, slopes 2 and 3,
                ' width 4 and invert 100 give (0, 102), (4, 100), (8, 100) and (14, 102).
                StaEl(1, 0, ChNo) = 0.0!
                StaEl(1, 1, ChNo) = ChInvEl(ChNo) + ChDepthDia(ChNo)
                StaEl(2, 0, ChNo) = StaEl(1, 0, ChNo) + (ChDepthDia(ChNo) * SideSlopeL(ChNo))
                StaEl(2, 1, ChNo) = ChInvEl(ChNo)
                StaEl(3, 0, ChNo) = StaEl(2, 0, ChNo) + ChBWidth(ChNo)
                StaEl(3, 1, ChNo) = ChInvEl(ChNo)
                StaEl(4, 0, ChNo) = StaEl(3, 0, ChNo) + (ChDepthDia(ChNo) * SideSlopeR(ChNo))
                StaEl(4, 1, ChNo) = ChInvEl(ChNo) + ChDepthDia(ChNo)
            Case 4
                Dim vN As Single = 0.0!
                ' ChDepthDia first collects the highest elevation, and ChInvEl the lowest positive
                ' elevation, starting from 100000. Their difference then becomes the depth, and
                ' zero elevations are ignored when finding the invert.
                ChDepthDia(ChNo) = 0.0!
                ChInvEl(ChNo) = 100000.0!
                'loop thru all defined stations to get channel properties
                For SharedIndex = 1 To MaxUserPts
                    If StaEl(SharedIndex, 1, ChNo) > ChDepthDia(ChNo) Then ChDepthDia(ChNo) = StaEl(SharedIndex, 1, ChNo)
                    If StaEl(SharedIndex, 1, ChNo) < ChInvEl(ChNo) And StaEl(SharedIndex, 1, ChNo) > 0.0! Then ChInvEl(ChNo) = StaEl(SharedIndex, 1, ChNo)
                    ' Every point after the first that has a positive elevation needs an n
                    ' strictly between 0 and 1; otherwise vN flags the data.
                    If SharedIndex > 1 And (StaEl(SharedIndex, 1, ChNo) > 0.0!) And (ChUNvc(SharedIndex, ChNo) <= 0.0! Or ChUNvc(SharedIndex, ChNo) >= 1.0!) Then vN = 1.0!
                Next
                ChDepthDia(ChNo) = ChDepthDia(ChNo) - ChInvEl(ChNo)
                ' A non-positive depth or a missing n clears NPointsCh, shows a message and sets
                ' ErrorCalcStop.
                If ChDepthDia(ChNo) <= 0.0! Then
                    'error message-bad data
                    NPointsCh(ChNo) = 0
                    vN = 0.0!
                    Msg = "Invalid User-defined Channel Data." & vbCr _
                        & "Please check Station-Elevation Data."
                    'wrong ch definition
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    'show grid, don't draw profile
                    ErrorCalcStop = True

                ElseIf vN = 1.0! Then
                    'error message - Missing n-Value(s)
                    NPointsCh(ChNo) = 0
                    vN = 0.0!
                    Msg = "Missing User-defined Channel n-Value(s)"
                    'message missing n value
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    'show grid, don't draw profile
                    ErrorCalcStop = True
                Else
                    'OK
                End If
            Case 5
                'parabolic
                Dim BW As Single = ChBWidth(ChNo)
                ' A is the same bank coefficient as in ComputeArea's parabolic case.
                Dim A As Single = (4.0! * ChDepthDia(ChNo) / Math.Pow(BW, 2))
                Dim D, DX, DZ, NPt As Single
                For SharedIndex = 0 To MaxUserPts
                    StaEl(SharedIndex, 0, ChNo) = 0.0!
                    StaEl(SharedIndex, 1, ChNo) = 0.0!
                Next

                ' Samples 40 points evenly across the top width. x runs from −BW/2 to BW/2 in
                ' steps of BW/39, stations are shifted by BW/2 to start at 0, and elevations are
                ' a·x² above the invert. Example: BW = 10 and depth 2 give a = 0.08 and a first
                ' point at station 0, elevation invert + 2.
                NPt = 40
                DX = BW * 0.5 * -1 'half width of top of section
                DZ = -DX
                D = BW / (NPt - 1)
                DX -= D
                For SharedIndex = 1 To NPt
                    DX += D
                    StaEl(SharedIndex, 0, ChNo) = DX + DZ
                    StaEl(SharedIndex, 1, ChNo) = A * Math.Pow(DX, 2) + ChInvEl(ChNo)
                Next
        End Select
    End Sub


End Module
