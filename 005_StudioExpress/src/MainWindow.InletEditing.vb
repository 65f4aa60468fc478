' Handles editing of the inlet currently selected as InNo on the inlets tab. The inlet list, the
' type and method combo boxes and the input grid write into per-inlet arrays indexed by InNo, and
' the output grid shows per-point results held in arrays indexed by (InNo, point). Most edits
' follow the same order: store the value, set InCurrentCalc to False, set NPointsIn to 0, call
' UpdateInOutputGrid to empty the results, then call PlotDirectorIn to redraw. The input grid uses
' a fixed row number for each field. The selection handlers jump over rows 3, 6, 10, 17 and 19
' using LastRow, which is saved before each selection change.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Input
Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Inlets Tab"

#End Region

    ''' <summary>
    ''' Fills the output grid with one row per computed point of inlet InNo, hiding columns that do
    ''' not apply to its type, method or grade/sag setting.
    ''' </summary>
    Sub UpdateInOutputGrid()
        Dim irow As Integer

        ' With zero points the grid is left empty, which is how the edit handlers clear stale
        ' results after setting NPointsIn to 0.
        If NPointsIn(InNo) <= 0 Then
            InOutputGrid.Rows.Clear()
            Exit Sub
        End If
        InOutputGrid.Rows.Clear()

        For SharedIndex = 1 To NPointsIn(InNo)
            InOutputGrid.Rows.Add(New Row)
        Next

        ' Column 0 holds user flow IDs, which exist only for method 2.
        If InMethod(InNo) = 2 Then
            InOutputGrid.Columns(0).Visible = True
        Else
            InOutputGrid.Columns(0).Visible = False
        End If

        ' Types 4 and 5 show no gutter spread (column 4) or gutter depth (column 6).
        If Inltype(InNo) = 4 Or Inltype(InNo) = 5 Then
            InOutputGrid.Columns(4).Visible = False
            InOutputGrid.Columns(6).Visible = False
        Else
            InOutputGrid.Columns(4).Visible = True
            InOutputGrid.Columns(6).Visible = True
        End If

        For SharedIndex = 1 To NPointsIn(InNo)
            ' Result arrays are 1-based by point and grid rows are 0-based, so point 1 goes to row
            ' 0.
            irow = SharedIndex - 1

            If InMethod(InNo) = 2 Then
                InOutputGrid(irow, 0) = InUserQsID(SharedIndex, InNo)
            End If

            ' Flow columns are formatted only for a positive catchment flow.
            If QIn(InNo, SharedIndex) > 0.0# Then
                InOutputGrid(irow, 1) = Format(QIn(InNo, SharedIndex), UnitFormat)
                InOutputGrid(irow, 2) = Format(CapturedFlow(InNo, SharedIndex), UnitFormat)
                InOutputGrid(irow, 3) = Format(FlowBypass(InNo, SharedIndex), UnitFormat)
            Else
                InOutputGrid(irow, 1) = UnitFormat
                InOutputGrid(irow, 2) = UnitFormat
                InOutputGrid(irow, 3) = UnitFormat
            End If

            InOutputGrid(irow, 4) = Format(GutterSpread(InNo, SharedIndex), UnitFormat)
            InOutputGrid(irow, 5) = Format(InletSpread(InNo, SharedIndex), UnitFormat)
            ' Depths are multiplied by InchesPerFt before display.
            InOutputGrid(irow, 6) = Format(GutterDepth(InNo, SharedIndex) * InchesPerFt, InchmmFormat)
            InOutputGrid(irow, 7) = Format(InletDepth(InNo, SharedIndex) * InchesPerFt, InchmmFormat)
            ' Column visibility is set inside the loop, but every row uses the same InNo, so each
            ' pass makes the same choice.
            Select Case Inltype(InNo)
                Case 0, 4
                    InOutputGrid.Columns(8).Visible = False
                Case 1, 2, 3, 5
                    Select Case InlSag(InNo)
                        Case 0 'On Grade
                            If QIn(InNo, SharedIndex) > 0.0# And InCurrentCalc(InNo) = True Then
                                ' Efficiency is captured over catchment flow as a whole percent.
                                ' For example, captured 2.5 and Q 5 gives 0.5 * 100, shown as
                                ' "50". It is filled only when the results are current.
                                InOutputGrid(irow, 8) = Format(CapturedFlow(InNo, SharedIndex) / QIn(InNo, SharedIndex) * 100.0!, "0")
                            Else
                                InOutputGrid(irow, 8) = ""
                            End If
                            InOutputGrid.Columns(8).Visible = True
                        Case 1 'In Sag
                            InOutputGrid.Columns(8).Visible = False
                    End Select
            End Select
        Next

        InOutputGrid.IsReadOnly = True
        InOutputGrid.Select(0, 0)

    End Sub

    ''' <summary>
    ''' Moves the selection off rows 3, 6, 10, 17 and 19 in the direction of travel, comparing the
    ''' new row with LastRow from SelectionChanging. Moving down from 2 to 3 jumps to 4; moving up
    ''' from 7 to 6 jumps to 5. The skipped rows are never adjacent, so the follow-up Select never
    ''' lands on another skipped row.
    ''' </summary>
    Private Sub InInputGrid_SelectionChanged(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles InInputGrid.SelectionChanged
        Select Case InInputGrid.Selection.TopRow
            Case 3, 6, 10, 17, 19
                Select Case InInputGrid.Selection.TopRow
                    Case Is > LastRow
                        InInputGrid.Select(InInputGrid.Selection.TopRow + 1, 0)
                    Case Else
                        InInputGrid.Select(InInputGrid.Selection.TopRow - 1, 0)
                End Select
        End Select
    End Sub

    Private Sub InInputGrid_SelectionChanging(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles InInputGrid.SelectionChanging
        ' Runs before the selection moves, so it captures the row being left.
        LastRow = InInputGrid.Selection.TopRow
    End Sub

    ''' <summary>
    ''' Changing the inlet type rebuilds the input rows and discards results. Reselecting the same
    ''' type returns at once, so no results are lost.
    ''' </summary>
    Private Sub InlTypecmb_DropDownClosed(sender As Object, e As EventArgs) Handles InlTypecmb.DropDownClosed
        If Inltype(InNo) = InlTypecmb.SelectedIndex Then
            Exit Sub
        End If
        Inltype(InNo) = InlTypecmb.SelectedIndex

        InCurrentCalc(InNo) = False
        SetupInletGroupRows()
        UpdateInInputGrid()
        ' Zeroing the point count before UpdateInOutputGrid makes that call clear the output rows.
        NPointsIn(InNo) = 0
        UpdateInOutputGrid()
        IsEditingSurface = False
        PlotDirectorIn()
        ' The list text includes the type name, so it is rebuilt here.
        UpdateInList()
        ' Type 4 moves the selection to row 4 instead of row 2.
        If Inltype(InNo) = 4 Then
            InInputGrid.Select(4, 0, False)
        Else
            InInputGrid.Select(2, 0, False)
        End If
    End Sub

    ''' <summary>
    ''' Redraws each plot whose toggle is checked; both may run, or neither.
    ''' </summary>
    Sub PlotDirectorIn()
        If BtnInSection.IsChecked Then
            PlotInSec()
        End If
        If BtnInRating.IsChecked Then
            PlotInRating()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the inlet list text for every slot from 1 to Max. List index i therefore maps to
    ''' inlet i + 1, which InlList_SelectionChanged relies on.
    ''' </summary>
    Sub UpdateInList()
        Dim strArr As New ArrayList
        Dim LstItem As String
        Dim s As String
        strArr.Clear()

        For SharedIndex = 1 To Max
            ' A named inlet shows "number - ID" on the first line, then its type name and
            ' grade/sag. For example, inlet 3 named A1 on grade reads "3 - A1", then the type name
            ' followed by " on Grade".
            If InId(SharedIndex) <> "" Then
                LstItem = Format(SharedIndex, "#0") & " - " & InId(SharedIndex) & vbCr
                s = GetInletName(Inltype(SharedIndex))
                LstItem = LstItem & "      " & s
                ' Any InlSag value other than 0 is labelled as in sag.
                If InlSag(SharedIndex) = 0 Then
                    LstItem = LstItem & " on Grade"
                Else
                    LstItem = LstItem & " in Sag"
                End If
            Else
                ' An unnamed inlet shows only its number and type name.
                s = GetInletName(Inltype(SharedIndex))
                LstItem = Format(SharedIndex, "0") & " -" & vbCr & " " & s
            End If


            strArr.Add(LstItem)
        Next

        ' A new ArrayList is assigned each time, so the list shows the current text rather than a
        ' stale collection.
        InlList.ItemsSource = strArr

    End Sub

    ''' <summary>
    ''' Builds the output grid's rows and two-level column headers. It creates NPointsIn + 1 rows,
    ''' and the grid must already have two header rows.
    ''' </summary>
    Sub SetupInOutputGrid()
        InOutputGrid.Rows.Clear()

        For SharedIndex = 1 To NPointsIn(InNo) + 1
            InOutputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next

        InOutputGrid.ColumnHeaders.Rows(0).AllowMerging = True
        InOutputGrid.Marquee.StrokeThickness = 1
        InOutputGrid.IsReadOnly = True

        With InOutputGrid
            .ColumnHeaders.Rows(0).Height = "22"
            .ColumnHeaders.Rows(0).AllowMerging = True
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            ' Adjacent header cells in row 0 carry identical text so that merging joins them into
            ' group headings: Q over columns 0 to 3, Spread over 4 and 5, Depth over 6 and 7.
            .ColumnHeaders(0, 0) = "Q (" & UnitQ & ")"
            .ColumnHeaders(0, 1) = "Q (" & UnitQ & ")"
            .ColumnHeaders(0, 2) = "Q (" & UnitQ & ")"
            .ColumnHeaders(0, 3) = "Q (" & UnitQ & ")"
            .ColumnHeaders(0, 4) = "Spread (" & UnitFeet & ")"
            .ColumnHeaders(0, 5) = "Spread (" & UnitFeet & ")"
            .ColumnHeaders(0, 6) = "Depth (" & UnitIn & ")"
            .ColumnHeaders(0, 7) = "Depth (" & UnitIn & ")"
            .ColumnHeaders(0, 8) = "Efficiency"
            .ColumnHeaders.Rows(1).Height = "22"
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = "Descr"
            .ColumnHeaders(1, 1) = "Catchment"
            .ColumnHeaders(1, 2) = "Captured"
            .ColumnHeaders(1, 3) = "Bypassed"
            .ColumnHeaders(1, 4) = "Gutter"
            .ColumnHeaders(1, 5) = "Inlet"
            .ColumnHeaders(1, 6) = "Gutter"
            .ColumnHeaders(1, 7) = "Inlet"
            .ColumnHeaders(1, 8) = "%"
            ' Every column is first given 100 units, then the last column is set to star width so
            ' it fills any remaining space.
            For SharedIndex = 0 To .Columns.Count - 1
                .Columns(SharedIndex).Width = New GridLength(100)
                .Columns(SharedIndex).HorizontalAlignment = HorizontalAlignment.Center
            Next
        End With

        InOutputGrid.Columns(InOutputGrid.Columns.Count - 1).MinWidth = 10
        InOutputGrid.Columns(InOutputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
    End Sub

    ''' <summary>
    ''' Stores the flow method, discards results and marks the project unsaved. Unlike the type
    ''' handler, it does this even when the same method is picked again.
    ''' </summary>
    Private Sub InMethodcmb_DropDownClosed(sender As Object, e As EventArgs) Handles InMethodcmb.DropDownClosed
        InMethod(InNo) = InMethodcmb.SelectedIndex
        InCurrentCalc(InNo) = False
        INeedSaved = True
        UpdateInInputGrid()
        NPointsIn(InNo) = 0
        UpdateInOutputGrid()
        IsEditingSurface = False
        PlotDirectorIn()
        UpdateInList()

        ' Row 21 is the flow entry row, whose meaning depends on the method (see the Case 21
        ' branch of InInputGrid_CellEditEnded).
        InInputGrid.Select(21, 0, False)

    End Sub

    Private Sub InlList_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles InlList.SelectionChanged
        ' Selection events raised while the window loads, or with nothing selected (index -1), are
        ' ignored.
        If Me.IsLoaded = False Then Exit Sub
        If InlList.SelectedIndex < 0 Then Exit Sub

        ' The list is 0-based and the inlet arrays are 1-based.
        InNo = InlList.SelectedIndex + 1

        IsPanningSurface = False
        CanvasIn.Cursor = Cursors.Arrow

        ' Both grids are rebuilt for the new InNo, and point 1 is staged in slot 0 before
        ' redrawing.
        SetupInletGroupRows()
        UpdateInInputGrid()
        UpdateInOutputGrid()
        UpdateInPlotData(1)
        IsEditingSurface = False
        PlotDirectorIn()
    End Sub

    ''' <summary>
    ''' Copies the results of point row into index 0 of each result array for inlet InNo, keeping
    ''' slot 0 as the working copy of the chosen point. The value of row must be within the arrays'
    ''' point bounds.
    ''' </summary>
    Sub UpdateInPlotData(row As Integer)
        QIn(InNo, 0) = QIn(InNo, row)
        FlowBypass(InNo, 0) = FlowBypass(InNo, row)
        CapturedFlow(InNo, 0) = CapturedFlow(InNo, row)
        InletSpread(InNo, 0) = InletSpread(InNo, row)
        InletDepth(InNo, 0) = InletDepth(InNo, row)
        GutterSpread(InNo, 0) = GutterSpread(InNo, row)
        GutterDepth(InNo, 0) = GutterDepth(InNo, row)
    End Sub

    ''' <summary>
    ''' Validates and stores the field for the edited row, using the selection's top row as the row
    ''' number. Val reads leading digits only, so text such as "abc" becomes 0 and is rejected by
    ''' the zero checks.
    ''' </summary>
    Private Sub InInputGrid_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles InInputGrid.CellEditEnded
        Dim Row As Integer
        Row = InInputGrid.Selection.TopRow

        Select Case Row
            Case 0
                ' Editing the ID refreshes only the list; the Row > 0 test at the end leaves the
                ' results in place.
                InId(InNo) = CStr(InInputGrid(Row, 0))
                UpdateInList()
            Case 2
                'Skip - handled in InlTypecmb_DropDownClosed
            Case 4
                InL(InNo) = Val(InInputGrid(Row, 0))
                ' A rejected value is stored as 0, the error is shown and the selection moves up
                ' one row. The handler then returns, so the refresh block at the end does not run.
                ' From row 4, moving up to row 3 is redirected to row 2 by the skip logic.
                If InL(InNo) <= 0 Then
                    InL(InNo) = 0
                    Msg = "Inlet Length must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    InInputGrid.Select(Row - 1, 0)
                    Exit Sub
                End If
                InInputGrid(Row, 0) = Format(InL(InNo), UnitFormat)
            Case 5
                InTh(InNo) = Val(InInputGrid(Row, 0))
                If InTh(InNo) <= 0 Then
                    InTh(InNo) = 0
                    Msg = "Inlet Throat Height must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    InInputGrid.Select(Row - 1, 0)
                    Exit Sub
                End If
                InInputGrid(Row, 0) = Format(InTh(InNo), InchmmFormat)
            Case 7
                GArea(InNo) = Val(InInputGrid(Row, 0))
                If GArea(InNo) <= 0 Then
                    GArea(InNo) = 0
                    Msg = "Grate's clear Open Area must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    InInputGrid.Select(Row - 1, 0)
                    Exit Sub
                End If
                InInputGrid(Row, 0) = Format(GArea(InNo), UnitFormat)
            Case 8
                GtW(InNo) = Val(InInputGrid(Row, 0))
                If GtW(InNo) <= 0 Then
                    GtW(InNo) = 0
                    Msg = "Grate Width must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    InInputGrid.Select(Row - 1, 0)
                    Exit Sub
                End If
                InInputGrid(Row, 0) = Format(GtW(InNo), UnitFormat)
            Case 9
                GtL(InNo) = Val(InInputGrid(Row, 0))
                If GtL(InNo) <= 0 Then
                    GtL(InNo) = 0
                    Msg = "Grate Length must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    InInputGrid.Select(Row - 1, 0)
                    Exit Sub
                End If
                InInputGrid(Row, 0) = Format(GtL(InNo), UnitFormat)
            Case 11
                ' When the IsReg setting is False, the typed value is ignored. Sx is set to 0.023
                ' for types 1, 2, 3 and 5, or 0.3 for type 4, and shown with a trailing "*". Type
                ' 0 keeps whatever Sx it already had.
                If My.Settings.IsReg = False Then
                    Select Case Inltype(InNo)
                        Case 1, 2, 3, 5
                            InSx(InNo) = 0.023
                        Case 4
                            InSx(InNo) = 0.3
                    End Select
                    InInputGrid(Row, 0) = Format(InSx(InNo), "0.000") & "*"
                Else
                    InSx(InNo) = Val(InInputGrid(Row, 0))
                    InInputGrid(Row, 0) = Format(InSx(InNo), "0.000")
                End If

                If InSx(InNo) <= 0 Then
                    InSx(InNo) = 0
                    Msg = "Cross-slope Sx, must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    InInputGrid.Select(Row - 1, 0)
                    Exit Sub
                End If

            Case 12
                ' When the IsReg setting is False, Sw is fixed at 0.1 and shown with "*".
                If My.Settings.IsReg = False Then
                    InSw(InNo) = 0.1
                    InInputGrid(Row, 0) = Format(InSw(InNo), "0.00") & "*"
                Else
                    InSw(InNo) = Val(InInputGrid(Row, 0))
                    InInputGrid(Row, 0) = Format(InSw(InNo), "0.000")
                End If
                If InSw(InNo) <= 0 Then
                    InSw(InNo) = 0
                    Msg = "Cross-slope Sw, must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    InInputGrid.Select(Row - 1, 0)
                    Exit Sub
                End If
            Case 13
                InGw(InNo) = Val(InInputGrid(Row, 0))
                If InGw(InNo) <= 0 Then
                    InGw(InNo) = 0
                    Msg = "Gutter Width must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    InInputGrid.Select(Row - 1, 0)
                    Exit Sub
                End If
                InInputGrid(Row, 0) = Format(InGw(InNo), UnitFormat)
            Case 14
                DepInl(InNo) = Val(InInputGrid(Row, 0))
                ' Negative depressions become 0.
                If DepInl(InNo) < 0 Then
                    DepInl(InNo) = 0
                End If
                ' A zero depression is derived from the gutter geometry as (Sw - Sx) * Gw *
                ' InchesPerFt. For example, Sw 0.1, Sx 0.023 and Gw 2 give 0.154, then that is
                ' scaled by InchesPerFt. Types 4 and 5 keep 0.
                If DepInl(InNo) = 0 And InSw(InNo) <> InSx(InNo) And Inltype(InNo) <> 4 And Inltype(InNo) <> 5 Then
                    Dim DepthGutter As Single

                    DepthGutter = InSw(InNo) * InGw(InNo)
                    DepthGutter -= InSx(InNo) * InGw(InNo)
                    DepInl(InNo) = DepthGutter * InchesPerFt
                End If
                InInputGrid(Row, 0) = Format(DepInl(InNo), InchmmFormat)
            Case 15
                InGs(InNo) = Val(InInputGrid(Row, 0))
                If InGs(InNo) < 0 Then
                    InGs(InNo) = 0
                End If
                ' Inlets in sag always get slope 0. On-grade inlets must have a positive slope.
                ' Other InlSag values pass with whatever non-negative value was typed.
                If InlSag(InNo) = 1 Then
                    InGs(InNo) = 0
                ElseIf InlSag(InNo) = 0 And InGs(InNo) = 0 Then
                    Msg = "Inlets On Grade must have positive longitudinal gutter slope"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    InInputGrid.Select(Row - 1, 0)
                    Exit Sub
                End If
                InInputGrid(Row, 0) = Format(InGs(InNo), "0.000")
            Case 16
                GutterNv(InNo) = Val(InInputGrid(Row, 0))
                ' Values outside the open range 0 to 1 are replaced by the default DGutterNv
                ' rather than rejected.
                If GutterNv(InNo) <= 0 Or GutterNv(InNo) >= 1! Then
                    GutterNv(InNo) = DGutterNv
                End If
                InInputGrid(Row, 0) = Format(GutterNv(InNo), "0.000")
            Case 18
                Clog(InNo) = Val(InInputGrid(Row, 0))
                ' Clogging outside 0 to just below 100 silently resets to 0.
                If Clog(InNo) < 0 Or Clog(InNo) >= 100 Then
                    Clog(InNo) = 0
                End If
                InInputGrid(Row, 0) = Format(Clog(InNo), "0")
            Case 21
                Select Case InMethod(InNo)
                    Case 0
                        InQIncr(InNo) = Val(InInputGrid(Row, 0))
                        If InQIncr(InNo) < 0 Then
                            InQIncr(InNo) = 0
                        End If
                        InInputGrid(Row, 0) = Format(InQIncr(InNo), "0")
                    Case 1
                        InQMin(InNo) = Val(InInputGrid(Row, 0))
                        InQMax(InNo) = InQMin(InNo)
                        ' Entering 0 with a positive peak for hydrograph HyNo uses that peak as
                        ' the single flow, and the cell is labelled with the hydrograph number.
                        If InQMin(InNo) = 0 And Qpk(HyNo) > 0 Then
                            InQMax(InNo) = Qpk(HyNo)
                            InQMin(InNo) = Qpk(HyNo)
                            InInputGrid(21, 0) = Format(InQMin(InNo), UnitFormat) & " - Hydrograph " & HyNo.ToString
                        Else
                            InInputGrid(Row, 0) = Format(InQMin(InNo), UnitFormat)
                        End If
                        NPointsIn(InNo) = 1
                    Case 2
                        'handled in DataGrid
                End Select
        End Select

        ' For type 1 with the "Inclined" curb opening, the depression is always recomputed from
        ' Sw, Sx and Gw after any edit, overriding a typed value. Grid row 14 is rewritten only
        ' when Sw differs from Sx.
        If DCurbOpening = "Inclined" And Inltype(InNo) = 1 Then
            Dim DepthGutter As Single

            DepInl(InNo) = 0
            If InSw(InNo) <> InSx(InNo) Then
                DepthGutter = InSw(InNo) * InGw(InNo)
                DepthGutter -= InSx(InNo) * InGw(InNo)
                DepInl(InNo) = DepthGutter * InchesPerFt
                InInputGrid(14, 0) = Format(DepInl(InNo), InchmmFormat)
            End If
        End If

        ' Every row except the ID row changes inputs that affect the results, so the results are
        ' discarded, the project is marked unsaved and the plots are redrawn.
        If Row > 0 Then
            InCurrentCalc(InNo) = False
            INeedSaved = True
            NPointsIn(InNo) = 0
            UpdateInOutputGrid()
            IsEditingSurface = False
            PlotDirectorIn()
        End If

    End Sub

End Class
