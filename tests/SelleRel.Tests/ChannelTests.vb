Imports Xunit
Imports SelleRel

' ComputeChannel and ComputeChCoords hold MessageBox calls, so they do not load without WPF: the
' tests go through the section and critical-depth routines that the rating (ButChOk_Click) uses.
Public Class ChannelTests
    <Fact>
    Public Sub RectangularCriticalDepth()
        AllocateArrays()
        ChType(1) = 0 : ChBWidth(1) = 10 : ChDepthDia(1) = 5 : ChannelFlowTable(1, 0) = 100
        ChCritical()
        ' dc = (q² / g)^(1/3) with q = 10, found in 0.01 steps.
        Assert.InRange(ChannelCriticalDepthTable(1, 0), 1.455, 1.475)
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
