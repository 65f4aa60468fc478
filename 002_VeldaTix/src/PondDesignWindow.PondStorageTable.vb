' Drives the stage-storage grid of the pond window for the four storage modes held in
' StorageIndex: 0 custom contours, 1 trapezoid, 2 chambers and 3 manual storage. Each mode radio
' button sets StorageIndex, unchecks the other three buttons, and then calls SetupPondInput,
' SetupPondTable and PlotStageStorage in that order, which rebuilds the table for the new mode.
' CellEditEnded checks each typed value and writes it into the Stg, Elev, Cnt, Ins and Ts arrays,
' indexed by mode, row and Rno. SelectionChanged fills default values into a cell as the user
' moves onto it, and Click enables the insert and delete menu items for the chosen row. Modes 1
' and 2 show a read-only table, so only modes 0 and 3 take typed data.
Imports System.Windows.Controls
Imports C1.WPF
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Fills the grid for the current StorageIndex and sets which editing options exist, so
    ''' StorageIndex must be set first, as the mode handlers do. In modes 0 and 3, row 0 is pinned
    ''' to stage 0 at the bottom elevation: CBtmElev for contours and MBtmElev for manual storage.
    ''' Paste, insert and delete are enabled only when Rv(Rno) is not empty and that bottom
    ''' elevation is above zero.
    ''' </summary>
    Public Sub SetupPondTable()

        ' The header defaults to feet; chamber mode may switch it to inches below.
        PondContoursGrid.ColumnHeaders(0, 0) = "Stage" + vbCr + "(" + UnitFeet + ")"
        Select Case StorageIndex
            Case 0
                PondContoursGrid.IsReadOnly = False
                FillPondTable()
                ' Row 0 is overwritten after FillPondTable, so it always reads stage 0 at the
                ' contour bottom elevation, whatever the fill produced.
                PondContoursGrid.Item(0, 0) = Format(0, UnitFormat)
                PondContoursGrid.Item(0, 1) = Format(CBtmElev(Rno), UnitFormat)
                ' A bottom elevation of zero gets no marquee, so no cell is marked as the starting
                ' point.
                If CBtmElev(Rno) > 0 Then
                    PondContoursGrid.ShowMarquee = True
                    PondContoursGrid.Select(0, 2, True) 'Selects Contour area, first row
                Else
                    PondContoursGrid.ShowMarquee = False
                End If
                MenuPasteContours.Header = "Paste | Elevation | Contour Area | data"
                If Rv(Rno) <> "" And CBtmElev(Rno) > 0 Then
                    MenuPasteContours.IsEnabled = True
                    MenuInsertContours.IsEnabled = True
                    MenuDeleteContours.IsEnabled = True
                Else
                    MenuPasteContours.IsEnabled = False
                    MenuInsertContours.IsEnabled = False
                    MenuDeleteContours.IsEnabled = False
                End If
            Case 1, 2
                ' Chambers with UGByManuf set show stage in inches instead of feet.
                If UGByManuf(Rno) And StorageIndex = 2 Then
                    PondContoursGrid.ColumnHeaders(0, 0) = "Stage" + vbCr + "(" + UnitIn + ")"
                End If
                PondContoursGrid.ShowMarquee = False
                FillPondTable()
                ' Selecting row Grows puts the cursor on the last filled row; the grid is then
                ' locked because these tables are not typed in.
                PondContoursGrid.Select(Grows, 0, False) 'Selects last filled row.
                PondContoursGrid.IsReadOnly = True
            Case 3
                PondContoursGrid.IsReadOnly = False
                FillPondTable()
                PondContoursGrid.Item(0, 0) = Format(0, UnitFormat)
                PondContoursGrid.Item(0, 1) = Format(MBtmElev(Rno), UnitFormat)
                If MBtmElev(Rno) > 0 Then
                    PondContoursGrid.ShowMarquee = True
                    ' The second Select replaces the first, so entry begins at the stage cell of
                    ' row 1.
                    PondContoursGrid.Select(0, 4, True) 'Selects Total Storage, first row
                    PondContoursGrid.Select(1, 0, True) 'Selects Stage, first row
                Else
                    PondContoursGrid.ShowMarquee = False
                End If
                MenuPasteContours.Header = "Paste | Elevation | Total Stor | data"
                If Rv(Rno) <> "" And MBtmElev(Rno) > 0 Then
                    MenuPasteContours.IsEnabled = True
                    MenuInsertContours.IsEnabled = True
                    MenuDeleteContours.IsEnabled = True
                Else
                    MenuPasteContours.IsEnabled = False
                    MenuInsertContours.IsEnabled = False
                    MenuDeleteContours.IsEnabled = False
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Each of the four mode handlers ignores Checked until the window has loaded. It then unchecks
    ''' the other buttons by hand, sets StorageIndex, and rebuilds input, table and plot in that
    ''' order, since each of them reads the new StorageIndex. Chambers mode is index 2 and hides the
    ''' Done and scale buttons because its table is not edited.
    ''' </summary>
    Private Sub PondChambersBut_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondChambersBut.Checked
        If Me.IsLoaded Then
            PondContoursBut.IsChecked = False
            PondManualBut.IsChecked = False
            PondTrapezoidBut.IsChecked = False
            StorageIndex = 2
            ' Tab 3 shows a diagram that depends on the mode, so it is refreshed only while that
            ' tab is selected.
            If PondTab.SelectedIndex = 3 Then SetPondDiagramImage()
            SetupPondInput()
            SetupPondTable()
            PlotStageStorage()
            DoneBut.Visibility = Windows.Visibility.Hidden
            ButScalePondDn.Visibility = Windows.Visibility.Hidden
            ButScalePondUp.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub PondContoursBut_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondContoursBut.Checked
        If Me.IsLoaded Then
            PondChambersBut.IsChecked = False
            PondManualBut.IsChecked = False
            PondTrapezoidBut.IsChecked = False
            StorageIndex = 0
            ' The underground layout option is left for the input option when contours are chosen.
            If PondUGLayRadBut.IsChecked = True Then PondInputRadBut.IsChecked = True
            If PondTab.SelectedIndex = 2 Then PlotPondSchematicPlan()
            If PondTab.SelectedIndex = 3 Then SetPondDiagramImage()
            SetupPondInput()
            SetupPondTable()
            PlotStageStorage()
            ' Contours and manual modes keep DoneBut visible, with a caption naming what it
            ' applies.
            DoneBut.Visibility = Windows.Visibility.Visible
            DoneBut.Content = "Apply Contours"
        End If
    End Sub

    Private Sub PondManualBut_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondManualBut.Checked
        If Me.IsLoaded Then
            PondChambersBut.IsChecked = False
            PondContoursBut.IsChecked = False
            PondTrapezoidBut.IsChecked = False
            If PondUGLayRadBut.IsChecked = True Then PondInputRadBut.IsChecked = True
            StorageIndex = 3
            ' In manual mode, tab 2 is switched to tab 0 rather than having its schematic plan
            ' redrawn.
            If PondTab.SelectedIndex = 2 Then
                PondTab.SelectedIndex = 0
                PondInputRadBut.IsChecked = True
            ElseIf PondTab.SelectedIndex = 3 Then
                SetPondDiagramImage()
            End If
            SetupPondInput()
            SetupPondTable()
            PlotStageStorage()
            DoneBut.Visibility = Windows.Visibility.Visible
            DoneBut.Content = "Apply Storage"
        End If
    End Sub

    Private Sub PondTrapezoidBut_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondTrapezoidBut.Checked
        If Me.IsLoaded Then
            PondChambersBut.IsChecked = False
            PondContoursBut.IsChecked = False
            PondManualBut.IsChecked = False
            If PondUGLayRadBut.IsChecked = True Then PondInputRadBut.IsChecked = True
            ' Trapezoid is index 1; like chambers, its table is read-only, so the Done and scale
            ' buttons are hidden.
            StorageIndex = 1
            If PondTab.SelectedIndex = 2 Then PlotPondSchematicPlan()
            If PondTab.SelectedIndex = 3 Then SetPondDiagramImage()
            SetupPondInput()
            SetupPondTable()
            PlotStageStorage()
            DoneBut.Visibility = Windows.Visibility.Hidden
            ButScalePondDn.Visibility = Windows.Visibility.Hidden
            ButScalePondUp.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Checks the edited cell, stores it in the arrays for the current mode and Rno, and recomputes
    ''' the cells that depend on it. Each row is checked against the row above, so rows are expected
    ''' to be filled top to bottom. A rejected edit leaves early through Exit Sub and skips enabling
    ''' DoneBut at the end. NextStep3But is disabled on every edit.
    ''' </summary>
    Private Sub PondContoursGrid_CellEditEnded(ByVal sender As Object, ByVal e As C1.WPF.FlexGrid.CellEditEventArgs) Handles PondContoursGrid.CellEditEnded
        Dim R As Integer, C As Integer
        Dim VoidRatio As Single
        NextStep3But.IsEnabled = False
        R = PondContoursGrid.Selection.Row
        C = PondContoursGrid.Selection.Column
        ' Edits are thrown away while no storage type of this mode is defined for Rno.
        If StorageType(StorageIndex, Rno) = False Then
            PondContoursGrid.Item(R, C) = Nothing
            Exit Sub
        End If
        ' Negative numbers are clamped to zero; Val also gives 0 for text that does not start with
        ' a number.
        If Val(PondContoursGrid.Item(R, C)) < 0 Then
            PondContoursGrid.Item(R, C) = "0"
        End If
        Select Case C
            Case 0  'Stage
                ' Row 0 is the datum and is always stage 0.
                If R = 0 Then
                    Stg(StorageIndex, R, Rno) = 0
                    PondContoursGrid.Item(R, C) = "0.0"
                Else
                    Stg(StorageIndex, R, Rno) = Val(PondContoursGrid.Item(R, C))
                End If
                If R > 0 Then
                    ' Entering 0 in a later row blanks its five displayed cells, marking the row
                    ' as unused.
                    If Stg(StorageIndex, R, Rno) = 0 Then
                        PondContoursGrid.Item(R, 0) = ""
                        PondContoursGrid.Item(R, 1) = ""
                        PondContoursGrid.Item(R, 2) = ""
                        PondContoursGrid.Item(R, 3) = ""
                        PondContoursGrid.Item(R, 4) = ""
                    Else
                        ' A stage below the previous one is replaced by an extrapolated value. If
                        ' the previous stage is 0, the stage becomes 1; otherwise the last step is
                        ' repeated. For example, with stages 0, 1, 2, typing 1.5 in row 3 gives 2
                        ' + (2 - 1) = 3. A stage equal to the previous one passes this test.
                        If Stg(StorageIndex, R, Rno) < Stg(StorageIndex, R - 1, Rno) Then
                            MessageBox.Show("Stage must be greater than previous stage", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            If Stg(StorageIndex, R - 1, Rno) = 0 Then
                                Stg(StorageIndex, R, Rno) = 1
                            Else
                                Stg(StorageIndex, R, Rno) = Stg(StorageIndex, R - 1, Rno) + (Stg(StorageIndex, R - 1, Rno) - Stg(StorageIndex, R - 2, Rno))
                            End If
                            PondContoursGrid.Item(R, C) = Format(Stg(StorageIndex, R, Rno), UnitFormat)
                            Exit Sub
                        Else
                            PondContoursGrid.Item(R, C) = Format(Stg(StorageIndex, R, Rno), UnitFormat)
                        End If
                    End If
                End If

            Case 1  'Elev
                Elev(StorageIndex, R, Rno) = Val(PondContoursGrid.Item(R, C))
                If R > 0 Then
                    ' An elevation that differs from bottom elevation plus stage is read as a new
                    ' stage when it lies above the previous row's stage. For example, with Elev(0)
                    ' 100, a previous stage of 1 and 103 typed, the stage becomes 3 and the stage
                    ' cell is updated. Typing 100.5 is rejected, and the elevation reverts to 100
                    ' plus the current stage, or to 0 if the row has no stage.
                    If Elev(StorageIndex, R, Rno) <> Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, R, Rno) Then
                        If (Elev(StorageIndex, R, Rno) - Elev(StorageIndex, 0, Rno)) > Stg(StorageIndex, R - 1, Rno) Then
                            Stg(StorageIndex, R, Rno) = Elev(StorageIndex, R, Rno) - Elev(StorageIndex, 0, Rno)
                            PondContoursGrid.Item(R, C - 1) = Format(Stg(StorageIndex, R, Rno), UnitFormat)
                        Else
                            MessageBox.Show("Elevation is invalid.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            If Stg(StorageIndex, R, Rno) > 0 Then
                                Elev(StorageIndex, R, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, R, Rno)
                            Else
                                Elev(StorageIndex, R, Rno) = 0
                            End If
                        End If
                    End If
                ElseIf R = 0 Then
                    ' Row 0 elevation always takes the bottom elevation of the storage type, whatever was typed.
                    Elev(StorageIndex, R, Rno) = If(StorageIndex = 3, MBtmElev(Rno), CBtmElev(Rno))
                End If
                ' The cell is rewritten from the array, so it shows the accepted value in
                ' UnitFormat.
                PondContoursGrid.Item(R, C) = Format(Elev(StorageIndex, R, Rno), UnitFormat)
            Case 2  'Contours
                Cnt(StorageIndex, R, Rno) = Val(PondContoursGrid.Item(R, C))
                If R > 0 Then
                    ' Contour areas may not shrink as stage rises. A smaller value is replaced by
                    ' the area of the row above, and the selection goes back to the elevation
                    ' cell.
                    If Cnt(StorageIndex, R, Rno) < Cnt(StorageIndex, R - 1, Rno) Then
                        MessageBox.Show("Countours cannot decrease with stage.", "Contours", MessageBoxButton.OK, MessageBoxImage.Error)
                        Cnt(StorageIndex, R, Rno) = Cnt(StorageIndex, R - 1, Rno)
                        PondContoursGrid.Item(R, C) = Format(Cnt(StorageIndex, R - 1, Rno), "#,##0")
                        PondContoursGrid.Select(R, C - 1, True)
                        Exit Sub
                    End If
                End If
                ' Row 0 has no layer beneath it, so its incremental volume is zero.
                If R = 0 Then
                    Ins(StorageIndex, 0, Rno) = 0
                Else
                    ' A row with stage 0 gets no volume. Otherwise the layer volume is computed
                    ' from the two areas and then scaled by CVoids(Rno) as a percentage; for
                    ' example, 40 turns 5000 into 2000.
                    If Val(Stg(StorageIndex, R, Rno)) > 0 Then
                        ' VoidRatio holds the stage difference between this row and the one above,
                        ' used as the layer depth.
                        VoidRatio = Stg(StorageIndex, R, Rno) - Stg(StorageIndex, R - 1, Rno)
                        Select Case CVolumeBy(Rno)
                            ' Conic volume is depth × 0.3333 × (A1 + A2 + √(A1·A2)); for example,
                            ' areas 1000 and 4000 over depth 2 give 7000 × 0.3333 × 2 = 4666.2.
                            ' The other method averages the two areas: (1000 + 4000) × 0.5 × 2 =
                            ' 5000.
                            Case "Conic"
                                Ins(StorageIndex, R, Rno) = (Cnt(StorageIndex, R - 1, Rno) * Cnt(StorageIndex, R, Rno)) ^ 0.5
                                Ins(StorageIndex, R, Rno) = Ins(StorageIndex, R, Rno) + Cnt(StorageIndex, R - 1, Rno) + Cnt(StorageIndex, R, Rno)
                                Ins(StorageIndex, R, Rno) = Ins(StorageIndex, R, Rno) * 0.3333 * VoidRatio
                            Case Else
                                Ins(StorageIndex, R, Rno) = (Cnt(StorageIndex, R - 1, Rno) + Cnt(StorageIndex, R, Rno)) * 0.5
                                Ins(StorageIndex, R, Rno) = Ins(StorageIndex, R, Rno) * VoidRatio
                        End Select
                        'Void Ratio Calc
                        Ins(StorageIndex, R, Rno) = Ins(StorageIndex, R, Rno) * CVoids(Rno) * 0.01
                    Else
                        Ins(StorageIndex, R, Rno) = 0
                    End If
                End If
                ' Column 3 receives the incremental volume, with FormatVol choosing the format
                ' from the value.
                PondContoursGrid.Item(R, C + 1) = Format(Ins(StorageIndex, R, Rno), FormatVol(Ins(StorageIndex, R, Rno)))
                If R = 0 Then
                    Ts(StorageIndex, 0, Rno) = 0
                Else
                    ' Ts adds Ins down the rows, so row R holds the sum of rows 1 to R; a row with
                    ' stage 0 sets it to 0.
                    If Stg(StorageIndex, R, Rno) > 0 Then
                        Ts(StorageIndex, R, Rno) = Ts(StorageIndex, R - 1, Rno) + Ins(StorageIndex, R, Rno)
                    Else
                        Ts(StorageIndex, R, Rno) = 0
                    End If
                End If
                PondContoursGrid.Item(R, C + 2) = Format(Ts(StorageIndex, R, Rno), FormatVol(Ts(StorageIndex, R, Rno)))
                ' Moves entry to the next row's stage cell, where SelectionChanged supplies a
                ' default stage.
                PondContoursGrid.Select(R + 1, 0, True)
            Case 4  'Total Storage
                ' Only manual mode stores a typed total storage.
                If StorageIndex = 3 Then
                    Ts(StorageIndex, R, Rno) = Val(PondContoursGrid.Item(R, C))
                    If R > 0 Then
                        ' Each total must exceed the one above. An equal or smaller value is set
                        ' back to the previous total, and the selection returns to column 3 of the
                        ' row.
                        If Ts(StorageIndex, R, Rno) <= Ts(StorageIndex, R - 1, Rno) Then
                            MessageBox.Show("Total Storage must increase with Stage", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            Ts(StorageIndex, R, Rno) = Ts(StorageIndex, R - 1, Rno)
                            PondContoursGrid.Item(R, C) = Format(Ts(StorageIndex, R, Rno), FormatVol(Ts(StorageIndex, R, Rno)))
                            PondContoursGrid.Select(R, 3, True)
                            Exit Sub
                        End If
                    Else
                        ' Row 0 always holds zero total and incremental storage.
                        PondContoursGrid.Item(R, C) = "0"
                        Ts(StorageIndex, 0, Rno) = 0
                        Ins(StorageIndex, 0, Rno) = 0
                    End If
                End If
                PondContoursGrid.Select(R + 1, 0, True)
        End Select

        ' Reached only when no check above left early.
        DoneBut.IsEnabled = True
        ButScalePondUp.Visibility = Windows.Visibility.Hidden
        ButScalePondDn.Visibility = Windows.Visibility.Hidden

    End Sub

    ''' <summary>
    ''' Records the clicked row in SelRow and sets the context-menu options for that row in modes 0
    ''' and 3. Row 0 allows neither insert nor delete, rows at or after Grows cannot take an insert,
    ''' and every other row allows both. In modes 1 and 2, SelRow is reset to 0 and both options are
    ''' disabled.
    ''' </summary>
    Private Sub PondContoursGrid_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PondContoursGrid.Click

        Select Case StorageIndex
            Case 0  'Custom Contours
                SelRow = PondContoursGrid.Selection.Row
                ' As in SetupPondTable, the marquee appears only once a bottom elevation above
                ' zero exists.
                If CBtmElev(Rno) > 0 Then
                    PondContoursGrid.ShowMarquee = True
                Else
                    PondContoursGrid.ShowMarquee = False
                End If
                If SelRow = 0 Then
                    MenuInsertContours.IsEnabled = False
                    MenuDeleteContours.IsEnabled = False
                Else
                    If SelRow >= Grows Then
                        MenuInsertContours.IsEnabled = False
                    Else
                        MenuInsertContours.IsEnabled = True
                    End If
                    MenuDeleteContours.IsEnabled = True
                End If
                StorageWarning.Visibility = Windows.Visibility.Visible
                StorageWarning.Content = "Right-click Grid for options"
            Case 3  'Manual Storage
                SelRow = PondContoursGrid.Selection.Row
                If MBtmElev(Rno) > 0 Then
                    PondContoursGrid.ShowMarquee = True
                Else
                    PondContoursGrid.ShowMarquee = False
                End If
                If SelRow = 0 Then
                    MenuInsertContours.IsEnabled = False
                    MenuDeleteContours.IsEnabled = False
                Else
                    If SelRow >= Grows Then
                        MenuInsertContours.IsEnabled = False
                    Else
                        MenuInsertContours.IsEnabled = True
                    End If
                    MenuDeleteContours.IsEnabled = True
                End If
                StorageWarning.Visibility = Windows.Visibility.Visible
                StorageWarning.Content = "Right-click Grid for options"
            Case Else
                SelRow = 0
                MenuInsertContours.IsEnabled = False
                MenuDeleteContours.IsEnabled = False
        End Select

    End Sub

    ''' <summary>
    ''' As the selection moves, sets the column's read-only flag and fills the selected cell in
    ''' modes 0 and 3 from the arrays, deriving a default where a value is missing. Rows beyond
    ''' Grows are ignored.
    ''' </summary>
    Private Sub PondContoursGrid_SelectionChanged(ByVal sender As Object, ByVal e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles PondContoursGrid.SelectionChanged
        Dim R As Integer, C As Integer

        If Me.IsLoaded = False Or StorageType(StorageIndex, Rno) = False Then Exit Sub  'Pond storage type has not been defined so screen cannot be setup

        R = PondContoursGrid.Selection.Row
        C = PondContoursGrid.Selection.Column

        If R > Grows Then Exit Sub

        ' Computed columns are locked: column 4 and beyond for contours, and columns 2, 3 and 5
        ' for manual storage. Every other column is unlocked.
        If (C >= 4 And StorageIndex = 0) Or ((C = 5 Or C = 2 Or C = 3) And StorageIndex = 3) Then
            PondContoursGrid.Columns(C).IsReadOnly = True
        Else
            PondContoursGrid.Columns(C).IsReadOnly = False
        End If

        Select Case StorageIndex
            Case 0  'Contours
                DoneBut.Visibility = Windows.Visibility.Visible
                DoneBut.Content = "Apply Contours"
                Select Case C
                    Case 0
                        If R = 0 Then
                            Stg(StorageIndex, 0, Rno) = 0
                        Else
                            ' An empty stage defaults to the previous stage plus the last step, so
                            ' stages 1 and 2 give 3. In row 1, where the stage above is 0, it
                            ' defaults to 1. A stage that is still 0 is shown blank.
                            If Stg(StorageIndex, R - 1, Rno) > 0 And R >= 1 And Stg(StorageIndex, R, Rno) = 0 Then
                                Stg(StorageIndex, R, Rno) = Stg(StorageIndex, R - 1, Rno) + (Stg(StorageIndex, R - 1, Rno) - Stg(StorageIndex, R - 2, Rno))
                            ElseIf R = 1 And Stg(StorageIndex, R, Rno) = 0 Then
                                Stg(StorageIndex, 1, Rno) = 1
                            End If
                            If R > 0 And Stg(StorageIndex, R, Rno) = 0 Then
                                PondContoursGrid.Item(R, C) = Nothing
                            Else
                                PondContoursGrid.Item(R, C) = Format(Stg(StorageIndex, R, Rno), UnitFormat)
                            End If
                        End If
                    Case 1 'Elev
                        If R = 0 Then
                            If Elev(StorageIndex, 0, Rno) <= 0 Then Elev(StorageIndex, 0, Rno) = 0
                        Else
                            ' Elevation is derived from row 0's elevation plus the stage,
                            ' replacing what the cell held; for example, 100 and 2.5 give 102.5. A
                            ' row without a stage shows 0.
                            If Stg(StorageIndex, R, Rno) > 0 Then
                                Elev(StorageIndex, R, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, R, Rno)
                            Else
                                Elev(StorageIndex, R, Rno) = 0
                            End If
                        End If
                        PondContoursGrid.Item(R, C) = Format(Elev(StorageIndex, R, Rno), UnitFormat)
                    Case 2  'Cnt
                        PondContoursGrid.Item(R, C) = Format(Cnt(StorageIndex, R, Rno), "###0")
                    Case 3  'Insremental Vol
                        ' Incremental volume is never typed, so the cursor skips to the next row's
                        ' stage.
                        PondContoursGrid.Select(R + 1, 0, True)
                End Select
            ' Manual storage repeats the contour defaults for stage and elevation, but only total
            ' storage is entered by hand.
            Case 3  'Manual Storage
                DoneBut.Visibility = Windows.Visibility.Visible
                DoneBut.Content = "Apply Storage"
                Select Case C
                    Case 0  'Stage
                        If R = 0 Then
                            Stg(StorageIndex, 0, Rno) = 0
                        Else
                            If Stg(StorageIndex, R - 1, Rno) > 0 And R >= 1 And Stg(StorageIndex, R, Rno) = 0 Then
                                Stg(StorageIndex, R, Rno) = Stg(StorageIndex, R - 1, Rno) + (Stg(StorageIndex, R - 1, Rno) - Stg(StorageIndex, R - 2, Rno))
                            ElseIf R = 1 And Stg(StorageIndex, R, Rno) = 0 Then
                                Stg(StorageIndex, 1, Rno) = 1
                            End If
                            If R > 0 And Stg(StorageIndex, R, Rno) = 0 Then
                                PondContoursGrid.Item(R, C) = Nothing
                            Else
                                PondContoursGrid.Item(R, C) = Format(Stg(StorageIndex, R, Rno), UnitFormat)
                            End If
                        End If
                    Case 1 'Elev
                        If R = 0 Then
                            If Elev(StorageIndex, 0, Rno) <= 0 Then Elev(StorageIndex, 0, Rno) = 0
                        Else
                            If Stg(StorageIndex, R, Rno) > 0 Then
                                Elev(StorageIndex, R, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, R, Rno)
                            Else
                                Elev(StorageIndex, R, Rno) = 0
                            End If
                        End If
                        PondContoursGrid.Item(R, C) = Format(Elev(StorageIndex, R, Rno), UnitFormat)
                    Case 2  'Contours and Incr Vol are not used with manual storage
                        ' Selecting the contour column zeroes both unused array entries, marks
                        ' both cells n/a, and moves on to the total storage cell.
                        Cnt(StorageIndex, R, Rno) = 0
                        PondContoursGrid.Item(R, 2) = "n/a"
                        Ins(StorageIndex, R, Rno) = 0
                        PondContoursGrid.Item(R, 3) = "n/a"
                        PondContoursGrid.Select(R, 4, True) 'Start entering total storage
                End Select
        End Select
    End Sub

End Class
