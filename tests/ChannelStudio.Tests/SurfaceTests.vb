Imports Xunit
Imports ChannelStudio

' The point-cloud import (MenuImportPtCloud) that the TIN ground surface is built from.
Public Class SurfaceTests

    ' No elevation column chosen in the Import window: the import says so and stops before any
    ' surface is built (XMLChannelIsGood is what the menu reads to go on).
    <Fact> Public Sub ImportSurfacePoints_NoElevationColumn_StopsTheImport()
        Dim F As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(F, {"E,N,Z", "0,0,100", "10,0,101", "0,10,102"})
        MainMod.ImportXCode = "E" : MainMod.ImportYCode = "N" : MainMod.ImportElevCode = Nothing
        MainMod.XMLChannelIsGood = True
        System.Windows.MessageBox.Shown.Clear()
        Surfaces.ImportSurfacePoints(F)
        IO.File.Delete(F)
        Assert.Equal({"No Elevation heading found"}, System.Windows.MessageBox.Shown)
        Assert.False(MainMod.XMLChannelIsGood)
        Assert.False(MainMod.SurfaceON)
    End Sub

End Class
