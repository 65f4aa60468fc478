' Edits one weir record at a time, where WrNo picks the record and each weir property lives in
' arrays indexed by it. The list selection sets WrNo and then refreshes the input grid, output
' grid and plot. Edits in the single-column input grid are parsed, checked and stored by grid row,
' and a row's meaning depends on WrType and WrMethod. After each change the weir is marked as not
' calculated, INeedSaved is set, and UpdateWrOutputGrid and PlotDirectorWr redraw. Clear, copy and
' paste menu items reset the current record or fill it from another one, zeroing the computed
' results each time.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports System.Windows.Controls
Partial Public Class MainWindow
    Inherits System.Windows.Window
    '*************************************************************************
    'Channel Weir
    '*************************************************************************
    Dim LastRow As Integer


    ''' <summary>
    ''' Keeps the selection off rows 1, 9 and 12 by stepping one more row in the direction of
    ''' travel, using LastRow from SelectionChanging as the previous row. Moving down from row 8
    ''' lands on 9, which is greater than LastRow, so row 10 is selected. Moving up from 10 to 9
    ''' selects row 8 instead.
    ''' </summary>
    Private Sub WrInputGrid_SelectionChanged(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles WrInputGrid.SelectionChanged
        Dim ri As Integer
        ri = WrInputGrid.Selection.TopRow
        If ri = 1 Or ri = 9 Or ri = 12 Then
            Select Case ri
                Case > LastRow
                    WrInputGrid.Select(ri + 1, 0)
                    ri = ri + 1
                Case Else
                    WrInputGrid.Select(ri - 1, 0)
                    ri = ri - 1
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Records the top row before the selection moves, so WrInputGrid_SelectionChanged can tell a
    ''' downward move from an upward one.
    ''' </summary>
    Private Sub WrInputGrid_SelectionChanging(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles WrInputGrid.SelectionChanging
        LastRow = WrInputGrid.Selection.TopRow
    End Sub

    ''' <summary>
    ''' The edited row is taken from the current selection, not from e, so the selected row decides
    ''' which weir field is written. Text is parsed with Val, so blank or non-numeric input becomes
    ''' 0 and falls into the &lt;= 0 checks. When a check fails, a message is shown and the
    ''' selection moves to the row above, but the rejected value stays stored in the array.
    ''' </summary>
    Private Sub WrInputGrid_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles WrInputGrid.CellEditEnded
        Dim ri As Integer
        ri = WrInputGrid.Selection.TopRow
        Select Case ri
            Case = 0
                WrId(WrNo) = CStr(WrInputGrid(ri, 0))
                ' The list is refreshed so the new id appears in WrList.
                UpdateWrList()
            Case = 2
            Case = 3
                ' When My.Settings.IsReg is False, the typed length is discarded. The crest length
                ' is fixed at 1.0 when GoMetric is set and 5.0 otherwise, shown with a trailing
                ' "*", and Exit Select skips the checks below.
                If My.Settings.IsReg = False Then
                    If GoMetric Then WrCrestLen(WrNo) = 1.0# Else WrCrestLen(WrNo) = 5.0#
                    WrInputGrid(ri, 0) = Format(WrCrestLen(WrNo), UnitFormat) + "*"
                    Exit Select
                End If
                WrCrestLen(WrNo) = Val(WrInputGrid(ri, 0))
                ' For type 5 the total crest length must exceed WrLenX, the lower crest length
                ' entered in row 4. With WrLenX = 3, entering 3 fails and 4 passes.
                If WrType(WrNo) = 5 Then
                    If WrCrestLen(WrNo) <= 0# Then
                        Msg = "Total Crest Length must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                        WrInputGrid.Select(ri - 1, 0, False)
                    ElseIf WrCrestLen(WrNo) <= WrLenX(WrNo) Then
                        Msg = "Total Crest Length must be > Lower Crest Length"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                        WrInputGrid.Select(ri - 1, 0, False)
                    End If
                Else
                    If WrCrestLen(WrNo) <= 0# Then
                        Msg = "Crest Length must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                        WrInputGrid.Select(ri - 1, 0, False)
                    End If
                End If
            Case = 4
                Select Case WrType(WrNo)
                    ' Type 3 first resets the row 8 coefficient to SharpCrestedWeirCoeff. A slope
                    ' that is zero, negative or exactly 0.25 is then forced to 0.25, labelled "
                    ' Cipoletti" in the cell and given the Ccip coefficient instead.
                    Case 3
                        WrSideSlope(WrNo) = Val(WrInputGrid(ri, 0))
                        WrInputGrid(8, 0) = Format(SharpCrestedWeirCoeff, "0.00")
                        WrCoeff(WrNo) = SharpCrestedWeirCoeff
                        If WrSideSlope(WrNo) <= 0.0# Or WrSideSlope(WrNo) = 0.25 Then
                            WrSideSlope(WrNo) = 0.25 'css
                            WrInputGrid(ri, 0) = Format(WrSideSlope(WrNo), "") + " Cipoletti"
                            WrInputGrid(8, 0) = Format(Ccip, "0.000")
                            WrCoeff(WrNo) = Ccip
                        End If
                    Case 4
                        WrAngle(WrNo) = Val(WrInputGrid(ri, 0))
                        ' An angle outside 10 to 120 is reset to 90 after the message. The row 8
                        ' coefficient is then 2.54 times the tangent of half the angle, read back
                        ' with Val so that WrCoeff matches the rounding shown in the cell. For 90
                        ' degrees tan 45° = 1 gives 2.54, and 60 degrees gives 2.54 × 0.5774 ≈
                        ' 1.47.
                        If WrAngle(WrNo) < 10.0# Or WrAngle(WrNo) > 120.0# Then
                            Msg = "Angle must be >= 10 and <= 120"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            WrAngle(WrNo) = 90.0#
                            WrInputGrid(ri, 0) = Format(WrAngle(WrNo), "")
                        End If
                        WrInputGrid(8, 0) = Format(2.54 * Math.Tan(WrAngle(WrNo) / 2.0# * Math.PI / 180.0#), UnitFormat)
                        WrCoeff(WrNo) = Val(WrInputGrid(8, 0))
                    Case 5
                        ' The lower crest length must lie strictly between 0 and WrCrestLen. While
                        ' WrCrestLen is still 0, every value fails, so row 3 has to be filled in
                        ' first.
                        WrLenX(WrNo) = Val(WrInputGrid(ri, 0)) 'lx
                        If WrLenX(WrNo) <= 0.0# Or WrLenX(WrNo) >= WrCrestLen(WrNo) Then
                            Msg = "Lower Crest Length must be > 0 and Less than Total Crest Length"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            WrInputGrid.Select(ri - 1, 0, False)
                        End If
                End Select
            ' For types 1 to 4 row 5 holds the total depth, and for type 5 it holds WrCrestElUp.
            ' Any other type stores nothing here.
            Case = 5
                Select Case WrType(WrNo)
                    Case 1, 2, 3, 4
                        WrDepthDia(WrNo) = Val(WrInputGrid(ri, 0))
                        If WrDepthDia(WrNo) <= 0.0# Then
                            Msg = "Total Depth must be > 0"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            WrInputGrid.Select(ri - 1, 0, False)
                        End If
                    Case 5
                        WrCrestElUp(WrNo) = Val(WrInputGrid(ri, 0))
                        If WrCrestElUp(WrNo) <= 0.0# Then
                            Msg = "Crest Elevation Up must be > 0"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            WrInputGrid.Select(ri - 1, 0, False)
                        End If
                End Select
            Case = 6
                WrCrestEl(WrNo) = Val(WrInputGrid(ri, 0))
                ' For type 5 the test against WrCrestElUp (row 5) runs before the positivity test,
                ' so a value that fails both shows only the first message.
                If WrType(WrNo) = 5 Then
                    If WrCrestEl(WrNo) >= WrCrestElUp(WrNo) Then
                        Msg = "Crest Elevation must be below Crest Elevation Up"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                        WrInputGrid.Select(ri - 1, 0, False)
                    ElseIf WrCrestEl(WrNo) <= 0.0# Then
                        Msg = "Crest Elevation must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                        WrInputGrid.Select(ri - 1, 0, False)
                    End If
                Else
                    If WrCrestEl(WrNo) <= 0.0# Then
                        Msg = "Crest Elevation must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                        WrInputGrid.Select(ri - 1, 0, False)
                    End If
                End If
            ' Row 7 writes WrDepthDia, the same field that row 5 writes for types 1 to 4, and
            ' applies its own positivity check.
            Case = 7
                WrDepthDia(WrNo) = Val(WrInputGrid(ri, 0))
                If WrDepthDia(WrNo) <= 0.0 Then
                    Msg = "Upper Weir Depth must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    WrInputGrid.Select(ri - 1, 0, False)
                End If
            Case = 8
                WrCoeff(WrNo) = Val(WrInputGrid(ri, 0))
                If WrType(WrNo) = 4 Then
                    ' For type 4, a value of zero or less is replaced by the angle-derived value,
                    ' in the cell and in WrCoeff.
                    If WrCoeff(WrNo) <= 0.0 Then WrInputGrid(ri, 0) = Format(2.54 * Math.Tan(WrAngle(WrNo) / 2.0 * Math.PI / 180.0), UnitFormat)
                    If WrCoeff(WrNo) <= 0.0 Then WrCoeff(WrNo) = Val(WrInputGrid(ri, 0))
                Else
                    ' A coefficient of zero or less is replaced by a default and written back to
                    ' the cell: BroadCrestedWeirCoeff for type 2 and SharpCrestedWeirCoeff for
                    ' types 1, 3 and 5. Other types keep the entered value.
                    If WrCoeff(WrNo) <= 0.0# Then
                        Select Case WrType(WrNo)
                            Case 1, 3, 4, 5
                                WrCoeff(WrNo) = SharpCrestedWeirCoeff
                            Case 2
                                WrCoeff(WrNo) = BroadCrestedWeirCoeff
                        End Select
                        WrInputGrid(ri, 0) = Format(WrCoeff(WrNo), UnitFormat)
                    End If
                End If
            ' Row 11 changes meaning with WrMethod: a point count for method 0, a single flow for
            ' method 1 and a known depth for method 2. Method 3 stores nothing.
            Case = 11
                Select Case WrMethod(WrNo)
                    Case 0
                        ' The count is clamped, so values above MaxPts become MaxPts and values
                        ' below 1 become 10, including blank or text input that Val reads as 0.
                        ' The cell is then rewritten with the result. NPointsWr is set to 0 again
                        ' at the end of this handler.
                        WrQIncr(WrNo) = CInt(Val(WrInputGrid(ri, 0)))
                        If WrQIncr(WrNo) > MaxPts Then WrQIncr(WrNo) = MaxPts
                        If WrQIncr(WrNo) < 1 Then WrQIncr(WrNo) = 10
                        NPointsWr(WrNo) = WrQIncr(WrNo)
                        WrInputGrid(ri, 0) = Format(NPointsWr(WrNo), "0")
                    Case 1
                        ' A single flow sets the minimum and maximum equal. Entering 0 while
                        ' hydrograph HyNo has a positive Qpk uses that peak instead and labels the
                        ' cell with the hydrograph number.
                        WrQMin(WrNo) = Val(WrInputGrid(ri, 0))
                        WrQMax(WrNo) = WrQMin(WrNo)
                        If WrQMin(WrNo) = 0.0# And Qpk(HyNo) > 0.0# Then
                            WrQMax(WrNo) = Qpk(HyNo)
                            WrQMin(WrNo) = Qpk(HyNo)
                            WrInputGrid(ri, 0) = Format(WrQMin(WrNo), UnitFormat) + " - Hydrograph " + HyNo.ToString
                        End If
                        NPointsWr(WrNo) = 1
                    Case 2
                        NPointsWr(WrNo) = 1
                        WrKnownD(WrNo) = Val(WrInputGrid(ri, 0))
                        Select Case WrType(WrNo)
                            Case 1, 2, 3, 4
                                If WrKnownD(WrNo) > WrDepthDia(WrNo) Then
                                    Msg = "Known Depth must be <= Total Depth"
                                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                                    WrInputGrid.Select(ri - 1, 0, False)
                                End If
                            Case 5
                                ' For type 5 the depth limit adds the step between the two crest
                                ' elevations. With WrDepthDia = 2, WrCrestElUp = 101 and WrCrestEl
                                ' = 100, known depths up to 3 are accepted.
                                If WrKnownD(WrNo) > WrDepthDia(WrNo) + (WrCrestElUp(WrNo) - WrCrestEl(WrNo)) Then
                                    Msg = "Known Depth must be <= Total Depth"
                                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                                    WrInputGrid.Select(ri - 1, 0, False)
                                End If
                        End Select
                    Case 3
                End Select

            Case = 13
                ' Tailwater must be below the top of the weir. For types 1 to 4 that is crest
                ' elevation plus depth, and for type 5 it is WrCrestElUp plus depth. With a crest
                ' of 100 and a depth of 2, any tailwater of 102 or more is rejected.
                WrTw(WrNo) = Val(WrInputGrid(ri, 0))
                Select Case WrType(WrNo)
                    Case 1, 2, 3, 4
                        If WrTw(WrNo) >= WrCrestEl(WrNo) + WrDepthDia(WrNo) Then
                            Msg = "Tailwater Elevation must be below Weir Depth "
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            WrInputGrid.Select(ri - 1, 0, False)
                        End If
                    Case 5
                        If WrTw(WrNo) >= WrCrestElUp(WrNo) + WrDepthDia(WrNo) Then
                            Msg = "Tailwater Elevation must be below Weir Depth "
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            WrInputGrid.Select(ri - 1, 0, False)
                        End If
                End Select
        End Select
        ' These steps run after every row, including rows that failed a check or stored nothing.
        ' Results are marked out of date, the project is flagged unsaved, and the point count is
        ' cleared before the output grid and plot redraw.
        WrCurrentCalc(WrNo) = False
        INeedSaved = True
        NPointsWr(WrNo) = 0
        UpdateWrOutputGrid()
        PlotDirectorWr()
    End Sub

    ''' <summary>
    ''' The combo index becomes WrMethod. The input grid is rebuilt because row 11 changes meaning
    ''' with the method, and row 11 is then selected so its new value can be entered next.
    ''' </summary>
    Private Sub WrMethodcmb_DropDownClosed(sender As Object, e As EventArgs) Handles WrMethodcmb.DropDownClosed
        WrMethod(WrNo) = WrMethodcmb.SelectedIndex
        WrCurrentCalc(WrNo) = False
        INeedSaved = True
        UpdateWrInputGrid()
        NPointsWr(WrNo) = 0
        UpdateWrOutputGrid()
        PlotDirectorWr()
        UpdateWrList()
        WrInputGrid.Select(11, 0, False)
    End Sub

    ''' <summary>
    ''' UserDefQOrigin is set before the dialog is created. ShowDialog blocks until the dialog
    ''' closes, after which the weir is treated as changed whether or not anything was entered.
    ''' </summary>
    Private Sub WrUserDefQ_Click(sender As Object, e As RoutedEventArgs) Handles WrUserDefQ.Click
        UserDefQOrigin = "Weir"
        Dim ChUserDefQd As New ChUserDefQ
        ChUserDefQd.ShowDialog()
        WrCurrentCalc(WrNo) = False
        INeedSaved = True
        NPointsWr(WrNo) = 0
        UpdateWrInputGrid()
        UpdateWrOutputGrid()
        PlotDirectorWr()
    End Sub

    Private Sub WrList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles WrList.SelectionChanged
        ' Events raised before the window has loaded are ignored, as are events while the list has
        ' no selection (index -1).
        If Me.IsLoaded = False Then Exit Sub

        If WrList.SelectedIndex < 0 Then Exit Sub

        ' The list index is zero-based and weir numbers start at 1, so index 0 selects WrNo 1. Row
        ' 1 of the results is then copied into slot 0 before plotting.
        WrNo = WrList.SelectedIndex + 1
        UpdateWrInputGrid()
        UpdateWrOutputGrid()
        UpdateWrPlotData(1)
        PlotDirectorWr()
    End Sub

    ''' <summary>
    ''' Copies the given row of each result array for the current weir into row 0.
    ''' WrList_SelectionChanged passes 1.
    ''' </summary>
    Public Sub UpdateWrPlotData(row As Integer)
        WrQ(WrNo, 0) = WrQ(WrNo, row)
        WrDepth(WrNo, 0) = WrDepth(WrNo, row)
        WrArea(WrNo, 0) = WrArea(WrNo, row)
        WrVel(WrNo, 0) = WrVel(WrNo, row)
        WrTopWid(WrNo, 0) = WrTopWid(WrNo, row)
        WrEGL(WrNo, 0) = WrEGL(WrNo, row)
        WrYc(WrNo, 0) = WrYc(WrNo, row)
    End Sub

    ''' <summary>
    ''' Resets every stored field of the current weir only, including user flows from index 0 and
    ''' result rows 0 through MaxPts. It then refreshes the grids, the list and the plot.
    ''' SharedIndex is not declared here, so the loops use and change that shared variable.
    ''' </summary>
    Public Sub ClearWeir()
        WrId(WrNo) = ""
        WrCurrentCalc(WrNo) = False
        NPointsWr(WrNo) = 0
        WrType(WrNo) = 0
        WrCrestLen(WrNo) = 0.0
        WrDepthDia(WrNo) = 0.0
        WrSideSlope(WrNo) = 0.0
        WrAngle(WrNo) = 0
        WrCoeff(WrNo) = 0
        WrCrestEl(WrNo) = 0.0
        WrLenX(WrNo) = 0.0
        WrCrestElUp(WrNo) = 0.0
        WrTw(WrNo) = 0
        WryMinAdjust(WrNo) = 0
        WrMethod(WrNo) = 0
        WrQMin(WrNo) = 0.0
        WrQMax(WrNo) = 0.0
        WrQIncr(WrNo) = 0
        WrKnownD(WrNo) = 0
        For SharedIndex = 0 To MaxUserQs
            WrUserQs(SharedIndex, WrNo) = 0.0
            WrUserQsID(SharedIndex, WrNo) = ""
        Next
        For SharedIndex = 0 To MaxPts
            WrQ(WrNo, SharedIndex) = 0.0
            WrDepth(WrNo, SharedIndex) = 0.0
            WrArea(WrNo, SharedIndex) = 0.0
            WrVel(WrNo, SharedIndex) = 0.0
            WrTopWid(WrNo, SharedIndex) = 0.0
            WrEGL(WrNo, SharedIndex) = 0.0
            WrYc(WrNo, SharedIndex) = 0.0
        Next

        INeedSaved = True
        UpdateWrInputGrid()
        UpdateWrOutputGrid()
        UpdateWrList()
        PlotDirectorWr()
    End Sub

    Private Sub MenuClearWrList_Click(sender As Object, e As RoutedEventArgs) Handles MenuClearWrList.Click
        ClearWeir()
    End Sub

    Private Sub MenuCopyWrList_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyWrList.Click
        ' Copy records only the weir number, and the values are read at paste time. Any edits made
        ' to the source between copy and paste are therefore carried over.
        If Me.IsLoaded = False Then Exit Sub
        CopyWrNo = WrNo
        MenuPasteWrList.IsEnabled = True
    End Sub

    Private Sub MenuPasteWrList_Click(sender As Object, e As RoutedEventArgs) Handles MenuPasteWrList.Click
        ' Paste needs a copied weir number between 1 and Max that differs from the current weir.
        ' Because CopyWrNo is set to 0 after a paste, the first test fails until Copy is used
        ' again.
        If CopyWrNo >= 1 And CopyWrNo <= Max And CopyWrNo <> WrNo Then
            WrId(WrNo) = WrId(CopyWrNo)
            WrCurrentCalc(WrNo) = WrCurrentCalc(CopyWrNo)
            NPointsWr(WrNo) = NPointsWr(CopyWrNo)
            WrType(WrNo) = WrType(CopyWrNo)
            WrCrestLen(WrNo) = WrCrestLen(CopyWrNo)
            WrDepthDia(WrNo) = WrDepthDia(CopyWrNo)
            WrSideSlope(WrNo) = WrSideSlope(CopyWrNo)
            WrAngle(WrNo) = WrAngle(CopyWrNo)
            WrCoeff(WrNo) = WrCoeff(CopyWrNo)
            WrCrestEl(WrNo) = WrCrestEl(CopyWrNo)
            WrLenX(WrNo) = WrLenX(CopyWrNo)
            WrCrestElUp(WrNo) = WrCrestElUp(CopyWrNo)
            WrTw(WrNo) = WrTw(CopyWrNo)
            WryMinAdjust(WrNo) = WryMinAdjust(CopyWrNo)
            WrMethod(WrNo) = WrMethod(CopyWrNo)
            WrQMin(WrNo) = WrQMin(CopyWrNo)
            WrQMax(WrNo) = WrQMax(CopyWrNo)
            WrQIncr(WrNo) = WrQIncr(CopyWrNo)
            WrKnownD(WrNo) = WrKnownD(CopyWrNo)
            ' User flow entries are copied from index 1 through MaxUserQs.
            For SharedIndex = 1 To MaxUserQs
                WrUserQsID(SharedIndex, WrNo) = WrUserQsID(SharedIndex, CopyWrNo)
                WrUserQs(SharedIndex, WrNo) = WrUserQs(SharedIndex, CopyWrNo)
            Next
            ' The copied calc flag and point count are overwritten and the result arrays cleared,
            ' because computed results are not copied and the target must be recalculated.
            WrCurrentCalc(WrNo) = False
            NPointsWr(WrNo) = 0
            For SharedIndex = 0 To MaxPts
                WrQ(WrNo, SharedIndex) = 0.0
                WrDepth(WrNo, SharedIndex) = 0.0
                WrArea(WrNo, SharedIndex) = 0.0
                WrVel(WrNo, SharedIndex) = 0.0
                WrTopWid(WrNo, SharedIndex) = 0.0
                WrEGL(WrNo, SharedIndex) = 0.0
                WrYc(WrNo, SharedIndex) = 0.0
            Next

            UpdateWrInputGrid()
            UpdateWrOutputGrid()
            UpdateWrList()
            PlotDirectorWr()
            ' Paste is disabled and CopyWrNo cleared, so each copy can be pasted only once.
            MenuPasteWrList.IsEnabled = False
            CopyWrNo = 0
            INeedSaved = True
        End If
    End Sub

End Class
