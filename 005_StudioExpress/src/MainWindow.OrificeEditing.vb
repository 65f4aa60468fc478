' Handles editing of one orifice record at a time. The record lives in shared arrays indexed by
' OrNo, and its computed rating points are held per point index. Grid edits, combo box changes,
' list selection, the user-flow dialog, clear and copy/paste each write into those arrays. Most of
' them then mark the results stale by setting OrCurrentCalc to False and NPointsOr to 0, rebuild
' the output grid, reset OryMinAdjust and redraw through PlotDirectorOr. LastRow is shared between
' the two selection handlers so spacer rows in the input grid can be skipped. CopyOrNo carries the
' source record from the copy menu to the paste menu.
Option Strict Off
Imports Microsoft.Win32
Imports System.Windows
Imports C1.WPF

Partial Public Class MainWindow
    Inherits System.Windows.Window

    'Orifice

    ' ''' <summary>
    ' ''' Orifice output grid
    ' ''' </summary>
    Sub UpdateOrifOutputGrid()
        ' When there are no computed points the table is just emptied. Every editing handler sets
        ' NPointsOr to 0 before calling this, so any edit blanks the results until a new
        ' calculation fills them.
        If NPointsOr(OrNo) <= 0 Then
            OrOutputGrid.Rows.Clear()
            Exit Sub
        End If
        ' All rows are created first so that the cell writes below can address rows directly.
        OrOutputGrid.Rows.Clear()
        For SharedIndex = 1 To NPointsOr(OrNo)
            Dim row As New C1.WPF.FlexGrid.Row
            OrOutputGrid.Rows.Add(row)
        Next
        For SharedIndex = 1 To NPointsOr(OrNo)
            ' Grid rows start at 0 and point arrays start at 1, so point 1 goes to row 0.
            Dim w As Integer = SharedIndex - 1
            ' Only method 3 fills column 0, with the ID of each user flow; the column is hidden
            ' for the other methods further down.
            If OrMethod(OrNo) = 3 Then OrOutputGrid.Item(w, 0) = OrUserQsID(SharedIndex, OrNo)
            If OrQ(OrNo, SharedIndex) > 0 Then
                OrOutputGrid.Item(w, 1) = Format(OrQ(OrNo, SharedIndex), "0.000")
            Else
                OrOutputGrid.Item(w, 1) = UnitFormat
            End If
            OrOutputGrid.Item(w, 2) = Format(OrHead(OrNo, SharedIndex), "0.000")
            OrOutputGrid.Item(w, 3) = Format(OrVel(OrNo, SharedIndex), "0.000")
            ' Column 4 is velocity head, v squared over 2g; for example, velocity 4 with Gravity
            ' 32 gives 16 / 64 = 0.250.
            OrOutputGrid.Item(w, 4) = Format(OrVel(OrNo, SharedIndex) ^ 2 / (2 * Gravity), "0.000")
            ' The head is added to whichever is higher, tailwater or orifice elevation; for
            ' example, Tw 102, Elev 100 and head 1.5 give 103.500.
            If OrTw(OrNo) > OrElev(OrNo) Then
                OrOutputGrid.Item(w, 5) = Format(OrTw(OrNo) + OrHead(OrNo, SharedIndex), "0.000")
            Else
                OrOutputGrid.Item(w, 5) = Format(OrElev(OrNo) + OrHead(OrNo, SharedIndex), "0.000")
            End If
            ' A non-positive head overrides the elevation just written with n/a.
            If OrHead(OrNo, SharedIndex) <= 0 Then OrOutputGrid.Item(w, 5) = "n/a"
        Next
        OrOutputGrid.IsReadOnly = True
        If OrMethod(OrNo) = 3 Then
            OrOutputGrid.Columns(0).Visible = True
        Else
            OrOutputGrid.Columns(0).Visible = False
        End If
        ' Only reached when at least one row exists, so cell 0,0 is valid.
        OrOutputGrid.Select(0, 0)
    End Sub

    ' ''' <summary>
    ' ''' Orifice shape chamge
    ' ''' </summary>
    Private Sub OrShapecmb_DropDownClosed(sender As Object, e As EventArgs) Handles OrShapecmb.DropDownClosed
        ' Closing the dropdown on the same shape keeps the current results instead of discarding
        ' them.
        If OrType(OrNo) = OrShapecmb.SelectedIndex Then Exit Sub
        OrType(OrNo) = OrShapecmb.SelectedIndex
        OrCurrentCalc(OrNo) = False
        UpdateOrifInputGrid()
        NPointsOr(OrNo) = 0
        UpdateOrifOutputGrid()
        OryMinAdjust(OrNo) = 0
        PlotDirectorOr()
        UpdateOrList()
        ' Row 3 is the diameter/rise row that CellEditEnded reads.
        OrInputGrid.Select(3, 0, False)
    End Sub

    ' ''' <summary>
    ' ''' select which graph to show
    ' ''' </summary>
    Sub PlotDirectorOr()
        ' Each checked button draws its own plot, so both, one or none may be drawn.
        If BtnOrSection.IsChecked Then
            PlotOrSec()
        End If
        If BtnOrRating.IsChecked Then
            PlotOrRating()
        End If
    End Sub

    ' ''' <summary>
    ' ''' Get last row selected (one before selection changed)
    ' ''' </summary>
    Private Sub OrInputGrid_SelectionChanging(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles OrInputGrid.SelectionChanging
        ' SelectionChanging runs before the selection moves, so LastRow holds the row being left,
        ' which SelectionChanged compares against.
        LastRow = OrInputGrid.Selection.TopRow
    End Sub

    ' ''' <summary>
    ' ''' cells are merged because the cell height is small - there is whitespace between 
    ' ''' merged cells. Skip over whitespace here
    ' ''' </summary>
    Private Sub OrInputGrid_SelectionChanged(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles OrInputGrid.SelectionChanged
        Dim row As Integer = OrInputGrid.Selection.TopRow
        ' Rows 1, 10 and 13 are spacers. Moving down onto one steps to the next row and moving up
        ' steps to the row before. For example, going from row 0 to row 1 selects row 2, and going
        ' from row 2 to row 1 selects row 0.
        If row = 1 Or row = 10 Or row = 13 Then
            Select Case row
                Case Is > LastRow
                    OrInputGrid.Select(row + 1, 0)
                    row = row + 1
                Case Else
                    OrInputGrid.Select(row - 1, 0)
                    row = row - 1
            End Select
        End If
    End Sub

    ' ''' <summary>
    ' ''' Orifice input grid edit and error checking
    ' ''' </summary>
    Private Sub OrInputGrid_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles OrInputGrid.CellEditEnded
        ' The edited row is taken from the current selection, and each case stores column 0 of
        ' that row into one field of the current orifice; rows 2 and 12 under method 3 store
        ' nothing.
        Dim row As Integer = OrInputGrid.Selection.TopRow
        Select Case row
            Case 0
                OrId(OrNo) = OrInputGrid.Item(row, 0)
                UpdateOrList()
            Case 2
            Case 3
                ' When My.Settings.IsReg is False the typed value is ignored and a fixed diameter
                ' is stored instead, 150 in metric or 6 otherwise, and it is shown with a trailing
                ' asterisk.
                If My.Settings.IsReg = False Then
                    If GoMetric Then
                        OrDia(OrNo) = 150
                    Else
                        OrDia(OrNo) = 6
                    End If
                    OrInputGrid.Item(row, 0) = Format(OrDia(OrNo), InchmmFormat) & "*"
                Else
                    ' Val reads the leading numeric text, so blank or non-numeric input becomes 0
                    ' and fails the check below.
                    OrDia(OrNo) = Val(OrInputGrid.Item(row, 0))
                End If
                UpdateOrList()
                ' Shapes 1 and 3 and shape 2 all store into OrDia and differ only in the message;
                ' other shape values skip the check.
                Select Case OrType(OrNo)
                    Case 1, 3
                        If OrDia(OrNo) <= 0 Then
                            Msg = "Orifice Diameter must be > 0"
                            System.Windows.MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ' An invalid value is still stored; the message only moves the
                            ' selection back one row.
                            OrInputGrid.Select(row - 1, 0, False)
                        End If
                    Case 2
                        If OrDia(OrNo) <= 0 Then
                            Msg = "Orifice Rise must be > 0"
                            System.Windows.MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            OrInputGrid.Select(row - 1, 0, False)
                        End If
                End Select
            Case 4
                OrSpan(OrNo) = Val(OrInputGrid.Item(row, 0))
                UpdateOrList()
                If OrSpan(OrNo) <= 0 Then
                    Msg = "Orifice Span must be > 0"
                    System.Windows.MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    OrInputGrid.Select(row - 1, 0, False)
                End If
            Case 5
                OrHoles(OrNo) = Val(OrInputGrid.Item(row, 0))
                ' A non-positive hole count silently becomes 1, with no message.
                If OrHoles(OrNo) <= 0 Then OrHoles(OrNo) = 1
                UpdateOrList()
            Case 6
                OrHt(OrNo) = Val(OrInputGrid.Item(row, 0))
                If OrHt(OrNo) <= 0 Then
                    Msg = "Orifice Plate Height must be > 0"
                    System.Windows.MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    OrInputGrid.Select(row - 1, 0, False)
                End If
            Case 7
                OrElev(OrNo) = Val(OrInputGrid.Item(row, 0))
                If OrElev(OrNo) <= 0 Then
                    Select Case OrType(OrNo)
                        Case 1, 2
                            Msg = "Centroid Elevation must be > 0"
                        Case 3
                            Msg = "Invert Elevation must be > 0"
                    End Select
                    System.Windows.MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    OrInputGrid.Select(row - 1, 0, False)
                End If
            Case 8
                OrMaxHd(OrNo) = Val(OrInputGrid.Item(row, 0))
                ' The minimum head is half the opening converted through InchesPerFt. For example,
                ' OrDia 6 with InchesPerFt 12 requires at least 0.25.
                If OrMaxHd(OrNo) < (OrDia(OrNo) / InchesPerFt * 0.5) Then
                    Msg = "Maximum Headwater must be > " & Format((OrDia(OrNo) / InchesPerFt * 0.5), UnitFormat)
                    System.Windows.MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    OrInputGrid.Select(row - 1, 0, False)
                End If
            Case 9
                OrCoeff(OrNo) = Val(OrInputGrid.Item(row, 0))
                ' A non-positive coefficient is replaced by the OrificeCoefficient default and
                ' written back to the cell.
                If OrCoeff(OrNo) <= 0 Then
                    OrCoeff(OrNo) = OrificeCoefficient
                    OrInputGrid.Item(row, 0) = Format(OrCoeff(OrNo), UnitFormat)
                End If
            Case 12
                ' The meaning of row 12 depends on the method: 0 is a point count, 1 is a single
                ' flow, 2 is a known depth, and 3 stores nothing here because its flows come from
                ' the dialog.
                Select Case OrMethod(OrNo)
                    Case 0
                        OrQIncr(OrNo) = Val(OrInputGrid.Item(row, 0))
                        ' The count is clamped to MaxPts, and anything below 1, including blank
                        ' input, becomes 10.
                        If OrQIncr(OrNo) > MaxPts Then OrQIncr(OrNo) = MaxPts
                        If OrQIncr(OrNo) < 1 Then OrQIncr(OrNo) = 10
                        ' The count written to NPointsOr here is reset to 0 by the common tail
                        ' below, so the value that persists is OrQIncr.
                        NPointsOr(OrNo) = OrQIncr(OrNo)
                        OrInputGrid.Item(row, 0) = Format(NPointsOr(OrNo), "0")
                    Case 1
                        OrQMin(OrNo) = Val(OrInputGrid.Item(row, 0))
                        OrQMax(OrNo) = OrQMin(OrNo)
                        OrInputGrid.Item(row, 0) = Format(OrQMin(OrNo), UnitFormat)
                        ' A flow of 0 falls back to the peak of the current hydrograph HyNo when
                        ' that peak is positive, and the cell is labelled with the hydrograph
                        ' number.
                        If OrQMin(OrNo) = 0.0 And Qpk(HyNo) > 0 Then
                            OrQMax(OrNo) = Qpk(HyNo)
                            OrQMin(OrNo) = Qpk(HyNo)
                            OrInputGrid.Item(row, 0) = Format(OrQMin(OrNo), UnitFormat) & " - Hydrograph " & HyNo.ToString
                        End If
                        NPointsOr(OrNo) = 1
                    Case 2
                        NPointsOr(OrNo) = 1
                        OrKnownD(OrNo) = Val(OrInputGrid.Item(row, 0))
                        ' The known depth is capped at OrMaxHd, so OrMaxHd should be entered
                        ' before this row.
                        If OrKnownD(OrNo) > OrMaxHd(OrNo) Then OrKnownD(OrNo) = OrMaxHd(OrNo)
                        OrInputGrid.Item(row, 0) = Format(OrKnownD(OrNo), UnitFormat)
                    Case 3
                End Select
            Case 14
                OrTw(OrNo) = Val(OrInputGrid.Item(row, 0))
                ' For example, Elev 100 and MaxHd 5 reject a tailwater of 105 or more. The
                ' selection moves back to row 13, a spacer, which the SelectionChanged handler
                ' then skips to row 12.
                If OrTw(OrNo) >= OrElev(OrNo) + OrMaxHd(OrNo) Then
                    Msg = "Tailwater Elevation exceeds Maximum Head specified"
                    System.Windows.MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    OrInputGrid.Select(row - 1, 0, False)
                End If
        End Select
        ' Every edit, valid or not, marks the orifice stale, flags the project for saving and
        ' discards the computed points.
        OrCurrentCalc(OrNo) = False
        INeedSaved = True
        NPointsOr(OrNo) = 0
        UpdateOrifOutputGrid()
        OryMinAdjust(OrNo) = 0
        PlotDirectorOr()
    End Sub

    ' ''' <summary>
    ' ''' orifice method change
    ' ''' </summary>
    Private Sub OrMethodcmb_DropDownClosed(sender As Object, e As EventArgs) Handles OrMethodcmb.DropDownClosed
        ' Unlike the shape change, there is no same-value check, so reselecting the current method
        ' still discards the results.
        OrMethod(OrNo) = OrMethodcmb.SelectedIndex
        OrCurrentCalc(OrNo) = False
        INeedSaved = True
        UpdateOrifInputGrid()
        NPointsOr(OrNo) = 0
        UpdateOrifOutputGrid()
        OryMinAdjust(OrNo) = 0
        PlotDirectorOr()
        UpdateOrList()
        ' Row 10 is one of the spacer rows handled by the SelectionChanged skip logic.
        OrInputGrid.Select(10, 0, False)
    End Sub

    ' ''' <summary>
    ' ''' User defined flows for orifice
    ' ''' </summary>
    Private Sub OrUserDefQ_Click(sender As Object, e As RoutedEventArgs) Handles OrUserDefQ.Click
        ' UserDefQOrigin tells the shared ChUserDefQ dialog which record to edit.
        UserDefQOrigin = "Orifice"
        Dim ChUserDefQDlg = New ChUserDefQ()
        ' ShowDialog blocks until the dialog closes. The results are then reset whether or not any
        ' flows changed.
        ChUserDefQDlg.ShowDialog()
        OrCurrentCalc(OrNo) = False
        INeedSaved = True
        NPointsOr(OrNo) = 0
        UpdateOrifInputGrid()
        UpdateOrifOutputGrid()
        OryMinAdjust(OrNo) = 0
        PlotDirectorOr()
    End Sub

    ' ''' <summary>
    ' ''' User defined flows for inlet
    ' ''' </summary>
    Private Sub InUserDefQ_Click(sender As Object, e As RoutedEventArgs) Handles InUserDefQ.Click
        ' The same dialog is used for inlets, selected by this origin value, and the inlet results
        ' are reset the same way.
        UserDefQOrigin = "Inlet"
        Dim ChUserDefQDlg = New ChUserDefQ()
        ChUserDefQDlg.ShowDialog()
        InCurrentCalc(InNo) = False
        INeedSaved = True
        NPointsIn(InNo) = 0
        UpdateInInputGrid()
        UpdateInOutputGrid()
        IsEditingSurface = False
        PlotDirectorIn()
    End Sub

    ' ''' <summary>
    ' ''' Orifice selection change from list
    ' ''' </summary>
    Private Sub OrList_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles OrList.SelectionChanged
        ' Selection changes raised before the window has loaded are ignored.
        If Me.IsLoaded = False Then
            Exit Sub
        End If
        If OrList.SelectedIndex < 0 Then Exit Sub
        ' The list is 0-based and orifices are 1-based, so list item 0 is orifice 1; a negative
        ' index means nothing is selected.
        OrNo = OrList.SelectedIndex + 1
        UpdateOrifInputGrid()
        UpdateOrifOutputGrid()
        ' The first computed point is copied into slot 0 for plotting.
        UpdateOrPlotData(1)
        PlotDirectorOr()
    End Sub

    ' ''' <summary>
    ' ''' Copy output grid data to arrays used for plotting
    ' ''' </summary>
    ' ''' <param name="row"></param>
    Sub UpdateOrPlotData(ByVal row As Integer)
        ' Slot 0 of each point array is the copy the plots read; row picks the point, so row 1
        ' copies the first point.
        OrQ(OrNo, 0) = OrQ(OrNo, row)
        OrHead(OrNo, 0) = OrHead(OrNo, row)
        OrArea(OrNo, 0) = OrArea(OrNo, row)
        OrVel(OrNo, 0) = OrVel(OrNo, row)
    End Sub

    ' ''' <summary>
    ' ''' Orifice clear data
    ' ''' </summary>
    Sub ClearOrifice()
        'clear orifice data
        OrId(OrNo) = ""
        ' Every field goes to zero, including OrType, OrMethod, OrHoles and OrCoeff. The loops
        ' below also clear slot 0, the user-flow slot and the plot copy.
        OrCurrentCalc(OrNo) = False
        NPointsOr(OrNo) = 0
        OrType(OrNo) = 0
        OrDia(OrNo) = 0.0
        OrSpan(OrNo) = 0.0
        OrElev(OrNo) = 0.0
        OrHoles(OrNo) = 0
        OrHt(OrNo) = 0.0
        OrMaxHd(OrNo) = 0.0
        OrCoeff(OrNo) = 0.0
        OrTw(OrNo) = 0.0
        OryMinAdjust(OrNo) = 0
        OrMethod(OrNo) = 0
        OrQMin(OrNo) = 0.0
        OrQMax(OrNo) = 0.0
        OrQIncr(OrNo) = 0
        OrKnownD(OrNo) = 0.0
        For SharedIndex = 0 To MaxUserQs
            OrUserQs(SharedIndex, OrNo) = 0.0
            OrUserQsID(SharedIndex, OrNo) = ""
        Next
        For SharedIndex = 0 To MaxPts
            OrQ(OrNo, SharedIndex) = 0.0
            OrHead(OrNo, SharedIndex) = 0.0
            OrArea(OrNo, SharedIndex) = 0.0
            OrVel(OrNo, SharedIndex) = 0.0
        Next
        INeedSaved = True
        UpdateOrifInputGrid()
        UpdateOrifOutputGrid()
        UpdateOrList()
        OryMinAdjust(OrNo) = 0
        PlotDirectorOr()
    End Sub

    ' ''' <summary>
    ' ''' clear orifice
    ' ''' </summary>
    Private Sub MenuClearOrList_Click(sender As Object, e As RoutedEventArgs) Handles MenuClearOrList.Click
        ' The menu clears without asking, unlike the button below.
        ClearOrifice()
    End Sub

    Private Sub ButOrClr_Click(sender As Object, e As RoutedEventArgs) Handles ButOrClr.Click
        ' Only a Yes answer clears the record.
        Msg = "Clear data for Orifice " + Format(OrNo, "#0") + "?"
        Dim MsgBoxResult = System.Windows.MessageBox.Show(Msg, "Delete Orifice", MessageBoxButton.YesNo, MessageBoxImage.Question)
        Select Case MsgBoxResult
            Case MessageBoxResult.No
                Exit Sub
            Case MessageBoxResult.Yes
                ClearOrifice()
        End Select
    End Sub

    ' ''' <summary>
    ' ''' Menu copy  orifice 
    ' ''' </summary>
    Private Sub MenuCopyOrList_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyOrList.Click
        If Me.IsLoaded = False Then
            Exit Sub
        End If
        ' Only the index is stored, so paste reads the source arrays as they are at paste time,
        ' including any later edits to them.
        CopyOrNo = OrNo
        MenuPasteOrList.IsEnabled = True
    End Sub


    ' ''' <summary>
    ' ''' Paste orifice
    ' ''' </summary>
    Private Sub MenuPasteOrList_Click(sender As Object, e As RoutedEventArgs) Handles MenuPasteOrList.Click
        ' Out-of-range sources and pasting onto the same orifice do nothing, and in those cases
        ' paste stays enabled.
        If CopyOrNo < 1 Or CopyOrNo > Max Then Exit Sub
        If CopyOrNo = OrNo Then Exit Sub
        OrId(OrNo) = OrId(CopyOrNo)
        OrCurrentCalc(OrNo) = OrCurrentCalc(CopyOrNo)
        NPointsOr(OrNo) = NPointsOr(CopyOrNo)
        OrType(OrNo) = OrType(CopyOrNo)
        OrDia(OrNo) = OrDia(CopyOrNo)
        OrSpan(OrNo) = OrSpan(CopyOrNo)
        OrHoles(OrNo) = OrHoles(CopyOrNo)
        OrHt(OrNo) = OrHt(CopyOrNo)
        OrElev(OrNo) = OrElev(CopyOrNo)
        OrMaxHd(OrNo) = OrMaxHd(CopyOrNo)
        OrCoeff(OrNo) = OrCoeff(CopyOrNo)
        OrTw(OrNo) = OrTw(CopyOrNo)
        OryMinAdjust(OrNo) = OryMinAdjust(CopyOrNo)
        OrMethod(OrNo) = OrMethod(CopyOrNo)
        OrQMin(OrNo) = OrQMin(CopyOrNo)
        OrQMax(OrNo) = OrQMax(CopyOrNo)
        OrQIncr(OrNo) = OrQIncr(CopyOrNo)
        OrKnownD(OrNo) = OrKnownD(CopyOrNo)
        ' The user flows are copied from index 1, so slot 0 is not copied.
        For SharedIndex = 1 To MaxUserQs
            OrUserQsID(SharedIndex, OrNo) = OrUserQsID(SharedIndex, CopyOrNo)
            OrUserQs(SharedIndex, OrNo) = OrUserQs(SharedIndex, CopyOrNo)
        Next
        ' Computed results are not carried over. The pasted orifice starts stale with empty point
        ' arrays and must be recalculated.
        OrCurrentCalc(OrNo) = False
        NPointsOr(OrNo) = 0
        For SharedIndex = 0 To MaxPts
            OrQ(OrNo, SharedIndex) = 0
            OrHead(OrNo, SharedIndex) = 0.0
            OrArea(OrNo, SharedIndex) = 0.0
            OrVel(OrNo, SharedIndex) = 0.0
        Next
        UpdateOrifInputGrid()
        UpdateOrifOutputGrid()
        UpdateOrList()
        OryMinAdjust(OrNo) = 0
        PlotDirectorOr()
        ' Paste works once per copy, because the menu is disabled and CopyOrNo is reset to 0.
        MenuPasteOrList.IsEnabled = False
        CopyOrNo = 0
        INeedSaved = True
    End Sub

End Class
