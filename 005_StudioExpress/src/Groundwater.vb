' Estimates how long a stored treatment volume takes to drain from a rectangular basin with sloped
' sides, and writes every result into the Gw arrays at index GwNo. The time is split into a
' vertical phase (GwTimeUnsat), in the soil between the basin bottom and GwSHGWElev, and a
' horizontal phase (GwTimeSat) that uses GwKh. ComputeGroundwater drives the work: it converts
' volumes to water levels with GetElev, then picks a factor Fx from fitted polynomial curves
' through GetLow, GetFx and GetFxCoeffs. GetElev and GetVol leave the last contour area they reach
' in the module field ContourArea, which ComputeGroundwater reads right after its first GetElev
' call, so that call order matters. GetFxCoeffs passes each curve to GetFx through the CurveParam
' values, so it must run before each evaluation.
Imports System.Windows

Module Groundwater
    ''' <summary>
    ''' Plan area of the last stage step reached by GetElev or GetVol; ComputeGroundwater averages
    ''' it with the bottom area right after calling GetElev, so any GetElev or GetVol call made in
    ''' between would replace it.
    ''' </summary>
    Dim ContourArea As Single

    ''' <summary>
    ''' Runs the full calculation for basin GwNo; it expects GwTreatVol, the geometry, the
    ''' elevations, Gwf, GwKvs, GwFS and GwKh to be set for that index. The outputs are zeroed
    ''' first, so those written only by the saturated branch read zero when that branch is skipped.
    ''' </summary>
    Public Sub ComputeGroundwater()
        Try
            'Initialize outputs
            GwTimeTotal(GwNo) = 0
            GwTimeUnsat(GwNo) = 0
            GwTimeSat(GwNo) = 0
            GwVolSat(GwNo) = 0
            GwVolUnSat(GwNo) = 0
            GwElevTreat(GwNo) = 0
            GwElevUnsat(GwNo) = 0
            GwFx(GwNo) = 0
            GwFy(GwNo) = 0
            GwFx1(GwNo) = 0
            GwFx2(GwNo) = 0
            GwMaxRad(GwNo) = 0

            ' Depth from the basin bottom down to GwSHGWElev; it is positive only when the bottom
            ' sits above that elevation. Example: bottom 100 and GwSHGWElev 96 give 4.
            Dim Dd1 As Single = GwBtmElev(GwNo) - GwSHGWElev(GwNo)
            ' Vertical rate, two thirds of GwKvs divided by GwFS. Example: GwKvs 12 and GwFS 2
            ' give 4.
            Dim f As Single = 2 / 3 * GwKvs(GwNo) / GwFS(GwNo)
            Dim SurfArea As Single = GwBtmLen(GwNo) * GwBtmWid(GwNo)
            Dim Fg As Single = Gwf(GwNo)
            ' Time is fraction times depth over rate; with Fg 0.3, Dd1 4 and f 4 it is 0.3.
            Dim TimeUNSat As Single = Fg * Dd1 / f
            ' Besides the level, this call leaves ContourArea at the plan area where the treatment
            ' volume is reached, which the next step depends on.
            GwElevTreat(GwNo) = GetElev(GwTreatVol(GwNo))
            ' Average of the bottom area and that contour area, used as the footprint of the soil
            ' column filled below the basin.
            SurfArea = (SurfArea + ContourArea) / 2
            ' Volume taken up below the bottom: footprint times depth times Fg. Example: footprint
            ' 60, Dd1 4 and Fg 0.3 give 72.
            Dim VolUS As Single = SurfArea * Dd1 * Fg
            GwVolUnSat(GwNo) = VolUS
            GwTimeUnsat(GwNo) = TimeUNSat

            ' Any treatment volume beyond VolUS is still standing in the basin, and GetElev turns
            ' it into the level that remains. This second call also overwrites ContourArea, which
            ' is not read again in this method.
            If GwTreatVol(GwNo) - VolUS > 0 Then
                GwElevUnsat(GwNo) = GetElev(GwTreatVol(GwNo) - VolUS)

            Else
                ' The soil takes the whole volume, so no water stands above the bottom.
                GwElevUnsat(GwNo) = GwBtmElev(GwNo)
            End If

            ' Total starts as the vertical time alone; the saturated time is added only when the
            ' branch below runs.
            GwTimeTotal(GwNo) = TimeUNSat

            GwVolSat(GwNo) = GwTreatVol(GwNo) - VolUS

            If GwVolSat(GwNo) < 0 Then
                GwVolSat(GwNo) = 0
            End If

            ' Runs only when water remains and GwKh is positive; otherwise GwTimeSat, GwFx, GwFy,
            ' GwFx1, GwFx2 and GwMaxRad keep their zeros.
            If GwVolSat(GwNo) > 0 And GwKh(GwNo) > 0 Then
                ' Ratios are held between 1 and 100, the smallest and largest ratios with fitted
                ' curves.
                Dim LW As Single = GwBtmLen(GwNo) / GwBtmWid(GwNo)
                If LW > 100 Then
                    LW = 100
                End If
                If LW < 1 Then
                    LW = 1
                End If
                ' GetLow rounds to one decimal and snaps values near 1, 2, 4, 10 or 100 onto that
                ' ratio; for example 2.14 becomes 2, while 3.0 stays 3 and is interpolated below.
                LW = GetLow(LW)


                ' D1 equals Dd1. D2 is the depth of water still standing after the vertical phase.
                Dim D1 As Single = GwBtmElev(GwNo) - GwSHGWElev(GwNo)
                Dim D2 As Single = GwElevUnsat(GwNo) - GwBtmElev(GwNo)
                Dim D21 As Single = D1 + D2
                ' Share of the combined depth that lies below the bottom. Example: D1 4 and D2 1
                ' give 0.8.
                Dim Fy As Single = D1 / D21
                ' Both branches cap Fy at 0.98 whatever the ratio.
                If Fy > 0.98 And LW < 2 Then
                    Fy = 0.98
                ElseIf Fy > 0.98 And LW >= 2 Then
                    Fy = 0.98
                End If
                Dim Fx As Double = 0
                Dim Tsat As Single = 0
                ' A ratio that is not exactly one of the fitted curve ratios is interpolated
                ' between the two curves that bracket it.
                If LW <> 1 And LW <> 2 And LW <> 4 And LW <> 10 And LW <> 100 Then

                    Dim Sm As Single = 0
                    Dim Lrg As Single = 0

                    Dim Fx1 As Double = 0
                    Dim Fx2 As Double = 0
                    ' After the clamp and GetLow, LW lies strictly inside one of these four
                    ' intervals whenever this branch runs.
                    If LW > 1 And LW < 2 Then
                        Sm = 1
                        Lrg = 2
                    ElseIf LW > 2 And LW < 4 Then
                        Sm = 2
                        Lrg = 4
                    ElseIf LW > 4 And LW < 10 Then
                        Sm = 4
                        Lrg = 10
                    ElseIf LW > 10 And LW < 100 Then
                        Sm = 10
                        Lrg = 100
                    End If
                    ' Fx1 comes from the larger-ratio curve and Fx2 from the smaller one; both are
                    ' also kept as outputs.
                    Fx1 = GetFx(Fy, Lrg, Fg)
                    GwFx1(GwNo) = Fx1
                    Fx2 = GetFx(Fy, Sm, Fg)
                    GwFx2(GwNo) = Fx2
                    ' Linear in LW: LW = Lrg yields Fx1 and LW = Sm yields Fx2. Example: LW 3, Sm
                    ' 2, Lrg 4, Fx1 1.2 and Fx2 0.8 give 1.2 + (-0.4 / 2) × 1 = 1.0.
                    Fx = Fx1 + ((Fx2 - Fx1) / (Lrg - Sm)) * (Lrg - LW)

                Else
                    ' LW equals a fitted ratio here, so its curve is read directly and GwFx1 and
                    ' GwFx2 stay zero.
                    Fx = GetFx(Fy, LW, Fg)
                End If

                ' Height of GwSHGWElev above GwImpElev plus half of D1. Example: 96 over 90 with
                ' D1 4 gives 8.
                Dim Hin As Single = GwSHGWElev(GwNo) - GwImpElev(GwNo) + (D1 / 2)
                If Fx > 0 Then
                    ' Tsat = W² / (4 · Kh · Hin · Fx²). Example: W 10, Kh 2, Hin 8 and Fx 1 give
                    ' 100 / 64 = 1.5625.
                    Tsat = GwBtmWid(GwNo) ^ 2
                    Tsat = Tsat / (4 * GwKh(GwNo) * Hin * Fx ^ 2)
                Else
                    ' GetFx returns 0 when its scan finds no turning point; the saturated time is
                    ' then reported as zero and Fy is cleared with Fx.
                    Tsat = 0
                    Fy = 0
                    Fx = 0
                End If
                GwTimeSat(GwNo) = Tsat
                GwTimeTotal(GwNo) = GwTimeUnsat(GwNo) + GwTimeSat(GwNo)
                GwFx(GwNo) = Fx
                GwFy(GwNo) = Fy

                Dim BtmL As Single = GwBtmLen(GwNo)
                Dim BtmW As Single = GwBtmWid(GwNo)
                Dim Zg As Single = GwSHGWElev(GwNo)
                ' GwPondVoids is held as a percentage, and the factor 0.01 turns it into a
                ' fraction, the same scaling GetStor applies.
                Dim Vp As Single = GwPondVoids(GwNo) * 0.01
                Dim Fg2 As Single = Gwf(GwNo)
                Dim Zbp As Single = GwBtmElev(GwNo) 'z at bottom of ponding area above FS
                Dim Zup As Single = GwElevUnsat(GwNo)   'ponding elevation after unsat


                Dim bs As Single = BtmL + BtmW
                Dim AA As Single = 4.187743007235194 * BtmW * Vp * BtmL / Fg2
                Dim BB As Single = Zup - Zg
                Dim CC As Single = Zbp - Zg
                Dim back As Single = 0
                ' Quadratic formula for the positive root of (π/3)·r² + bs·r − AA·(BB − CC) /
                ' ((4π/3)·CC) = 0; the next line divides by 2a = 2π/3. BB − CC equals Zup − Zbp,
                ' the standing depth left after the vertical phase, so when that depth is zero the
                ' root is 0.
                back = (((bs ^ 2) + (AA * (BB - CC) / CC)) ^ 0.5) - bs
                back = back / (2 * Math.PI / 3)
                GwMaxRad(GwNo) = back

            End If
        Catch ex As Exception
            ' Any exception stops the calculation part way through; outputs written before it keep
            ' their values and the rest stay zero.
            MessageBox.Show("There was an error during the calculations", "Calculation Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            ErrorCalcStop = True
            GwCurrentCalc(GwNo) = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored volume at the first stage step whose elevation reaches Elev, with the
    ''' pond depth cut into 100 steps. An Elev above the top returns the full-depth volume. An Elev
    ''' at or below the bottom still returns the volume of the first step, one dz deep.
    ''' </summary>
    Public Function GetVol(ByVal Elev As Single) As Single
        Dim VolUS As Single = 0
        Dim Stg As Single
        Dim Z As Single = 0
        Dim N As Integer = 100
        Dim Zbot As Single = GwBtmElev(GwNo)

        SpanStartX = 0
        SpanEndX = 0
        SpanStartY = 0
        SpanEndY = 0

        Z = GwPondDepth(GwNo)
        ' Step height; a pond depth of 5 gives 0.05.
        Dim dz As Single = Z / N


        For SharedIndex = 1 To N
            ' Plan size at stage i·dz: the slope widens each side at both ends, hence the factor
            ' 2.
            SpanStartX = GwBtmLen(GwNo) + (2 * SharedIndex) * dz * GwSideSlope(GwNo)
            SpanStartY = GwBtmWid(GwNo) + (2 * SharedIndex) * dz * GwSideSlope(GwNo)

            ContourArea = SpanStartX * SpanStartY
            VolUS = GwBtmLen(GwNo) * GwBtmWid(GwNo) * SharedIndex
            ' A zero or negative bottom area ends the search at once and returns this product
            ' instead of a volume.
            If VolUS <= 0 Then Exit For

            Stg = SharedIndex * dz
            If Stg > GwPondDepth(GwNo) Then Stg = GwPondDepth(GwNo)
            ' Volume of a rectangular pit with side slope S: L·W·s + (L + W)·S·s² + (4/3)·S²·s³,
            ' with 1.3333 approximating 4/3; the result is then scaled by the void fraction.
            VolUS = GwBtmLen(GwNo) * GwBtmWid(GwNo) * Stg + (GwBtmLen(GwNo) + GwBtmWid(GwNo)) * GwSideSlope(GwNo) * Stg ^ 2
            VolUS = VolUS + 1.3333 * GwSideSlope(GwNo) ^ 2 * Stg ^ 3
            VolUS = VolUS * GwPondVoids(GwNo) * 0.01
            Zbot = Zbot + dz
            ' Zbot now holds bottom + i·dz, the elevation of the step just evaluated.
            If Zbot >= Elev Then Exit For
        Next

        Return VolUS
    End Function

    ''' <summary>
    ''' Same volume formula evaluated directly at depth Stg, capped at the pond depth. Example: L
    ''' 10, W 5, S 3, Stg 1 and voids 40 give (50 + 45 + 12.0) × 0.4 ≈ 42.8.
    ''' </summary>
    Public Function GetStor(ByVal Stg As Single) As Single
        Dim VolUS As Single
        Dim SP As Single = Stg
        If SP > GwPondDepth(GwNo) Then SP = GwPondDepth(GwNo)
        VolUS = GwBtmLen(GwNo) * GwBtmWid(GwNo) * SP + (GwBtmLen(GwNo) + GwBtmWid(GwNo)) * GwSideSlope(GwNo) * SP ^ 2
        VolUS = VolUS + 1.3333 * GwSideSlope(GwNo) ^ 2 * SP ^ 3
        VolUS = VolUS * GwPondVoids(GwNo) * 0.01

        Return VolUS
    End Function

    ''' <summary>
    ''' Turns a volume into a level by searching 200 equal stage steps for the first whose volume
    ''' reaches Vol, so the result rounds up to the next dz. If even the full depth holds less than
    ''' Vol, no step matches and the bottom elevation comes back. ContourArea is left at the plan
    ''' area of the last step evaluated.
    ''' </summary>
    Public Function GetElev(ByVal Vol As Single) As Single
        Dim Elev As Single = GwBtmElev(GwNo)
        Dim Z As Single
        Dim N As Integer = 200
        Dim Zbot As Single = GwBtmElev(GwNo)
        Dim VOLUS As Single = 0

        SpanStartX = 0
        SpanEndX = 0
        SpanStartY = 0
        SpanEndY = 0

        Dim Stg As Single

        Z = GwPondDepth(GwNo)
        ' Pond depth 4 gives dz 0.02, so a Vol of 0 returns bottom + 0.02.
        Dim dz As Single = Z / N

        For SharedIndex = 1 To N
            SpanStartX = GwBtmLen(GwNo) + (2 * SharedIndex) * dz * GwSideSlope(GwNo)
            SpanStartY = GwBtmWid(GwNo) + (2 * SharedIndex) * dz * GwSideSlope(GwNo)

            ContourArea = SpanStartX * SpanStartY
            VOLUS = GwBtmLen(GwNo) * GwBtmWid(GwNo) * SharedIndex
            ' Zero or negative bottom area: the search stops with Elev still at the bottom.
            If VOLUS <= 0 Then Exit For
            Stg = SharedIndex * dz


            If Stg > GwPondDepth(GwNo) Then Stg = GwPondDepth(GwNo)
            VOLUS = GwBtmLen(GwNo) * GwBtmWid(GwNo) * Stg + (GwBtmLen(GwNo) + GwBtmWid(GwNo)) * GwSideSlope(GwNo) * Stg ^ 2
            VOLUS = VOLUS + 1.3333 * GwSideSlope(GwNo) ^ 2 * Stg ^ 3
            VOLUS = VOLUS * GwPondVoids(GwNo) * 0.01
            ' The first step to hold at least Vol decides the level.
            If VOLUS >= Vol Then
                Elev = GwBtmElev(GwNo) + Stg
                Exit For
            End If
        Next
        Return Elev
    End Function

    ''' <summary>
    ''' Inverts a fitted curve. After GetFxCoeffs loads the coefficients for ratio LoW and fraction
    ''' f, T is scanned from 0 to 11 in steps of 0.01 through a degree-12 polynomial, and the scan
    ''' stops one step after |Fy − P(T)| stops shrinking. Fx stays 0 if the scan never stops and is
    ''' capped at 10.
    ''' </summary>
    Public Function GetFx(ByVal Fy As Single, ByVal LoW As Integer, ByVal f As Single) As Double
        Dim Fx As Double = 0
        Dim T1 As Double = 0
        Dim Tdif As Single = 0
        ' Starts far above any gap, so the first step always records a new minimum.
        Dim ModChk As Single = 10000

        GetFxCoeffs(LoW, f)
        Fx = 0

        For T As Single = 0 To 11 Step 0.01
            T1 = (CurveParamA + CurveParamB * T + CurveParamC * T ^ 2 + CurveParamD * T ^ 3 + CurveParamE * T ^ 4 + CurveParamF * T ^ 5 + CurveParamG * T ^ 6 + CurveParamH * T ^ 7 _
                    + CurveParamI * T ^ 8 + CurveParamJ * T ^ 9 + CurveParamK * T ^ 10 + CurveParamL * T ^ 11 + CurveParamM * T ^ 12)
            ' Negative curve values are floored at zero.
            If T1 < 0 Then T1 = 0


            Tdif = Math.Abs(Fy - T1)

            If Tdif < ModChk Then
                ModChk = Tdif
            ElseIf Tdif > ModChk Then
                Fx = T
                Exit For
            ElseIf T1 >= Fy Then
                Fx = T
                Exit For
            End If

        Next
        ' Fx above 10 is cut back to 10.
        If Fx > 10 Then Fx = 10

        Return Fx
    End Function

    ''' <summary>
    ''' Writes the 13 coefficients CurveParamA to CurveParamM (constant term through T^12) for one
    ''' fraction f and one ratio LoW. Only f exactly equal, as a Single, to 0.1, 0.2, 0.3 or 0.4
    ''' together with LoW 1, 2, 4, 10 or 100 assigns values. Any other pair, LoW 3 included, leaves
    ''' the CurveParam values as they were.
    ''' </summary>
    Public Sub GetFxCoeffs(ByVal LoW As Integer, ByVal f As Single)
        Select Case f
            Case 0.1F
                Select Case LoW
                    Case Is = 1
                        CurveParamA = 0.00089591853503061
                        CurveParamB = -0.0018565100905581777
                        CurveParamC = 1.5440233462034627
                        CurveParamD = -2.0529145357260115
                        CurveParamE = 1.4154753598789636
                        CurveParamF = -0.6098209718554927
                        CurveParamG = 0.17496521954270156
                        CurveParamH = -0.03431193322304517
                        CurveParamI = 0.00461802959091673
                        CurveParamJ = -0.0004195412137720455
                        CurveParamK = 2.4583466163201476E-05
                        CurveParamL = -8.387194288832013E-07
                        CurveParamM = 1.2656482113681753E-08
                    Case Is = 2
                        CurveParamA = -0.0011903989158801522
                        CurveParamB = 0.38599802267146766
                        CurveParamC = 0.9272607350509094
                        CurveParamD = -1.390113540298108
                        CurveParamE = 0.9083250473185003
                        CurveParamF = -0.349365564993669
                        CurveParamG = 0.08613615204095729
                        CurveParamH = -0.01401117461425669
                        CurveParamI = 0.001498070337920623
                        CurveParamJ = -0.0001013620862199521
                        CurveParamK = 3.936483094601104E-06
                        CurveParamL = -6.686369845525627E-08
                        ' For f 0.1 the ratio-2 curve has no T^12 term.
                        CurveParamM = 0
                    Case Is = 4
                        CurveParamA = 2.1457874552802757E-05
                        CurveParamB = 0.981954690500668
                        CurveParamC = -0.21994207803287696
                        CurveParamD = -0.35836763655399334
                        CurveParamE = 0.3771662540701518
                        CurveParamF = -0.18187894907863986
                        CurveParamG = 0.05348227239438595
                        CurveParamH = -0.010338604754775192
                        CurveParamI = 0.0013421673402118385
                        CurveParamJ = -0.00011593628678797035
                        CurveParamK = 6.3887115482625864E-06
                        CurveParamL = -2.0304778269004662E-07
                        CurveParamM = 2.8287453332957335E-09
                    Case Is = 10
                        CurveParamA = 2.5344304976398573E-05
                        CurveParamB = 1.645027480791919
                        CurveParamC = -1.676665484517486
                        CurveParamD = 1.1883341888732688
                        CurveParamE = -0.6186639624197771
                        CurveParamF = 0.23782785615818974
                        CurveParamG = -0.06642305780931201
                        CurveParamH = 0.013232392678703103
                        CurveParamI = -0.0018441728705662387
                        CurveParamJ = 0.00017479026051367901
                        CurveParamK = -1.0705149056705328E-05
                        CurveParamL = 3.8146096591625564E-07
                        CurveParamM = -6.000732382581458E-09
                    Case Is = 100
                        CurveParamA = 3.661287525556938E-05
                        CurveParamB = 2.3534753201739838
                        CurveParamC = -3.580098418912904
                        CurveParamD = 3.387602955624867
                        CurveParamE = -2.0523590534725753
                        CurveParamF = 0.82663934152186
                        CurveParamG = -0.22745989716890938
                        CurveParamH = 0.04334473869205974
                        CurveParamI = -0.0057140563668229265
                        CurveParamJ = 0.0005112243588947048
                        CurveParamK = -2.9617308534978475E-05
                        CurveParamL = 1.0020375106894872E-06
                        CurveParamM = -1.502936917158882E-08
                    Case Is = 3
                End Select
            Case 0.2F
                Select Case LoW
                    Case Is = 1
                        CurveParamA = 4.560566986673378E-05
                        CurveParamB = 0.12947915450859634
                        CurveParamC = 0.8096375091335039
                        CurveParamD = -0.910034204004567
                        CurveParamE = 0.48874018515087114
                        CurveParamF = -0.1518323777519746
                        CurveParamG = 0.027562429344917764
                        CurveParamH = -0.0024539287773061936
                        CurveParamI = -4.283719152581842E-05
                        CurveParamJ = 3.581680980049206E-05
                        CurveParamK = -3.868932442775947E-06
                        CurveParamL = 1.894653434422879E-07
                        CurveParamM = -3.688870588437976E-09
                    Case Is = 2
                        CurveParamA = -5.3264062004344784E-05
                        CurveParamB = 0.3423386635136825
                        CurveParamC = 0.8223818930684226
                        CurveParamD = -1.327817148241203
                        CurveParamE = 0.9933147887817935
                        CurveParamF = -0.45542389496348457
                        CurveParamG = 0.13810584227617606
                        CurveParamH = -0.02851122453507541
                        CurveParamI = 0.0040276982727480955
                        CurveParamJ = -0.00038315144661562727
                        CurveParamK = 2.3461642669846856E-05
                        CurveParamL = -8.349825530232245E-07
                        CurveParamM = 1.312222823927851E-08
                    Case Is = 4
                        CurveParamA = -5.7975842219929445E-05
                        CurveParamB = 0.7264870920338563
                        CurveParamC = 0.3562076983492235
                        CurveParamD = -1.133801734830731
                        CurveParamE = 1.0231215176836252
                        CurveParamF = -0.5217800838823736
                        CurveParamG = 0.17008881641536347
                        CurveParamH = -0.0370204937778443
                        CurveParamI = 0.005443882766225978
                        CurveParamJ = -0.0005342011445123454
                        CurveParamK = 3.3514286124306815E-05
                        CurveParamL = -1.2156757143871718E-06
                        CurveParamM = 1.9392388784912226E-08
                    Case Is = 10
                        CurveParamA = 4.4116498466103567E-07
                        CurveParamB = 1.4824181720616145
                        CurveParamC = -1.6337697415710728
                        CurveParamD = 1.3375035032356477
                        CurveParamE = -0.7765708176187543
                        CurveParamF = 0.31320585155695513
                        CurveParamG = -0.0876500027799496
                        CurveParamH = 0.017055487143019885
                        CurveParamI = -0.002295507615685373
                        CurveParamJ = 0.00020937184044517274
                        CurveParamK = -1.2345468122313775E-05
                        CurveParamL = 4.24490798889198E-07
                        CurveParamM = -6.463193869904275E-09
                    Case Is = 100
                        CurveParamA = -4.831136772951395E-05
                        CurveParamB = 1.6800415336994194
                        CurveParamC = -1.957683685865053
                        CurveParamD = 1.5466265719640402
                        CurveParamE = -0.8316738915945027
                        CurveParamF = 0.3079509268759776
                        CurveParamG = -0.07930495760591498
                        CurveParamH = 0.014260928438448343
                        CurveParamI = -0.0017797873429294337
                        CurveParamJ = 0.00015083444544700356
                        CurveParamK = -8.270557777501585E-06
                        CurveParamL = 2.6439254334694143E-07
                        CurveParamM = -3.73874681315525E-09
                    Case Is = 3
                End Select
            Case 0.3F
                Select Case LoW
                    Case Is = 1
                        CurveParamA = 4.574741317186686E-05
                        CurveParamB = 0.09542274029015752
                        CurveParamC = 0.6914666420611358
                        CurveParamD = -0.7402394409318408
                        CurveParamE = 0.4084480202248671
                        CurveParamF = -0.14279886779949172
                        CurveParamG = 0.03371297075866705
                        CurveParamH = -0.005504639891057957
                        CurveParamI = 0.0006229789957759459
                        CurveParamJ = -4.7986672456026475E-05
                        CurveParamK = 2.399870329574738E-06
                        CurveParamL = -7.019840328407443E-08
                        CurveParamM = 9.098431277371538E-10
                    Case Is = 2
                        CurveParamA = -1.1496927832004491E-05
                        CurveParamB = 0.24558994724977465
                        CurveParamC = 0.9135820849857377
                        CurveParamD = -1.3748321396474714
                        CurveParamE = 1.0137935838230692
                        CurveParamF = -0.46501826586192835
                        CurveParamG = 0.14209904824075842
                        CurveParamH = -0.029688192266636146
                        CurveParamI = 0.004255543407053711
                        CurveParamJ = -0.00041138140039312734
                        CurveParamK = 2.5615129740715334E-05
                        CurveParamL = -9.270687026365355E-07
                        CurveParamM = 1.4811395728680259E-08
                    Case Is = 4
                        CurveParamA = 1.6135895186667148E-05
                        CurveParamB = 0.6951195624228437
                        CurveParamC = 0.00019229081136152432
                        CurveParamD = -0.3185045276459322
                        CurveParamE = 0.23158720956192488
                        CurveParamF = -0.08388899819210287
                        CurveParamG = 0.017402523770852694
                        CurveParamH = -0.0019388631366170916
                        CurveParamI = 5.311525917230553E-05
                        CurveParamJ = 1.440945716326699E-05
                        CurveParamK = -1.9787326589594536E-06
                        CurveParamL = 1.0625271839602724E-07
                        CurveParamM = -2.1872789383756536E-09
                    Case Is = 10
                        CurveParamA = -5.065878514532465E-05
                        CurveParamB = 1.1989830772285455
                        CurveParamC = -0.8583555324212238
                        CurveParamD = 0.27187923311780504
                        CurveParamE = 0.06619690628027372
                        CurveParamF = -0.1001333431283889
                        CurveParamG = 0.04436366583756943
                        CurveParamH = -0.011166364379263239
                        CurveParamI = 0.0017762226077537447
                        CurveParamJ = -0.0001820821067970396
                        CurveParamK = 1.1692095230563235E-05
                        CurveParamL = -4.285965633967595E-07
                        CurveParamM = 6.852839790097264E-09
                    Case Is = 100
                        CurveParamA = 2.2540244811118112E-05
                        CurveParamB = 1.5849679686929083
                        CurveParamC = -1.9781662863767968
                        CurveParamD = 1.6944888069041648
                        CurveParamE = -0.9628142565713368
                        CurveParamF = 0.36928997287242604
                        CurveParamG = -0.09778527720851984
                        CurveParamH = 0.01811708781324292
                        CurveParamI = -0.0023472711842357696
                        CurveParamJ = 0.00020863477660456608
                        CurveParamK = -1.2130638589608778E-05
                        CurveParamL = 4.156160267244398E-07
                        CurveParamM = -6.360872486390276E-09
                    Case Is = 3
                End Select
            ' f 0.4 is the largest fraction with fitted curves.
            Case 0.4F
                Select Case LoW
                    Case Is = 1
                        CurveParamA = -1.9985513422997394E-05
                        CurveParamB = 0.07641196266177269
                        CurveParamC = 0.7182689084784728
                        CurveParamD = -0.8411040716200318
                        CurveParamE = 0.5405976187626783
                        CurveParamF = -0.23091200847814866
                        CurveParamG = 0.06903431534294577
                        CurveParamH = -0.014610593839995563
                        CurveParamI = 0.002168551297868873
                        CurveParamJ = -0.00021967312491272774
                        CurveParamK = 1.440638093387048E-05
                        CurveParamL = -5.496022829978374E-07
                        CurveParamM = 9.2407348919227E-09
                    Case Is = 2
                        CurveParamA = -1.8598883794996545E-05
                        CurveParamB = 0.16110669579821185
                        CurveParamC = 1.1512535574457479
                        CurveParamD = -1.6634870534143529
                        CurveParamE = 1.179833590230454
                        CurveParamF = -0.5099012927621785
                        CurveParamG = 0.14438740307218334
                        CurveParamH = -0.027645207951473717
                        CurveParamI = 0.00360674553912961
                        CurveParamJ = -0.00031610471455584396
                        CurveParamK = 1.7809315417741532E-05
                        CurveParamL = -5.827601158311701E-07
                        CurveParamM = 8.417218490687563E-09
                    Case Is = 4
                        CurveParamA = 1.8131913339978165E-05
                        CurveParamB = 0.6021168018391492
                        CurveParamC = 0.187287594802367
                        CurveParamD = -0.5503068555871067
                        CurveParamE = 0.4048080143881721
                        CurveParamF = -0.16372504370424618
                        CurveParamG = 0.04109854868246759
                        CurveParamH = -0.006599165386583509
                        CurveParamI = 0.0006654414345956938
                        CurveParamJ = -3.8577917313385116E-05
                        CurveParamK = 9.073814729795408E-07
                        CurveParamL = 1.7106195575220366E-08
                        CurveParamM = -1.0065941239642247E-09
                    Case Is = 10
                        CurveParamA = -8.615466513368095E-06
                        CurveParamB = 1.1280684425460632
                        CurveParamC = -1.1624093845068497
                        CurveParamD = 1.0476131673924713
                        CurveParamE = -0.6775908838684218
                        CurveParamF = 0.2967659815037318
                        CurveParamG = -0.0885050705197444
                        CurveParamH = 0.018181600773417714
                        CurveParamI = -0.002573638551035313
                        CurveParamJ = 0.0002465854825661491
                        CurveParamK = -1.52690198891813E-05
                        CurveParamL = 5.512255599954205E-07
                        CurveParamM = -8.807283985271019E-09
                    Case Is = 100
                        CurveParamA = -5.722224611435196E-05
                        CurveParamB = 1.2668027850336874
                        CurveParamC = -1.2209926102134472
                        CurveParamD = 0.8150734523431054
                        CurveParamE = -0.3600412845527764
                        CurveParamF = 0.10605333851365678
                        CurveParamG = -0.021226463325208098
                        CurveParamH = 0.002938814805874101
                        CurveParamI = -0.00028613324541991426
                        CurveParamJ = 1.987883433172405E-05
                        CurveParamK = -9.82603462277198E-07
                        CurveParamL = 3.210597627626859E-08
                        CurveParamM = -5.213406820474522E-10
                    Case Is = 3
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Rounds the ratio to one decimal, then returns the fitted ratio whose band holds the rounded
    ''' value (0.9–1.1, 1.8–2.2, 3.6–4.4, 9–11 or 90–110); any other rounded value comes back as it
    ''' is.
    ''' </summary>
    Public Function GetLow(ByVal LoverW As Single) As Single
        ' CInt rounds halves to even: 2.25 becomes 22.5, then 22, then 2.2, which snaps to 2.
        LoverW = CInt(LoverW * 10) / 10
        Select Case LoverW
            Case 0.9F To 1.1F
                GetLow = 1
                Exit Function
            Case 1.8F To 2.2F
                GetLow = 2
                Exit Function
            Case 3.6F To 4.4F
                GetLow = 4
                Exit Function
            Case 9 To 11
                GetLow = 10
                Exit Function
            Case 90 To 110
                GetLow = 100
                Exit Function
            Case Else

                ' Example: 2.96 rounds to 3.0, which is outside every band, so ComputeGroundwater
                ' interpolates between the 2 and 4 curves.
                Return LoverW
        End Select
    End Function
End Module
