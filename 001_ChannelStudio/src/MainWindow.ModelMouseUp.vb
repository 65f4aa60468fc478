Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Shapes
Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Handles a mouse release on the plan canvas by checking mode flags in a fixed order. Most
    ''' branches end with Exit Sub, so an earlier block takes priority over a later one; for
    ''' example, placing a control point is handled before panning is ended.
    ''' </summary>
    Private Sub Canvas1_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Canvas1.MouseUp

        ' The canvas tooltip is cleared on every release, whatever mode is active.
        Canvas1.ToolTip = Nothing

        ' Georeference Background Map
        If ImAddingControlPt = True And BackMapOn = True And IsPanning = False Then
            ' The flag is cleared first, so further releases do not add more control points until
            ' the mode is armed again.
            ImAddingControlPt = False
            Canvas1.Cursor = System.Windows.Input.Cursors.Arrow
            ' An index of 0 is treated as the first point, so the first placement goes into slot
            ' 1.
            If ControlPtIndex = 0 Then ControlPtIndex = 1
            MousePoint = System.Windows.Input.Mouse.GetPosition(Canvas1)
            ' The release position is converted from canvas pixels to world coordinates through
            ' XWorld and YWorld before it is stored.
            MousePtX(ControlPtIndex) = XWorld(MousePoint.X)
            MousePtY(ControlPtIndex) = YWorld(MousePoint.Y)
            ' ShowDialog blocks until the ControlPoint window closes, so the Select below reads
            ' ControlPtIndex only after the dialog is done with it.
            Dim MyDialogBox = New ControlPoint
            MyDialogBox.ShowDialog()
            DrawingExtents()
            RefreshPlan()
            ' 0 ends quietly, 1 asks for the second point, and 2 runs GeoreferenceMap. Any other
            ' value falls through to the checks below.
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

        ' Mouse left button released. Act depending on what is happening at the time
        ' Add a new cross-section line to centerline
        If My.Settings.IsReg = False And ImAddingSections = True And TotSec >= 6 Then
            ' When unregistered with 6 or more sections, adding is refused: the add mode is turned
            ' off and the NewChSec preview line is hidden.
            Msg = "Trial Version cannot exceed 6 sections."
            MessageBox.Show(Msg, "Trial Version Limit", MessageBoxButton.OK, MessageBoxImage.Information)
            ImAddingSections = False
            NewChSec.Visibility = Visibility.Hidden
            RefreshPlan()
            Exit Sub
        End If

        ' The cursor goes back to a cross while a control point is still pending, so the user can
        ' still click to place it.
        If IsPanning = True Then
            IsPanning = False
            If ImAddingControlPt = True Then
                Canvas1.Cursor = System.Windows.Input.Cursors.Cross
            Else
                Canvas1.Cursor = System.Windows.Input.Cursors.Arrow
            End If
            If BackMapOn = True And DXFBackOn = False Then
                ' Dividing the drag offsets by the scale factors turns them into unscaled units
                ' before they are added to the running offset. This runs only for a raster
                ' background, not a DXF background.
                TotMoveX = TotMoveX + Dx / scale.ScaleX
                TotMoveY = TotMoveY + Dy / scale.ScaleY
            End If
        End If

        If ImAddingSections = True Then
            ' While no sections exist, a section whose station is beyond ChRlc(1) is rejected and
            ' the add mode stays on.
            If TotSec = 0 And SecSta > ChRlc(1) Then
                Msg = "Reach No. 1 must contain at least one cross-section."
                MessageBox.Show(Msg, "Model Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If
            ' Place the new section in order in the data
            Dim AddedNewSection As Boolean = False
            ' Sections are kept in ascending RiverSta order. The first existing section with a
            ' larger station gives the index Z, InsertSection(Z) is called, and the new data is
            ' written at Z.
            For Z = 1 To TotSec
                If SecSta < RiverSta(Z) Then
                    AddedNewSection = True
                    InsertSection(Z)
                    ' The three canvas points become the section's T (X2,Y2), B (X1,Y1) and C
                    ' (X3,Y3) endpoints. The SCL coordinates are copied from slot 0.
                    XcrdST(Z) = XWorld(X2)
                    YcrdST(Z) = YWorld(Y2)
                    XcrdSCL(Z) = XcrdSCL(0)
                    YcrdSCL(Z) = YcrdSCL(0)
                    XcrdSB(Z) = XWorld(X1)
                    YcrdSB(Z) = YWorld(Y1)
                    XcrdSC(Z) = XWorld(X3)
                    YcrdSC(Z) = YWorld(Y3)
                    RiverSta(Z) = SecSta
                    ' Example: the previous station is 100, the new one is 150, and the next is
                    ' 300 with BrWid(Z+1) = 20. Then RlCh(Z) = 50, and RlCh(Z+1) = 300 - 150 - 10
                    ' = 140, raised to MinReachLen if smaller.
                    RlCh(Z) = SecSta - RiverSta(Z - 1)
                    RlLOB(Z) = RlCh(Z)
                    RlROB(Z) = RlCh(Z)
                    ' The following section now has the new section as its upstream neighbour, so
                    ' its reach lengths are recomputed from SecSta.
                    RlCh(Z + 1) = RiverSta(Z + 1) - SecSta - BrWid(Z + 1) * 0.5
                    If RlCh(Z + 1) < MinReachLen Then RlCh(Z + 1) = MinReachLen
                    RlLOB(Z + 1) = RlCh(Z + 1)
                    RlROB(Z + 1) = RlCh(Z + 1)
                    SectionType(Z) = SecType
                    NewChSec.Visibility = Visibility.Hidden

                    ' Only channel sections take a ground profile from the surface. Bridge,
                    ' culvert and weir sections copy the upstream section's geometry instead.
                    If SurfaceON = True Then
                        If SectionType(Z) = "Channel" Then GetGroundProfPts(Z, False)
                    End If
                    If SectionType(Z) = "Bridge" Or SectionType(Z) = "Culvert" Or SectionType(Z) = "Weir" Then
                        CopyUpstreamSection(Z)
                    End If
                    ' On insertion, the three ChFlow values are copied from the upstream section
                    ' for every section type. On the append path below, this copy happens only for
                    ' structures.
                    For X = 1 To 3
                        ChFlow(X, Z) = ChFlow(X, Z - 1)
                    Next

                    ' Exit For limits each release to one insertion.
                    RefreshPlan()
                    Exit For
                End If
            Next Z
            ' Control reaches the append path when no existing section has a larger station. This
            ' includes TotSec = 0, where the loop body never runs.
            If AddedNewSection = True Then Exit Sub
            TotSec = TotSec + 1
            XcrdST(TotSec) = XWorld(X2)
            YcrdST(TotSec) = YWorld(Y2)
            XcrdSCL(TotSec) = XcrdSCL(0)
            YcrdSCL(TotSec) = YcrdSCL(0)
            XcrdSB(TotSec) = XWorld(X1)
            YcrdSB(TotSec) = YWorld(Y1)
            XcrdSC(TotSec) = XWorld(X3)
            YcrdSC(TotSec) = YWorld(Y3)
            RiverSta(TotSec) = SecSta
            ' Half the previous section's BrWid is subtracted. Example: previous at 200 with BrWid
            ' 30, new at 260, gives 260 - 200 - 15 = 45, raised to MinReachLen if smaller.
            RlCh(TotSec) = SecSta - RiverSta(TotSec - 1) - BrWid(TotSec - 1) * 0.5
            If RlCh(TotSec) < MinReachLen Then RlCh(TotSec) = MinReachLen
            RlLOB(TotSec) = RlCh(TotSec)
            RlROB(TotSec) = RlCh(TotSec)
            SectionType(TotSec) = SecType
            If SurfaceON = True Then
                If SectionType(TotSec) = "Channel" Then GetGroundProfPts(TotSec, False)
            End If
            If SectionType(TotSec) = "Bridge" Or SectionType(TotSec) = "Culvert" Or SectionType(TotSec) = "Weir" Then
                CopyUpstreamSection(TotSec)
                ' On the append path, flows are copied only for bridge, culvert and weir sections.
                For X = 1 To 3
                    ChFlow(X, TotSec) = ChFlow(X, TotSec - 1)
                Next
            End If
            NewChSec.Visibility = Visibility.Hidden
            RefreshPlan()
            Exit Sub
        End If

        ' Edit a cross-section by moving it back and forth along centerline
        If ImEditingSection = True And IsDragging = True Then
            ' The dragged section's ground profile is sampled again at its position on release.
            IsDragging = False
            If SurfaceON = True Then
                If SectionType(SecNo) = "Channel" Then GetGroundProfPts(SecNo, False)
            End If
            RefreshPlan()
            Exit Sub
        End If

        ' Edit an existing text box
        If ImEditingText = True And SelectedLabelNo > 0 Then

            ' remove old empty textblock
            For Each blk As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                ' User labels end in a two-character number. The TextBlock of the label being
                ' edited is removed so the new TextBox stands in its place.
                Dim elName As String = blk.GetValue(FrameworkElement.NameProperty)
                If elName.StartsWith("User") Then
                    X = CInt(Right(elName, 2))
                    If X = SelectedLabelNo Then
                        Canvas1.Children.Remove(blk)
                        Exit For
                    End If
                End If
            Next

            ' The TextBox is named "NewTb", which the text-box-adding branch below searches for.
            ' It is placed at the label's canvas position and given the label's colour, font and
            ' size. AcceptsReturn False keeps it to one line.
            Tb = New TextBox()
            Tb.Text = MyLabel(SelectedLabelNo).Text
            Tb.Name = "NewTb"
            Tb.ToolTip = "Press [Esc] when done"
            Tb.Foreground = MyLabel(SelectedLabelNo).FColor
            Tb.FontFamily = MyLabel(SelectedLabelNo).FName
            Tb.FontSize = MyLabel(SelectedLabelNo).FSize
            StartX = XCanvas(MyLabel(SelectedLabelNo).X)
            StartY = YCanvas(MyLabel(SelectedLabelNo).Y)
            Tb.AcceptsReturn = False
            Tb.AcceptsTab = True
            Tb.BorderThickness = New Thickness(2)
            Tb.SetValue(Canvas.LeftProperty, StartX)
            Tb.SetValue(Canvas.TopProperty, StartY)
            Canvas1.Children.Add(Tb)

            ' This branch has no Exit Sub, so execution continues into the checks below.
            FontSizecmb.Text = SelectedFontSize.ToString
            FontNamecmb.Text = SelectedFontName
            FontColorcmb.Text = SelectedFontColor

        End If

        ' dragging mouse to define text box
        If ImAddingTextBox = True And IsDragging = True Then
            ' Dragging out a new box switches to text-entry mode and gives keyboard focus to the
            ' TextBox named "NewTb".
            IsDragging = False
            ImAddingTextBox = False
            ImAddingText = True
            For Each box As TextBox In Canvas1.Children.OfType(Of TextBox)()
                Dim elName As String = box.GetValue(FrameworkElement.NameProperty)
                If elName = "NewTb" Then
                    box.Focus()
                    Exit For
                End If
            Next
            Canvas1.Cursor = System.Windows.Input.Cursors.Arrow
            Exit Sub
        End If

        ' if dragging mouse to move label
        If ImMovingText = True Then
            ImMovingText = False
            ' SetUndoRedo runs before the coordinates change.
            SetUndoRedo("Move Label", True)
            ' Subtracting the grab offset keeps the label at the same position relative to the
            ' pointer as when it was picked up. The result is then converted to world units.
            MyLabel(LabelNo).X = XWorld(MousePoint.X - OffsetX)
            MyLabel(LabelNo).Y = YWorld(MousePoint.Y - OffsetY)
            LabelNo = 0
            SelectedLabelNo = 0
            Exit Sub
        End If

        ' If clicked on a text box: change FontColor to selection color, you may then delete text or change its font
        If LabelNo > 0 And e.ClickCount = 1 Then
            ' Every user label is first reset to its own FColor. Val returns 0 for a non-numeric
            ' suffix, so such names fail the X > 0 test; a name ending in "07" gives label 7.
            For Each blk As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                Dim elName As String = blk.GetValue(FrameworkElement.NameProperty)
                Dim X = CInt(Val(Right(elName, 2)))
                If X > 0 And X <= MaxLabels And elName.StartsWith("UserLab") Then blk.Foreground = MyLabel(X).FColor
            Next
            SelectedLabelNo = LabelNo
            ImMovingText = False
            LabelNo = 0
            ' result holds the earlier hit-test result here, since this handler assigns it only
            ' further down. That hit element is recoloured with EditLineColor to mark the
            ' selection.
            result.VisualHit.SetValue(Control.ForegroundProperty, EditLineColor)
            Exit Sub
        End If

        ' if clicked on a curve control point
        If LbIndex > 0 Then
            ' Clicking a curve control point clears the label selection and restores label
            ' colours, then continues with the checks below.
            SelectedLabelNo = 0
            For Each blk As TextBlock In Canvas1.Children.OfType(Of TextBlock)()
                Dim elName As String = blk.GetValue(FrameworkElement.NameProperty)
                Dim X = CInt(Val(Right(elName, 2)))
                If X > 0 And X <= MaxLabels And elName.StartsWith("UserLab") Then blk.Foreground = MyLabel(X).FColor
            Next
        End If

        If ImAddingReach = True Or ImEditingReach = True Then
            If IsDragging = True Then
                ' A newly added reach shorter than MinChannelLength is cancelled. Its Path, named
                ' with a three-digit reach number, is removed and TotRch is decremented.
                IsDragging = False
                If Rlc(RchNo) < MinChannelLength And ImAddingReach = True Then
                    ' cancel this reach
                    For Each P As Path In Canvas1.Children.OfType(Of Path)()
                        Dim elName As String = P.GetValue(FrameworkElement.NameProperty)
                        If elName.StartsWith("Reach") Then
                            X = CInt(Right(elName, 3))
                            If X = RchNo Then
                                Canvas1.Children.Remove(P)
                                TotRch = TotRch - 1
                                Exit For
                            End If
                        End If
                    Next
                Else
                    ' Otherwise, junctions are added for a new reach and INeedSaved is set.
                    If ImAddingReach = True Then AddReachJunctions(RchNo)
                    INeedSaved = True
                End If
                If ImAddingReach = True Then
                    ' A reach with a downstream reach (DnsRn > 0) gets a computed bearing unless
                    ' Shift is held. Otherwise it keeps its own bearing with a zero angle.
                    If DnsRn(RchNo) > 0 And My.Computer.Keyboard.ShiftKeyDown = False Then
                        ComputePTBearingAngle(RchNo)
                    Else
                        BearingRPt(RchNo) = BearingR(RchNo)
                        AngRPt(RchNo) = 0.0#
                    End If
                    RchNo = 0
                    UpdateReachInputGrid()
                End If
                Exit Sub
            End If
        End If

        ' mouse up anywhere else, de-select reach or section
        IsDragging = False
        ' All other releases fall through to selection: the current reach and section are cleared
        ' before hit-testing MousePoint.
        RchNo = 0
        SecNo = 0

        ' Select a Reach
        result = VisualTreeHelper.HitTest(Canvas1, MousePoint)
        ' Reach and section Paths are told apart by name prefix, and the number is read from the
        ' last three characters.
        If result.VisualHit.GetType() = GetType(Path) Then
            Dim hitName As String = result.VisualHit.GetValue(FrameworkElement.NameProperty)
            If Strings.Left(hitName, 5) = "Reach" Then
                RchNo = CInt(Right(hitName, 3))
                StatusBarReachL.Text = ""
                StatusBarSecNo.Text = "Reach No. = " + Format(RchNo, "0")
                StatusBarSecL.Text = ""
                UpdateReachInputGrid()
                ' The editing flag is raised only while RefreshPlan runs, then restored, so the
                ' editing mode is not left on afterwards.
                If ImEditingReach = False Then
                    ImEditingReach = True
                    RefreshPlan()
                    ImEditingReach = False
                Else
                    RefreshPlan()
                End If
                Exit Sub
            End If

            If Strings.Left(hitName, 7) = "Section" Then
                SecNo = CInt(Right(hitName, 3))
                If ImEditingSection = False Then
                    ImEditingSection = True
                    RefreshPlan()
                    ImEditingSection = False
                    SetupSectionInputGrid()
                Else
                    RefreshPlan()
                End If
                Exit Sub
            End If
        ElseIf result.VisualHit.GetType() = GetType(TextBlock) Then
            ' select a Section
            Dim hitName As String = result.VisualHit.GetValue(FrameworkElement.NameProperty)
            ' A section can also be selected by clicking its TextBlock, with the same three-digit
            ' name suffix.
            If Strings.Left(hitName, 7) = "Section" Then
                SecNo = CInt(Right(hitName, 3))
                If ImEditingSection = False Then
                    ImEditingSection = True
                    RefreshPlan()
                    ImEditingSection = False
                    SetupSectionInputGrid()
                Else
                    RefreshPlan()
                End If
            End If
        ElseIf result.VisualHit.GetType() = GetType(Ellipse) Then
            Dim hitName As String = result.VisualHit.GetValue(FrameworkElement.NameProperty)
            ' A reach junction ellipse named "RJ..." sets RchNo without redrawing.
            If Strings.Left(hitName, 2) = "RJ" Then RchNo = CInt(Right(hitName, 3))
            Exit Sub
        Else
            ' A release on anything else clears both selections and refreshes the plan, the
            ' section grid, the section list and the reach grid.
            RchNo = 0
            SecNo = 0
            RefreshPlan()
            SetupSectionInputGrid()
            UpdateSecList()
            UpdateReachInputGrid()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Gives section Z the channel geometry, roughness and profile of the section upstream.
    ''' </summary>
    Private Sub CopyUpstreamSection(ByVal Z As Integer)
        ' Z must be at least 1 so that Z - 1 is a valid index. Station, type, coordinates, reach
        ' lengths and flows are not touched here; callers set those. All MaxSecPts points are
        ' copied in both StaEl planes, 0 and 1, whether or not they are in use.
        ChType(Z) = ChType(Z - 1)
        CLSta(Z) = CLSta(Z - 1)
        ChBWidth(Z) = ChBWidth(Z - 1)
        SideSlopeL(Z) = SideSlopeL(Z - 1)
        SideSlopeR(Z) = SideSlopeR(Z - 1)
        ChDepth(Z) = ChDepth(Z - 1)
        NvCh(Z) = NvCh(Z - 1)
        NvLOB(Z) = NvLOB(Z - 1)
        NvROB(Z) = NvROB(Z - 1)
        BStaL(Z) = BStaL(Z - 1)
        BStaR(Z) = BStaR(Z - 1)
        For X = 1 To MaxSecPts
            StaEl(X, 0, Z) = StaEl(X, 0, Z - 1)
            StaEl(X, 1, Z) = StaEl(X, 1, Z - 1)
        Next
        ChInvEl(Z) = ChInvEl(Z - 1)
    End Sub

End Class
