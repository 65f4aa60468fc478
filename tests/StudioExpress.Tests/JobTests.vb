Imports Xunit
Imports StudioExpress

' Startup cannot run here (it reads My.Settings and makes WPF brushes), and every Compute* routine
' that can show a MessageBox cannot be compiled without WPF. Each test therefore sizes the arrays
' its job uses as Startup does, sets US units as InitializeUnits does, and runs the job's
' calculation steps that touch no WPF.
Public Class JobTests

    Public Sub New()
        GoMetric = False : Gravity = 32.2 : InchesPerFt = 12 : GutterKc = 0.56 : UnitScaleKu = 1
        SIIntensity = 1 : SIPrecipFactor = 1 : MinTc = 5 : Dur = 1
    End Sub

    <Fact>
    Public Sub ChannelTrapezoidSection()
        ReDim ChType(Max), ChBWidth(Max), SideSlopeL(Max), SideSlopeR(Max), ChArea(Max, MaxPts), ChWp(Max, MaxPts), ChTopWid(Max, MaxPts)
        ChNo = 1 : ChType(1) = ChannelType.Trapez : ChBWidth(1) = 4 : SideSlopeL(1) = 2 : SideSlopeR(1) = 2
        Channel.ComputeArea(2)
        Assert.Equal(16.0F, ChArea(1, 0), 3)
        Assert.Equal(4 + 4 * Math.Sqrt(5), ChWp(1, 0), 3)
        Assert.Equal(12.0F, ChTopWid(1, 0), 3)
    End Sub

    <Fact>
    Public Sub WeirTrapezoidFlowArea()
        ReDim WrType(Max), WrCrestLen(Max), WrSideSlope(Max), WrArea(Max, MaxPts), WrTopWid(Max, MaxPts)
        WrNo = 2 : WrType(2) = WeirType.Trapez : WrCrestLen(2) = 4 : WrSideSlope(2) = 2
        Weirs.ComputeAreaWr(1)
        Assert.Equal(6.0F, WrArea(2, 0), 3)
        Assert.Equal(8.0F, WrTopWid(2, 0), 3)
    End Sub

    <Fact>
    Public Sub OrificeHeadForFlow()
        ReDim OrType(Max), OrDia(Max), OrCoeff(Max), OrArea(Max, MaxPts), OrHead(Max, MaxPts)
        OrNo = 1 : OrType(1) = OrifType.Circular : OrDia(1) = 12 : OrificeCoefficient = 0.6
        Orifice.ComputeAreaOr()
        Orifice.ComputeOrH(5)
        ' H = (Q / (C A))^2 / 2g; a coefficient of 0 takes the program's default.
        Assert.Equal((5 / (0.6 * Math.PI / 4)) ^ 2 / 64.4, OrHead(1, 0), 3)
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
        ' A Tc shorter than MinTc is read from the curves at MinTc; an empty return period gives 0.
        Assert.Equal(Hydrology.Intensity(RpIndex.Two, 5), Hydrology.Intensity(RpIndex.Two, 2))
        Assert.Equal(0.0F, Hydrology.Intensity(RpIndex.One, 10))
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
    Public Sub TypeIIStormReachesItsDepth()
        ReDim ActiveP(Idf), DistName(NoStorms), ActiveStorm(NoStorms), Precip(NoStorms, Idf), StmDur(NoStorms), StmTI(NoStorms)
        ReDim Pt(NoStorms, Pts), Pr(NoStorms, Pts), RtnPd(Max), SCSP(Idf), SCS6(Idf), HuffP(4, Idf)
        StormMod.LoadUpStormNames()
        StormMod.LoadDefaultPrecipData()
        ActiveStorm(10) = False : ActiveStorm(4) = True
        HyNo = 1 : RtnPd(1) = RpIndex.Ten
        StormMod.BuildStormArrays()
        Assert.Equal(4, StormIndex)
        ' The 24-hour mass curve ends at the 10-yr depth, and the increments add up to it.
        Assert.Equal(Precip(4, RpIndex.Ten), Pt(4, 1440), 1)
        Dim Sum As Single = 0
        For T = 1 To 1440 : Sum += Pr(4, T) : Next
        Assert.Equal(Pt(4, 1440), Sum, 2)
    End Sub

End Class
