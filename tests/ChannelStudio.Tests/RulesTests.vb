Imports Xunit
Imports ChannelStudio

' The rules the profile rests on, against hand values (metric, g = 9.81, K = A R^(2/3) / n).
' The compound section: overbanks 0-20 and 30-50 at 101 (n 0.05), channel 20-30 at 100 (n 0.03).
Public Class RulesTests

    Private Shared Sub Compound(X As Integer, typ As String, q As Single, rl As Single)
        Model.Sec(X, typ, q, rl, 0.03, 0, 105, 0, 101, 20, 101, 20, 100, 30, 100, 30, 101, 50, 101, 50, 105)
        MainMod.NvLOB(X) = 0.05 : MainMod.NvROB(X) = 0.05 : MainMod.BStaL(X) = 20 : MainMod.BStaR(X) = 30
    End Sub

    ' At 102 the flow splits by conveyance; the velocity head carries alpha; the centroids of the flow areas follow.
    <Fact> Public Sub Conveyance_SplitsTheFlowBetweenOverbanksAndChannel()
        Model.NewModel("Known Elevation", 102)
        Compound(1, "Channel", 50, 0)
        Hydraulics.ComputeProfile(1, False)
        Assert.Equal(11.311, MainMod.QLOB(1), 0.002)      'K=20(20/21)^(2/3)/0.05=387.2 of Kt=387.2+937.1+387.2, times 50
        Assert.Equal(27.377, MainMod.QCh(1), 0.002)       'K=20(20/12)^(2/3)/0.03=937.1 (the bank steps are channel wall)
        Assert.Equal(11.311, MainMod.QROB(1), 0.002)      'as the LOB
        Assert.Equal(1.686, MainMod.Alpha(1), 0.002)      'sum(K^3/A^2)/(Kt^3/At^2)
        Assert.Equal(0.0597, MainMod.ChEGL(1) - MainMod.ChHGL(1), 0.0002) 'alpha (50/60)^2/19.62
        Hydraulics.ComputeCentroids(MainMod.ChHGL(1), 1)
        Assert.Equal(10.0, MainMod.CentroidLOBX(1), 0.001) 'middle of the 1 m deep strip 0-20
        Assert.Equal(0.5, MainMod.CentroidLOBY(1), 0.001)  'half of 1 m
        Assert.Equal(25.0, MainMod.CentroidX(1), 0.001)    'middle of 20-30
        Assert.Equal(1.0, MainMod.CentroidY(1), 0.001)     'half of 2 m
        Assert.Equal(40.0, MainMod.CentroidROBX(1), 0.001) 'middle of 30-50
    End Sub

    ' Friction loss L Sf over the reach: L weighted by the subsection flows of both ends over
    ' RlLOB/RlCh/RlROB, Sf by average conveyance; here 300/100/300 give L = 193.2.
    <Fact> Public Sub ReachLengths_WeightedByTheSubsectionFlows()
        Model.NewModel("Known Elevation", 102)
        Compound(1, "Channel", 50, 0)
        Compound(2, "Channel", 50, 100)
        MainMod.RlLOB(2) = 300 : MainMod.RlROB(2) = 300
        Hydraulics.ComputeProfile(1, False)
        Assert.Equal(102.1533, MainMod.ChHGL(2), 0.001)   'E1 102.0597 + 193.2*(100/(K1+K2))^2 + 0.1 dhv, solved -> 102.153
    End Sub

    ' A section narrower upstream (20 m, 10 m, 20 m; no reach length, so no friction): the
    ' flow slows into section 1 (expansion 0.3) and speeds up out of section 3 (contraction 0.1).
    <Fact> Public Sub Losses_ExpansionWhereTheFlowSlows_ContractionWhereItSpeedsUp()
        Model.NewModel("Known Elevation", 101)
        Model.Trap(1, "Channel", 20, 0, 0.03, 100, 20)
        Model.Trap(2, "Channel", 20, 0, 0.03, 100, 10)
        Model.Trap(3, "Channel", 20, 0, 0.03, 100, 20)
        Hydraulics.ComputeProfile(1, False)
        Assert.Equal(100.827, MainMod.ChHGL(2), 0.001)    'y+(2/y)^2/19.62 = 101.051 + 0.3((2/y)^2/19.62 - 0.051) -> y=0.827
        Assert.Equal(101.1093, MainMod.ChHGL(3), 0.001)   'y+(1/y)^2/19.62 = 101.1251 + 0.1(0.2981 - (1/y)^2/19.62) -> y=1.109
    End Sub

    ' The bridge opening in a 10 m rectangle: abutments standing at its walls add no second
    ' wall; a 1 m pier takes its width and adds its faces; above the low chord the area stops
    ' and the chord's width adds to the perimeter.
    <Fact> Public Sub Opening_AbutmentsPiersAndLowChord()
        Model.NewModel("Known Elevation", 101)
        Model.Trap(1, "Bridge", 10, 0, 0.03, 100, 10)
        MainMod.StaAbL(1) = 0 : MainMod.StaAbR(1) = 10 : MainMod.LCrdEl(1) = 102
        Assert.Equal(12.0, Hydraulics.SectionProps(1, 101, True).P(1), 0.001)    '10 bottom + 2 walls of 1 m
        MainMod.PierStaWid(1, 0, 1) = 5 : MainMod.PierStaWid(1, 1, 1) = 1
        Dim h As Hydraulics.SecHyd = Hydraulics.SectionProps(1, 102.5, True)
        Assert.Equal(18.0, h.A(1), 0.001)                                      '9 m open, 2 m to the chord
        Assert.Equal(26.0, h.P(1), 0.001)                                      '9 bottom + 2*2 walls + 2*2 pier faces + 9 chord
    End Sub

    ' Abutment scour (Froehlich) takes Ve = Qe / Ae, the velocity of the flow that the embankment blocks,
    ' Qe its share of Q by conveyance: in a 10 m trapezoid (2:1 sides, n 0.02) 2 m deep, abutments at
    ' 4 and 18 block triangles 2 m wide and 1 m deep, far slower than the mean flow.
    <Fact> Public Sub AbutmentScour_TakesTheVelocityOfTheBlockedFlow()
        Model.NewModel("Known Elevation", 102)
        Model.Trap(1, "Bridge", 30, 0, 0.02, 100, 10, 2)
        MainMod.StaAbL(1) = 4 : MainMod.StaAbR(1) = 18 : MainMod.ScourD50(1) = 2 : MainMod.HgUp(1) = 102
        Hydraulics.ComputeScour(1, 30)
        Assert.Equal(1.3136, MainMod.ScourDepthAbutL(1), 0.001) 'Ve=30/28*((1/5^0.5)/(28/(10+4*5^0.5)))^(2/3)=0.483, Fr=Ve/(9.81*0.5)^0.5: 0.5(2.27(2/0.5)^0.43 Fr^0.61+1)
        Assert.Equal(1.3136, MainMod.ScourDepthAbutR(1), 0.001) 'the same triangle on the right; the mean velocity 30/28 gave 1.823
    End Sub

    ' Average conveyance, average friction slope and geometric mean (RadACEq/AFSEq/GMEq).
    <Fact> Public Sub FrictionSlope_ByTheChosenMethod()
        MainMod.FrSlMethod = 0
        Assert.Equal(0.004444, Hydraulics.ReachSf(10, 100, 10, 200), 0.000001)  '(20/300)^2
        MainMod.FrSlMethod = 1
        Assert.Equal(0.00625, Hydraulics.ReachSf(10, 100, 10, 200), 0.000001)   '((10/100)^2+(10/200)^2)/2
        MainMod.FrSlMethod = 2
        Assert.Equal(0.005, Hydraulics.ReachSf(10, 100, 10, 200), 0.000001)     'sqrt(0.01*0.0025)
        MainMod.FrSlMethod = 0
    End Sub

    ' ComputeIneffAreas marks the overbanks beside a bridge (abutments 15 and 35, road 103)
    ' ineffective; below 103 they carry nothing, above it all; a blocked one raises the ground.
    <Fact> Public Sub IneffectiveAreas_BesideABridge()
        Model.NewModel("Known Elevation", 102)
        Compound(1, "Channel", 50, 0)
        Compound(2, "Bridge", 50, 20)
        Compound(3, "Channel", 50, 20)
        MainMod.StaAbL(2) = 15 : MainMod.StaAbR(2) = 35 : MainMod.HCrdEl(2) = 103 : MainMod.LCrdEl(2) = 102.5
        Hydraulics.ComputeIneffAreas()
        For Each S As Integer In {1, 3}
            Assert.Equal(15.0!, MainMod.StaInEffL(0, S)) : Assert.Equal(103.0!, MainMod.StaInEffL(1, S)) 'left abutment, road
            Assert.Equal(35.0!, MainMod.StaInEffR(0, S)) : Assert.Equal(103.0!, MainMod.StaInEffR(1, S)) 'right abutment, road
        Next
        Assert.Equal(5.0, Hydraulics.SectionProps(1, 102).A(0), 0.001)    '15-20 at 1 m
        Assert.Equal(5.0, Hydraulics.SectionProps(1, 102).A(2), 0.001)    '30-35 at 1 m
        Assert.Equal(50.0, Hydraulics.SectionProps(1, 103.5).A(0), 0.001) '0-20 at 2.5 m
        MainMod.InEffLB(1) = True
        Assert.Equal(20.0, Hydraulics.SectionProps(1, 103.5).A(0), 0.001) '0-15 at 0.5 m + 15-20 at 2.5 m
    End Sub

    ' The barrel's normal depth of a pipe (the profile's culvert test takes a box): Manning at n 0.013,
    ' slope 0.5/50, to the routine's steps.
    <Fact> Public Sub Culvert_PipeNormalDepth()
        Model.NewModel("Known Elevation", 101)
        Model.Trap(1, "Culvert", 0, 20, 0.013, 100, 10)
        MainMod.InvD(1) = 100 : MainMod.InvU(1) = 100.5 : MainMod.BrWid(1) = 50
        MainMod.PRise(1) = 1 : MainMod.QCh(1) = 1.199
        CulvertMod.NormalDepth(1)
        Assert.Equal(0.5, MainMod.Ndepth(1), 0.005)        'half full D=1: A=pi/8, R=1/4, Q=1/0.013*0.3927*0.25^(2/3)*0.1 = 1.199
    End Sub

    ' A section interpolated between two rectangles keeps their walls; stations and ground go by the river station.
    <Fact> Public Sub Interpolate_KeepsTheWallsOfTwoRectangles()
        NewModel("Known")
        Sec(1, "Channel", 10, 100, 0.03, 0, 104, 0, 100, 10, 100, 10, 104)
        Sec(3, "Channel", 10, 100, 0.03, 0, 102, 0, 98, 20, 98, 20, 102)
        MainMod.RiverSta(1) = 0 : MainMod.RiverSta(2) = 25 : MainMod.RiverSta(3) = 100 : MainMod.SecNo = 2
        Hydraulics.Interpolate()
        Dim pts = Enumerable.Range(1, 4).Select(Function(I) (MainMod.StaEl(I, 0, 2), MainMod.StaEl(I, 1, 2))).ToArray()
        Assert.Equal({(0!, 103.5!), (0!, 99.5!), (12.5!, 99.5!), (12.5!, 103.5!)}, pts)   'f=1/4: width 10+0.25*10, bed 100-0.25*2, top 104-0.25*2
        Assert.Equal(0!, MainMod.StaEl(5, 1, 2))
    End Sub

    ' The right end of a section: its station, and the elevation there that caps a right ineffective area.
    <Fact> Public Sub FindMaxSta_GivesTheRightEndAndItsElevation()
        NewModel("Known")
        Sec(1, "Channel", 10, 100, 0.03, 0, 104, 2, 100, 12, 100, 15, 106)
        Assert.Equal(15!, Hydraulics.FindMaxSta(1))
        Assert.Equal(106!, MainMod.MaxElevRt)
    End Sub

End Class
