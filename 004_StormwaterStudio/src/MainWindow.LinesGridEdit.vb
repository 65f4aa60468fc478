' Applies one edited value from the single-column lines input grid to the per-line arrays of the
' network, using the edited row to choose which attribute changes. The CellEditEnded handler
' counts the selected lines in SelSet and asks before a multi-line edit. It takes an undo snapshot
' when StillGridEditing is False, then routes the row through one Select Case that updates
' geometry, section size, inverts and slope, node counts, roughness, ground elevations, starting
' grade or flow redirection. It then derives the end elevations of type 3 lines, marks results
' stale, rebuilds coordinates and ground profiles after geometry edits, redraws whichever tab is
' showing and flags the project as unsaved. ClearSavedProfiles is the confirmation step run before
' a downstream change that can renumber lines.
Option Explicit On
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports System.Windows.Controls.Primitives
Imports Microsoft.Win32
Imports System.Windows
Imports System.Math
Imports System.Windows.Threading
Imports System.Deployment.Application
Imports System.Threading

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' LineNo is the line shown in the grid, and SelSet holds the selected line numbers, with 0 in
    ''' unused slots. Several branches write every selected line but redisplay only LineNo's value.
    ''' Checks of SelSet(2) = 0 treat the edit as a single-line one.
    ''' </summary>
    Private Sub LinesInputGrid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles LinesInputGrid.CellEditEnded

        ' With no current line there is nothing to write to, so GridEditing is reset before
        ' leaving.
        If LineNo <= 0 Then GridEditing = False : Exit Sub

        Dim MultiEdit As Boolean = False
        Dim SelCount As Integer = 0
        ' Any slot above zero counts as a selected line. For example, SelSet = {5, 9, 0, …} gives
        ' SelCount 2 and brings up the Global Edit prompt.
        For CursorX = 1 To MaxSelections
            If SelSet(CursorX) > 0 Then SelCount = SelCount + 1
        Next
        If SelCount > 1 Then
            MSg = "Make this edit to " & SelCount.ToString & " selected Lines?"
            Dim Result = System.Windows.MessageBox.Show(MSg, "Global Edit", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
            ' 7 is MessageBoxResult.No. Declining blanks the cell again, as it shows for several
            ' lines, leaves the data untouched and takes no undo snapshot.
            If Result = 7 Then
                Select Case LinesInputGrid.Selection.Row
                    Case 0, 2 To 8, 11 To 17, 19, 20
                        LinesInputGrid(LinesInputGrid.Selection.Row, 0) = ""
                End Select
                Exit Sub
            End If
            ' Clearing StillGridEditing forces a fresh undo snapshot for every confirmed
            ' multi-line edit, even in the middle of a run of single-line edits.
            MultiEdit = True
            StillGridEditing = False
        End If

        ' SaveUndo runs only on the first edit while StillGridEditing is False, and the flag then
        ' suppresses further snapshots, so a run of single-line edits is captured by one snapshot.
        ' Redo is disabled because the new edit starts a new branch, and both tooltips are
        ' recorded against the current undo index urIndex.
        If StillGridEditing = False And LineNo > 0 Then
            SaveUndo()
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = "Undo Line Edit"
            ButRedo.ToolTip = "Redo Line Edit"
            undoToolTip(urIndex) = CType(ButUndo.ToolTip, String)
            redoToolTip(urIndex) = CType(ButRedo.ToolTip, String)
            StillGridEditing = True
        End If

        ' The selected row decides which line attribute was edited. Row 0 is the text ID, and rows
        ' above 1 also mark the results stale further down.
        Dim ROw As Integer = LinesInputGrid.Selection.Row

        Select Case ROw
            ' Row 0 copies the ID text to every selected line. The plan is redrawn only when IDs
            ' are shown on it and just one line is selected.
            Case 0
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then LId(SelSet(CursorX)) = CStr(LinesInputGrid(ROw, 0))
                Next
                If MenuLineIDs.IsChecked = True And SelSet(2) = 0 Then
                    GridEditing = True
                    RefreshPlan()
                    GridEditing = False
                End If
            ' Row 2 is the downstream line number. Numbers outside 0 to LastLineNo are rejected
            ' and the stored DnsLn is put back. A number above LineNo is treated as a move through
            ' MoveLines after confirmation, and any other number is stored directly in DnsLn.
            Case 2
                ConnectingScanIndex = Val(LinesInputGrid(ROw, 0))
                If ConnectingScanIndex > LastLineNo Or ConnectingScanIndex < 0 Then
                    MSg = "Line " & Format(ConnectingScanIndex, "##0") & " does not exist"
                    System.Windows.MessageBox.Show(MSg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    LinesInputGrid(ROw, 0) = Format(DnsLn(LineNo), "##0")
                    LinesInputGrid.[Select](1, 0, False)
                    Exit Sub
                ElseIf ConnectingScanIndex > LineNo Then
                    MSg = "This Move may require renumbering Lines but Line data will remain the same."
                    If LockJunctChk.IsChecked = True Then
                        MSg = MSg & vbCr & vbCr & "Lock Junctions is ON. Connecting Lines will NOT move."
                    ElseIf Not LockJunctChk.IsChecked Then
                        MSg = MSg & vbCr & vbCr & "Lock Junctions is OFF. Connecting Lines will move."
                    End If

                    Dim Result = System.Windows.MessageBox.Show(MSg, "Move Line(s)", MessageBoxButton.OKCancel, MessageBoxImage.Asterisk, MessageBoxResult.OK)
                    ' 2 is MessageBoxResult.Cancel. Cancelling restores the old downstream number
                    ' and leaves before any data changes.
                    If Result = 2 Then
                        LinesInputGrid(ROw, 0) = Format(DnsLn(LineNo), "##0")
                        LinesInputGrid.[Select](1, 0, False)
                        Exit Sub
                    End If

                    ' Saved profiles must be cleared before lines can be renumbered. Cancelling
                    ' that prompt abandons the move.
                    If Not ClearSavedProfiles("Move Line(s)") Then Exit Sub
                    MoveLines(LineNo, ConnectingScanIndex)

                Else
                    For DivLine As Integer = 1 To LastLineNo
                        If IsDiversion(DivLine) = True And DivMateLine(DivLine) = ConnectingScanIndex Then ConnectingScanIndex = DivLine : Exit For
                    Next
                    DnsLn(LineNo) = ConnectingScanIndex
                End If
                ' Without surface data, the downstream ground elevation is taken from the
                ' EndElevations value of the new downstream line.
                If SurfaceON = False Then GroundElevationDown(LineNo) = EndElevations(DnsLn(LineNo))
                If DnsLn(LineNo) > 0 Then
                    ' With ManholeLock, this line's downstream end snaps onto the downstream
                    ' line's upstream end (ReachEndXs, Ycrd), and length and bearing are
                    ' recomputed from the new ends. Otherwise the whole block is translated: the
                    ' offset is subtracted from every line from LineNo on. For example, a start X
                    ' of 100 against a target X of 80 gives DragDeltaX 20, so each line shifts 20
                    ' toward smaller X.
                    If ManholeLock Then
                        ReachStartXs(LineNo) = ReachEndXs(DnsLn(LineNo))
                        YcrdD(LineNo) = Ycrd(DnsLn(LineNo))
                        ReachLengths(LineNo) = (ReachEndXs(LineNo) - ReachStartXs(LineNo)) ^ 2
                        ReachLengths(LineNo) = ReachLengths(LineNo) + (Ycrd(LineNo) - YcrdD(LineNo)) ^ 2
                        ReachLengths(LineNo) = ReachLengths(LineNo) ^ 0.5
                        ComputeBearingAngle(LineNo, LineNo)
                    Else
                        DragDeltaX = ReachStartXs(LineNo) - ReachEndXs(DnsLn(LineNo))
                        DragDeltaY = YcrdD(LineNo) - Ycrd(DnsLn(LineNo))
                        For CursorX = LineNo To LastLineNo
                            ' The first line numbered above LineNo whose DnsLn is 0 ends the block
                            ' that moves. Lines from there on keep their coordinates.
                            If DnsLn(CursorX) = 0 And CursorX > LineNo Then Exit For
                            ReachEndXs(CursorX) = ReachEndXs(CursorX) - DragDeltaX
                            ReachStartXs(CursorX) = ReachStartXs(CursorX) - DragDeltaX
                            Ycrd(CursorX) = Ycrd(CursorX) - DragDeltaY
                            YcrdD(CursorX) = YcrdD(CursorX) - DragDeltaY
                        Next
                    End If
                End If
            ' Row 3 sets the length, clamped up to MinLineLength, and places the upstream end
            ' along the existing bearing from the fixed downstream end. For example, length 100 at
            ' bearing 60 gives X + 50 and Ycrd = YcrdD − 86.6. The upstream invert then follows
            ' the slope: InvD 100 with SLInv 0.01 gives InvU 101.
            Case 3
                ReachLengths(LineNo) = Val(LinesInputGrid(ROw, 0))
                If ReachLengths(LineNo) < MinLineLength Then ReachLengths(LineNo) = MinLineLength
                ReachEndXs(LineNo) = ReachStartXs(LineNo) + ReachLengths(LineNo) * Cos(Bearing(LineNo) * pi / 180)
                Ycrd(LineNo) = YcrdD(LineNo) + ReachLengths(LineNo) * Sin(Bearing(LineNo) * pi / 180) * -1
                InvU(LineNo) = InvD(LineNo) + ReachLengths(LineNo) * SLInv(LineNo)
            ' Row 4 is the angle relative to the downstream line, clamped to ±180. The bearing is
            ' the downstream bearing plus this angle, so 30 + (−45) gives −15. Length is kept and
            ' only the upstream end moves.
            Case 4
                If AngleLock = False Then
                    Ang(LineNo) = Val(LinesInputGrid(ROw, 0))
                    If Ang(LineNo) < -180 Then Ang(LineNo) = -180
                    If Ang(LineNo) > 180 Then Ang(LineNo) = 180
                    Bearing(LineNo) = Bearing(DnsLn(LineNo)) + Ang(LineNo)
                    ReachEndXs(LineNo) = ReachStartXs(LineNo) + ReachLengths(LineNo) * Cos(Bearing(LineNo) * pi / 180)
                    Ycrd(LineNo) = YcrdD(LineNo) + ReachLengths(LineNo) * Sin(Bearing(LineNo) * pi / 180) * -1
                Else
                    MSg = "Plan angles are currently locked"
                    System.Windows.MessageBox.Show(MSg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    LinesInputGrid.[Select](3, 0, False)
                    LinesInputGrid(4, 0) = Format(Ang(LineNo), UnitFormat)
                    Exit Sub
                End If
            ' Rows 5 and 6 set the downstream X and Y. Length becomes the straight-line distance
            ' to the unchanged upstream end (ends 3 and 4 apart give 5), and ComputeBearingAngle
            ' refreshes the bearing from the new ends.
            Case 5
                ReachStartXs(LineNo) = Val(LinesInputGrid(ROw, 0))
                ReachLengths(LineNo) = (ReachEndXs(LineNo) - ReachStartXs(LineNo)) ^ 2
                ReachLengths(LineNo) = ReachLengths(LineNo) + (Ycrd(LineNo) - YcrdD(LineNo)) ^ 2
                ReachLengths(LineNo) = ReachLengths(LineNo) ^ 0.5
                ComputeBearingAngle(LineNo, LineNo)
            Case 6
                YcrdD(LineNo) = Val(LinesInputGrid(ROw, 0))
                ReachLengths(LineNo) = (ReachEndXs(LineNo) - ReachStartXs(LineNo)) ^ 2
                ReachLengths(LineNo) = ReachLengths(LineNo) + (Ycrd(LineNo) - YcrdD(LineNo)) ^ 2
                ReachLengths(LineNo) = ReachLengths(LineNo) ^ 0.5
                ComputeBearingAngle(LineNo, LineNo)
            ' Row 7 sets the upstream X, and DragDeltaX (old minus new) is taken before the
            ' overwrite. With ManholeLock, only lines whose DnsLn is this line have their
            ' downstream X moved onto the new point, with their lengths and bearings recomputed.
            ' Otherwise the following block shifts by the same delta and keeps its lengths.
            Case 7
                DragDeltaX = ReachEndXs(LineNo) - Val(LinesInputGrid(ROw, 0))
                ReachEndXs(LineNo) = Val(LinesInputGrid(ROw, 0))
                ReachLengths(LineNo) = (ReachEndXs(LineNo) - ReachStartXs(LineNo)) ^ 2
                ReachLengths(LineNo) = ReachLengths(LineNo) + (Ycrd(LineNo) - YcrdD(LineNo)) ^ 2
                ReachLengths(LineNo) = ReachLengths(LineNo) ^ 0.5
                If ManholeLock Then
                    ComputeBearingAngle(LineNo, LineNo)
                    For CursorX = 1 To LastLineNo
                        If DnsLn(CursorX) = LineNo Then
                            ReachStartXs(CursorX) = ReachEndXs(LineNo)
                            ReachLengths(CursorX) = (ReachEndXs(CursorX) - ReachStartXs(CursorX)) ^ 2
                            ReachLengths(CursorX) = ReachLengths(CursorX) + (Ycrd(CursorX) - YcrdD(CursorX)) ^ 2
                            ReachLengths(CursorX) = ReachLengths(CursorX) ^ 0.5
                            ComputeBearingAngle(CursorX, CursorX)
                        End If
                    Next
                Else
                    ' The shift starts at LineNo + 1 because this line's own end has already been
                    ' set.
                    For CursorX = LineNo + 1 To LastLineNo
                        If DnsLn(CursorX) = 0 And CursorX > LineNo Then Exit For
                        ReachEndXs(CursorX) = ReachEndXs(CursorX) - DragDeltaX
                        ReachStartXs(CursorX) = ReachStartXs(CursorX) - DragDeltaX
                    Next
                End If
            ' Row 8 does the same for the upstream Y: lines that connect directly are re-seated
            ' under ManholeLock, otherwise the following block is shifted by DragDeltaY.
            Case 8
                DragDeltaY = Ycrd(LineNo) - Val(LinesInputGrid(ROw, 0))
                Ycrd(LineNo) = Val(LinesInputGrid(ROw, 0))
                ReachLengths(LineNo) = (ReachEndXs(LineNo) - ReachStartXs(LineNo)) ^ 2
                ReachLengths(LineNo) = ReachLengths(LineNo) + (Ycrd(LineNo) - YcrdD(LineNo)) ^ 2
                ReachLengths(LineNo) = ReachLengths(LineNo) ^ 0.5
                If ManholeLock Then
                    ComputeBearingAngle(LineNo, LineNo)
                    For CursorX = 1 To LastLineNo
                        If DnsLn(CursorX) = LineNo Then
                            YcrdD(CursorX) = Ycrd(LineNo)
                            ReachLengths(CursorX) = (ReachEndXs(CursorX) - ReachStartXs(CursorX)) ^ 2
                            ReachLengths(CursorX) = ReachLengths(CursorX) + (Ycrd(CursorX) - YcrdD(CursorX)) ^ 2
                            ReachLengths(CursorX) = ReachLengths(CursorX) ^ 0.5
                            ComputeBearingAngle(CursorX, CursorX)
                        End If
                    Next
                Else
                    For CursorX = LineNo + 1 To LastLineNo
                        If DnsLn(CursorX) = 0 And CursorX > LineNo Then Exit For
                        Ycrd(CursorX) = Ycrd(CursorX) - DragDeltaY
                        YcrdD(CursorX) = YcrdD(CursorX) - DragDeltaY
                    Next
                End If
            ' Row 11 is the rise. For types 0, 1, 2 and 4 the input is divided by InchesPerFt, so
            ' 24 with InchesPerFt 12 stores 2. A rise of zero or less resets the type to 0 and
            ' shows "Design". Other types store the raw value and show "Required" when it is not
            ' positive.
            Case 11
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        If LType(SelSet(CursorX)) <= 2 Or LType(SelSet(CursorX)) = 4 Then
                            PRise(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0)) / InchesPerFt
                            If PRise(SelSet(CursorX)) <= 0 Then
                                PRise(SelSet(CursorX)) = 0
                                LType(SelSet(CursorX)) = 0
                            End If
                            ' Type 0 keeps span equal to rise. Type 2 fills an empty span from the
                            ' rise with GetEllipSpan and, when that gives a span, moves to the
                            ' span row. Type 4 only reformats the rise.
                            If LType(SelSet(CursorX)) = 0 Then
                                PSpan(SelSet(CursorX)) = PRise(SelSet(CursorX))
                                If PRise(SelSet(CursorX)) > 0 Then
                                    LinesInputGrid(ROw, 0) = Format(PRise(SelSet(CursorX)) * InchesPerFt, "##0")
                                    LinesInputGrid(ROw + 1, 0) = Format(PSpan(SelSet(CursorX)) * InchesPerFt, "##0") ' make span match rise
                                Else
                                    LinesInputGrid(ROw, 0) = "Design"
                                    LinesInputGrid(ROw + 1, 0) = "Design"
                                    LineTypeSelector.SelectedIndex = LType(SelSet(CursorX))
                                End If
                            ElseIf LType(SelSet(CursorX)) = 2 Then
                                If PRise(SelSet(CursorX)) > 0 Then
                                    LinesInputGrid(ROw, 0) = Format(PRise(SelSet(CursorX)) * InchesPerFt, "##0")
                                    If PSpan(SelSet(CursorX)) = 0 Then
                                        LinesInputGrid(ROw + 1, 0) = Format(GetEllipSpan(PRise(SelSet(CursorX)) * InchesPerFt), "") ' span from rise for elliptical shapes
                                        PSpan(SelSet(CursorX)) = Val(LinesInputGrid(ROw + 1, 0)) / InchesPerFt
                                        If PSpan(SelSet(CursorX)) > 0 Then LinesInputGrid.[Select](ROw + 1, 0)
                                    End If
                                End If
                            ElseIf LType(SelSet(CursorX)) = 4 Then
                                If PRise(SelSet(CursorX)) > 0 Then
                                    LinesInputGrid(ROw, 0) = Format(PRise(SelSet(CursorX)) * InchesPerFt, "##0")
                                End If
                            End If
                        Else
                            PRise(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0))
                            If PRise(SelSet(CursorX)) <= 0 Then
                                PRise(SelSet(CursorX)) = 0
                                LinesInputGrid(ROw, 0) = "Required"
                            End If
                        End If
                    End If
                Next
                ' After a type 0 rise edit the cursor moves to the span row beneath.
                If LType(LineNo) = 0 Then LinesInputGrid.[Select](ROw + 1, 0)
            ' Row 12 is the span. It uses the same InchesPerFt scaling for types 0 to 2 and 4,
            ' with negatives clamped to 0. A zero type 2 span is rebuilt from the rise with
            ' GetEllipSpan. CorrectLineTypes then runs on each scaled line, and other types take
            ' the raw value.
            Case 12
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        If LType(SelSet(CursorX)) <= 2 Then
                            PSpan(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0)) / InchesPerFt
                            If PSpan(SelSet(CursorX)) < 0 Then PSpan(SelSet(CursorX)) = 0
                            If PSpan(SelSet(CursorX)) = 0 And LType(SelSet(CursorX)) = 2 Then
                                LinesInputGrid(ROw, 0) = Format(GetEllipSpan(PRise(SelSet(CursorX)) * InchesPerFt), "") ' span from rise for elliptical shapes
                                PSpan(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0)) / InchesPerFt
                            End If
                            CorrectLineTypes(SelSet(CursorX))
                        ElseIf LType(SelSet(CursorX)) = 4 Then
                            PSpan(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0)) / InchesPerFt
                            If PSpan(SelSet(CursorX)) < 0 Then PSpan(SelSet(CursorX)) = 0
                            CorrectLineTypes(SelSet(CursorX))
                        Else
                            PSpan(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0))
                            If PSpan(SelSet(CursorX)) < 0 Then PSpan(SelSet(CursorX)) = 0 : LinesInputGrid(ROw, 0) = "Required"
                        End If
                    End If
                Next
            ' The IeDnRow row is the downstream invert. In normal mode a zero clears slope and
            ' upstream invert, so all three invert and slope rows show "Design" unless the line is
            ' type 3, and the cursor jumps two rows down.
            Case IeDnRow
                If ReverseInputs = False Then
                    For CursorX = 1 To MaxSelections
                        If SelSet(CursorX) > 0 Then
                            InvD(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0))
                            If InvD(SelSet(CursorX)) = 0 And SelSet(CursorX) > 0 Then SLInv(SelSet(CursorX)) = 0 : InvU(SelSet(CursorX)) = 0
                        End If
                    Next
                    If InvD(LineNo) = 0 And LineNo > 0 And LType(LineNo) <> 3 Then
                        LinesInputGrid(IeDnRow, 0) = "Design"
                        LinesInputGrid(14, 0) = "Design"
                        LinesInputGrid(IeUpRow, 0) = "Design"
                        LinesInputGrid.[Select](ROw + 2, 0, False)
                    Else
                        LinesInputGrid(ROw, 0) = Format(InvD(LineNo), UnitFormat)
                    End If
                Else
                    For CursorX = 1 To MaxSelections
                        If SelSet(CursorX) > 0 Then
                            InvD(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0))
                            If InvU(SelSet(CursorX)) <> 0 And InvD(SelSet(CursorX)) <> 0 And ReachLengths(SelSet(CursorX)) > 0 Then
                                SLInv(SelSet(CursorX)) = (InvU(SelSet(CursorX)) - InvD(SelSet(CursorX))) / ReachLengths(SelSet(CursorX))
                                LinesInputGrid(14, 0) = Format(SLInv(SelSet(CursorX)) * 100, "0.00")
                            ElseIf InvD(SelSet(CursorX)) = 0 Then
                                InvD(SelSet(CursorX)) = InvU(SelSet(CursorX)) - ReachLengths(SelSet(CursorX)) * SLInv(SelSet(CursorX))
                            End If
                        End If
                    Next
                    If InvD(LineNo) = 0 And LineNo > 0 And LType(LineNo) <> 3 Then
                        LinesInputGrid(IeDnRow, 0) = "Design"
                        LinesInputGrid(14, 0) = "Design"
                        LinesInputGrid(IeUpRow, 0) = "Design"
                        LinesInputGrid.[Select](ROw + 2, 0, False)
                    Else
                        LinesInputGrid(ROw, 0) = Format(InvD(LineNo), UnitFormat)
                    End If
                End If
            ' Row 14 is the slope, entered in percent and stored as a fraction. ReverseInputs
            ' keeps InvU and recomputes InvD. Normal mode keeps InvD and recomputes InvU, so InvD
            ' 100, length 200 and 1.5 give InvU 103.
            Case 14
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        SLInv(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0)) / 100
                        If ReverseInputs Then
                            InvD(SelSet(CursorX)) = InvU(SelSet(CursorX)) - ReachLengths(SelSet(CursorX)) * SLInv(SelSet(CursorX))
                            LinesInputGrid(ROw, 0) = Format(SLInv(LineNo) * 100, "0.00")
                        Else
                            ' In a multi-line edit, each line's InvD is first re-seated against
                            ' the upstream invert Ue of its downstream line, matching crowns
                            ' (invert plus rise) or inverts. Equal rises add ElevDrop: InvD 98, Ue
                            ' 100 and ElevDrop 0.1 give ElevChange −2.1, so InvD becomes 100.1.
                            If MultiEdit = True Then
                                If DnsLn(SelSet(CursorX)) > 0 Then
                                    Dim Ue As Single = InvU(DnsLn(SelSet(CursorX)))
                                    If MatchCrownsRad.IsChecked Then
                                        ElevChange = InvD(SelSet(CursorX)) + PRise(SelSet(CursorX)) - Ue - PRise(DnsLn(SelSet(CursorX)))
                                    Else
                                        ElevChange = (InvD(SelSet(CursorX))) - Ue
                                    End If
                                    If PRise(SelSet(CursorX)) = PRise(DnsLn(SelSet(CursorX))) Then ElevChange = ElevChange - ElevDrop
                                    InvD(SelSet(CursorX)) = InvD(SelSet(CursorX)) - ElevChange
                                End If
                            End If
                            InvU(SelSet(CursorX)) = InvD(SelSet(CursorX)) + ReachLengths(SelSet(CursorX)) * SLInv(SelSet(CursorX))
                            LinesInputGrid(ROw, 0) = Format(SLInv(LineNo) * 100, "0.00")
                            ' A zero slope clears InvU, and the slope and upstream invert cells
                            ' show "Design" unless the line is type 3.
                            If SLInv(SelSet(CursorX)) = 0 And SelSet(CursorX) > 0 Then InvU(SelSet(CursorX)) = 0 : If LType(SelSet(CursorX)) <> 3 Then LinesInputGrid(ROw, 0) = "Design" : LinesInputGrid(IeUpRow, 0) = "Design"
                        End If
                    End If
                Next
            ' The IeUpRow row is the upstream invert. Slope is recomputed from both inverts when
            ' both are nonzero and the length is positive. A zero InvU clears the slope and shows
            ' "Design" for lines not of type 3.
            Case IeUpRow
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        InvU(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0))
                        LinesInputGrid(ROw, 0) = Format(InvU(LineNo), UnitFormat)
                        If InvU(SelSet(CursorX)) <> 0 And InvD(SelSet(CursorX)) <> 0 And ReachLengths(SelSet(CursorX)) > 0 Then
                            SLInv(SelSet(CursorX)) = (InvU(SelSet(CursorX)) - InvD(SelSet(CursorX))) / ReachLengths(SelSet(CursorX))
                            LinesInputGrid(14, 0) = Format(SLInv(SelSet(CursorX)) * 100, "0.00")
                        ElseIf InvU(SelSet(CursorX)) = 0 Then
                            SLInv(SelSet(CursorX)) = 0
                            If LType(SelSet(CursorX)) <> 3 Then LinesInputGrid(14, 0) = "Design" : LinesInputGrid(IeUpRow, 0) = "Design"
                        End If
                    End If
                Next
            ' Row 16 means different things by line type. For types 0, 1, 2 and 4 it is
            ' BaseNodeCount, clamped to 1 to 8 (0 gives 1, 12 gives 8), and the plan is redrawn
            ' for single-line edits. For type 3 it is InSx, reset to 1 when outside 0 to 10.
            Case 16
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        Select Case LType(SelSet(CursorX))
                            Case 0, 1, 2, 4
                                If SelSet(CursorX) > 0 Then
                                    BaseNodeCount(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0))
                                    If BaseNodeCount(SelSet(CursorX)) <= 0 Then BaseNodeCount(SelSet(CursorX)) = 1
                                    If BaseNodeCount(SelSet(CursorX)) > 8 Then BaseNodeCount(SelSet(CursorX)) = 8
                                End If
                                If SelSet(2) = 0 Then
                                    GridEditing = True
                                    RefreshPlan()
                                    GridEditing = False
                                End If
                            Case 3
                                If SelSet(CursorX) > 0 Then
                                    InSx(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0))
                                    If InSx(SelSet(CursorX)) < 0 Or InSx(SelSet(CursorX)) > 10 Then InSx(SelSet(CursorX)) = 1
                                End If
                        End Select
                    End If
                Next
                ' The cell is reformatted according to LineNo's own type, as a whole number or in
                ' UnitFormat.
                Select Case LType(LineNo)
                    Case 0, 1, 2, 4
                        LinesInputGrid(ROw, 0) = Format(BaseNodeCount(LineNo), "0")
                    Case 3
                        LinesInputGrid(ROw, 0) = Format(InSx(LineNo), UnitFormat)
                End Select
            ' Row 17 accepts ManningN only strictly between 0 and 1; anything else is replaced by
            ' DPipeNv. For example, 0.013 is kept and 1.5 falls back to the default.
            Case 17
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        ManningN(SelSet(CursorX)) = Val(LinesInputGrid(ROw, 0))
                        If ManningN(SelSet(CursorX)) <= 0 Or ManningN(SelSet(CursorX)) >= 1 Then ManningN(SelSet(CursorX)) = DPipeNv
                    End If
                Next
                LinesInputGrid(ROw, 0) = Format(ManningN(LineNo), "0.000")
            ' The GeDnRow row is the downstream ground elevation. A zero falls back to the
            ' EndElevations value of the downstream line.
            Case GeDnRow
                GroundElevationDown(LineNo) = Val(LinesInputGrid(ROw, 0))
                If GroundElevationDown(LineNo) = 0 Then GroundElevationDown(LineNo) = EndElevations(DnsLn(LineNo))
                LinesInputGrid(ROw, 0) = Format(GroundElevationDown(LineNo), UnitFormat)
            ' The GeUpRow row is the upstream ground elevation. It is copied as the downstream
            ' ground of every line draining into this one, except type 3 lines. When WeirOvertop
            ' is 1, the weir elevation follows it into row 23 of the inlets grid.
            Case GeUpRow
                EndElevations(LineNo) = Val(LinesInputGrid(ROw, 0))
                For ConnectingScanIndex = LineNo To LastLineNo
                    If DnsLn(ConnectingScanIndex) = LineNo And LType(ConnectingScanIndex) <> 3 Then GroundElevationDown(ConnectingScanIndex) = EndElevations(LineNo)
                Next ConnectingScanIndex
                If WeirOvertop(LineNo) = 1 Then WeirElev(LineNo) = EndElevations(LineNo) : InletsInputGrid(23, 0) = Format(WeirElev(LineNo), UnitFormat)
                LinesInputGrid(ROw, 0) = Format(EndElevations(LineNo), UnitFormat)
            ' Row 23 applies only to lines with no downstream line. It accepts Normal or Crown, in
            ' short or lower-case forms, or a number. Text with a zero or non-numeric value
            ' defaults to Normal for type 3 and Crown otherwise, and a numeric entry is stored as
            ' the typed text but shown formatted.
            Case 23
                If DnsLn(LineNo) = 0 Then
                    StartHG(LineNo) = CStr(LinesInputGrid(ROw, 0))
                    Select Case StartHG(LineNo)
                        Case "normal", "Normal", "n", "N"
                            StartHG(LineNo) = "Normal"
                            LinesInputGrid(ROw, 0) = StartHG(LineNo)
                        Case "Crown", "crown", "C", "c"
                            StartHG(LineNo) = "Crown"
                            LinesInputGrid(ROw, 0) = StartHG(LineNo)
                        Case Else
                            If Val(StartHG(LineNo)) = 0 Then
                                If LType(LineNo) = 3 Then StartHG(LineNo) = "Normal" Else StartHG(LineNo) = "Crown"
                                LinesInputGrid(ROw, 0) = StartHG(LineNo)
                            Else
                                LinesInputGrid(ROw, 0) = Format(Val(StartHG(LineNo)), UnitFormat)
                            End If
                    End Select
                Else
                    LinesInputGrid(ROw, 0) = "n/a"
                End If     ' DnsLn
            ' Row 24 redirects flow to a line numbered no higher than LineNo, with 0 shown as
            ' "Offsite". Higher numbers are refused, the cell is reset to Offsite, and the
            ' selection moves up a row.
            Case 24
                ConnectingScanIndex = Val(LinesInputGrid(ROw, 0))
                If ConnectingScanIndex > LastLineNo Then
                    MSg = "Line " & Format(ConnectingScanIndex, "##0") & " does not exist"
                    System.Windows.MessageBox.Show(MSg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    LinesInputGrid(ROw, 0) = "Offsite"
                    LinesInputGrid.[Select](ROw - 1, 0, False)
                    Exit Sub
                ElseIf ConnectingScanIndex > LineNo Then
                    MSg = "Cannot redirect flows to an upstream Line"
                    System.Windows.MessageBox.Show(MSg, "Redirect Flows", MessageBoxButton.OK)
                    LinesInputGrid(ROw, 0) = "Offsite"
                    LinesInputGrid.[Select](ROw - 1, 0, False)
                    Exit Sub
                Else
                    QOutLineNo(LineNo) = ConnectingScanIndex
                    If ConnectingScanIndex = 0 Then LinesInputGrid(ROw, 0) = "Offsite"
                    GridEditing = True
                    RefreshPlan()
                    GridEditing = False
                End If
        End Select
        ' For type 3 lines without surface data, ground elevations at both ends are invert plus
        ' rise, so InvD 100 with PRise 3 gives 103. Lines draining into it take the upstream value
        ' when InvU and PRise are positive.
        If LType(LineNo) = 3 And SurfaceON = False Then
            GroundElevationDown(LineNo) = InvD(LineNo) + PRise(LineNo)
            LinesInputGrid(GeDnRow, 0) = Format(GroundElevationDown(LineNo), UnitFormat)
            EndElevations(LineNo) = InvU(LineNo) + PRise(LineNo)
            LinesInputGrid(GeUpRow, 0) = Format(EndElevations(LineNo), UnitFormat)
            For ConnectingScanIndex = LineNo To LastLineNo
                If DnsLn(ConnectingScanIndex) = LineNo And LType(ConnectingScanIndex) <> 3 And InvU(LineNo) > 0 And PRise(LineNo) > 0 Then GroundElevationDown(ConnectingScanIndex) = EndElevations(LineNo)
            Next ConnectingScanIndex
        End If
        ' Any edit past rows 0 and 1 marks results stale. GridEditing stays True through the
        ' redraws below until it is cleared after them.
        If ROw > 1 Then
            ResultsAreCurrent = False
            UpdateResultsInputGrid()
            GridEditing = True
        End If
        ' Geometry rows 2 to 8 rebuild coordinates and ground profile points for the same set of
        ' lines the moves touched: directly connected lines under ManholeLock, otherwise the block
        ' up to the next line with DnsLn 0. The plan and grid are then refreshed, and the edited
        ' row is reselected because UpdateLinesInputGrid rewrites the grid.
        If ROw >= 2 And ROw <= 8 Then
            ComputeCoords(LineNo)
            If SurfaceON Then
                If ManholeLock Then
                    GetGroundProfPts(LineNo)
                    For Ln As Integer = LineNo + 1 To LastLineNo
                        If DnsLn(Ln) = LineNo Then GetGroundProfPts(Ln)
                    Next
                Else
                    For Ln As Integer = LineNo To LastLineNo
                        If DnsLn(Ln) = 0 And Ln > LineNo Then Exit For
                        GetGroundProfPts(Ln)
                    Next
                End If
            End If
            If SurfaceONEx Then
                If ManholeLock Then
                    GetGroundProfPtsEx(LineNo)
                    For Ln As Integer = LineNo + 1 To LastLineNo
                        If DnsLn(Ln) = LineNo Then GetGroundProfPtsEx(Ln)
                    Next
                Else
                    For Ln As Integer = LineNo To LastLineNo
                        If DnsLn(Ln) = 0 And Ln > LineNo Then Exit For
                        GetGroundProfPtsEx(Ln)
                    Next
                End If
            End If
            RefreshPlan()
            UpdateLinesInputGrid()
            LinesInputGrid.[Select](ROw, 0, False)
        End If
        ' Only the visible tab is redrawn. YTicks is reset to 0 before the profile is drawn.
        GridEditing = False
        If ProfileTab.IsSelected Then
            IsEditingProfile = False
            YTicks = 0
            DrawProfile()
        End If
        If SurfaceTab.IsSelected Then
            IsEditingSurface = False
            DrawSurface()
        End If
        If ResultsTab.IsSelected Then
            UpdateResultsGrids()
        End If
        ' On the plan tab with stale results, the plan is redrawn at most once, when any line has
        ' OutFallType 1 or 4 or is type 3; Exit For stops after the first match.
        If PlanTab.IsSelected And ResultsAreCurrent = False Then
            For OutLine As Integer = 1 To LastLineNo
                If OutFallType(OutLine) = 4 Or OutFallType(OutLine) = 1 Or LType(OutLine) = 3 Then
                    GridEditing = True
                    RefreshPlan()
                    GridEditing = False
                    Exit For
                End If
            Next
        End If
        ' Every edit that reaches the end flags the project file as needing a save.
        INeedSaved.ProjectFile = True
    End Sub

    ' Saved profiles store line selections (SelSetSaved) that renumbering would no
    ' longer match, so they are cleared. The prompt appears once, at the first
    ' saved profile found. False when the user cancels.
    Private Function ClearSavedProfiles(Title As String) As Boolean
        ' Scans the slots in order and prompts only at the first named profile. When no slot has a
        ' name it returns True without asking.
        For L As Integer = 1 To MaxSavedProfiles
            If ProfName(L) <> Nothing Then
                MSg = "This will clear your Saved Profiles." & vbCr & vbCr & "Click Ok to continue."
                Dim Result = System.Windows.MessageBox.Show(MSg, Title, MessageBoxButton.OKCancel, MessageBoxImage.Asterisk, MessageBoxResult.OK)
                ' 2 is MessageBoxResult.Cancel, which leaves every saved profile in place.
                If Result = 2 Then Return False
                ' After OK, the profile list is set up again and SelSetSaved and ProfName are
                ' reallocated empty at their existing sizes.
                SetupProfilesList()
                ReDim SelSetSaved(MaxSelections, MaxSavedProfiles)
                ReDim ProfName(MaxSavedProfiles)
                Exit For
            End If
        Next
        Return True
    End Function

End Class
