Imports Xunit
Imports ChannelStudio

' Starting a project: StartUp clears the model and sets the start values; the units follow GoMetric.
Public Class ProjectTests

    ' What the last project left is gone, and the centroid table that the culvert computation
    ' reads (all zeros until something loads it) is loaded.
    <Fact> Public Sub StartUp_ClearsTheModelAndLoadsTheCentroidTable()
        MainMod.TotRch = 1 : MainMod.XcrdR(1) = 500
        MainMod.TotSec = 2 : MainMod.RiverSta(2) = 150 : MainMod.StaEl(3, 1, 2) = 101.5!
        MainMod.SectionType(2) = "Bridge" : MainMod.PierStaWid(1, 0, 2) = 40 : MainMod.ChFlow(1, 2) = 500
        MainMod.LbIndex = 3 : MainMod.DXFBackOn = True : MainMod.INeedSaved = True
        ProjectMod.StartUp()
        Assert.Equal(0, MainMod.TotRch)
        Assert.Equal(0, MainMod.TotSec)
        Assert.Equal(0.0, MainMod.XcrdR(1))
        Assert.Equal(0!, MainMod.RiverSta(2))
        Assert.Equal(0!, MainMod.StaEl(3, 1, 2))
        Assert.Null(MainMod.SectionType(2))
        Assert.Equal(0!, MainMod.PierStaWid(1, 0, 2))
        Assert.Equal(0!, MainMod.ChFlow(1, 2))
        Assert.Equal(0, MainMod.LbIndex)
        Assert.False(MainMod.DXFBackOn)
        Assert.False(MainMod.INeedSaved)
        Assert.Equal(0.212!, CulvertMod.GetCentroid(0.5!))
        Assert.Equal(1.0!, CulvertMod.GetCentroid(1.0!))
        Assert.StartsWith("v ", MainMod.AppVersion)
    End Sub

    <Fact> Public Sub InitializeUnits_SetsLabelsAndFactorsForTheUnitSystem()
        MainMod.GoMetric = True
        ProjectMod.InitializeUnits()
        Assert.Equal("m", MainMod.UnitFeet)
        Assert.Equal("cms", MainMod.UnitQ)
        Assert.Equal(0.3048!, MainMod.SIFt)
        Assert.Equal(1.0!, MainMod.ManEq)
        Assert.Equal(9.81!, MainMod.g)
        MainMod.GoMetric = False
        ProjectMod.InitializeUnits()
        Assert.Equal("ft", MainMod.UnitFeet)
        Assert.Equal("cfs", MainMod.UnitQ)
        Assert.Equal(1.0!, MainMod.SIFt)
        Assert.Equal(1.486!, MainMod.ManEq)
        Assert.Equal(32.174!, MainMod.g)
    End Sub

End Class
