' Redraws the plan view canvas in two ways. RefreshPlanEditing is the light path: it keeps
' existing shapes and restyles and repositions line shapes and their top markers, then rebuilds
' the gutter, QOut and drainage area shapes and the drain area preview being drawn. RefreshPlan is
' the full path: it clears Canvas1 and redraws every layer from the shared line arrays, sets
' DivExist, adds labels and helper shapes, and, unless grid editing, clears the selection and
' updates the inputs grid and status bar. Both methods find shapes by names that end in a
' three-digit line number, so the names set here must keep that format.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window


    Private Sub RefreshPlanEditing()

        ' this subroutine is called when the plan is lightly refreshed.
        ' it redraws selected lines, labels etc leaving everything else unchanged

        ' NOTE: the line number is stored in the 'Name' property of the line

        ' redraw lines
        Dim lin As Line
        Dim Lname As String
        Dim LnNum As Integer
        ' Each Line whose name starts with "Line" is parsed as "Line###". The last three
        ' characters give the index into LType, ReachStartXs, ReachLengths and the other per-line
        ' arrays, so a name without three trailing digits makes CInt throw.
        For Each lin In Canvas1.Children.OfType(Of Line)
            Lname = CStr(lin.GetValue(NameProperty))
            If Lname.StartsWith("Line") Then
                LnNum = CInt(Right(Lname, 3))
                ' d and E trim the start and end of the drawn segment, but both stay zero here, so
                ' the segment runs exactly from the reach start to the reach end.
                Dim d As Single = 0
                Dim E As Single = 0
                lin.Cursor = Cursors.None
                If Not ShowSurface Then
                    ' The selected line (LineNo) is highlighted only when no drain area is being
                    ' added. LType 3 lines get a thick dark red stroke, LType 1 lines dark red,
                    ' and all others EditLineBrush.
                    If LnNum = LineNo And ImAddingDrainArea = False Then
                        If LType(LnNum) = 3 Then
                            lin.Stroke = Brushes.DarkRed
                            lin.StrokeThickness = 5
                        ElseIf LType(LnNum) = 1 Then
                            lin.Stroke = Brushes.DarkRed
                        Else
                            lin.Stroke = EditLineBrush
                        End If
                    Else
                        ' While lines or drain areas are being added, unselected lines are dimmed.
                        ' LType 3 lines turn olive and the rest turn NewLineColor, all at
                        ' thickness 3.
                        If ImAddingLines = True Or ImAddingDrainArea = True Then
                            If LType(LnNum) = 3 Then
                                lin.Stroke = Brushes.OliveDrab
                                lin.StrokeThickness = 3
                            Else
                                lin.Stroke = NewLineColor
                                lin.StrokeThickness = 3
                            End If
                        Else
                            Select Case LType(LnNum)
                                Case 1
                                    ' LType 1 lines get a light tint matching the current
                                    ' LineBrush: steel blue for MetalBrush, light gray for
                                    ' ConcreteBrush, dim gray otherwise. LType 3 lines are drawn
                                    ' thick yellow-green, and other types use LineBrush itself.
                                    If LineBrush Is MetalBrush Then
                                        lin.Stroke = Brushes.LightSteelBlue
                                    ElseIf LineBrush Is ConcreteBrush Then
                                        lin.Stroke = Brushes.LightGray
                                    Else
                                        lin.Stroke = Brushes.DimGray
                                    End If
                                Case 3
                                    lin.Stroke = Brushes.YellowGreen
                                    lin.StrokeThickness = 5
                                Case Else
                                    lin.Stroke = LineBrush
                            End Select
                        End If
                    End If
                Else
                    ' In surface view every line is dashed gray, darker when selected. Its width
                    ' grows with BaseNodeCount; for example, a count of 2 gives a thickness of 3.
                    If LnNum = LineNo Then lin.Stroke = Brushes.Gray Else lin.Stroke = Brushes.LightGray
                    lin.StrokeThickness = 1.5 * BaseNodeCount(LnNum)
                    lin.StrokeDashArray = LineDashArray
                End If
                ' The segment is laid out horizontally from the reach start X to start plus
                ' length, both at the canvas Y of YcrdD. The RotateTransform then turns it about
                ' the start point by GetScrAngle. For example, a start of 100 and a length of 50
                ' give a flat segment from XCanvas(100) to XCanvas(150), which is then rotated
                ' into place.
                lin.X1 = XCanvas(ReachStartXs(LnNum)) + d
                lin.Y1 = YCanvas(YcrdD(LnNum))
                lin.X2 = XCanvas(ReachStartXs(LnNum) + ReachLengths(LnNum)) - E
                lin.Y2 = lin.Y1
                Dim L As RotateTransform = New RotateTransform
                L.CenterX = XCanvas(ReachStartXs(LnNum))
                L.CenterY = YCanvas(YcrdD(LnNum))
                L.Angle = GetScrAngle(LnNum)
                lin.RenderTransform = L
                ' link top elevation labels
                Dim Ell As Ellipse
                ' The ellipse named "TMH" with the same three-digit number is centred on the
                ' line's end point (ReachEndXs, Ycrd) by offsetting half its width and height.
                ' Only the first match is moved.
                For Each Ell In Canvas1.Children.OfType(Of Ellipse)
                    Lname = CStr(Ell.GetValue(NameProperty))
                    If Strings.Left(Lname, 3) = "TMH" Then
                        Dim TmhNum As Integer = CInt(Right(Lname, 3))
                        If TmhNum = LnNum Then
                            Canvas.SetLeft(Ell, XCanvas(ReachEndXs(LnNum)) - 0.5 * Ell.Width)
                            Canvas.SetTop(Ell, YCanvas(Ycrd(LnNum)) - 0.5 * Ell.Height)
                            Exit For
                        End If
                    End If
                Next
            End If
        Next
        If MenuGutterLines.IsChecked = True Then
            ' redraw gutter lines
            ' first delete existing gutter lines
            Dim g1 As New Path
            ' Only the first Path named "Gutter" is removed. The loop exits right after Remove
            ' because the OfType query reads Children directly, and enumerating on after the
            ' collection changes would throw.
            For Each g1 In Canvas1.Children.OfType(Of Path)
                If g1.Name = "Gutter" Then
                    Canvas1.Children.Remove(g1)
                    Exit For
                End If
            Next
            ' add new gutter lines if (any)
            AddGutterLines()
        End If


        ' redraw QOut line if changed
        '===========================

        ' delete old line
        Dim d8 As New Path
        ' The old QOut path is removed and a new one added on every light refresh, whatever the
        ' menu state. This keeps one current QOut shape on the canvas.
        For Each d8 In Canvas1.Children.OfType(Of Path)
            If d8.Name = "QOut" Then
                Canvas1.Children.Remove(d8)
                Exit For
            End If
        Next

        AddQOutLine()

        If MenuShowDrainage.IsChecked = True Then
            ' delete current drainage areas
            For Each p In Canvas1.Children.OfType(Of Polygon).ToList
                Dim pname As String = CStr(p.GetValue(NameProperty))
                If pname = "DrainageArea" Then
                    Canvas1.Children.Remove(p)
                    Exit For
                End If
            Next
        End If

        ' Add drain areas if defined
        If MenuShowDrainage.IsChecked = True And DrawingDrainArea = False And DrainArea(LineNo, 0).X > 2 Then
            Dim Tot As Integer = DrainArea(LineNo, 0).X
            Dim dA As New Polygon
            dA.Name = "DrainageArea"
            dA.Stroke = Brushes.YellowGreen
            dA.StrokeThickness = 2
            dA.Opacity = 0.6
            For j = 1 To Tot
                dA.Points.Add(New Windows.Point(XCanvas(DrainArea(LineNo, j).X), YCanvas(DrainArea(LineNo, j).Y)))
            Next
            Canvas1.Children.Add(dA)
        ElseIf ImAddingDrainArea = True And DrawingDrainArea = True Then
            ' While a drain area is being drawn, the polygon named "DA" plus the three-digit
            ' LineNo (for example "DA007") is rebuilt from the DAPointCount points placed so far.
            ' CursorX receives the parsed number as a side effect.
            For Each p In Canvas1.Children.OfType(Of Polygon)
                If p.Name = "DA" & Format(LineNo, "000") Then
                    CursorX = CInt(Right(p.Name, 3))
                    p.Points.Clear()
                    For j = 1 To DAPointCount
                        p.Points.Add(New Windows.Point(XCanvas(DrainArea(LineNo, j).X), YCanvas(DrainArea(LineNo, j).Y)))
                    Next
                    Exit For
                End If
            Next
            ' The first "TempDA###" polygon is rebuilt for the line number in its name, using that
            ' line's own stored vertex count instead of DAPointCount.
            For Each p In Canvas1.Children.OfType(Of Polygon)
                If p.Name.StartsWith("TempDA") Then
                    CursorX = CInt(Right(p.Name, 3))
                    p.Points.Clear()
                    Dim Tot As Integer = DrainArea(CursorX, 0).X
                    For j = 1 To Tot
                        p.Points.Add(New Windows.Point(XCanvas(DrainArea(CursorX, j).X), YCanvas(DrainArea(CursorX, j).Y)))
                    Next
                    Exit For
                End If
            Next
            ' connect the dots between existing points and mouse point
            Dim guide As Polyline
            For Each guide In Canvas1.Children.OfType(Of Polyline)
                If guide.GetValue(NameProperty) = "Guide" Then
                    guide.Points.Clear()
                    ' The guide previews the next edge to the mouse. With 1 point it is a single
                    ' segment from that point to the mouse. With 2 points it is the closed
                    ' triangle point 1, point 2, mouse, point 1. With more points it runs from the
                    ' last point to the mouse and back to point 1, showing both edges that would
                    ' close the shape.
                    Select Case DAPointCount
                        Case 1
                            CurrentX = XCanvas(DrainArea(LineNo, DAPointCount).X)
                            CurrentY = YCanvas(DrainArea(LineNo, DAPointCount).Y)
                            guide.Points.Add(New Windows.Point(CurrentX, CurrentY))
                            guide.Points.Add(New Windows.Point(MousePoint.X, MousePoint.Y))
                        Case 2
                            CurrentX = XCanvas(DrainArea(LineNo, 1).X)
                            CurrentY = YCanvas(DrainArea(LineNo, 1).Y)
                            guide.Points.Add(New Windows.Point(CurrentX, CurrentY))
                            EndX = XCanvas(DrainArea(LineNo, 2).X)
                            EndY = YCanvas(DrainArea(LineNo, 2).Y)
                            guide.Points.Add(New Windows.Point(EndX, EndY))
                            guide.Points.Add(New Windows.Point(MousePoint.X, MousePoint.Y))
                            guide.Points.Add(New Windows.Point(CurrentX, CurrentY))
                        Case Else
                            CurrentX = XCanvas(DrainArea(LineNo, DAPointCount).X)
                            CurrentY = YCanvas(DrainArea(LineNo, DAPointCount).Y)
                            guide.Points.Add(New Windows.Point(CurrentX, CurrentY))
                            guide.Points.Add(New Windows.Point(MousePoint.X, MousePoint.Y))
                            CurrentX = XCanvas(DrainArea(LineNo, 1).X)
                            CurrentY = YCanvas(DrainArea(LineNo, 1).Y)
                            guide.Points.Add(New Windows.Point(CurrentX, CurrentY))
                    End Select
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Shapes are added in order after Clear, and on a Canvas later children draw above earlier
    ''' ones at the same ZIndex. So backgrounds and the TIN sit at the bottom, then conduits,
    ''' junctions, labels, and last the snap and selection helpers.
    ''' </summary>
    Private Sub RefreshPlan()

        ' clear plan view
        Canvas1.Children.Clear()

        ' draw background image if required
        If DXFBackOn = True Then DrawDXFBackground()
        ' Both background kinds can be drawn if both flags are set. The XML background is added
        ' after the DXF one and so appears above it.
        If XMLBackOn = True Then DrawXMLBackground()

        ' add back map tics if required
        If BackMapOn = True Then DrawControlPts()

        ' Compute bearing angle only if refreshing plan (not panning)
        If IsPanning = False Then ComputeBearingAngle(1, LastLineNo)

        ' draw TIN triangles
        DrawTINSurfaceEx()
        ' Both TIN drawing routines run on every full refresh, DrawTINSurfaceEx first. Each
        ' routine decides for itself what, if anything, to draw.
        DrawTINSurface()

        ' draw crossing (if any)
        If Crossing.Exist = True Then DrawCrossing()

        ' draw channels
        For CursorX = 1 To LastLineNo
            ' LType 3 lines are drawn as channels here. Every other type goes through
            ' DrawGraphicLines in the pipe pass below, so each line is drawn by exactly one of the
            ' two loops.
            If LType(CursorX) = 3 Then DrawChannels(CursorX)
        Next

        If ResultsAreCurrent = True Then

            ' draw channel water surface if required
            For CursorX = 1 To LastLineNo
                ' Channel water surfaces are drawn only while ResultsAreCurrent is set, so stale
                ' results never show on the plan.
                If LType(CursorX) = 3 Then DrawChannelWater(CursorX)
            Next

        End If

        ' draw pressure pipes
        For CursorX = 1 To LastLineNo
            If Not LType(CursorX) = 3 Then DrawGraphicLines(CursorX)
        Next

        ' draw drainage areas
        If MenuShowDrainage.IsChecked = True Then
            For CursorX = 1 To LastLineNo
                ' A line with a stored outline (count above 0) gets its drainage area polygon
                ' here. A line with a count of 0 gets an icon in the later loop, so each line
                ' shows either an area or an icon.
                If DrainArea(CursorX, 0).X > 0 Then AddDrainageAreas(CursorX)
            Next
        End If

        ' ReDim without Preserve replaces DaOffset with a zeroed array of indices 0 to LastLineNo.
        ' This happens before the junction and icon passes draw.
        ReDim DaOffset(LastLineNo)

        ' draw junctions
        For CursorX = 1 To LastLineNo
            DrawGraphicJunctions(CursorX)
        Next

        ' draw gutter lines
        If MenuGutterLines.IsChecked = True Then AddGutterLines()

        ' draw drainage area icons
        If MenuShowDrainage.IsChecked = True Then
            For CursorX = 1 To LastLineNo
                If DrainArea(CursorX, 0).X = 0 Then AddDrainageIcons(CursorX)
            Next
        End If

        ' determine if diversion conduits exist
        DivExist = False
        ' DivExist becomes True as soon as one line is a diversion, and the scan then stops.
        For CursorX = 1 To LastLineNo
            If IsDiversion(CursorX) = True Then
                DivExist = True
                Exit For
            End If
        Next

        ' draw crossing pipes near pipes that cross surface flow
        If Crossing.Exist = True Then
            For CursorX = 1 To LastLineNo
                CrossConflict(CursorX)
                ' A conflict circle is drawn only when CrossConflict leaves all three conflict
                ' coordinates non-zero and DoTheyCrash is True.
                If Not Crossing.ConflictX = 0 And Not Crossing.ConflictY = 0 And Not Crossing.ConflictZ = 0 And Crossing.DoTheyCrash = True Then

                    ' compute circle radius
                    Dim ConflictRadius As Double = 1.2 * PSpan(CursorX) * BaseNodeCount(CursorX) * Canvas1.Width / (xMax - xMin)
                    If ConflictRadius < 10 Then ConflictRadius = 10

                    ' draw the conflict circle and icon
                    Dim Ball As New Path
                    sData = ""
                    Ball.Stroke = CautionLineBrush
                    ' The stroke is SiFeetFactor plan units wide, converted to pixels, with a
                    ' floor of 3 pixels so it stays visible when zoomed out.
                    Ball.StrokeThickness = 1 * SiFeetFactor * Canvas1.Width / (xMax - xMin)
                    Ball.ToolTip = "Crossing Conflict"
                    If Ball.StrokeThickness < 3 Then Ball.StrokeThickness = 3
                    EndX = XCanvas(Crossing.ConflictX) + ConflictRadius
                    EndY = YCanvas(Crossing.ConflictY)
                    ' The path starts at the circle's rightmost point, 0.1 above the centre line,
                    ' and arcs with the large-arc flag back to the point on the centre line. A
                    ' single arc cannot start and end at the same point, so this draws almost a
                    ' full circle. InvariantCulture keeps a decimal point in the numbers, because
                    ' commas separate coordinates in the path syntax.
                    sData = sData & " M " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY - 0.1, CultureInfo.InvariantCulture)
                    sData = sData & " A " & Convert.ToString(ConflictRadius, CultureInfo.InvariantCulture) & "," & Convert.ToString(ConflictRadius, CultureInfo.InvariantCulture) & ",0,1,0," & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
                    Ball.Data = Geometry.Parse(sData)
                    Canvas1.Children.Add(Ball)

                End If
            Next
        End If

        ' draw qout line if needed
        AddQOutLine()

        ' draw line numbers if selected
        Dim LblSize As Double = 0
        If MenuLineNumbers.IsChecked = True Then
            For CursorX = 1 To LastLineNo
                Dim NumText As New Label
                NumText.Content = CursorX.ToString
                If ShowSurface = False Then
                    NumText.Foreground = Brushes.Black
                Else
                    NumText.Foreground = Brushes.LightGray
                End If
                NumText.FontFamily = New FontFamily("Arial")
                ' Font size is 2 SiFeetFactor plan units converted to pixels, with a floor of 12.
                ' Measuring with unlimited size fills DesiredSize, which LabelPos uses to place
                ' the label.
                LblSize = 2 * SiFeetFactor * Canvas1.Width / (xMax - xMin)
                If LblSize < 12 Then LblSize = 12
                NumText.FontSize = LblSize
                NumText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim Sze As Size = NumText.DesiredSize
                Canvas.SetLeft(NumText, LabelPos(CursorX, Sze, NumText).X)
                Canvas.SetTop(NumText, LabelPos(CursorX, Sze, NumText).Y)
                Canvas1.Children.Add(NumText)
                ' A line with no downstream line and no QOut line is treated as an outfall and
                ' gets an extra "Outfall###" label. Its size is based on 3 plan units, with the
                ' same 12-pixel floor.
                If DnsLn(CursorX) = 0 And QOutLineNo(CursorX) = 0 Then
                    ' add name label to outfall
                    Dim Ol As New TextBlock
                    Ol.Text = "Outfall"
                    Ol.Name = "Outfall" & Format(CursorX, "000")
                    If ShowSurface = False Then
                        Ol.Foreground = Brushes.Black
                    Else
                        Ol.Foreground = Brushes.LightGray
                    End If
                    Ol.FontFamily = New FontFamily("Arial")
                    LblSize = 3 * SiFeetFactor * Canvas1.Width / (xMax - xMin)
                    If LblSize < 12 Then LblSize = 12
                    Ol.FontSize = LblSize
                    Ol.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Sze = Ol.DesiredSize
                    Canvas.SetLeft(Ol, OutfallLabelPos(CursorX, Sze, Ol).X)
                    Canvas.SetTop(Ol, OutfallLabelPos(CursorX, Sze, Ol).Y)
                    Canvas1.Children.Add(Ol)
                End If
            Next
        End If

        ' draw line names if selected
        If MenuLineIDs.IsChecked = True Then
            For CursorX = 1 To LastLineNo
                ' The saved label position is used only when both stored coordinates are non-zero,
                ' and then a leader line is drawn back to the line. Otherwise LineIdLabelPos
                ' computes a default spot.
                If LId(CursorX) <> "" Then
                    Dim CancelText As New TextBlock
                    CancelText.Text = LId(CursorX)
                    CancelText.Name = "LineID" & Format(CursorX, "000")
                    CancelText.ToolTip = "Drag to move" & vbCr & "Double-click to reset"
                    If ShowSurface = False Then
                        CancelText.Foreground = Brushes.Black
                    Else
                        CancelText.Foreground = Brushes.LightGray
                    End If
                    CancelText.FontFamily = New FontFamily("Arial")
                    LblSize = 3 * SiFeetFactor * Canvas1.Width / (xMax - xMin)
                    If LblSize < 12 Then LblSize = 12
                    CancelText.FontSize = LblSize
                    CancelText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim Sze As Size = CancelText.DesiredSize
                    ' position line ID label
                    If Not LnId(CursorX).X = 0 And Not LnId(CursorX).Y = 0 Then
                        ' initial position is stored
                        Canvas.SetLeft(CancelText, XCanvas(LnId(CursorX).X))
                        Canvas.SetTop(CancelText, YCanvas(LnId(CursorX).Y))
                        DrawLineIDLeader(CursorX, Sze, CancelText)
                    Else
                        ' compute initial location
                        Canvas.SetLeft(CancelText, LineIdLabelPos(CursorX, Sze, CancelText).X)
                        Canvas.SetTop(CancelText, LineIdLabelPos(CursorX, Sze, CancelText).Y)
                    End If
                    Canvas1.Children.Add(CancelText)
                Else
                    ' label removed to null point
                    LnId(CursorX).X = 0
                    LnId(CursorX).Y = 0
                End If
            Next
        End If

        ' draw Inlet (junction) names if selected
        If MenuInletIDs.IsChecked = True Then
            For CursorX = 1 To LastLineNo
                ' Inlet labels follow the same rules as line ID labels: a stored non-zero position
                ' with a leader, or else InletLabelPos. They are always black, even in surface
                ' view.
                If InLid(CursorX) <> "" Then
                    Dim CancelText As New TextBlock
                    CancelText.Text = InLid(CursorX)
                    CancelText.Name = "InlID" & Format(CursorX, "000")
                    CancelText.ToolTip = "Drag to move" & vbCr & "Double-click to reset"
                    CancelText.Foreground = Brushes.Black
                    CancelText.FontFamily = New FontFamily("Arial")
                    LblSize = 3 * SiFeetFactor * Canvas1.Width / (xMax - xMin)
                    If LblSize < 12 Then LblSize = 12
                    CancelText.FontSize = LblSize
                    If CancelText.FontSize < 12 Then CancelText.FontSize = 12
                    CancelText.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    Dim Sze As Size = CancelText.DesiredSize
                    ' position junction ID label
                    If Not InId(CursorX).X = 0 And Not InId(CursorX).Y = 0 Then
                        ' initial position is stored
                        Canvas.SetLeft(CancelText, XCanvas(InId(CursorX).X))
                        Canvas.SetTop(CancelText, YCanvas(InId(CursorX).Y))
                        DrawJunctLabelLeader(CursorX, Sze)
                    Else
                        ' compute initial location
                        Canvas.SetLeft(CancelText, InletLabelPos(CursorX, Sze, CancelText).X)
                        Canvas.SetTop(CancelText, InletLabelPos(CursorX, Sze, CancelText).Y)
                    End If
                    Canvas1.Children.Add(CancelText)
                Else
                    ' label removed to null point
                    InId(CursorX).X = 0
                    InId(CursorX).Y = 0
                End If
            Next
        End If

        ' add user defined labels if any
        For CursorX = 1 To LbIndex
            Dim CalloutText As New TextBlock
            ' User labels use two-digit names ("UserLab01") and stored plan coordinates. Their
            ' font size is the stored size times UDefLabScaleFactor.
            CalloutText.Name = "UserLab" & Format(CursorX, "00")
            CalloutText.Text = MyLabel(CursorX).Text
            CalloutText.FontFamily = MyLabel(CursorX).FName
            CalloutText.FontSize = MyLabel(CursorX).FSize * UDefLabScaleFactor
            CalloutText.Foreground = MyLabel(CursorX).FColor
            Canvas.SetLeft(CalloutText, XCanvas(MyLabel(CursorX).X))
            Canvas.SetTop(CalloutText, YCanvas(MyLabel(CursorX).Y))
            Canvas1.Children.Add(CalloutText)
            CalloutText.Cursor = Cursors.Hand
        Next

        ' ad snap and divide circles just in case they are needed
        Canvas1.Children.Add(SnapCir)
        Canvas1.Children.Add(DivCir)
        Canvas1.Children.Add(DivLb)
        Canvas1.Children.Add(SelRectDrag)

        ' skip if just editing grid
        If GridEditing = True Then Exit Sub

        ' initialize line numbers back to no selection
        StillGridEditing = False
        ' The selection array is cleared from index 0 to MaxSelections, and LineNo is set to 0.
        ' This happens before UpdateLinesInputGrid, so the grid is built with no line selected.
        Array.Clear(SelSet, 0, MaxSelections + 1)
        IsEditingProfile = False
        IsEditingSurface = False
        LeaderLabEdited = False
        LineNo = 0

        ' initialize inputs grid
        UpdateLinesInputGrid()

        ' status bar display
        StatusBarNoLines.Text = "Total Lines = " & Format(LastLineNo, "##0")
        StatusBarDx.Text = ""
        StatusBarDy.Text = ""
        DrArea.Text = ""

    End Sub

End Class
