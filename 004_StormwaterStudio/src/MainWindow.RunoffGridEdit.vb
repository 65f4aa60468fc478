' Handles editing in the main window's lines, runoff and inlets input grids. The lines grid steers
' its selection past header rows, and prefills invert elevations from the downstream line, the
' upstream line or the reach slope before it starts editing. The runoff grid writes a confirmed
' edit into every line held in SelSet, saving one undo snapshot per editing run, and then
' refreshes whichever views are showing. The lines grid's SelectionChanging stores the previous
' row in LastRow before SelectionChanged runs, and SelectionChanged reads LastRow to tell whether
' the user is moving up or down.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class MainWindow
    Inherits Window

#Region "Edit Lines, Runoff, Inlets Input and LocalSubcatchment Grids"

    Private Sub LinesInputGrid_SelectionChanged(ByVal sender As Object, e As CellRangeEventArgs) Handles LinesInputGrid.SelectionChanged
        ' Exiting here stops the prefill and StartEditing logic from running again while
        ' UpdateSection moves the selection itself.
        If EditingSection Then Exit Sub 'this selection changed is the result of the UpdateSection method
        Dim Cr As Integer = LinesInputGrid.Selection.TopRow
        ' A line with a downstream line may not go past row 21, so the selection is pulled back to
        ' row 21. For a canal the limit is row 17 instead.
        If Cr >= 22 And DnsLn(LineNo) > 0 Then
            Cr = 21
            LinesInputGrid.Select(Cr, 0)
            SetLineHelpImage(Cr)
        ElseIf LType(LineNo) = 3 And Cr > 17 And DnsLn(LineNo) > 0 Then
            Cr = 17
            LinesInputGrid.Select(Cr, 0)
            SetLineHelpImage(Cr)
        Else
            ' Rows 1, 9, 18 and 22 are skipped in the direction of travel. LastRow holds the row
            ' from before this change, so coming from row 8 onto row 9 moves on to 10, and coming
            ' from row 10 onto row 9 moves back to 8.
            If Cr = 1 Or Cr = 9 Or Cr = 18 Or Cr = 22 Then  'these lines are always skipped because they are headers
                Select Case Cr
                    Case Is > LastRow  'moving down the grid
                        LinesInputGrid.Select(Cr + 1, 0)
                        Cr = Cr + 1
                    Case Else
                        LinesInputGrid.Select(Cr - 1, 0)
                        Cr = Cr - 1
                End Select
            ElseIf Cr = 19 And DnsLn(LineNo) > 0 And Cr <= LastRow Then  'this line is second of Ground Eleation, since there are four heading lines, but only two fixed heading (the other two will show Required or Design)
                LinesInputGrid.Select(Cr - 2, 0)
                Cr = Cr - 2
            End If
            ' The prefills below run only when SelSet has no second entry, so a multiple selection
            ' never gets a value written in for one line.
            If SelSet(2) = 0 Then 'default is no Multiple Selection in Effect, otherwise this would impact all "selected" lines
                Select Case Cr
                    Case IeDnRow
                        ' The prefill runs only when the cell is empty or zero, so a value the
                        ' user typed is kept. In reverse-input mode the value is instead computed
                        ' from the upstream invert.
                        If Val(LinesInputGrid(Cr, 0)) = 0 And Not ReverseInputs Then
                            If LType(LineNo) = 3 Then 'Canal
                                LinesInputGrid(Cr, 0) = Format(InvU(DnsLn(LineNo)), UnitFormat)
                            Else  'all others
                                Dim DnDel As Single = 0
                                ' ElevDrop is added only when both lines are closed sections (rise
                                ' > 0) of equal rise. Otherwise DnDel stays 0.
                                If PRise(LineNo) > 0 And PRise(DnsLn(LineNo)) > 0 Then                      'both are closed, pick IE based on selected option
                                    If PRise(LineNo) = PRise(DnsLn(LineNo)) Then DnDel = ElevDrop        'OK to drop
                                End If
                                If MatchCrownsRad.IsChecked = True Then
                                    If PRise(LineNo) > 0 And PRise(DnsLn(LineNo)) > 0 Then
                                        ' Crowns are aligned so that this invert plus this rise
                                        ' equals the downstream invert plus its rise. For example,
                                        ' a downstream invert of 100 with rise 3 and this rise 2
                                        ' gives 101, with no drop because the rises differ.
                                        Dim CrownElev As Single = InvU(DnsLn(LineNo)) + PRise(DnsLn(LineNo)) - _
                                            PRise(LineNo) + DnDel 'maintain the elevation drop if box sizes identical
                                        LinesInputGrid(Cr, 0) = Format(CrownElev, UnitFormat)
                                    Else
                                        LinesInputGrid(Cr, 0) = Format(InvU(DnsLn(LineNo)) + DnDel, UnitFormat)
                                    End If
                                ElseIf MatchCrownsRad.IsChecked = False Then 'match inverts
                                    LinesInputGrid(Cr, 0) = Format(InvU(DnsLn(LineNo)) + DnDel, UnitFormat)
                                End If
                            End If
                        ElseIf ReverseInputs Then
                            If SLInv(LineNo) <> 0 Then
                                ' The downstream invert is the upstream invert minus length times
                                ' slope. For example, 105 - 100 * 0.01 = 104. This overwrites
                                ' whatever the cell holds, and a zero slope leaves the cell as it
                                ' is.
                                LinesInputGrid(Cr, 0) = Format(InvU(LineNo) - ReachLengths(LineNo) * SLInv(LineNo), UnitFormat)
                            End If
                        End If
                        Me.LinesInputGrid.StartEditing(True)
                        'startedit now here so IsEditing flag is updated
                    Case 14
                        Me.LinesInputGrid.StartEditing(True)
                    Case IeUpRow
                        If Not ReverseInputs Then
                            ' With a zero slope, Exit Select leaves the cell unchanged and does
                            ' not start editing. SetLineHelpImage below still runs.
                            If SLInv(LineNo) = 0 Then
                                Exit Select
                            Else
                                ' The upstream invert is the downstream invert plus length times
                                ' slope. For example, 104 + 100 * 0.01 = 105.
                                LinesInputGrid(Cr, 0) = Format(InvD(LineNo) + ReachLengths(LineNo) * SLInv(LineNo), UnitFormat)
                            End If
                            Me.LinesInputGrid.StartEditing(True)
                            'startedit now here so IsEditing flag is updated
                        Else
                            If Val(LinesInputGrid(Cr, 0)) = 0 Then
                                Dim X As Integer = 0
                                ' This takes the first higher-numbered line whose downstream line
                                ' is this one. If none is found, the loop leaves X at LastLineNo +
                                ' 1, which the check below uses to skip the prefill.
                                For X = LineNo + 1 To LastLineNo           'Find line >LineNo that drains to Lineno
                                    If DnsLn(X) = LineNo Then Exit For
                                Next X
                                If X <= LastLineNo Then
                                    If LType(LineNo) = 3 Then 'Canal
                                        LinesInputGrid(Cr, 0) = Format(InvD(X), UnitFormat)
                                    Else
                                        Dim Del As Single = 0
                                        If PRise(LineNo) > 0 And PRise(X) > 0 Then                          'both are closed, pick IE based on selected option
                                            If PRise(LineNo) = PRise(X) Then Del = ElevDrop        'OK to drop
                                        End If
                                        If MatchCrownsRad.IsChecked = True Then
                                            If PRise(LineNo) > 0 And PRise(X) > 0 Then
                                                ' This is the mirror of the downstream case, with
                                                ' the drop subtracted. For example, an upstream
                                                ' invert of 100 with rise 2 and this rise 3 gives
                                                ' 99, so both crowns sit at 102.
                                                Dim OutIEle As Single = InvD(X) + PRise(X) - PRise(LineNo) - Del 'maintain the elevation drop if box sizes identical
                                                LinesInputGrid(Cr, 0) = Format(OutIEle, UnitFormat)
                                            Else
                                                LinesInputGrid(Cr, 0) = Format(InvD(X) - Del, UnitFormat)  'OK, N/A
                                            End If
                                        ElseIf MatchCrownsRad.IsChecked = False Then 'Match inverts
                                            LinesInputGrid(Cr, 0) = Format(InvD(X) - Del, UnitFormat)
                                        End If
                                    End If
                                End If
                            End If
                            Me.LinesInputGrid.StartEditing(True)
                            'startedit now here so IsEditing flag is updated
                        End If
                    Case GeDnRow
                        ' When the downstream line is not a canal, the downstream ground elevation
                        ' is not needed. A zero value is labelled and the cursor moves on to the
                        ' upstream ground elevation row.
                        If DnsLn(LineNo) > 0 And LType(DnsLn(LineNo)) <> 3 Then
                            If GroundElevationDown(LineNo) = 0 Then LinesInputGrid(GeDnRow, 0) = "Not required"
                            LinesInputGrid.Select(GeUpRow, 0)
                            Cr = GeUpRow
                        End If
                End Select
                SetLineHelpImage(Cr)
            End If
        End If
    End Sub

    Private Sub LinesInputGrid_SelectionChanging(sender As Object, e As CellRangeEventArgs) Handles LinesInputGrid.SelectionChanging
        ' This runs before SelectionChanged and records the row being left, which the
        ' header-skipping logic uses to tell the direction of travel.
        LastRow = LinesInputGrid.Selection.TopRow
    End Sub

    ''' <summary>
    ''' Editing is cancelled for cells holding a hosted control or a Boolean, so only plain text
    ''' values open an editor.
    ''' </summary>
    Private Sub RunoffInputGrid_BeginningEdit(ByVal sender As Object, ByVal e As CellEditEventArgs) Handles RunoffInputGrid.BeginningEdit
        ' Retrieve the element that the control to be hosted will be parented to
        Dim ctrl As Control = TryCast(RunoffInputGrid(e.Row, e.Column), Control)

        If Not IsNothing(ctrl) Then e.Cancel = True
        ' Retrieve the value that the control will be host
        If TypeOf RunoffInputGrid(e.Row, e.Column) Is Boolean Then e.Cancel = True

    End Sub
    Private Sub RunoffInputGrid_CellEditEnded(ByVal sender As Object, ByVal e As CellEditEventArgs) Handles RunoffInputGrid.CellEditEnded

        ' This counts the non-zero entries in SelSet. The prompt names SelSet(1) and the entry at
        ' position NoOfSelections, so it reads correctly only when the filled entries come first.
        Dim NoOfSelections As Integer = 0
        For CursorX = 1 To MaxSelections   'count multiple selections
            If SelSet(CursorX) > 0 Then NoOfSelections = NoOfSelections + 1
        Next CursorX

        If NoOfSelections > 1 Then
            Msg = "Make this edit to Lines " & SelSet(1).ToString & " through " & SelSet(NoOfSelections).ToString & "?"
            Dim Tal As Object = MessageBox.Show(Msg, "Global Edit", MessageBoxButton.YesNo,
                                      MessageBoxImage.Question, MessageBoxResult.No)
            ' Declining blanks the cell again, as it shows for several lines, and returns before
            ' any undo snapshot is saved or any data is changed.
            If Tal = MessageBoxResult.No Then
                Select Case RunoffInputGrid.Selection.TopRow
                    Case 1, 2, 3, 4, 6
                        RunoffInputGrid(RunoffInputGrid.Selection.TopRow, 0) = ""
                End Select
                Exit Sub
            End If
            ' Confirming a global edit clears StillGridEditing, so the block below always saves a
            ' fresh undo snapshot for it.
            StillGridEditing = False
        End If

        ' Only the first edit in a run saves an undo snapshot and records tooltips at urIndex.
        ' Later edits skip this until StillGridEditing is cleared again.
        If StillGridEditing = False Then    'first edit for this multiplt set or single selection
            SaveUndo()
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = "Undo Line Edit"
            ButRedo.ToolTip = "Redo Line Edit"
            undoToolTip(urIndex) = ButUndo.ToolTip
            redoToolTip(urIndex) = ButRedo.ToolTip
            StillGridEditing = True
        End If

        ' The typed value is copied to every selected line, then the cell is refilled from the
        ' current line's stored value, so a clamped input shows its clamped result. Val reads only
        ' the leading number, so text gives 0.
        Select Case RunoffInputGrid.Selection.TopRow
            Case 1
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then RnId(SelSet(CursorX)) = CType(RunoffInputGrid(1, 0), String)
                Next CursorX
            Case 2
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then DQ(SelSet(CursorX)) = CSng(Val(RunoffInputGrid(2, 0)))
                Next CursorX
                RunoffInputGrid(2, 0) = Format(DQ(LineNo), UnitFormat)
            Case 3
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        Area(SelSet(CursorX)) = CSng(Val(RunoffInputGrid(3, 0)))
                        ' Negative areas are stored as 0.
                        If Area(SelSet(CursorX)) < 0 Then Area(SelSet(CursorX)) = 0
                    End If
                Next CursorX
                RunoffInputGrid(3, 0) = Format(Area(LineNo), "0.000")
            Case 4
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        RC(SelSet(CursorX)) = CSng(Val(RunoffInputGrid(4, 0)))
                        ' A coefficient outside 0 to 1 is stored as 0. For example, 1.2 is saved
                        ' and shown as "0.00".
                        If RC(SelSet(CursorX)) < 0 Or RC(SelSet(CursorX)) > 1 Then RC(SelSet(CursorX)) = 0 '"Invalid value"
                    End If
                Next CursorX
                RunoffInputGrid(4, 0) = Format(RC(LineNo), "0.00")
            Case 6
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        ' Typing a time marks the method as "User". Values below MinTc are raised
                        ' to MinTc.
                        TcMethod(SelSet(CursorX)) = "User"
                        InTm(SelSet(CursorX)) = CSng(Val(RunoffInputGrid(6, 0)))
                        If InTm(SelSet(CursorX)) < MinTc Then InTm(SelSet(CursorX)) = MinTc
                    End If
                Next CursorX
                RunoffInputGrid(6, 0) = Format(InTm(LineNo), "0.0")
            Case Else
        End Select

        ' If results were current and any canal exists, the plan is redrawn once while the plan
        ' tab is visible. ResultsAreCurrent is cleared first so the redraw sees stale results.
        If ResultsAreCurrent = True Then
            For I = 1 To LastLineNo
                If LType(I) = 3 And PlanTab.IsSelected Then
                    ResultsAreCurrent = False
                    ' GridEditing is set around each RefreshPlan call and cleared straight after
                    ' it.
                    GridEditing = True
                    RefreshPlan()
                    GridEditing = False
                    Exit For
                End If
            Next I
        End If

        ' Any runoff edit makes results stale, and then only the views on the selected tabs are
        ' redrawn. The project is always flagged as needing to be saved.
        ResultsAreCurrent = False
        If SurfaceTab.IsSelected Then
            IsEditingSurface = False
            DrawSurface()
        End If
        If ResultsTab.IsSelected Then UpdateResultsGrids()

        If MenuShowDrainage.IsChecked = True And PlanTab.IsSelected = True Then
            GridEditing = True
            RefreshPlan()
            GridEditing = False
        End If
        INeedSaved.ProjectFile = True
    End Sub
    Private Sub RunoffInputGrid_SelectionChanged(ByVal sender As Object, ByVal e As CellRangeEventArgs) Handles RunoffInputGrid.SelectionChanged
        Dim R As Integer = RunoffInputGrid.Selection.TopRow
        ' Row 0 is the header, so a selection there is moved to row 1.
        If R = 0 Then RunoffInputGrid.Select(1, 0)

        ' Column 1 is not selectable, so the selection returns to column 0 of the same row.
        If RunoffInputGrid.Selection.LeftColumn = 1 Then
            RunoffInputGrid.Select(R, 0)
        End If
    End Sub

    ''' <summary>
    ''' This keeps the rise, span and line type of line Xx consistent and writes the rise and span
    ''' into grid rows 11 and 12, converted by InchesPerFt and shown with no decimals. Line types
    ''' other than 0, 1, 2 and 4 are left unchanged.
    ''' </summary>
    Public Sub CorrectLineTypes(ByVal Xx As Integer)
        Select Case LType(Xx)
            Case 0 'Design section
                ' A type-0 section always has its span set equal to its rise. A zero rise shows
                ' "Design" in both rows.
                PSpan(Xx) = PRise(Xx)
                If PRise(Xx) > 0 Then
                    LinesInputGrid(11, 0) = Format(PRise(Xx) * InchesPerFt, "##0")
                    LinesInputGrid(12, 0) = Format(PSpan(Xx) * InchesPerFt, "##0")
                Else
                    LinesInputGrid(11, 0) = "Design"
                    LinesInputGrid(12, 0) = "Design"
                    LineTypeSelector.SelectedIndex = LType(Xx)
                End If
            Case 1, 2, 4
                ' A type 1, 2 or 4 line with no positive rise is reset to type 0 with zero rise
                ' and span. The span check below then also shows "Design".
                If PRise(Xx) <= 0 Then 'Undefined section
                    LType(Xx) = 0
                    LineTypeSelector.SelectedIndex = LType(Xx)
                    PSpan(Xx) = 0
                    PRise(Xx) = 0
                    LinesInputGrid(11, 0) = "Design"
                    LinesInputGrid(12, 0) = "Design"
                Else
                    LinesInputGrid(11, 0) = Format(PRise(Xx) * InchesPerFt, "##0")
                End If
                If PSpan(Xx) > 0 Then
                    LinesInputGrid(12, 0) = Format(PSpan(Xx) * InchesPerFt, "##0")
                Else
                    ' With no span, types 2 and 4 show "Required", while the other types show
                    ' "Design".
                    If LType(Xx) = 2 Or LType(Xx) = 4 Then
                        LinesInputGrid(12, 0) = "Required"
                    Else
                        LinesInputGrid(12, 0) = "Design"
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' This applies the same cancellation rule as the runoff grid: cells holding a hosted control
    ''' or a Boolean never open an editor.
    ''' </summary>
    Private Sub InletsInputGrid_BeginningEdit(ByVal sender As Object, ByVal e As CellEditEventArgs) Handles InletsInputGrid.BeginningEdit
        ' Retrieve the element that the control to be hosted will be parented to
        Dim ctrl As Control = TryCast(InletsInputGrid(e.Row, e.Column), Control)

        If Not IsNothing(ctrl) Then e.Cancel = True
        ' Retrieve the value that the control will be host
        If TypeOf InletsInputGrid(e.Row, e.Column) Is Boolean Then e.Cancel = True

    End Sub

#End Region

End Class
