Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

''' <summary>
''' The culvert as the section views draw it: the road embankment up to the high chord and the
''' barrels cut through it. The screen (MainWindow) and the report (ReportViewer) each add the
''' shapes to their own CanvasCh through their own coordinate maps.
''' </summary>
Module CulvertDraw

    ''' <summary>
    ''' Shapes of culvert section SNo, stations shifted by Scx; Xc and Yc map station and
    ''' elevation to canvas coordinates.
    ''' </summary>
    Public Function CulvertShapes(SNo As Integer, Scx As Single, Xc As Func(Of Single, Single), Yc As Func(Of Single, Single)) As List(Of Path)
        Dim Shapes As New List(Of Path)
        Dim Road As Single = HCrdEl(SNo)

        ' Embankment: between the road and the ground where the ground is below the road.
        Dim Pts As New List(Of Point)
        Dim PrevS, PrevE As Single, HavePrev As Boolean = False
        For I As Integer = 1 To MaxSecPts
            If Not (StaEl(I, 0, SNo) > 0 Or StaEl(I, 1, SNo) > 0) Then Continue For
            Dim S As Single = StaEl(I, 0, SNo), E As Single = StaEl(I, 1, SNo)
            If HavePrev And (PrevE - Road) * (E - Road) < 0 Then
                Dim Sx As Single = PrevS + (S - PrevS) * (Road - PrevE) / (E - PrevE)
                Pts.Add(New Point(Xc(Sx + Scx), Yc(Road)))
            End If
            Pts.Add(New Point(Xc(S + Scx), Yc(Math.Min(E, Road))))
            PrevS = S : PrevE = E : HavePrev = True
        Next
        If Road > 0 And Pts.Count > 1 Then
            Dim sData As String = " M " & Convert.ToString(Pts(0).X, CultureInfo.InvariantCulture) & "," & Convert.ToString(Yc(Road), CultureInfo.InvariantCulture)
            For Each P As Point In Pts
                sData &= " L " & Convert.ToString(P.X, CultureInfo.InvariantCulture) & "," & Convert.ToString(P.Y, CultureInfo.InvariantCulture)
            Next
            sData &= " L " & Convert.ToString(Pts(Pts.Count - 1).X, CultureInfo.InvariantCulture) & "," & Convert.ToString(Yc(Road), CultureInfo.InvariantCulture) & " Z"
            Dim Emb As New Path
            Emb.Fill = EmbankBrushSec
            Emb.Stroke = EmbankColor
            Emb.StrokeThickness = 1
            Emb.IsHitTestVisible = False
            Emb.Data = Geometry.Parse(sData)
            Shapes.Add(Emb)
        End If

        ' Barrels, side by side about the culvert centre line, each with its wall.
        If PRise(SNo) <= 0 Then Return Shapes
        SetCulvWallThickness(SNo)
        GetCulvWallColor(SNo)
        Dim Rise As Single = PRise(SNo)
        Dim Span As Single = If(CuShape(SNo) = CulvertShape.Circle Or PSpan(SNo) <= 0, Rise, PSpan(SNo))
        Dim Wall As Single = Rise * (PWT - 1) * 0.5
        If Wall <= 0 Then Wall = Rise * 0.1F
        Dim CL As Single = If(CLStaCulv(SNo) <> 0, CLStaCulv(SNo), CLSta(SNo))
        Dim Inv As Single = InvD(SNo)
        Dim N As Integer = Math.Max(Nb(SNo), 1)
        For K As Integer = 1 To N
            Dim Cs As Single = CL + (K - (N + 1) * 0.5F) * Span * PWT
            For Layer As Integer = 0 To 1               'wall, then the opening
                Dim D As Single = If(Layer = 0, Wall, 0)
                Dim L As Single = Xc(Cs - Span * 0.5F - D + Scx), R As Single = Xc(Cs + Span * 0.5F + D + Scx)
                Dim B As Single = Yc(Inv - If(CuShape(SNo) = CulvertShape.Pipe, 0, D))
                Dim T As Single = Yc(Inv + Rise + D)
                Dim G As Geometry
                Select Case CuShape(SNo)
                    Case CulvertShape.Box
                        G = New RectangleGeometry(New Rect(New Point(L, T), New Point(R, B)))
                    Case CulvertShape.Arch, CulvertShape.Pipe
                        ' Half an ellipse on the invert, closed along the bottom.
                        G = Geometry.Parse(" M " & Convert.ToString(L, CultureInfo.InvariantCulture) & "," & Convert.ToString(B, CultureInfo.InvariantCulture) & " A " & Convert.ToString((R - L) * 0.5, CultureInfo.InvariantCulture) & "," & Convert.ToString(B - T, CultureInfo.InvariantCulture) & " 0 0 1 " & Convert.ToString(R, CultureInfo.InvariantCulture) & "," & Convert.ToString(B, CultureInfo.InvariantCulture) & " Z")
                    Case Else
                        G = New EllipseGeometry(New Point((L + R) * 0.5, (T + B) * 0.5), (R - L) * 0.5, (B - T) * 0.5)
                End Select
                Dim Pb As New Path
                Pb.Data = G
                Pb.Stroke = Brushes.DarkSlateGray
                Pb.StrokeThickness = 1
                If Layer = 0 Then
                    Pb.Fill = CulvWallColor
                Else
                    Pb.Fill = Brushes.WhiteSmoke
                End If
                Pb.ToolTip = "Barrel " & K.ToString & ": Rise " & Format(Rise, UnitFormat) & ", Span " & Format(Span, UnitFormat) & " (" & UnitFeet & ")"
                Shapes.Add(Pb)
            Next
        Next
        Return Shapes
    End Function

End Module
