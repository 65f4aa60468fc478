Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports System.Windows.Shapes
Imports System.Globalization

''' <summary>
''' Structures in the section and 3D views: the culvert in the section view and the bridge
''' abutments in the 3D view.
''' </summary>
Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Draws the culvert of the current section on the section view (see CulvertDraw).
    ''' </summary>
    Public Sub DrawCulvert(ByVal Scx As Single)
        For Each P As Path In CulvertShapes(SecNo, Scx, Function(V) XCanvasCh(V), Function(V) YCanvasCh(V))
            CanvasCh.Children.Add(P)
        Next
    End Sub

    ''' <summary>
    ''' Bridge section SNo in the 3D view: sets the abutment ends of the low chord (AbL3D, AbR3D)
    ''' that PlotBridgeDeck3D spans, projects the two abutments (PlotAbutL3D, PlotAbutR3D; second
    ''' index 1 the downstream face, 2 the upstream face) and draws their downstream faces.
    ''' </summary>
    Private Sub PlotBridgeSec3D(ByVal SNo As Integer)
        Dim SaveX1 As Double = X1, SaveY1 As Double = Y1, SaveX2 As Double = X2, SaveY2 As Double = Y2
        Dim Low As Single = LCrdEl(SNo)
        ' Ground points of the section, and where the ground crosses the low chord.
        Dim G As New List(Of Point)
        For I As Integer = 1 To MaxSecPts
            If StaEl(I, 0, SNo) > 0 Or StaEl(I, 1, SNo) > 0 Then G.Add(New Point(StaEl(I, 0, SNo), StaEl(I, 1, SNo)))
        Next
        If G.Count < 2 Or Low <= 0 Then Exit Sub
        Dim LeftX As Double = G(0).X, RightX As Double = G(G.Count - 1).X
        For I As Integer = 1 To G.Count - 1
            If G(I - 1).Y >= Low And G(I).Y < Low Then LeftX = G(I - 1).X + (G(I).X - G(I - 1).X) * (G(I - 1).Y - Low) / (G(I - 1).Y - G(I).Y) : Exit For
        Next
        For I As Integer = G.Count - 1 To 1 Step -1
            If G(I).Y >= Low And G(I - 1).Y < Low Then RightX = G(I - 1).X + (G(I).X - G(I - 1).X) * (Low - G(I - 1).Y) / (G(I).Y - G(I - 1).Y) : Exit For
        Next

        ' Ground elevations at the abutment toes, then the abutment faces at the low chord.
        If ABL3DElev Is Nothing OrElse UBound(ABL3DElev) < SNo Then ABL3DElev = New Single(TotSec) {} : ABR3DElev = New Single(TotSec) {}
        GetBrAbutElev3D(SNo)
        Dim FaceL As Double = StaAbL(SNo) - Math.Max(Low - ABL3DElev(SNo), 0) * AbutSl(SNo)
        Dim FaceR As Double = StaAbR(SNo) + Math.Max(Low - ABR3DElev(SNo), 0) * AbutSl(SNo)
        AbL3D = If(StaAbL(SNo) > 0, CSng(FaceL), CSng(LeftX))
        AbR3D = If(StaAbR(SNo) > 0 And StaAbR(SNo) < FindMaxSta(SNo), CSng(FaceR), CSng(RightX))

        ' Left abutment outline: toe, face top, along the low chord to the bank, down the ground.
        Dim PL As New List(Of Point)
        PL.Add(New Point(StaAbL(SNo), ABL3DElev(SNo)))
        PL.Add(New Point(FaceL, Low))
        PL.Add(New Point(Math.Min(LeftX, FaceL), Low))
        For Each P As Point In G
            If P.X > LeftX And P.X < StaAbL(SNo) Then PL.Add(New Point(P.X, Math.Min(P.Y, Low)))
        Next
        Dim PR As New List(Of Point)
        PR.Add(New Point(StaAbR(SNo), ABR3DElev(SNo)))
        PR.Add(New Point(FaceR, Low))
        PR.Add(New Point(Math.Max(RightX, FaceR), Low))
        For I As Integer = G.Count - 1 To 0 Step -1
            If G(I).X < RightX And G(I).X > StaAbR(SNo) Then PR.Add(New Point(G(I).X, Math.Min(G(I).Y, Low)))
        Next
        PlotAbutL3D = ProjectAbut3D(PL, SNo)
        PlotAbutR3D = ProjectAbut3D(PR, SNo)

        If StaAbL(SNo) > 0 Then DrawAbut3D(PlotAbutL3D, "Left Abutment")
        If StaAbR(SNo) > 0 And StaAbR(SNo) < FindMaxSta(SNo) Then DrawAbut3D(PlotAbutR3D, "Right Abutment")
        X1 = SaveX1 : Y1 = SaveY1 : X2 = SaveX2 : Y2 = SaveY2
    End Sub

    ''' <summary>
    ''' Projects a section outline of bridge SNo onto the 3D view at its two faces, as the piers
    ''' are: stations aligned on section 1's centre line, the view from (Xu, Yu, Zu).
    ''' </summary>
    Private Function ProjectAbut3D(Outline As List(Of Point), SNo As Integer) As Point(,)
        Dim P(Outline.Count, 2) As Point
        For Face As Integer = 1 To 2
            Dim Zf As Double = RiverSta(SNo) + If(Face = 1, -0.5, 0.5) * BrWid(SNo)
            For I As Integer = 1 To Outline.Count
                Dim Xs As Double = Outline(I - 1).X + CLSta(1) - CLSta(SNo)
                P(I, Face).X = (Xu * Zf - Xs * Zu) / (Zf - Zu)
                P(I, Face).Y = (Yu * Zf - Outline(I - 1).Y * Zu) / (Zf - Zu)
            Next
        Next
        Return P
    End Function

    Private Sub DrawAbut3D(P As Point(,), Tip As String)
        If UBound(P, 1) < 3 Then Exit Sub
        Dim Pa As New Path
        Pa.Stroke = Brushes.DarkGray
        Pa.StrokeThickness = 1
        Pa.Fill = AbutBrush
        Pa.ToolTip = Tip
        Dim sData As String = " M " & Convert.ToString(XCanvas3D(P(1, 1).X), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas3D(P(1, 1).Y), CultureInfo.InvariantCulture)
        For I As Integer = 2 To UBound(P, 1)
            sData &= " L " & Convert.ToString(XCanvas3D(P(I, 1).X), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvas3D(P(I, 1).Y), CultureInfo.InvariantCulture)
        Next
        Pa.Data = Geometry.Parse(sData & " Z")
        Canvas3D.Children.Add(Pa)
    End Sub

End Class
