Imports Xunit
Imports StormwaterStudio

' Only CalcMod's elliptical-section tables run without WPF: every other routine reads MainMod,
' whose field initialisers create WPF points and brushes (see README).
Public Class EllipTableTests

    ' EllipCalc reads the partial-flow area and hydraulic-radius ratios by depth step (5 % of rise).
    <Fact> Public Sub EllipseRatios_HalfAndFullDepth()
        Assert.Equal(0.5F, CalcMod.AreaEllip(10))
        Assert.Equal(1.0F, CalcMod.HREllip(10))
        Assert.Equal(1.0F, CalcMod.AreaEllip(20))
        Assert.Equal(1.0F, CalcMod.HREllip(20))
    End Sub

    ' The area ratio rises with depth while the hydraulic radius peaks below full (step 17).
    <Fact> Public Sub EllipseRatios_ShapeAndOutOfRange()
        For S As Integer = 1 To 19
            Assert.True(CalcMod.AreaEllip(S + 1) > CalcMod.AreaEllip(S))
        Next
        Assert.True(CalcMod.HREllip(17) > CalcMod.HREllip(20))
        Assert.Equal(0.0F, CalcMod.AreaEllip(0))
        Assert.Equal(0.0F, CalcMod.HREllip(21))
    End Sub

End Class
