' Draws plan-view stormwater graphics on Canvas1 (drainage-area polygons and bubble icons, gutter
' flow lines, outfall Q-out lines, junction label leaders and arrowheads) and removes them again
' by name. Each shape's Name carries a prefix plus, where it belongs to one line, a three-digit
' number, and RemoveGraphicJunctions relies on those names to find what to delete. Path outlines
' are built as geometry mini-language text in the shared sData field. DrawLineArrow appends to
' sData, so each caller must clear sData first, add its segment, call DrawLineArrow, and only then
' call Geometry.Parse. Model coordinates go through XCanvas/YCanvas, and lengths scale by
' Canvas1.Width/(xMax - xMin); the shared CurrentX, CurrentY, EndX and EndY fields are overwritten
' as scratch space.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Deletes the shapes drawn for line Yy, and also every ChTran, DrainArea, TempDA, ChWater and
    ''' Weir shape whatever its number. Format(Yy, "000") pads the number, so Yy = 7 matches
    ''' "Junct007".
    ''' </summary>
    Public Sub RemoveGraphicJunctions(ByVal Yy As Integer)
        Dim ShapeName As String
        Dim PolyName As String
        Dim WaterName As String
        ' Each loop walks a ToList snapshot, because removing from Canvas1.Children while
        ' enumerating it directly would throw.
        For Each item As Path In Canvas1.Children.OfType(Of Path).ToList()
            ShapeName = item.GetValue(FrameworkElement.NameProperty)
            ' Or does not short-circuit, so every comparison runs; only the Junct, WtrArrow and
            ' Outfall names are tied to Yy.
            If ShapeName = "Junct" & Format(Yy, "000") Or ShapeName = "WtrArrow" & Format(Yy, "000") Or ShapeName = "Outfall" & Format(Yy, "000") Or
               ShapeName.StartsWith("ChTran") Or ShapeName.StartsWith("DrainArea") Then
                Canvas1.Children.Remove(item)
            End If
        Next
        For Each item As Polygon In Canvas1.Children.OfType(Of Polygon).ToList()
            PolyName = item.GetValue(FrameworkElement.NameProperty)
            If PolyName.StartsWith("DrainArea") Or PolyName.StartsWith("TempDA") Then
                Canvas1.Children.Remove(item)
            End If
        Next
        For Each Item As Line In Canvas1.Children.OfType(Of Line).ToList()
            WaterName = Item.GetValue(FrameworkElement.NameProperty)
            If WaterName.StartsWith("ChWater") Then
                Canvas1.Children.Remove(Item)
            End If
        Next
        ' A second pass over Paths, because ChWater shapes can be Lines or Paths and Weir shapes
        ' are Paths.
        For Each Item As Path In Canvas1.Children.OfType(Of Path).ToList()
            WaterName = Item.GetValue(FrameworkElement.NameProperty)
            If WaterName.StartsWith("ChWater") Or WaterName.StartsWith("Weir") Then
                Canvas1.Children.Remove(Item)
            End If
        Next
        For Each item As Ellipse In Canvas1.Children.OfType(Of Ellipse).ToList()
            ShapeName = item.GetValue(FrameworkElement.NameProperty)
            If ShapeName = "Junct" & Format(Yy, "000") Then
                Canvas1.Children.Remove(item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws a black leader from a junction label to its junction; size is the label's rendered
    ''' size in canvas units. Nothing is drawn when the two points are 40 units apart or closer.
    ''' </summary>
    Public Sub DrawJunctLabelLeader(ByVal LbNo As Integer, ByVal size As Size)
        Dim Gp As System.Windows.Shapes.Path
        Dim D, H As Single
        Dim LeadLen, LeadWid As Double
        Dim Xu, Yu, Xd, Yd As Single
        Dim Wd As Double = size.Width
        Dim Ht As Double = size.Height
        ' Label offsets are converted to canvas units and kept at least 10 so the leader never
        ' touches the label or icon.
        LeadLen = DStrLen * 1 * Canvas1.Width / (xMax - xMin)               'label length offset
        If LeadLen < 10 Then LeadLen = 10
        LeadWid = DStrWid * 1 * Canvas1.Height / (yMax - yMin)              'label width offset
        If LeadWid < 10 Then LeadWid = 10
        Gp = New Path
        ' sData is cleared here because DrawLineArrow appends the arrowhead to the same string.
        sData = ""
        'Draw connecting line to Junction icon
        Gp.Stroke = Brushes.Black
        ' Fill matches stroke so the closed arrowhead triangle from DrawLineArrow renders solid.
        Gp.Fill = Gp.Stroke
        Gp.StrokeThickness = 0.75
        Gp.Name = "JnctLdr" & Format(LbNo, "000")
        EndX = XCanvas(ReachEndXs(LbNo))                                    'Line from junction
        EndY = YCanvas(Ycrd(LbNo))
        ' The leader starts at the label's left edge, half its height down.
        CurrentX = XCanvas(InId(LbNo).X)                                    'Line to start point of label
        CurrentY = YCanvas(InId(LbNo).Y) + Ht * 0.5
        ' If the whole label lies left of the junction, the start moves to its right edge. If only
        ' its left edge does, the start moves to its middle; otherwise it stays on the left edge.
        If CurrentX + Wd < EndX Then
            CurrentX = CurrentX + Wd                                        'location of start of line
        ElseIf CurrentX < EndX Then
            CurrentX = CurrentX + Wd * 0.5
        End If
        H = (Math.Pow(CurrentX - EndX, 2) + Math.Pow(CurrentY - EndY, 2))
        H = H ^ 0.5                                                        'length
        If H > 40 Then
            D = (Math.Pow(LeadWid, 2) + Math.Pow(LeadLen, 2))
            D = D ^ 0.5                                                    'offset length
            ' D = 1 - offset/H puts Xu,Yu exactly offset units short of the junction. For example,
            ' H = 100 with both offsets 10 gives offset 14.14 and D = 0.859. The 0.5 floor keeps
            ' the point from crossing the midpoint.
            D = 1 - D / H
            If D < 0.5 Then D = 0.5
            Xu = CurrentX - EndX
            Xu = CurrentX - Xu * D
            Yu = CurrentY - EndY
            Yu = CurrentY - Yu * D
            ' The label end is pulled back by half the label height times √2, using the same
            ' factor method.
            D = (Math.Pow(Ht * 0.5, 2) + Math.Pow(Ht * 0.5, 2))
            D = D ^ 0.5                                                    'offset length
            D = 1 - D / H
            If D < 0.5 Then D = 0.5
            Xd = EndX - CurrentX
            Xd = EndX - Xd * D
            Yd = EndY - CurrentY
            Yd = EndY - Yd * D
            sData = sData & " M " & Convert.ToString(Xd, CultureInfo.InvariantCulture) & "," & Convert.ToString(Yd, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(Xu, CultureInfo.InvariantCulture) & "," & Convert.ToString(Yu, CultureInfo.InvariantCulture)
            ' Argument order is (down X, up X, down Y, up Y), so the arrowhead sits at Xu,Yu, the
            ' junction end. It is drawn only when H > 75.
            If H > 75 Then DrawLineArrow(Xu, Xd, Yu, Yd)
            Gp.Data = System.Windows.Media.Geometry.Parse(sData)
            Canvas1.Children.Add(Gp)
        End If
    End Sub

    ''' <summary>
    ''' Adds the filled polygon outline of drainage area L, named "DrainArea###", with a tooltip
    ''' summarising its data.
    ''' </summary>
    Public Sub AddDrainageAreas(ByVal L As Integer)
        Dim OutStr As String = ""
        Dim IsComplete As Boolean = False
        ' With none of Area, RC or DQ set, OutStr stays empty and IsComplete stays False, yet the
        ' polygon is still drawn.
        If Area(L) > 0 Or RC(L) > 0 Or DQ(L) <> 0 Then
            IsComplete = False
            ' And binds tighter than Or. Data counts as complete when Area, RC and InTm are all
            ' positive, or when DQ is nonzero on its own.
            If Area(L) > 0 And RC(L) > 0 And InTm(L) > 0 Or Not (DQ(L) = 0) Then IsComplete = True
            OutStr = ""
            If Area(L) > 0 Or InTm(L) > 0 Or RC(L) > 0 Then
                OutStr = "Drainage Area = " & Format(Area(L), "0.000") & " " & UnitAcre
                OutStr = OutStr & vbCr & "Runoff Coeff = " & Format(RC(L), UnitFormat)
                OutStr = OutStr & vbCr & "Inlet Time = " & Format(InTm(L), UnitFormat) & " min"
            End If
            If DQ(L) <> 0 Then
                If OutStr <> "" Then
                    OutStr = "Known Q = " & Format(DQ(L), UnitFormatB) & " " & UnitQ & vbCr & OutStr
                Else
                    OutStr = "Known Q = " & Format(DQ(L), UnitFormatB) & " " & UnitQ
                End If
            End If
            ' The tooltip reads top to bottom: incomplete flag, Area Id, Known Q, the area lines,
            ' then Runoff once results are current.
            If ResultsAreCurrent And QIn(L) > 0 Then OutStr = OutStr & vbCr & "Runoff = " & Format(QIn(L), UnitFormat) & " " & UnitQ
            If RnId(L) <> "" Then
                If OutStr <> "" Then
                    OutStr = "Area Id: " & RnId(L) & vbCr & OutStr
                Else
                    OutStr = "Area Id: " & RnId(L)
                End If
            End If
            If IsComplete = False Then OutStr = "Incomplete Runoff Data" & vbCr & OutStr
        End If
        ' Element 0 of DrainArea(L, ...) holds the vertex count in its X; the vertices occupy
        ' indices 1 to Ln.
        Dim Ln As Integer = DrainArea(L, 0).X
        'DRAINAGE AREA
        Dim Dap As Polygon = New Polygon
        Dap.Name = "DrainArea" & Format(L, "000")
        Dap.Cursor = Cursors.Hand
        Dap.ToolTip = OutStr
        Dap.ContextMenu = DrainAreaContextMenu
        Dap.StrokeStartLineCap = PenLineCap.Round
        Dap.StrokeEndLineCap = PenLineCap.Round
        Dap.StrokeThickness = 2
        ' The first matching Case wins. 0 takes the fixed 0.6 opacity; values above 0 up to and
        ' including 0.69 use RC itself as opacity. Negative values and values over 1 fall to Case
        ' Else.
        Select Case RC(L)
            Case 0
                Dap.Fill = Brushes.YellowGreen
                Dap.Stroke = Dap.Fill
                Dap.Opacity = 0.6
            Case 0 To 0.69
                Dap.Fill = Brushes.YellowGreen
                Dap.Stroke = Dap.Fill
                Dap.Opacity = RC(L)
            ' Values above 0.69 up to 1 draw gray at 75% of RC; for example, 0.9 gives opacity
            ' 0.675.
            Case 0.69 To 1
                Dap.Fill = Brushes.LightSlateGray
                Dap.Stroke = Dap.Fill
                Dap.Opacity = RC(L) * 0.75
            Case Else
                Dap.Fill = Brushes.YellowGreen
                Dap.Stroke = Dap.Fill
                Dap.Opacity = 0.6
        End Select
        If Not IsComplete Then Dap.Stroke = Brushes.Yellow
        ' This check runs after the yellow incomplete stroke, so the blue results stroke wins when
        ' both apply.
        If ResultsAreCurrent And QIn(L) > 0 Then Dap.Stroke = Brushes.DodgerBlue
        For j As Integer = 1 To Ln
            Dap.Points.Add(New Point(XCanvas(DrainArea(L, j).X), YCanvas(DrainArea(L, j).Y)))
        Next
        Canvas1.Children.Add(Dap)
    End Sub

    ''' <summary>
    ''' Draws drainage area L as a teardrop-shaped bubble beside its junction, named "DrainArea###",
    ''' rotated to sit off the line. It is drawn only when Area, RC or DQ carries data, and it uses
    ''' the same completeness rule and tooltip text as AddDrainageAreas.
    ''' </summary>
    Public Sub AddDrainageIcons(ByVal L As Integer)
        Dim D, Ofst As Single                                                       'Junction label bubble size factor
        ' D is the bubble radius: label length in canvas units plus 6, with a minimum of 10.
        D = DStrLen * Canvas1.Width / (xMax - xMin)
        D = D + 6
        If D < 10 Then D = 10
        ' Ofst is the gap from the junction to the bubble. It is forced to at least D + 2 so the
        ' bubble never overlaps the junction point.
        Ofst = DaOffset(L) * Canvas1.Width / (xMax - xMin) + 2
        If Ofst < D + 2 Then Ofst = D + 2
        Dim b As Single = 0
        Dim c As Integer = 0
        Dim a As Single = 0
        Dim OutStr As String = ""
        Dim IsComplete As Boolean = False
        If Area(L) > 0 Or RC(L) > 0 Or DQ(L) <> 0 Then
            IsComplete = False
            If Area(L) > 0 And RC(L) > 0 And InTm(L) > 0 Or Not (DQ(L) = 0) Then IsComplete = True
            OutStr = ""
            If Area(L) > 0 Or InTm(L) > 0 Or RC(L) > 0 Then
                OutStr = "Drainage Area = " & Format(Area(L), "0.000") & " " & UnitAcre
                OutStr = OutStr & vbCr & "Runoff Coeff = " & Format(RC(L), UnitFormat)
                OutStr = OutStr & vbCr & "Inlet Time = " & Format(InTm(L), UnitFormat) & " min"
            End If
            If DQ(L) <> 0 Then
                If OutStr <> "" Then
                    OutStr = "Known Q = " & Format(DQ(L), UnitFormatB) & " " & UnitQ & vbCr & OutStr
                Else
                    OutStr = "Known Q = " & Format(DQ(L), UnitFormatB) & " " & UnitQ
                End If
            End If
            If ResultsAreCurrent And QIn(L) > 0 Then OutStr = OutStr & vbCr & "Runoff = " & Format(QIn(L), UnitFormat) & " " & UnitQ
            If RnId(L) <> "" Then
                If OutStr <> "" Then
                    OutStr = "Area Id: " & RnId(L) & vbCr & OutStr
                Else
                    OutStr = "Area Id: " & RnId(L)
                End If
            End If
            If IsComplete = False Then OutStr = "Incomplete Runoff Data" & vbCr & OutStr
            Dim Daa As Path = New Path
            Daa.ToolTip = OutStr
            If IsComplete Then
                Daa.Fill = Brushes.YellowGreen
                Daa.Stroke = Brushes.YellowGreen
                Daa.Opacity = 0.7
            Else
                Daa.Fill = Brushes.Yellow
                Daa.Stroke = Brushes.YellowGreen
                Daa.Opacity = 1
            End If
            If ResultsAreCurrent And QIn(L) > 0 Then
                Daa.Fill = DaWaterBrush
                Daa.Opacity = 1
            End If
            Daa.StrokeStartLineCap = PenLineCap.Round
            Daa.StrokeEndLineCap = PenLineCap.Round
            ' Line weight scales with the plan scale but never drops below 3 canvas units.
            Daa.StrokeThickness = 1 * SiFeetFactor * Canvas1.Width / (xMax - xMin)
            If Daa.StrokeThickness < 3 Then Daa.StrokeThickness = 3
            Daa.Name = "DrainArea" & Format(L, "000")
            Daa.Cursor = Cursors.Hand
            'circle arc
            CurrentX = XCanvas(ReachEndXs(L)) + D * 1.5 + Ofst
            CurrentY = YCanvas(Ycrd(L)) + D * 0.667
            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            EndX = CurrentX
            EndY = YCanvas(Ycrd(L)) - D * 0.667
            sData = sData & " A " & Convert.ToString(D, CultureInfo.InvariantCulture) & "," & Convert.ToString(D, CultureInfo.InvariantCulture) & ",270,1,0," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            'flowline arc
            EndX = XCanvas(ReachEndXs(L)) + Ofst
            EndY = YCanvas(Ycrd(L))
            sData = sData & " A " & Convert.ToString((2 * D), CultureInfo.InvariantCulture) & "," & Convert.ToString((2 * D), CultureInfo.InvariantCulture) & ",45,0,1," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData = sData & " M " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData = sData & " A " & Convert.ToString((2 * D), CultureInfo.InvariantCulture) & "," & Convert.ToString((2 * D), CultureInfo.InvariantCulture) & ",45,0,1," & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            Daa.Data = System.Windows.Media.Geometry.Parse(sData)

            ' The rotation starts at the line's bearing and is adjusted by the lines J > L that
            ' drain into L (DnsLn(J) = L).
            b = Bearing(L)
            c = 0
            For J As Integer = L + 1 To LastLineNo
                If DnsLn(J) = L Then
                    c = c + 1
                    If c = 1 Then
                        a = Ang(J)
                        ' Cases are tested in order. Ang = 0 matches the first case, and the final
                        ' Is < 10 only catches angles below -10. For example, bearing 30 with Ang
                        ' 40 gives 30 - 90 + 20 = -40.
                        Select Case Ang(J)
                            Case 0 To 10
                                b = b - 90
                            Case -10 To 0
                                b = b + 90
                            Case Is > 10
                                b = b - 90 + Ang(J) * 0.5
                            Case Is < 10
                                b = b + 90 + Ang(J) * 0.5
                        End Select
                    Else
                        ' For the second and later inflowing lines, b is recomputed from
                        ' Bearing(L) plus the change in absolute angle divided by the count so
                        ' far, replacing the earlier ±90 result.
                        b = Bearing(L) + (Math.Abs(Ang(J)) - Math.Abs(a)) / c
                    End If
                End If
            Next

            ' The rotation is centred on the junction so the bubble swings around it, with angle b
            ' in degrees.
            Dim rotateTransform As New RotateTransform
            rotateTransform.CenterX = XCanvas(ReachEndXs(L))
            rotateTransform.CenterY = YCanvas(Ycrd(L))
            rotateTransform.Angle = b
            Daa.RenderTransform = rotateTransform
            Canvas1.Children.Add(Daa)
        End If
    End Sub

    ''' <summary>
    ''' Builds one "Gutter" path covering every line whose Inltype is neither 0 nor 8. On-grade
    ''' inlets get an arrowed line to where their bypass flow goes; sag inlets get a small circle.
    ''' </summary>
    Public Sub AddGutterLines()
        Dim Gp As System.Windows.Shapes.Path
        Dim D, H As Single
        Dim XcSE, YcSE As Double
        Dim Xu, Yu, Xd, Yd As Single
        ' Both offsets are label dimensions in canvas units; they set how far each gutter line is
        ' kept back from its endpoints.
        XcSE = DStrLen * Canvas1.Width / (xMax - xMin)                      'label length offset
        YcSE = DStrWid * Canvas1.Height / (yMax - yMin)                      'label width offset
        Gp = New Path
        sData = ""
        Gp.Stroke = Brushes.LightBlue
        Gp.StrokeThickness = 1 * SiFeetFactor * Canvas1.Width / (xMax - xMin)
        If Gp.StrokeThickness < 3 Then Gp.StrokeThickness = 3
        If ShowSurface = False Then
            Gp.Opacity = 0.7
        Else
            Gp.Opacity = 1
        End If
        Gp.Name = "Gutter"
        ' CursorX is a shared field, not a local, so its value changes for any other code that
        ' reads it.
        For CursorX = 1 To LastLineNo
            If Inltype(CursorX) <> 0 And Inltype(CursorX) <> 8 And InlSag(CursorX) = 0 Then          'draw end of gutter line
                EndX = XCanvas(ReachEndXs(CursorX))
                EndY = YCanvas(Ycrd(CursorX))
                ' With no downstream inlet but a downstream line, the gutter is a stub 5 label
                ' lengths long, drawn perpendicular to the bearing (bearing + 90°).
                If DnInl(CursorX) = 0 And DnsLn(CursorX) <> 0 Then
                    CurrentX = EndX + XcSE * 5 * Math.Cos(((Bearing(CursorX) + 90) * Math.PI) / 180)
                    CurrentY = EndY + YcSE * 5 * Math.Sin(((Bearing(CursorX) + 90) * Math.PI) / 180)
                ElseIf DnInl(CursorX) = 0 And DnsLn(CursorX) = 0 Then
                    CurrentX = XCanvas(ReachStartXs(CursorX))
                    CurrentY = YCanvas(YcrdD(CursorX))
                Else
                    CurrentX = XCanvas(ReachEndXs(DnInl(CursorX)))
                    CurrentY = YCanvas(Ycrd(DnInl(CursorX)))
                End If
                ' Each end is trimmed by the label diagonal. D = 1 - diagonal/H puts Xu,Yu that
                ' far from the junction and Xd,Yd that far from the target, and the 0.5 floor
                ' stops the ends crossing.
                D = (Math.Pow(YcSE, 2) + Math.Pow(XcSE, 2))
                D = D ^ 0.5                                                    'length of gutter line
                H = (Math.Pow((CurrentX - EndX), 2) + Math.Pow((CurrentY - EndY), 2))
                H = H ^ 0.5                                                    'length
                D = 1 - D / H                                                  'factor for shortened gutter length
                If D < 0.5 Then D = 0.5
                Xu = CurrentX - EndX
                Xu = CurrentX - Xu * D
                Yu = CurrentY - EndY
                Yu = CurrentY - Yu * D
                Xd = EndX - CurrentX
                Xd = EndX - Xd * D
                Yd = EndY - CurrentY
                Yd = EndY - Yd * D
                sData = sData & " M " & Convert.ToString(Xd, CultureInfo.InvariantCulture) & "," & Convert.ToString(Yd, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(Xu, CultureInfo.InvariantCulture) & "," & Convert.ToString(Yu, CultureInfo.InvariantCulture)
                ' The arrow points at the target end and is drawn only when trimming was not
                ' clamped, that is when H is more than twice the diagonal.
                If D > 0.5 Then DrawLineArrow(Xd, Xu, Yd, Yu)
            ElseIf Inltype(CursorX) <> 0 And Inltype(CursorX) <> 8 And InlSag(CursorX) = 1 And Inltype(CursorX) <> 7 Then
                Dim MinRadius As Single = 10
                Dim Radius As Single = XcSE + 2                                'radius of sag arc
                If Radius < MinRadius Then Radius = MinRadius
                EndX = XCanvas(ReachEndXs(CursorX)) + Radius
                EndY = YCanvas(Ycrd(CursorX))
                ' The start is 0.1 above the end so the large-arc flag draws an almost full
                ' circle; an arc with identical endpoints would draw nothing.
                sData = sData & " M " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString((EndY - 0.1), CultureInfo.InvariantCulture)
                sData = sData & " A " & Convert.ToString(Radius, CultureInfo.InvariantCulture) & "," & Convert.ToString(Radius, CultureInfo.InvariantCulture) & ",0,1,0," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            End If
        Next
        Gp.Data = System.Windows.Media.Geometry.Parse(sData)
        Canvas1.Children.Add(Gp)

    End Sub

    ''' <summary>
    ''' Builds one "QOut" path linking each line that has no downstream line to the junction of its
    ''' QOutLineNo line. It uses the same trimming and arrow rule as AddGutterLines.
    ''' </summary>
    Public Sub AddQOutLine()
        Dim Gp As System.Windows.Shapes.Path
        Dim D, H As Single
        Dim XcSE, YcSE As Double
        Dim Xu, Yu, Xd, Yd As Single
        XcSE = DStrLen * Canvas1.Width / (xMax - xMin)                      'label length offset
        ' Unlike AddGutterLines, the width offset here is scaled by the horizontal factor, not the
        ' vertical one.
        YcSE = DStrWid * Canvas1.Width / (xMax - xMin)                      'label width offset
        Gp = New Path
        sData = ""
        Gp.Stroke = Brushes.LightBlue
        Gp.Fill = Brushes.LightBlue
        Gp.StrokeThickness = 2 * SiFeetFactor * Canvas1.Width / (xMax - xMin)
        ' Line weight here has a maximum of 5 rather than a minimum.
        If Gp.StrokeThickness > 5 Then Gp.StrokeThickness = 5
        Gp.Name = "QOut"
        For CursorX = 1 To LastLineNo
            ' Only targets with a lower line number than CursorX are linked; zero, a self
            ' reference or a higher number draws nothing.
            If DnsLn(CursorX) = 0 And QOutLineNo(CursorX) > 0 And QOutLineNo(CursorX) < CursorX Then
                EndX = XCanvas(ReachStartXs(CursorX))
                EndY = YCanvas(YcrdD(CursorX))
                CurrentX = XCanvas(ReachEndXs(QOutLineNo(CursorX)))
                CurrentY = YCanvas(Ycrd(QOutLineNo(CursorX)))
                D = (Math.Pow(YcSE, 2) + Math.Pow(XcSE, 2))
                D = D ^ 0.5                                                    'length of gutter line
                H = (Math.Pow((CurrentX - EndX), 2) + Math.Pow((CurrentY - EndY), 2))
                H = H ^ 0.5                                                    'length
                D = 1 - D / H                                                  'factor for shortened gutter length
                If D < 0.5 Then D = 0.5
                Xu = CurrentX - EndX
                Xu = CurrentX - Xu * D
                Yu = CurrentY - EndY
                Yu = CurrentY - Yu * D
                Xd = EndX - CurrentX
                Xd = EndX - Xd * D
                Yd = EndY - CurrentY
                Yd = EndY - Yd * D
                sData = sData & " M " & Convert.ToString(Xd, CultureInfo.InvariantCulture) & "," & Convert.ToString(Yd, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(Xu, CultureInfo.InvariantCulture) & "," & Convert.ToString(Yu, CultureInfo.InvariantCulture)
                ' The arrowhead lands at the QOutLineNo junction end; the LightBlue fill makes it
                ' solid.
                If D > 0.5 Then DrawLineArrow(Xd, Xu, Yd, Yu)
            End If
        Next
        Gp.Data = System.Windows.Media.Geometry.Parse(sData)
        Canvas1.Children.Add(Gp)

    End Sub

    ''' <summary>
    ''' Appends a closed arrowhead with its tip at the down point, pointing from the up point toward
    ''' it, to sData. It also overwrites the shared DragDeltaX and DragDeltaY fields.
    ''' </summary>
    Public Sub DrawLineArrow(ByVal DnXcrd As Single, ByVal UpXcrd As Single, ByVal DnYcrd As Single, ByVal UpYcrd As Single)
        Dim Ang, AngX1, AngX2, X3, X4, Y3, Y4, D As Single
        DragDeltaX = DnXcrd - UpXcrd
        DragDeltaY = DnYcrd - UpYcrd
        'calc arrowhead
        If PlanTab.IsSelected Then
            ' On the plan tab the size is 20% of the larger delta, clamped to 3–8; the Y delta
            ' alone is scaled by CanvasSizeRatio. Other tabs always use 8.
            If Math.Abs(DragDeltaX) > Math.Abs(DragDeltaY) Then D = Math.Abs(DragDeltaX) * 0.2 Else D = Math.Abs(DragDeltaY) * 0.2 * CanvasSizeRatio
            If D > 8 Then D = 8
            If D < 3 Then D = 3
        Else
            D = 8
        End If
        ' Atan only covers half the circle, so adding π for negative X gives the full direction. A
        ' vertical line picks π/2 or 3π/2 from the sign of Y.
        If DragDeltaX <> 0 Then
            Ang = Math.Atan(DragDeltaY / DragDeltaX)
            If DragDeltaX < 0 Then Ang = Ang + Math.PI
        Else
            If DragDeltaY < 0 Then Ang = Math.PI * 1.5 Else Ang = Math.PI * 0.5
        End If
        If Ang < 0 Then Ang = Ang + Math.PI * 2
        ' The wings are ±π/7.2 (25°) from the line. For example, up (0,0) and down (20,0) give
        ' size 4, with wings at about (16.37, ∓1.69).
        AngX1 = Ang + Math.PI / 7.2
        AngX2 = Ang - Math.PI / 7.2
        Y3 = DnYcrd - D * Math.Sin(AngX1)
        Y4 = DnYcrd - D * Math.Sin(AngX2)
        X3 = DnXcrd - D * Math.Cos(AngX1)
        X4 = DnXcrd - D * Math.Cos(AngX2)
        ' The path closes with Z into a triangle; whether it appears filled depends on the
        ' caller's Path Fill.
        sData = sData & " M " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(DnXcrd, CultureInfo.InvariantCulture) & "," & Convert.ToString(DnYcrd, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y4, CultureInfo.InvariantCulture) & " Z"
    End Sub
End Class
