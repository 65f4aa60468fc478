Imports Xunit
Imports SelleRel

' ComputeCulv and GetHgDn hold MessageBox calls, so they do not load without WPF: the tests go
' through the depth, scour and overtopping routines that ComputeCulv and ButCulvOk_Click call.
Public Class CulvertTests
    Private Shared Sub RoundPipe(rise As Single, q As Single)
        AllocateArrays()
        CuShape(1) = 0 : PRise(1) = rise : PSpan(1) = rise : ChannelFlow(1) = q
        InvU(1) = 100.5 : InvD(1) = 100 : RoadwayLevel(1) = 50 : CulvertManningN(1) = 0.012
    End Sub

    <Fact>
    Public Sub RoundPipeNormalDepthCarriesTheFlow()
        RoundPipe(3, 20)
        NormalDepth()
        Dim theta = 2 * Math.Acos(1 - 2 * NDepth(1) / 3)
        Dim area = 9 / 8 * (theta - Math.Sin(theta)), radius = 3 / 4 * (1 - Math.Sin(theta) / theta)
        Dim manningQ = 1.486 / 0.012 * area * radius ^ (2 / 3) * 0.01 ^ 0.5
        Assert.InRange(manningQ, 19.6, 20.6)
        ' A flat or adverse barrel runs full.
        InvU(1) = 99
        NormalDepth()
        Assert.Equal(3, NDepth(1))
    End Sub

    <Fact>
    Public Sub RoundPipeCriticalDepthHasFroudeOne()
        RoundPipe(3, 20)
        CriticalDepth()
        Dim dc = DischargeCoefficient(1)
        Dim theta = 2 * Math.Acos(1 - 2 * dc / 3)
        Dim area = 9 / 8 * (theta - Math.Sin(theta)), top = 3 * Math.Sin(theta / 2)
        Assert.InRange(20 ^ 2 * top / (32.16 * area ^ 3), 0.95, 1.05)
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
