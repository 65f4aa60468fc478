' Drives the pond storage table. Four toggle handlers pick a storage mode by setting StorageIndex,
' then rebuild the input panel, the grid and the stage-storage plot, with SetupPondTable preparing
' the grid for that mode. While the user works in the grid, the selection handler prefills stage
' and elevation and locks computed columns. The edit handler checks each typed value and writes it
' into the Stg, Elev, Cnt, Ins and Ts arrays at [StorageIndex, row, Rno], recomputing increment
' and total for contour rows. The Done button then recomputes every row from those arrays, cuts
' the table at the first incomplete row, and enables the next step only when at least three rows
' remain.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports C1.WPF.FlexGrid
Imports VeldaTix.MainMod

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Reads StorageIndex, so callers set the new mode before calling it. The header is reset to
    ''' UnitFeet on every call, so the UnitIn label set for chambers never carries over into another
    ''' mode.
    ''' </summary>
    Public Sub SetupPondTable()
        PondContoursGrid.ColumnHeaders(0, 0) = "Stage" & vbCr & "(" & UnitFeet & ")"
        Select Case StorageIndex
            Case 0 ' Contours
                PondContoursGrid.IsReadOnly = False
                FillPondTable()
                ' Row 0 is the bottom row: its stage is written as zero and its elevation comes
                ' from CBtmElev for this mode.
                PondContoursGrid(0, 0) = Format(0, UnitFormat)
                PondContoursGrid(0, 1) = Format(CBtmElev(Rno), UnitFormat)
                ' With a bottom elevation above zero, the marquee highlights row 0's contour cell
                ' as the next entry; with none, no cell is highlighted.
                If CBtmElev(Rno) > 0.0 Then
                    PondContoursGrid.ShowMarquee = True
                    PondContoursGrid.Select(0, 2, True)
                Else
                    PondContoursGrid.ShowMarquee = False
                End If
            ' Trapezoid (1) and chambers (2) tables are filled by FillPondTable and shown
            ' read-only, with the selection parked on row Grows, the last row the selection
            ' handler processes.
            Case 1, 2
                ' Only chambers with UGByManuf set label the stage column in UnitIn.
                If UGByManuf(Rno) And StorageIndex = 2 Then
                    PondContoursGrid.ColumnHeaders(0, 0) = "Stage" & vbCr & "(" & UnitIn & ")"
                End If
                PondContoursGrid.ShowMarquee = False
                FillPondTable()
                PondContoursGrid.Select(Grows, 0, False)
                PondContoursGrid.IsReadOnly = True
            Case 3 ' Manual
                PondContoursGrid.IsReadOnly = False
                FillPondTable()
                PondContoursGrid(0, 0) = Format(0, UnitFormat)
                PondContoursGrid(0, 1) = Format(MBtmElev(Rno), UnitFormat)
                If MBtmElev(Rno) > 0.0 Then
                    PondContoursGrid.ShowMarquee = True
                    ' The second Select replaces the first, so the current cell ends up on row 1's
                    ' stage, ready for the first typed row.
                    PondContoursGrid.Select(0, 4, True)
                    PondContoursGrid.Select(1, 0, True)
                Else
                    PondContoursGrid.ShowMarquee = False
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Each of the four mode toggles unchecks the other three and sets StorageIndex before
    ''' redrawing, because the redraw calls read StorageIndex. The IsLoaded test skips all of this
    ''' while the window is still loading. The chambers table is read-only, so Done stays off.
    ''' </summary>
    Private Sub PondChambersBut_Checked(sender As Object, e As RoutedEventArgs) Handles PondChambersBut.Checked
        If Not IsLoaded Then Exit Sub
        PondContoursBut.IsChecked = False
        PondManualBut.IsChecked = False
        PondTrapezoidBut.IsChecked = False
        StorageIndex = 2
        ' Only the view on the currently selected tab is refreshed.
        If PondTab.SelectedIndex = 2 Then Plot3DSurface()
        If PondTab.SelectedIndex = 3 Then SetPondDiagramImage()
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()
        DoneBut.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Mode 0. Unlike chambers, this mode moves the choice from PondUGLayRadBut to PondInputRadBut
    ''' before redrawing, and enables Done with the contour caption that the selection handler also
    ''' uses.
    ''' </summary>
    Private Sub PondContoursBut_Checked(sender As Object, e As RoutedEventArgs) Handles PondContoursBut.Checked
        If Not IsLoaded Then Exit Sub
        PondChambersBut.IsChecked = False
        PondManualBut.IsChecked = False
        PondTrapezoidBut.IsChecked = False
        StorageIndex = 0
        If PondUGLayRadBut.IsChecked Then PondInputRadBut.IsChecked = True
        If PondTab.SelectedIndex = 2 Then Plot3DSurface()
        If PondTab.SelectedIndex = 3 Then SetPondDiagramImage()
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()
        DoneBut.IsEnabled = True
        DoneBut.Content = "Apply Contours"
    End Sub

    ''' <summary>
    ''' Mode 3 takes typed totals. Done gets the "Apply Storage" caption, matching the selection
    ''' handler for this mode.
    ''' </summary>
    Private Sub PondManualBut_Checked(sender As Object, e As RoutedEventArgs) Handles PondManualBut.Checked
        If Not IsLoaded Then Exit Sub
        PondChambersBut.IsChecked = False
        PondContoursBut.IsChecked = False
        PondTrapezoidBut.IsChecked = False
        If PondUGLayRadBut.IsChecked Then PondInputRadBut.IsChecked = True
        StorageIndex = 3
        If PondTab.SelectedIndex = 2 Then Plot3DSurface()
        If PondTab.SelectedIndex = 3 Then SetPondDiagramImage()
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()
        DoneBut.IsEnabled = True
        DoneBut.Content = "Apply Storage"
    End Sub

    ''' <summary>
    ''' Mode 1. Like chambers, its grid is set read-only, so Done stays disabled.
    ''' </summary>
    Private Sub PondTrapezoidBut_Checked(sender As Object, e As RoutedEventArgs) Handles PondTrapezoidBut.Checked
        If Not IsLoaded Then Exit Sub
        PondChambersBut.IsChecked = False
        PondContoursBut.IsChecked = False
        PondManualBut.IsChecked = False
        If PondUGLayRadBut.IsChecked Then PondInputRadBut.IsChecked = True
        StorageIndex = 1
        If PondTab.SelectedIndex = 2 Then Plot3DSurface()
        If PondTab.SelectedIndex = 3 Then SetPondDiagramImage()
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()
        DoneBut.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Locates the edited cell from the grid's current selection rather than from e. Each branch
    ''' writes the checked value into the matching array and back into the cell.
    ''' </summary>
    Private Sub PondContoursGrid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles PondContoursGrid.CellEditEnded
        Dim r, c As Integer
        Dim VolV As Single

        r = PondContoursGrid.Selection.Row
        c = PondContoursGrid.Selection.Column

        ' When StorageType(StorageIndex, Rno) is false, the edit is discarded by blanking the
        ' cell.
        If Not StorageType(StorageIndex, Rno) Then
            PondContoursGrid(r, c) = Nothing
            Exit Sub
        End If
        ' Negative entries are clamped to zero before any column rule runs.
        If Val(PondContoursGrid(r, c)) < 0 Then PondContoursGrid(r, c) = "0"
        ' column 0 = Stage, 1 = Elev, 2 = Contour, 3 = Increm, 4 = Total
        Select Case c
            Case 0 ' stage
                ' Row 0 stage is always stored and shown as zero, whatever was typed.
                If r = 0 Then
                    Stg(StorageIndex, r, Rno) = 0
                    PondContoursGrid(r, c) = "0.0"
                Else
                    Stg(StorageIndex, r, Rno) = Val(PondContoursGrid(r, c))
                End If
                If r > 0 Then
                    ' A zero stage on a later row blanks the whole row, and DoneBut_Click later
                    ' treats such a row as the end of the table.
                    If Stg(StorageIndex, r, Rno) = 0 Then
                        PondContoursGrid(r, 0) = ""
                        PondContoursGrid(r, 1) = ""
                        PondContoursGrid(r, 2) = ""
                        PondContoursGrid(r, 3) = ""
                        PondContoursGrid(r, 4) = ""
                    Else
                        ' A stage below the previous one is rejected and replaced by a guess: 1
                        ' after a zero stage, otherwise the previous stage plus the last step. For
                        ' example, stages 2 and 4 followed by a typed 3 become 4 + (4 − 2) = 6. A
                        ' stage equal to the previous one passes this test.
                        If Stg(StorageIndex, r, Rno) < Stg(StorageIndex, r - 1, Rno) Then
                            MessageBox.Show("Stage must be greater than previous stage", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            If Stg(StorageIndex, r - 1, Rno) = 0 Then
                                Stg(StorageIndex, r, Rno) = 1
                            Else
                                Stg(StorageIndex, r, Rno) = Stg(StorageIndex, r - 1, Rno) + (Stg(StorageIndex, r - 1, Rno) - Stg(StorageIndex, r - 2, Rno))
                            End If
                            PondContoursGrid(r, c) = Format(Stg(StorageIndex, r, Rno), UnitFormat)
                            Exit Sub
                        Else ' ok
                            PondContoursGrid(r, c) = Format(Stg(StorageIndex, r, Rno), UnitFormat)
                        End If
                    End If
                End If
            Case 1 ' elev
                Elev(StorageIndex, r, Rno) = Val(PondContoursGrid(r, c))
                If r > 0 Then
                    ' An elevation that differs from row 0 elevation plus stage drives the stage
                    ' instead. With row 0 at 100 and a previous stage of 2, typing 105 sets the
                    ' stage to 5 and rewrites column 0. Typing 101 gives 1, which is not above 2,
                    ' so it is rejected and the elevation is rebuilt from bottom plus stage, or 0
                    ' without a stage.
                    If Elev(StorageIndex, r, Rno) <> (Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, r, Rno)) Then
                        If (Elev(StorageIndex, r, Rno) - Elev(StorageIndex, 0, Rno)) > Stg(StorageIndex, r - 1, Rno) Then
                            Stg(StorageIndex, r, Rno) = Elev(StorageIndex, r, Rno) - Elev(StorageIndex, 0, Rno)
                            PondContoursGrid(r, c - 1) = Format(Stg(StorageIndex, r, Rno), UnitFormat)
                        Else
                            MessageBox.Show("Elevation is invalid", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            If Stg(StorageIndex, r, Rno) > 0 Then
                                Elev(StorageIndex, r, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, r, Rno)
                            Else
                                Elev(StorageIndex, r, Rno) = 0
                            End If
                        End If
                    End If
                ElseIf r = 0 Then
                    ' Row 0 elevation ignores the typed value and is taken from CBtmElev, or from
                    ' MBtmElev in manual mode.
                    Elev(StorageIndex, r, Rno) = If(StorageIndex = 3, MBtmElev(Rno), CBtmElev(Rno))
                End If
                ' Every path ends by showing the stored elevation, so a rejected or ignored entry
                ' is overwritten in the cell.
                PondContoursGrid(r, c) = Format(Elev(StorageIndex, r, Rno), UnitFormat)
            Case 2 ' contours
                Cnt(StorageIndex, r, Rno) = Val(PondContoursGrid(r, c))
                If r > 0 Then
                    ' check for increasing contours
                    If Cnt(StorageIndex, r, Rno) <= Cnt(StorageIndex, r - 1, Rno) Then
                        MessageBox.Show("Countours must increase with stage", "Contours", MessageBoxButton.OK, MessageBoxImage.Error)
                        ' The rejected contour is replaced by the previous row's value, and the
                        ' selection moves back to this row's elevation cell.
                        Cnt(StorageIndex, r, Rno) = Cnt(StorageIndex, r - 1, Rno)
                        PondContoursGrid(r, c) = Format(Cnt(StorageIndex, r - 1, Rno), "#,##0")
                        PondContoursGrid.Select(r, c - 1, True)
                        Exit Sub
                    End If
                End If
                ' The increment for row r uses the contour of row r−1 and the depth between the
                ' two stages; row 0 and rows without a stage get zero.
                If r = 0 Then
                    Ins(StorageIndex, 0, Rno) = 0
                ElseIf Val(Stg(StorageIndex, r, Rno)) > 0 Then
                    ' calculate storage
                    VolV = Stg(StorageIndex, r, Rno) - Stg(StorageIndex, r - 1, Rno)
                    Select Case CVolumeBy(Rno)
                        ' Conic: (A1 + A2 + √(A1·A2)) × depth × 0.3333. For example, A1 = 1000, A2
                        ' = 2000 and depth 2 give (3000 + 1414.2) × 0.6666 ≈ 2942.5.
                        Case "Conic" ' conic
                            Ins(StorageIndex, r, Rno) = ((Cnt(StorageIndex, r - 1, Rno) * Cnt(StorageIndex, r, Rno)) ^ (1 / 2))
                            Ins(StorageIndex, r, Rno) = Ins(StorageIndex, r, Rno) + Cnt(StorageIndex, r - 1, Rno) + Cnt(StorageIndex, r, Rno)
                            Ins(StorageIndex, r, Rno) = Ins(StorageIndex, r, Rno) * 0.3333 * VolV
                        ' Any other CVolumeBy value averages the two contours and multiplies by
                        ' the depth: (1000 + 2000) × 0.5 × 2 = 3000.
                        Case Else ' trapzoidal
                            Ins(StorageIndex, r, Rno) = (Cnt(StorageIndex, r - 1, Rno) + Cnt(StorageIndex, r, Rno)) * 0.5
                            Ins(StorageIndex, r, Rno) = Ins(StorageIndex, r, Rno) * VolV
                    End Select
                    ' CVoids is applied as a percentage, so 40 turns 3000 into 1200, and 100
                    ' leaves the volume unchanged.
                    Ins(StorageIndex, r, Rno) = Ins(StorageIndex, r, Rno) * CVoids(Rno) * 0.01
                Else
                    Ins(StorageIndex, r, Rno) = 0
                End If
                ' The increment goes to column 3 and the total to column 4, each formatted by
                ' FormatVol for its own value.
                PondContoursGrid(r, c + 1) = Format(Ins(StorageIndex, r, Rno), FormatVol(Ins(StorageIndex, r, Rno)))
                If r > 0 Then
                    If Stg(StorageIndex, r, Rno) > 0 Then
                        ' The total is a running sum down the rows, so editing a contour here does
                        ' not update totals already shown on later rows; DoneBut_Click recomputes
                        ' them all.
                        Ts(StorageIndex, r, Rno) = Ts(StorageIndex, r - 1, Rno) + Ins(StorageIndex, r, Rno)
                    Else
                        Ts(StorageIndex, r, Rno) = 0
                    End If
                ElseIf r = 0 Then
                    Ts(StorageIndex, 0, Rno) = 0
                End If
                PondContoursGrid(r, c + 2) = Format(Ts(StorageIndex, r, Rno), FormatVol(Ts(StorageIndex, r, Rno)))
                ' Moves to the next row's stage cell, which triggers the selection handler's
                ' prefill there.
                PondContoursGrid.Select(r + 1, 0, True)
            Case 4 ' total storage
                ' Only manual mode (3) stores a typed total. In contours mode, column 4 is
                ' read-only and this branch just advances the selection.
                If StorageIndex = 3 Then
                    Ts(StorageIndex, r, Rno) = Val(PondContoursGrid(r, c))
                    If r > 0 Then
                        ' Totals must rise strictly. A value that does not is replaced by the
                        ' previous total, and the selection returns to column 3 of the same row.
                        If Ts(StorageIndex, r, Rno) <= Ts(StorageIndex, r - 1, Rno) Then
                            MessageBox.Show("Total Storage must increase with Stage", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            Ts(StorageIndex, r, Rno) = Ts(StorageIndex, r - 1, Rno)
                            PondContoursGrid(r, c) = Format(Ts(StorageIndex, r, Rno), FormatVol(Ts(StorageIndex, r, Rno)))
                            PondContoursGrid.Select(r, 3, True)
                            Exit Sub
                        End If
                    Else
                        ' Row 0 total and increment are forced to zero.
                        PondContoursGrid(r, c) = "0"
                        Ts(StorageIndex, 0, Rno) = 0
                        Ins(StorageIndex, 0, Rno) = 0
                    End If
                End If
                PondContoursGrid.Select(r + 1, 0, True)
        End Select
        ' Reached only when the edit was accepted; the rejection paths exit earlier and leave Done
        ' as it was.
        DoneBut.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Re-applies SetupPondTable's marquee rule on each click, showing it only when the current
    ''' mode's bottom elevation is above zero; trapezoid and chambers modes leave the marquee as it
    ''' is.
    ''' </summary>
    Private Sub PondContoursGrid_Click(sender As Object, e As MouseButtonEventArgs) Handles PondContoursGrid.Click
        Select Case StorageIndex
            Case 0
                If CBtmElev(Rno) > 0.0 Then
                    PondContoursGrid.ShowMarquee = True
                Else
                    PondContoursGrid.ShowMarquee = False
                End If
            Case 3
                If MBtmElev(Rno) > 0.0 Then
                    PondContoursGrid.ShowMarquee = True
                Else
                    PondContoursGrid.ShowMarquee = False
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs whenever the current cell changes, including from the Select calls in this class, and
    ''' prepares the newly selected cell before the user types into it.
    ''' </summary>
    Private Sub PondContoursGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles PondContoursGrid.SelectionChanged
        Dim r, c As Integer

        If Not IsLoaded Then Exit Sub
        If Not StorageType(StorageIndex, Rno) Then Exit Sub

        r = PondContoursGrid.Selection.Row
        c = PondContoursGrid.Selection.Column
        ' Rows beyond Grows are ignored.
        If r > Grows Then Exit Sub
        ' Contours mode locks column 4 and beyond, where totals are computed. Manual mode locks
        ' columns 2, 3 and 5 but leaves the total column 4 open for typing.
        If (c >= 4 And StorageIndex = 0) Or ((c = 5 Or c = 2 Or c = 3) And StorageIndex = 3) Then
            PondContoursGrid.Columns(c).IsReadOnly = True
        Else
            PondContoursGrid.Columns(c).IsReadOnly = False
        End If
        Select Case StorageIndex
            Case 0 ' contours
                DoneBut.IsEnabled = True
                DoneBut.Content = "Apply Contours"
                Select Case c
                    Case 0 ' stage
                        ' Row 0 stage stays zero and gets no prefill.
                        If r = 0 Then
                            Stg(StorageIndex, 0, Rno) = 0
                            Exit Sub
                        End If
                        ' An empty stage after a filled row is prefilled by repeating the last
                        ' step, so stages 0, 2 and 4 lead to 6. Row 1 with a zero above it gets 1.
                        If Stg(StorageIndex, r - 1, Rno) > 0 And r >= 1 And Stg(StorageIndex, r, Rno) = 0 Then
                            Stg(StorageIndex, r, Rno) = Stg(StorageIndex, r - 1, Rno) + (Stg(StorageIndex, r - 1, Rno) - Stg(StorageIndex, r - 2, Rno))
                        ElseIf r = 1 And Stg(StorageIndex, r, Rno) = 0 Then
                            Stg(StorageIndex, 1, Rno) = 1
                        End If
                        ' A stage still zero on a later row is shown blank rather than as 0.
                        If Not (r > 0 And Stg(StorageIndex, r, Rno) = 0) Then
                            PondContoursGrid(r, c) = Format(Stg(StorageIndex, r, Rno), UnitFormat)
                        Else
                            PondContoursGrid(r, c) = Nothing
                        End If
                    Case 1 ' elev
                        ' Row 0 elevation is kept at zero or above. Later rows show row 0
                        ' elevation plus stage, so a bottom of 100 and a stage of 6 read 106, or 0
                        ' when the row has no stage.
                        If r = 0 Then
                            If Elev(StorageIndex, 0, Rno) <= 0 Then Elev(StorageIndex, 0, Rno) = 0
                        ElseIf Stg(StorageIndex, r, Rno) > 0 Then
                            Elev(StorageIndex, r, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, r, Rno)
                        Else
                            Elev(StorageIndex, r, Rno) = 0
                        End If
                        PondContoursGrid(r, c) = Format(Elev(StorageIndex, r, Rno), UnitFormat)
                    Case 2
                        ' Shows the stored contour as a plain integer for editing.
                        PondContoursGrid(r, c) = Format(Cnt(StorageIndex, r, Rno), "###0")
                    Case 3
                        ' The increment is computed, so landing on it skips ahead to the next
                        ' row's stage.
                        PondContoursGrid.Select(r + 1, 0, True)
                End Select
            Case 3 ' manual
                DoneBut.IsEnabled = True
                DoneBut.Content = "Apply Storage"
                Select Case c
                    Case 0 ' stage
                        If r = 0 Then
                            Stg(StorageIndex, 0, Rno) = 0
                            Exit Sub
                        End If
                        If Stg(StorageIndex, r - 1, Rno) > 0 And r >= 1 And Stg(StorageIndex, r, Rno) = 0 Then
                            Stg(StorageIndex, r, Rno) = Stg(StorageIndex, r - 1, Rno) + (Stg(StorageIndex, r - 1, Rno) - Stg(StorageIndex, r - 2, Rno))
                        ElseIf r = 1 And Stg(StorageIndex, r, Rno) = 0 Then
                            Stg(StorageIndex, 1, Rno) = 1
                        End If
                        If Not (r > 0 And Stg(StorageIndex, r, Rno) = 0) Then
                            PondContoursGrid(r, c) = Format(Stg(StorageIndex, r, Rno), UnitFormat)
                        Else
                            PondContoursGrid(r, c) = Nothing
                        End If
                    Case 1 ' elev
                        If r = 0 Then
                            If Elev(StorageIndex, 0, Rno) <= 0 Then Elev(StorageIndex, 0, Rno) = 0
                        ElseIf Stg(StorageIndex, r, Rno) > 0 Then
                            Elev(StorageIndex, r, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, r, Rno)
                        Else
                            Elev(StorageIndex, r, Rno) = 0
                        End If
                        PondContoursGrid(r, c) = Format(Elev(StorageIndex, r, Rno), UnitFormat)
                    ' Manual rows have no contours: contour and increment are zeroed and marked
                    ' n/a, and the selection jumps to the total column where the value is typed.
                    Case 2
                        Cnt(StorageIndex, r, Rno) = 0
                        PondContoursGrid(r, c) = "n/a"
                        Ins(StorageIndex, r, Rno) = 0
                        PondContoursGrid(r, c + 1) = "n/a"
                        PondContoursGrid.Select(r, c + 2, True)
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds every row from the arrays instead of reusing values computed during editing, then
    ''' trims the table, derives intermediate values, refills the grid and replots.
    ''' </summary>
    Private Sub DoneBut_Click(sender As Object, e As RoutedEventArgs) Handles DoneBut.Click
        Dim VolV As Single
        Dim ZLast As Integer = 0

        ' after data was entered, compute all values
        Select Case StorageIndex
            Case 0 ' contours
                ' A contour row with both a stage and a contour gets its increment and running
                ' total from the same formulas as the edit handler; any other row is zeroed.
                For X = 1 To Grows
                    If Val(Stg(StorageIndex, X, Rno)) > 0 And Val(Cnt(StorageIndex, X, Rno)) > 0 Then
                        ' calculate storage
                        VolV = Stg(StorageIndex, X, Rno) - Stg(StorageIndex, X - 1, Rno)
                        Select Case CVolumeBy(Rno)
                            Case "Conic" ' conic
                                Ins(StorageIndex, X, Rno) = ((Cnt(StorageIndex, X - 1, Rno) * Cnt(StorageIndex, X, Rno)) ^ (1 / 2))
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) + Cnt(StorageIndex, X - 1, Rno) + Cnt(StorageIndex, X, Rno)
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * 0.3333 * VolV
                            Case Else ' trapzoidal
                                Ins(StorageIndex, X, Rno) = (Cnt(StorageIndex, X - 1, Rno) + Cnt(StorageIndex, X, Rno)) * 0.5
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * VolV
                        End Select
                        Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * CVoids(Rno) * 0.01
                        Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X - 1, Rno) + Ins(StorageIndex, X, Rno)
                        ZLast = X
                    Else
                        Stg(StorageIndex, X, Rno) = 0
                        Elev(StorageIndex, X, Rno) = 0
                        Cnt(StorageIndex, X, Rno) = 0
                        Ins(StorageIndex, X, Rno) = 0
                        Ts(StorageIndex, X, Rno) = 0
                    End If
                Next
            Case 3 ' manual
                ' Manual rows keep their typed totals, and each increment is the difference from
                ' the row above, so totals 0, 500 and 1300 give increments 500 and 800.
                Ins(StorageIndex, 0, Rno) = 0
                Ts(StorageIndex, 0, Rno) = 0
                For X = 1 To Grows
                    If Val(Stg(StorageIndex, X, Rno)) > 0 And Val(Ts(StorageIndex, X, Rno)) > 0 Then
                        ' we have an increment
                        VolV = Stg(StorageIndex, X, Rno) - Stg(StorageIndex, X - 1, Rno)
                        Ins(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) - Ts(StorageIndex, X - 1, Rno)
                        ZLast = X
                    Else
                        Stg(StorageIndex, X, Rno) = 0
                        Elev(StorageIndex, X, Rno) = 0
                        Cnt(StorageIndex, X, Rno) = 0
                        Ins(StorageIndex, X, Rno) = 0
                        Ts(StorageIndex, X, Rno) = 0
                    End If
                Next
        End Select

        ' The table ends at the first row with a zero stage, elevation or total: that row and
        ' every row below are cleared, and ZLast becomes the last kept row. For example, rows 1
        ' and 2 filled, row 3 empty and row 4 filled leave ZLast = 2 and clear row 4.
        For X = 1 To Grows
            If Stg(StorageIndex, X, Rno) = 0 Or Elev(StorageIndex, X, Rno) = 0 Or Ts(StorageIndex, X, Rno) = 0 Then ' reset to blank
                For Y = X To Grows
                    Stg(StorageIndex, Y, Rno) = 0
                    Elev(StorageIndex, Y, Rno) = 0
                    Cnt(StorageIndex, Y, Rno) = 0
                    Ins(StorageIndex, Y, Rno) = 0
                    Ts(StorageIndex, Y, Rno) = 0
                Next
                ZLast = X - 1
                Exit For
            End If
        Next

        ' ComputeIntermediate runs on the trimmed arrays, before the grid and the plot are
        ' refreshed from them.
        ComputeIntermediate()

        FillPondTable()

        PlotStageStorage()

        ' ZLast counts rows after row 0, so ZLast ≥ 2 means rows 0, 1 and 2 at least. With fewer
        ' rows the button only warns and leaves NextStep3But unchanged.
        If ZLast < 2 Then ' at least three rows of data
            MessageBox.Show("At least three (3) rows of data are required for accurate results", "Data Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            ' On success, the input panel is rebuilt, the marquee is cleared and the cursor
            ' returns to row 1's stage.
            SetupPondInput()
            PondContoursGrid.ShowMarquee = False
            PondContoursGrid.Select(1, 0, True)
            NextStep3But.IsEnabled = True
        End If

    End Sub

End Class
