Imports Xunit
Imports StudioExpress

' Startup cannot run here (it reads My.Settings and makes WPF brushes), so each test sizes the
' arrays its job uses as Startup does and sets US units as InitializeUnits does. A job runs through
' the routine that its page's Compute button calls; the test MessageBoxStandIn records what that
' routine would have shown.
Public Class JobTests

    Public Sub New()
        GoMetric = False : Gravity = 32.16 : InchesPerFt = 12 : GutterKc = 0.56 : UnitScaleKu = 1
        ManningEquationConstant = 1.486 : UnitWeightWater = 62.4
        SIIntensity = 1 : SIPrecipFactor = 1 : MinTc = 5 : Dur = 1 : ErrorCalcStop = False
    End Sub

    <Fact>
    Public Sub ChannelDepthForKnownFlow()
        ReDim ChType(Max), ChBWidth(Max), SideSlopeL(Max), SideSlopeR(Max), ChDepthDia(Max), ChSlinv(Max), ChNvc(Max), ChMethod(Max), CompNV(Max)
        ReDim ChQ(Max, MaxPts), ChDepth(Max, MaxPts), ChArea(Max, MaxPts), ChVel(Max, MaxPts), ChWp(Max, MaxPts), ChYc(Max, MaxPts)
        ReDim ChTopWid(Max, MaxPts), ChEGL(Max, MaxPts), Shear(Max, MaxPts), ChCNV(Max, MaxPts)
        ChNo = 1 : ChType(1) = ChannelType.Trapez : ChBWidth(1) = 4 : SideSlopeL(1) = 2 : SideSlopeR(1) = 2
        ChDepthDia(1) = 3 : ChSlinv(1) = 0.5 : ChNvc(1) = 0.03 : ChMethod(1) = 1
        ' Manning at 2 ft deep: A = 16, P = 4 + 4 sqrt(5); a flow just under it is first carried at 2.00 ft.
        Dim P As Double = 4 + 4 * Math.Sqrt(5)
        Dim Q As Double = 0.999 * 1.486 / 0.03 * 16 * (16 / P) ^ 0.667 * Math.Sqrt(0.005)
        ChQ(1, 0) = Q
        Channel.ComputeChannel(0)
        Assert.False(ErrorCalcStop)
        Assert.Equal(2.0, ChDepth(1, 0), 3)
        Assert.Equal(16.0, ChArea(1, 0), 2)
        Assert.Equal(P, ChWp(1, 0), 2)
        Assert.Equal(12.0, ChTopWid(1, 0), 2)
        Assert.Equal(Q / 16, ChVel(1, 0), 2)
        Assert.Equal(2 + (Q / 16) ^ 2 / (2 * 32.16), ChEGL(1, 0), 2)
        Assert.Equal(62.4 * 2 * 0.005, Shear(1, 0), 3)
        ' Critical depth is the first 0.01 ft step where A^3 / T reaches Q^2 / g.
        Dim Crit = Function(y As Double) ((4 + 2 * y) * y) ^ 3 / (4 + 4 * y) >= Q ^ 2 / 32.16
        Assert.True(Crit(ChYc(1, 0)) And Not Crit(ChYc(1, 0) - 0.01))
        ' An arch pipe 48 in wide and 12 in high is the top half of an ellipse 4 ft by 2 ft; its
        ' critical depth, where Q^2 T = g A^3, is measured up that ellipse, not along the span.
        ChType(1) = ChannelType.ArchP : ChBWidth(1) = 48 : ChDepthDia(1) = 12 : ChMethod(1) = 0
        Channel.ComputeChannel(0.5)
        Dim Qa As Double = ChQ(1, 0)
        Dim CritA = Function(y As Double) Qa ^ 2 * 4 * Math.Sqrt(1 - y ^ 2) >= 32.16 * (2 * (Math.Asin(y) + y * Math.Sqrt(1 - y ^ 2))) ^ 3
        Assert.True(CritA(ChYc(1, 0) - 0.02) And Not CritA(ChYc(1, 0) + 0.02))
    End Sub

    <Fact>
    Public Sub WeirFlowForKnownDepth()
        ReDim WrType(Max), WrCrestLen(Max), WrSideSlope(Max), WrCoeff(Max), WrCrestEl(Max), WrTw(Max), WrMethod(Max)
        ReDim WrQ(Max, MaxPts), WrDepth(Max, MaxPts), WrArea(Max, MaxPts), WrVel(Max, MaxPts), WrTopWid(Max, MaxPts), WrEGL(Max, MaxPts), WrYc(Max, MaxPts)
        WrNo = 2 : WrType(2) = WeirType.Trapez : WrCrestLen(2) = 4 : WrSideSlope(2) = 2 : WrCoeff(2) = 3 : WrCrestEl(2) = 100
        Weirs.ComputeWeir(1)
        ' Q = C L H^1.5 + 2 (0.4 C z H^2.5) = 12 + 4.8; the flow area is 4 x 1 + 2 x 1, 8 ft wide at the top.
        Assert.Equal(16.8, WrQ(2, 0), 3)
        Assert.Equal(6.0, WrArea(2, 0), 3)
        Assert.Equal(8.0, WrTopWid(2, 0), 3)
        Assert.Equal(2.8, WrVel(2, 0), 3)
        Assert.Equal(1 + 2.8 ^ 2 / (2 * 32.16), WrEGL(2, 0), 3)
    End Sub

    <Fact>
    Public Sub WeirFlowAboveTotalDepthStopsTheRun()
        ReDim WrType(Max), WrCrestLen(Max), WrDepthDia(Max), WrCoeff(Max), WrCrestEl(Max), WrTw(Max), WrMethod(Max)
        ReDim WrQ(Max, MaxPts), WrDepth(Max, MaxPts), WrArea(Max, MaxPts), WrVel(Max, MaxPts), WrTopWid(Max, MaxPts), WrEGL(Max, MaxPts), WrYc(Max, MaxPts)
        WrNo = 1 : WrType(1) = WeirType.RectSharp : WrCrestLen(1) = 4 : WrDepthDia(1) = 1 : WrCoeff(1) = 3.33 : WrMethod(1) = 1
        ' A 4 ft crest 1 ft deep carries 13.3 cfs, not 100.
        WrQ(1, 0) = 100
        System.Windows.MessageBox.Shown.Clear()
        Weirs.ComputeWeir(0)
        Assert.Equal({"Total depth exceeded. Try smaller Q or larger depth."}, System.Windows.MessageBox.Shown)
        Assert.True(ErrorCalcStop)
        Assert.Equal(0.0F, WrDepth(1, 0))
    End Sub

    <Fact>
    Public Sub OrificeHeadForKnownFlow()
        ReDim OrType(Max), OrDia(Max), OrCoeff(Max), OrMethod(Max), OrMaxHd(Max), OrQ(Max, MaxPts), OrArea(Max, MaxPts), OrHead(Max, MaxPts), OrVel(Max, MaxPts)
        OrNo = 1 : OrType(1) = OrifType.Circular : OrDia(1) = 12 : OrMethod(1) = 1 : OrMaxHd(1) = 10 : OrificeCoefficient = 0.6
        OrQ(1, 0) = 5
        Orifice.ComputeOrifice(0)
        ' H = (Q / (C A))^2 / 2g with A = pi/4 for a 12 in orifice; a coefficient of 0 takes the program's default.
        Assert.False(ErrorCalcStop)
        Assert.Equal((5 / (0.6 * Math.PI / 4)) ^ 2 / (2 * 32.16), OrHead(1, 0), 3)
        Assert.Equal(5 / (Math.PI / 4), OrVel(1, 0), 3)
        Assert.Equal(0.6F, OrCoeff(1))
    End Sub

    <Fact>
    Public Sub InletGutterSpread()
        ReDim Inltype(Max), InGs(Max), InSw(Max), InSx(Max), InGw(Max), GtW(Max), GutterNv(Max), GutterSpread(Max, MaxPts), GutterDepth(Max, MaxPts)
        Inltype(1) = Intyp.Curb : InGs(1) = 0.01 : InSw(1) = 0.02 : InSx(1) = 0.02 : InGw(1) = 2 : GutterNv(1) = 0.016
        Inlets.GutterCalc(1, 2)
        ' A uniform cross slope gives the spread T = (Q n / (Kc Sx^1.67 S^0.5))^(1/2.67).
        Dim T As Double = (2 * 0.016 / (0.56 * 0.02 ^ 1.67 * 0.01 ^ 0.5)) ^ (1 / 2.67)
        Assert.InRange(GutterSpread(1, 0), T * 0.97, T * 1.03)
        Assert.Equal(GutterSpread(1, 0) * 0.02F, GutterDepth(1, 0), 2)
        ' A curb inlet in a sag with no length given: 0.5 cfs needs 0.5 / (3 x 0.5^1.5) = 0.47 ft
        ' under a 6 in opening, so the shortest opening, 1 ft, is taken and the weir depth over
        ' it is (0.5 / 3)^0.67.
        ReDim InlSag(Max), InL(Max), Clog(Max), DepInl(Max), InTh(Max), GtL(Max), GArea(Max)
        ReDim CapturedFlow(Max, MaxPts), FlowBypass(Max, MaxPts), InletDepth(Max, MaxPts), InletSpread(Max, MaxPts)
        WeirCoefficient = 2.3 : WeirCoefficientUS = 3 : SIFeetFactor = 1
        InNo = 1 : InlSag(1) = 1 : InTh(1) = 6
        Inlets.ComputeInlet(0.5)
        Assert.False(ErrorCalcStop)
        Assert.Equal(1.0F, InL(1))
        Assert.Equal((0.5 / 3) ^ 0.67, InletDepth(1, 0), 3)
        Assert.Equal(0.5F, CapturedFlow(1, 0))
    End Sub

    <Fact>
    Public Sub RationalHydrograph()
        ReDim IdfScaleFactors(Idf), CoeffB(Idf), CoeffD(Idf), CoeffE(Idf), CoeffF(Idf), Min5(Idf), Min15(Idf), Min30(Idf), Min60(Idf)
        ReDim DArea(Max), RunoffCoefficients(Max), TimeOfConcentration(Max), RtnPd(Max), QT(Max), HydType(Max)
        ReDim Intens(Max), Qpk(Max), Tpk(Max), Vol(Max), HydrographFlows(Pts, Max)
        Hydrology.LoadDefaultIDFData()
        HyNo = 1 : HydType(1) = All.Rational : RtnPd(1) = RpIndex.Two
        DArea(1) = 10 : RunoffCoefficients(1) = 0.5 : TimeOfConcentration(1) = 10
        Hydrology.ComputeRatHyd()
        Dim I As Double = 58.12145 / (10 + 10.3) ^ 0.8106123
        Assert.Equal(I, Intens(1), 3)
        Assert.Equal(0.5 * I * 10, Qpk(1), 3)
        ' A triangle that peaks at Tc and ends at 2 Tc.
        Assert.Equal(Qpk(1), HydrographFlows(10, 1), 3)
        Assert.Equal(0.0F, HydrographFlows(20, 1), 3)
        Assert.Equal(Qpk(1) * 10 * 60, Vol(1), 1)
        ' At 5-min steps a target of half the peak stores the inflow less the outflow triangle that
        ' ends with the inflow at 2 Tc: half the volume.
        ReDim MRStor(Max), HyStor(Pts, Max)
        Dur = 5 : QT(1) = Qpk(1) / 2
        Hydrology.ComputeRatHyd()
        Assert.Equal(Vol(1) / 2, MRStor(1), 0)
        ' A Tc shorter than MinTc is read from the curves at MinTc; an empty return period gives 0.
        Assert.Equal(Hydrology.Intensity(RpIndex.Two, 5), Hydrology.Intensity(RpIndex.Two, 2))
        Assert.Equal(0.0F, Hydrology.Intensity(RpIndex.One, 10))
        ' Modified Rational tries storm durations on a trial hydrograph at one-minute spacing, so a
        ' 5-min step picks the same duration and storage as a 1-min one; and a coefficient of 0.9
        ' scaled by 1.25 is capped at 1, as in the hydrograph itself.
        ReDim MRSDF(Max)
        HydType(1) = All.ModRational : QT(1) = 5 : RunoffCoefficients(1) = 1
        Dur = 1 : Hydrology.PreModRat()
        Dim SDF As Single = MRSDF(1), Stor As Single = MRStor(1)
        Dur = 5 : Hydrology.PreModRat()
        Assert.Equal(SDF, MRSDF(1), 3) : Assert.Equal(Stor, MRStor(1), 0)
        RunoffCoefficients(1) = 0.9 : IdfScaleFactors(RpIndex.Two) = 1.25
        Hydrology.PreModRat()
        Assert.Equal(SDF, MRSDF(1), 3) : Assert.Equal(Stor, MRStor(1), 0)
    End Sub

    <Fact>
    Public Sub GroundwaterPondStorage()
        ReDim GwPondDepth(Max), GwBtmLen(Max), GwBtmWid(Max), GwSideSlope(Max), GwPondVoids(Max)
        GwNo = 1 : GwPondDepth(1) = 2 : GwBtmLen(1) = 20 : GwBtmWid(1) = 10 : GwSideSlope(1) = 3 : GwPondVoids(1) = 40
        ' L W d + (L + W) z d^2 + 4/3 z^2 d^3, times the voids; stages above the pond are capped.
        Dim V As Double = (20 * 10 * 2 + 30 * 3 * 4 + 1.3333 * 9 * 8) * 0.4
        Assert.Equal(V, Groundwater.GetStor(2), 1)
        Assert.Equal(V, Groundwater.GetStor(5), 1)
    End Sub

    <Fact>
    Public Sub GroundwaterRecoveryOfAPond()
        ReDim GwBtmElev(Max), GwSHGWElev(Max), GwImpElev(Max), GwBtmLen(Max), GwBtmWid(Max), GwPondDepth(Max), GwSideSlope(Max), GwPondVoids(Max)
        ReDim Gwf(Max), GwKvs(Max), GwFS(Max), GwKh(Max), GwTreatVol(Max), GwCurrentCalc(Max), GwTimeTotal(Max), GwTimeUnsat(Max), GwTimeSat(Max)
        ReDim GwVolSat(Max), GwVolUnSat(Max), GwElevTreat(Max), GwElevUnsat(Max), GwFx(Max), GwFy(Max), GwFx1(Max), GwFx2(Max), GwMaxRad(Max)
        GwNo = 1 : GwBtmElev(1) = 100 : GwSHGWElev(1) = 96 : GwImpElev(1) = 86 : GwBtmLen(1) = 20 : GwBtmWid(1) = 10
        GwPondDepth(1) = 2 : GwPondVoids(1) = 100 : Gwf(1) = 0.2 : GwKvs(1) = 3 : GwFS(1) = 2 : GwKh(1) = 5 : GwTreatVol(1) = 259
        Groundwater.ComputeGroundwater()
        Assert.False(ErrorCalcStop)
        ' A 20 x 10 ft pond with upright sides holds 200 cft a foot: 259 cft stand 1.30 ft deep.
        Assert.Equal(101.3, GwElevTreat(1), 3)
        ' The 4 ft of soil above the water table take f d A = 0.2 x 4 x 200 = 160 cft, in f d / (2/3 Kvs / FS) = 0.8 days.
        Assert.Equal(160.0, GwVolUnSat(1), 2)
        Assert.Equal(0.8, GwTimeUnsat(1), 3)
        ' The other 99 cft stand 0.50 ft deep and leave through the mound: Fy = 4 / 4.5, and
        ' t = W^2 / (4 Kh Hin Fx^2) with Hin = 96 - 86 + 4/2.
        Assert.Equal(99.0, GwVolSat(1), 2)
        Assert.Equal(100.5, GwElevUnsat(1), 3)
        Assert.Equal(4 / 4.5, GwFy(1), 3)
        Assert.True(GwFx(1) > 0)
        Assert.Equal(100 / (4 * 5 * 12 * GwFx(1) ^ 2), GwTimeSat(1), 3)
        Assert.Equal(0.8 + GwTimeSat(1), GwTimeTotal(1), 3)
        ' A pond 10 ft long and 20 ft wide, a length-to-width ratio under the smallest fitted one,
        ' is read from the square curve: the mound still forms, across the 20 ft width.
        Dim FxSquare As Double = Groundwater.GetFx(GwFy(1), 1, Gwf(1))
        GwBtmLen(1) = 10 : GwBtmWid(1) = 20
        Groundwater.ComputeGroundwater()
        Assert.False(ErrorCalcStop)
        Assert.Equal(4 / 4.5, GwFy(1), 3)
        Assert.Equal(FxSquare, GwFx(1), 3)
        Assert.Equal(400 / (4 * 5 * 12 * FxSquare ^ 2), GwTimeSat(1), 3)
    End Sub

    <Fact>
    Public Sub SCSHydrographVolume()
        ReDim ActiveP(Idf), DistName(NoStorms), ActiveStorm(NoStorms), Precip(NoStorms, Idf), StmDur(NoStorms), StmTI(NoStorms)
        ReDim Pt(NoStorms, Pts), Pr(NoStorms, Pts), SCSP(Idf), SCS6(Idf), HuffP(4, Idf)
        ReDim UseWeightedVol(Max), DArea(Max), RunoffCoefficients(Max), TcMethod(Max), TimeOfConcentration(Max), LagTimes(Max), RtnPd(Max), QT(Max)
        ReDim HydType(Max), HyCurrentCalc(Max), Qpk(Max), Tpk(Max), Vol(Max), HydrographFlows(Pts, Max)
        StormMod.LoadUpStormNames()
        StormMod.LoadDefaultPrecipData()
        ActiveStorm(10) = False : ActiveStorm(4) = True
        Dur = 5 : ShapeFactor = 484
        HyNo = 1 : HydType(1) = All.NRCS : RtnPd(1) = RpIndex.Ten : DArea(1) = 640 : RunoffCoefficients(1) = 80 : TimeOfConcentration(1) = 30
        StormMod.BuildStormArrays()
        Hydrology.ComputeSCSHyd()
        ' S = 1000/80 - 10 = 2.5 in, so the 24-hr Type II depth P runs off Q = (P - 0.5)^2 / (P + 2).
        Dim P As Double = Precip(4, RpIndex.Ten)
        Dim Runoff As Double = (P - 0.5) ^ 2 / (P + 2)
        ' Tp = (Tc + Dur) / 1.7 to whole 5-min steps = 20 min; base 2.67 Tp = 55 min; qp = 484 x 1 sq mi / (20/60 hr).
        Assert.InRange(Vol(1) / (Runoff * 1452 * 55 * 60 / 2), 0.995, 1.005)
        Assert.InRange(Tpk(1), 720, 780)
        ' A 1-hr synthetic storm from the IDF curves at CN 60 (S = 6.67 in) rains for a while before
        ' it reaches 0.2 S; that early rain runs nothing off, so the volume is the full runoff depth.
        ReDim IdfScaleFactors(Idf), CoeffB(Idf), CoeffD(Idf), CoeffE(Idf), CoeffF(Idf), Min5(Idf), Min15(Idf), Min30(Idf), Min60(Idf)
        Hydrology.LoadDefaultIDFData()
        ActiveStorm(4) = False : ActiveStorm(7) = True : RunoffCoefficients(1) = 60
        StormMod.BuildStormArrays()
        Hydrology.ComputeSCSHyd()
        Dim S As Double = 1000 / 60 - 10
        P = Pt(7, 12)
        Runoff = (P - 0.2 * S) ^ 2 / (P + 0.8 * S)
        Assert.InRange(Vol(1) / (Runoff * 1452 * 55 * 60 / 2), 0.995, 1.005)
    End Sub

End Class
