' Event handlers and helpers for the pond design window cover four areas: the culvert or orifice
' shape picker, inserting and deleting rows in the stage-storage contour table, toggling the
' flow-path schematic, and scaling the pond up or down. The contour routines keep PondContoursGrid
' in step with the parallel arrays Stg, Elev, Cnt, Ins and Ts. Those arrays are indexed as
' (StorageIndex, row, Rno), so each edit must move the grid text and the array entries together.
' ScalePond takes its inputs from the grid text and PondScaleIncr, rebuilds the grid from
' recalculated arrays, and then refreshes the storage warning and enables DoneBut.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports C1.WPF.FlexGrid
Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Saves the chosen shape index for the current outlet and reshapes the input grid to match.
    ''' Index 0 shows a single "Diameter" row and hides row 3. The other listed indices relabel row
    ''' 2 as "Rise" and show row 3 for the second dimension. Culverts always write slot 1 of
    ''' CulvShape, while orifices write slot CI.
    ''' </summary>
    Private Sub cmbCulvShape_DropDownClosed(sender As Object, e As EventArgs) Handles cmbCulvShape.DropDownClosed
        Select Case OutletType
            Case "Culvert"
                CulvShape(1, Rno) = cmbCulvShape.SelectedIndex
                Select Case CulvShape(1, Rno)
                    Case 0
                        OutletsInputGrid.RowHeaders(2, 0) = "Diameter (" & UnitIn & ") = "
                        OutletsInputGrid.Rows(2).Background = Brushes.White
                        OutletsInputGrid.Rows(3).Visible = False
                    ' Culverts treat shapes 1 and 2 alike. Orifices handle only shape 1 here, so
                    ' their shape 2 leaves the grid labels unchanged.
                    Case 1, 2
                        OutletsInputGrid.RowHeaders(2, 0) = "Rise (" & UnitIn & ") = "
                        OutletsInputGrid.Rows(2).Background = OutletsInputGrid.RowBackground
                        OutletsInputGrid.Rows(3).Visible = True
                End Select
                ' Moves the selection to the size cell so the user can enter the dimension for the
                ' new shape.
                OutletsInputGrid.Select(2, 0, True)
            Case "Orifice"
                CulvShape(CI, Rno) = cmbCulvShape.SelectedIndex
                Select Case CulvShape(CI, Rno)
                    Case 0
                        OutletsInputGrid.RowHeaders(2, 0) = "Diameter (" & UnitIn & ") = "
                        OutletsInputGrid.Rows(2).Background = Brushes.White
                        OutletsInputGrid.Rows(3).Visible = False
                    Case 1
                        OutletsInputGrid.RowHeaders(2, 0) = "Rise (" & UnitIn & ") = "
                        OutletsInputGrid.Rows(2).Background = OutletsInputGrid.RowBackground
                        OutletsInputGrid.Rows(3).Visible = True
                End Select
                OutletsInputGrid.Select(2, 0, True)
        End Select
    End Sub
    ''' <summary>
    ''' Opens a blank contour row at SelRow by pushing every row below it down by one. The original
    ''' last row falls off the end.
    ''' </summary>
    Private Sub MenuInsertContours_Click(sender As Object, e As RoutedEventArgs) Handles MenuInsertContours.Click
        ' Exits silently when the selected row (other than row 0) has a zero stage or elevation,
        ' so inserting works only on a populated row.
        If (Stg(StorageIndex, SelRow, Rno) = 0 Or Elev(StorageIndex, SelRow, Rno) = 0) And SelRow > 0 Then Exit Sub
        If SelRow >= Grows + 1 Then
            MessageBox.Show("Cannot Insert beyond " & Grows.ToString & " Rows", "Insert Row", MessageBoxButton.OK, MessageBoxImage.Information)
        ElseIf SelRow = 0 Then
            MessageBox.Show("Cannot Insert before Stage zero", "Insert Row", MessageBoxButton.OK, MessageBoxImage.Information)
        Else
            Dim zs, za, zc, zi, zt As String
            ' Walks from the bottom up, so each row is copied before it is overwritten. For
            ' example, with SelRow = 2 and six rows, row 4 moves to 5, then 3 to 4, then 2 to 3.
            For X = PondContoursGrid.Rows.Count - 1 To SelRow + 1 Step -1
                zs = PondContoursGrid(X - 1, 0)
                za = PondContoursGrid(X - 1, 1)
                zc = PondContoursGrid(X - 1, 2)
                ' An empty row (stage and elevation both zero) keeps its text as is. A populated
                ' row must have its volumes recalculated, so it is marked "TBD". With StorageIndex
                ' 0 both volumes are derived and both become "TBD"; otherwise the total is user
                ' data and is kept.
                If Stg(StorageIndex, X - 1, Rno) = 0 And Elev(StorageIndex, X - 1, Rno) = 0 Then
                    zi = PondContoursGrid(X - 1, 3)
                    zt = PondContoursGrid(X - 1, 4)
                Else
                    If StorageIndex = 0 Then
                        zi = "TBD"
                        zt = "TBD"
                    Else
                        zi = "TBD"
                        zt = PondContoursGrid(X - 1, 4)
                    End If
                End If
                PondContoursGrid(X, 0) = zs
                PondContoursGrid(X, 1) = za
                PondContoursGrid(X, 2) = zc
                PondContoursGrid(X, 3) = zi
                PondContoursGrid(X, 4) = zt
                Stg(StorageIndex, X, Rno) = Stg(StorageIndex, X - 1, Rno)
                Elev(StorageIndex, X, Rno) = Elev(StorageIndex, X - 1, Rno)
                Cnt(StorageIndex, X, Rno) = Cnt(StorageIndex, X - 1, Rno)
                ' Ins is zeroed because the incremental volume is no longer valid after the shift.
                ' Ts is kept only when totals are entered directly (StorageIndex other than 0).
                Ins(StorageIndex, X, Rno) = 0
                If StorageIndex = 0 Then
                    Ts(StorageIndex, X, Rno) = 0
                Else
                    Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X - 1, Rno)
                End If
            Next
            ' Clears the opened row in both the grid and the arrays, so it reads as empty to the
            ' checks above.
            PondContoursGrid(SelRow, 0) = ""
            PondContoursGrid(SelRow, 1) = ""
            PondContoursGrid(SelRow, 2) = ""
            PondContoursGrid(SelRow, 3) = ""
            PondContoursGrid(SelRow, 4) = ""
            Stg(StorageIndex, SelRow, Rno) = 0
            Elev(StorageIndex, SelRow, Rno) = 0
            Cnt(StorageIndex, SelRow, Rno) = 0
            Ins(StorageIndex, SelRow, Rno) = 0
            Ts(StorageIndex, SelRow, Rno) = 0
            PondContoursGrid.Select(SelRow, 0, False)
        End If
    End Sub
    ''' <summary>
    ''' Removes the row at SelRow by pulling every later row up by one and blanking the last row.
    ''' Unlike insert, it does not check whether the selected row is empty.
    ''' </summary>
    Private Sub MenuDeleteContours_Click(sender As Object, e As RoutedEventArgs) Handles MenuDeleteContours.Click

        If SelRow >= Grows + 1 Then
            MessageBox.Show("Cannot Delete beyond Row " & Grows.ToString, "Delete Row", MessageBoxButton.OK, MessageBoxImage.Information)
        ElseIf SelRow = 0 Then
            MessageBox.Show("Cannot Delete Row at Stage zero", "Delete Row", MessageBoxButton.OK, MessageBoxImage.Information)
        Else
            Dim zs, za, zc, zi, zt As String
            For X = SelRow + 1 To PondContoursGrid.Rows.Count - 1
                zs = PondContoursGrid(X, 0)
                za = PondContoursGrid(X, 1)
                zc = PondContoursGrid(X, 2)
                ' Uses the same "TBD" rules as insert, because a shifted populated row needs its
                ' volumes recalculated.
                If Stg(StorageIndex, X, Rno) = 0 And Elev(StorageIndex, X, Rno) = 0 Then
                    zi = PondContoursGrid(X, 3)
                    zt = PondContoursGrid(X, 4)
                Else
                    If StorageIndex = 0 Then
                        zi = "TBD"
                        zt = "TBD"
                    Else
                        zi = "TBD"
                        zt = PondContoursGrid(X, 4)
                    End If
                End If
                PondContoursGrid(X - 1, 0) = zs
                PondContoursGrid(X - 1, 1) = za
                PondContoursGrid(X - 1, 2) = zc
                PondContoursGrid(X - 1, 3) = zi
                PondContoursGrid(X - 1, 4) = zt
                Stg(StorageIndex, X - 1, Rno) = Stg(StorageIndex, X, Rno)
                Elev(StorageIndex, X - 1, Rno) = Elev(StorageIndex, X, Rno)
                Cnt(StorageIndex, X - 1, Rno) = Cnt(StorageIndex, X, Rno)
                Ins(StorageIndex, X - 1, Rno) = 0
                If StorageIndex = 0 Then
                    Ts(StorageIndex, X - 1, Rno) = 0
                Else
                    Ts(StorageIndex, X - 1, Rno) = Ts(StorageIndex, X, Rno)
                End If
            Next
            ' After the shift, the last row still holds a duplicate of its old contents, so it is
            ' wiped here.
            Dim z As Integer = PondContoursGrid.Rows.Count - 1
            PondContoursGrid(z, 0) = ""
            PondContoursGrid(z, 1) = ""
            PondContoursGrid(z, 2) = ""
            PondContoursGrid(z, 3) = ""
            PondContoursGrid(z, 4) = ""
            Stg(StorageIndex, z, Rno) = 0
            Elev(StorageIndex, z, Rno) = 0
            Cnt(StorageIndex, z, Rno) = 0
            Ins(StorageIndex, z, Rno) = 0
            Ts(StorageIndex, z, Rno) = 0
            PondContoursGrid.Select(SelRow, 0, False)
        End If
    End Sub
    Private Sub FlowPathCheck_Checked(sender As Object, e As RoutedEventArgs) Handles FlowPathCheck.Checked
        ' Skips while the window is still loading, so an initial IsChecked value does not trigger
        ' a schematic redraw.
        If Me.IsLoaded Then
            FlowPathAnimation = FlowPathCheck.IsChecked.Value
            PlotNewSchematic()
        End If
    End Sub
    Private Sub FlowPathCheck_Unchecked(sender As Object, e As RoutedEventArgs) Handles FlowPathCheck.Unchecked
        If Me.IsLoaded Then
            FlowPathAnimation = FlowPathCheck.IsChecked.Value
            PlotNewSchematic()
        End If
    End Sub
    ''' <summary>
    ''' A Shift-click steps ten increments at once. The Single value is converted back to an integer
    ''' step for ScalePond.
    ''' </summary>
    Private Sub ButScalePondDn_Click(sender As Object, e As RoutedEventArgs) Handles ButScalePondDn.Click
        Dim Scale As Single = -1
        If My.Computer.Keyboard.ShiftKeyDown Then
            Scale = -10
        End If
        ScalePond(CInt(Scale))
    End Sub
    Private Sub ButScalePondUp_Click(sender As Object, e As RoutedEventArgs) Handles ButScalePondUp.Click
        Dim Scale As Integer = 1
        If My.Computer.Keyboard.ShiftKeyDown Then
            Scale = 10
        End If
        ScalePond(Scale)
    End Sub
    ''' <summary>
    ''' Scales the pond by ScaleInc steps of PondScaleIncr per row. With StorageIndex 0 it scales
    ''' contour areas (column 2) and recomputes volumes. With StorageIndex 3 it scales total
    ''' storages (column 4). Any other StorageIndex leaves cy and base at 0, and the second Select
    ''' changes nothing.
    ''' </summary>
    Public Sub ScalePond(ScaleInc As Integer)
        Dim delX, delQ, tmp As Single
        Dim cy, base As Integer
        Select Case StorageIndex
            Case 0
                cy = 2
                base = 0
            Case 3
                cy = 4
                base = 1
        End Select
        ' Dry run before any change: if any positive value would reach zero or below, the routine
        ' beeps and leaves everything untouched. For example, 400 with an increment of 50 and
        ' ScaleInc of -10 gives -100, which is rejected.
        For X = base To Grows
            delX = Val(Replace(PondContoursGrid(X, cy), ",", ""))
            If delX > 0 Then
                delX += PondScaleIncr(X) * ScaleInc
                If delX <= 0 Then
                    Beep()
                    Exit Sub
                End If
            End If
        Next
        ' Fresh zero-filled arrays of Grows + 1 entries. Row 0 keeps zero incremental and total
        ' storage, which is the starting point for the running sum.
        ReDim NewContour(Grows)
        ReDim NewIncrStor(Grows)
        ReDim NewTotStor(Grows)

        ' Set before the grid cells are rewritten below, and not cleared in this routine.
        ImScaling = True
        Select Case StorageIndex
            Case 0
                For X = 0 To Grows
                    delX = Val(Replace(PondContoursGrid(X, 2), ",", ""))
                    If delX > 0 Then
                        NewContour(X) = delX + PondScaleIncr(X) * ScaleInc
                        If NewContour(X) <= 0 Then Exit For
                    End If
                Next
                For X = 1 To Grows
                    ' Used only as a positive test. Val stops at the first comma, but a formatted
                    ' area still reads as greater than zero.
                    delX = Val(PondContoursGrid(X, 2))
                    If Elev(StorageIndex, X, Rno) > 0 And delX > 0 Then
                        If NewContour(X) > 0 Then
                            ' Stage difference between this contour and the one below it, which is
                            ' the depth of the layer being measured.
                            delQ = Stg(StorageIndex, X, Rno) - Stg(StorageIndex, X - 1, Rno)
                            Select Case CVolumeBy(Rno)
                                ' Conic method: (A1 + A2 + √(A1·A2))·Δh/3. For example, areas 1000
                                ' and 2000 with Δh = 1 give (1000 + 2000 + 1414.2) × 0.3333 ≈
                                ' 1471.
                                Case "Conic"
                                    NewIncrStor(X) = (NewContour(X - 1) * NewContour(X)) ^ 0.5
                                    NewIncrStor(X) = NewIncrStor(X) + NewContour(X - 1) + NewContour(X)
                                    NewIncrStor(X) = NewIncrStor(X) * 0.3333 * delQ
                                ' Average end area: (A1 + A2)/2·Δh. The same areas and depth give
                                ' 1500.
                                Case Else
                                    NewIncrStor(X) = (NewContour(X - 1) + NewContour(X)) * 0.5
                                    NewIncrStor(X) = NewIncrStor(X) * delQ
                            End Select
                            ' CVoids is a percentage. A value of 40 turns 1500 into 600, and 100
                            ' leaves the volume unchanged.
                            NewIncrStor(X) = NewIncrStor(X) * CVoids(Rno) * 0.01
                            NewTotStor(X) = NewTotStor(X - 1) + NewIncrStor(X)
                        Else
                            Exit For
                        End If
                    End If
                Next
                ' Clears the whole grid, then refills only rows with a nonzero elevation from the
                ' arrays. Only the grid receives the scaled areas; Stg, Elev and Cnt are left
                ' unchanged.
                For X = 0 To PondContoursGrid.Rows.Count - 1
                    For Y = 0 To PondContoursGrid.Columns.Count - 1
                        PondContoursGrid(X, Y) = ""
                    Next
                Next
                For X = 0 To Grows
                    If Elev(StorageIndex, X, Rno) > 0 Then
                        PondContoursGrid(X, 0) = Format(Stg(StorageIndex, X, Rno), UnitFormat)
                        PondContoursGrid(X, 1) = Format(Elev(StorageIndex, X, Rno), UnitFormat)
                        PondContoursGrid(X, 2) = Format(NewContour(X), "#,##0")
                        PondContoursGrid(X, 3) = Format(NewIncrStor(X), FormatVol(NewIncrStor(X)))
                        PondContoursGrid(X, 4) = Format(NewTotStor(X), FormatVol(NewTotStor(X)))
                    End If
                Next X
                ' Makes the last column take up the remaining width, with a 20-pixel minimum.
                PondContoursGrid.Columns(PondContoursGrid.Columns.Count - 1).MinWidth = 20
                PondContoursGrid.Columns(PondContoursGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
            Case 3
                Ins(StorageIndex, 0, Rno) = 0
                Ts(StorageIndex, 0, Rno) = 0
                For X = 1 To Grows
                    If Elev(StorageIndex, X, Rno) > 0 Then
                        ' Total storage is scaled directly here, with no area data. For example,
                        ' 500 with an increment of 20 and ScaleInc of 10 becomes 700.
                        tmp = Val(Replace(PondContoursGrid(X, 4), ",", ""))
                        If tmp > 0 Then
                            NewTotStor(X) = tmp + PondScaleIncr(X) * ScaleInc
                            If NewTotStor(X) <= 0 Then Exit For
                        End If
                    End If
                Next
                For X = 1 To Grows
                    ' The incremental volume is the difference between consecutive scaled totals.
                    ' For example, totals of 700 and 1400 give increments of 700 and 700. A row
                    ' without a stage or a scaled total is zeroed in every array, so the refill
                    ' below drops it.
                    If Stg(StorageIndex, X, Rno) > 0 And NewTotStor(X) > 0 Then
                        delQ = Stg(StorageIndex, X, Rno) - Stg(StorageIndex, X - 1, Rno)
                        NewIncrStor(X) = NewTotStor(X) - NewTotStor(X - 1)
                    Else
                        Stg(StorageIndex, X, Rno) = 0
                        Elev(StorageIndex, X, Rno) = 0
                        Cnt(StorageIndex, X, Rno) = 0
                        Ins(StorageIndex, X, Rno) = 0
                        Ts(StorageIndex, X, Rno) = 0
                    End If
                Next
                For X = 0 To PondContoursGrid.Rows.Count - 1
                    For Y = 0 To PondContoursGrid.Columns.Count - 1
                        PondContoursGrid(X, Y) = ""
                    Next
                Next
                For X = 0 To Grows
                    If Elev(StorageIndex, X, Rno) > 0 Then
                        PondContoursGrid(X, 0) = Format(Stg(StorageIndex, X, Rno), UnitFormat)
                        PondContoursGrid(X, 1) = Format(Elev(StorageIndex, X, Rno), UnitFormat)
                        ' Contour areas do not apply when totals are entered directly.
                        PondContoursGrid(X, 2) = "n/a"
                        PondContoursGrid(X, 3) = Format(NewIncrStor(X), FormatVol(NewIncrStor(X)))
                        PondContoursGrid(X, 4) = Format(NewTotStor(X), FormatVol(NewTotStor(X)))
                    End If
                Next X
                PondContoursGrid.Columns(PondContoursGrid.Columns.Count - 1).MinWidth = 20
                PondContoursGrid.Columns(PondContoursGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        End Select
        ' Picks the largest required storage over storm entries 1 to Idf. The warning is shown
        ' only when that maximum is positive, and it is never hidden here.
        Dim MaxNeed As Single = 0
        For Y = 1 To Idf
            If ReqStor(Y, Rno) > MaxNeed Then
                MaxNeed = ReqStor(Y, Rno)
            End If
        Next
        If MaxNeed > 0 Then
            StorageWarning.Content = "Estimated required storage = " & Format(MaxNeed, "#,##0") & " (" & UnitVol & ")"
            StorageWarning.Visibility = Visibility.Visible
        End If
        DoneBut.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Shows the "copy to User" menu item only when the selected column is past the first three and
    ''' has one of the listed discharge headers. For example, "Weir 2" produces "Copy Weir 2
    ''' discharge data to User".
    ''' </summary>
    Private Sub OutletsOutputGrid_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles OutletsOutputGrid.ContextMenuOpening
        ' Resets the header and hides the item first, so a name left over from the last opening
        ' never appears on an unrelated column.
        MenuCopytoUser.Header = "Copy discharge data to User"
        MenuCopytoUser.Visibility = Visibility.Collapsed
        Dim c As Integer = OutletsOutputGrid.Selection.Column
        If c > 2 And c < OutletsOutputGrid.Columns.Count Then
            Dim arr As String = OutletsOutputGrid.ColumnHeaders(0, c)
            Select Case arr
                Case "Culvert", "Orifice 1", "Orifice 2", "Orifice 3", "Weir 1", "Weir 2", "Weir 3", "Perf", "Exfil", "Total Q"
                    MenuCopytoUser.Header = "Copy " & arr & " discharge data to User"
                    MenuCopytoUser.Visibility = Visibility.Visible
            End Select
        End If
    End Sub

End Class
