Imports System.Windows

Module Surfaces

    Public TotalPoints As Integer = 0
    Dim StopTrying As Boolean = False

    ''' <summary>
    ''' Returns True when xp/yp lies inside or on the circumcircle of the triangle x1/y1, x2/y2,
    ''' x3/y3. If the three y values are equal, it sets StopTrying and returns False, and
    ''' Triangulate then gives up.
    ''' </summary>
    Private Function InCircle(ByVal xp As Double, ByVal yp As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal x3 As Double, ByVal y3 As Double) As Boolean
        ' This routine will return True if xp/yp is in the circle defined by x1/x2 x2/y2 x3/y3 in the triangle
        ' This, and the Triangulate Function are found on this website - http://www.codeguru.com
        ' Search the site for "2D Delaunay Triangulation A Brief Tutorial" For instruction
        ' The geometry logic is explained on the website and there are pass/fail code snippets 
        ' This approach provides a conservative answer but has given very good results in numerous tests
        Const EpsSmall As Double = 0.000001
        Dim M1, M2, MX1, MX2, MY1, MY2 As Double
        Dim Dx, Dy, R2, A As Double
        Dim XCenter, YCenter As Double
        Dim Dpsqr, Drsqr As Double

        InCircle = False
        ' Check for coincide points
        If (Math.Abs(y1 - y2) < EpsSmall And Math.Abs(y2 - y3) < EpsSmall) Then
            Msg = "Points are coincident. Check Section data for duplicates."
            MessageBox.Show(Msg, "Cannot Continue", MessageBoxButton.OK)
            StopTrying = True
            Exit Function
        End If
        ' When y1 = y2 the bisector of edge 1-2 is the vertical line through their mid x. The
        ' centre is found where that line meets the bisector of edge 2-3.
        If (Math.Abs(y2 - y1) < EpsSmall) Then
            M2 = -(x3 - x2) / (y3 - y2)
            MX2 = (x2 + x3) / 2.0
            MY2 = (y2 + y3) / 2.0
            XCenter = (x2 + x1) / 2.0
            YCenter = M2 * (XCenter - MX2) + MY2
        ElseIf (Math.Abs(y3 - y2) < EpsSmall) Then
            M1 = -(x2 - x1) / (y2 - y1)
            MX1 = (x1 + x2) / 2.0
            MY1 = (y1 + y2) / 2.0
            XCenter = (x3 + x2) / 2.0
            YCenter = M1 * (XCenter - MX1) + MY1
        Else
            M1 = -(x2 - x1) / (y2 - y1)
            M2 = -(x3 - x2) / (y3 - y2)
            MX1 = (x1 + x2) / 2.0
            MX2 = (x2 + x3) / 2.0
            MY1 = (y1 + y2) / 2.0
            MY2 = (y2 + y3) / 2.0
            ' This is where the two bisector lines intersect. For example, with points (0,0),
            ' (2,2) and (4,0), M1 = -1, M2 = 1, MX1 = 1, MY1 = 1, MX2 = 3, MY2 = 1. That gives
            ' XCenter = 2 and YCenter = 0, so R2 = 4.
            XCenter = (M1 * MX1 - M2 * MX2 + MY2 - MY1) / (M1 - M2)
            YCenter = M1 * (XCenter - MX1) + MY1
        End If
        Dx = x2 - XCenter
        Dy = y2 - YCenter
        R2 = Dx * Dx + Dy * Dy
        A = Math.Sqrt(R2)
        Dx = xp - XCenter
        Dy = yp - YCenter
        Dpsqr = Dx * Dx + Dy * Dy
        Drsqr = R2
        ' The comparison uses <=, so a point exactly on the circle counts as inside and its
        ' triangle is removed.
        If (Dpsqr <= Drsqr) Then
            InCircle = True
        End If
    End Function
    Private Function WhichSide(ByVal xp As Double, ByVal yp As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Integer
        Dim Pd As Double

        Pd = (yp - y1) * (x2 - x1) - (y2 - y1) * (xp - x1)
        If Pd > 0.0 Then
            WhichSide = -1
        ElseIf Pd = 0.0 Then
            WhichSide = 0
        Else
            WhichSide = 1
        End If
    End Function
    ''' <summary>
    ''' Vertex must run from 1 to nvert and have room for three more entries at nvert+1..nvert+3.
    ''' Returns -1 on coincident points or too many faces.
    ''' </summary>
    Public Function Triangulate(ByVal nvert As Integer) As Integer

        ' Triangulate a set of points ( >= 3 ).
        ' return the number of triangles ( >= 1 ).
        ' This is a Delaunay triangulation.
        ' This, and the InCircle Function are found on this website - http://www.codeguru.com
        ' Search the site for "2D Delaunay Triangulation A Brief Tutorial" For instruction
        ' This approach provides a conservative answer but has given very good results in numerous tests

        Dim complete(MaxTriangles) As Boolean
        Dim edges(2, (MaxTriangles * 3)) As Double
        Dim nedge As Double
        Dim xmin, xmax, ymin, ymax, xmid, _
            ymid, dx, dy, dmax As Double
        Dim i, j, k, ntri As Integer
        Dim inside As Boolean

        xmin = Vertex(1).x
        xmax = xmin
        ymin = Vertex(1).y
        ymax = ymin

        For i = 2 To nvert
            If (Vertex(i).x < xmin) Then xmin = Vertex(i).x
            If (Vertex(i).x > xmax) Then xmax = Vertex(i).x
            If (Vertex(i).y < ymin) Then ymin = Vertex(i).y
            If (Vertex(i).y > ymax) Then ymax = Vertex(i).y
        Next

        dx = xmax - xmin
        dy = ymax - ymin

        If (dx > dy) Then
            dmax = dx
        Else
            dmax = dy
        End If

        xmid = (xmax + xmin) / 2.0
        ymid = (ymax + ymin) / 2.0

        ' Set up the supertriangle.
        ' This is a triangle which encompasses all the sample points.
        ' The supertriangle coordinates are added to the end of the
        ' vertex list. The supertriangle is the first triangle in
        ' the triangle list.
        Vertex(nvert + 1).x = xmid - 2.0 * dmax
        Vertex(nvert + 1).y = ymid - dmax
        Vertex(nvert + 2).x = xmid
        Vertex(nvert + 2).y = ymid + 2.0 * dmax
        Vertex(nvert + 3).x = xmid + 2.0 * dmax
        Vertex(nvert + 3).y = ymid - dmax

        Triangle(1).vv0 = nvert + 1
        Triangle(1).vv1 = nvert + 2
        Triangle(1).vv2 = nvert + 3
        complete(1) = False
        ntri = 1

        ' Include each point one at a time into the existing mesh.

        For i = 1 To nvert
            nedge = 0.0
            ' Set up the edge buffer.
            ' If the point (vertex(i).x, vertex(i).y) lies inside the circumcircle
            ' then the three edges of that triangle are
            ' added to the edge buffer and that triangle
            ' is removed.
            j = 0
            ' A removed triangle is overwritten by the last one in the list. j is then stepped
            ' back so that the moved triangle is tested too.
            Do
                j = j + 1
                If Not complete(j) Then
                    inside = InCircle(Vertex(i).x, _
                            Vertex(i).y, _
                            Vertex(Triangle(j).vv0).x, _
                            Vertex(Triangle(j).vv0).y, _
                            Vertex(Triangle(j).vv1).x, _
                            Vertex(Triangle(j).vv1).y, _
                            Vertex(Triangle(j).vv2).x, _
                            Vertex(Triangle(j).vv2).y)
                    ' StopTrying is module-level, so it is reset here. Without that, the next call
                    ' would abort at once.
                    If StopTrying Then ' if before or after this function has been called, quit the number crunching
                        StopTrying = False
                        Return -1
                    End If
                    If inside Then

                        ' Check if the point is inside the triangle
                        ' circumcircle.
                        edges(1, (nedge + 1)) = Triangle(j).vv0
                        edges(2, (nedge + 1)) = Triangle(j).vv1
                        edges(1, (nedge + 2)) = Triangle(j).vv1
                        edges(2, (nedge + 2)) = Triangle(j).vv2
                        edges(1, (nedge + 3)) = Triangle(j).vv2
                        edges(2, (nedge + 3)) = Triangle(j).vv0
                        nedge = nedge + 3
                        Triangle(j).vv0 = Triangle(ntri).vv0
                        Triangle(j).vv1 = Triangle(ntri).vv1
                        Triangle(j).vv2 = Triangle(ntri).vv2
                        complete(j) = complete(ntri)
                        j = j - 1
                        ntri = ntri - 1
                    End If
                End If
            Loop Until j >= ntri
            ' Tag multiple edges.
            ' Note: if all triangles are specified anticlockwise
            ' then all interior edges are opposite pointing in
            ' direction.
            For j = 1 To nedge - 1
                ' Index 0 marks a cancelled edge. This works because vertex numbers start at 1. An
                ' edge shared by two removed triangles appears twice in opposite directions (a->b
                ' and b->a). Both copies are cancelled, which leaves only the boundary of the
                ' hole.
                If edges(1, (j)) <> 0.0 And edges(2, (j)) <> 0.0 Then
                    For k = j + 1 To nedge
                        If edges(1, (k)) <> 0.0 And edges(2, (k)) <> 0.0 Then
                            If edges(1, (j)) = edges(2, (k)) Then
                                If edges(2, (j)) = edges(1, (k)) Then
                                    edges(1, (j)) = 0.0
                                    edges(2, (j)) = 0.0
                                    edges(1, (k)) = 0.0
                                    edges(2, (k)) = 0.0
                                End If
                            End If
                        End If
                    Next
                End If
            Next
            '     Form new triangles for the current point.
            '     Skipping over any tagged edges.
            '     All edges are arranged in clockwise order.
            '
            For j = 1 To nedge
                ' Each remaining boundary edge is joined to point i to fill the hole.
                If edges(1, (j)) <> 0.0 And edges(2, (j)) <> 0.0 Then
                    ntri = ntri + 1
                    Triangle(ntri).vv0 = edges(1, (j))
                    Triangle(ntri).vv1 = edges(2, (j))
                    Triangle(ntri).vv2 = (i)
                    complete(ntri) = False
                    ' The check runs after storing, so reaching MaxTriangles aborts and the export
                    ' is marked as not good.
                    If (ntri >= MaxTriangles) Then
                        Msg = "Number of Faces exeed the maximum of " & MaxTriangles.ToString
                        Msg &= vbCr & vbCr & "Cannot complete export"
                        MessageBox.Show(Msg, "Too Many Triangles", MessageBoxButton.OK)
                        XMLChannelIsGood = False
                        Return -1 'too many faces
                    End If
                End If
            Next
        Next
        ' Remove triangles with supertriangle vertices.
        ' These are triangles which have a vertex number greater than nvert.
        '
        j = 0
        ' Triangles that still use a supertriangle corner (index > nvert) are dropped. The last
        ' triangle is swapped into their slot and the freed slot is zeroed.
        Do
            j = j + 1
            If (Triangle(j).vv0 > nvert) _
                Or (Triangle(j).vv1 > nvert) _
                    Or (Triangle(j).vv2 > nvert) Then
                Triangle(j).vv0 = Triangle(ntri).vv0
                Triangle(j).vv1 = Triangle(ntri).vv1
                Triangle(j).vv2 = Triangle(ntri).vv2
                Triangle(ntri).vv0 = 0.0
                Triangle(ntri).vv1 = 0.0
                Triangle(ntri).vv2 = 0.0
                j = j - 1
                ntri = ntri - 1
            End If
        Loop Until j >= ntri

        ' This count can be 0. GetTriangles treats anything below 1 as a failure.
        Return ntri
    End Function
    Public Sub LoadVertexArray()
        Dim sec As Integer
        Dim mxst As Single
        Dim theedst As Single
        Dim ntrstb As Double
        Dim ntrst As Double
        Dim nx As Single
        Dim edcrdb1 As Double
        Dim edcrdb As Double
        Dim dya As Double
        Dim dxa As Double
        '*****************************************************************************
        ' Here we adding the vertex points to the vertex() array
        '******************************************************************************

        ' Clear old vertex() and triangle() arrays. The old values are not important anymore
        For MainMod.X = 0 To MaxVertices
            Vertex(X).x = 0.0
            Vertex(X).y = 0.0
            Vertex(X).z = 0.0
        Next
        For MainMod.X = 0 To MaxTriangles
            Triangle(X).vv0 = 0
            Triangle(X).vv1 = 0
            Triangle(X).vv2 = 0
        Next

        TotalPoints = 0 ' = 0   We are going to rebuilt the Vertex() array so it starts at zero
        For sec = 1 To TotSec    ' look the section number by number
            mxst = FindMaxSta(sec) ' Get the last station number
            For MainMod.Y = 1 To MaxSecPts
                ' Index 1 holds elevation and index 0 holds station. Only points with elevation
                ' above 0 become vertices.
                If StaEl(MainMod.Y, 1, sec) > 0 Then ' <- each elevation value in the section is now in the Vertex() array
                    TotalPoints += 1

                    edcrdb1 = (XcrdST(sec) - XcrdSB(sec))
                    edcrdb = edcrdb1

                    dya = YcrdST(sec) - YcrdSB(sec) ' dy or dx                 
                    dxa = XcrdST(sec) - XcrdSB(sec) ' leg 

                    ' Atan only returns -pi/2..pi/2, so when the leg is negative, pi is added or
                    ' subtracted to get the right quadrant. For example, dxa = -3 and dya = 4 give
                    ' Atan(-4/3) = -0.927, and adding pi gives 2.214 rad.
                    ntrstb = dya / edcrdb1
                    ntrst = Math.Atan(ntrstb) ' the direction of the x center line (radian encoded)

                    Select Case edcrdb
                        Case Is < 0
                            If ((dya >= 0)) Then
                                ntrst = Math.PI + ntrst
                            Else
                                ntrst = -Math.PI + ntrst
                            End If
                        Case Is = 0
                            'not executed
                        Case Is > 0
                            'not executed
                    End Select

                    'sec = the current section
                    'MainMod.Y = the current sta/elev being looked at
                    theedst = CLSta(sec)
                    ' Offsets are measured from the centerline point XcrdSCL/YcrdSCL. A station
                    ' below CLSta moves toward the ST end along the bearing, and one above moves
                    ' the other way. For example, CLSta 50, station 30 and bearing 0 give x =
                    ' XcrdSCL + 20.
                    nx = theedst - StaEl(MainMod.Y, 0, sec)
                    Select Case nx
                        Case Is > 0
                            dxa = nx * Math.Cos(ntrst)
                            dya = nx * Math.Sin(ntrst)
                            Vertex(TotalPoints).x = XcrdSCL(sec) + dxa
                            Vertex(TotalPoints).y = YcrdSCL(sec) + dya
                            Vertex(TotalPoints).z = StaEl(MainMod.Y, 1, sec)
                        Case Is = 0
                            Vertex(TotalPoints).x = XcrdSCL(sec)
                            Vertex(TotalPoints).y = YcrdSCL(sec)
                            Vertex(TotalPoints).z = StaEl(MainMod.Y, 1, sec)
                        Case Is < 0
                            nx = StaEl(MainMod.Y, 0, sec) - theedst
                            dxa = nx * Math.Cos(ntrst)
                            dya = nx * Math.Sin(ntrst)
                            Vertex(TotalPoints).x = XcrdSCL(sec) - dxa
                            Vertex(TotalPoints).y = YcrdSCL(sec) - dya
                            Vertex(TotalPoints).z = StaEl(MainMod.Y, 1, sec)
                    End Select

                    ' Reaching MaxVertices leaves Vertex partly filled and returns without
                    ' triangulating.
                    If TotalPoints >= MaxVertices Then
                        XMLChannelIsGood = False
                        Msg = "Total Points exceed the Maximum of " & MaxVertices.ToString
                        Msg &= vbCr & vbCr & "Cannot Complete Export"
                        MessageBox.Show(Msg, "Too many vertices", MessageBoxButton.OK)
                        Exit Sub
                    End If
                End If
            Next
        Next
        GetTriangles()
    End Sub
    Public Sub GetTriangles()

        Dim edge_count As Integer = 0
        Dim scratch1 As Double

        ' The flag is set False first so that every early exit below leaves the export marked as
        ' not good.
        XMLChannelIsGood = False
        edge_count = Triangulate(TotalPoints)

        ' Triangulate also returns -1 when points are coincident, not only when there are too many
        ' faces.
        If edge_count = -1 Then ' the maximum number of faces have been exceeded 
            ' clear the Vertex and triangle arrays
            For MainMod.X = 0 To MaxVertices
                Vertex(X).x = 0.0
                Vertex(X).y = 0.0
                Vertex(X).z = 0.0
            Next
            For MainMod.X = 0 To MaxTriangles
                Triangle(X).vv0 = 0
                Triangle(X).vv1 = 0
                Triangle(X).vv2 = 0
            Next
            TotalPoints = 0
            XMLChannelIsGood = False
            Exit Sub
        ElseIf edge_count < 1 Then
            Msg = "Could not calculate any Faces"
            MessageBox.Show(Msg, "Something Went Wrong", MessageBoxButton.OK)
            ' clear the Vertex and triangle arrays
            For MainMod.X = 0 To MaxVertices
                Vertex(X).x = 0.0
                Vertex(X).y = 0.0
                Vertex(X).z = 0.0
            Next
            For MainMod.X = 0 To MaxTriangles
                Triangle(X).vv0 = 0
                Triangle(X).vv1 = 0
                Triangle(X).vv2 = 0
            Next
            TotalPoints = 0
            XMLChannelIsGood = False
            Exit Sub

        End If

        ' Swapping vv0 and vv2 reverses the vertex order of every face. This flips the winding of
        ' the triangles Triangulate builds as (a, b, point).
        scratch1 = 0
        For MainMod.X = 1 To edge_count
            scratch1 = Triangle(MainMod.X).vv2
            Triangle(MainMod.X).vv2 = Triangle(MainMod.X).vv0
            Triangle(MainMod.X).vv0 = scratch1
        Next
        XMLChannelIsGood = True
    End Sub
    Public Sub ImportSurfacePoints(ByVal filename As String)
        ' This will store Vertex point values in the vertex() array
        ' for writing to the XML file in the SaveXML procedure

        Dim lines As Integer
        Dim in_line As String

        Dim fields() As String
        Dim EastingField As Integer
        Dim NorthingField As Integer
        Dim ElevField As Integer

        ' Clear old vertex() and triangle() arrays. The old values are not important anymore
        For MainMod.X = 0 To MaxVertices
            Vertex(X).x = 0.0
            Vertex(X).y = 0.0
            Vertex(X).z = 0.0
        Next
        For MainMod.X = 0 To MaxTriangles
            Triangle(X).vv0 = 0
            Triangle(X).vv1 = 0
            Triangle(X).vv2 = 0
        Next

        EastingField = -1
        NorthingField = -1
        ElevField = -1

        Try
            ' This uses a legacy VB file number. Every exit path below has to close it.
            lines = FreeFile()
            FileOpen(lines, filename, OpenMode.Input)

            in_line = LineInput(lines)
            ' The first line must be a header. Names are matched exactly against ImportXCode,
            ' ImportYCode and ImportElevCode, so columns can be in any order. If a name repeats,
            ' its last column is used. Splitting on commas ignores quoting.
            fields = in_line.Split(",")

            For MainMod.X = 0 To UBound(fields)
                If fields(MainMod.X) = ImportXCode Then EastingField = MainMod.X
                If fields(MainMod.X) = ImportYCode Then NorthingField = MainMod.X
                If fields(MainMod.X) = ImportElevCode Then ElevField = MainMod.X
            Next

            If EastingField = -1 Then
                Msg = "No Easting heading found"
                MessageBox.Show(Msg, "Import Error", MessageBoxButton.OK)
                FileClose(lines)
                SurfaceON = False
                XMLChannelIsGood = False
                Exit Sub
            End If

            If NorthingField = -1 Then
                Msg = "No Northing heading found"
                MessageBox.Show(Msg, "Import Error", MessageBoxButton.OK)
                FileClose(lines)
                SurfaceON = False
                XMLChannelIsGood = False
                Exit Sub
            End If
            If ElevField = -1 Then
                Msg = "No Elevation heading found"
                MessageBox.Show(Msg, "Import Error", MessageBoxButton.OK)
                FileClose(lines)
                SurfaceON = False
                XMLChannelIsGood = False
                Exit Sub
            End If

            TotalPoints = 0
            While Not EOF(lines)

                ' Every later line is one point. Val turns non-numeric text into 0. A line with
                ' fewer fields than the highest matched column raises an error, which the Catch
                ' below handles.
                in_line = LineInput(lines)
                fields = in_line.Split(",")

                TotalPoints += 1

                Vertex(TotalPoints).x = Val(fields(EastingField))
                Vertex(TotalPoints).y = Val(fields(NorthingField))
                Vertex(TotalPoints).z = Val(fields(ElevField))

                ' The check runs after storing. Once TotalPoints reaches MaxVertices the import
                ' stops and no triangles are built.
                If TotalPoints >= MaxVertices Then
                    Msg = "Number of points cannot exceed " & MaxVertices.ToString
                    MessageBox.Show(Msg, "Importing Points", MessageBoxButton.OK, MessageBoxImage.Information)
                    ImportType = ""
                    SurfaceON = False
                    XMLChannelIsGood = False
                    FileClose(lines)
                    Exit Sub
                End If
            End While
            FileClose(lines)
        Catch ex As Exception
            ' A failed import also clears TotSec. Exit Sub skips GetTriangles, but the Finally
            ' block still runs.
            TotSec = 0
            Msg = "There was a problem importing."
            MessageBox.Show(Msg, "Import Not Successfull", MessageBoxButton.OK)
            ImportType = ""
            SurfaceON = False
            XMLChannelIsGood = False
            FileClose(lines)
            Exit Sub
        Finally
            FileClose(lines)
        End Try

        ' Triangulation is reached only after the whole file has been read.
        GetTriangles()
    End Sub

End Module
