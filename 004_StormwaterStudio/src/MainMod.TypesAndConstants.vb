Imports System.Windows, System.Windows.Media

Partial Module MainMod

    ' Line type codes of LType() and inlet type codes of Inltype(), numbered as the naming
    ' functions number them (GetCustomRepValue "Line Type", GetInletName).
    Public Const jCIRCULAR As Integer = 0
    Public Const jRECTANGULAR As Integer = 1
    Public Const jCONDUIT As Integer = 2 ' elliptical conduit
    Public Const jCHANNEL As Integer = 3
    Public Const jARCH As Integer = 4
    Public Const iWEIR As Integer = 7 ' headwall with overtopping weir
    Public Const iOUTLET As Integer = 8 ' none: free outlet
    Public Const CR As String = vbCr

    Public Enum ShapeType
        Rectangle = jRECTANGULAR
        Elliptical = jCONDUIT
        Arch = jARCH
    End Enum

    ' No line of this program is an orifice or an overflow, so these codes fall outside LType's 0-4.
    Public Enum LineTypes
        ltOrifice = 5
        ltOverflow = 6
    End Enum

    ' Inlet kinds of the surface data view, on this program's Inltype codes.
    Public Enum InletTypes
        tyBC = 0 ' manhole: no surface inlet
        tyS = 1 ' curb
        tyI = 2 ' grate
        tySweeper = 3 ' combination (a sweeper when the grate is shorter than the curb opening)
        tyBrick = 4 ' drop curb
        tyMultiple_Inlets = 5 ' drop grate
        tyC = 6 ' generic
        tyCB_Weir = iWEIR
        tyS0 = iOUTLET
    End Enum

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
        Friend X1 As Double
        Friend Y1 As Double
        Friend X2 As Double
        Friend Y2 As Double
        Friend Z1 As Single
        Friend Z2 As Single
        Friend Shape As Integer
        Friend Wid As Single
        Friend Ht As Single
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
        Dim TA As Double
        Dim SA As Double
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
            TA = CurrentX * EndY - CurrentY * EndX
            SA = SA + TA
        Next
        CurrentX = DrainArea(L, 1).X
        CurrentY = DrainArea(L, 1).Y
        EndX = DrainArea(L, Z1).X
        EndY = DrainArea(L, Z1).Y
        ' Closing edge from the last vertex back to the first, so the outline need not repeat its
        ' first point.
        TA = EndX * CurrentY - EndY * CurrentX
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
        Friend Qi As Single ' Pipe inflow Q
        Friend Vi As Single
        Friend ViDepth As String
        Friend Ho As Single
        Friend Hi As Single
        Friend Hb As Single
        Friend Plunge As Boolean
        Friend Shape As Boolean
        Friend BendLossLine As Integer
        Friend HiLossLine As Integer
    End Structure

    Public Structure PlanLabel
        Friend X As Single
        Friend Y As Single
        Friend Text As String
        Friend FName As FontFamily
        Friend FSize As Double
        Friend FColor As Brush
        Friend LabelWidth As Single
        Friend LabelHeight As Single
    End Structure

End Module
