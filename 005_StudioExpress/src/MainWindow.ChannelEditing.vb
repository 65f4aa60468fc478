' Edits the channel definition selected by ChNo and keeps the screen in step with it. Shape and
' method dropdowns, input-grid edits, and clear/copy/paste commands write into per-channel arrays.
' Each change marks the channel as not calculated, zeroes its result count, and sets INeedSaved.
' UpdateChOutputGrid then shows whatever results remain, and PlotDirectorCh redraws whichever
' views are toggled on. Skipping rows in the input grid depends on SelectionChanging recording
' LastRow before SelectionChanged runs.
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the output grid from the result arrays of channel ChNo, one row per computed point,
    ''' with units and column visibility chosen by channel type and method.
    ''' </summary>
    Sub UpdateChOutputGrid()
        Dim Row As Integer
        ' When no points are computed, the grid is left empty. This is the path taken after any
        ' input change, because those handlers zero NPointsCh first.
        If NPointsCh(ChNo) <= 0 Then
            ChOutputGrid.Rows.Clear()
            Exit Sub
        End If

        ChOutputGrid.Rows.Clear()

        ' Rows are added first so that the indexed assignments below have cells to write into.
        ' Grid row r holds result index r + 1, because the arrays are 1-based.
        For SharedIndex = 1 To NPointsCh(ChNo)
            ChOutputGrid.Rows.Add(New [Row])
        Next

        If NPointsCh(ChNo) > 0 Then
            For SharedIndex = 1 To NPointsCh(ChNo)
                Row = SharedIndex - 1
                ' Points with zero or negative flow keep a blank row rather than being removed, so
                ' row positions still match result indices.
                If ChQ(ChNo, SharedIndex) > 0 Then
                    ' Method 3 is the only case that labels rows with a user flow ID.
                    If ChMethod(ChNo) = 3 Then ChOutputGrid(Row, 0) = ChUserQsID(SharedIndex, ChNo)
                    ChOutputGrid(Row, 1) = Format(ChQ(ChNo, SharedIndex), UnitFormat)
                    ' Column 2 adds the depth to the channel invert, e.g. invert 100.00 plus depth
                    ' 2.50 gives 102.50.
                    ChOutputGrid(Row, 2) = Format(ChInvEl(ChNo) + ChDepth(ChNo, SharedIndex), UnitFormat)
                    ChOutputGrid(Row, 4) = Format(ChArea(ChNo, SharedIndex), UnitFormat)
                    ChOutputGrid(Row, 5) = Format(ChVel(ChNo, SharedIndex), UnitFormat)
                    ChOutputGrid(Row, 6) = Format(ChWp(ChNo, SharedIndex), UnitFormat)

                    ' Type 4 reuses column 7 for the composite n-value at three decimals. Every
                    ' other type shows critical depth there, and the headers are rewritten on each
                    ' row to match.
                    If ChType(ChNo) = 4 Then
                        ChOutputGrid.ColumnHeaders(0, 7) = "Composite"
                        ChOutputGrid.ColumnHeaders(1, 7) = "n-value"
                        ChOutputGrid(Row, 7) = Format(ChCNV(ChNo, SharedIndex), "0.000")
                    Else
                        ChOutputGrid.ColumnHeaders(0, 7) = "Critical Depth"
                        Select Case ChType(ChNo)
                            Case 1 To 5
                                ChOutputGrid.ColumnHeaders(1, 7) = "(" & UnitFeet & ")"
                                ChOutputGrid(Row, 7) = Format(ChYc(ChNo, SharedIndex), UnitFormat)
                            ' Types 6–9 keep depths in feet but display them in inches, e.g. 1.5
                            ' ft × InchesPerFt = 18 when InchesPerFt is 12.
                            Case 6 To 9
                                ChOutputGrid.ColumnHeaders(1, 7) = "(" & UnitIn & ")"
                                ChOutputGrid(Row, 7) = Format(ChYc(ChNo, SharedIndex) * InchesPerFt, InchmmFormat)
                        End Select
                    End If

                    ' Column 9 subtracts depth from the energy grade line, so it shows the energy
                    ' value above the water surface.
                    ChOutputGrid(Row, 9) = Format(ChEGL(ChNo, SharedIndex) - ChDepth(ChNo, SharedIndex), UnitFormat)

                    Select Case ChType(ChNo)
                        Case 1, 2, 3, 4, 5
                            ChOutputGrid.ColumnHeaders(1, 3) = "(" & UnitFeet & ")"
                            ChOutputGrid(Row, 3) = Format(ChDepth(ChNo, SharedIndex), UnitFormat)
                            ChOutputGrid.Columns(8).Visible = True
                            ChOutputGrid(Row, 8) = Format(ChTopWid(ChNo, SharedIndex), UnitFormat)
                        Case 6, 7
                            ChOutputGrid.ColumnHeaders(1, 3) = "(" & UnitIn & ")"
                            ChOutputGrid(Row, 3) = Format(ChDepth(ChNo, SharedIndex) * InchesPerFt, InchmmFormat)
                            ChOutputGrid.Columns(8).Visible = True
                            ChOutputGrid(Row, 8) = Format(ChTopWid(ChNo, SharedIndex), UnitFormat)
                        ' Types 8 and 9 clear and hide the top-width column. Types 1–7 show it
                        ' again, because visibility persists between calls.
                        Case 8, 9
                            ChOutputGrid.ColumnHeaders(1, 3) = "(" & UnitIn & ")"
                            ChOutputGrid(Row, 3) = Format(ChDepth(ChNo, SharedIndex) * InchesPerFt, InchmmFormat)
                            ChOutputGrid(Row, 8) = ""
                            ChOutputGrid.Columns(8).Visible = False
                    End Select

                    ChOutputGrid.Columns(10).Visible = True
                    ChOutputGrid(Row, 10) = Format(Shear(ChNo, SharedIndex), UnitFormat)
                End If
            Next SharedIndex

            If ChMethod(ChNo) = 3 Then
                ChOutputGrid.Columns(0).Visible = True
            Else
                ChOutputGrid.Columns(0).Visible = False
            End If
            ChOutputGrid.Select(0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation before clearing the current channel. Any answer other than Yes leaves
    ''' the data unchanged.
    ''' </summary>
    Private Sub ButChClr_Click(sender As Object, e As RoutedEventArgs) Handles ButChClr.Click
        Dim Answer As Object
        Msg = "Clear data for Channel " & Format(ChNo, "#0") & "?"
        Answer = MessageBox.Show(Msg, "Delete Channel", MessageBoxButton.YesNo, MessageBoxImage.Question)

        Select Case Answer
            Case vbNo
                Exit Sub
            Case vbYes
                ClearChannel()
        End Select

    End Sub
    ''' <summary>
    ''' Menu path to the same reset, without a confirmation prompt.
    ''' </summary>
    Private Sub MenuClearChList_Click(sender As Object, e As RoutedEventArgs) Handles MenuClearChList.Click
        ClearChannel()
    End Sub

    ''' <summary>
    ''' Returns channel ChNo to an empty state: inputs are zeroed, the flow increment defaults to
    ''' 10, and all user points, user flows and results are cleared. The grids, list and plots are
    ''' then refreshed.
    ''' </summary>
    Sub ClearChannel()
        Dim n As Integer

        ChId(ChNo) = ""
        ChCurrentCalc(ChNo) = False
        NPointsCh(ChNo) = 0
        ChType(ChNo) = 0
        ChBWidth(ChNo) = 0
        SideSlopeL(ChNo) = 0
        SideSlopeR(ChNo) = 0
        ChDepthDia(ChNo) = 0
        ChSlinv(ChNo) = 0
        ChNvc(ChNo) = 0
        ChMethod(ChNo) = 0
        ChQMin(ChNo) = 0
        ChQMax(ChNo) = 0
        ChQIncr(ChNo) = 10
        ChKnownD(ChNo) = 0

        ' Station/elevation pairs and user n-values are cleared from index 0, while user flows
        ' start at 1, matching the ranges used by paste.
        n = MaxUserPts
        For SharedIndex = 0 To n
            StaEl(SharedIndex, 0, ChNo) = 0
            StaEl(SharedIndex, 1, ChNo) = 0
            ChUNvc(SharedIndex, ChNo) = 0
        Next SharedIndex

        n = MaxUserQs
        For SharedIndex = 1 To n
            ChUserQsID(SharedIndex, ChNo) = ""
            ChUserQs(SharedIndex, ChNo) = 0
        Next SharedIndex

        ChInvEl(ChNo) = 0
        CompNV(ChNo) = 0

        n = MaxPts
        For SharedIndex = 0 To n
            ChQ(ChNo, SharedIndex) = 0
            ChDepth(ChNo, SharedIndex) = 0
            ChArea(ChNo, SharedIndex) = 0
            ChVel(ChNo, SharedIndex) = 0
            ChWp(ChNo, SharedIndex) = 0
            ChYc(ChNo, SharedIndex) = 0
            ChTopWid(ChNo, SharedIndex) = 0
            ChCNV(ChNo, SharedIndex) = 0
            ChEGL(ChNo, SharedIndex) = 0
            Shear(ChNo, SharedIndex) = 0
        Next SharedIndex

        ' NPointsCh is already zero here, so UpdateChOutputGrid clears the output grid.
        INeedSaved = True
        UpdateChInputGrid()
        UpdateChOutputGrid()
        UpdateChList()
        PlotDirectorCh()
    End Sub

    ''' <summary>
    ''' Copy only records the source channel number; data is read from it when Paste runs.
    ''' </summary>
    Private Sub MenuCopyChList_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyChList.Click
        If Me.IsLoaded = False Then
            Exit Sub
        End If
        CopyChNo = ChNo
        MenuPasteChList.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Overwrites the current channel's inputs with those of the copied channel, then zeroes the
    ''' current channel's results so it must be recalculated.
    ''' </summary>
    Private Sub MenuPasteChList_Click(sender As Object, e As RoutedEventArgs) Handles MenuPasteChList.Click
        Dim n As Integer

        ' Pasting is ignored if no channel was copied (CopyChNo 0), if the number is out of range,
        ' or if the target is the source itself.
        If CopyChNo >= 1 And CopyChNo <= Max And CopyChNo <> ChNo Then
            ChId(ChNo) = ChId(CopyChNo)
            ChType(ChNo) = ChType(CopyChNo)
            ChBWidth(ChNo) = ChBWidth(CopyChNo)
            SideSlopeL(ChNo) = SideSlopeL(CopyChNo)
            SideSlopeR(ChNo) = SideSlopeR(CopyChNo)
            ChDepthDia(ChNo) = ChDepthDia(CopyChNo)
            ChSlinv(ChNo) = ChSlinv(CopyChNo)
            ChNvc(ChNo) = ChNvc(CopyChNo)
            ChMethod(ChNo) = ChMethod(CopyChNo)
            ChQMin(ChNo) = ChQMin(CopyChNo)
            ChQMax(ChNo) = ChQMax(CopyChNo)
            ChQIncr(ChNo) = ChQIncr(CopyChNo)
            ChKnownD(ChNo) = ChKnownD(CopyChNo)

            n = MaxUserQs
            For SharedIndex = 1 To n
                ChUserQsID(SharedIndex, ChNo) = ChUserQsID(SharedIndex, CopyChNo)
                ChUserQs(SharedIndex, ChNo) = ChUserQs(SharedIndex, CopyChNo)
            Next SharedIndex
            n = MaxUserPts
            For SharedIndex = 0 To n
                StaEl(SharedIndex, 0, ChNo) = StaEl(SharedIndex, 0, CopyChNo)
                StaEl(SharedIndex, 1, ChNo) = StaEl(SharedIndex, 1, CopyChNo)
                ChUNvc(SharedIndex, ChNo) = ChUNvc(SharedIndex, CopyChNo)
            Next SharedIndex
            ChInvEl(ChNo) = ChInvEl(CopyChNo)

            ChCurrentCalc(ChNo) = False
            NPointsCh(ChNo) = 0
            n = MaxPts
            For SharedIndex = 0 To n
                ChQ(ChNo, SharedIndex) = 0
                ChDepth(ChNo, SharedIndex) = 0
                ChArea(ChNo, SharedIndex) = 0
                ChVel(ChNo, SharedIndex) = 0
                ChWp(ChNo, SharedIndex) = 0
                ChYc(ChNo, SharedIndex) = 0
                ChTopWid(ChNo, SharedIndex) = 0
                ChCNV(ChNo, SharedIndex) = 0
                ChEGL(ChNo, SharedIndex) = 0
                Shear(ChNo, SharedIndex) = 0
            Next SharedIndex

            UpdateChInputGrid()
            UpdateChOutputGrid()
            UpdateChList()
            PlotDirectorCh()
            ' Paste is one-shot: the menu is disabled and CopyChNo reset, so a new Copy is needed
            ' before pasting again.
            MenuPasteChList.IsEnabled = False
            CopyChNo = 0
            INeedSaved = True
        End If
    End Sub
    ''' <summary>
    ''' Stores the chosen method index. For method 2 it first forces the known depth into a valid
    ''' range, then invalidates results.
    ''' </summary>
    Private Sub ChMethodcmb_DropDownClosed(sender As Object, e As EventArgs) Handles ChMethodcmb.DropDownClosed
        ChMethod(ChNo) = ChMethodcmb.SelectedIndex

        If ChMethod(ChNo) = 2 Then
            Select Case ChType(ChNo)
                Case 1, 2, 3, 4, 5
                    ' Known depth must lie in (0, full depth]. Anything else becomes the full
                    ' depth.
                    If ChKnownD(ChNo) > ChDepthDia(ChNo) Or ChKnownD(ChNo) <= 0 Then ChKnownD(ChNo) = ChDepthDia(ChNo)
                Case 6, 7, 8, 9
                    ' For types 6–9, ChDepthDia is entered in inches, so it is divided by
                    ' InchesPerFt. For example, 24 in with InchesPerFt 12 caps the known depth at
                    ' 2 ft.
                    If ChKnownD(ChNo) > ChDepthDia(ChNo) / InchesPerFt Or ChKnownD(ChNo) <= 0 Then ChKnownD(ChNo) = ChDepthDia(ChNo) / InchesPerFt
            End Select
        End If

        ChCurrentCalc(ChNo) = False
        INeedSaved = True
        UpdateChInputGrid()
        ' NPointsCh is zeroed after the input grid refresh and before the output grid refresh, so
        ' the output grid empties.
        NPointsCh(ChNo) = 0
        UpdateChOutputGrid()
        PlotDirectorCh()
        UpdateChList()
        ' Focus moves to row 12, whose meaning depends on the method (see CellEditEnded).
        ChInputGrid.Select(12, 0, False)
    End Sub

    ''' <summary>
    ''' Changing shape zeroes the dimensions the new shape does not use and discards results and
    ''' station/elevation points. Focus then moves to the first dimension row for that shape.
    ''' </summary>
    Private Sub ChShape_DropDownClosed(sender As Object, e As EventArgs) Handles ChShape.DropDownClosed

        ' Reselecting the current shape returns early, so existing data survives.
        If ChType(ChNo) = ChShape.SelectedIndex Then
            Exit Sub
        End If

        ChType(ChNo) = ChShape.SelectedIndex

        ' Types 1 and 5–9 take no side slopes; types 3 and 4 take no bottom width.
        Select Case ChType(ChNo)
            Case 1, 5, 6, 7, 8, 9
                SideSlopeL(ChNo) = 0
                SideSlopeR(ChNo) = 0
            Case 3, 4
                ChBWidth(ChNo) = 0
        End Select

        ChCurrentCalc(ChNo) = False
        UpdateChInputGrid()
        NPointsCh(ChNo) = 0
        UpdateChOutputGrid()

        ' Clearing starts at index 1 here, so entry 0 is kept, unlike ClearChannel.
        For SharedIndex = 1 To MaxUserPts
            StaEl(SharedIndex, 0, ChNo) = 0
            StaEl(SharedIndex, 1, ChNo) = 0
        Next

        PlotDirectorCh()
        UpdateChList()

        ' In CellEditEnded, row 3 is bottom width, row 4 left side slope and row 6 depth or
        ' diameter.
        Select Case ChType(ChNo)
            Case 1, 5
                ChInputGrid.Select(3, 0, False)
            Case 2
                ChInputGrid.Select(3, 0, False)
            Case 3
                ChInputGrid.Select(4, 0, False)
            Case 4
                ChInputGrid.Select(3, 0, False)
            Case 6
                ChInputGrid.Select(6, 0, False)
            Case 7, 8, 9
                ChInputGrid.Select(3, 0, False)
        End Select
    End Sub
    ''' <summary>
    ''' Copies the edited input-grid value into the channel arrays, choosing the field by row. It
    ''' then invalidates results, recomputes coordinates and replots.
    ''' </summary>
    Private Sub ChInputGrid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles ChInputGrid.CellEditEnded
        ' The shape rules from ChShape_DropDownClosed are applied again, so edits cannot leave
        ' unused dimensions nonzero.
        Select Case ChType(ChNo)
            Case 1, 5, 6, 7, 8, 9
                SideSlopeL(ChNo) = 0
                SideSlopeR(ChNo) = 0
            Case 3, 4
                ChBWidth(ChNo) = 0
        End Select

        ' The edited row is taken from the selection's top row, so this relies on the selection
        ' still being on the edited cell.
        Dim C1 As Integer = ChInputGrid.Selection.TopRow

        Select Case C1
            Case 0
                ChId(ChNo) = ChInputGrid(C1, 0)
                UpdateChList()
            Case 2
                'do nothing
            Case 3
                ChBWidth(ChNo) = Val(ChInputGrid(C1, 0))
                ' A blank or zero bottom width under method index 1 is shown as "Design it" in the
                ' cell; the stored value stays at or below zero.
                If ChBWidth(ChNo) <= 0 And ChMethodcmb.SelectedIndex = 1 Then ChInputGrid(C1, 0) = "Design it"
            Case 4
                SideSlopeL(ChNo) = Val(ChInputGrid(C1, 0))
                If SideSlopeL(ChNo) < 0 Then
                    Msg = "Side Slope must be >= 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    ' On invalid input, a message is shown and the selection moves up one row; the
                    ' entered value remains stored.
                    ChInputGrid.Select(C1 - 1, 0, False)
                End If
                'added to set an automatic slope
                If ChInputGrid(C1 + 1, 0) = "" Then
                    ' The right slope is filled in only while its cell is blank, so a later edit
                    ' of row 5 can still set a different value.
                    SideSlopeR(ChNo) = SideSlopeL(ChNo)
                    ChInputGrid(C1 + 1, 0) = ChInputGrid(C1, 0)
                End If
            Case 5
                SideSlopeR(ChNo) = Val(ChInputGrid(C1, 0))
                If SideSlopeR(ChNo) < 0 Then
                    Msg = "Side Slope must be >= 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    ChInputGrid.Select(C1 - 1, 0, False)
                End If
            Case 6
                ChDepthDia(ChNo) = Val(ChInputGrid(C1, 0))
                ' Type 6 is the only type that may leave depth/diameter at zero for design under
                ' method index 1. Every other type requires a positive value.
                If ChType(ChNo) = 6 Then
                    If ChDepthDia(ChNo) <= 0 And ChMethodcmb.SelectedIndex = 1 Then ChInputGrid(C1, 0) = "Design it"
                Else
                    If ChDepthDia(ChNo) <= 0 Then
                        Msg = "Total Depth or Rise must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                        ChInputGrid.Select(C1 - 1, 0, False)
                    End If
                End If
            Case 7
                ChInvEl(ChNo) = Val(ChInputGrid(C1, 0))
                ' Invert elevations with an absolute value above 10000 are rejected with a
                ' message.
                If Math.Abs(ChInvEl(ChNo)) > 10000 Then
                    Msg = "Invalid invert elevation"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    ChInputGrid.Select(C1 - 1, 0, False)
                End If

            Case 8
                ' Without the IsReg setting, the slope is fixed at 0.5 regardless of what was
                ' typed, and an asterisk marks it in the cell.
                If Not My.Settings.IsReg Then
                    ChSlinv(ChNo) = 0.5
                    ChInputGrid(C1, 0) = Format(ChSlinv(ChNo), UnitFormat) & "*"
                Else
                    ChSlinv(ChNo) = Val(ChInputGrid(C1, 0))
                    If ChSlinv(ChNo) <= 0 Then
                        Msg = "Slope must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                        ChInputGrid.Select(C1 - 1, 0, False)
                    End If
                End If

            Case 9
                ChNvc(ChNo) = Val(ChInputGrid(C1, 0))
                ' The n-value must lie strictly between 0 and 1, except for type 4, which uses
                ' composite n-values.
                If (ChNvc(ChNo) <= 0 Or ChNvc(ChNo) >= 1) And ChType(ChNo) <> 4 Then
                    Msg = "Invalid n-value"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    ChInputGrid.Select(C1 - 1, 0, False)
                End If
            Case 12
                ' Row 12 holds a different quantity per method: a point count (0), a single flow
                ' (1), a known depth (2), or nothing handled here (3).
                Select Case ChMethod(ChNo)
                    Case 0
                        ChQIncr(ChNo) = Val(ChInputGrid(C1, 0))
                        ' The point count is capped at MaxPts. Values below 1, including text that
                        ' Val reads as 0, fall back to 10.
                        If ChQIncr(ChNo) > MaxPts Then ChQIncr(ChNo) = MaxPts
                        If ChQIncr(ChNo) < 1 Then ChQIncr(ChNo) = 10
                        NPointsCh(ChNo) = ChQIncr(ChNo)
                    Case 1
                        ChQMin(ChNo) = Val(ChInputGrid(C1, 0))
                        ChQMax(ChNo) = ChQMin(ChNo)
                        ' A flow of 0 means "use the current hydrograph's peak" when one exists.
                        ' The cell then shows the peak with the hydrograph number.
                        If ChQMin(ChNo) = 0 And Qpk(HyNo) > 0 Then
                            ChQMax(ChNo) = Qpk(HyNo)
                            ChQMin(ChNo) = Qpk(HyNo)
                            ChInputGrid(C1, 0) = Format(ChQMin(ChNo), UnitFormat) & " - Hydrograph " & HyNo.ToString
                        End If
                        NPointsCh(ChNo) = 1
                    Case 2
                        NPointsCh(ChNo) = 1

                        ChKnownD(ChNo) = Val(ChInputGrid(C1, 0))
                        Select Case ChType(ChNo)
                            Case 1, 2, 3, 4, 5
                                If ChKnownD(ChNo) > ChDepthDia(ChNo) Or ChKnownD(ChNo) <= 0 Then
                                    ChKnownD(ChNo) = ChDepthDia(ChNo)
                                    ChInputGrid(C1, 0) = Format(ChKnownD(ChNo), UnitFormat)
                                End If
                            Case 6, 7, 8, 9
                                ' Same clamp as the method dropdown: for types 6–9, full depth is
                                ' the inch value divided by InchesPerFt.
                                If ChKnownD(ChNo) > ChDepthDia(ChNo) / InchesPerFt Or ChKnownD(ChNo) <= 0 Then
                                    ChKnownD(ChNo) = ChDepthDia(ChNo) / InchesPerFt
                                    ChInputGrid(C1, 0) = Format(ChKnownD(ChNo), UnitFormat)
                                End If
                        End Select
                    Case 3
                        ' values assigned somewhere else
                End Select
        End Select

        ' Any edit invalidates results. The point count is zeroed here even after row 12 set it,
        ' so the output grid clears.
        ChCurrentCalc(ChNo) = False
        INeedSaved = True
        NPointsCh(ChNo) = 0
        UpdateChOutputGrid()
        ' Channel coordinates are recomputed before plotting, so the section view reflects the new
        ' dimensions.
        Channel.ComputeChCoords()
        PlotDirectorCh()

    End Sub

    ''' <summary>
    ''' Rows 1 and 10 are never left selected. The selection jumps past them in the direction of
    ''' travel, using LastRow.
    ''' </summary>
    Private Sub ChInputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles ChInputGrid.SelectionChanged
        Dim C1 As Integer = ChInputGrid.Selection.TopRow
        If C1 = 1 Or C1 = 10 Then
            Select Case C1
                ' Arriving from a row above (e.g. 0 → 1) continues down to 2. Arriving from below
                ' (e.g. 2 → 1) goes back to 0.
                Case Is > LastRow
                    ChInputGrid.Select(C1 + 1, 0)
                    C1 = C1 + 1
                Case Else
                    ChInputGrid.Select(C1 - 1, 0)
                    C1 = C1 - 1
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Records the row being left before the change completes. SelectionChanged reads it to tell
    ''' the direction of movement.
    ''' </summary>
    Private Sub ChInputGrid_SelectionChanging(sender As Object, e As CellRangeEventArgs) Handles ChInputGrid.SelectionChanging
        LastRow = ChInputGrid.Selection.TopRow
    End Sub

    ''' <summary>
    ''' Draws the cross-section and/or rating plot according to the toggle buttons. Both, one or
    ''' neither may be drawn; "= True" treats an unset toggle as off.
    ''' </summary>
    Sub PlotDirectorCh()
        If BtnChSection.IsChecked = True Then PlotChSec()
        If BtnChRating.IsChecked = True Then PlotChRating()
    End Sub
End Class
