' Builds a pond report by calling four section builders in a fixed order, each given the same pond
' number.
Partial Public Class PondReportWindow
    Inherits System.Windows.Window

#Region "Pond Report"
    Public Sub BuildPondReport(ByVal PNo As Integer)
        BuildStageStorReport(PNo)
        BuildStageDischarge(PNo)
        BuildPondTable(PNo)
        BuildDrainTimeReport(PNo)
    End Sub
#End Region
End Class
