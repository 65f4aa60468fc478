' Handles edits to the inlet input grid and the inlet-type combo on the line tab. A cell edit
' writes its value into a per-line array for every line listed in SelSet. It then clamps the value
' or replaces it with a default, and redisplays only the current line, LineNo. A first edit calls
' SaveUndo and sets StillGridEditing, so later edits skip the snapshot while that flag stays True.
' SelectionChanging records the row being left in LastRow, which SelectionChanged uses to step
' over certain rows in the direction of travel. A type change writes Inltype, resets the current
' line's dimensions on single-line edits, and calls SetupInletGroupRows to collapse grid groups to
' match the type.
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports System.Windows.Ink
Imports System.Windows.Interop
Imports Microsoft.Win32
Imports System.Deployment.Application

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Line Tab"
    'Input Grid 

    Private Sub InletsInputGrid_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles InletsInputGrid.CellEditEnded
        'Update Input arrays with new data from the cell
        Dim LineEdited As Boolean = False
        Dim Count As Integer = 0
        Dim I As Integer

        ' R is an Object so the MessageBoxResult can be compared with vbNo; both hold 7 for No.
        Dim R As Object
        For CursorX = 1 To MaxSelections
            If SelSet(CursorX) > 0 Then
                Count += 1
            End If
        Next
        If Count > 1 Then
            Msg = "Make this edit to Lines " & SelSet(1).ToString & " through " & SelSet(Count).ToString & "?"
            ' The default button is No, so pressing Enter declines the global edit.
            R = MessageBox.Show(Msg, "Global Edit", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
            If R = vbNo Then
                ' Declining blanks the cell again, as it shows for several lines.
                Select Case InletsInputGrid.Selection.TopRow
                    Case 0, 5, 6, 8, 9, 10, 12, 14 To 19
                        InletsInputGrid(InletsInputGrid.Selection.TopRow, 0) = ""
                End Select
                Exit Sub
            Else
                ' Clearing StillGridEditing after a confirmed multi-line edit forces the undo
                ' block below to run, so each confirmed global edit gets its own SaveUndo call.
                StillGridEditing = False
            End If
        End If

        ' Save for Undo/Redo
        If StillGridEditing = False And LineNo > 0 Then
            ' Runs only when StillGridEditing is False and LineNo is above 0; setting the flag
            ' True at the end makes later cell edits skip this block until the flag is cleared
            ' again.
            SaveUndo()
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = "Undo Line Edit"
            ButRedo.ToolTip = "Redo Line Edit"
            ' The current tooltips are kept in undoToolTip and redoToolTip at slot urIndex,
            ' alongside the index used for this undo step.
            undoToolTip(urIndex) = ButUndo.ToolTip
            redoToolTip(urIndex) = ButRedo.ToolTip
            StillGridEditing = True
        End If

        ' The edited row is taken from the selection's top row; column 0 is the only column read
        ' or written.
        I = InletsInputGrid.Selection.TopRow

        ' Most cases write Val of the cell into the array for every selected line, then reformat
        ' the cell from LineNo only. Val gives 0 for non-numeric text, so typing "abc" falls into
        ' the zero or default branch.
        Select Case I
            Case 0  'Inlet ID
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        ' The ID is stored as the cell's text with no parsing, for every selected
                        ' line.
                        InLid(SelSet(CursorX)) = InletsInputGrid(I, 0)
                    End If
                Next
                ' The plan is redrawn only when IDs are shown on it and just one line is selected
                ' (SelSet(2) = 0); GridEditing is held True only for the duration of RefreshPlan.
                If MenuInletIDs.IsChecked = True And SelSet(2) = 0 Then
                    GridEditing = True
                    RefreshPlan()
                    GridEditing = False
                End If

            Case 5 'Inlet Length
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        InL(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        ' Negative lengths are clamped to 0 per selected line; entering -3 stores
                        ' 0 and the cell then shows "Design".
                        If InL(SelSet(CursorX)) < 0 Then InL(SelSet(CursorX)) = 0
                    End If
                Next
                ' A length of zero or less is stored as 0 and shown as
                ' "Design" instead of a number.
                If InL(LineNo) <= 0 Then
                    InL(LineNo) = 0
                    InletsInputGrid(5, 0) = "Design"
                Else
                    InletsInputGrid(5, 0) = Format(InL(LineNo), UnitFormat)
                End If

            Case 6 'Throat Height
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        InTh(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        ' Zero or negative throat height becomes DThroatHt, not 0, so this row
                        ' never shows "Design".
                        If InTh(SelSet(CursorX)) <= 0 Then InTh(SelSet(CursorX)) = DThroatHt
                    End If
                Next
                InletsInputGrid(6, 0) = Format(InTh(LineNo), InchmmFormat)

            Case 8 'Grate Area
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        GArea(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        If GArea(SelSet(CursorX)) < 0 Then GArea(SelSet(CursorX)) = 0
                    End If
                Next
                ' Only an exact 0 shows "Design"; negative input was already clamped to 0, so
                ' entering -2 also shows "Design".
                If GArea(LineNo) = 0 Then
                    InletsInputGrid(8, 0) = "Design"
                Else
                    InletsInputGrid(8, 0) = Format(GArea(LineNo), UnitFormat)
                End If

            Case 9  'GtW
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        GtW(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        ' Grate width has no "Design" state: zero or less becomes DGrateWidth,
                        ' unlike grate length below, which keeps 0.
                        If GtW(SelSet(CursorX)) <= 0 Then GtW(SelSet(CursorX)) = DGrateWidth
                    End If
                Next
                InletsInputGrid(9, 0) = Format(GtW(LineNo), UnitFormat)

            Case 10 'GtL
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        GtL(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        If GtL(SelSet(CursorX)) < 0 Then GtL(SelSet(CursorX)) = 0
                    End If
                Next
                If GtL(LineNo) = 0 Then
                    InletsInputGrid(10, 0) = "Design"
                Else
                    InletsInputGrid(10, 0) = Format(GtL(LineNo), UnitFormat)
                End If

            Case 12 'Inlet Capacity
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        InlCap(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        ' Capacity follows the same rule as grate area: negative is clamped to 0
                        ' and 0 is displayed as "Design".
                        If InlCap(SelSet(CursorX)) < 0 Then InlCap(SelSet(CursorX)) = 0
                    End If
                Next
                If InlCap(LineNo) = 0 Then
                    InletsInputGrid(12, 0) = "Design"
                Else
                    InletsInputGrid(12, 0) = Format(InlCap(LineNo), UnitFormat)
                End If

            Case 14 'Sx
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        InSx(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        If InSx(SelSet(CursorX)) <= 0 Then InSx(SelSet(CursorX)) = DefaultSx
                        ' For types 4 and 5, Sw is kept equal to Sx per selected line; the block
                        ' after the loop repeats this for LineNo and refreshes row 15 so both
                        ' cells agree.
                        If Inltype(SelSet(CursorX)) = 4 Or Inltype(SelSet(CursorX)) = 5 Then InSw(SelSet(CursorX)) = InSx(SelSet(CursorX))
                    End If
                Next
                ' Slopes are shown to four decimals regardless of UnitFormat.
                InletsInputGrid(14, 0) = Format(InSx(LineNo), "0.0000")
                If Inltype(LineNo) = 4 Or Inltype(LineNo) = 5 Then
                    InSw(LineNo) = InSx(LineNo)
                    InletsInputGrid(15, 0) = Format(InSw(LineNo), "0.0000")
                End If

            Case 15 'Sw
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        InSw(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        ' The DefaultSw fallback applies only to types 4 and 5; for other types a
                        ' zero or negative Sw is stored as typed.
                        If InSw(SelSet(CursorX)) <= 0 And (Inltype(SelSet(CursorX)) = 4 Or Inltype(SelSet(CursorX)) = 5) Then InSw(SelSet(CursorX)) = DefaultSw
                        If Inltype(SelSet(CursorX)) = 4 Or Inltype(SelSet(CursorX)) = 5 Then InSx(SelSet(CursorX)) = InSw(SelSet(CursorX))
                    End If
                Next
                InletsInputGrid(15, 0) = Format(InSw(LineNo), "0.0000")

                ' Row 14 is refreshed so the mirrored Sx is visible for types 4 and 5.
                If Inltype(LineNo) = 4 Or Inltype(LineNo) = 5 Then InletsInputGrid(14, 0) = Format(InSw(LineNo), "0.0000")

            Case 16 'Gutter Width
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        InGw(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        ' Zero or negative gutter width becomes DGutterWidth.
                        If InGw(SelSet(CursorX)) <= 0 Then InGw(SelSet(CursorX)) = DGutterWidth
                    End If
                Next
                InletsInputGrid(16, 0) = Format(InGw(LineNo), UnitFormat)

            Case 17 'Depression Dip > 0 (inlets only)
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        DepInl(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        ' A negative depression becomes DDepressed, while an entered 0 is handled
                        ' by the derivation below.
                        If DepInl(SelSet(CursorX)) < 0 Then DepInl(SelSet(CursorX)) = DDepressed
                        ' A zero depression with Sw different from Sx is derived as (Sw - Sx) * Gw
                        ' * InchesPerFt; e.g. Sw 0.0833, Sx 0.02, Gw 2 gives 0.1266 before scaling
                        ' by InchesPerFt.
                        If DepInl(SelSet(CursorX)) = 0 And InSw(SelSet(CursorX)) <> InSx(SelSet(CursorX)) Then
                            ' TanA is a Single, so the product is rounded to single precision
                            ' before the final scaling.
                            Dim TanA As Single = InSw(SelSet(CursorX)) * InGw(SelSet(CursorX))
                            TanA = TanA - InSx(SelSet(CursorX)) * InGw(SelSet(CursorX))
                            DepInl(SelSet(CursorX)) = TanA * InchesPerFt
                        End If
                    End If
                Next
                InletsInputGrid(17, 0) = Format(DepInl(LineNo), InchmmFormat)

            Case 18 'Longitudinal Gutter Slope
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        InGs(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        ' Negative slopes are clamped to 0 for every selected line before the sag
                        ' check on LineNo.
                        If InGs(SelSet(CursorX)) < 0 Then InGs(SelSet(CursorX)) = 0
                    End If
                Next

                ' The sag/grade check runs only for a single-line edit. A sag inlet (InlSag = 1)
                ' is forced to zero slope; an inlet on grade (InlSag = 0) with zero slope is
                ' rejected. The handler exits before the cell
                ' is reformatted.
                If SelSet(2) = 0 Then
                If InlSag(LineNo) = 1 Then
                    InGs(LineNo) = 0
                ElseIf InlSag(LineNo) = 0 And InGs(LineNo) = 0 Then
                    Msg = "Inlets on grade must have positive longitudinal gutter slope"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ' Because the Exit Sub skips the common tail, ResultsAreCurrent and the save
                    ' flag are set here instead, and focus moves to row 17.
                    InletsInputGrid.Select(17, 0)
                    ResultsAreCurrent = False
                    INeedSaved.ProjectFile = True
                    Exit Sub
                End If
                End If
                ' The longitudinal slope is shown to three decimals.
                InletsInputGrid(18, 0) = Format(InGs(LineNo), "0.000")


            Case 19 'Gutter flow reduction factor
                For CursorX = 1 To MaxSelections
                    If SelSet(CursorX) > 0 Then
                        GutterNv(SelSet(CursorX)) = Val(InletsInputGrid(I, 0))
                        ' The reduction factor must lie strictly between 0 and 1; entering 0 or
                        ' 1.2 stores DGutterNv.
                        If GutterNv(SelSet(CursorX)) <= 0 Or GutterNv(SelSet(CursorX)) >= 1 Then GutterNv(SelSet(CursorX)) = DGutterNv
                    End If
                Next
                InletsInputGrid(19, 0) = Format(GutterNv(LineNo), "0.000")

            Case 24 'Input Weir Length
                ' Weir length applies only to LineNo, not to the other lines in SelSet.
                WeirLen(LineNo) = Val(InletsInputGrid(I, 0))
                If WeirLen(LineNo) <= 0 Then
                    Msg = "Weir Length must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ' On a non-positive entry the selection moves to the row above and the handler
                    ' exits before the common tail runs.
                    InletsInputGrid.Select(I - 1, 0)
                    Exit Sub
                Else
                    InletsInputGrid(I, 0) = Format(WeirLen(LineNo), UnitFormat)
                    ' LineEdited is set only here, so only a weir length edit triggers the plan
                    ' refresh near the end.
                    LineEdited = True
                End If

        End Select

        ' Row 0 edits (Inlet ID) leave ResultsAreCurrent unchanged; every other row clears it.
        If I > 0 Then ResultsAreCurrent = False
        ' With inclined curb openings on a type 1 inlet, the current line's depression is always
        ' recomputed from the slopes, replacing any typed row 17 value; equal Sw and Sx leave it
        ' at 0. Other selected lines are not recomputed here.
        If DCurbOpening = "Inclined" And Inltype(LineNo) = 1 Then
            DepInl(LineNo) = 0
            If InSw(LineNo) <> InSx(LineNo) Then
                Dim TanA As Single = InSw(LineNo) * InGw(LineNo)
                TanA = TanA - InSx(LineNo) * InGw(LineNo)
                DepInl(LineNo) = TanA * InchesPerFt
                InletsInputGrid(17, 0) = Format(DepInl(LineNo), InchmmFormat)
            End If
        End If

        If SurfaceTab.IsSelected Then
            ' IsEditingSurface is cleared before redrawing, and likewise IsEditingProfile and
            ' YTicks below, so each drawing routine starts from a reset state.
            IsEditingSurface = False
            DrawSurface()
        End If

        If ProfileTab.IsSelected Then
            IsEditingProfile = False
            YTicks = 0
            DrawProfile()
        End If

        If PlanTab.IsSelected And LineEdited = True Then
            GridEditing = True
            RefreshPlan()
            GridEditing = False
        End If

        If ResultsTab.IsSelected Then
            UpdateResultsGrids()
        End If
        ' Every path that reaches this point marks the project file as needing to be saved.
        INeedSaved.ProjectFile = True

    End Sub

    Private Sub InletsInputGrid_SelectionChanged(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles InletsInputGrid.SelectionChanged
        Dim R As Integer
        R = InletsInputGrid.Selection.TopRow
        ' Rows 4, 7, 11, 13 and 20 are stepped over: arriving from above (R > LastRow) moves on to
        ' R + 1, otherwise to R - 1; e.g. moving from row 3 to row 4 lands on row 5, and from row
        ' 5 to row 4 lands on row 3.
        If R = 4 Or R = 7 Or R = 11 Or R = 13 Or R = 20 Then
            Select Case R
                Case Is > LastRow
                    InletsInputGrid.Select(R + 1, 0)
                Case Else
                    InletsInputGrid.Select(R - 1, 0)
            End Select
        End If
        ' The help image uses the row originally selected, not the row it moved to; rows below 13
        ' all share image 0.
        If R >= 13 Then
            SetInletHelpImage(R)
        Else
            SetInletHelpImage(0)
        End If
    End Sub

    Private Sub InletsInputGrid_SelectionChanging(sender As Object, e As CellRangeEventArgs) Handles InletsInputGrid.SelectionChanging
        ' SelectionChanging fires before the selection moves, so TopRow here is the row being
        ' left, which SelectionChanged compares against.
        LastRow = InletsInputGrid.Selection.TopRow
    End Sub

    Private Sub InlTypecmb_DropDownClosed(sender As Object, e As EventArgs) Handles InlTypecmb.DropDownClosed
        Dim DivFirstLine As Integer = 0
        Dim R As Object

        ' Finds the first line flagged IsDiversion and takes its DivMateLine as DivFirstLine;
        ' CursorX keeps that line's index after Exit For and is reused when clearing. If no line
        ' is flagged, DivFirstLine stays 0 and the prompt below cannot fire.
        If DivExist = True Then
            For CursorX = 1 To LastLineNo
                If IsDiversion(CursorX) Then
                    DivFirstLine = DivMateLine(CursorX)
                    Exit For
                End If
            Next
            ' Index 8 is the type SetupInletGroupRows treats as no inlet; picking any other type
            ' while the current line is DivFirstLine prompts first.
            If DivFirstLine = LineNo And LineNo > 0 And InlTypecmb.SelectedIndex <> 8 Then    ' changing juntion type for a divert line
                Msg = "Line " & DivFirstLine.ToString & " is a Diversion Line. Changing its juntion type from 'None' will remove this Diversion."
                Msg = Msg & vbCr & vbCr & "Click Ok to continue or Cancel"
                R = MessageBox.Show(Msg, "WARNING", MessageBoxButton.OKCancel, MessageBoxImage.Warning, MessageBoxResult.OK)
                ' Cancel reloads the lines grid and exits before any undo call or type change.
                If R = vbCancel Then
                    UpdateLinesInputGrid()
                    Exit Sub
                Else
                    ' OK clears DivExist, and also IsDiversion and DivMateLine for the flagged
                    ' line found by the loop, which may differ from LineNo.
                    DivExist = False
                    IsDiversion(CursorX) = False
                    DivMateLine(CursorX) = 0
                End If
            End If
        End If

        ' Unlike the cell handler, this block does not also require LineNo > 0.
        If StillGridEditing = False Then
            ' Save for Undo/Redo
            SaveUndo()
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = "Undo Line Edit"
            ButRedo.ToolTip = "Redo Line Edit"
            undoToolTip(urIndex) = ButUndo.ToolTip
            redoToolTip(urIndex) = ButRedo.ToolTip
            StillGridEditing = True
        End If

        For CursorX = 1 To MaxSelections
            If SelSet(CursorX) > 0 Then
                If DivExist = True And DivFirstLine = SelSet(CursorX) Then
                    Inltype(SelSet(CursorX)) = 8
                Else
                    Inltype(SelSet(CursorX)) = InlTypecmb.SelectedIndex
                End If
            End If
        Next

        ResultsAreCurrent = False

        ' Only a single-line change resets the current line's dimensions to defaults and rebuilds
        ' the grid groups; multi-line changes keep each line's existing dimensions.
        If SelSet(2) = 0 Then
            InL(LineNo) = DInletLength
            InTh(LineNo) = DThroatHt
            GArea(LineNo) = DGrateArea
            GtW(LineNo) = DGrateWidth
            GtL(LineNo) = DGrateLength
            InSx(LineNo) = DefaultSx
            InSw(LineNo) = DefaultSw
            InGw(LineNo) = DGutterWidth
            DepInl(LineNo) = DDepressed
            GutterNv(LineNo) = DGutterNv
            ' SetupInletGroupRows runs before the grid reload so the collapsed groups already
            ' match the new type.
            SetupInletGroupRows()
            UpdateLinesInputGrid()

            ' Moves the selection to the first row relevant to the new type. Step inlets are set
            ' on grade and outlet-control lines are set to sag with DnInl cleared; types 0 and 8
            ' select no row.
            Select Case Inltype(LineNo)
                Case 1, 2, 3
                    InletsInputGrid.Select(2, 0)
                Case 4
                    InletsInputGrid.Select(5, 0)
                Case 5
                    InletsInputGrid.Select(2, 0)
                Case 6
                    InletsInputGrid.Select(3, 0)
                    InlSag(LineNo) = 0
                Case 7
                    DnInl(LineNo) = 0
                    InlSag(LineNo) = 1
                    InletsInputGrid.Select(21, 0)
            End Select

            GridEditing = True
            RefreshPlan()
            GridEditing = False

        End If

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

    End Sub
    ''' <summary>
    ''' Enables the bypass and location combos, then for Inltype(LineNo) disables those that do not
    ''' apply and expands only that type's groups. Every case except 0 and 8 collapses each other
    ''' group; 0 and 8 collapse groups from index 4 on and leave lower groups as they were. Types 4,
    ''' 5 and 6 also set the location combo, and type 4 forces InlSag to 1 on the model itself.
    ''' </summary>
    Public Sub SetupInletGroupRows()

        InletBypassComboBox.IsEnabled = True
        InlLoccmb.IsEnabled = True

        Select Case Inltype(LineNo)
            Case 0, 8 ' no inlet
                InletBypassComboBox.IsEnabled = False
                InlLoccmb.IsEnabled = False
                For Each R As GroupRow In InletsInputGrid.Rows.OfType(Of GroupRow)
                    If R.Index >= 4 Then R.IsCollapsed = True
                Next
            Case 7 ' outlet control
                InletBypassComboBox.IsEnabled = False
                InlLoccmb.IsEnabled = False
                For Each R As GroupRow In InletsInputGrid.Rows.OfType(Of GroupRow)
                    Select Case R.Index
                        Case 0 'R0Inlet ID
                            R.IsCollapsed = True
                        Case 20 'R20Outlet Pipe
                            R.IsCollapsed = False
                        Case Else
                            R.IsCollapsed = True
                    End Select
                Next
            Case 1 ' curb inlet
                ' For curb, grate and combination inlets the bypass combo is disabled when the
                ' line is a sag inlet (InlSag = 1).
                If InlSag(LineNo) = 1 Then
                    InletBypassComboBox.IsEnabled = False
                Else
                    InletBypassComboBox.IsEnabled = True
                End If
                For Each R As GroupRow In InletsInputGrid.Rows.OfType(Of GroupRow)
                    Select Case R.Index
                        Case 4 'Curb Inlet Dimensions
                            R.IsCollapsed = False
                        Case 13 'Throat Opening
                            R.IsCollapsed = False
                        Case Else
                            R.IsCollapsed = True
                    End Select
                Next
            Case 2 ' grate inlet
                If InlSag(LineNo) = 1 Then
                    InletBypassComboBox.IsEnabled = False
                Else
                    InletBypassComboBox.IsEnabled = True
                End If
                For Each R As GroupRow In InletsInputGrid.Rows.OfType(Of GroupRow)
                    Select Case R.Index
                        Case 7 'Grate Inlet Dimensions
                            R.IsCollapsed = False
                        Case 13 'Throat Opening
                            R.IsCollapsed = False
                        Case Else
                            R.IsCollapsed = True
                    End Select
                Next
            Case 3 'Combination inlet
                If InlSag(LineNo) = 1 Then
                    InletBypassComboBox.IsEnabled = False
                Else
                    InletBypassComboBox.IsEnabled = True
                End If
                For Each R As GroupRow In InletsInputGrid.Rows.OfType(Of GroupRow)
                    Select Case R.Index
                        Case 4 'Curb Inlet Dimensions
                            R.IsCollapsed = False
                        Case 7 'Grate Inlet Dimensions
                            R.IsCollapsed = False
                        Case 13 'Throat Opening
                            R.IsCollapsed = False
                        Case Else
                            R.IsCollapsed = True
                    End Select
                Next
            Case 4 'Slotted (drop) inlet
                ' A slotted inlet is always treated as sag: InlSag is written, and the location
                ' combo is set to index 1 and locked.
                InlSag(LineNo) = 1
                InletBypassComboBox.IsEnabled = False
                InlLoccmb.SelectedIndex = 1
                InlLoccmb.IsEnabled = False
                For Each R As GroupRow In InletsInputGrid.Rows.OfType(Of GroupRow)
                    Select Case R.Index
                        Case 4 'Curb Inlet Dimensions
                            R.IsCollapsed = False
                        Case 13 'Throat Opening
                            R.IsCollapsed = False
                        Case Else
                            R.IsCollapsed = True
                    End Select
                Next
            Case 5 'Grate/Slot (Combo) inlet
                If InlSag(LineNo) = 1 Then
                    InletBypassComboBox.IsEnabled = False
                Else
                    InletBypassComboBox.IsEnabled = True
                End If

                ' For type 5 the location combo index is taken directly from InlSag (0 on grade, 1
                ' sag); the bypass check after it gives the same result as the one above.
                InlLoccmb.SelectedIndex = InlSag(LineNo)
                If InlSag(LineNo) = 1 Then
                    InletBypassComboBox.IsEnabled = False
                Else
                    InletBypassComboBox.IsEnabled = True
                End If
                For Each R As GroupRow In InletsInputGrid.Rows.OfType(Of GroupRow)
                    Select Case R.Index
                        Case 7 'Grate Inlet Dimensions
                            R.IsCollapsed = False
                        Case 13 'Throat Opening
                            R.IsCollapsed = False
                        Case Else
                            R.IsCollapsed = True
                    End Select
                Next
            Case 6 ' Step Inlet
                ' A step inlet's location combo is locked to index 0; InlSag itself is set to 0 by
                ' the type combo handler, not here.
                InlLoccmb.SelectedIndex = 0
                InlLoccmb.IsEnabled = False
                For Each R As GroupRow In InletsInputGrid.Rows.OfType(Of GroupRow)
                    Select Case R.Index
                        Case 11 'Step height
                            R.IsCollapsed = False
                        Case 13 'Throat Opening
                            R.IsCollapsed = False
                        Case Else
                            R.IsCollapsed = True
                    End Select
                Next
        End Select

    End Sub

#End Region


End Class
