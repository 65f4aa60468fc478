Imports System.Windows

''' <summary>
''' Plan geometry that needs no window: where two section lines cross, and the ground elevation of
''' the TIN surface under a plan point.
''' </summary>
Module PlanMod

    ''' <summary>
    ''' Crossing point of segment P1-P2 with segment P3-P4, or (-1, -1) when the segments do not
    ''' cross (parallel, or the crossing of their lines lies outside either segment).
    ''' </summary>
    Public Function GetIntersectionPt(P1 As Point, P2 As Point, P3 As Point, P4 As Point) As Point
        Dim NoPt As New Point(-1, -1)
        Dim D1x As Double = P2.X - P1.X
        Dim D1y As Double = P2.Y - P1.Y
        Dim D2x As Double = P4.X - P3.X
        Dim D2y As Double = P4.Y - P3.Y
        Dim Det As Double = D1x * D2y - D1y * D2x
        If Det = 0 Then Return NoPt                 'parallel lines
        'Fractions along each segment: 0 at its start, 1 at its end
        Dim T As Double = ((P3.X - P1.X) * D2y - (P3.Y - P1.Y) * D2x) / Det
        Dim U As Double = ((P3.X - P1.X) * D1y - (P3.Y - P1.Y) * D1x) / Det
        If T < 0 Or T > 1 Or U < 0 Or U > 1 Then Return NoPt
        Return New Point(P1.X + T * D1x, P1.Y + T * D1y)
    End Function

    ''' <summary>
    ''' Ground elevation of the TIN surface at plan point (Px, Py), interpolated linearly over the
    ''' triangle that holds the point; 0 where no triangle holds it or no surface is loaded.
    ''' </summary>
    Public Function GetEndElev(ByVal Px As Double, ByVal Py As Double) As Single
        If TINOrder Is Nothing Or TINary3d Is Nothing Then Return 0
        Dim N As Integer = UBound(TINary3d)
        For Tri As Integer = 1 To UBound(TINOrder)
            Dim V1 As Integer = CInt(TINOrder(Tri).X)
            Dim V2 As Integer = CInt(TINOrder(Tri).Y)
            Dim V3 As Integer = CInt(TINOrder(Tri).Z)
            If V1 < 1 Or V2 < 1 Or V3 < 1 Or V1 > N Or V2 > N Or V3 > N Then Continue For
            Dim A = TINary3d(V1), B = TINary3d(V2), C = TINary3d(V3)
            Dim Divid As Double = (B.Y - C.Y) * (A.X - C.X) + (C.X - B.X) * (A.Y - C.Y)
            If Divid = 0 Then Continue For          'flat triangle
            'Barycentric weights of the three corners
            Dim W1 As Double = ((B.Y - C.Y) * (Px - C.X) + (C.X - B.X) * (Py - C.Y)) / Divid
            Dim W2 As Double = ((C.Y - A.Y) * (Px - C.X) + (A.X - C.X) * (Py - C.Y)) / Divid
            Dim W3 As Double = 1 - W1 - W2
            If W1 >= 0 And W2 >= 0 And W3 >= 0 Then
                Return CSng(W1 * A.Z + W2 * B.Z + W3 * C.Z)
            End If
        Next
        Return 0
    End Function

End Module
