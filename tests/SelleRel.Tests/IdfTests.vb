Imports Xunit
Imports SelleRel

Public Class IdfTests
    <Fact>
    Public Sub DefaultCurvesGiveTheirTabledIntensities()
        AllocateArrays()
        LoadDefaultIDFData()
        ' A fitted curve for return periods 2 to 8 must reproduce its tabled 5- and 60-min
        ' intensities within 0.05; a curve whose CoeffB is 0 has no coefficients and is skipped.
        For r = 2 To 8
            If CoeffB(r) <> 0 Then
                Assert.Equal(Min5(r), Intensity(r, 5), 0.05)
                Assert.Equal(Min60(r), Intensity(r, 60), 0.05)
            End If
        Next
        ' A time shorter than MinTc is read at MinTc; a curve without coefficients gives 0.
        Assert.Equal(Intensity(2, 5), Intensity(2, 1))
        Assert.Equal(0, Intensity(1, 10))
    End Sub

    <Fact>
    Public Sub PolynomialCurveInLogTime()
        AllocateArrays()
        IdfType = "Poly"
        CoeffB(2) = 10 : CoeffD(2) = -1 : CoeffE(2) = 0.1 : CoeffF(2) = 0
        ' With k = ln 20 = 2.996, the expected intensity is 10 - 2.996 + 0.1·8.974 = 7.902; CoeffF
        ' is 0, so no further term enters.
        Dim k = Math.Log(20)
        Assert.Equal(10 - k + 0.1 * k * k, Intensity(2, 20), 3)
    End Sub
End Class
