' Handles a mouse release on the plan canvas by finishing whichever interaction the form's shared
' mode flags mark as pending. Flags such as ImAddingControlPt, ImMovingInlId, DragSelector,
' ImEditingText, ImAddingLines, IsPanning and ImMoving choose the branch. Most branches clear
' their own flag, so a later release falls through to the plain hit-test selection at the end.
' Results go into shared arrays indexed by line number (DnsLn, DrainArea, MyLabel, Inltype), and
' RefreshPlan or UpdateLinesInputGrid then brings the canvas and grid up to date.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Markup
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports C1.WPF.FlexGrid
Imports System.Deployment.Application
Imports System.Windows.Documents
Imports System.Windows.Shapes

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub Canvas1_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Canvas1.MouseUp
        Canvas1.ToolTip = Nothing
        ' Control-point placement only acts when a background map is on and no pan is in progress.
        ' A release that ends a pan goes on to the IsPanning branch further down instead.
        If ImAddingControlPt = True And BackMapOn = True And IsPanning = False Then
            ImAddingControlPt = False
            Canvas1.Cursor = Cursors.Arrow
            ' ControlPtIndex 0 means no point is placed yet, so the first click fills slot 1 of
            ' MousePtX and MousePtY.
            If ControlPtIndex = 0 Then ControlPtIndex = 1
            MousePoint = Mouse.GetPosition(Canvas1)
            MousePtX(ControlPtIndex) = XWorld(MousePoint.X)
            MousePtY(ControlPtIndex) = YWorld(MousePoint.Y)
            Dim frm As New ControlPoint()
            frm.ShowDialog()
            DrawingExtents()
            RefreshPlan()
            ' ControlPtIndex is read as it stands once the modal ControlPoint dialog closes. 0
            ' returns quietly, 1 asks for the second point, and 2 runs GeoreferenceMap. Each case
            ' returns, so placing a control point never reaches the branches below.
            Select Case ControlPtIndex
                Case 0
                    Exit Sub
                Case 1
                    Msg = "Please add Control Point 2 to complete georeferencing."
                    MessageBox.Show(Msg, "Georeference Background Map", MessageBoxButton.OK)
                    Exit Sub
                Case 2
                    GeoreferenceMap()
                    Exit Sub
            End Select
        End If
        ' Every release that is not a control-point placement resets the saved-profile list to its
        ' first entry before the mode branches run.
        SavedProfList.SelectedIndex = 0
        ' Ending an inlet-ID or line-ID move clears the edit flags and PendingLabelNo, marks the
        ' project unsaved and redraws the plan.
        If ImMovingInlId Then
            ImMovingInlId = False
            ImEditing = False
            Canvas1.Cursor = Cursors.Arrow
            INeedSaved.ProjectFile = True
            PendingLabelNo = 0
            RefreshPlan()
        ElseIf ImMovingLineId Then
            ImMovingLineId = False
            ImEditing = False
            Canvas1.Cursor = Cursors.Arrow
            INeedSaved.ProjectFile = True
            PendingLabelNo = 0
            RefreshPlan()
        ElseIf DragSelector And SelRectDrag.Width > 0 And SelRectDrag.Height > 0 Then
            SelRectDrag.Width = 0
            SelRectDrag.Height = 0
            SelRectDrag.Visibility = Visibility.Hidden
            ' SelSet is cleared from slot 0 through MaxSelections, and selections are stored from
            ' slot 1 upward.
            Array.Clear(SelSet, 0, MaxSelections + 1)
            ColumnIndex = 0
            Dim n = Max
            For CursorX = 1 To n
                If XCanvas(ReachEndXs(CursorX)) >= CurrentX And XCanvas(ReachEndXs(CursorX)) <= EndX Then
                    If YCanvas(Ycrd(CursorX)) <= EndY And YCanvas(Ycrd(CursorX)) >= CurrentY Then
                        If ColumnIndex < MaxSelections Then
                            ColumnIndex = ColumnIndex + 1
                            SelSet(ColumnIndex) = CursorX
                            LineNo = CursorX
                        End If
                    End If
                End If
            Next
            ' After the scan, the selector is closed, the grid shows the new selection and the
            ' X/Y/Z readouts are shown again.
            CanvasSelectorMU(False)
            DragSelector = False
            UpdateLinesInputGrid()
            XText.Visibility = Visibility.Visible
            YText.Visibility = Visibility.Visible
            ZText.Visibility = Visibility.Visible
        Else
            DragSelector = False
            ' Editing a selected label swaps its TextBlock for a TextBox at the same spot. The
            ' TextBlock is found by name: a 'UserLab' prefix, with the last two characters read as
            ' the label number. The loop stops right after the one removal.
            If ImEditingText And SelectedLabelNo > 0 Then
                For Each uielement As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                    Dim myname As String
                    myname = uielement.GetValue(NameProperty)
                    If myname.StartsWith("UserLab") Then
                        CursorX = Right(myname, 2)
                        If CursorX = SelectedLabelNo Then
                            Canvas1.Children.Remove(uielement)
                            Exit For
                        End If
                    End If
                Next
                ' The TextBox copies text, colour, font and size from MyLabel. It is named
                ' 'NewTb', the name the ImAddingTextBox branch below looks for when giving it
                ' focus.
                EditTextBox = New TextBox
                EditTextBox.Text = MyLabel(SelectedLabelNo).Text
                EditTextBox.Name = "NewTb"
                EditTextBox.ToolTip = "Press [Esc] when done"
                EditTextBox.Foreground = MyLabel(SelectedLabelNo).FColor
                EditTextBox.FontFamily = MyLabel(SelectedLabelNo).FName
                EditTextBox.FontSize = MyLabel(SelectedLabelNo).FSize
                ' The label's world position goes through XCanvas/YCanvas, so the box lands where
                ' the TextBlock was drawn.
                StartX = XCanvas(MyLabel(SelectedLabelNo).X)
                StartY = YCanvas(MyLabel(SelectedLabelNo).Y)
                ' Return and Tab are refused, which keeps the box to one line. Its tooltip tells
                ' the user that Esc ends the edit.
                EditTextBox.AcceptsReturn = False
                EditTextBox.AcceptsTab = False
                EditTextBox.BorderThickness = New Thickness(2)
                EditTextBox.SetValue(Canvas.LeftProperty, StartX)
                EditTextBox.SetValue(Canvas.TopProperty, StartY)
                Canvas1.Children.Add(EditTextBox)
                ' The font combo boxes show the shared Selected* values, not the font stored on
                ' this label.
                FontSizecmb.Text = SelectedFontSize.ToString
                FontNamecmb.Text = SelectedFontName
                FontColorcmb.Text = SelectedFontColor
            End If
            ' This is a separate If, so it still runs after the text-edit setup above. Ending a
            ' text-box drag moves the mode from ImAddingTextBox to ImAddingText and focuses
            ' 'NewTb', so typing goes straight into it.
            If ImAddingTextBox And IsDragging Then
                IsDragging = False
                ImAddingTextBox = False
                ImAddingText = True
                For Each uielement As TextBox In Canvas1.Children.OfType(Of TextBox)()
                    Dim myname As String
                    myname = uielement.GetValue(NameProperty)
                    If myname = "NewTb" Then
                        uielement.Focus()
                        Exit For
                    End If
                Next
                Canvas1.Cursor = Cursors.Arrow
            ElseIf ImMovingText Then
                ImMovingText = False
                SaveUndo()
                ButRedo.IsEnabled = False
                ButUndo.IsEnabled = True
                ButUndo.ToolTip = "Undo Move Label"
                ButRedo.ToolTip = "Redo Move Label"
                undoToolTip(urIndex) = CStr(ButUndo.ToolTip)
                redoToolTip(urIndex) = CStr(ButRedo.ToolTip)
                MyLabel(LabelNo).X = XWorld(MousePoint.X - OffsetX)
                MyLabel(LabelNo).Y = YWorld(MousePoint.Y - OffsetY)
                LabelNo = 0
                SelectedLabelNo = 0
            ElseIf LabelNo > 0 And e.ClickCount = 1 Then
                For Each uielement As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                    Dim myname As String
                    myname = uielement.GetValue(NameProperty)
                    If myname.StartsWith("UserLab") Then
                        ' This is a user text block edit
                        Dim labX As Integer = CInt(Val(Right(myname, 2)))
                        If labX > 0 And labX <= MaxLabels Then
                            uielement.Foreground = MyLabel(labX).FColor
                        End If
                    End If
                Next
                SelectedLabelNo = LabelNo
                ImMovingText = False
                LabelNo = 0
                result.VisualHit.SetValue(Control.ForegroundProperty, EditLineColor)
            Else
                ' Any other release with LbIndex above 0 clears the label selection and restores
                ' all UserLab colours before the remaining branches run.
                If LbIndex > 0 Then
                    SelectedLabelNo = 0
                    For Each uielement As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                        Dim myname As String
                        myname = uielement.GetValue(NameProperty)
                        If myname.StartsWith("UserLab") Then
                            ' This is a user text block edit
                            Dim labX As Integer = CInt(Val(Right(myname, 2)))
                            If labX > 0 And labX <= MaxLabels Then
                                uielement.Foreground = MyLabel(labX).FColor
                            End If
                        End If
                    Next

                End If
                ' This finishes a drag that drew a new line or edited an existing one.
                If (ImAddingLines Or ImEditing) And IsDragging Then
                    IsDragging = False
                    'Trap invalid lines
                    If ReachLengths(LineNo) < MinLineLength And ImAddingLines Then
                        For Each uielement As Shapes.Line In Canvas1.Children.OfType(Of Shapes.Line)()
                            Dim myname As String
                            myname = uielement.GetValue(NameProperty)
                            If Strings.Left(myname, 4) = "Line" Then
                                CursorX = Right(myname, 3)
                                If CursorX = LineNo Then
                                    Canvas1.Children.Remove(uielement)
                                    LastLineNo = LastLineNo - 1
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        ' Only new lines get temporary junctions. With LockJunctChk checked,
                        ' ground points are refreshed for LineNo and for later lines whose DnsLn
                        ' is LineNo. Otherwise every line from LineNo to LastLineNo with a nonzero
                        ' DnsLn is refreshed, which skips LineNo itself when its own DnsLn is 0.
                        If ImAddingLines Then AddTempJunctions(LineNo)
                        If SurfaceON = True Then
                            If LockJunctChk.IsChecked Then
                                GetGroundProfPts(LineNo)
                                For J As Integer = LineNo + 1 To LastLineNo 'get all in profile that might be affected
                                    If DnsLn(J) = LineNo Then
                                        GetGroundProfPts(J)
                                    End If
                                Next
                            Else
                                For J As Integer = LineNo To LastLineNo 'get all in profile that might be affected
                                    If DnsLn(J) > 0 Then
                                        GetGroundProfPts(J)
                                    End If
                                Next
                            End If
                            UpdateLinesInputGrid()
                        End If
                        INeedSaved.ProjectFile = True
                        ' The same refresh is repeated through GetGroundProfPtsEx when SurfaceONEx
                        ' is on, but the grid is not refreshed on this path.
                        If SurfaceONEx = True Then
                            If LockJunctChk.IsChecked Then
                                GetGroundProfPtsEx(LineNo)
                                For J As Integer = LineNo + 1 To LastLineNo 'get all in profile that might be affected
                                    If DnsLn(J) = LineNo Then
                                        GetGroundProfPtsEx(J)
                                    End If
                                Next
                            Else
                                For J As Integer = LineNo To LastLineNo 'get all in profile that might be affected
                                    If DnsLn(J) > 0 Then
                                        GetGroundProfPtsEx(J)
                                    End If
                                Next
                            End If
                        End If

                        INeedSaved.ProjectFile = True
                    End If

                    ' SnapDivNo above 0 marks the new line as a diversion off line SnapDivNo.
                    ' Every IsDiversion flag from 1 to LastLineNo is cleared first, so at most one
                    ' diversion pair remains after this block.
                    If SnapDivNo > 0 Then
                        'diversion line has been created
                        DivCir.Visibility = Visibility.Hidden
                        DivLb.Visibility = Visibility.Hidden
                        For ConnectingScanIndex = 1 To LastLineNo
                            IsDiversion(ConnectingScanIndex) = False 'reset all diversions back to false
                            DivMateLine(ConnectingScanIndex) = 0
                        Next
                        'trace upstream from diversion to see if connections before reaching split point
                        CursorX = LineNo
                        Do
                            ColumnIndex = DnsLn(CursorX)
                            If ColumnIndex = SnapDivNo Then
                                'trapped error here
                                Msg = "Invalid Split. Cannot divert flows upstream."
                                MessageBox.Show(Msg, "Invalid Diversion", MessageBoxButton.OK, MessageBoxImage.Error)
                                IsDiversion(SnapDivNo) = False
                                DivMateLine(SnapDivNo) = 0
                                DivExist = False
                                Inltype(LineNo) = 0
                                Exit Do
                            ElseIf ColumnIndex = 0 Then
                                IsDiversion(SnapDivNo) = True
                                DivMateLine(SnapDivNo) = LineNo
                                DivExist = True
                                Inltype(LineNo) = 8
                                ' An accepted diversion takes SnapDivNo's end elevation, writes it
                                ' into grid row GeUpRow in UnitFormat, and zeroes DQ, Area, RC and
                                ' InTm for the new line.
                                EndElevations(LineNo) = EndElevations(SnapDivNo)
                                LinesInputGrid(GeUpRow, 0) = Format(EndElevations(LineNo), UnitFormat)
                                DQ(LineNo) = 0
                                Area(LineNo) = 0
                                RC(LineNo) = 0
                                InTm(LineNo) = 0
                                Exit Do
                            End If
                            CursorX = ColumnIndex
                        Loop
                        ' A second check rejects the split if any later line names LineNo in DnsLn
                        ' or QOutLineNo. The scan does not stop at a match, so the message shows
                        ' once for each such line.
                        For ColumnIndex = LineNo + 1 To LastLineNo
                            If DnsLn(ColumnIndex) = LineNo Or QOutLineNo(ColumnIndex) = LineNo Then
                                'trapped error here
                                Msg = "Invalid Split. Diversion Lines cannot have upstream connecting lines."
                                MessageBox.Show(Msg, "Invalid Diversion", MessageBoxButton.OK, MessageBoxImage.Error)
                                IsDiversion(SnapDivNo) = False
                                DivMateLine(SnapDivNo) = 0
                                DivExist = False
                                Inltype(LineNo) = 0
                            End If
                        Next
                        ' SnapDivNo is cleared so the next release does not repeat the diversion
                        ' checks.
                        SnapDivNo = 0
                    Else
                        ' Without a new diversion, a finished drag on a line that is some line's
                        ' DivMateLine removes that diversion and sets Inltype(LineNo) back to 0.
                        ' Only the first match is cleared.
                        If DivExist Then
                            For ConnectingScanIndex = 1 To LastLineNo
                                If IsDiversion(ConnectingScanIndex) = True Then
                                    If DivMateLine(ConnectingScanIndex) = LineNo Then
                                        IsDiversion(ConnectingScanIndex) = False
                                        DivMateLine(ConnectingScanIndex) = 0
                                        DivExist = False
                                        Inltype(LineNo) = 0
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                    StatusBarNoLines.Text = "Total Lines = " + Format(LastLineNo, "##0")
                    ' After adding a line, LineNo returns to 0 so the new line is not left
                    ' selected. After an edit, the edited line stays selected.
                    If ImAddingLines Then
                        LineNo = 0
                        UpdateLinesInputGrid()
                    End If

                ElseIf ImAddingDrainArea And DrawingDrainArea Then
                    ' Once MaxDAPts points exist, the click is refused before anything changes.
                    If DAPointCount = MaxDAPts Then
                        Msg = "Number of points cannot exceed " + MaxDAPts.ToString + "."
                        MessageBox.Show(Msg, "Draw Drainage Area", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                    INeedSaved.ProjectFile = True
                    ' The polygon for LineNo is found by name: a 'DA' prefix, with the last three
                    ' characters as the line number. Each click adds one vertex to it.
                    For Each uielement As Shapes.Polygon In Canvas1.Children.OfType(Of Shapes.Polygon)()
                        Dim myname As String
                        myname = uielement.GetValue(NameProperty)
                        If Strings.Left(myname, 2) = "DA" Then
                            CursorX = Right(myname, 3)
                            If CursorX = LineNo Then
                                DAPointCount = DAPointCount + 1
                                If DAPointCount > MaxDAPts Then DAPointCount = MaxDAPts
                                ' A pending snap point replaces the mouse position and is then
                                ' used up. A snap with X or Y exactly 0 counts as no snap, because
                                ' both must be nonzero.
                                If SnapToLine.X <> 0 And SnapToLine.Y <> 0 Then
                                    MousePoint.X = SnapToLine.X
                                    MousePoint.Y = SnapToLine.Y
                                    SnapToLine.X = 0
                                    SnapToLine.Y = 0
                                    SnapCir.Visibility = Visibility.Hidden
                                End If
                                uielement.Points.Add(New Point(MousePoint.X, MousePoint.Y)) 'new pt
                                ' The polygon is only shown from the third vertex on, when it can
                                ' enclose an area.
                                If DAPointCount > 2 Then uielement.Visibility = Visibility.Visible
                                ' Vertices are stored in world units at DrainArea(LineNo,
                                ' 1..count), and the count is kept in the X of entry 0. Area is
                                ' worked out again from these after every vertex.
                                DrainArea(LineNo, DAPointCount).X = XWorld(MousePoint.X)
                                DrainArea(LineNo, DAPointCount).Y = YWorld(MousePoint.Y)
                                DrainArea(LineNo, 0).X = DAPointCount
                                Area(LineNo) = GetDrainageArea(LineNo)
                                UpdateLinesInputGrid()
                                ' The new vertex becomes the start point and the drag deltas
                                ' reset, so the next segment is measured from here.
                                StartX = MousePoint.X
                                StartY = MousePoint.Y
                                DragDeltaX = 0
                                DragDeltaY = 0
                                Exit For
                            End If
                        End If
                    Next
                    ' Returning here skips the status-bar clearing at the end while a drainage
                    ' area is still being drawn.
                    Exit Sub
                ElseIf (ImAddingCrossing Or ImEditingCrossing) And IsDragging Then
                    IsDragging = False
                    StillCrossEditing = False
                    ' Crossing length is the straight-line distance between its end points; for
                    ' example, (0,0) to (3,4) gives 5. Below MinLineLength the crossing is marked
                    ' absent and hidden.
                    Dim tmp As Single = Math.Pow(Crossing.X2 - Crossing.X1, 2)
                    tmp = tmp + Math.Pow(Crossing.Y2 - Crossing.Y1, 2)
                    tmp = Math.Pow(tmp, 0.5)
                    If tmp < MinLineLength Then
                        Crossing.Exist = False
                        CrossLine.Visibility = Visibility.Hidden
                    Else
                        INeedSaved.ProjectFile = True
                        Crossing.Exist = True
                    End If
                    ' Editing returns to input tab 0, while adding shows tab 1. If the new
                    ' crossing was too short, add mode stays on so the user can draw it again.
                    If ImEditingCrossing Then
                        'finish the edit of the crossing
                        ImEditingCrossing = False
                        RefreshPlan()
                        SnapCir.Visibility = Visibility.Hidden
                        SetInputTabs(0)
                    Else ' Adding Crossing
                        If Crossing.Exist Then
                            ' The crossing is made: the add mode ends as a wheel turn ends it, and
                            ' the redraw shows the crossing through DrawCrossing.
                            ImAddingCrossing = False
                            Canvas1.Cursor = Cursors.Arrow
                            RefreshPlan()
                        End If
                        SetInputTabs(1)
                    End If
                ElseIf IsPanning Then
                    ' Ending a pan adds the drag, divided by the current scale, to
                    ' TotMoveX/TotMoveY, but only when BackMapOn is set and neither DXF nor XML
                    ' background is on. Example: a 100 px drag at ScaleX 2 adds 50. While a
                    ' control point is pending, the big cursor is redrawn in place of the system
                    ' cursor.
                    IsPanning = False
                    ImEditingCrossing = False
                    If BackMapOn = True And DXFBackOn = False And XMLBackOn = False Then
                        TotMoveX = TotMoveX + DragDeltaX / scale.ScaleX
                        TotMoveY = TotMoveY + DragDeltaY / scale.ScaleY
                    End If
                    RefreshPlan()
                    If ImAddingControlPt Then
                        MousePoint = Mouse.GetPosition(Canvas1)
                        Canvas1.Cursor = Cursors.None
                        DrawBigCursor(MousePoint) 'draws big cursor on canvas
                    Else
                        Canvas1.Cursor = Cursors.Arrow
                    End If
                    StatusBarNoLines.Text = "Total Lines = " + Format(LastLineNo, "##0")
                ElseIf ImMoving Then
                    ' Ending a move refreshes ground points for LineNo alone when ManholeLock is
                    ' set, or for every line otherwise, and then clears the selection.
                    ImMoving = False
                    If SurfaceON = True Then
                        If ManholeLock Then
                            GetGroundProfPts(LineNo)
                        Else
                            For J As Integer = 1 To LastLineNo
                                GetGroundProfPts(J)
                            Next
                        End If
                        UpdateLinesInputGrid()
                    End If
                    If SurfaceONEx = True Then
                        If ManholeLock Then
                            GetGroundProfPtsEx(LineNo)
                        Else
                            For J As Integer = 1 To LastLineNo
                                GetGroundProfPtsEx(J)
                            Next
                        End If
                    End If
                    LineNo = 0
                    StatusBarNoLines.Text = "Total Lines = " + Format(LastLineNo, "##0")
                    Canvas1.Cursor = Cursors.Arrow
                    RefreshPlan()

                Else
                    ' A plain click hit-tests at the last stored MousePoint and keeps the hit in
                    ' the shared result field, which the label branch above also reads.
                    IsDragging = False
                    result = VisualTreeHelper.HitTest(Canvas1, MousePoint)

                    ' A Line shape named 'Line…' selects that line from its last three characters,
                    ' and a number outside 1..Max becomes LastLineNo. The shape named 'CrossLine'
                    ' selects the crossing and puts it in edit mode.
                    If result.VisualHit.GetType = GetType(System.Windows.Shapes.Line) Then
                        Dim myname As String
                        myname = result.VisualHit.GetValue(NameProperty)
                        If myname.StartsWith("Line") Then
                            LineNo = Right(myname, 3)
                            StatusBarNoLines.Text = "Line No. = " + Format(LineNo, "##0")
                            CanvasSelectorMU(False)
                            If LineNo < 1 Or LineNo > Max Then LineNo = LastLineNo
                            HighlightDrainageArea(LineNo)
                            TabLine.IsSelected = True
                            UpdateLinesInputGrid()
                        ElseIf myname = "CrossLine" Then
                            LineNo = 0
                            CanvasSelectorMU(False)
                            StatusBarNoLines.Text = "Crossing"
                            LineNo = 0
                            ImEditingCrossing = True
                            CrossLine.Stroke = EditLineColor
                            UpdateCrossingInputGrid()
                            RefreshPlan()
                            StatusBarNoLines.Text = "Crossing Selected"
                            SetInputTabs(1)
                        End If
                    ElseIf result.VisualHit.GetType = GetType(System.Windows.Shapes.Path) Or result.VisualHit.GetType = GetType(System.Windows.Shapes.Ellipse) Or result.VisualHit.GetType = GetType(System.Windows.Shapes.Polygon) Then
                        Dim myname As String
                        myname = result.VisualHit.GetValue(NameProperty)
                        If myname.StartsWith("Jun") Or myname.StartsWith("ChWater") Or myname.StartsWith("Weir") Or myname.StartsWith("DrainArea") Then ' junction bubble or chwater
                            LineNo = Right(myname, 3)
                            StatusBarNoLines.Text = "Line No. = " + Format(LineNo, "##0")
                            CanvasSelectorMU(False)
                            If myname.StartsWith("DrainArea") And e.ClickCount = 1 Then
                                HighlightDrainageArea(LineNo)
                                TabRunoff.IsSelected = True
                            ElseIf myname.StartsWith("Jun") And e.ClickCount = 1 Then
                                HighlightDrainageArea(LineNo)
                                TabInlet.IsSelected = True
                            End If
                        End If
                        UpdateLinesInputGrid()
                    Else
                        ' Clicking empty canvas while not editing clears the selection set, the
                        ' profile/surface edit flags and LineNo.
                        If Not ImEditing Then
                            Array.Clear(SelSet, 0, MaxSelections + 1)
                            IsEditingProfile = False
                            IsEditingSurface = False
                            LeaderLabEdited = False
                            LineNo = 0
                            StatusBarNoLines.Text = "Total Lines = " + Format(LastLineNo, "##0")
                            UpdateLinesInputGrid()
                        End If
                    End If

                End If
                ' Distance readouts and the drainage-area text are cleared after every branch of
                ' this chain except drainage-area drawing, which has already returned.
                StatusBarDx.Text = ""
                StatusBarDy.Text = ""
                DrArea.Text = ""
            End If
        End If

    End Sub


End Class
