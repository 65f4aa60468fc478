Option Explicit On
Option Infer Off

Imports System.Windows
Imports System.Windows.Media.Media3D

Partial Module MainMod

    ''' <summary>
    ''' Loads the saved layout of custom report 1 or 2 into the shared CustomHeadings, CustomCols
    ''' and CustomColName state, then calls GetCustomReportItems for each column. Any other Rep
    ''' value leaves CustomHeadings as it was, so the layout read last is parsed again under the new
    ''' Rep index.
    ''' </summary>
    Public Sub LoadCustomReport(Rep As Integer)
        Select Case Rep
            Case 1
                CustomHeadings = My.Settings.SettingCustomReport1
            Case 2
                CustomHeadings = My.Settings.SettingCustomReport2
        End Select

        ' The stored layout is pipe-delimited: element 0 is the column count and the following
        ' elements are column names, for example "2|Length|Slope|".
        Dim CustomColNames() As String = CustomHeadings.Split("|")

        CustomCols = Val(CustomColNames(0))
        ' Val returns 0 for an empty or non-numeric count, so a blank setting exits here before
        ' the clearing loop, and the names already held for this Rep stay in place.
        If CustomCols = 0 Then Exit Sub
        If CustomCols > MaxCustomCols Then
            CustomCols = MaxCustomCols
        End If
        Dim A As String
        ' Clears every slot, 0 through MaxCustomCols, in all four sub-columns for this report, so
        ' names left over from a longer earlier layout cannot survive into a shorter one.
        For CursorX = 0 To MaxCustomCols
            For ColumnIndex = 0 To 3
                CustomColName(Rep, CursorX, ColumnIndex) = ""
            Next
        Next
        ' Copies one more name than the column count, so the split layout needs at least
        ' CustomCols + 2 elements. In the example "2|Length|Slope|", index 3 is the empty string
        ' after the trailing separator.
        For CursorX = 1 To CustomCols + 1
            CustomColName(Rep, CursorX, 0) = CustomColNames(CursorX)
        Next
        ' Only the counted columns, 1 to CustomCols, are resolved into report items. The extra
        ' name copied above is stored but not passed on.
        For CursorX = 1 To CustomCols
            A = CustomColName(Rep, CursorX, 0)
            GetCustomReportItems(Rep, CursorX, A)
        Next
    End Sub

    ''' <summary>
    ''' Looks up the span paired with an exact rise value. GoMetric selects the imperial or the
    ''' metric table. A rise that is not listed in the selected table returns 0, so callers must
    ''' read 0 as "no match". For example, an imperial rise of 24 returns 38.
    ''' </summary>
    Public Function GetEllipSpan(PipeRise As Integer) As Integer
        Dim MapMeasure As Boolean = True
        Dim EllipSpan As Integer = 0
        Select Case GoMetric
            Case False 'Imperial
                Select Case PipeRise
                    Case 12
                        EllipSpan = 18
                    Case 14
                        EllipSpan = 23
                    Case 19
                        EllipSpan = 30
                    Case 24
                        EllipSpan = 38
                    Case 29
                        EllipSpan = 45
                    Case 34
                        EllipSpan = 53
                    Case 38
                        EllipSpan = 60
                    Case 43
                        EllipSpan = 68
                    Case 48
                        EllipSpan = 76
                    Case 53
                        EllipSpan = 83
                    Case 58
                        EllipSpan = 91
                    Case 63
                        EllipSpan = 98
                    Case 68
                        EllipSpan = 106
                    Case 72
                        EllipSpan = 113
                    Case 77
                        EllipSpan = 121
                    Case 82
                        EllipSpan = 128
                    Case 87
                        EllipSpan = 136
                    Case 92
                        EllipSpan = 143
                    Case 97
                        EllipSpan = 151
                End Select
            ' MapMeasure is always True here, so this branch is the GoMetric = True case.
            Case MapMeasure
                Select Case PipeRise
                    Case 365
                        EllipSpan = 575
                    Case 490
                        EllipSpan = 770
                    Case 550
                        EllipSpan = 865
                    Case 610
                        EllipSpan = 960
                    Case 670
                        EllipSpan = 1055
                    Case 730
                        EllipSpan = 1150
                    Case 795
                        EllipSpan = 1250
                    Case 855
                        EllipSpan = 1345
                    Case 975
                        EllipSpan = 1535
                    Case 1095
                        EllipSpan = 1730
                    Case 1220
                        EllipSpan = 1920
                    Case 1340
                        EllipSpan = 2110
                    Case 1465
                        EllipSpan = 2305
                    Case 1585
                        EllipSpan = 2495
                    Case 1705
                        EllipSpan = 2690
                    Case 1830
                        EllipSpan = 2880
                    Case 1950
                        EllipSpan = 3070
                    Case 2075
                        EllipSpan = 3265
                    Case 2195
                        EllipSpan = 3455
                    Case 2315
                        EllipSpan = 3648
                    Case 2440
                        EllipSpan = 3840
                End Select
        End Select
        Return EllipSpan
    End Function

    ''' <summary>
    ''' Builds the ground profile under reach L. It finds every point where the reach's plan line,
    ''' from (ReachStartXs, YcrdD) to (ReachEndXs, Ycrd), crosses a TIN triangle edge. It then sorts
    ''' those points by station, drops duplicates, adds the two end points, and copies the result
    ''' into row L of ProfileStations and ProfileElevations.
    ''' </summary>
    Public Sub GetGroundProfPts(L As Integer)
        ' Index 0 is a placeholder that is overwritten with the start point later. GetIntersection
        ' appends the crossings from index 1 upward.
        ReDim GroundStations(0)
        ReDim GroundElevations(0)

        Dim Pt1, Pt2 As Point3D
        Dim V1, V2, V3 As Double
        ' Entry 0 of TINOrder is skipped. Each entry stores its three vertex indices in X, Y and
        ' Z, and those values index TINary3d.
        For Tri As Integer = 1 To UBound(TINOrder)
            V1 = TINOrder(Tri).X
            V2 = TINOrder(Tri).Y
            V3 = TINOrder(Tri).Z

            Pt1.X = TINary3d(V1).X
            Pt1.Y = TINary3d(V1).Y
            Pt1.Z = TINary3d(V1).Z
            Pt2.X = TINary3d(V2).X
            Pt2.Y = TINary3d(V2).Y
            Pt2.Z = TINary3d(V2).Z

            Call GetIntersection(L, Pt1, Pt2)

            ' Moves the previous end vertex into Pt1, so the three calls test the closed edge loop
            ' V1→V2, V2→V3, V3→V1.
            Pt1.X = Pt2.X
            Pt1.Y = Pt2.Y
            Pt1.Z = Pt2.Z
            Pt2.X = TINary3d(V3).X
            Pt2.Y = TINary3d(V3).Y
            Pt2.Z = TINary3d(V3).Z

            Call GetIntersection(L, Pt1, Pt2)

            Pt1.X = Pt2.X
            Pt1.Y = Pt2.Y
            Pt1.Z = Pt2.Z
            Pt2.X = TINary3d(V1).X
            Pt2.Y = TINary3d(V1).Y
            Pt2.Z = TINary3d(V1).Z

            Call GetIntersection(L, Pt1, Pt2)

        Next

        ' With at most one crossing there is nothing to sort or merge. Edges shared by
        ' neighbouring triangles are tested once per triangle, so the same crossing can be
        ' appended twice.
        If UBound(GroundStations) > 1 Then
            ' The two-array overload reorders the elevations with their stations, so each pair
            ' stays matched. The zero placeholder sorts to the front because all stations are
            ' non-negative distances.
            Array.Sort(GroundStations, GroundElevations)

            Dim GroundSta(UBound(GroundStations)) As Single
            Dim GroundEl(UBound(GroundElevations)) As Single

            Dim Ind As Integer = 0
            ' Keeps a point only when its station is strictly greater than the one before it. For
            ' example, sorted stations 0, 5, 12.5, 12.5, 20 become slots 1 to 3 holding 5, 12.5
            ' and 20.
            For CursorX = 1 To UBound(GroundStations)
                If GroundStations(CursorX) > GroundStations(CursorX - 1) Then
                    Ind = Ind + 1
                    GroundSta(Ind) = GroundStations(CursorX)
                    GroundEl(Ind) = GroundElevations(CursorX)
                End If
            Next

            ReDim GroundStations(Ind)
            ReDim GroundElevations(Ind)

            For CursorX = 0 To Ind
                GroundStations(CursorX) = GroundSta(CursorX)
                GroundElevations(CursorX) = GroundEl(CursorX)
            Next
        End If

        ' Station 0 is the reach start point. Its elevation is interpolated from the TIN, and
        ' GetEndElev returns 0 when no triangle contains the point.
        GroundStations(0) = 0
        GroundElevations(0) = GetEndElev(ReachStartXs(L), YcrdD(L))
        ' When the start point lies off the surface, the first crossing's elevation is used
        ' instead. GroundElevationDown(L) keeps the value that results.
        If GroundElevations(0) = 0 And UBound(GroundElevations) > 0 Then GroundElevations(0) = GroundElevations(1)
        GroundElevationDown(L) = GroundElevations(0)

        Dim EndInvert As Integer
        ' Appends the reach end point at station ReachLengths(L), one slot past the last crossing.
        EndInvert = UBound(GroundStations) + 1
        ReDim Preserve GroundStations(EndInvert)
        ReDim Preserve GroundElevations(EndInvert)
        GroundStations(EndInvert) = ReachLengths(L)
        GroundElevations(EndInvert) = GetEndElev(ReachEndXs(L), Ycrd(L))
        ' An end point off the surface takes the elevation of the point before it.
        ' EndElevations(L) records the end elevation.
        If GroundElevations(EndInvert) = 0 Then GroundElevations(EndInvert) = GroundElevations(EndInvert - 1)
        EndElevations(L) = GroundElevations(EndInvert)
        ' Clears the whole row before copying, so points from a longer earlier profile do not
        ' remain. EndInvert must not exceed MaxGndPts for the copy to fit.
        For CursorX = 0 To MaxGndPts
            ProfileStations(L, CursorX) = 0
            ProfileElevations(L, CursorX) = 0
        Next
        For CursorX = 0 To EndInvert
            ProfileStations(L, CursorX) = GroundStations(CursorX)
            ProfileElevations(L, CursorX) = GroundElevations(CursorX)

        Next
    End Sub


    ''' <summary>
    ''' Tests whether the edge A→B crosses reach L's plan line. If it does, it appends one
    ''' station/elevation pair to GroundStations and GroundElevations. The station is the plan
    ''' distance from the reach start, and the elevation is interpolated linearly along the edge.
    ''' </summary>
    Public Sub GetIntersection(L As Integer, A As Point3D, B As Point3D)
        Dim P1, P2 As Point
        Dim Dx, Dy As Double
        Dim part1, part2 As Double
        Dim divid As Double
        Dim fac1, fac2 As Double
        Dim Vert As Integer = 0
        P1.X = ReachStartXs(L)
        P1.Y = YcrdD(L)
        P2.X = ReachEndXs(L)
        P2.Y = Ycrd(L)
        Dy = B.Y - A.Y
        Dx = B.X - A.X
        ' Replacing a zero Dx before any other use keeps Dy / Dx finite in P3y. A vertical edge is
        ' treated as very slightly slanted.
        If Dx = 0 Then Dx = 0.001
        part1 = P2.Y - P1.Y
        part2 = P2.X - P1.X
        Dim OffsetX = P1.X - A.X
        Dim OffsetY = P1.Y - A.Y
        ' Solves P1 + t·(part2, part1) = A + u·(Dx, Dy). fac1 is u, the fraction along the edge,
        ' and fac2 is t, the fraction along the reach. For parallel lines divid is 0, the factors
        ' become infinite or NaN, the test below fails, and nothing is added.
        divid = part2 * Dy - Dx * part1
        fac1 = ((part2 * OffsetY - OffsetX * part1) / divid)
        fac2 = ((Dx * OffsetY - OffsetX * Dy) / divid)
        ' Example: edge A(0,0,100) to B(10,0,110) against a reach from (5,-5) to (5,5) gives divid
        ' = -100 and fac1 = fac2 = 0.5. The crossing is (5,0) at elevation 105 and station 5.
        If fac1 >= 0 And fac1 <= 1 And fac2 >= 0 And fac2 <= 1 Then

            ' Closed form for the crossing's x. The denominator equals divid, so it is non-zero
            ' once the factor test has passed. y then comes from the edge's own line.
            Dim P3x As Double = ((OffsetY * Dx * part2 + Dy * part2 * A.X - part1 * Dx * P1.X) / (Dy * part2 - part1 * Dx))

            Dim P3y As Double = (A.Y + (Dy / Dx) * (P3x - A.X))
            Dim Slope As Double = 0
            Dim LineDist As Single = 0
            Dim BaseInvert As Single = 0
            Dim PtInvert As Single = 0
            Dim BaseDist As Single = 0
            Dim CalcInvert As Single = 0

            Dx = B.X - A.X
            Dy = B.Y - A.Y
            ' LineDist is the rise per unit of plan length along the edge. Multiplying it by the
            ' plan distance from A gives the crossing elevation. A zero-length edge leaves
            ' PtInvert at 0.
            Slope = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))

            If Slope > 0 Then
                LineDist = CSng((B.Z - A.Z) / Slope)
                Dx = P3x - A.X
                Dy = P3y - A.Y
                Slope = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))
                PtInvert = CSng(A.Z + (Slope * LineDist))
            End If

            ' The station is measured from the reach start (ReachStartXs, YcrdD), matching the
            ' station 0 that GetGroundProfPts assigns.
            Dx = P3x - ReachStartXs(L)
            Dy = P3y - YcrdD(L)
            Slope = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))

            ' Each crossing grows both arrays by one with ReDim Preserve. Points arrive in
            ' triangle order and are sorted later by the caller.
            Vert = UBound(GroundStations) + 1
            ReDim Preserve GroundStations(Vert)
            ReDim Preserve GroundElevations(Vert)

            GroundStations(Vert) = CSng(Slope)
            GroundElevations(Vert) = PtInvert
        End If
    End Sub

    ''' <summary>
    ''' Returns the surface elevation at (Px, Py) from the first TIN triangle that contains the
    ''' point, or 0 when none does. The module-level CurrentX, CurrentY, EndX and EndY are
    ''' overwritten as a side effect of the search.
    ''' </summary>
    Public Function GetEndElev(ByVal Px As Double, ByVal Py As Double) As Single
        Dim Dx, Dy As Double
        Dim GetElev As Single = 0
        Dim fac1, fac2, fac3 As Single
        Dim divid As Double
        Dim A, B, C As Double
        Dim X3, Y3 As Double

        For Tri As Integer = 1 To UBound(TINOrder)
            Dim V1 As Double = TINOrder(Tri).X
            Dim V2 As Double = TINOrder(Tri).Y
            Dim V3 As Double = TINOrder(Tri).Z

            CurrentX = TINary3d(V1).X
            CurrentY = TINary3d(V1).Y
            A = TINary3d(V1).Z
            EndX = TINary3d(V2).X
            EndY = TINary3d(V2).Y
            B = TINary3d(V2).Z
            X3 = TINary3d(V3).X
            Y3 = TINary3d(V3).Y
            C = TINary3d(V3).Z

            ' Barycentric coordinates: fac1, fac2 and fac3 weight V1, V2 and V3. All three lie in
            ' 0 to 1 only when the point is inside the triangle or on its boundary. A degenerate
            ' triangle gives divid = 0, and its non-finite factors fail the test.
            divid = (EndY - Y3) * (CurrentX - X3) + (X3 - EndX) * (CurrentY - Y3)
            fac1 = ((EndY - Y3) * (Px - X3) + (X3 - EndX) * (Py - Y3)) / divid
            fac2 = ((Y3 - CurrentY) * (Px - X3) + (CurrentX - X3) * (Py - Y3)) / divid
            fac3 = 1 - fac1 - fac2
            ' Example: vertices (0,0,10), (10,0,20) and (0,10,30) with point (2,2) give divid =
            ' 100 and factors 0.6, 0.2 and 0.2, so the point is inside.
            If fac1 >= 0 And fac1 <= 1 And fac2 >= 0 And fac2 <= 1 And fac3 >= 0 And fac3 <= 1 Then
                Dx = Px - CurrentX
                Dy = Py - CurrentY
                Dim dist1 As Double = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))
                Dx = Px - EndX
                Dy = Py - EndY
                Dim dist2 As Double = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))
                Dx = Px - X3
                Dy = Py - Y3
                Dim dist3 As Double = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))
                Dim tot As Single
                ' The elevation is an inverse-distance weighted average of the three vertex
                ' heights, not the planar value. In the example, distances of about 2.83, 8.25 and
                ' 8.25 give about 16.1, where the planar value would be 16.
                tot = A / dist1 + B / dist2 + C / dist3
                GetElev = CSng(tot / (1 / dist1 + 1 / dist2 + 1 / dist3))
                Exit For
            End If
        Next

        Return GetElev

    End Function

    ''' <summary>
    ''' Same point-in-triangle search and inverse-distance weighting as GetEndElev, applied to the
    ''' second surface, TINOrderEx and TINary3dEx. It also overwrites CurrentX, CurrentY, EndX and
    ''' EndY, and returns 0 off the surface.
    ''' </summary>
    Public Function GetEndElevEx(Px As Double, Py As Double) As Single
        Dim Dx, Dy As Double
        Dim GetElev As Single = 0

        Dim fac1, fac2, fac3 As Single

        Dim divid As Double

        Dim A, B, C As Double
        Dim X3, Y3 As Double

        For Tri As Integer = 1 To UBound(TINOrderEx)

            Dim V1 As Double = TINOrderEx(Tri).X
            Dim V2 As Double = TINOrderEx(Tri).Y
            Dim V3 As Double = TINOrderEx(Tri).Z

            CurrentX = TINary3dEx(V1).X
            CurrentY = TINary3dEx(V1).Y
            A = TINary3dEx(V1).Z
            EndX = TINary3dEx(V2).X
            EndY = TINary3dEx(V2).Y
            B = TINary3dEx(V2).Z
            X3 = TINary3dEx(V3).X
            Y3 = TINary3dEx(V3).Y
            C = TINary3dEx(V3).Z

            divid = (EndY - Y3) * (CurrentX - X3) + (X3 - EndX) * (CurrentY - Y3)
            fac1 = ((EndY - Y3) * (Px - X3) + (X3 - EndX) * (Py - Y3)) / divid
            fac2 = ((Y3 - CurrentY) * (Px - X3) + (CurrentX - X3) * (Py - Y3)) / divid
            fac3 = 1 - fac1 - fac2

            If fac1 >= 0 And fac1 <= 1 And fac2 >= 0 And fac2 <= 1 And fac3 >= 0 And fac3 <= 1 Then


                Dx = Px - CurrentX
                Dy = Py - CurrentY
                Dim dist1 As Double = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))
                Dx = Px - EndX
                Dy = Py - EndY
                Dim dist2 As Double = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))
                Dx = Px - X3
                Dy = Py - Y3
                Dim dist3 As Double = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))
                Dim tot As Single
                tot = A / dist1 + B / dist2 + C / dist3
                GetElev = CSng(tot / (1 / dist1 + 1 / dist2 + 1 / dist3))
                Exit For
            End If
        Next

        Return GetElev

    End Function

    ''' <summary>
    ''' Builds the profile for reach L against the second surface using the same steps as
    ''' GetGroundProfPts. It writes the Ex arrays and ProfileStationsEx/ProfileElevationsEx and does
    ''' not update GroundElevationDown or EndElevations.
    ''' </summary>
    Public Sub GetGroundProfPtsEx(L As Integer)

        ReDim GroundStationsEx(0)
        ReDim GroundElevationsEx(0)

        Dim Pt1, Pt2 As Point3D
        Dim V1, V2, V3 As Double
        For Tri As Integer = 1 To UBound(TINOrderEx)
            V1 = TINOrderEx(Tri).X
            V2 = TINOrderEx(Tri).Y
            V3 = TINOrderEx(Tri).Z

            Pt1.X = TINary3dEx(V1).X
            Pt1.Y = TINary3dEx(V1).Y
            Pt1.Z = TINary3dEx(V1).Z
            Pt2.X = TINary3dEx(V2).X
            Pt2.Y = TINary3dEx(V2).Y
            Pt2.Z = TINary3dEx(V2).Z

            Call GetIntersectionEx(L, Pt1, Pt2)

            Pt1.X = Pt2.X
            Pt1.Y = Pt2.Y
            Pt1.Z = Pt2.Z
            Pt2.X = TINary3dEx(V3).X
            Pt2.Y = TINary3dEx(V3).Y
            Pt2.Z = TINary3dEx(V3).Z

            Call GetIntersectionEx(L, Pt1, Pt2)

            Pt1.X = Pt2.X
            Pt1.Y = Pt2.Y
            Pt1.Z = Pt2.Z
            Pt2.X = TINary3dEx(V1).X
            Pt2.Y = TINary3dEx(V1).Y
            Pt2.Z = TINary3dEx(V1).Z

            Call GetIntersectionEx(L, Pt1, Pt2)

        Next

        If UBound(GroundStationsEx) > 1 Then
            Array.Sort(GroundStationsEx, GroundElevationsEx)

            Dim GroundSta(UBound(GroundStationsEx)) As Single
            Dim GroundEl(UBound(GroundElevationsEx)) As Single

            Dim Ind As Integer = 0
            For CursorX = 1 To UBound(GroundStationsEx)
                If GroundStationsEx(CursorX) > GroundStationsEx(CursorX - 1) Then
                    Ind = Ind + 1
                    GroundSta(Ind) = GroundStationsEx(CursorX)
                    GroundEl(Ind) = GroundElevationsEx(CursorX)
                End If
            Next

            ReDim GroundStationsEx(Ind)
            ReDim GroundElevationsEx(Ind)

            For CursorX = 0 To Ind
                GroundStationsEx(CursorX) = GroundSta(CursorX)
                GroundElevationsEx(CursorX) = GroundEl(CursorX)
            Next

        End If

        GroundStationsEx(0) = 0
        GroundElevationsEx(0) = GetEndElevEx(ReachStartXs(L), YcrdD(L))
        ' The start-point fallback to the first crossing applies only when at least one crossing
        ' exists.
        If GroundElevationsEx(0) = 0 And UBound(GroundElevationsEx) > 0 Then GroundElevationsEx(0) = GroundElevationsEx(1)

        Dim EndInvert As Integer
        EndInvert = UBound(GroundStationsEx) + 1
        ReDim Preserve GroundStationsEx(EndInvert)
        ReDim Preserve GroundElevationsEx(EndInvert)

        GroundStationsEx(EndInvert) = ReachLengths(L)
        GroundElevationsEx(EndInvert) = GetEndElevEx(ReachEndXs(L), Ycrd(L))

        ' An end point off the second surface takes the elevation of the point before it.
        If GroundElevationsEx(EndInvert) = 0 Then GroundElevationsEx(EndInvert) = GroundElevationsEx(EndInvert - 1)

        For CursorX = 0 To MaxGndPts
            ProfileStationsEx(L, CursorX) = 0
            ProfileElevationsEx(L, CursorX) = 0
        Next
        For CursorX = 0 To EndInvert
            ProfileStationsEx(L, CursorX) = GroundStationsEx(CursorX)
            ProfileElevationsEx(L, CursorX) = GroundElevationsEx(CursorX)
        Next

    End Sub

    ''' <summary>
    ''' Same crossing test and linear edge interpolation as GetIntersection, with the result
    ''' appended to GroundStationsEx and GroundElevationsEx.
    ''' </summary>
    Public Sub GetIntersectionEx(L As Integer, A As Point3D, B As Point3D)
        Dim P1, P2 As Point
        Dim Dx, Dy As Double

        Dim part1, part2 As Double

        Dim divid As Double
        Dim fac1, fac2 As Double

        Dim Vert As Integer = 0

        P1.X = ReachStartXs(L)
        P1.Y = YcrdD(L)
        P2.X = ReachEndXs(L)
        P2.Y = Ycrd(L)

        Dy = B.Y - A.Y

        Dx = B.X - A.X

        If Dx = 0 Then Dx = 0.001

        part1 = P2.Y - P1.Y
        part2 = P2.X - P1.X
        Dim OffsetX = P1.X - A.X
        Dim OffsetY = P1.Y - A.Y
        divid = part2 * Dy - Dx * part1
        fac1 = ((part2 * OffsetY - OffsetX * part1) / divid)
        fac2 = ((Dx * OffsetY - OffsetX * Dy) / divid)

        If fac1 >= 0 And fac1 <= 1 And fac2 >= 0 And fac2 <= 1 Then

            Dim P3x As Double = ((OffsetY * Dx * part2 + Dy * part2 * A.X - part1 * Dx * P1.X) / (Dy * part2 - part1 * Dx))

            Dim P3y As Double = (A.Y + (Dy / Dx) * (P3x - A.X))
            Dim Slope As Double = 0
            Dim LineDist As Single = 0
            Dim BaseInvert As Single = 0
            Dim PtInvert As Single = 0
            Dim BaseDist As Single = 0
            Dim CalcInvert As Single = 0

            Dx = B.X - A.X
            Dy = B.Y - A.Y
            Slope = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))

            If Slope > 0 Then
                LineDist = CSng((B.Z - A.Z) / Slope)
                Dx = P3x - A.X
                Dy = P3y - A.Y
                Slope = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))
                PtInvert = CSng(A.Z + (Slope * LineDist))
            End If

            Dx = P3x - ReachStartXs(L)
            Dy = P3y - YcrdD(L)
            Slope = Math.Sqrt((Dx ^ 2) + (Dy ^ 2))

            Vert = UBound(GroundStationsEx) + 1
            ReDim Preserve GroundStationsEx(Vert)
            ReDim Preserve GroundElevationsEx(Vert)

            GroundStationsEx(Vert) = CSng(Slope)
            GroundElevationsEx(Vert) = PtInvert
        End If
    End Sub

    ''' <summary>
    ''' Intersects two lines, each written as a·x + b·y = c and solved with Cramer's rule. It
    ''' returns (-1,-1) for parallel lines. When CheckBounds is True, it also returns (-1,-1) unless
    ''' the point falls within the coordinate ranges of both segments.
    ''' </summary>
    Public Function GetIntersectionPt(start1 As Point, end1 As Point, start2 As Point, end2 As Point, CheckBounds As Boolean) As Point
        Dim PtA, PtB As Double
        PtA = 0 : PtB = 0
        Dim Pt As Point
        Dim slope1, pt1, slope2, pt2 As Double
        ' slope1 and pt1 are the a and b coefficients: a is the y change and b is the negated x
        ' change. AX and BX are each line's c.
        slope1 = end1.Y - start1.Y
        pt1 = start1.X - end1.X
        slope2 = end2.Y - start2.Y
        pt2 = start2.X - end2.X

        Dim AX As Double = slope1 * start1.X + pt1 * start1.Y

        Dim BX As Double = slope2 * start2.X + pt2 * start2.Y
        Dim Det As Double = slope1 * pt2 - slope2 * pt1
        ' A zero determinant means the lines never meet, or coincide, so there is no single point.
        If Det = 0 Then
            'parallel lines
            Pt.X = -1
            Pt.Y = -1
        Else
            ' Example: (0,0)-(4,4) against (0,4)-(4,0) gives Det = -32, PtA = 2 and PtB = 2.
            PtA = (pt2 * AX - pt1 * BX) / Det
            PtB = (slope1 * BX - slope2 * AX) / Det
            Pt.X = PtA
            Pt.Y = PtB
        End If

        If CheckBounds = True Then

            Dim onLine1 As Boolean = False

            Dim onLine2 As Boolean = False

            Dim XD As Double = end1.X - start1.X

            Dim yd As Double = end1.Y - start1.Y
            ' The four branches handle each combination of segment direction, so the range test
            ' works whether the end lies left or right of, and above or below, the start. The
            ' comparisons are inclusive, so end points count.
            If XD >= 0 Then
                If yd >= 0 Then
                    If PtA >= start1.X And PtA <= end1.X And PtB >= start1.Y And PtB <= end1.Y Then
                        onLine1 = True
                    End If
                Else
                    If PtA >= start1.X And PtA <= end1.X And PtB <= start1.Y And PtB >= end1.Y Then
                        onLine1 = True
                    End If
                End If
            Else
                If yd >= 0 Then
                    If PtA <= start1.X And PtA >= end1.X And PtB >= start1.Y And PtB <= end1.Y Then
                        onLine1 = True
                    End If
                Else
                    If PtA <= start1.X And PtA >= end1.X And PtB <= start1.Y And PtB >= end1.Y Then
                        onLine1 = True
                    End If
                End If
            End If
            XD = end2.X - start2.X
            yd = end2.Y - start2.Y
            If XD >= 0 Then
                If yd >= 0 Then
                    If PtA >= start2.X And PtA <= end2.X And PtB >= start2.Y And PtB <= end2.Y Then
                        onLine2 = True
                    End If
                Else
                    If PtA >= start2.X And PtA <= end2.X And PtB <= start2.Y And PtB >= end2.Y Then
                        onLine2 = True
                    End If
                End If
            Else
                If yd >= 0 Then
                    If PtA <= start2.X And PtA >= end2.X And PtB >= start2.Y And PtB <= end2.Y Then
                        onLine2 = True
                    End If
                Else
                    If PtA <= start2.X And PtA >= end2.X And PtB <= start2.Y And PtB >= end2.Y Then
                        onLine2 = True
                    End If
                End If
            End If
            ' The point must pass both segment tests. Otherwise the same (-1,-1) used for parallel
            ' lines is returned.
            If onLine1 = True And onLine2 = True Then
                Pt.X = PtA
                Pt.Y = PtB
            Else
                Pt.X = -1
                Pt.Y = -1
            End If
        End If

        Return Pt

    End Function

    Public Function GetDistBetweenTwoPts(P1 As Point, P2 As Point) As Double

        Dim dx As Double = P2.X - P1.X
        Dim dy As Double = P2.Y - P1.Y
        Return Math.Sqrt(dx * dx + dy * dy)

    End Function

    ''' <summary>
    ''' Renders the last three decimal digits of n as Unicode subscript characters, without leading
    ''' zeros below 100. For example, 42 gives "₄₂", 7 gives "₇", and 1234 gives "₂₃₄". Negative n
    ''' returns an empty string.
    ''' </summary>
    Public Function GetSubscript(n As Integer) As String
        Dim d1 As Integer
        Dim d2 As Integer
        Dim R As String = ""
        Dim s1 As String = ""
        Dim s2 As String = ""
        ' Integer division binds tighter than Mod, so each expression is (n \ place) Mod 10 and
        ' picks out one digit.
        d2 = n \ 1 Mod 10
        d1 = n \ 10 Mod 10
        Select Case n \ 100 Mod 10
            Case 0
                R = "₀"
            Case 1
                R = "₁"
            Case 2
                R = "₂"
            Case 3
                R = "₃"
            Case 4
                R = "₄"
            Case 5
                R = "₅"
            Case 6
                R = "₆"
            Case 7
                R = "₇"
            Case 8
                R = "₈"
            Case 9
                R = "₉"
        End Select
        Select Case d1
            Case 0
                s1 = "₀"
            Case 1
                s1 = "₁"
            Case 2
                s1 = "₂"
            Case 3
                s1 = "₃"
            Case 4
                s1 = "₄"
            Case 5
                s1 = "₅"
            Case 6
                s1 = "₆"
            Case 7
                s1 = "₇"
            Case 8
                s1 = "₈"
            Case 9
                s1 = "₉"
        End Select
        Select Case d2
            Case 0
                s2 = "₀"
            Case 1
                s2 = "₁"
            Case 2
                s2 = "₂"
            Case 3
                s2 = "₃"
            Case 4
                s2 = "₄"
            Case 5
                s2 = "₅"
            Case 6
                s2 = "₆"
            Case 7
                s2 = "₇"
            Case 8
                s2 = "₈"
            Case 9
                s2 = "₉"
        End Select
        ' The range of n, not the digit values, decides how many of the three characters are
        ' returned.
        Select Case n
            Case 0 To 9
                Return s2
            Case 10 To 99
                Return s1 + s2
            Case Is >= 100
                Return R + s1 + s2
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Posts an activation, deactivation or license-check request to the licensing service, reads
    ''' the reply, and updates the saved registration settings. Any exception during the exchange is
    ''' reported to the user instead of being thrown.
    ''' </summary>
    Public Sub ActivateEDDProduct(action As String, LicKey As String)

        Try
            Dim PostData As String = ""
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create("http://licensing.example/edd-sl")
            request.Method = "POST"
            Dim ItemID As String
            ' The item id depends on a case-sensitive "Sub" prefix on the key.
            If LicKey.StartsWith("Sub") Then
                ItemID = "SUBSCRIPTION_ITEM_ID"
            Else
                ItemID = "PERPETUAL_ITEM_ID"
            End If
            ' The action must match one of these three strings exactly. Any other value leaves
            ' PostData empty, and an empty body is still posted.
            Select Case action
                Case "Activation"
                    PostData = "edd_action=activate_license" _
                    & "&license=" & LicKey _
                    & "&item_id=" & ItemID

                Case "Deactivation"
                    PostData = "edd_action=deactivate_license" _
                    & "&license=" & LicKey _
                    & "&item_id=" & ItemID

                Case "License Check"
                    PostData = "edd_action=check_license" _
                    & "&license=" & LicKey _
                    & "&item_id=" & ItemID
            End Select

            ' ContentLength is set from the UTF-8 byte count, not the string length, so it matches
            ' what is written to the request stream.
            Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(PostData)

            request.ContentType = "application/x-www-form-urlencoded"
            request.ContentLength = byteArray.Length
            Dim dataStream As System.IO.Stream = request.GetRequestStream()
            'Send the data.
            dataStream.Write(byteArray, 0, byteArray.Length)
            'Close the Stream object.
            dataStream.Close()

            'WebResponse
            Dim response As System.Net.WebResponse = request.GetResponse()

            ' GetResponse throws a WebException for an HTTP error status, which is caught below.
            dataStream = response.GetResponseStream()
            ' Open the stream using a StreamReader for easy access.
            Dim reader As New System.IO.StreamReader(dataStream)
            ' Read the content. 
            Dim responseFromServer As String = reader.ReadToEnd()
            ' Removing quotes and braces flattens a one-level JSON object into comma-separated
            ' key:value text, such as success:true.
            responseFromServer = responseFromServer.Replace(Chr(34), "")
            responseFromServer = responseFromServer.Replace("{", "")
            responseFromServer = responseFromServer.Replace("}", "")
            ' Clean up the streams.
            reader.Close()
            dataStream.Close()
            response.Close()

            'Convert to message
            Dim ResArray() As String
            ' Splitting on commas also splits any value that contains a comma. The comparisons
            ' below need exact key:value text with no spaces.
            ResArray = responseFromServer.Split(",")
            Dim Rec As String
            For CursorX = 0 To ResArray.Length - 1
                Rec = ResArray(CursorX)
                If Rec = "success:true" Then

                End If
                If Rec = "license:valid" Then

                End If
                If LicKey.StartsWith("Sub") = True And (action = "Activation" Or action = "License Check") Then

                End If
                MessageBox.Show("Your Product is now activated." & vbCr & "Thank you for choosing Stormwater Studio.", "Activation Succeeded", MessageBoxButton.OK)
                ' Save persists IsReg and the key to the user settings so they survive a restart.
                My.Settings.IsReg = True
                My.Settings.SerialNumber = LicKey
                My.Settings.Save()
                Exit For

            Next

        Catch ex As Exception
            ' Network, protocol and parsing errors all end here as a message box, and no settings
            ' are changed unless the save above already ran.
            MsgBox(ex.Message)
        End Try

    End Sub

End Module
