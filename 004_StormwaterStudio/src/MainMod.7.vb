Imports System.Windows, System.Windows.Media

Partial Module MainMod

    Public Structure ReportName
        Friend IDF As Boolean
        Friend PlanView As Boolean
        Friend ProfileView As Boolean
        Friend Lines As Boolean
        Friend SurfaceView As Boolean
        Friend TcWorkSheets As Boolean
        Friend Inlet As Boolean
        Friend Standard As Boolean
        Friend HGL As Boolean
        Friend AASHTO As Boolean
        Friend Custom1 As Boolean
        Friend PageNos As Boolean
        Friend StartPgNo As Integer
        Friend Portrait As Boolean
        Friend Tabloid As Boolean
        Friend Legal As Boolean
        Friend Letter As Boolean
    End Structure

    Public Structure SaveMe
        Friend IDFFile As Boolean
        Friend ProjectFile As Boolean
    End Structure

    Public Structure MyCrossing
        Friend StartX As Double
        Friend StartY As Double
        Friend EndX As Double
        Friend EndY As Double
        Friend StartZ As Single
        Friend EndZ As Single
        Friend Shape As Integer
        Friend Width As Single
        Friend Height As Single
        Friend Exist As Boolean
        Friend Id As String ' holds line number for storage line it is connected or crashed with
        Friend ConflictX As Double ' (where downstream and upstream lines collide
        Friend ConflictY As Double
        Friend ConflictZ As Single
        Friend ConflictLineDist As Single ' (how far down line does conflict occur.  This is used to avoid reporting the same conflict twice.
        Friend DoTheyCrash As Boolean
    End Structure


    Public Function GetDrainageArea(L As Integer) As Single
        Dim Z1 As Integer
        Dim PtNo As Integer
        Dim TA As Single
        Dim SA As Single
        Dim CrntA As Single
        ' Column 0 of each row stores the point count in X, so the outline's vertices run from
        ' index 1 to Z1.
        Z1 = CInt(DrainArea(L, 0).X)
        SA = 0
        CrntA = 0
        ' Shoelace formula over consecutive vertex pairs. This overwrites the module-level
        ' CurrentX, CurrentY, EndX and EndY as a side effect. With Z1 of 1 or 2, the terms cancel
        ' and the area is 0.
        For PtNo = 1 To Z1 - 1
            CurrentX = DrainArea(L, PtNo).X
            CurrentY = DrainArea(L, PtNo).Y
            EndX = DrainArea(L, PtNo + 1).X
            EndY = DrainArea(L, PtNo + 1).Y
            TA = CSng(CurrentX * EndY - CurrentY * EndX)
            SA = SA + TA
        Next
        CurrentX = DrainArea(L, 1).X
        CurrentY = DrainArea(L, 1).Y
        EndX = DrainArea(L, Z1).X
        EndY = DrainArea(L, Z1).Y
        ' Closing edge from the last vertex back to the first, so the outline need not repeat its
        ' first point.
        TA = CSng(EndX * CurrentY - EndY * CurrentX)
        SA = (SA + TA) / 2
        ' Abs makes the result independent of whether the points run clockwise or
        ' counterclockwise.
        CrntA = Math.Abs(SA)
        If GoMetric Then
            CrntA = CrntA / 10000 ' translates square meters into hectares
        Else
            CrntA = CrntA / 43560 ' translates square feet into acres
        End If
        ' Fix truncates rather than rounds. For example, a 100 ft square is 10000/43560 = 0.229568
        ' acres, which is stored as 0.229.
        CrntA = Fix(CrntA * 1000) / 1000 ' (keep to 3 decimal places
        If CrntA < 0 Then CrntA = 0
        Return CrntA
    End Function

    Public Function AnyConnectingLines(LnNo As Integer) As Boolean
        ' Check for possibility of other lines connecting
        AnyConnectingLines = False
        ' Only higher-numbered lines are scanned, so a line draining into LnNo must carry a larger
        ' number. On exit, ConnectingScanIndex holds the matching line, or LastLineNo + 1 if none
        ' was found.
        For ConnectingScanIndex = LnNo + 1 To LastLineNo
            If DnsLn(ConnectingScanIndex) = LnNo Then
                AnyConnectingLines = True
                Exit For
            End If
        Next
    End Function


    Public Structure MyAASHTO
        Friend InletDischarge As Single ' Pipe inflow Q
        Friend InletVelocity As Single
        Friend ViDepth As String
        Friend OutletHead As Single
        Friend InletHead As Single
        Friend BendHead As Single
        Friend Plunge As Boolean
        Friend Shape As Boolean
        Friend BendLossLine As Integer
        Friend HiLossLine As Integer
    End Structure

    Public Structure PlanLabel
        Friend LabelX As Single
        Friend LabelY As Single
        Friend Text As String
        Friend FName As FontFamily
        Friend FSize As Double
        Friend FColor As Brush
        Friend LabelWidth As Single
        Friend LabelHeight As Single
    End Structure

End Module
