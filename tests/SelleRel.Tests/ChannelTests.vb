Imports Xunit
Imports SelleRel

' ButChOk_Click lives in the window: the tests call the routines it calls, in its order.
Public Class ChannelTests
    <Fact>
    Public Sub RectangularChannelAtAGivenFlow()
        ' 10 ft wide, 5 ft deep, n 0.03, slope 0.5 %, 100 cfs ("specified Q"): ComputeChCoords,
        ' then ComputeChannel with the flow in slot 0.
        AllocateArrays()
        ChType(1) = 0 : ChBWidth(1) = 10 : ChDepthDia(1) = 5 : ChInvEl(1) = 100
        ChannelManningN(1) = 0.03 : ChSlinv(1) = 0.5 : ChMethod(1) = 1
        ComputeChCoords()
        ChannelFlowTable(1, 0) = 100
        ComputeChannel(0)
        ' Manning 100 = 1.486/0.03·10y·(10y/(10 + 2y))^0.667·√0.005 at y = 2.167, taken at the
        ' next 0.01 step: V = 100/21.7 = 4.608, EGL depth 2.17 + 4.608²/64.32 = 2.500.
        Assert.Equal(2.17, ChDepth(1, 0), 0.005)
        Assert.Equal(4.608, ChannelVelocityTable(1, 0), 0.01)
        Assert.Equal(2.5, ChannelEglTable(1, 0), 0.01)
        ' Critical depth (q²/g)^(1/3) with q = 10 is 1.460, found in 0.01 steps.
        Assert.Equal(1.46, ChannelCriticalDepthTable(1, 0), 0.006)
    End Sub

    <Fact>
    Public Sub GivenDepthFindsTheCriticalDepthOfItsOwnFlow()
        ' "Equal increment" (method 0) passes each depth and leaves slot 0's flow from the step
        ' before (0 on the first): the same channel at 2.17 ft carries 100.2 cfs, whose critical
        ' depth, 100·y³ = 100.2²/32.16, is 1.462, found in 0.01 steps.
        AllocateArrays()
        ChType(1) = 0 : ChBWidth(1) = 10 : ChDepthDia(1) = 5 : ChInvEl(1) = 100
        ChannelManningN(1) = 0.03 : ChSlinv(1) = 0.5 : ChMethod(1) = 0
        ComputeChCoords()
        ComputeChannel(2.17)
        Assert.Equal(100.2, ChannelFlowTable(1, 0), 0.1)
        Assert.Equal(1.465, ChannelCriticalDepthTable(1, 0), 0.01)
    End Sub

    <Fact>
    Public Sub UserSectionWithoutNValuesStopsTheRun()
        AllocateArrays()
        ChType(1) = 3 : NPointsCh(1) = 3
        StationElevation(1, 0, 1) = 0 : StationElevation(1, 1, 1) = 102
        StationElevation(2, 0, 1) = 3 : StationElevation(2, 1, 1) = 100
        StationElevation(3, 0, 1) = 6 : StationElevation(3, 1, 1) = 102
        System.Windows.MessageBox.Shown.Clear()
        ErrorCalcStop = False
        ComputeChCoords()
        Assert.Equal({"Missing User-defined Channel n-Value(s)"}, System.Windows.MessageBox.Shown)
        Assert.True(ErrorCalcStop)
        Assert.Equal(0, NPointsCh(1))
    End Sub

    <Fact>
    Public Sub TrapezoidAndUserSections()
        AllocateArrays()
        ChType(1) = 1 : ChBWidth(1) = 2 : SideSlopeL(1) = 1 : SideSlopeR(1) = 1
        ComputeArea(1)
        Assert.Equal(3, ChArea(1, 0), 3)
        Assert.Equal(2 + 2 * Math.Sqrt(2), ChannelWettedPerimeterTable(1, 0), 3)
        Assert.Equal(4, ChTopWid(1, 0), 3)
        ' The same trapezoid as station-elevation points, invert 100.
        ChType(1) = 3 : ChInvEl(1) = 100
        Dim pts = {(0.0F, 102.0F), (2.0F, 100.0F), (4.0F, 100.0F), (6.0F, 102.0F)}
        For i = 0 To 3
            StationElevation(i + 1, 0, 1) = pts(i).Item1 : StationElevation(i + 1, 1, 1) = pts(i).Item2
            ChannelUserManningN(i + 1, 1) = 0.03
        Next
        ComputeArea(1)
        Assert.Equal(3, ChArea(1, 0), 3)
        Assert.Equal(4, ChTopWid(1, 0), 3)
    End Sub
End Class
