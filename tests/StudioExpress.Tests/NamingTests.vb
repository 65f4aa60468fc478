Imports Xunit
Imports StudioExpress

' The rules the jobs rest on: the type numbering that the pages, files and reports use, and the
' groundwater length-to-width rule.
Public Class NamingTests

    <Fact>
    Public Sub TypeCodesMatchTheirNames()
        ' Each lookup turns an enum member into its display text, so shortened members such as
        ' UserDef, ArchP and PlateEd come back as full names.
        Assert.Equal("Rectangular", Channel.GetChShape(ChannelType.Rectangular))
        Assert.Equal("User-defined", Channel.GetChShape(ChannelType.UserDef))
        Assert.Equal("Arch Pipe", Channel.GetChShape(ChannelType.ArchP))
        Assert.Equal("Rectangular-Broad", Weirs.GetWrShape(WeirType.RectBroad))
        Assert.Equal("Compound", Weirs.GetWrShape(WeirType.Compound))
        Assert.Equal("Orifice Plate", Orifice.GetOrShape(OrifType.PlateEd))
        Assert.Equal("Combination", Inlets.GetInletName(Intyp.Combo))
        Assert.Equal("Drop Grate", Inlets.GetInletName(Intyp.GrDrop))
        Assert.Equal("Modified Rational", Hydrology.GetHydName(All.ModRational))
        Assert.Equal("NRCS", Hydrology.GetHydName(All.NRCS))
        Assert.Equal("Kirpich", Hydrology.GetTcMethod(TcIndex.Kirpich))
        ' A code of 0 matches no shape, and the lookup returns an empty string without throwing.
        Assert.Equal("", Channel.GetChShape(0))
    End Sub

    <Fact>
    Public Sub ReturnPeriodsRoundTrip()
        ' These eight periods are the ones the test expects to survive the trip from years to
        ' index and back to text.
        For Each Years In {1, 2, 3, 5, 10, 25, 50, 100}
            Assert.Equal(CStr(Years), Hydrology.GetReturnPeriod(Hydrology.GetReturnPeriodIndex(Years)))
        Next
        ' An unknown period falls back to the 2-yr event.
        Assert.Equal("2", Hydrology.GetReturnPeriod(Hydrology.GetReturnPeriodIndex(7)))
    End Sub

    <Fact>
    Public Sub LengthToWidthSnapsToFittedCurves()
        ' Inputs snap to tabled ratios: 1.05 drops to 1 and 3.04 to 3, yet 3.74 rises to 4 and 95
        ' to 100.
        Assert.Equal(1.0F, Groundwater.GetLow(1.05F))
        Assert.Equal(4.0F, Groundwater.GetLow(3.74F))
        Assert.Equal(100.0F, Groundwater.GetLow(95.0F))
        Assert.Equal(3.0F, Groundwater.GetLow(3.04F))
    End Sub

End Class
