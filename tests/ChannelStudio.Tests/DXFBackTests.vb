Imports Xunit
Imports ChannelStudio

' The background map reader: the model and plan views draw what PreDXFBack reads.
Public Class DXFBackTests

    ' A line, a closed square polyline and a circle: segments, arcs and their extents.
    <Fact> Public Sub PreDXFBack_ReadsLinesPolylinesAndCircles()
        Dim F As String = IO.Path.GetTempFileName()
        Dim Pairs() As String = {
            "0", "SECTION", "2", "HEADER", "0", "ENDSEC",
            "0", "SECTION", "2", "ENTITIES",
            "0", "LINE", "8", "0", "10", "0", "20", "0", "11", "100", "21", "50",
            "0", "LWPOLYLINE", "8", "0", "90", "4", "70", "1",
            "10", "10", "20", "10", "10", "20", "20", "10", "10", "20", "20", "20", "10", "10", "20", "20",
            "0", "CIRCLE", "8", "0", "10", "200", "20", "0", "40", "25",
            "0", "ENDSEC", "0", "EOF"}
        IO.File.WriteAllLines(F, Pairs)
        MainMod.DXFFilePath = F
        DXFMod.PreDXFBack()
        IO.File.Delete(F)
        Assert.True(MainMod.DXFBackOn)
        Assert.Equal(5, DXFMod.DXFLineCount)        '1 line + 4 sides of the closed polyline
        Assert.Equal(1, DXFMod.DXFArcCount)
        Assert.Equal(100.0, DXFMod.DXFL(2, 1))
        Assert.Equal(10.0, DXFMod.DXFL(3, 5))      'the closing side ends at the first vertex
        Assert.Equal(360.0, DXFMod.DXFA(4, 1))
        Assert.Equal(0.0, DXFMod.DXFMinX)
        Assert.Equal(225.0, DXFMod.DXFMaxX)
        Assert.Equal(-25.0, DXFMod.DXFMinY)
        Assert.Equal(50.0, DXFMod.DXFMaxY)
    End Sub

    ' A file with nothing to draw leaves the background off.
    <Fact> Public Sub PreDXFBack_NothingToDrawLeavesItOff()
        Dim F As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(F, {"0", "SECTION", "2", "ENTITIES", "0", "ENDSEC", "0", "EOF"})
        MainMod.DXFFilePath = F
        DXFMod.PreDXFBack()
        IO.File.Delete(F)
        Assert.False(MainMod.DXFBackOn)
        Assert.Equal(0, DXFMod.DXFLineCount)
    End Sub

End Class
