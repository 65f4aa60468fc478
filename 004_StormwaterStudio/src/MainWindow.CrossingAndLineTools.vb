Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Plan Tools"

    Private Sub ButtonAddChnl_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddChnl.Click
        ' The same drawing mode as pipes; Canvas1 gives the lines drawn in it the channel type.
        ButtonAddLine_Click(sender, e)
        If ImAddingLines Then ImAddingChannel = True
    End Sub

    Private Sub ButCrossing_Click(sender As Object, e As RoutedEventArgs) Handles ButCrossing.Click
        If ImAddingLines Or ImAddingDrainArea Then Exit Sub
        If Crossing.Exist Then
            ' One crossing per project: select it for editing instead.
            ImEditingCrossing = True
            UpdateCrossingInputGrid()
            SetInputTabs(1)
            RefreshPlan()
            Exit Sub
        End If
        SaveUndo()
        ButRedo.IsEnabled = False
        ButUndo.IsEnabled = True
        ButUndo.ToolTip = "Undo Add Crossing" : ButRedo.ToolTip = "Redo Add Crossing"
        undoToolTip(urIndex) = ButUndo.ToolTip : redoToolTip(urIndex) = ButRedo.ToolTip
        ImAddingCrossing = True
        Canvas1.Cursor = Cursors.Cross
        Canvas1.ToolTip = "Drag the crossing line"
    End Sub

    Private Sub CrossShape_DropDownClosed(sender As Object, e As EventArgs) Handles CrossShape.DropDownClosed
        If CrossShape.SelectedIndex < 0 Then Exit Sub
        Crossing.Shape = CrossShape.SelectedIndex
        INeedSaved.ProjectFile = True
        ResultsAreCurrent = False
    End Sub

    ' Rows as UpdateCrossingInputGrid writes them; rise and span are typed in inches (mm).
    Private Sub CrossInputGrid_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles CrossInputGrid.CellEditEnded
        Dim V As Double = Val(CrossInputGrid(e.Row, 0))
        Select Case e.Row
            Case 0 : Crossing.Id = CStr(CrossInputGrid(0, 0))
            Case 1 : Crossing.X1 = V
            Case 2 : Crossing.Y1 = V
            Case 3 : Crossing.Z1 = V
            Case 4 : Crossing.X2 = V
            Case 5 : Crossing.Y2 = V
            Case 6 : Crossing.Z2 = V
            Case 8 : Crossing.Ht = V / InchesPerFt
            Case 9 : Crossing.Wid = V / InchesPerFt
        End Select
        INeedSaved.ProjectFile = True
        ResultsAreCurrent = False
        UpdateCrossingInputGrid()
        RefreshPlan()
    End Sub

    ''' <summary>
    ''' Splits the selected line at its middle: the line keeps its downstream half and a new
    ''' manhole at the split, and a new line takes the upstream half with the line's junction and
    ''' the lines that drained into it. The new line takes the next number and the later lines
    ''' move up one, so every line keeps a higher number than the line it drains into.
    ''' </summary>
    Private Sub ButInsertJunct_Click(sender As Object, e As RoutedEventArgs) Handles ButInsertJunct.Click
        If LineNo <= 0 Or LType(LineNo) = 3 Then Exit Sub
        If LastLineNo >= Max Then
            Msg = If(My.Settings.IsReg, "Number of Lines cannot exceed  " & Format(Max, "##0"), "Trial verison is limited to " & Max.ToString & " Lines")
            MessageBox.Show(Msg, "Insert Junction", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        If Not ClearSavedProfiles("Insert Junction") Then Exit Sub
        SaveUndo()
        ButRedo.IsEnabled = False
        ButUndo.IsEnabled = True
        ButUndo.ToolTip = "Undo Insert Junction" : ButRedo.ToolTip = "Redo Insert Junction"
        undoToolTip(urIndex) = ButUndo.ToolTip : redoToolTip(urIndex) = ButRedo.ToolTip
        Dim L As Integer = LineNo
        Dim N As Integer = L + 1
        ' The new line starts as a copy of the whole line.
        LastLineNo += 1
        For CursorX = LastLineNo To N + 1 Step -1
            CopyLine(CursorX - 1, CursorX)
        Next
        CopyLine(L, N)
        For CursorX = 1 To LastLineNo
            If DnsLn(CursorX) > L Then DnsLn(CursorX) += 1
            If DnInl(CursorX) > L Then DnInl(CursorX) += 1
            If QOutLineNo(CursorX) > L Then QOutLineNo(CursorX) += 1
            If DivMateLine(CursorX) > L Then DivMateLine(CursorX) += 1
            If CursorX <> N And DnsLn(CursorX) = L Then DnsLn(CursorX) = N
            If CursorX <> N And DnInl(CursorX) = L Then DnInl(CursorX) = N
            If CursorX <> N And QOutLineNo(CursorX) = L Then QOutLineNo(CursorX) = N
        Next
        DnsLn(N) = L
        Dim MidX As Double = (ReachStartXs(L) + ReachEndXs(L)) * 0.5
        Dim MidY As Double = (YcrdD(L) + Ycrd(L)) * 0.5
        ReachLengths(L) = ReachLengths(L) * 0.5
        ReachLengths(N) = ReachLengths(L)
        ReachEndXs(L) = MidX : Ycrd(L) = MidY
        ReachStartXs(N) = MidX : YcrdD(N) = MidY
        EndElevations(L) = (GroundElevationDown(L) + EndElevations(N)) * 0.5
        GroundElevationDown(N) = EndElevations(L)
        If InvD(L) > 0 And InvU(L) > 0 Then
            InvU(L) = (InvD(L) + InvU(N)) * 0.5
            InvD(N) = InvU(L)
        End If
        ' The new junction at the split is a manhole with no runoff of its own.
        Inltype(L) = 0
        Area(L) = 0
        RC(L) = 0
        DrainArea(L, 0).X = 0
        SetInletDefaults(L)
        Inltype(L) = 0
        LineNo = N
        ' The numbers above L have moved, so the selection is the new line alone.
        Array.Clear(SelSet, 0, MaxSelections + 1)
        SelSet(1) = N
        ResultsAreCurrent = False
        INeedSaved.ProjectFile = True
        ' Each half takes the ground profile of its own reach.
        If SurfaceON Then UpdateTINGround()
        If SurfaceONEx Then UpdateTINGroundEx()
        RefreshPlan()
        UpdateLinesInputGrid()
        StatusBarNoLines.Text = "Total Lines = " & Format(LastLineNo, "##0")
    End Sub

    ' Copies line L's entry of every per-line array of MainMod (those sized like DnsLn) into line N.
    ' The selection lists are sized by MaxSelections, which can equal Max, and are no per-line arrays.
    Private Sub CopyLine(L As Integer, N As Integer)
        For Each F As System.Reflection.FieldInfo In GetType(MainMod).GetFields()
            Dim A As Array = TryCast(F.GetValue(Nothing), Array)
            If A Is Nothing OrElse A Is SelSet OrElse A Is LineSelections OrElse A.GetLength(0) <> DnsLn.Length Then Continue For
            If A.Rank = 1 Then
                A.SetValue(A.GetValue(L), N)
            ElseIf A.Rank = 2 Then
                For P As Integer = 0 To A.GetLength(1) - 1
                    A.SetValue(A.GetValue(L, P), N, P)
                Next
            End If
        Next
    End Sub

    Private Sub ButRenum_Click(sender As Object, e As RoutedEventArgs) Handles ButRenum.Click
        If LastLineNo < 2 OrElse Not ClearSavedProfiles("Renumber Lines") Then Exit Sub
        ' RenumbLogical takes the undo snapshot itself.
        RenumbLogical()
        ButRedo.IsEnabled = False
        ButUndo.IsEnabled = True
        ButUndo.ToolTip = "Undo Renumber Lines" : ButRedo.ToolTip = "Redo Renumber Lines"
        undoToolTip(urIndex) = ButUndo.ToolTip : redoToolTip(urIndex) = ButRedo.ToolTip
        ResultsAreCurrent = False
        INeedSaved.ProjectFile = True
        ' RenumbLogical does not move the ground profiles with the lines.
        If SurfaceON Then UpdateTINGround()
        If SurfaceONEx Then UpdateTINGroundEx()
        RefreshPlan()
        UpdateLinesInputGrid()
    End Sub

#End Region

#Region "Surface and Profile Views"

    ' Steps the surface view down the network.
    Private Sub ButSurDn_Click(sender As Object, e As RoutedEventArgs) Handles ButSurDn.Click
        If LineNo > 0 AndAlso DnsLn(LineNo) > 0 Then ShowSurfaceLine(DnsLn(LineNo)) Else Beep()
    End Sub

    ' Steps the surface view up the network, to the first line that drains into this one.
    Private Sub ButSurUp_Click(sender As Object, e As RoutedEventArgs) Handles ButSurUp.Click
        If LineNo > 0 AndAlso AnyConnectingLines(LineNo) Then ShowSurfaceLine(ConnectingScanIndex) Else Beep()
    End Sub

    Private Sub ShowSurfaceLine(L As Integer)
        LineNo = L
        SelSet(1) = LineNo
        UpdateLinesInputGrid()
        IsEditingSurface = False
        DrawSurface()
        StatusBarNoLines.Text = "Line No. = " & Format(LineNo, "##0")
    End Sub

    Private Sub BtnProfFontUp_Click(sender As Object, e As RoutedEventArgs) Handles BtnProfFontUp.Click
        SetProfFont(1)
    End Sub

    Private Sub BtnProfFontDn_Click(sender As Object, e As RoutedEventArgs) Handles BtnProfFontDn.Click
        SetProfFont(-1)
    End Sub

    ' The profile labels grow or shrink by one point a click; DrawProfile keeps the scale while editing.
    Private Sub SetProfFont(Stp As Integer)
        If Math.Abs(ProfFontScale + Stp) > 12 Then Beep() : Exit Sub
        ProfFontScale += Stp
        IsEditingProfile = True
        DrawProfile()
    End Sub

    ' The Y-tick, vertical and horizontal scale toggles choose what YTicksUp/Dn change: one at a time.
    Private Sub ProfScaleToggle_Checked(sender As Object, e As RoutedEventArgs) Handles ButProfYTicks.Checked, ButProfVScale.Checked, ButProfHScale.Checked
        For Each B As Primitives.ToggleButton In {ButProfYTicks, ButProfVScale, ButProfHScale}
            If B IsNot sender Then B.IsChecked = False
        Next
    End Sub

    Private Sub BtnResultsCustomEdit_Click(sender As Object, e As RoutedEventArgs) Handles BtnResultsCustomEdit.Click
        ReportNum = If(ReportNumber = 4, 2, 1)
        CustomCols = If(ReportNum = 2, CustomCols2, CustomCols1)
        Dim Custom As New CustomReport
        Custom.Owner = Me
        Custom.ShowDialog()
        If CustomCols > 0 Then
            Dim Title As String = "   " & CustomColName(ReportNum, CustomCols + 1, 0) & "   "
            If ReportNum = 2 Then BtnResultsCustom2.Content = Title Else BtnResultsCustom.Content = Title
        End If
        UpdateResultsGrids()
    End Sub

#End Region

End Class
