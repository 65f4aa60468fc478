Imports Xunit
Imports VeldaTix

' The message boxes of ComputeSCSHyd go to the test stand-in, which records their texts. The reach
' tests set the routing coefficients that PreReach and PreReachMC leave and go through the routines
' that the OK buttons and Run all call.
Public Class HydrographTests
    <Fact>
    Public Sub ScsUnitHydrograph()
        AllocateArrays()
        CN(1) = 80 : AR(1) = 64 : TcMethod(1) = "User" : Tc(1) = 10
        StormIndex = 4 : Pt(4, 1, 1) = 0.5
        For x = 2 To 99 : Pt(4, x, 1) = 3 : Next
        ComputeSCSHyd()
        ' S = 1000 / 80 - 10 = 2.5 in: the first 0.5 in (0.2 S) gives no runoff, the rest of the 3 in
        ' gives (3 - 0.5)² / (3 + 0.8 S) = 1.25 in, all in minute 2. Tp = (Tc + 1) / 1.7 = 6.5, taken
        ' as 6 min, base 8/3 Tp = 16 min; qp = 484 × (64/640 sq mi) / (6/60 h) = 484 cfs an inch.
        Assert.Equal(1.25 * 484, Qpk(1, 1), 2)
        Assert.Equal(7, Tpk(1, 1))
        Assert.Equal(1.25 * 484 / 2, Hyd(4, 1, 1), 2)   ' rising: minute 3 of the unit hydrograph
        Assert.Equal(1.25 * 484 / 2, Hyd(12, 1, 1), 2)  ' falling: 5 of its 10 minutes
        Assert.Equal(0, Hyd(18, 1, 1))
        ' 1.25 in over 64 ac.
        Assert.Equal(1.25 / 12 * 64 * 43560, Vol(1, 1), 1.0)
        ' Rain below 0.2 S (0.1 and 0.3 in) runs nothing off: the same 1.25 in, one minute later.
        AllocateArrays()
        CN(1) = 80 : AR(1) = 64 : TcMethod(1) = "User" : Tc(1) = 10
        StormIndex = 4 : Pt(4, 1, 1) = 0.1 : Pt(4, 2, 1) = 0.3
        For x = 3 To 99 : Pt(4, x, 1) = 3 : Next
        ComputeSCSHyd()
        Assert.Equal(1.25 * 484, Qpk(1, 1), 2)
        Assert.Equal(8, Tpk(1, 1))
        Assert.Equal(1.25 / 12 * 64 * 43560, Vol(1, 1), 1.0)
    End Sub

    <Fact>
    Public Sub ScsTimeStepOverHalfTheTimeToPeakStopsTheRun()
        AllocateArrays()
        CN(1) = 80 : AR(1) = 64 : TcMethod(1) = "User" : Tc(1) = 1
        System.Windows.MessageBox.Shown.Clear()
        BatchRun = True : Qpk(1, 1) = 7
        ComputeSCSHyd()
        ' Tp = (1 + 1) / 1.7, taken as 1 min: the 1-minute step is over half of it.
        Assert.Contains("is > 50% of the Time to Peak", Assert.Single(System.Windows.MessageBox.Shown))
        Assert.False(BatchRun)
        Assert.Equal(7, Qpk(1, 1))
    End Sub

    <Fact>
    Public Sub RationalTriangle()
        AllocateArrays()
        IdfType = "FHA" : MinTc = 5
        CoeffB(1) = 60 : CoeffD(1) = 10 : CoeffE(1) = 1      ' i = 60 / (10 + 10) = 3 in/hr
        Tc(1) = 10 : CN(1) = 0.5 : Cf(1) = 1 : AR(1) = 10 : ALF(1) = 1 : RLF(1) = 1.5
        Hyd(5, 1, 2) = 99
        ComputeRatHyd()
        ' Q = C i A = 15 cfs at Tc, back to zero at 2.5 Tc; volume = Tc Q (ALF + RLF) / 2 × 60.
        Assert.Equal(15, Qpk(1, 1), 3)
        Assert.Equal(10, Tpk(1, 1))
        Assert.Equal(7.5, Hyd(5, 1, 1), 3)
        Assert.Equal(5, Hyd(20, 1, 1), 3)
        Assert.Equal(0, Hyd(25, 1, 1), 3)
        Assert.Equal(11250, Vol(1, 1), 1)
        ' An inactive frequency is cleared.
        Assert.Equal(0, Hyd(5, 1, 2))
        Assert.Equal(0, Qpk(1, 2))
    End Sub

    <Fact>
    Public Sub RationalCoefficientCapAndTimeStep()
        AllocateArrays()
        IdfType = "FHA" : MinTc = 5
        CoeffB(1) = 60 : CoeffD(1) = 10 : CoeffE(1) = 1
        Tc(1) = 10 : CN(1) = 0.9 : Cf(1) = 1.25 : AR(1) = 10 : ALF(1) = 1 : RLF(1) = 1.5
        Dur = 2
        ComputeRatHyd()
        ' Cf × C is held to 1; at a 2-minute step ordinate n holds minute 2n (peak at minute 10).
        Assert.Equal(30, Qpk(1, 1), 3)
        Assert.Equal(30, Hyd(5, 1, 1), 3)
        Assert.Equal(10, Hyd(10, 1, 1), 3)
    End Sub

    <Fact>
    Public Sub JunctionAddsEarlierSelectedHydrographs()
        AllocateArrays()
        Triangle(1, 10) : Triangle(2, 20) : Triangle(4, 50)
        HydType(1) = "Rational" : AR(1) = 10
        HydType(2) = "Reach" : AR(2) = 5
        HNo = 3
        ComboSel(3, 1) = True : ComboSel(3, 2) = True : ComboSel(3, 4) = True
        AddHydrographs()
        ' Only hydrographs numbered below the junction are added, and only runoff areas count.
        Assert.Equal(30, Hyd(10, 3, 1), 3)
        Assert.Equal(30, Qpk(3, 1), 3)
        Assert.Equal(10, Tpk(3, 1))
        Assert.Equal(27000, Vol(3, 1), 1)
        Assert.Equal(10, AR(3), 3)
    End Sub

    <Fact>
    Public Sub ReachRoutingLagsAndAttenuates()
        AllocateArrays()
        Triangle(1, 10)
        HNo = 2 : InflowA(2) = 1 : Rcf(2, 1) = 0.5
        ComputeReach()
        ' O(t) = (1 - Rcf) O(t-1) + Rcf I(t-1), seeded with inflow ordinate 1.
        Assert.Equal(0.5, Hyd(1, 2, 1), 4)
        Assert.Equal(0.75, Hyd(2, 2, 1), 4)
        Assert.Equal(9.2507, Qpk(2, 1), 3)
        Assert.Equal(12, Tpk(2, 1))
        Assert.Equal(9059.06, Vol(2, 1), 0)
        ' The tail ends once the flow falls under 0.01 cfs after the inflow peak.
        Assert.Equal(0, Hyd(99, 2, 1))
    End Sub

    <Fact>
    Public Sub MuskingumCungeKeepsVolumeAndClampsNegatives()
        AllocateArrays()
        Triangle(1, 10)
        HNo = 2 : InflowA(2) = 1
        ReachC1(2, 1) = 0.2 : ReachC2(2, 1) = 0.3 : ReachC3(2, 1) = 0.5
        ComputeReachMC()
        Assert.Equal(0.2, Hyd(1, 2, 1), 4)
        Assert.Equal(0.8, Hyd(2, 2, 1), 4)
        Assert.Equal(9.2004, Qpk(2, 1), 3)
        Assert.Equal(12, Tpk(2, 1))
        Assert.InRange(Vol(2, 1), 8990, 9000)
        ' A negative C1 gives a negative first ordinate, which is set to zero.
        ReachC1(2, 1) = -0.1 : ReachC2(2, 1) = 0.6 : ReachC3(2, 1) = 0.5
        ComputeReachMC()
        Assert.Equal(0, Hyd(1, 2, 1))
    End Sub

    <Fact>
    Public Sub MuskingumCungeStopsTheRunOnACircularReach()
        AllocateArrays()
        Triangle(1, 10)
        HNo = 2 : InflowA(2) = 1 : ReachType(2) = "Circular" : Hyl(2) = 2
        Cl(2) = 1000 : BS(2) = 1 : ReachX(2) = 2 : ReachM(2) = 1.25
        System.Windows.MessageBox.Shown.Clear()
        BatchRun = True
        PreReachMC()
        ' A pipe has no top width for the weighting factor, so no NaN coefficients are left to route.
        Assert.Contains("not applicable to Muskingum-Cunge", Assert.Single(System.Windows.MessageBox.Shown))
        Assert.False(BatchRun)
    End Sub

    <Fact>
    Public Sub DiversionMethods()
        AllocateArrays()
        Triangle(1, 30)
        InflowA(2) = 1
        ' 1: flow above DivertQ goes to the next slot.
        DivertMethod(2) = 1 : DivertQ(2) = 10
        ComputeDivert(2)
        Assert.Equal(10, Qpk(2, 1), 3)
        Assert.Equal(20, Hyd(10, 3, 1), 3)
        ' 2: the slot keeps DivertRatio of the inflow.
        DivertMethod(2) = 2 : DivertRatio(2) = 0.25
        ComputeDivert(2)
        Assert.Equal(7.5, Hyd(10, 2, 1), 3)
        Assert.Equal(22.5, Qpk(3, 1), 3)
        ' 3: whole ordinates until DivertVol is reached (the crossing ordinate taken in full).
        DivertMethod(2) = 3 : DivertVol(2) = 5000
        ComputeDivert(2)
        Assert.Equal(21, Hyd(7, 2, 1), 3)
        Assert.Equal(0, Hyd(8, 2, 1))
        Assert.Equal(24, Hyd(8, 3, 1), 3)
        Assert.Equal(5040, Vol(2, 1), 1)
        Assert.Equal(27000 - 5040, Vol(3, 1), 1)
    End Sub
End Class
