Imports System.IO

''' <summary>
''' The DXF background map: PreDXFBack reads the lines, polylines, arcs and circles of the
''' ENTITIES section of DXFFilePath and their extents; the model and plan views draw them.
''' </summary>
Module DXFMod

    ''' <summary>
    ''' Column 0 is never filled; the segment index is the last dimension so that ReDim Preserve in
    ''' AddDXFLine can grow it one segment at a time.
    ''' </summary>
    Friend DXFL(,) As Double = New Double(3, 0) {}  'lines: x1, y1, x2, y2 of each segment, from 1
    Friend DXFA(,) As Double = New Double(4, 0) {}  'arcs: centre x, y, radius, start and end angle (degrees, counterclockwise)
    Friend DXFLineCount, DXFArcCount As Integer
    Friend DXFMinX, DXFMinY, DXFMaxX, DXFMaxY As Double

    ''' <summary>
    ''' Reads the DXF background file and sets DXFBackOn when it holds something to draw.
    ''' </summary>
    Public Sub PreDXFBack()
        ' Counts, arrays and DXFBackOn are reset first, so nothing from an earlier file is still
        ' drawn when this read is empty.
        DXFLineCount = 0
        DXFArcCount = 0
        ReDim DXFL(3, 0)
        ReDim DXFA(4, 0)
        DXFBackOn = False
        Try
            Dim Lines() As String = File.ReadAllLines(DXFFilePath)
            Dim InEntities As Boolean = False
            Dim I As Integer = 0
            While I + 1 < Lines.Length
                Dim Code As String = Lines(I).Trim
                Dim Value As String = Lines(I + 1).Trim
                I += 2
                ' Only code 0 starts a section marker or an entity, so any other pair seen here is
                ' skipped.
                If Code <> "0" Then Continue While
                If Value = "SECTION" And I + 1 < Lines.Length Then
                    InEntities = (Lines(I + 1).Trim = "ENTITIES")
                    Continue While
                End If
                If Not InEntities Then Continue While
                ' The read stops at the end of ENTITIES, so any later sections are never scanned.
                If Value = "ENDSEC" Then Exit While
                ' Gather this entity's group codes up to the next code 0.
                Dim Xs As New List(Of Double), Ys As New List(Of Double)
                Dim R, A0, A9 As Double
                Dim Closed As Boolean = False
                Dim Entity As String = Value
                If Entity = "POLYLINE" Then
                    ' An old-style polyline keeps its points in VERTEX entities up to SEQEND.
                    While I + 1 < Lines.Length And Not (Lines(I).Trim = "0" And Lines(I + 1).Trim = "SEQEND")
                        Dim C As String = Lines(I).Trim, V As String = Lines(I + 1).Trim
                        ' Bit 1 of any code 70 marks the polyline closed, whether it sits on the
                        ' polyline or on one of its vertices.
                        If C = "70" Then Closed = Closed Or (CInt(Val(V)) And 1) = 1
                        If C = "10" Then Xs.Add(Val(V))
                        If C = "20" Then Ys.Add(Val(V))
                        I += 2
                    End While
                    ' The polyline's own code 10/20 is a dummy point at the origin.
                    If Xs.Count > 0 And Ys.Count > 0 Then Xs.RemoveAt(0) : Ys.RemoveAt(0)
                Else
                    ' The loop stops on the next code 0 line, so the outer loop reads that entity
                    ' next.
                    While I + 1 < Lines.Length AndAlso Lines(I).Trim <> "0"
                        Dim C As String = Lines(I).Trim, V As Double = Val(Lines(I + 1).Trim)
                        Select Case C
                            Case "10" : Xs.Add(V)
                            Case "20" : Ys.Add(V)
                            ' For LINE, the end point follows the start point, which gives two
                            ' points and one segment.
                            Case "11" : If Entity = "LINE" Then Xs.Add(V)
                            Case "21" : If Entity = "LINE" Then Ys.Add(V)
                            Case "40" : R = V
                            Case "50" : A0 = V
                            Case "51" : A9 = V
                            Case "70" : Closed = (CInt(V) And 1) = 1
                        End Select
                        I += 2
                    End While
                End If
                ' An x with no matching y, or a y with no matching x, is dropped.
                Dim N As Integer = Math.Min(Xs.Count, Ys.Count)
                Select Case Entity
                    Case "LINE", "LWPOLYLINE", "POLYLINE"
                        For K As Integer = 1 To N - 1
                            AddDXFLine(Xs(K - 1), Ys(K - 1), Xs(K), Ys(K))
                        Next
                        ' The closing segment back to the first point is added only when there are
                        ' at least three points.
                        If Closed And N > 2 Then AddDXFLine(Xs(N - 1), Ys(N - 1), Xs(0), Ys(0))
                    Case "ARC"
                        If N > 0 Then AddDXFArc(Xs(0), Ys(0), R, A0, A9)
                    Case "CIRCLE"
                        If N > 0 Then AddDXFArc(Xs(0), Ys(0), R, 0, 360)
                End Select
            End While
        Catch ex As Exception
            ' On a read or parse error, entities gathered before the failure stay in the arrays,
            ' but DXFBackOn stays False.
            MsgBox("Could not read " & DXFFilePath & vbCr & ex.Message, MsgBoxStyle.Exclamation, "DXF Background")
            Exit Sub
        End Try
        If DXFLineCount + DXFArcCount = 0 Then Exit Sub
        ' Extents of everything read.
        DXFMinX = Double.MaxValue : DXFMinY = Double.MaxValue
        DXFMaxX = Double.MinValue : DXFMaxY = Double.MinValue
        For K As Integer = 1 To DXFLineCount
            GrowDXFExtents(DXFL(0, K), DXFL(1, K), 0)
            GrowDXFExtents(DXFL(2, K), DXFL(3, K), 0)
        Next
        For K As Integer = 1 To DXFArcCount
            ' An arc grows the extents by its whole circle. For example, centre (10, 5) with
            ' radius 2 spans x 8 to 12 and y 3 to 7.
            GrowDXFExtents(DXFA(0, K), DXFA(1, K), DXFA(2, K))
        Next
        DXFBackOn = True
    End Sub

    Private Sub AddDXFLine(Xa As Double, Ya As Double, Xb As Double, Yb As Double)
        DXFLineCount += 1
        ReDim Preserve DXFL(3, DXFLineCount)
        DXFL(0, DXFLineCount) = Xa : DXFL(1, DXFLineCount) = Ya
        DXFL(2, DXFLineCount) = Xb : DXFL(3, DXFLineCount) = Yb
    End Sub

    Private Sub AddDXFArc(Xc As Double, Yc As Double, R As Double, A0 As Double, A9 As Double)
        ' An arc or circle with a zero or negative radius is not stored and is not counted.
        If R <= 0 Then Exit Sub
        DXFArcCount += 1
        ReDim Preserve DXFA(4, DXFArcCount)
        DXFA(0, DXFArcCount) = Xc : DXFA(1, DXFArcCount) = Yc : DXFA(2, DXFArcCount) = R
        DXFA(3, DXFArcCount) = A0 : DXFA(4, DXFArcCount) = A9
    End Sub

    Private Sub GrowDXFExtents(Px As Double, Py As Double, R As Double)
        If Px - R < DXFMinX Then DXFMinX = Px - R
        If Px + R > DXFMaxX Then DXFMaxX = Px + R
        If Py - R < DXFMinY Then DXFMinY = Py - R
        If Py + R > DXFMaxY Then DXFMaxY = Py + R
    End Sub

End Module
