' Handles mouse movement over the plan canvas. It stores the pointer in the shared MousePoint,
' then acts on whichever mode flags are set: placing control points, sketching drainage areas with
' a live area total, sizing new text boxes, dragging labels, drawing or editing lines with
' endpoint snapping, moving junctions, panning, right-drag selection and crossing edits. Positions
' go between canvas and world coordinates through XWorld/YWorld and XCanvas/YCanvas and are
' written into shared per-line arrays that the redraw helpers read. Several branches leave with
' Exit Sub, so the coordinate, elevation and cut/fill readouts at the end update only when no
' earlier branch exits. Drag anchors such as StartX/StartY, OffsetX/OffsetY and CrossEnd must
' already hold values from mouse-down handling or from earlier move events.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports C1.WPF
Imports C1.WPF.FlexGrid


Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' The mode tests run in a fixed order, and each earlier block can exit the sub. Control-point
    ''' and drainage-area handling come first, then text boxes and labels. After that, one branch of
    ''' a single If/ElseIf chain handles line drawing, moving, panning, selection or crossing edits.
    ''' </summary>
    Private Sub Canvas1_MouseMove(ByVal sender As Object, ByVal e As Input.MouseEventArgs) Handles Canvas1.MouseMove
        ' While a drainage-area outline is being drawn with the left button held down, moves are
        ' ignored, so the guide and area total stay frozen until the button is released.
        If ImAddingDrainArea And DrawingDrainArea And Mouse.LeftButton = Input.MouseButtonState.Pressed Then Exit Sub
        ' MousePoint is a shared field. The snapping code below may overwrite it with a snapped
        ' position, and everything after that point uses the snapped value.
        MousePoint = Mouse.GetPosition(Canvas1)
        If ImAddingControlPt Then
            If Mouse.LeftButton = MouseButtonState.Pressed Then
                ' Setting IsPanning here does not exit. Execution falls through to the IsPanning
                ' branch further down, so holding the left button while placing control points
                ' pans the view.
                IsPanning = True
                Canvas1.Cursor = Cursors.ScrollAll
            Else
                ' With the button up, the system cursor is hidden and replaced by the crosshair
                ' from DrawBigCursor. The coordinate readout is refreshed and the sub exits, so no
                ' other mode handling runs while control points are being placed.
                Canvas1.Cursor = Cursors.None
                DrawBigCursor(MousePoint)
                XText.Text = "X = " & Format(XWorld(MousePoint.X), UnitFormat) & " " & UnitFeet
                YText.Text = "Y = " & Format(YWorld(MousePoint.Y), UnitFormat) & " " & UnitFeet
                Exit Sub
            End If
        End If
        'draggingDrainage area?
        If ImAddingDrainArea Then
            ' Looks for a vertex of a temporary drainage polygon (name starting with "TempDA")
            ' near the pointer. A vertex counts as near when it is within half the snap circle's
            ' width on both axes, which is a square box; a 10-pixel circle gives a 5-pixel box.
            ' The snap target is reset for each polygon, so only a hit followed by the outer exit
            ' survives.
            For Each P As Polygon In Canvas1.Children.OfType(Of Polygon)()
                SnapToLine.X = 0
                SnapToLine.Y = 0
                SnapCir.Visibility = Visibility.Hidden
                Dim idp As String = CStr(P.GetValue(FrameworkElement.NameProperty))
                If idp.StartsWith("TempDA") Then
                    For j As Integer = 0 To P.Points.Count - 1
                        If Math.Abs(P.Points(j).X - MousePoint.X) <= (SnapCir.Width * 0.5) And Math.Abs(P.Points(j).Y - MousePoint.Y) <= (SnapCir.Width * 0.5) Then
                            SnapCir.Stroke = Brushes.Red
                            SnapCir.StrokeThickness = 1
                            Canvas.SetLeft(SnapCir, P.Points(j).X - SnapCir.Width * 0.5)
                            Canvas.SetTop(SnapCir, P.Points(j).Y - SnapCir.Height * 0.5)
                            SnapCir.Visibility = Visibility.Visible
                            SnapToLine.X = P.Points(j).X
                            SnapToLine.Y = P.Points(j).Y
                            Exit For
                        End If
                    Next
                    ' Leaving the outer loop on a hit matters. Otherwise the next polygon's reset
                    ' would hide the circle and clear SnapToLine.
                    If SnapCir.Visibility = Visibility.Visible Then Exit For
                End If
            Next
            If DrawingDrainArea Then
                ' The polyline named "Guide" is rebuilt from scratch on every move. Its shape
                ' depends on how many vertices are already fixed: with one, it is a rubber-band
                ' segment to the pointer; with two, it is a closed triangle through both vertices
                ' and the pointer; with more, it shows only the last vertex, the pointer and the
                ' first vertex, the two edges that close the outline.
                For Each PL As Polyline In Canvas1.Children.OfType(Of Polyline)()
                    Dim piai() As Point
                    If PL.GetValue(FrameworkElement.NameProperty) = "Guide" Then
                        PL.Points.Clear()
                        Select Case DAPointCount
                            Case = 1
                                CurrentX = XCanvas(DrainArea(LineNo, DAPointCount).X)
                                CurrentY = YCanvas(DrainArea(LineNo, DAPointCount).Y)
                                PL.Points.Add(New Point(CurrentX, CurrentY))
                                PL.Points.Add(New Point(MousePoint.X, MousePoint.Y))
                                piai = PL.Points.ToArray
                            Case = 2
                                CurrentX = XCanvas(DrainArea(LineNo, 1).X)
                                CurrentY = YCanvas(DrainArea(LineNo, 1).Y)
                                PL.Points.Add(New Point(CurrentX, CurrentY))
                                EndX = XCanvas(DrainArea(LineNo, 2).X)
                                EndY = YCanvas(DrainArea(LineNo, 2).Y)
                                PL.Points.Add(New Point(EndX, EndY))
                                PL.Points.Add(New Point(MousePoint.X, MousePoint.Y))
                                PL.Points.Add(New Point(CurrentX, CurrentY))
                                piai = PL.Points.ToArray
                            Case Else
                                CurrentX = XCanvas(DrainArea(LineNo, DAPointCount).X)
                                CurrentY = YCanvas(DrainArea(LineNo, DAPointCount).Y)
                                PL.Points.Add(New Point(CurrentX, CurrentY))
                                PL.Points.Add(New Point(MousePoint.X, MousePoint.Y))
                                CurrentX = XCanvas(DrainArea(LineNo, 1).X)
                                CurrentY = YCanvas(DrainArea(LineNo, 1).Y)
                                PL.Points.Add(New Point(CurrentX, CurrentY))
                                piai = PL.Points.ToArray
                        End Select
                        ' Dx/Dy are measured in world units from the StartX/StartY anchor, not
                        ' from the last fixed vertex.
                        If DAPointCount > 0 Then
                            DragDeltaX = XWorld(MousePoint.X) - XWorld(StartX)
                            DragDeltaY = YWorld(MousePoint.Y) - YWorld(StartY)
                            StatusBarDx.Text = "Dx = " & Format(DragDeltaX, UnitFormat)
                            StatusBarDy.Text = "Dy = " & Format(DragDeltaY, UnitFormat)
                            ' The area is computed with the shoelace formula over the guide points
                            ' converted back to world units. For three or more fixed vertices the
                            ' guide holds only the closing triangle, so its area is added to
                            ' Area(LineNo) to give the displayed total.
                            If DAPointCount > 1 Then
                                Dim areal As Double = 0
                                Dim areal0 As Double = 0
                                Dim areal1 As Single = 0
                                ' Worked example with two fixed vertices: the guide is
                                ' (0,0),(100,0),(0,100),(0,0). The cross terms sum to 0 + 10000 +
                                ' 0, the closing term from the last point to the first is 0, and
                                ' half of that is 5000 square units.
                                For j As Integer = 0 To piai.Length - 2
                                    CurrentX = XWorld(piai(j).X)
                                    CurrentY = YWorld(piai(j).Y)
                                    EndX = XWorld(piai(j + 1).X)
                                    EndY = YWorld(piai(j + 1).Y)
                                    areal = CurrentX * EndY - CurrentY * EndX
                                    areal0 = areal0 + areal
                                Next
                                CurrentX = XWorld(piai(0).X)
                                CurrentY = YWorld(piai(0).Y)
                                EndX = XWorld(piai(piai.Length - 1).X)
                                EndY = YWorld(piai(piai.Length - 1).Y)
                                areal = EndX * CurrentY - EndY * CurrentX
                                ' The closing term is written as end-times-start, which has the
                                ' same sign convention as the pairs in the loop. Math.Abs then
                                ' makes the result independent of the drawing direction.
                                areal0 = (areal0 + areal) / 2.0F
                                areal1 = Math.Abs(areal0)
                                ' The squared world units are divided by 10000 when GoMetric is
                                ' set and by 43560 otherwise. Continuing the example, 5000 / 43560
                                ' ≈ 0.11478.
                                If GoMetric Then
                                    areal1 = areal1 / 10000
                                Else
                                    areal1 = areal1 / 43560
                                End If
                                ' Fix truncates toward zero instead of rounding, so 0.11478 is
                                ' shown as 0.114. The total is then formatted to three decimals.
                                areal1 = Fix(areal1 * 1000) / 1000
                                DrArea.Text = "Total Area (" & UnitAcre & ") = " & Format(areal1 + Area(LineNo), "0.000")
                            End If
                        End If
                        Exit For
                    End If
                Next
            End If

            DrawBigCursor(MousePoint)
            XText.Text = "X = " & Format(XWorld(MousePoint.X), UnitFormat) & " " & UnitFeet
            YText.Text = "Y = " & Format(YWorld(MousePoint.Y), UnitFormat) & " " & UnitFeet
        End If

        ' E00 is declared here because the surface readout at the end of the sub reuses it,
        ' including any substitute elevation taken from a snapped diversion line.
        Dim E00 As Single = 0
        ' While a new text box is being dragged out, the box named "NewTb" is sized to the
        ' absolute distance from the anchor. Dragging up or left therefore still gives a positive
        ' size, but the box's top-left corner does not move. The sub exits in every case, so no
        ' readouts or other modes are updated.
        If ImAddingTextBox And IsDragging Then
            For Each Tb As TextBox In Canvas1.Children.OfType(Of TextBox)()
                Dim strng As String = CStr(Tb.GetValue(FrameworkElement.NameProperty))
                If strng = "NewTb" Then
                    Tb.Width = Math.Abs(MousePoint.X - StartX)
                    Tb.Height = Math.Abs(MousePoint.Y - StartY)
                    Exit Sub
                End If
            Next
            Exit Sub
        End If

        If PendingLabelNo > 0 Then
            If ImMovingInlId Then
                For Each txb As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                    Dim txbid As String = CStr(txb.GetValue(FrameworkElement.NameProperty))
                    ' CInt runs only after the prefix test, so only inlet ID labels need a name
                    ' ending in three digits.
                    Dim ing As Integer = If(txbid.StartsWith("InlID"), CInt(Right(txbid, 3)), 0)
                    ' The prefix is checked again because ing is 0 for any other name. Since
                    ' PendingLabelNo is positive here, a non-inlet label can never match.
                    ' OffsetX/OffsetY keep the point where the label was grabbed, so it does not
                    ' jump to the pointer.
                    If ing = PendingLabelNo And txbid.StartsWith("InlID") Then
                        Canvas.SetLeft(txb, MousePoint.X - OffsetX)
                        Canvas.SetTop(txb, MousePoint.Y - OffsetY)
                        ' The new position is also stored in world units in InId, so it is kept
                        ' independently of the current zoom and pan.
                        InId(PendingLabelNo).X = XWorld(MousePoint.X - OffsetX)
                        InId(PendingLabelNo).Y = YWorld(MousePoint.Y - OffsetY)
                        Exit Sub
                    End If
                Next
            ElseIf ImMovingLineId Then
                For Each txb As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                    Dim txbid As String = CStr(txb.GetValue(FrameworkElement.NameProperty))
                    ' This is the same pattern for line ID labels, with the same prefix guard
                    ' before CInt. The world position goes into LnId.
                    Dim ing As Integer = If(txbid.StartsWith("LineID"), CInt(Right(txbid, 3)), 0)
                    If ing = PendingLabelNo And txbid.StartsWith("LineID") Then
                        Canvas.SetLeft(txb, MousePoint.X - OffsetX)
                        Canvas.SetTop(txb, MousePoint.Y - OffsetY)
                        LnId(PendingLabelNo).X = XWorld(MousePoint.X - OffsetX)
                        LnId(PendingLabelNo).Y = YWorld(MousePoint.Y - OffsetY)
                        Exit Sub
                    End If
                Next
            End If
        End If

        ' No mouse button is tested here. Any move while LabelNo is set and no text is being
        ' edited sets ImMovingText and drags the matching "UserLab" label. These labels carry a
        ' two-digit suffix, not three.
        If LabelNo > 0 And Not ImEditingText Then
            ImMovingText = True
            For Each txb As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                Dim txbid As String = CStr(txb.GetValue(FrameworkElement.NameProperty))
                If txbid.StartsWith("UserLab") Then
                    Dim ing As Integer = CInt(Right(txbid, 2))
                    If ing = LabelNo Then
                        Canvas.SetLeft(txb, MousePoint.X - OffsetX)
                        Canvas.SetTop(txb, MousePoint.Y - OffsetY)
                        Exit Sub
                    End If
                End If
            Next
        End If

        If (ImAddingLines Or ImEditing) And IsDragging Then
            For Each L As Shapes.Line In Canvas1.Children.OfType(Of System.Windows.Shapes.Line)()
                Dim strLab As String = CStr(L.GetValue(FrameworkElement.NameProperty))
                If Strings.Left(strLab, 4) = "Line" Then
                    Dim ing As Integer = CInt(Right(strLab, 3))
                    If ing = LineNo Then
                        L.Cursor = Cursors.None
                        ' With no diversion attached yet, the drag end can snap onto the
                        ' downstream end of an earlier line. A candidate must have a lower number,
                        ' must not be this line's own downstream line, must have LType other than
                        ' 3, and must have Inltype of 6 or less. The line named "CrossLine" is
                        ' skipped because its name has no numeric suffix.
                        If Not DivExist Then
                            For Each Ll As System.Windows.Shapes.Line In Canvas1.Children.OfType(Of System.Windows.Shapes.Line)()
                                SnapToLine.X = 0
                                SnapToLine.Y = 0
                                SnapDivNo = 0
                                DivCir.Visibility = Visibility.Hidden
                                DivLb.Visibility = Visibility.Hidden
                                Dim strIAL As String = CStr(Ll.GetValue(FrameworkElement.NameProperty))
                                If strIAL = "CrossLine" Then Continue For
                                Dim ink As Integer = CInt(Right(strIAL, 3))
                                If ink < ing And ink <> DnsLn(ing) And LType(ink) <> 3 And Inltype(ink) <= 6 Then
                                    Dim x00 As Double = XCanvas(ReachEndXs(ink))
                                    Dim y00 As Double = YCanvas(Ycrd(ink))
                                    If Math.Abs(x00 - MousePoint.X) <= (DivCir.Width * 0.5) And Math.Abs(y00 - MousePoint.Y) <= (DivCir.Width * 0.5) Then
                                        Canvas.SetLeft(DivCir, x00 - DivCir.Width * 0.5)
                                        Canvas.SetTop(DivCir, y00 - DivCir.Height * 0.5)
                                        DivCir.Visibility = Visibility.Visible
                                        ' Overwriting MousePoint makes the new endpoint, the
                                        ' coordinate readout and the elevation readout all use the
                                        ' snapped point. SnapDivNo records which line was hit.
                                        MousePoint.X = x00
                                        MousePoint.Y = y00
                                        SnapDivNo = ink
                                        ' Measure is needed so DesiredSize is valid before the
                                        ' label is placed above and to the right of the circle.
                                        DivLb.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                        Dim divLbSize = DivLb.DesiredSize
                                        Canvas.SetTop(DivLb, y00 - divLbSize.Height - DivCir.Width * 0.5)
                                        Canvas.SetLeft(DivLb, x00 + DivCir.Width * 0.5 + divLbSize.Width * 0)
                                        DivLb.Visibility = Visibility.Visible
                                        Exit For
                                    End If
                                End If
                            Next
                        Else
                            ' If a diversion already exists, the first drag move breaks it. The
                            ' line whose DivMateLine is this line loses its diversion flag and
                            ' mate, this line's Inltype is reset to 0, and that line's junction
                            ' graphic is redrawn.
                            Dim nNs As Integer = LastLineNo
                            For ConnectingScanIndex = 1 To nNs
                                If IsDiversion(ConnectingScanIndex) And DivMateLine(ConnectingScanIndex) = ing Then
                                    IsDiversion(ConnectingScanIndex) = False
                                    DivMateLine(ConnectingScanIndex) = 0
                                    Inltype(ing) = 0
                                    DivExist = False
                                    DrawGraphicJunctions(ConnectingScanIndex)
                                    Exit For
                                End If
                            Next
                        End If

                        If ImEditing Then
                            ' When editing with AngleLock set, the bearing is kept and the
                            ' endpoint is rebuilt from the start point, the recomputed length and
                            ' the bearing. The sine term is negated, so a bearing of 90 with
                            ' length 50 lowers Ycrd by 50 while X barely changes. Without
                            ' AngleLock, the endpoint follows the pointer and the bearing is
                            ' recomputed.
                            ComputeLineLength(LineNo, CSng(MousePoint.X), CSng(MousePoint.Y))
                            If AngleLock Then
                                ReachEndXs(LineNo) = ReachStartXs(LineNo) + ReachLengths(LineNo) * Math.Cos(Bearing(LineNo) * Math.PI / 180.0)
                                Ycrd(LineNo) = YcrdD(LineNo) + ReachLengths(LineNo) * Math.Sin(Bearing(LineNo) * Math.PI / 180.0) * -1
                            Else
                                ComputeBearingAngle(LineNo, LineNo)
                                ReachEndXs(LineNo) = XWorld(MousePoint.X)
                                Ycrd(LineNo) = YWorld(MousePoint.Y)
                            End If
                            ComputeCoords(LineNo)
                            RefreshPlanEditing()
                        Else
                            ' And binds tighter than Or, so this reads as (not snapped And Shift)
                            ' Or Ctrl. Ctrl alone selects the constrained path even when a
                            ' diversion snap is showing.
                            If SnapDivNo = 0 And My.Computer.Keyboard.ShiftKeyDown Or My.Computer.Keyboard.CtrlKeyDown Then
                                DragDeltaX = XWorld(MousePoint.X) - ReachStartXs(LineNo)
                                ' Nudging a zero X delta avoids a division by zero in the Atan
                                ' call.
                                If DragDeltaX = 0 Then DragDeltaX = 0.0001
                                DragDeltaY = YcrdD(LineNo) - YWorld(MousePoint.Y)
                                ' Atan only returns angles between -90 and 90 degrees. For a
                                ' leftward drag the result is shifted by a half turn, in the
                                ' direction that matches the sign of DragDeltaY, so the angle
                                ' lands in the correct quadrant.
                                Dim radial As Double = Math.Atan(DragDeltaY / DragDeltaX) * DegreesPerRadian
                                Dim Dz As Double = DragDeltaX
                                If Dz <= 0 Then
                                    If DragDeltaY >= 0 Then
                                        radial = HalfTurnDegrees + radial
                                    Else
                                        radial = -1.0F * HalfTurnDegrees + radial
                                    End If
                                End If
                                Dim Ijk As Integer = 0
                                ' Angles under one degree are zeroed, and CInt rounds to whole
                                ' degrees. As a result, the constrained endpoint only takes
                                ' whole-degree directions, while the length still follows the
                                ' pointer.
                                If Math.Abs(radial) < 1 Then radial = 0
                                Ijk = CInt(radial)
                                ' radial becomes the deflection from the downstream line's
                                ' bearing, wrapped into the half-turn range. It is stored in Ang,
                                ' and the absolute bearing is rebuilt from it.
                                radial = CInt(Ijk - Bearing(DnsLn(LineNo)))
                                If radial > HalfTurnDegrees Then radial = radial - FullTurnDegrees
                                If radial < HalfTurnDegrees * -1.0F Then radial = radial + FullTurnDegrees
                                Dim dist As Single = CSng(DragDeltaX ^ 2)
                                dist = CSng(dist + DragDeltaY ^ 2)
                                dist = CSng(dist ^ 0.5)
                                ReachLengths(LineNo) = dist
                                ' The endpoint is placed from the rounded angle Ijk, not from the
                                ' raw pointer. The world end coordinates are then read back from
                                ' the shape.
                                L.X2 = XCanvas(ReachStartXs(LineNo) + dist * Math.Cos(Ijk * Math.PI / 180.0))
                                L.Y2 = YCanvas(YcrdD(LineNo) + dist * Math.Sin(Ijk * Math.PI / 180.0) * -1)
                                ReachEndXs(LineNo) = XWorld(L.X2)
                                Ycrd(LineNo) = YWorld(L.Y2)
                                Ang(LineNo) = radial
                                Bearing(LineNo) = CSng(Bearing(DnsLn(LineNo)) + radial)
                                ' Folds the bearing back into -180..180. For example, 190 becomes
                                ' 190 - 180 - 180 = -170, and -190 becomes -190 + 180 + 180 = 170.
                                If Bearing(LineNo) > 180 Then Bearing(LineNo) = Bearing(LineNo) - Fix(Bearing(LineNo) / 180) * 180 - 180
                                If Bearing(LineNo) < -180 Then Bearing(LineNo) = Bearing(LineNo) - Fix(Bearing(LineNo) / 180) * 180 + 180
                            Else
                                ' In an unconstrained drag, the line end is simply the (possibly
                                ' snapped) pointer. Length and bearing are recomputed from that
                                ' end.
                                L.X2 = MousePoint.X
                                L.Y2 = MousePoint.Y
                                ReachEndXs(LineNo) = XWorld(MousePoint.X)
                                Ycrd(LineNo) = YWorld(MousePoint.Y)
                                ComputeLineLength(LineNo, CSng(MousePoint.X), CSng(MousePoint.Y))
                                ComputeBearingAngle(LineNo, LineNo)
                            End If
                        End If
                        ' With ManholeLock set, CursorX becomes the highest-numbered line after
                        ' this one that drains into it, or this line if none does. Otherwise it is
                        ' the last line. CursorX is passed to LabelDraw as its second argument.
                        If ManholeLock Then
                            CursorX = LineNo
                            For ConnectingScanIndex = LineNo + 1 To LastLineNo
                                If DnsLn(ConnectingScanIndex) = LineNo Then
                                    CursorX = ConnectingScanIndex
                                End If
                            Next
                        Else
                            CursorX = LastLineNo
                        End If
                        LabelDraw(LineNo, CursorX)
                        ' Dx/Dy are refreshed after the geometry update, so the status bar reports
                        ' the offset from the drag anchor to the final, possibly snapped, point.
                        DragDeltaX = XWorld(MousePoint.X) - XWorld(StartX)
                        DragDeltaY = YWorld(MousePoint.Y) - YWorld(StartY)
                        Exit For
                    End If
                End If
            Next
            DrawBigCursor(MousePoint)
            StatusBarNoLines.Text = "Line No. = " & Format(LineNo, "##0")
            StatusBarDx.Text = "Dx = " & Format(DragDeltaX, UnitFormat)
            StatusBarDy.Text = "Dy = " & Format(DragDeltaY, UnitFormat)
            DrArea.Text = ""
            UpdateLinesInputGrid()
        ElseIf ImAddingLines And Not IsDragging Then
            ' The snap target is the downstream end of an existing line. x00/y00 live outside the
            ' loop, so a shape whose name lacks the "Line" prefix is tested against the previous
            ' line's end. A hit stores that line's number in SnapDnsLn and its canvas point in
            ' SnapToLine.
            Dim x00 As Double = 0
            Dim y00 As Double = 0
            For Each L As Shapes.Line In Canvas1.Children.OfType(Of System.Windows.Shapes.Line)()
                SnapToLine.X = 0
                SnapToLine.Y = 0
                SnapDnsLn = 0

                Dim strNames As String = CStr(L.GetValue(FrameworkElement.NameProperty))
                If strNames.StartsWith("Line") Then
                    Dim ing As Integer = CInt(Right(strNames, 3))
                    x00 = XCanvas(ReachEndXs(ing))
                    y00 = YCanvas(Ycrd(ing))
                End If
                SnapCir.Visibility = Visibility.Hidden
                If Math.Abs(x00 - MousePoint.X) <= (SnapCir.Width * 0.5) And Math.Abs(y00 - MousePoint.Y) <= (SnapCir.Width * 0.5) Then
                    Dim ing As Integer = CInt(Right(strNames, 3))
                    Canvas.SetLeft(SnapCir, x00 - SnapCir.Width * 0.5)
                    Canvas.SetTop(SnapCir, y00 - SnapCir.Height * 0.5)
                    SnapCir.Stroke = Brushes.Red
                    SnapCir.StrokeThickness = 1
                    SnapCir.Visibility = Visibility.Visible
                    SnapToLine.X = x00
                    SnapToLine.Y = y00
                    SnapDnsLn = ing
                    Exit For
                End If
            Next
            StatusBarDx.Text = ""
            StatusBarDy.Text = ""
            DrArea.Text = ""
            DrawBigCursor(MousePoint)
        ElseIf (ImEditing Or ImAddingCrossing) And Not IsDragging Then
            DrawBigCursor(MousePoint)
        ElseIf ImMoving Then
            ' A junction move works in increments. The delta is taken from the previous anchor,
            ' and StartX/StartY are then reset to the pointer. Each event therefore only adds the
            ' motion since the last one, and positions are shifted rather than recomputed from the
            ' drag start.
            DragDeltaX = XWorld(MousePoint.X) - XWorld(StartX)
            DragDeltaY = YWorld(MousePoint.Y) - YWorld(StartY)
            For CursorX = LineNo To LastLineNo
                StartX = MousePoint.X
                StartY = MousePoint.Y
                ' The scan covers LineNo and the lines after it, and stops at the first later line
                ' whose DnsLn is 0.
                If DnsLn(CursorX) = 0 And CursorX > LineNo Then Exit For
                ' With AngleLock, the end of this line stays fixed. The length becomes the
                ' distance from the end to the pointer, and the start is pulled back along the
                ' unchanged bearing. Only this line is changed.
                If AngleLock Then
                    ReachLengths(LineNo) = CSng((ReachEndXs(LineNo) - XWorld(StartX)) ^ 2)
                    ReachLengths(LineNo) = CSng(ReachLengths(LineNo) + (Ycrd(LineNo) - YWorld(StartY)) ^ 2)
                    ReachLengths(LineNo) = CSng(ReachLengths(LineNo) ^ 0.5)
                    ReachStartXs(LineNo) = ReachEndXs(LineNo) - ReachLengths(LineNo) * Math.Cos(Bearing(LineNo) * Math.PI / 180.0)
                    YcrdD(LineNo) = Ycrd(LineNo) - ReachLengths(LineNo) * Math.Sin(Bearing(LineNo) * Math.PI / 180.0) * -1
                    Exit For
                End If
                ComputeLineLength(LineNo, CSng(MousePoint.X), CSng(MousePoint.Y))
                ReachStartXs(CursorX) = ReachStartXs(CursorX) + DragDeltaX
                YcrdD(CursorX) = YcrdD(CursorX) + DragDeltaY
                ' With ManholeLock, only the start point of this line moves. Its length is
                ' recomputed, bearings are recomputed for LineNo through LastLineNo, and the loop
                ' exits. Without the lock, both ends of each scanned line shift by the delta, so
                ' that group of lines moves as a whole.
                If ManholeLock Then
                    ReachLengths(CursorX) = CSng((ReachEndXs(CursorX) - ReachStartXs(CursorX)) ^ 2)
                    ReachLengths(CursorX) = CSng(ReachLengths(CursorX) + (Ycrd(CursorX) - YcrdD(CursorX)) ^ 2)
                    ReachLengths(CursorX) = CSng(ReachLengths(CursorX) ^ 0.5)
                    ComputeBearingAngle(LineNo, LastLineNo)
                    Exit For
                Else
                    ReachEndXs(CursorX) = ReachEndXs(CursorX) + DragDeltaX
                    Ycrd(CursorX) = Ycrd(CursorX) + DragDeltaY
                    ReachLengths(LineNo) = CSng((ReachEndXs(LineNo) - ReachStartXs(LineNo)) ^ 2)
                    ReachLengths(LineNo) = CSng(ReachLengths(LineNo) + (Ycrd(LineNo) - YcrdD(LineNo)) ^ 2)
                    ReachLengths(LineNo) = CSng(ReachLengths(LineNo) ^ 0.5)
                End If
            Next
            For ConnectingScanIndex = LineNo To LastLineNo
                ' Number labels are found by the numeric value of their content and placed again
                ' with LabelPos, using their current DesiredSize.
                For Each L As Label In Canvas1.Children.OfType(Of Label)()
                    If Val(L.Content) = ConnectingScanIndex Then
                        Dim LSize = L.DesiredSize
                        Canvas.SetLeft(L, LabelPos(ConnectingScanIndex, LSize, L).X)
                        Canvas.SetTop(L, LabelPos(ConnectingScanIndex, LSize, L).Y)
                    End If
                Next
            Next
            For ConnectingScanIndex = LineNo + 1 To LastLineNo
                ComputeCoords(ConnectingScanIndex)
            Next
            ' Junction graphics are removed before RefreshPlanEditing and drawn again after it.
            ' When LockJunctChk is unchecked, the same is done for later lines until one drains
            ' into a line numbered below LineNo. IsChecked is nullable, and when it is Nothing the
            ' test is false, so those extra steps are skipped.
            RemoveGraphicJunctions(LineNo)
            If Not LockJunctChk.IsChecked Then
                For CursorX = LineNo To LastLineNo
                    If DnsLn(CursorX) > 0 Then
                        If DnsLn(CursorX) < LineNo Then Exit For
                        RemoveGraphicJunctions(CursorX)
                    End If
                Next
            End If
            RefreshPlanEditing()
            DrawGraphicJunctions(LineNo)
            If Not LockJunctChk.IsChecked Then
                For CursorX = LineNo To LastLineNo
                    If DnsLn(CursorX) > 0 Then
                        If DnsLn(CursorX) < LineNo Then Exit For
                        DrawGraphicJunctions(CursorX)
                    End If
                Next
            End If
            DrawBigCursor(MousePoint)
            ' The status bar uses MStartX/MStartY, not StartX, because StartX is reset on every
            ' move event. This shows the total offset since the move began.
            DragDeltaX = XWorld(MousePoint.X) - XWorld(MStartX)
            DragDeltaY = YWorld(MousePoint.Y) - YWorld(MStartY)
            StatusBarDx.Text = "Dx = " & Format(DragDeltaX, UnitFormat)
            StatusBarDy.Text = "Dy = " & Format(DragDeltaY, UnitFormat)
            DrArea.Text = ""
            UpdateLinesInputGrid()
            INeedSaved.ProjectFile = True
        ElseIf IsPanning Then
            'map model
            If BackMapOn And Not DXFBackOn And Not XMLBackOn Then
                Dim Dxx As Double = XWorld(MousePoint.X) - XWorld(StartX)
                Dim Dyy As Double = YWorld(MousePoint.Y) - YWorld(StartY)
                If (ibScaleFactor > 1.0F) And
                   ((OrigxMin - Dxx) >= MapxMin And (OrigxMax - Dxx) <= MapxMax) And
                   ((OrigyMin - Dyy) >= MapyMin And (OrigyMax - Dyy) <= MapyMax) Then

                    DragDeltaX = XWorld(MousePoint.X) - XWorld(StartX)
                    DragDeltaY = YWorld(MousePoint.Y) - YWorld(StartY)
                    ' The view window moves opposite to the drag, so the drawing follows the
                    ' pointer. Dragging 20 world units to the right lowers both xMin and xMax by
                    ' 20.
                    xMin = OrigxMin - DragDeltaX
                    xMax = OrigxMax - DragDeltaX
                    yMin = OrigyMin - DragDeltaY
                    yMax = OrigyMax - DragDeltaY
                    RefreshPlan()
                    ' The map brush is shifted by the canvas-pixel delta divided by the current
                    ' scale, added to the accumulated TotMoveX/TotMoveY. This keeps the image
                    ' aligned with the redrawn plan.
                    DragDeltaX = MousePoint.X - StartX
                    DragDeltaY = MousePoint.Y - StartY
                    move.X = DragDeltaX / scale.ScaleX + TotMoveX
                    move.Y = DragDeltaY / scale.ScaleY + TotMoveY
                    BackMapBrush.Transform = MapTrGrp
                    StatusBarDx.Text = ""
                    StatusBarDy.Text = ""
                    DrArea.Text = ""
                    Exit Sub
                End If
            Else
                ' Without a bitmap background, panning is unbounded and only the world window is
                ' shifted and redrawn.
                DragDeltaX = XWorld(MousePoint.X) - XWorld(StartX)
                DragDeltaY = YWorld(MousePoint.Y) - YWorld(StartY)
                xMin = OrigxMin - DragDeltaX
                xMax = OrigxMax - DragDeltaX
                yMin = OrigyMin - DragDeltaY
                yMax = OrigyMax - DragDeltaY
                RefreshPlan()
                StatusBarDx.Text = ""
                StatusBarDy.Text = ""
                DrArea.Text = ""
            End If
        Else
            If e.RightButton = MouseButtonState.Pressed And DragSelector Then

                ' The selection rectangle is anchored at MouseX/MouseY. When dragging left or up,
                ' its corner is moved to the pointer so the width and height stay positive. With
                ' an anchor at 100 and the pointer at 60, Left is 60 and Width is 40.
                Dim wid As Double = MousePoint.X - MouseX
                SelRectDrag.SetValue(Canvas.LeftProperty, If(wid < 0, MousePoint.X, MouseX))
                Dim hgt As Double = MousePoint.Y - MouseY
                SelRectDrag.SetValue(Canvas.TopProperty, If(hgt < 0, MousePoint.Y, MouseY))

                SelRectDrag.Width = Math.Abs(MousePoint.X - MouseX)
                SelRectDrag.Height = Math.Abs(MousePoint.Y - MouseY)
                SelRectDrag.Visibility = Visibility.Visible
                ' CurrentX/CurrentY and EndX/EndY hold the rectangle's canvas bounds. The readouts
                ' are hidden and the sub exits, so they stay hidden for the whole selection drag.
                CurrentX = CDbl(SelRectDrag.GetValue(Canvas.LeftProperty))
                CurrentY = CDbl(SelRectDrag.GetValue(Canvas.TopProperty))
                EndX = CurrentX + SelRectDrag.Width
                EndY = CurrentY + SelRectDrag.Height
                XText.Visibility = Visibility.Hidden
                YText.Visibility = Visibility.Hidden
                ZText.Visibility = Visibility.Hidden
                ZTextEx.Visibility = Visibility.Hidden
                CutFill.Visibility = Visibility.Hidden
                Exit Sub
            ElseIf (ImAddingCrossing Or ImEditingCrossing) And IsDragging Then
                If ImEditingCrossing Then
                    ' Undo is saved only on the first move of a crossing edit. StillCrossEditing
                    ' then blocks further saves, so the whole drag becomes one undo entry.
                    If Not StillCrossEditing Then
                        SaveUndo()
                        ButRedo.IsEnabled = False
                        ButUndo.IsEnabled = True
                        ButUndo.ToolTip = "Undo Crossing Edit"
                        ButRedo.ToolTip = "Redo Crossing Edit"
                        undoToolTip(urIndex) = CStr(ButUndo.ToolTip)
                        redoToolTip(urIndex) = CStr(ButRedo.ToolTip)
                        StillCrossEditing = True
                    End If

                    ' CrossEnd comes from the hover test at the end of the sub on earlier moves,
                    ' and selects which endpoint follows the pointer. Any other value is reset to
                    ' 0 and nothing moves.
                    Select Case CrossEnd
                        Case 1
                            CrossLine.X1 = MousePoint.X
                            CrossLine.Y1 = MousePoint.Y
                            Crossing.X1 = XWorld(MousePoint.X)
                            Crossing.Y1 = YWorld(MousePoint.Y)
                        Case 2
                            CrossLine.X2 = MousePoint.X
                            CrossLine.Y2 = MousePoint.Y
                            Crossing.X2 = XWorld(MousePoint.X)
                            Crossing.Y2 = YWorld(MousePoint.Y)
                        Case Else
                            CrossEnd = 0
                    End Select
                    RefreshPlan()
                Else
                    ' While a new crossing is being added, its second end follows the pointer.
                    CrossLine.X2 = MousePoint.X
                    CrossLine.Y2 = MousePoint.Y
                    Crossing.X2 = XWorld(MousePoint.X)
                    Crossing.Y2 = YWorld(MousePoint.Y)
                End If
                DrawBigCursor(MousePoint)
                DragDeltaX = XWorld(MousePoint.X) - XWorld(StartX)
                DragDeltaY = YWorld(MousePoint.Y) - YWorld(StartY)
                SetInputTabs(1)
                UpdateCrossingInputGrid()
                INeedSaved.ProjectFile = True
            End If
        End If
        ' The crossing endpoints are hover-tested on every move. End 2 is checked first, so it
        ' wins when both ends are within tolerance. During a drag the moved end sits under the
        ' pointer, so CrossEnd keeps its value from event to event.
        If Crossing.Exist And ImEditingCrossing Then
            CrossEnd = 0
            SnapCir.Stroke = Brushes.Red
            SnapCir.StrokeThickness = 1
            SnapCir.Visibility = Visibility.Hidden
            If Math.Abs(CrossLine.X2 - MousePoint.X) <= (SnapCir.Width * 0.5) And Math.Abs(CrossLine.Y2 - MousePoint.Y) <= (SnapCir.Width * 0.5) Then
                Canvas.SetLeft(SnapCir, CrossLine.X2 - SnapCir.Width * 0.5)
                Canvas.SetTop(SnapCir, CrossLine.Y2 - SnapCir.Height * 0.5)
                SnapCir.Visibility = Visibility.Visible
                CrossEnd = 2
            ElseIf Math.Abs(CrossLine.X1 - MousePoint.X) <= (SnapCir.Width * 0.5) And Math.Abs(CrossLine.Y1 - MousePoint.Y) <= (SnapCir.Width * 0.5) Then
                Canvas.SetLeft(SnapCir, CrossLine.X1 - SnapCir.Width * 0.5)
                Canvas.SetTop(SnapCir, CrossLine.Y1 - SnapCir.Height * 0.5)
                SnapCir.Visibility = Visibility.Visible
                CrossEnd = 1
            End If
        End If
        XText.Text = "X = " & Format(XWorld(MousePoint.X), UnitFormat) & " " & UnitFeet
        YText.Text = "Y = " & Format(YWorld(MousePoint.Y), UnitFormat) & " " & UnitFeet
        If SurfaceON Then
            ' The proposed surface elevation at the pointer is looked up in world coordinates. A
            ' result of 0 is treated as having no surface there, and the readout is blanked.
            E00 = GetEndElev(XWorld(MousePoint.X), YWorld(MousePoint.Y))
            If E00 <> 0 Then
                ZText.Text = "Elev Prop = " & Format(E00, UnitFormat) & " " & UnitFeet
            Else
                ZText.Text = ""
            End If

            ' While drawing or editing a line, the elevation goes into the upstream row of the
            ' lines grid. When snapped to a diversion, the snapped line's EndElevations value is
            ' used instead. During a junction move it goes into the downstream row.
            If (ImAddingLines Or ImEditing) And IsDragging Then
                If SnapDivNo > 0 And DivLb.Visibility = Visibility.Visible Then
                    E00 = EndElevations(SnapDivNo)
                End If
                LinesInputGrid(GeUpRow, 0) = Format(E00, UnitFormat)
            ElseIf ImMoving Then
                LinesInputGrid(GeDnRow, 0) = Format(E00, UnitFormat)
            End If
        End If

        If SurfaceONEx Then
            Dim E0 = GetEndElevEx(XWorld(MousePoint.X), YWorld(MousePoint.Y))
            If E0 <> 0 Then
                ZTextEx.Text = "Elev Exist = " & Format(E0, UnitFormat) & " " & UnitFeet
            Else
                ZTextEx.Text = ""
            End If

            ' Cut/fill is shown only when both surfaces give non-zero elevations. A positive
            ' difference is fill and a negative one is cut. For example, 102.5 proposed over 100.0
            ' existing shows "Fill = 2.5".
            If SurfaceON And SurfaceONEx And E00 <> 0 And E0 <> 0 Then
                CutFill.Visibility = Visibility.Visible
                Dim CutF = E00 - E0
                Select Case CutF
                    Case = 0
                        CutFill.Text = "Cut/Fill = " & Format(CutF, UnitFormat) & " " & UnitFeet
                    Case > 0
                        CutFill.Text = "Fill = " & Format(CutF, UnitFormat) & " " & UnitFeet
                    Case < 0
                        CutFill.Text = "Cut = " & Format(Math.Abs(CutF), UnitFormat) & " " & UnitFeet
                End Select
            Else
                CutFill.Text = ""
                CutFill.Visibility = Visibility.Hidden
            End If
        End If
    End Sub
End Class
