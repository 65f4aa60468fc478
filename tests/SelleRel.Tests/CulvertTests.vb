Imports Xunit
Imports SelleRel

' ButCulvOk_Click lives in the window: the tests call the routines it calls, in its order.
Public Class CulvertTests
    Private Shared Sub RoundPipe(rise As Single, q As Single)
        AllocateArrays()
        CuShape(1) = 0 : PRise(1) = rise : PSpan(1) = rise : ChannelFlow(1) = q
        InvU(1) = 100.5 : InvD(1) = 100 : CulvLength(1) = 50 : CulvertManningN(1) = 0.012
    End Sub

    <Fact>
    Public Sub RoundPipeUnderOutletThenInletControl()
        ' A 3 ft concrete pipe, projecting inlet, 50 ft at 1 %, tailwater 104 above the upstream
        ' crown (103.5), so the barrel runs full: ComputeJunctionLoss once, ComputeCulv per flow.
        RoundPipe(3, 20)
        StartHG(1) = "Known Elevation" : KnownElev(1) = 104
        ComputeJunctionLoss()
        ComputeCulv()
        ' Manning A·R^(2/3) = 20·0.012/(1.486·0.1) gives yn = 1.079 and the minimum specific
        ' energy yc = 1.435, both found in 0.01 rad steps of the central angle.
        Assert.Equal(1.079, NDepth(1), 0.01)
        Assert.Equal(1.435, CritDepth(1), 0.02)
        ' 20 cfs, outlet control: A = 0.78525·9 = 7.067, V = 2.830, hv = 0.1245,
        ' Sf = (20·0.012/(1.486·7.067·0.75^0.667))² = 0.000767, HW = 104 + 50·Sf + 0.5·hv
        ' (entrance loss 0.5) = 104.10; inlet control, 100.5 + 3·(0.0317·1.634² + 0.69 - 0.005),
        ' is only 102.81.
        Assert.False(InlControl(1))
        Assert.Equal(104.1006, HglJunction(1), 0.005)
        ' 100 cfs, inlet control: Q/(A·√D) = 100/(7.0686·1.732) = 8.168,
        ' HW = 100.5 + 3·(0.0317·8.168² + 0.69 - 0.005) = 108.90 over outlet control's 106.51.
        ChannelFlow(1) = 100
        ComputeCulv()
        Assert.True(InlControl(1))
        Assert.Equal(108.8995, HglJunction(1), 0.005)
    End Sub

    <Fact>
    Public Sub AdverseBarrelNormalDepthIsFull()
        RoundPipe(3, 20)
        InvU(1) = 99
        NormalDepth()
        Assert.Equal(3, NDepth(1))
    End Sub

    <Fact>
    Public Sub SteepPipeJumpIsSweptOutBelowALowTailwater()
        ' A 4 ft pipe, 100 ft at 5 %, 40 cfs, tailwater 103: the barrel enters at critical depth
        ' (1.89) and runs supercritical to 0.988 at the outlet (standard step towards yn = 0.92).
        ' The momentum Q²/(g·A) + ȳ·A of the 3 ft tailwater, 18.5 with centroid depth ȳ = 1.34, is
        ' below that of the supercritical stream, 21.6, so no jump stands in the barrel.
        RoundPipe(4, 40)
        InvU(1) = 105 : CulvLength(1) = 100
        StartHG(1) = "Known Elevation" : KnownElev(1) = 103
        ComputeJunctionLoss()
        ComputeCulv()
        Assert.Equal(106.89, HglUp(1), 0.02)
        Assert.False(Jump(1))
        Assert.Equal(100.988, HglDown(1), 0.01)
    End Sub

    <Fact>
    Public Sub CohesionlessScourOfARoundPipe()
        RoundPipe(4, 50)
        ScourSoilType(1) = 0 : ScourStdDev(1) = 2 : ScourDropHt(1) = 0 : SLInv(1) = 0
        ComputeScour(50)
        Assert.Equal(3.657, ScourDepth(1), 2)
        Assert.Equal(29.84, ScourLength(1), 1)
        Assert.Equal(ScourLength(1) * 0.4, ScourLoc(1), 3)
    End Sub

    <Fact>
    Public Sub ScourCoefficientsFollowSlopeAndDropBands()
        RoundPipe(2, 10)
        SLInv(1) = 0.035
        Assert.Equal(1.055, GetScourCs("Depth"), 3)
        Assert.Equal(1.28, GetScourCs("Width"), 3)
        SLInv(1) = 0.1
        Assert.Equal(1.12, GetScourCs("Depth"), 3)
        ' An adverse barrel takes the flat-barrel depth coefficient.
        SLInv(1) = -0.01
        Assert.Equal(1.0, GetScourCs("Depth"), 3)
        ' The drop is clamped to four rises.
        ScourDropHt(1) = 20
        Assert.Equal(1.34, GetScourCh("Depth"), 3)
        Assert.Equal(0.73, GetScourCh("Length"), 3)
    End Sub

    <Fact>
    Public Sub RoadwayProfileOvertoppingDepth()
        AllocateArrays()
        TopStaEl(1, 0, 1) = 0 : TopStaEl(1, 1, 1) = 10
        TopStaEl(2, 0, 1) = 20 : TopStaEl(2, 1, 1) = 8
        TopStaEl(3, 0, 1) = 40 : TopStaEl(3, 1, 1) = 10
        Assert.Equal(0.5, CSng(GetAveDepth(9)), 3)
        Assert.Equal(20, RdTopWid(1), 3)
        Assert.Equal(40, FindMaxSta(1))
        Assert.Equal(10, ElAtMaxSta)
        ' Below the low point nothing flows over the road.
        Assert.Equal(0, CSng(GetAveDepth(7)))
        Assert.Equal(0, RdTopWid(1))
    End Sub
End Class
