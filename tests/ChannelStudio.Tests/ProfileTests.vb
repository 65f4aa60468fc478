Imports Xunit
Imports ChannelStudio

' Compute (btnCompute_Click): the water-surface profile through channels, a bridge and a weir,
' against levels worked out by hand (metric, g = 9.81, Manning K = A R^(2/3) / n).
Public Class ProfileTests

    ' A rectangular channel 10 m wide, n 0.02, bed slope 0.001, started at normal depth: the
    ' depth stays normal upstream.
    <Fact> Public Sub PrismaticChannel_StaysAtNormalDepth()
        Model.NewModel("Normal Depth")
        For X As Integer = 1 To 3
            Model.Rect(X, "Channel", 14, 100, 0.02, 100 + 0.1! * (X - 1), 10)
        Next
        Hydraulics.ComputeProfile(1, False)
        For X As Integer = 1 To 3
            Assert.Equal(1.0, MainMod.ChHGL(X) - MainMod.ChInvEl(X), 0.001)  'y=1: A=10, R=10/12, Q=10/0.02*(10/12)^(2/3)*0.001^0.5 = 14.002
            Assert.Equal(0.0999, MainMod.ChEGL(X) - MainMod.ChHGL(X), 0.001) 'V=14/10=1.4, hv=1.4^2/19.62
            Assert.Equal(1.4, MainMod.VelCh(X), 0.001)
            Assert.Equal(10.0, MainMod.TopWid(X), 0.001)
        Next
    End Sub

    ' The same channel at slope 0.02 is steep: a subcritical run has no subcritical answer and
    ' takes critical depth; a supercritical run from upstream holds normal depth.
    <Fact> Public Sub SteepChannel_MeetsCriticalDepth_SupercriticalKeepsNormalDepth()
        Model.NewModel("Normal Depth")
        For X As Integer = 1 To 3
            Model.Rect(X, "Channel", 14.6, 100, 0.02, 100 + 2 * (X - 1), 10)
        Next
        Hydraulics.ComputeProfile(1, False)
        For X As Integer = 1 To 3
            Assert.Equal(0.601, MainMod.ChHGL(X) - MainMod.ChInvEl(X), 0.002) 'yc=(Q^2/(b^2 g))^(1/3)=(14.6^2/(100*9.81))^(1/3)
            Assert.Equal(0.601, MainMod.Cd(X), 0.002)
        Next
        Hydraulics.ComputeProfile(1, True)
        For X As Integer = 1 To 3
            Assert.Equal(0.4, MainMod.ChHGL(X) - MainMod.ChInvEl(X), 0.002)  'y=0.4: Q=4/0.02*(4/10.8)^(2/3)*0.02^0.5 = 14.59
        Next
    End Sub

    ' A bridge on a flat 20 m channel (n 0.03, Q 30, 2 m deep downstream): abutments at 5 and
    ' 15 and a 1 m pier leave 9 m. Expansion loss 0.3 below it, contraction 0.1 above, friction
    ' over the reaches (20 m) and the deck (10 m) by average conveyance.
    <Fact> Public Sub Bridge_EnergyBalanceThroughTheOpening()
        Model.NewModel("Known Elevation", 102)
        Model.Rect(1, "Channel", 30, 0, 0.03, 100, 20)
        Model.Rect(2, "Bridge", 30, 20, 0.03, 100, 20)
        Model.Rect(3, "Channel", 30, 20, 0.03, 100, 20)
        MainMod.BrWid(2) = 10 : MainMod.LCrdEl(2) = 103 : MainMod.HCrdEl(2) = 104
        MainMod.StaAbL(2) = 5 : MainMod.StaAbR(2) = 15 : MainMod.PierStaWid(1, 0, 2) = 10 : MainMod.PierStaWid(1, 1, 2) = 1
        Hydraulics.ComputeProfile(1, False)
        Assert.Equal(101.925, MainMod.HgDn(2), 0.002)  'y+(30/9y)^2/2g = E1 102.0287 + 20((60/(K1+K))^2) + 0.3(hv-0.0287), K=(9y)^(5/3)/(9+4y)^(2/3)/0.03 -> y=1.925
        Assert.Equal(101.955, MainMod.HgUp(2), 0.002)  'y+hv = 102.0778 + 10((60/(Kdn+K))^2) + 0.1(hvdn-hv) -> y=1.955
        Assert.Equal(102.1, MainMod.ChHGL(3), 0.002)   'y+(30/20y)^2/2g = 102.1034 + 20((60/(Kup+K))^2) + 0.1(hvup-hv) -> y=2.100
        Assert.Equal(0.0, MainMod.QOT(2))
    End Sub

    ' A broad-crested weir (crest 100.5, 3 m wide, 10 m long) with the tailwater under the
    ' crest: Q = C L H^1.5 with C = 0.5443 g^0.5.
    <Fact> Public Sub Weir_HeadFromTheWeirEquation()
        Model.NewModel("Known Elevation", 100)
        Model.Rect(1, "Channel", 14, 0, 0.02, 99, 10)
        Model.Rect(2, "Weir", 14, 20, 0.02, 100, 10)
        MainMod.BrWid(2) = 3 : MainMod.HCrdEl(2) = 100.5
        Hydraulics.ComputeProfile(1, False)
        Assert.Equal(10.0, MainMod.CrestLen(2), 0.001)        'the section's width under the crest
        Assert.Equal(101.377, MainMod.ChEGL(2), 0.001)         'H=(14/(1.7048*10))^(2/3)=0.877 over 100.5
        Assert.Equal(101.32, MainMod.ChHGL(2), 0.002)          'y+(1.4/y)^2/19.62 = 1.377 -> y=1.320
    End Sub

End Class
