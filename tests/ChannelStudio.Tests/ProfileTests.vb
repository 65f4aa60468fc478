Imports Xunit
Imports ChannelStudio

' Compute (btnCompute_Click): the water-surface profile through channels, a bridge and a weir,
' against levels worked out by hand (metric, g = 9.81, Manning K = A R^(2/3) / n).
Public Class ProfileTests

    ' A trapezoidal channel, bottom 10 m, side slopes 2:1, n 0.02, bed slope 0.001, started at
    ' normal depth: the depth stays normal upstream.
    <Fact> Public Sub PrismaticChannel_StaysAtNormalDepth()
        Model.NewModel("Normal Depth")
        For X As Integer = 1 To 3
            Model.Trap(X, "Channel", 16.75, 100, 0.02, 100 + 0.1! * (X - 1), 10, 2)
        Next
        Hydraulics.ComputeProfile(1, False)
        For X As Integer = 1 To 3
            Assert.Equal(1.0, MainMod.ChHGL(X) - MainMod.ChInvEl(X), 0.001)  'y=1: A=12, P=10+2*5^0.5, Q=12/0.02*(12/14.472)^(2/3)*0.001^0.5 = 16.746
            Assert.Equal(0.0993, MainMod.ChEGL(X) - MainMod.ChHGL(X), 0.001) 'V=16.75/12=1.396, hv=V^2/19.62
            Assert.Equal(1.396, MainMod.VelCh(X), 0.002)
            Assert.Equal(14.0, MainMod.TopWid(X), 0.002)                     '10+2*2*1
        Next
    End Sub

    ' A rectangular channel 10 m wide, n 0.02, at slope 0.02 is steep: a subcritical run has no subcritical answer and
    ' takes critical depth; a supercritical run from upstream holds normal depth.
    <Fact> Public Sub SteepChannel_MeetsCriticalDepth_SupercriticalKeepsNormalDepth()
        Model.NewModel("Normal Depth")
        For X As Integer = 1 To 3
            Model.Trap(X, "Channel", 14.6, 100, 0.02, 100 + 2 * (X - 1), 10)
        Next
        Hydraulics.ComputeProfile(1, False)
        For X As Integer = 1 To 3
            Assert.Equal(0.601, MainMod.ChHGL(X) - MainMod.ChInvEl(X), 0.002) 'yc=(Q^2/(b^2 g))^(1/3)=(14.6^2/(100*9.81))^(1/3)
            Assert.Equal(0.601, MainMod.Cd(X), 0.002)                        'the same yc
        Next
        Hydraulics.ComputeProfile(1, True)
        For X As Integer = 1 To 3
            Assert.Equal(0.4, MainMod.ChHGL(X) - MainMod.ChInvEl(X), 0.002)  'y=0.4: Q=4/0.02*(4/10.8)^(2/3)*0.02^0.5 = 14.59
        Next
    End Sub

    ' A flat 20 m channel (n 0.03) with a bridge at section 2: abutments at 5 and 15, the deck
    ' 10 m wide, reaches of 20 m, and downstream the known level tw.
    Private Shared Sub BridgeModel(q As Single, tw As Single, lowChord As Single, road As Single)
        Model.NewModel("Known Elevation", tw)
        Model.Trap(1, "Channel", q, 0, 0.03, 100, 20)
        Model.Trap(2, "Bridge", q, 20, 0.03, 100, 20)
        Model.Trap(3, "Channel", q, 20, 0.03, 100, 20)
        MainMod.BrWid(2) = 10 : MainMod.LCrdEl(2) = lowChord : MainMod.HCrdEl(2) = road
        MainMod.StaAbL(2) = 5 : MainMod.StaAbR(2) = 15
    End Sub

    ' Q 30, 2 m deep downstream, a 1 m pier: 9 m open. Expansion loss 0.3 below the bridge,
    ' contraction 0.1 above, friction over the reaches and the deck by average conveyance.
    ' Contraction and pier scour (D50 2 mm, round pier) by the HEC-18 equations.
    <Fact> Public Sub Bridge_EnergyBalanceThroughTheOpening_AndScour()
        BridgeModel(30, 102, 103, 104)
        MainMod.PierStaWid(1, 0, 2) = 10 : MainMod.PierStaWid(1, 1, 2) = 1 : MainMod.ScourD50(2) = 2
        Hydraulics.ComputeProfile(1, False)
        Assert.Equal(101.925, MainMod.HgDn(2), 0.002)  'y+(30/9y)^2/2g = E1 102.0287 + 20((60/(K1+K))^2) + 0.3(hv-0.0287), K=(9y)^(5/3)/(9+4y)^(2/3)/0.03 -> y=1.925
        Assert.Equal(101.955, MainMod.HgUp(2), 0.002)  'y+hv = 102.0778 + 10((60/(Kdn+K))^2) + 0.1(hvdn-hv) -> y=1.955
        Assert.Equal(102.1, MainMod.ChHGL(3), 0.002)   'y+(30/20y)^2/2g = 102.1034 + 20((60/(Kup+K))^2) + 0.1(hvup-hv) -> y=2.100
        Assert.Equal(0.0, MainMod.QOT(2))              'upstream 101.955 stays under the low chord 103
        Assert.Equal(1.244, MainMod.ScourDepthBedCh(2), 0.005)   'V1=0.714 < Vc=6.19*2.1^(1/6)*0.002^(1/3)=0.883: clear water (0.025*30^2/(0.0025^(2/3)*9^2))^(3/7)=3.199, less 1.955
        Assert.Equal(1.854, MainMod.ScourDepthPiers(1, 2), 0.005) '2*1.0*1.1*1^0.65*1.955^0.35*Fr^0.43, Fr=(30/(9*1.955))/(9.81*1.955)^0.5=0.389
    End Sub

    ' Q 35 through the 10 m opening under a low chord at 101 (1 m high), tailwater 100.8: the
    ' opening chokes and flows as a sluice gate; with the road at 102.5 part of the flow goes over it.
    <Fact> Public Sub Bridge_PressureFlowUnderTheLowChord_AndOverTheRoad()
        BridgeModel(35, 100.8, 101, 110)
        Hydraulics.ComputeProfile(1, False)
        Assert.Equal(102.997, MainMod.EgU(2), 0.002)   'Q=0.5*Ao*(2g(E-zb-hb/2))^0.5: E=100.5+(35/(0.5*10))^2/19.62
        Assert.Equal(102.98, MainMod.HgUp(2), 0.002)   'y+(35/20y)^2/19.62 = 2.997 -> y=2.980
        Assert.Equal(100.8, MainMod.HgDn(2), 0.001)    'the tailwater under the chord
        MainMod.HCrdEl(2) = 102.5
        Hydraulics.ComputeProfile(1, False)
        Assert.Equal(102.669, MainMod.EgU(2), 0.002)   '35 = 0.5*10*(19.62(E-100.5))^0.5 + 1.7048*20*(E-102.5)^1.5 -> E=102.669
        Assert.Equal(2.379, MainMod.QOT(2), 0.01)      '1.7048*20*0.1695^1.5
        Assert.Equal(32.621, MainMod.QBrCu(2), 0.01)   '35 - 2.379
    End Sub

    ' A 2 m x 1 m box culvert, 20 m long (inverts 100 and 100.1, n 0.013, square edge), Q 4, under
    ' a tailwater of 102.5 over its crown: full flow, outlet control (entrance loss 0.5), and the
    ' HDS-5 inlet-control level lower; upstream a 10 m channel takes the culvert's energy.
    <Fact> Public Sub Culvert_OutletControlUnderHighTailwater()
        Model.NewModel("Known Elevation", 102.5)
        Model.Trap(1, "Channel", 4, 0, 0.013, 100, 10)
        Model.Trap(2, "Culvert", 4, 0, 0.013, 100, 10)
        Model.Trap(3, "Channel", 4, 0, 0.013, 100, 10)
        MainMod.CuShape(2) = 1 : MainMod.Nb(2) = 1 : MainMod.PRise(2) = 1 : MainMod.PSpan(2) = 2
        MainMod.InvD(2) = 100 : MainMod.InvU(2) = 100.1 : MainMod.BrWid(2) = 20
        Hydraulics.ComputeProfile(1, False)
        Assert.Equal(102.5585, MainMod.HgUp(2), 0.001)         '102.5 + 20 Sf, Sf=(4*0.013/(2*(1/3)^0.667))^2=0.002927
        Assert.Equal(102.6605, MainMod.ChHGL(2), 0.001)        '+ 0.5 hv, hv=2^2/19.62=0.2039
        Assert.False(MainMod.InlControl(2))
        Assert.Equal(101.3477, MainMod.InletControl(2), 0.001) '100.1 + max(0.0419*3.622^2+0.64-0.0025, Hc/D+0.0145*3.622^1.75-0.0025), Ku Q/(A D^0.5)=1.811*4/2
        Assert.Equal(0.674, MainMod.Ndepth(2), 0.01)           '2y(2y/(2+2y))^(2/3)/0.013*0.005^0.5 = 4, in the routine's 0.01 steps
        Assert.Equal(102.7714, MainMod.ChHGL(3), 0.001)        'y+hv3 = EgJ 102.7624 + 0.1(0.1019 - hv3), hv3=(4/10y)^2/19.62
    End Sub

    ' The same box on a 0.05 slope (inverts 102 and 100, 40 m long) in a supercritical run: the
    ' barrel enters at critical depth and leaves at the supercritical depth of its own profile.
    <Fact> Public Sub Culvert_SupercriticalBarrelLeavesBelowCriticalDepth()
        Model.NewModel("Normal Depth")
        Model.Trap(1, "Channel", 4, 20, 0.013, 99, 2)
        Model.Trap(2, "Culvert", 4, 0, 0.013, 100, 2)
        Model.Trap(3, "Channel", 4, 20, 0.013, 102, 2)
        MainMod.CuShape(2) = 1 : MainMod.Nb(2) = 1 : MainMod.PRise(2) = 1 : MainMod.PSpan(2) = 2
        MainMod.InvD(2) = 100 : MainMod.InvU(2) = 102 : MainMod.BrWid(2) = 40
        Hydraulics.ComputeProfile(1, True)
        Assert.Equal(102.7415, MainMod.HgUp(2), 0.001)                      'yc=(2^2/9.81)^(1/3)=0.7415
        Assert.Equal(100.336, MainMod.HgDn(2), 0.01)                        'standard step in 10 reaches of 4 m from yc: y=0.336
        Assert.Equal(MainMod.HgDn(2) + MainMod.HvDn(2), MainMod.EgD(2), 0.0001)
    End Sub

    ' A broad-crested weir (crest 100.5, 3 m wide, 10 m long) with the tailwater under the
    ' crest: Q = C L H^1.5 with C = 0.5443 g^0.5; then drowned by the tailwater.
    <Fact> Public Sub Weir_HeadFromTheWeirEquation()
        Model.NewModel("Known Elevation", 100)
        Model.Trap(1, "Channel", 14, 0, 0.02, 99, 10)
        Model.Trap(2, "Weir", 14, 20, 0.02, 100, 10)
        MainMod.BrWid(2) = 3 : MainMod.HCrdEl(2) = 100.5
        Hydraulics.ComputeProfile(1, False)
        Assert.Equal(10.0, MainMod.CrestLen(2), 0.001)        'the section's width under the crest
        Assert.Equal(101.377, MainMod.ChEGL(2), 0.001)         'H=(14/(1.7048*10))^(2/3)=0.877 over 100.5
        Assert.Equal(101.32, MainMod.ChHGL(2), 0.002)          'y+(1.4/y)^2/19.62 = 1.377 -> y=1.320
        MainMod.KnownEl(1) = 101 : MainMod.KnownElev = 101   'a tailwater 0.5 over the crest drowns it (Villemonte)
        Hydraulics.ComputeProfile(1, False)
        Assert.Equal(101.4842, MainMod.ChEGL(2), 0.001)        '14 = 1.7048*10*H^1.5*(1-(0.5/H)^1.5)^0.385 -> H=0.9842
    End Sub

End Class
