Imports Xunit
Imports VeldaTix

Public Class StormTests
    <Fact>
    Public Sub IdfIntensity()
        AllocateArrays()
        LoadDefaultIDFData() : MinTc = 5
        ' FHA: i = B / (Tc + D)^E, the sample 2-yr curve at 15 minutes; under MinTc it is read at MinTc.
        Assert.Equal(58.12145 / 25.3 ^ 0.8106123, Intensity(2, 15), 0.001)
        Assert.Equal(58.12145 / 15.3 ^ 0.8106123, Intensity(2, 2), 0.001)
        Assert.Equal(0, Intensity(1, 15))
        ' Any other equation: i = B + D ln t + E ln² t + F ln³ t.
        IdfType = "Powell" : CoeffB(3) = 5 : CoeffD(3) = -1 : CoeffE(3) = 0.1 : CoeffF(3) = -0.01
        Dim l As Double = Math.Log(60)
        Assert.Equal(5 - l + 0.1 * l ^ 2 - 0.01 * l ^ 3, Intensity(3, 60), 0.001)
    End Sub

    <Fact>
    Public Sub BuiltInStorms()
        AllocateArrays() : Dur = 15
        LoadUpStormNames() : LoadDefaultPrecipData()
        LoadHuffData() : LoadIndyHuffData() : LoadMSE1Data() : LoadMSE2Data() : LoadMSE5Data()
        ' The loaders StartUp calls; the FDOT, SFWMD and Austin ones leave zeros (StormTablesStandIn.vb).
        LoadMSE3Data() : LoadMSE4Data() : LoadMSE6Data() : LoadNOAA_AData() : LoadNOAA_BData() : LoadNOAA_CData() : LoadNOAA_DData()
        LoadNRCC_AData() : LoadNRCC_BData() : LoadNRCC_CData() : LoadNRCC_DData() : LoadCA1Data() : LoadCA2Data() : LoadCA3Data()
        LoadCA4Data() : LoadCA5Data() : LoadCA6Data() : LoadFLDOT1Data() : LoadFLDOT2Data() : LoadFLDOT4Data() : LoadFLDOT8Data()
        LoadFLDOT24Data() : LoadFLDOT72Data() : LoadSFWMD72Data() : LoadAustin24Data(1) : LoadAustin24Data(2)
        IdfType = "FHA" : CoeffB(1) = 60 : CoeffD(1) = 10 : CoeffE(1) = 1   ' i = 60 / (t + 10)
        BuildStormArrays()
        ' Column 0 is the unit storm. NRCS Type II: 0.663 at 12 h, 1 at 24 h.
        Assert.Equal(0.663, Pt(4, 48, 0), 0.001)
        Assert.Equal(1, Pt(4, 96, 0), 0.001)
        ' MSE1, tabled every 6 minutes: 11.75 h is halfway from 11.7 h (0.24537) to 11.8 h (0.28381).
        Assert.Equal((0.24537 + 0.28381) / 2, Pt(60, 47, 0), 0.0001)
        ' Huff 2nd quartile, 8 h: 15 minutes is 3/4 of the first 1/24 (2.29 %).
        Assert.Equal(0.75 * 0.0229, Pt(17, 1, 0), 0.0001)
        ' Indianapolis 1st quartile, 1 h: 25 % of the time is halfway from 40.8 % to 54.95 %.
        Assert.Equal((0.408 + 0.5495) / 2, Pt(32, 1, 0), 0.0001)
        ' Synthetic 1 h from the IDF: depths t / (t + 10) at 15 to 60 minutes give blocks 0.6, 0.15,
        ' 0.068, 0.039, laid out 3rd, 1st, 2nd, 4th; the unit storm divides by the total 60/70.
        Assert.Equal(0.6, Pr(7, 2, 1), 0.0001)
        Assert.Equal(0.15, Pr(7, 3, 1), 0.0001)
        Assert.Equal(60 / 70.0, Pt(7, 4, 1), 0.0001)
        Assert.Equal((45 / 55.0 - 0.75) / (60 / 70.0), Pt(7, 1, 0), 0.0001)
        ' The first active storm (slot 10 in the sample) is selected.
        Assert.Equal(10, StormIndex)
    End Sub

    <Fact>
    Public Sub NrcsTableStorm()
        AllocateArrays() : Dur = 6 : Pts = 240
        ReDim Pt(79, Pts, Idf), Pr(79, Pts, Idf)
        StmDur(66) = 24 : Precip(66, 1) = 5
        LoadNOAA_AData()
        NewNRCS(66)
        ' NOAA-A, 5 in over 24 h at 6-minute steps: the full depth at 24 h, and the largest step from
        ' 12.0 to 12.1 h (0.46660 to 0.62180 of the depth).
        Assert.Equal(5, Pt(66, 240, 1), 0.0001)
        Assert.Equal(121, Enumerable.Range(1, 240).OrderByDescending(Function(x) Pr(66, x, 1)).First())
        Assert.Equal(5 * (0.6218 - 0.4666), Pr(66, 121, 1), 0.0001)
    End Sub

    <Fact>
    Public Sub CustomStormAtAnotherTimeStep()
        AllocateArrays() : Dur = 5
        StormIndex = 21 : StmTI(21) = 10 : StmDur(21) = 1 : Precip(21, 1) = 2
        Dim unit() As Single = {0, 0.1, 0.3, 0.6, 0.8, 0.9, 1}
        For i As Integer = 0 To 6 : Pt(21, i, 0) = unit(i) : Next
        CustomStorm()
        ' The 10-minute profile is read every 5 minutes along straight lines, then scaled by 2 in.
        Assert.Equal(0.2, Pt(21, 3, 0), 0.0001)
        Assert.Equal(1, Pt(21, 12, 0))
        Assert.Equal(5, StmTI(21))
        Assert.True(INeedSaved.CustomStormFile)
        Assert.Equal(0.4, Pt(21, 3, 1), 0.0001)
        Assert.Equal(0.2, Pr(21, 3, 1), 0.0001)
        Assert.Equal(2, Pt(21, 12, 1), 0.0001)
        Assert.Equal(0, Pt(21, 13, 1))
    End Sub

    <Fact>
    Public Sub HydrographToAShorterTimeStep()
        AllocateArrays()
        Triangle(1, 10) : HNo = 1
        ConvertHydTimeInterval(2, 1)
        ' Ordinate n of the 2-minute hydrograph lands on minute 2n; odd minutes lie halfway.
        Assert.Equal(5.5, Hyd(11, 1, 1), 0.0001)
        Assert.Equal(10, Hyd(20, 1, 1), 0.0001)
        Assert.Equal(5, Hyd(40, 1, 1), 0.0001)
        ' A flow at minute 0 (baseflow) stays.
        Triangle(2, 10) : Hyd(0, 2, 1) = 1 : HNo = 2
        ConvertHydTimeInterval(2, 1)
        Assert.Equal(1, Hyd(0, 2, 1), 0.0001)
    End Sub
End Class
