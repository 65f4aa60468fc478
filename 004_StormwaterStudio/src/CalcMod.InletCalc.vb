Imports System.Windows

Partial Module CalcMod
    ''' <summary>
    ''' Computes runoff for every line, checks bypass links, then sweeps the lines so that capture
    ''' Qc, bypass Qby, depth and spread settle. Empty inputs such as InL, GtL, GArea and InlCap may
    ''' be overwritten with sized values. ErrorCalcStop is set on bad bypass data or on any
    ''' exception.
    ''' </summary>
    Public Sub InletCalc()
        Dim Y1, Y2, Yt As Single
        Dim Arg As Single
        Dim aa, X As Integer
        Dim First As Boolean = True
        Dim W, QB, BigL As Single
        Dim CharLen As Single
        Dim EstL As Single
        Dim A1 As Single
        Dim CapSized(LastLineNo) As Boolean

        Dim YY As Single
        Dim Aby As Single
        Dim Yds As Single
        Dim DY As Single
        Dim Qgtr As Single
        Dim Hcurb As Single
        Dim Qd As Single
        Dim Dx As Single
        Dim tc, QScreen, TrialY, L, Te, Efficiency, TempD, TempD2, K1, Sx As Single
        Dim BigLq, Orifq, BigQ, SLsubX, QCc, SpreadTemp, DepTemp As Single

        Dim CFtc As Single = 0
        ' QScreen is the depth step for the combination-inlet sag search; the metric step is ten
        ' times finer.
        If GoMetric = True Then
            QScreen = 0.001
        Else
            QScreen = 0.01
        End If
        ' Intensity/Area/Runoff Coefficient Calculations
        Try
            For X = 1 To LastLineNo
                ' Intensity is zero unless time, coefficient and area are all positive. QIn still
                ' receives DQ(X), so a line with no area carries only its direct inflow.
                If InTm(X) > 0 And RC(X) > 0 And Area(X) > 0 Then
                    ' Times below MinTc are raised to it before the intensity lookup.
                    If InTm(X) < MinTc Then
                        tc = MinTc
                    Else
                        tc = InTm(X)
                    End If
                    Inleti(X) = Intensity(GetReturnPeriodIndex(RtnP), tc)
                Else
                    Inleti(X) = 0
                End If
                CFtc = RC(X) * Coefficients(GetReturnPeriodIndex(RtnP))
                ' Example: a coefficient of 0.9 times a return-period factor of 1.25 gives 1.125,
                ' which is capped to 1.
                If CFtc > 1 Then CFtc = 1.0
                ' Rational runoff plus direct inflow. Example with RationalK = 1: C 0.8, area 2,
                ' intensity 5 give 8 plus DQ(X).
                QIn(X) = RationalK * CFtc * Area(X) * Inleti(X) + DQ(X)
            Next X
            ' Check for bypass line errors
            For X = 1 To LastLineNo
                ' A downstream line beyond the last line, or equal to itself, stops the run before
                ' any flow is routed. Zero or negative values pass this check but match no line in
                ' the sum below, so that bypass leaves the network.
                If DnInl(X) > LastLineNo Or DnInl(X) = X Then
                    Msg = "Invalid Bypass Line No. in line " & Format(X, "0")
                    MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                    ErrorCalcStop = True
                    Exit Sub
                End If
            Next
            ' *** This loop calculates the number of passes necessary for this run.
            MultiRun = 1
            ' Each forward bypass (DnInl greater than its own line) needs one more sweep to
            ' settle. Example: two forward bypasses give MultiRun = 3, which the next line raises
            ' to 6; seven give 8.
            For X = 1 To LastLineNo
                If DnInl(X) > X Then MultiRun += 1
            Next X
            ' Any forward bypass forces at least six sweeps; a network with none is swept once.
            If MultiRun > 1 And MultiRun < 6 Then MultiRun = 6
            ' Lines are swept from last to first. A line that bypasses to a lower-numbered line
            ' hands over this sweep's Qby. A line that bypasses to a higher-numbered line is read
            ' before it is recomputed, so its Qby only catches up on the next sweep, which is why
            ' extra sweeps exist.
            For aa = 1 To MultiRun
                For X = LastLineNo To 1 Step -1
                    ' TotalFlow holds this line's own runoff plus all bypass sent to it. QCo is
                    ' reset every sweep so repeated sweeps do not add up.
                    TotalFlow = QIn(X)  ' Initialize to inflow to current inlet
                    QCo(X) = 0 ' Initialize bypass to contributions
                    For CursorX = 1 To LastLineNo
                        If DnInl(CursorX) = X Then
                            TotalFlow += Qby(CursorX) ' add any contributions to TotalFlow
                            QCo(X) += Qby(CursorX)
                        End If ' DnInl holds those contributing lines
                    Next CursorX
                    ' Adjust Cross slope with depressions
                    If DepInl(X) <> 0 Then  ' Depression is in Inches
                        ' Depression in inches becomes a slope over the gutter width. Example:
                        ' InSx 0.02, DepInl 2, InchesPerFt 12, InGw 2 give DepSlope 0.02 + 2/12/2
                        ' = 0.103 and DY 0.167.
                        DepSlope = InSx(X) + DepInl(X) / InchesPerFt / InGw(X) ' Convert to Ft/Ft
                        DY = DepInl(X) / InchesPerFt
                    Else ' Use global settings, it is in Ft
                        DepSlope = InSw(X)
                        ' Without a depression, DY is the extra gutter depth over a straight cross
                        ' slope. Example: InSw 0.08, InSx 0.02, InGw 2 give DY 0.16 - 0.04 = 0.12.
                        DY = InSw(X) * InGw(X)
                        DY = DY - InSx(X) * InGw(X)
                    End If
                    ' Types 4 and 5 ignore any depression input and use plain cross slope with DY
                    ' = 0.
                    If Inltype(X) = 4 Or Inltype(X) = 5 Then DepSlope = InSx(X) : DY = 0 ' No depression in a sump
                    ' Start Inlet calculations
                    Select Case Inltype(X)
                        Case 0, 8 ' No inlet / Next Inlet 
                            Qc(X) = 0
                            ' LType 3 drops the flow at this line; any other type passes it all on
                            ' as bypass.
                            If LType(X) = 3 Then Qby(X) = 0 Else Qby(X) = TotalFlow
                            InletSpread(X) = 0.0
                            InletDepth(X) = 0
                            GutterSpread(X) = 0
                            GutterDepth(X) = 0
                        Case 1, 4 ' Curb Inlet/Sump Curb
                            Select Case InlSag(X)
                                Case 1
                                    ' Estimate an initial curb opening
                                    EstL = InL(X) * (1 - ClogCurbSag * 0.01)
                                    ' TrialY is depression plus throat height in feet; water
                                    ' deeper than this brings in the orifice checks below.
                                    TrialY = (DepInl(X) + InTh(X)) / InchesPerFt ' depth used for calculating
                                    ' The loop runs at most twice. A nonzero InL exits once depth
                                    ' is found. A zero InL is sized from the throat depth; if that
                                    ' length is one foot or less, the minimum is stored and the
                                    ' next pass computes depth with it.
                                    While Not False ' calculate spread and length
                                        Qc(X) = TotalFlow ' Assume all is captured
                                        Qby(X) = 0
                                        InGs(X) = 0
                                        If InL(X) > 0 Then ' Okay it is known/estimated
                                            If DepInl(X) <> 0 Or InSw(X) > InSx(X) Then
                                                ' if depression or cross slope use Sharp Crested weir
                                                Y1 = (TotalFlow / (GrateWeirCoefficient * (EstL + 1.8 * InGw(X)))) ^ 0.67
                                                ' Sharp-crested is dropped for the broad-crested
                                                ' curb coefficient when the head rises above throat
                                                ' plus DY or the opening is longer than 12 feet.
                                                If Y1 > InTh(X) / InchesPerFt + DY Or EstL > 12 * SiFeetFactor Then
                                                    ' if too deep use Broad crested
                                                    Y1 = (TotalFlow / (CurbWeirCoefficient * EstL)) ^ 0.67
                                                End If
                                            Else ' Flat section, so just use broad crested
                                                ' Use Broad Crested weir3 4/25/2016
                                                Y1 = (TotalFlow / (CurbWeirCoefficient * EstL)) ^ 0.67
                                            End If
                                            ' None of the common depth used for flow is present, so add it
                                            YY = Y1 + DY  '4/23/2016 don't forget to add D in to depth
                                            If YY > TrialY Then ' if beyond inclined curb
                                                If DCurbOpening = "Inclined" Then
                                                    ' Use inclined curb orifice capacity
                                                    ' Solve for curb opening flow and depth
                                                    Hcurb = (TotalFlow / (0.67 * EstL * (InTh(X) / InchesPerFt))) ^ 2
                                                    Hcurb = Hcurb / (2 * Gravity)
                                                    ' Head is measured to the middle of the inclined
                                                    ' opening, so half the throat height scaled by
                                                    ' 0.7071 is added to give water depth.
                                                    Hcurb = Hcurb + InTh(X) / InchesPerFt * 0.5 * (0.7071)
                                                    ' Above 1.4 throat heights the orifice alone sets
                                                    ' depth; below that, the larger of the weir and
                                                    ' orifice depths is kept.
                                                    If Hcurb > (1.4 * InTh(X) / InchesPerFt) Then
                                                        ' Orifice flow controls depth and quantity
                                                        YY = Hcurb
                                                    Else
                                                        If Hcurb > YY Then
                                                            ' Select higher depth under either controll
                                                            YY = Hcurb
                                                        End If
                                                    End If
                                                Else ' vertical orifice, use depth from concrete curb inlet
                                                    ' solve for Q, From specifications, Bottom of opening is to curb depress
                                                    ' Solve for curb opening flow and depth
                                                    Hcurb = (TotalFlow / (0.67 * EstL * (InTh(X) / InchesPerFt + DY))) ^ 2
                                                    Hcurb = Hcurb / (2 * Gravity)
                                                    Hcurb = Hcurb + (InTh(X) / InchesPerFt + DY) * 0.5
                                                    If Hcurb > (1.4 * TrialY) Then
                                                        ' Orifice flow controls depth and quantity
                                                        YY = Hcurb
                                                    Else
                                                        If Hcurb > YY Then
                                                            ' Select higher depth under either controll
                                                            YY = Hcurb
                                                        End If
                                                    End If
                                                End If ' DCurbOpening = "Inclined" Then
                                            End If ' If YY > TrialY Then
                                            Exit While
                                        End If ' If InL(X) > 0 Then
                                        ' Use trial values of Y to get an estimate on curb opening
                                        If DepInl(X) <> 0 Or InSw(X) > InSx(X) Then
                                            ' if depression or cross slope use Sharp Crested weir
                                            InL(X) = (TotalFlow / (GrateWeirCoefficient * (InTh(X) / InchesPerFt + DY) ^ 1.5) - 1.8 * InGw(X))
                                            '  above is used for head that includes any depression
                                            YY = InTh(X) / InchesPerFt
                                        Else ' Flat section, so just use broad crested
                                            ' Use Broad Crested weir3 4/25/2016
                                            InL(X) = (TotalFlow / (CurbWeirCoefficient * (InTh(X) / InchesPerFt) ^ 1.5))
                                            YY = InTh(X) / InchesPerFt
                                        End If ' If DepInl(X) <> 0 Then
                                        ' Dividing by the open fraction turns the needed effective
                                        ' length into a physical length. Example: 5 needed at 20%
                                        ' clogging stores 6.25.
                                        InL(X) = InL(X) / (1.0 - ClogCurbSag * 0.01)
                                        ' InL written here persists, so later sweeps of the aa
                                        ' loop take the InL > 0 branch and compute depth from this
                                        ' length instead of resizing it.
                                        If InL(X) <= 1 * SiFeetFactor Then
                                            InL(X) = 1 * SiFeetFactor
                                            EstL = InL(X) * (1 - ClogCurbSag * 0.01)
                                        Else
                                            Exit While
                                        End If
                                    End While ' Not infinity loop
                                    ' Find distance along curb from start of ramp, where the DepInl(X) intersects with slope
                                    Yt = DepSlope * InGw(X)
                                    Yds = YY
                                    ' Within the depressed width, spread is depth over DepSlope;
                                    ' beyond it, the remaining depth spreads at InSx. Example: YY
                                    ' 0.3, DepSlope 0.1, InGw 2, InSx 0.02 give Yt 0.2 and spread
                                    ' 2 + 0.1/0.02 = 7.
                                    If Yds <= Yt Then  ' Reformatted 12/20/2007 to avoid nested if statement
                                        InletSpread(X) = YY / DepSlope
                                    Else 'ok YY/InSx
                                        Arg = YY - Yt
                                        InletSpread(X) = InGw(X) + Arg / InSx(X) ' Equation 4.4-4 but w/ coeff adjustments
                                    End If
                                    InletDepth(X) = YY
                                    ' Gutter (normal) flow to end of inlet ramp - Eq 4.4-3 w/ adjustments
                                    GutterDepth(X) = YY - DY + (InSw(X) - InSx(X)) * InGw(X)
                                    If GutterDepth(X) < 0 Then GutterDepth(X) = 0
                                    ' Find spread of normal flow
                                    Yt = InSw(X) * InGw(X)
                                    Yds = GutterDepth(X)
                                    If Yds <= Yt Then
                                        GutterSpread(X) = GutterDepth(X) / InSw(X)
                                    Else
                                        Arg = GutterDepth(X) - Yt
                                        GutterSpread(X) = InGw(X) + Arg / InSx(X)
                                    End If
                                    If TotalFlow <= 0 Then
                                        InletDepth(X) = 0
                                        GutterDepth(X) = 0
                                        InletSpread(X) = 0
                                        GutterSpread(X) = 0
                                    End If
                                Case Else
                                    ' See the writeup titled "Adequacy of Characteristic Length...doc
                                    ' and follow the logic in the flow chart fig. on the last page
                                    ' First adjust for clogging
                                    L = InL(X) * (1 - ClogCurb * 0.01) 'reduced curb length
                                    If TotalFlow > 0 Then
                                        InletSpreadCalc(X, TotalFlow) ' Calculate initial spread
                                    Else
                                        InletSpread(X) = 0
                                        GutterSpread(X) = 0
                                    End If
                                    ' Te shifts the cross slope toward DepSlope by
                                    ' FrontalFlowRatio, a module field this method reads but never
                                    ' assigns.
                                    Te = InSx(X) + FrontalFlowRatio * (DepSlope - InSx(X))  ' "Average" cross slope
                                    ' Characteristic length for full interception, built from
                                    ' flow^0.42, InGs^0.3 and (1/(NVI * Te))^0.6.
                                    CharLen = CurbK * TotalFlow ^ 0.42 * InGs(X) ^ 0.3
                                    CharLen = CharLen * (1 / (NVI * Te)) ^ 0.6
                                    LsubT(X) = CharLen
                                    ' An empty length is replaced by the full-capture length, at
                                    ' least one foot, and stored back as a physical length.
                                    ' Efficiency is then 1, and later sweeps reuse the stored InL.
                                    If L = 0 Then 'First time curb inlet has been called
                                        L = CharLen
                                        If L < SiFeetFactor Then
                                            L = SiFeetFactor ' 1 foot minimum
                                        End If
                                        InL(X) = L / (1 - ClogCurb * 0.01)
                                    End If
                                    ' Keeping L at or below CharLen keeps the base of the 1.8
                                    ' power between 0 and 1, so efficiency stays within 0..1. A
                                    ' negative base with a fractional power would give NaN.
                                    If L > CharLen Then CharLen = L
                                    ' Example: L = 10, CharLen = 20 gives 1 - 0.5^1.8 = 1 - 0.287
                                    ' = 0.713, so about 71% of TotalFlow is captured.
                                    Efficiency = 1 - (1 - L / CharLen) ^ 1.8
                                    ' With neither throat height nor depression there is no
                                    ' opening, so everything bypasses.
                                    If InTh(X) = 0 And DepInl(X) = 0 Then
                                        Qc(X) = 0  ' Ok this is the no inlet case
                                    Else
                                        Qc(X) = TotalFlow * Efficiency
                                    End If
                                    Qby(X) = TotalFlow - Qc(X)
                                    If Qby(X) < 0 Then Qby(X) = 0
                                    If TotalFlow > 0 Then
                                        GutterCalc(X, TotalFlow) ' Calculate gutter depth
                                    Else ' no Q, so no depth and no spread
                                        InletDepth(X) = 0
                                        GutterDepth(X) = 0
                                    End If
                            End Select
                        Case 2 'Grate Inlet
                            Select Case InlSag(X)
                                Case 1
                                    ' Adjust for clogging
                                    A1 = GArea(X) * (1 - ClogGrateSag * 0.01) 'reduced grate area
                                    L = GtW(X) * (1 - ClogGrateSag * 0.01) 'reduced grate width
                                    InGs(X) = 0
                                    If A1 = 0 Then
                                        ' A missing grate area is sized by the orifice law to pass
                                        ' TotalFlow at DesignD, and stored as an unclogged area.
                                        A1 = TotalFlow / (0.67 * (2 * Gravity * DesignD) ^ 0.5)
                                        GArea(X) = A1 / (1 - ClogGrateSag * 0.01)
                                    End If
                                    ' First check orifice flow condition
                                    Y1 = (TotalFlow / (0.67 * A1)) ^ 2 ' Specs in API can result in negative depth, So Check this out
                                    Y1 = Y1 / (2 * Gravity)
                                    ' Then check weir flow condition
                                    Qd = 0.67 * A1 * (2 * Gravity * 1 * SiFeetFactor) ^ 0.5  ' Discharge through the draintile with one foot
                                    ' of water above
                                    Aby = Qd / (CurbWeirCoefficient * (1 * SiFeetFactor) ^ 1.5)
                                    ' Added trial grate length if user does not provide a value
                                    ' can use weir L < lt + 2* w
                                    If GtL(X) = 0 Then
                                        ' The weir runs along two ends and one side, so length is
                                        ' Aby less two widths, at least one foot.
                                        GtL(X) = Aby - 2 * L
                                        If GtL(X) <= 0 Then GtL(X) = 1 * SiFeetFactor
                                    End If
                                    ' Weir depth over a perimeter of two widths plus the length;
                                    ' the larger of this and the orifice depth is kept.
                                    Y2 = (TotalFlow / (CurbWeirCoefficient * (2 * L + GtL(X)))) ^ 0.667
                                    If Y2 >= Y1 Then ' Note: this is a repeat of the earlier test
                                        Y1 = Y2  ' So just assign it to the other to make it move faster
                                    End If
                                    ' Adds the fall across half the grate width at DepSlope.
                                    Y1 = Y1 + (GtW(X) / 2) * DepSlope ' Added 12/21/12
                                    ' From here on process like clogging is not applied
                                    ' Find distance along curb from start of ramp, where the DepInl(X) intersects
                                    Yt = DepSlope * InGw(X)
                                    Yds = Y1
                                    If Yds <= Yt Then   ' idea is to produce a spread with the depth
                                        InletSpread(X) = Y1 / DepSlope
                                    Else
                                        Arg = Y1 - Yt
                                        InletSpread(X) = InGw(X) + Arg / InSx(X)
                                    End If
                                    InletDepth(X) = Y1
                                    ' Gutter flow to end of inlet ramp - Eq 4.4-3 w/ adjustments
                                    GutterDepth(X) = Y1 - DY + (InSw(X) - InSx(X)) * InGw(X)
                                    Yt = InSw(X) * InGw(X)
                                    Yds = GutterDepth(X)
                                    If Yds <= Yt Then
                                        GutterSpread(X) = GutterDepth(X) / InSw(X)
                                    Else
                                        Arg = GutterDepth(X) - Yt
                                        GutterSpread(X) = InGw(X) + Arg / InSx(X)
                                    End If
                                    Qc(X) = TotalFlow
                                    Qby(X) = 0
                                    If TotalFlow <= 0 Then
                                        InletDepth(X) = 0
                                        GutterDepth(X) = 0
                                        InletSpread(X) = 0
                                        GutterSpread(X) = 0
                                    End If
                                Case Else
                                    ' Adjust for clogging
                                    A1 = GtL(X) * (1 - ClogGrate * 0.01) 'reduced grate length
                                    L = GtW(X) * (1 - ClogGrate * 0.01) 'reduced grate width
                                    ' Determine spread characteristics of depressed area
                                    'This is needed to calculate LT
                                    InletSpreadCalc(X, TotalFlow)
                                    ' Find the characteristic Length, LT(X) 
                                    If GtL(X) = 0 Then
                                        ' Relies on InletDepth from the InletSpreadCalc call
                                        ' above. A missing grate length is sized by the weir law
                                        ' at that depth, less two widths, at least one foot, and
                                        ' stored unclogged.
                                        TempD = TotalFlow / (CurbWeirCoefficient * (InletDepth(X)) ^ 1.5)
                                        W = TempD - 2 * GtW(X)
                                        If W <= 0 Then W = 1 * SiFeetFactor
                                        A1 = W
                                        GtL(X) = W / (1.0 - ClogGrate * 0.01)  ' Grate length 
                                    End If
                                    ' Now Q into Gutter
                                    If GoMetric = First Then
                                        K1 = 0.0828
                                    Else
                                        K1 = 0.15
                                    End If
                                    Sx = InSx(X)
                                    ' Side-flow ratio is 1/(1 + K1 V^1.8/(Sx L^2.3)); capture is
                                    ' all frontal flow plus that share of side flow. Example:
                                    ' FrontalFlowRatio 0.6 and ratio 0.2 give 0.6 + 0.2 * 0.4 =
                                    ' 0.68 of TotalFlow.
                                    TempD2 = Sx * (A1) ^ 2.3
                                    TempD2 = 1.0 + K1 * GutterVel ^ 1.8 / TempD2
                                    TempD2 = 1 / TempD2
                                    Qc(X) = TotalFlow * (FrontalFlowRatio * 1 + TempD2 * (1 - FrontalFlowRatio)) 'Orig
                                    If Qc(X) > TotalFlow Then Qc(X) = TotalFlow
                                    Qby(X) = TotalFlow - Qc(X)
                                    If TotalFlow > 0 Then
                                        GutterCalc(X, TotalFlow) ' Calculate gutter depth
                                    End If
                                    If TotalFlow <= 0 Then
                                        InletDepth(X) = 0
                                        GutterDepth(X) = 0
                                        InletSpread(X) = 0
                                        GutterSpread(X) = 0
                                    End If
                            End Select
                        Case 3 ' Comb Inlet
                            Select Case InlSag(X)
                                Case 1
                                    ' Adjust for clogging
                                    A1 = GArea(X) * (1 - ClogGrateSag * 0.01) 'reduced grate area
                                    L = GtW(X) * (1 - ClogGrateSag * 0.01) 'reduced grate width
                                    BigL = InL(X) * (1 - ClogCurbSag * 0.01) 'reduced curb length
                                    InGs(X) = 0
                                    If A1 = 0 Then
                                        A1 = TotalFlow / (0.67 * (2 * Gravity * DesignD) ^ 0.5)
                                        GArea(X) = A1 / (1 - ClogGrateSag * 0.01)
                                    End If
                                    ' First check orifice flow condition
                                    Qd = 0.67 * A1 * (2 * Gravity * 1 * SiFeetFactor) ^ 0.5
                                    ' Then check weir flow condition
                                    Aby = Qd / (CurbWeirCoefficient * (1 * SiFeetFactor) ^ 1.5)
                                    ' Added trial grate length if user does not provide a value
                                    ' Weir one foot of water above (orifice area)
                                    If GtL(X) = 0 Then
                                        GtL(X) = Aby - 2 * L
                                    End If
                                    ' Unlike the grate sag case, this floor also applies to a
                                    ' supplied nonpositive length.
                                    If GtL(X) <= 0 Then GtL(X) = 1 * SiFeetFactor
                                    If InL(X) = 0 Then
                                        InL(X) = GtL(X)
                                    End If
                                    ' Calculate performance in QScreen increments
                                    For Y2 = QScreen To 5 Step QScreen
                                        ' See if grate controls
                                        BigLq = CurbWeirCoefficient * (2 * L + GtL(X)) * Y2 ^ 1.5
                                        ' Weir flow
                                        Orifq = 0.67 * A1 * (2 * Gravity * Y2) ^ 0.5
                                        ' Orifice flow
                                        If BigLq < Orifq Then
                                            ' Grate controls flow an depth
                                            BigQ = BigLq
                                        Else ' Curb controls, if at all
                                            BigQ = Orifq ' Orifice flow
                                            BigLq = 0
                                        End If ' If BigLq < Orifq Then
                                        If Y2 > DY And BigLq = 0 Then       ' The curb has occure
                                            ' Curb flow starts only once depth exceeds DY; Dx is
                                            ' its head.
                                            Dx = Y2 - DY
                                            ' first check if Y2 is < inclined portion
                                            If Y2 <= (InTh(X) * 1.4 / InchesPerFt) Then     '4/24/2016
                                                If DepInl(X) <> 0 Or InSw(X) > InSx(X) Then
                                                    ' if depression or cross slope use Sharp Crested weir
                                                    If BigL <= 12 * SiFeetFactor Then
                                                        BigQ = BigQ + GrateWeirCoefficient * (BigL + 1.8 * InGw(X)) * Dx ^ 1.5
                                                    Else  ' too deep
                                                        BigQ = BigQ + CurbWeirCoefficient * BigL * Dx ^ 1.5
                                                    End If
                                                Else ' Flat section, so just use broad crested
                                                    ' Use Broad Crested weir 4/25/2016
                                                    BigQ = BigQ + CurbWeirCoefficient * BigL * Dx ^ 1.5
                                                End If
                                            Else 'is '4/24/2016
                                                ' Use orifice area
                                                BigQ = BigQ + 0.67 * (InTh(X) / InchesPerFt) * BigL * (2 * Gravity * (Y2 - 0.5 * InTh(X) / InchesPerFt)) ^ 0.5
                                            End If
                                        End If ' If Y2 > DY Then
                                        If BigQ >= TotalFlow Then Exit For
                                    Next
                                    ' Same half-grate-width shift as the single grate sag case.
                                    Y2 = Y2 + (GtW(X) / 2) * DepSlope
                                    'Second shift to side of gutter calc 4/18/2016
                                    InletDepth(X) = Y2 'Changed from Y1 12/18/12
                                    ' Gutter flow to end of inlet ramp - Eq 4.4-3 w/ adjustments
                                    GutterDepth(X) = Y2 - DY + (InSw(X) - InSx(X)) * InGw(X)
                                    Yt = DepSlope * InGw(X)  'YT = Longitudinal Depth
                                    Yds = Y2 'Changed from Y1 12/18/12
                                    If Yds <= Yt Then
                                        InletSpread(X) = Y2 / DepSlope   'Changed from Y1 12/18/12
                                    Else
                                        Arg = Y2 - Yt 'Changed 9/29/2017
                                        InletSpread(X) = InGw(X) + Arg / InSx(X)
                                    End If
                                    Yt = InSw(X) * InGw(X)
                                    Yds = GutterDepth(X)
                                    If Yds <= Yt Then
                                        GutterSpread(X) = GutterDepth(X) / InSw(X)
                                    Else
                                        Arg = GutterDepth(X) - Yt
                                        GutterSpread(X) = InGw(X) + Arg / InSx(X)
                                    End If
                                    Qc(X) = TotalFlow
                                    Qby(X) = 0
                                    If TotalFlow <= 0 Then
                                        InletDepth(X) = 0
                                        GutterDepth(X) = 0
                                        InletSpread(X) = 0
                                        GutterSpread(X) = 0
                                    End If
                                Case Else
                                    ' First check to see if curb controls
                                    If InL(X) > GtL(X) And GtL(X) > 0 Then
                                        ' Curb controls
                                        InletSpreadCalc(X, TotalFlow)
                                        Te = InSx(X) + FrontalFlowRatio * (DepSlope - InSx(X))  ' "Average" cross slope
                                        ' The curb length ahead of the grate (InL - GtL)
                                        ' intercepts first, and only its bypass reaches the grate.
                                        ' Example: InL 15, GtL 3 leaves 12 of curb.
                                        SLsubX = InL(X) - GtL(X) ' Curb handles this flow, so subtract
                                        QCc = TotalFlow
                                        CharLen = CurbK * QCc ^ 0.42 * InGs(X) ^ 0.3
                                        CharLen = CharLen * (1 / (NVI * Te)) ^ 0.6
                                        If SLsubX > CharLen Then CharLen = SLsubX
                                        Efficiency = 1 - (1 - SLsubX / CharLen) ^ 1.8
                                        QB = QCc * Efficiency
                                        Qgtr = QCc - QB
                                        If Qgtr < 0 Then Qgtr = 0
                                        ' TotalFlow is a module field, borrowed here so the grate
                                        ' is sized on only the flow the curb lets past. It is
                                        ' restored from QCc below, before GutterCalc reads it.
                                        TotalFlow = Qgtr  'Now only the grate flow contributes to gutter
                                        ' sloppy trick to by pass needing to write a special gutter
                                        ' only calc, Since curb flow has already been done.
                                        SpreadTemp = InletSpread(X)
                                        DepTemp = InletDepth(X)
                                        If TotalFlow > 0 Then
                                            InletSpreadCalc(X, TotalFlow)
                                        End If  ' Calculate gutter depth
                                        'Adjust for grate clogging potential
                                        L = GtW(X) * (1 - ClogGrate * 0.01) 'reduced grate width
                                        If GtL(X) = 0 Then
                                            TempD = TotalFlow / (CurbWeirCoefficient * (InletDepth(X)) ^ 1.5)
                                            W = TempD - 2 * L
                                            If W <= 0 Then W = 1 * SiFeetFactor
                                            GtL(X) = W
                                        End If
                                        If InL(X) = 0 Then
                                            InL(X) = GtL(X)
                                        End If
                                        If GoMetric = First Then
                                            K1 = 0.0828
                                        Else
                                            K1 = 0.15
                                        End If
                                        Sx = InSx(X)
                                        TempD2 = Sx * (GtL(X) * (1 - ClogGrate * 0.01)) ^ 2.3
                                        TempD2 = 1.0 + K1 * GutterVel ^ 1.8 / TempD2
                                        TempD2 = 1 / TempD2
                                        Qc(X) = TotalFlow * (FrontalFlowRatio * 1 + TempD2 * (1 - FrontalFlowRatio)) 'Orig
                                        If Qc(X) > TotalFlow Then Qc(X) = TotalFlow
                                        ' Curb capture QB is added to grate capture and capped at
                                        ' the original flow, so Qby cannot go negative.
                                        Qc(X) = Qc(X) + QB
                                        If Qc(X) > QCc Then Qc(X) = QCc
                                        Qby(X) = QCc - Qc(X)
                                        InletSpread(X) = SpreadTemp
                                        InletDepth(X) = DepTemp
                                        TotalFlow = QCc 'Restore Total flow
                                    Else ' else Curb is larger and clogs as grate controls, or if InL(X) = 0
                                        L = GtL(X) * (1 - ClogGrate * 0.01) 'reduced grate Length
                                        InletSpreadCalc(X, TotalFlow)
                                        If GtL(X) = 0 Then
                                            TempD = TotalFlow / (CurbWeirCoefficient * (InletDepth(X)) ^ 1.5)
                                            W = TempD - 2 * GtW(X)
                                            If W <= 0 Then W = 1 * SiFeetFactor
                                            L = W
                                            GtL(X) = W / (1.0 - ClogGrate * 0.01)  ' Grate length is clogged
                                        End If
                                        If InL(X) = 0 Then
                                            InL(X) = GtL(X)
                                        End If
                                        If GoMetric = First Then
                                            K1 = 0.0828
                                        Else
                                            K1 = 0.15
                                        End If
                                        Sx = InSx(X)
                                        TempD2 = Sx * (L) ^ 2.3
                                        TempD2 = 1.0 + K1 * GutterVel ^ 1.8 / TempD2
                                        TempD2 = 1 / TempD2
                                        Qc(X) = TotalFlow * (FrontalFlowRatio * 1 + TempD2 * (1 - FrontalFlowRatio)) 'Orig
                                        If Qc(X) > TotalFlow Then Qc(X) = TotalFlow
                                        Qby(X) = TotalFlow - Qc(X)
                                    End If ' If InL(X) > GtL(X) Then
                                    If TotalFlow > 0 Then
                                        GutterCalc(X, TotalFlow)
                                    End If ' Calculate gutter depth
                                    If TotalFlow <= 0 Then
                                        InletDepth(X) = 0
                                        GutterDepth(X) = 0
                                        InletSpread(X) = 0
                                        GutterSpread(X) = 0
                                    End If
                            End Select
                        Case 6 ' Next inlet 1/19/8
                            ' A zero or negative capacity is sized to the flow of each sweep, so it
                            ' also takes forward bypass that arrives only on later sweeps, and kept.
                            If InlCap(X) <= 0 Then CapSized(X) = True
                            If CapSized(X) Then InlCap(X) = TotalFlow
                            If InlCap(X) >= TotalFlow Then
                                Qc(X) = TotalFlow
                                Qby(X) = 0
                            Else
                                Qc(X) = InlCap(X)
                                Qby(X) = TotalFlow - Qc(X)
                            End If
                            Select Case InlSag(X)
                                ' In a sag the depth is fixed at DesignD, and spread and gutter
                                ' depth follow from it as in the curb sag case.
                                Case 1
                                    ' Cannot use orifce or weir formulae in Sag situation
                                    Y1 = DesignD
                                    ' Find distance along curb from start of ramp, where the DepInl(X) intersects
                                    Yt = DepSlope * InGw(X)
                                    Yds = Y1
                                    If Yds <= Yt Then  ' Reformatted 12/20/2007 to avoid nested if statement
                                        InletSpread(X) = Y1 / DepSlope
                                    Else 'ok YY/InSx
                                        Arg = Y1 - Yt
                                        InletSpread(X) = InGw(X) + Arg / InSx(X)
                                    End If
                                    InletDepth(X) = Y1
                                    ' Gutter (normal) flow to end of inlet ramp - Eq 4.4-3 w/ adjustments
                                    GutterDepth(X) = Y1 - DY + (InSw(X) - InSx(X)) * InGw(X)
                                    ' Find spread of normal flow
                                    Yt = InSw(X) * InGw(X)
                                    Yds = GutterDepth(X)
                                    If Yds <= Yt Then
                                        GutterSpread(X) = GutterDepth(X) / InSw(X)
                                    Else
                                        Arg = GutterDepth(X) - Yt
                                        GutterSpread(X) = InGw(X) + Arg / InSx(X)
                                    End If
                                Case Else
                                    ' With no inlet structure, inlet spread and depth equal the
                                    ' gutter values.
                                    GutterCalc(X, TotalFlow)
                                    ' No appurtinances, so spread and depth is same as gutter
                                    InletSpread(X) = GutterSpread(X)
                                    InletDepth(X) = GutterDepth(X)
                            End Select
                        Case 7 ' Pipe inlet 1/19/8
                            ' A pipe inlet takes all flow and leaves no surface spread or depth.
                            Qc(X) = TotalFlow
                            Qby(X) = 0
                            InletSpread(X) = 0
                            InletDepth(X) = 0
                            GutterSpread(X) = 0
                            GutterDepth(X) = 0
                        Case 5 ' Sump Grate
                            Select Case InlSag(X)
                                Case 1
                                    ' Adjust for clogging
                                    A1 = GArea(X) * (1 - ClogGrateSag * 0.01)   'reduced grate area
                                    L = GtW(X) * (1 - ClogGrateSag * 0.01)      'reduced grate width
                                    InGs(X) = 0
                                    If A1 = 0 Then
                                        A1 = TotalFlow / (0.67 * (2 * Gravity * DesignD) ^ 0.5)
                                        GArea(X) = A1 / (1 - ClogGrateSag * 0.01)
                                    End If
                                    ' First check orifice flow condition
                                    Y1 = (TotalFlow / (0.67 * A1)) ^ 2 ' Specs in API can result in negative depth, So Check this out
                                    Y1 = Y1 / (2 * Gravity)
                                    ' Then check weir flow condition
                                    Qd = 0.67 * A1 * (2 * Gravity * 1 * SiFeetFactor) ^ 0.5  ' Discharge through the draintile with one foot
                                    ' of water above
                                    Aby = Qd / (CurbWeirCoefficient * (1 * SiFeetFactor) ^ 1.5)
                                    ' Added trial grate length if user does not provide a value
                                    ' Basic Broad Crested weir uses L * H ^ 1.5
                                    ' can use weir L < lt + 2* w
                                    If GtL(X) = 0 Then
                                        ' A four-sided sump grate has a perimeter of two widths
                                        ' plus two lengths, so length is half of Aby less two
                                        ' widths.
                                        GtL(X) = (Aby - 2 * L) * 0.5
                                        If GtL(X) <= 0 Then GtL(X) = 1 * SiFeetFactor
                                    End If
                                    Y2 = (TotalFlow / (CurbWeirCoefficient * (2 * L + 2 * GtL(X)))) ^ 0.667
                                    If Y2 >= Y1 Then
                                        Y1 = Y2
                                    End If
                                    ' Spread runs both ways: twice depth over DepSlope plus the
                                    ' wider of gutter and grate widths. Example: Y1 0.2, DepSlope
                                    ' 0.02, InGw 2, GtW 3 give 2 * 10 + 3 = 23.
                                    InletSpread(X) = Y1 / DepSlope
                                    If InGw(X) > GtW(X) Then
                                        InletSpread(X) = InletSpread(X) * 2 + InGw(X)
                                    Else
                                        InletSpread(X) = InletSpread(X) * 2 + GtW(X)
                                    End If
                                    InletDepth(X) = Y1
                                    GutterDepth(X) = Y1
                                    GutterSpread(X) = InletSpread(X)
                                    Qc(X) = TotalFlow
                                    Qby(X) = 0
                                    If TotalFlow <= 0 Then
                                        InletDepth(X) = 0
                                        GutterDepth(X) = 0
                                        InletSpread(X) = 0
                                        GutterSpread(X) = 0
                                    End If
                                Case Else
                                    ' Adjust for clogging
                                    L = GtL(X) * (1 - ClogGrate * 0.01) 'reduced grate length
                                    'Takes a Physical length and diminishes it by ClogGrate
                                    'It is replaced by L such that is in wetted Perimeter
                                    ' Determine spread characteristics of depressed area
                                    'This is needed to calculate LT
                                    SpreadDrop(X, TotalFlow)  'Added 7/10/2009 to get spread consistent
                                    ' Find the characteristic Length, LT(X)
                                    'Takes effective (clogged) length "L" and makes it physical length
                                    If GtL(X) = 0 Then
                                        TempD = TotalFlow / (CurbWeirCoefficient * (InletDepth(X)) ^ 1.5)
                                        ' Halved for the four-sided perimeter, as in the sag
                                        ' branch.
                                        W = (TempD - 2 * GtW(X)) * 0.5
                                        If W <= 0 Then W = 1 * SiFeetFactor
                                        L = W
                                        GtL(X) = W / (1.0 - ClogGrate * 0.01) ' Grate length is clogged
                                    End If
                                    ' Now Q into Gutter
                                    If GoMetric = First Then
                                        K1 = 0.0828
                                    Else
                                        K1 = 0.15
                                    End If
                                    If InGw(X) > GtW(X) Then
                                        Sx = 0.01
                                    Else
                                        Sx = InSw(X)
                                    End If
                                    'Added 7/9/2009 to make it act like an inlet GIGW-GLW
                                    TempD2 = Sx * (L) ^ 2.3
                                    TempD2 = 1.0 + K1 * GutterVel ^ 1.8 / TempD2
                                    TempD2 = 1 / TempD2
                                    Qc(X) = TotalFlow * (FrontalFlowRatio * 1 + TempD2 * (1 - FrontalFlowRatio)) 'Orig
                                    ' No grate width means no capture.
                                    If GtW(X) = 0 Then Qc(X) = 0
                                    If Qc(X) > TotalFlow Then Qc(X) = TotalFlow
                                    Qby(X) = TotalFlow - Qc(X)
                                    GutterSpread(X) = InletSpread(X)
                                    GutterDepth(X) = InletDepth(X)
                                    If TotalFlow <= 0 Then
                                        InletDepth(X) = 0
                                        GutterDepth(X) = 0
                                        InletSpread(X) = 0
                                        GutterSpread(X) = 0
                                    End If
                            End Select
                    End Select
                Next X
            Next aa ' This was "multi-run"
            ' ErrorCalcStop is cleared only after every sweep finishes.
            ErrorCalcStop = False ' This was a subroutine
        Catch
            Msg = "An error occurred during inlet calculations " & _
            "on Line " & Format(X, "##0") & "." & vbCr & "Please check inlet data for integrity."
            MessageBox.Show(Msg, "Inlet Calculation Error", MessageBoxButton.OK)
            ErrorCalcStop = True
        End Try
    End Sub


End Module
