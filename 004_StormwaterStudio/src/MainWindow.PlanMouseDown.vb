' Handles mouse-button presses on the plan canvas, choosing an action from the window's mode flags
' (ImAddingLines, ImEditing, ImAddingDrainArea and others) and from whatever element lies under
' MousePoint. Depending on the mode, a press cancels the current drawing mode, starts a label or
' outfall move, opens a line for editing, or begins a new pipe or channel line, drain-area
' polygon, crossing, text box, pan or selection rectangle. The method mostly sets shared fields
' (StartX/StartY, offsets, original extents, IsDragging, IsPanning) and places seed elements on
' the canvas. Those fields must be set here before later mouse events can carry out the drag.
' Every early exit uses GoTo 1000, which jumps to the end of the method.
Option Strict Off
Imports System.Deployment.Application
Imports Microsoft.VisualBasic.Interaction
Imports System.Security.Permissions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports C1.WPF
Imports System.Windows.Controls.Ribbon
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports System.Windows.Shapes

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub Canvas1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Canvas1.MouseDown
        ' While a drain-area polygon is being drawn, presses are ignored here entirely.
        If DrawingDrainArea = True Then Exit Sub
        ' A right-click while adding channels or lines, or while editing, cancels that mode: every
        ' mode flag is cleared, the cursor is restored and the plan is redrawn.
        If e.RightButton = MouseButtonState.Pressed And (ImAddingChannel = True Or _
           ImAddingLines = True Or ImEditing = True) Then
            ButUndo.IsEnabled = True
            ResultsAreCurrent = False
            SnapCir.Visibility = Windows.Visibility.Hidden
            SetInputTabs(0)
            ImMoving = False
            ImAddingLines = False
            ImAddingChannel = False
            ImAddingDrainArea = False
            DrawingDrainArea = False
            IsDragging = False
            IsPanning = False
            ImEditing = False
            Canvas1.Cursor = Cursors.Arrow
            RefreshPlan()
            DragSelector = False
            ' Clearing LineNo means no line stays selected after the cancel.
            LineNo = 0
        ElseIf ImEditingText = True Then
            ' Clicks are refused with a beep while a label's text is being edited.
            Beep()
        ElseIf ImAddingControlPt = True Then
            ' Records the press point and the current view extents, with the drag deltas at zero,
            ' so later moves can be measured from this start.
            StartX = MousePoint.X
            StartY = MousePoint.Y

            OrigxMax = xMax
            OrigxMin = xMin
            OrigyMax = yMax
            OrigyMin = yMin
            DragDeltaX = 0
            DragDeltaY = 0
        Else
            ' A first hit test looks for inlet or line ID labels; only single and double clicks on
            ' a TextBlock are considered.
            result = VisualTreeHelper.HitTest(Canvas1, MousePoint)
            If result.VisualHit.GetType() = GetType(TextBlock) And e.ClickCount <= 2 Then
                Dim Id As String = CStr(result.VisualHit.GetValue(NameProperty))
                If Id.StartsWith("InlID") = True Then
                    ' The label number is the last three characters of the element name, matching
                    ' the "000" format used in the leader names, e.g. "InlID012" gives 12 and
                    ' leader "JnctLdr012".
                    PendingLabelNo = CInt(Right(Id, 3))
                    ' A double-click zeroes the label's stored X/Y, clears the pending label and
                    ' redraws, then exits without starting a move.
                    If e.ClickCount >= 2 Then
                        InId(PendingLabelNo).X = 0
                        InId(PendingLabelNo).Y = 0
                        PendingLabelNo = 0
                        ImMovingInlId = False
                        RefreshPlan()
                        GoTo 1000
                    End If
                    ' The label's leader path is removed before the move; Exit For follows the
                    ' removal at once, so the enumeration does not continue over the changed
                    ' Children collection.
                    For Each Pth As Path In Canvas1.Children.OfType(Of Path)()
                        If Pth.Name = "JnctLdr" & Format(PendingLabelNo, "000") Then
                            Canvas1.Children.Remove(Pth)
                            Exit For
                        End If
                    Next Pth
                    ImMovingInlId = True
                    ' Storing the offset between the mouse and the label's top-left corner lets
                    ' the drag keep the label at the same grab point.
                    OffsetX = MousePoint.X - result.VisualHit.GetValue(Canvas.LeftProperty)
                    OffsetY = MousePoint.Y - result.VisualHit.GetValue(Canvas.TopProperty)
                    GoTo 1000
                ElseIf Id.StartsWith("LineID") = True Then
                    ' Same handling as inlet IDs, but for line ID labels and their "LineLdr"
                    ' leaders, which are numbered the same way.
                    PendingLabelNo = CInt(Right(Id, 3))
                    If e.ClickCount >= 2 Then
                        LnId(PendingLabelNo).X = 0
                        LnId(PendingLabelNo).Y = 0
                        PendingLabelNo = 0
                        ImMovingLineId = False
                        RefreshPlan()
                        GoTo 1000
                    End If
                    For Each Pth As Path In Canvas1.Children.OfType(Of Path)()
                        If Pth.Name = "LineLdr" & Format(PendingLabelNo, "000") Then
                            Canvas1.Children.Remove(Pth)
                            Exit For
                        End If
                    Next Pth
                    ImMovingLineId = True
                    OffsetX = MousePoint.X - result.VisualHit.GetValue(Canvas.LeftProperty)
                    OffsetY = MousePoint.Y - result.VisualHit.GetValue(Canvas.TopProperty)
                    GoTo 1000
                End If
            End If

            'Moving label
            result = VisualTreeHelper.HitTest(Canvas1, MousePoint)
            ' A second hit test handles user labels, which carry a two-digit number at the end of
            ' a name starting with "User"; e.g. "User07" gives LabelNo 7.
            If result.VisualHit.GetType() = GetType(TextBlock) Then
                LabelNo = 0
                MousePoint = Mouse.GetPosition(Canvas1)
                Dim Id As String = CStr(result.VisualHit.GetValue(NameProperty))
                If Strings.Left(Id, 4) = "User" Then
                    LabelNo = CInt(Right(Id, 2))
                    ' A double-click on a user label enters text-edit mode and copies the label's
                    ' font size, color and name into the Selected* fields.
                    If e.ClickCount >= 2 And LabelNo > 0 Then
                        'this is an edit of the label text
                        ImEditingText = True
                        IsDragging = False
                        ImAddingTextBox = False
                        ImAddingText = False
                        IsDragging = False
                        SelectedLabelNo = LabelNo
                        SelectedFontSize = MyLabel(LabelNo).FSize
                        SelectedFontColor = MyLabel(LabelNo).FColor.ToString
                        SelectedFontName = MyLabel(LabelNo).FName.ToString
                        ' The label color's ARGB text is mapped to one of seven named colors, and
                        ' any other color falls back to "Black", so SelectedFontColor always holds
                        ' a name.
                        Select Case MyLabel(LabelNo).FColor.ToString
                            Case "#FF000000"
                                SelectedFontColor = "Black"
                            Case "#FF8B0000"
                                SelectedFontColor = "DarkRed"
                            Case "#FF008000"
                                SelectedFontColor = "Green"
                            Case "#FF006400"
                                SelectedFontColor = "DarkGreen"
                            Case "#FF000080"
                                SelectedFontColor = "Navy"
                            Case "#FF8B4513"
                                SelectedFontColor = "SaddleBrown"
                            Case "#FF808080"
                                SelectedFontColor = "Gray"
                            Case Else
                                SelectedFontColor = "Black"
                        End Select
                    ElseIf LabelNo > 0 Then
                        'This is moving a user label
                        OffsetX = MousePoint.X - result.VisualHit.GetValue(Canvas.LeftProperty)
                        OffsetY = MousePoint.Y - result.VisualHit.GetValue(Canvas.TopProperty)
                    End If
                    GoTo 1000
                End If
            End If

            'The ImEditing process handles both dragging and displaced guide inlets
            If e.ClickCount >= 2 And LineNo > 0 Then
                ImEditing = True
                SaveUndo()
                ButRedo.IsEnabled = False
                ButUndo.IsEnabled = False
                ButUndo.ToolTip = "Undo Edit Line " & Format(LineNo, "##0")
                ButRedo.ToolTip = "Redo Edit Line " & Format(LineNo, "##0")
                undoToolTip(urIndex) = ButUndo.ToolTip
                redoToolTip(urIndex) = ButRedo.ToolTip
                'Pipe and basin changes affect results
                ResultsAreCurrent = False
                ' Junction graphics of the edited line are removed, and unless the junction lock
                ' is checked, also those of later lines draining to it.
                RemoveGraphicJunctions(LineNo)
                If Not LockJunctChk.IsChecked Then
                    ' The scan walks lines numbered above LineNo, skipping lines with no
                    ' downstream line (DnsLn = 0) and stopping at the first whose downstream
                    ' number is below LineNo.
                    For CursorX = LineNo + 1 To LastLineNo
                        If DnsLn(CursorX) > 0 Then
                            If DnsLn(CursorX) < LineNo Then Exit For
                            RemoveGraphicJunctions(CursorX)
                        End If
                    Next CursorX
                End If
                RefreshPlanEditing()
                ' The system cursor is hidden and replaced by the drawn large cursor at
                ' MousePoint.
                Canvas1.Cursor = Cursors.None
                DrawBigCursor(MousePoint)
            ElseIf ImEditing Then
                ' A single press while already editing starts a drag from the line's end point,
                ' converted from world coordinates to the canvas.
                StartX = XCanvas(ReachEndXs(LineNo))
                StartY = YCanvas(Ycrd(LineNo))
                IsDragging = True
            ElseIf Crossing.Exist = True And ImEditingCrossing = True Then
                IsDragging = True
            ElseIf ImAddingTextBox = True Then
                ' The new text box uses the selected font; SelectedFontColor is parsed by
                ' ColorConverter, so it must be a name or color string that converter accepts.
                Dim Bb As SolidColorBrush = New SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString(SelectedFontColor), System.Windows.Media.Color))
                Dim Fsize As Double = SelectedFontSize
                EditTextBox = New TextBox
                EditTextBox.Text = ""
                EditTextBox.Name = "NewTb"
                EditTextBox.ToolTip = "Press [Esc] when done"
                EditTextBox.Foreground = Bb
                EditTextBox.FontFamily = New FontFamily(SelectedFontName)
                EditTextBox.FontSize = Fsize
                StartX = MousePoint.X
                StartY = MousePoint.Y
                EditTextBox.AcceptsReturn = False
                EditTextBox.AcceptsTab = True
                EditTextBox.BorderThickness = New Thickness(2)
                EditTextBox.SetValue(Canvas.LeftProperty, StartX)
                EditTextBox.SetValue(Canvas.TopProperty, StartY)
                ' The box is placed at the click point, and IsDragging is set so later mouse
                ' events can size or place it.
                Canvas1.Children.Add(EditTextBox)
                IsDragging = True
            ElseIf ImAddingLines = True Then
                ' Blocks a new line once LastLineNo reaches Max; e.g. with Max = 50 and 50 lines
                ' present, the message is shown and adding mode is switched off. The text depends
                ' on My.Settings.IsReg.
                If LastLineNo >= Max Then
                    'LastLineNo incremented when line is started stop drawing when Max Plus 1
                    If My.Settings.IsReg = False Then
                        Msg = "Trial verison is limited to " & Max.ToString & " Lines"
                    Else
                        Msg = "Number of Lines cannot exceed " & Format(Max, "##0")
                    End If
                    MessageBox.Show(Msg, "Add New Line", MessageBoxButton.OK, MessageBoxImage.Information)
                    ImAddingLines = False
                    ImAddingChannel = False
                    DrawingDrainArea = False
                    IsDragging = False
                    Canvas1.Cursor = Cursors.Arrow
                    Canvas1.ToolTip = Nothing
                    SnapCir.Visibility = Windows.Visibility.Hidden
                    ImMoving = False
                    ' Existing lines get the hand cursor back and any pending snap point is
                    ' cleared before the redraw.
                    For Each Ln As Line In Canvas1.Children.OfType(Of Line)()
                        Ln.Cursor = Cursors.Hand
                    Next
                    SnapToLine.X = 0
                    SnapToLine.Y = 0
                    RefreshPlan()
                    DragSelector = False
                    LineNo = 0
                    GoTo 1000
                End If
                IsDragging = True
                ' The new line takes the next number; LastLineNo is raised only after the Line
                ' element is added. E.g. LastLineNo 4 gives LineNo 5 named "Line005".
                LineNo = LastLineNo + 1
                MousePoint = Mouse.GetPosition(Canvas1)
                Dim Ll As New Line
                If ImAddingChannel = True Then
                    Ll.Stroke = System.Windows.Media.Brushes.OliveDrab
                    Ll.StrokeThickness = 3
                Else
                    Ll.Stroke = NewLineColor
                    Ll.StrokeThickness = 3
                End If
                Ll.Name = "Line" & Format(LineNo, "000")
                Ll.Cursor = Cursors.None
                Canvas1.Cursor = Ll.Cursor
                ' A nonzero SnapToLine pair means the press snapped onto an existing line, so the
                ' start moves to that point and that line becomes this line's downstream line. The
                ' snap is cleared so it applies once.
                If SnapToLine.X <> 0 And SnapToLine.Y <> 0 Then
                    MousePoint.X = SnapToLine.X
                    MousePoint.Y = SnapToLine.Y
                    DnsLn(LineNo) = SnapDnsLn
                    SnapToLine.X = 0
                    SnapToLine.Y = 0
                    SnapCir.Visibility = Windows.Visibility.Hidden
                End If
                StartX = MousePoint.X
                StartY = MousePoint.Y
                ' The line starts with zero length, both ends at the start point.
                Ll.X1 = StartX
                Ll.Y1 = StartY
                Ll.X2 = MousePoint.X
                Ll.Y2 = MousePoint.Y
                Canvas1.Children.Add(Ll)
                LastLineNo += 1
                ' The start point is stored in world coordinates through XWorld/YWorld.
                ReachStartXs(LineNo) = XWorld(StartX)
                YcrdD(LineNo) = YWorld(StartY)
                If ImAddingChannel = True Then
                    ' A channel gets line type 3 and inlet type 0. If it drains into a non-channel
                    ' line whose inlet type is 0, that downstream line's inlet type becomes 7.
                    LType(LineNo) = 3
                    Inltype(LineNo) = 0
                    If DnsLn(LineNo) > 0 And LType(DnsLn(LineNo)) <> 3 And Inltype(DnsLn(LineNo)) = 0 Then Inltype(DnsLn(LineNo)) = 7
                    BaseNodeCount(LineNo) = 1
                Else
                    SetLineDefaults(LastLineNo)
                    SetInletDefaults(LastLineNo)
                End If

                ' A hidden, unnamed TextBlock holding the line number is added at the start point.
                Dim Tx As New TextBlock
                Tx.Text = LineNo.ToString
                Tx.Foreground = Windows.Media.Brushes.Black
                Tx.FontFamily = New FontFamily("Arial")
                Tx.FontSize = 12
                Tx.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim sz As Size = Tx.DesiredSize
                Tx.SetValue(Canvas.LeftProperty, StartX)
                Tx.SetValue(Canvas.TopProperty, StartY)
                Tx.Visibility = Windows.Visibility.Hidden
                Canvas1.Children.Add(Tx)

                If DnsLn(LineNo) = 0 Or LineNo = 1 Then
                    Tx = New TextBlock
                    Tx.Text = "Outfall"
                    Tx.Name = "Outfall" & Format(LineNo, "000")
                    If ShowSurface = False Then
                        Tx.Foreground = Windows.Media.Brushes.Black
                    Else
                        Tx.Foreground = Windows.Media.Brushes.LightGray
                    End If
                    Tx.FontFamily = New FontFamily("Arial")
                    Tx.FontSize = 12
                    Tx.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = Tx.DesiredSize
                    Canvas.SetLeft(Tx, InletLabelPos(LineNo, sz, Tx).X)
                    Canvas.SetTop(Tx, InletLabelPos(LineNo, sz, Tx).Y)
                    Canvas1.Children.Add(Tx)
                End If

                ' When a surface is on, the outfall's downstream ground elevation is read from it
                ' at the press point.
                If SurfaceON = True And (DnsLn(LineNo) = 0 Or LineNo = 1) Then
                    GroundElevationDown(LineNo) = GetEndElev(XWorld(MousePoint.X), YWorld(MousePoint.Y))
                End If

            ElseIf ImAddingDrainArea = True And DrawingDrainArea = False Then
                ' Starts a drain-area polygon named after the current LineNo. It stays hidden
                ' while it has no points, and DAPointCount restarts at zero.
                DrawingDrainArea = True
                Dim Plg As New Polygon
                Plg.Name = "DA" & Format(LineNo, "000")
                Plg.Stroke = Brushes.YellowGreen
                Plg.StrokeThickness = 2
                Plg.Fill = Brushes.YellowGreen
                Plg.Opacity = 0.60
                Plg.Points.Clear()
                Plg.Visibility = Windows.Visibility.Hidden
                Canvas1.Children.Add(Plg)
                DAPointCount = 0
                StatusBarDx.Text = ""
                StatusBarDy.Text = ""
                DrArea.Text = ""
                StartX = MousePoint.X
                StartY = MousePoint.Y
                DragDeltaX = 0
                DragDeltaY = 0
                'show guide line
                Dim Plo As New Polyline
                Plo.Name = "Guide"
                Plo.Stroke = Brushes.YellowGreen
                Plo.StrokeThickness = 1
                Plo.StrokeDashArray = LineDashArray
                Canvas1.Children.Add(Plo)
            ElseIf ImAddingCrossing = True And IsDragging = False Then
                ' Starting a crossing shows CrossLine in dashed channel color and anchors its
                ' start at the press point.
                IsDragging = True 'this starts the line drawing
                MousePoint = Mouse.GetPosition(Canvas1)
                CrossLine.StrokeThickness = 4
                CrossLine.StrokeDashArray = CrossDashArray
                'The crossing line color is same as channel line color
                CrossLine.Stroke = LineColor
                CrossLine.Cursor = Cursors.None
                Canvas1.Cursor = CrossLine.Cursor
                CrossLine.Visibility = Windows.Visibility.Visible
                ' Only DrawCrossing puts the line on the canvas, once a crossing exists.
                If Not Canvas1.Children.Contains(CrossLine) Then Canvas1.Children.Add(CrossLine)
                StartX = MousePoint.X
                StartY = MousePoint.Y
                CrossLine.X1 = StartX
                CrossLine.Y1 = StartY
                CrossLine.X2 = MousePoint.X
                CrossLine.Y2 = MousePoint.Y
                ' The crossing's start is also stored in world coordinates.
                Crossing.X1 = XWorld(StartX)
                Crossing.Y1 = YWorld(StartY)
            ElseIf LastLineNo > 0 Or BackMapOn = True Or SurfaceON = True Or SurfaceONEx = True Then
                result = VisualTreeHelper.HitTest(Canvas1, MousePoint)
                If (result.VisualHit.GetType() = GetType(Canvas) Or _
                        (result.VisualHit.GetType() = GetType(Path) And _
                        result.VisualHit.GetValue(NameProperty) = "DXFPath")) Then
                    If e.RightButton = MouseButtonState.Pressed Then
                        'Start selection rectangle
                        DragSelector = True
                        ' The selection rectangle starts at the press point with zero size;
                        ' MouseX/MouseY keep its anchor.
                        SelRectDrag.SetValue(Canvas.LeftProperty, CDbl(MousePoint.X))
                        SelRectDrag.SetValue(Canvas.TopProperty, CDbl(MousePoint.Y))
                        SelRectDrag.Width = 0
                        SelRectDrag.Height = 0
                        MouseX = MousePoint.X
                        MouseY = MousePoint.Y
                    Else
                        Canvas1.Cursor = Cursors.ScrollAll
                        IsPanning = True
                        StartX = MousePoint.X
                        StartY = MousePoint.Y
                        ' Panning keeps the original extents so each move can shift the view from
                        ' them by the drag delta, not cumulatively.
                        OrigxMax = xMax
                        OrigxMin = xMin
                        OrigyMax = yMax
                        OrigyMin = yMin
                        DragDeltaX = 0
                        DragDeltaY = 0
                    End If
                ElseIf result.VisualHit.GetType() = GetType(Path) Or result.VisualHit.GetType() = GetType(Ellipse) Or _
        result.VisualHit.GetType() = GetType(Rectangle) Then
                    Dim Id As String = CStr(result.VisualHit.GetValue(NameProperty))
                    ' An element whose name starts with "Out" is an outfall; its last three
                    ' characters give the line number, and an undo snapshot is saved before the
                    ' move starts.
                    If Id.StartsWith("Out") Then
                        LineNo = CInt(Right(Id, 3))
                        ImMoving = True
                        SaveUndo()
                        ButRedo.IsEnabled = False
                        ButUndo.IsEnabled = True
                        ButUndo.ToolTip = "Undo Move"
                        ButRedo.ToolTip = "Redo Move"
                        undoToolTip(urIndex) = ButUndo.ToolTip
                        redoToolTip(urIndex) = ButRedo.ToolTip
                        ' The move starts from the line's stored start point; MStartX/MStartY keep
                        ' that origin.
                        StartX = XCanvas(ReachStartXs(LineNo))
                        StartY = YCanvas(YcrdD(LineNo))
                        MStartX = StartX
                        MStartY = StartY
                        ' ToList copies the paths first, so matching outfall paths can be removed
                        ' during the loop.
                        For Each Pth As Path In Canvas1.Children.OfType(Of Path).ToList
                            Dim Pname As String = CStr(Pth.GetValue(NameProperty))
                            If Pname = "Outfall" & Format(LineNo, "000") Then
                                Canvas1.Children.Remove(Pth)
                            End If
                        Next Pth
                        Canvas1.Cursor = Cursors.None
                        GoTo 1000
                    End If
                End If
            End If
        End If
1000:
    End Sub


End Class
