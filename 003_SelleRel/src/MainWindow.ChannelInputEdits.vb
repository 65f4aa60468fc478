' Handles editing of one channel's inputs in the main window: grid edits are parsed into
' per-channel arrays indexed by ChannelNumber, then checked, and the results view is invalidated
' and redrawn. Each edit, each method change and each channel pick ends in the same sequence: the
' output grid is refreshed from the result tables, then the plot is redrawn through
' PlotDirectorCh. The SelectionChanging and SelectionChanged handlers share LastRow so that the
' cursor steps over input rows 1 and 10. Result tables use indexes 1..NPointsCh for rows, and
' index 0 holds a copy of the row chosen for plotting.
Option Strict Off
Imports System
Imports C1.WPF
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Maps the edited grid row to one channel property, then marks the channel as needing
    ''' recalculation and unsaved. Val returns 0 for blank or non-numeric text, so such input fails
    ''' every check below that requires a value above 0. On a failed check a message is shown and
    ''' the selection moves to the row above the edited one.
    ''' </summary>
    Private Sub ChInputGrid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles ChInputGrid.CellEditEnded

        Dim r As Integer

        ' Clears the dimensions that the channel's type does not use before the edit is applied:
        ' type 0 loses both side slopes, and types 2 and 3 lose the bottom width.
        Select Case ChType(ChannelNumber)
            Case 0
                SideSlopeL(ChannelNumber) = 0
                SideSlopeR(ChannelNumber) = 0
            Case 2, 3
                ChBWidth(ChannelNumber) = 0
        End Select

        r = ChInputGrid.Selection.TopRow

        Select Case r
            Case 0
                ' Row 0 holds the channel identifier, which is stored as text and shown again in
                ' the channel list.
                ChannelId(ChannelNumber) = ChInputGrid(r, 0)
                UpdateChList()
            Case 2
            Case 3  'Bottom Width
                ChBWidth(ChannelNumber) = Val(ChInputGrid(r, 0))
                If ChBWidth(ChannelNumber) <= 0 Then
                    Msg = "Bottom Width must be > 0"
                    MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                    ChInputGrid.Select(r - 1, 0, False)
                Else
                    ' For type 0 the selection moves to row 3+3-1 = 5.
                    If ChType(ChannelNumber) = 0 Then
                        ChInputGrid.Select(r + 3 - 1, 0, False)
                    End If
                End If
            Case 4  'Left Slope
                SideSlopeL(ChannelNumber) = Val(ChInputGrid(r, 0))
                If SideSlopeL(ChannelNumber) < 0 Then
                    Msg = "Side Slope must be >= 0"
                    MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                    ChInputGrid.Select(r - 1, 0, False)
                End If
                ' An empty right-slope cell takes the left value in both the array and the grid.
                ' For example, entering 2 on row 4 with row 5 blank sets both slopes to 2.
                If ChInputGrid(r + 1, 0) = "" Then   'Right Slope empty, assume same as left
                    SideSlopeR(ChannelNumber) = SideSlopeL(ChannelNumber)
                    ChInputGrid(r + 1, 0) = ChInputGrid(r, 0)
                End If
            Case 5  'Right Slope
                SideSlopeR(ChannelNumber) = Val(ChInputGrid(r, 0))
                If SideSlopeR(ChannelNumber) < 0 Then
                    Msg = "Side Slope must be >= 0"
                    MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                    ChInputGrid.Select(r - 1, 0, False)
                End If
            Case 6  'Depth or Radius
                ChDepthDia(ChannelNumber) = Val(ChInputGrid(r, 0))
                If ChDepthDia(ChannelNumber) <= 0 Then
                    Msg = "Depth must be > 0"
                    MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                    ChInputGrid.Select(r - 1, 0, False)
                End If
            Case 7  'Invert Elevation
                ChInvEl(ChannelNumber) = Val(ChInputGrid(r, 0))
                If Math.Abs(ChInvEl(ChannelNumber)) > 10000 Then
                    Msg = "Invalid invert elevation"
                    MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                    ChInputGrid.Select(r - 1, 0, False)
                End If
            Case 8  'Longitudinal Slope
                ChSlinv(ChannelNumber) = Val(ChInputGrid(r, 0))
                If ChSlinv(ChannelNumber) <= 0 Then
                    Msg = "Slope must be > 0"
                    MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                    ChInputGrid.Select(r - 1, 0, False)
                End If
            Case 9  'n-value
                ChannelManningN(ChannelNumber) = Val(ChInputGrid(r, 0))
                ' The n-value must lie strictly between 0 and 1, except for type 3, where any
                ' value is accepted.
                If (ChannelManningN(ChannelNumber) <= 0 Or ChannelManningN(ChannelNumber) >= 1) And (ChType(ChannelNumber) <> 3) Then
                    Msg = "Invalid n-value"
                    MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                    ChInputGrid.Select(r - 1, 0, False)
                End If
            Case 12
                ' The meaning of row 12 depends on the channel's computation method, so the same
                ' cell holds a point count, a flow, a depth or a drainage area.
                Select Case ChMethod(ChannelNumber)
                    Case 0 'Discharge Increment
                        ChQIncr(ChannelNumber) = Val(ChInputGrid(r, 0))
                        ' The point count is clamped: values above MaxPts become MaxPts, and
                        ' values below 1, including the 0 that Val gives for blank text, become
                        ' 10.
                        If ChQIncr(ChannelNumber) > MaxPts Then ChQIncr(ChannelNumber) = MaxPts
                        If ChQIncr(ChannelNumber) < 1 Then ChQIncr(ChannelNumber) = 10
                        NPointsCh(ChannelNumber) = ChQIncr(ChannelNumber)

                    Case 1 'Single Q
                        ChQMin(ChannelNumber) = Val(ChInputGrid(r, 0))
                        ChQMax(ChannelNumber) = ChQMin(ChannelNumber)
                        NPointsCh(ChannelNumber) = 1

                    Case 2 'Single D
                        NPointsCh(ChannelNumber) = 1
                        ChKnownD(ChannelNumber) = Val(ChInputGrid(r, 0))
                        ' The known depth is compared with the total depth already stored, so row
                        ' 6 must hold the larger value first. Equal values are rejected as well.
                        If ChKnownD(ChannelNumber) >= ChDepthDia(ChannelNumber) Then
                            Msg = "Known Depth exceeds Total Depth"
                            MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                            ChInputGrid.Select(r - 1, 0, False)
                        End If

                    Case 3

                    Case 4  'Drainage Area
                        DAreaCh(ChannelNumber) = Val(ChInputGrid(r, 0))
                        If DAreaCh(ChannelNumber) <= 0 Then
                            Msg = "Drainage Area must be > 0"
                            MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                            ChInputGrid.Select(r - 1, 0, False)
                            ' An invalid area is replaced with 1, and the cell is rewritten so the
                            ' grid shows the value actually stored.
                            DAreaCh(ChannelNumber) = 1 'Set drainage area to 1 as default
                        End If
                        ChInputGrid(r, 0) = Format(DAreaCh(ChannelNumber), UnitFormat)
                End Select

            Case 13
                ChannelRunoffCoefficient(ChannelNumber) = Val(ChInputGrid(r, 0))
                ' A valid coefficient lies in (0, 1]. For example, 1.5 is rejected, replaced with
                ' 0.8 and displayed as "0.80".
                If ChannelRunoffCoefficient(ChannelNumber) <= 0 Or ChannelRunoffCoefficient(ChannelNumber) > 1 Then   'invalid C
                    Msg = "Invalid Runoff Coefficient"
                    MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                    ChInputGrid.Select(r - 1, 0, False)
                    ChannelRunoffCoefficient(ChannelNumber) = 0.8 ' Default value
                End If
                ChInputGrid(r, 0) = Format(ChannelRunoffCoefficient(ChannelNumber), "0.00")

            Case 14  'Time of concentration
                ChannelTimeOfConcentration(ChannelNumber) = Val(ChInputGrid(r, 0))
                ' The time of concentration must lie between MinTc and 120 inclusive. Any other
                ' value falls back to MinTc and is shown with one decimal.
                If ChannelTimeOfConcentration(ChannelNumber) < MinTc Or ChannelTimeOfConcentration(ChannelNumber) > 120 Then   'invalid Tc
                    Msg = "Invalid Time of Concentration"
                    MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                    ChInputGrid.Select(r - 1, 0, False)
                    ChannelTimeOfConcentration(ChannelNumber) = MinTc 'Default Value
                End If
                ChInputGrid(r, 0) = Format(ChannelTimeOfConcentration(ChannelNumber), "0.0")

        End Select

        ' Any edit makes the stored results stale. Setting the point count to 0 makes the output
        ' grid refresh below produce no rows until the channel is recomputed.
        ChCurrentCalc(ChannelNumber) = False
        INeedSaved = True
        NPointsCh(ChannelNumber) = 0

        UpdateChOutputGrid()
        ' The section coordinates are rebuilt from the new dimensions before plotting, so the
        ' cross-section view reflects the edit.
        Channel.ComputeChCoords()
        PlotDirectorCh()

    End Sub

    ''' <summary>
    ''' Draws whichever view its radio button selects, the cross-section or the rating curve. If
    ''' neither is checked, nothing is drawn.
    ''' </summary>
    Sub PlotDirectorCh()

        If RadButChSect.IsChecked Then PlotChSec()
        If RadButChRating.IsChecked Then PlotChRating()

    End Sub
    ''' <summary>
    ''' Rebuilds the output grid from the 1-based result tables of the current channel. Table index
    ''' i is placed in grid row i-1, and rows whose flow is not above 0 are left blank.
    ''' </summary>
    Sub UpdateChOutputGrid()
        Dim row As Integer
        Dim NPoints As Integer

        ChOutputGrid.Rows.Clear()

        NPoints = NPointsCh(ChannelNumber)
        For ItemIndex = 1 To NPoints
            ChOutputGrid.Rows.Add(New Row)
        Next

        NPoints = NPointsCh(ChannelNumber)
        For ItemIndex = 1 To NPoints

            row = ItemIndex - 1
            If ChannelFlowTable(ChannelNumber, ItemIndex) > 0 Then

                If ChMethod(ChannelNumber) = 4 Then  'Frequency recurrence interval
                    ' For the recurrence-interval method, the label comes from the first
                    ' rational-method flow between ItemIndex and IdfCount that exactly equals this
                    ' row's flow. If none matches, column 0 stays empty.
                    For QIndex = ItemIndex To IdfCount
                        If ChannelFlowTable(ChannelNumber, ItemIndex) = ChannelRationalFlowTable(ChannelNumber, QIndex) Then
                            ChOutputGrid(row, 0) = GetReturnPeriod(QIndex) & "-yr"
                            Exit For
                        End If
                    Next QIndex
                End If

                ChOutputGrid(row, 1) = Format(ChannelFlowTable(ChannelNumber, ItemIndex), UnitFormat)
                ChOutputGrid(row, 2) = Format(ChDepth(ChannelNumber, ItemIndex), UnitFormat)
                ChOutputGrid(row, 3) = Format(ChArea(ChannelNumber, ItemIndex), UnitFormat)
                ChOutputGrid(row, 4) = Format(ChannelVelocityTable(ChannelNumber, ItemIndex), UnitFormat)
                ChOutputGrid(row, 5) = Format(ChannelWettedPerimeterTable(ChannelNumber, ItemIndex), UnitFormat)

                ' Column 6 is reused: composite channels show the composite n-value, and all
                ' others show critical depth. The headers are rewritten on each filled row to
                ' match.
                If ChType(ChannelNumber) = 3 Then    'Composite
                    ChOutputGrid.ColumnHeaders(0, 6) = "Composite"
                    ChOutputGrid.ColumnHeaders(1, 6) = "n-value"
                    ChOutputGrid(row, 6) = Format(ChannelCompositeNTable(ChannelNumber, ItemIndex), "0.000")
                Else
                    ChOutputGrid.ColumnHeaders(0, 6) = "Critical Depth"
                    ChOutputGrid.ColumnHeaders(1, 6) = "(" & UnitFeet & ")"
                    ChOutputGrid(row, 6) = Format(ChannelCriticalDepthTable(ChannelNumber, ItemIndex), UnitFormat)
                End If

                ChOutputGrid(row, 7) = Format(ChTopWid(ChannelNumber, ItemIndex), UnitFormat)
                ChOutputGrid(row, 8) = Format(ChannelEglTable(ChannelNumber, ItemIndex), UnitFormat)

                ' Column 0 is shown only for method 4. Its visibility changes only when at least
                ' one row has a positive flow.
                If ChMethod(ChannelNumber) = 4 Then
                    ChOutputGrid.Columns(0).Visible = True
                Else
                    ChOutputGrid.Columns(0).Visible = False
                End If

            End If
        Next

        ChOutputGrid.Select(0, 0)

    End Sub

    ''' <summary>
    ''' The IsLoaded check ignores selection events raised while the window is still being built.
    ''' The list is 0-based and channels are 1-based, so list index 0 selects channel 1.
    ''' </summary>
    Private Sub ChlList_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ChlList.SelectionChanged

        If Me.IsLoaded Then
            If ChlList.SelectedIndex < 0 Then Exit Sub
            ChannelNumber = ChlList.SelectedIndex + 1
            UpdateChInputGrid()
            UpdateChOutputGrid()
            ' The first result row is copied into the plot slot before drawing.
            UpdateChPlotData(1)
            PlotDirectorCh()
        End If

    End Sub

    ''' <summary>
    ''' Copies result row `row` into index 0 of every result table for the current channel. Index 0
    ''' is never read by UpdateChOutputGrid, whose loop starts at 1.
    ''' </summary>
    Sub UpdateChPlotData(row As Integer)

        ChannelCompositeNTable(ChannelNumber, 0) = ChannelCompositeNTable(ChannelNumber, row)
        ChannelFlowTable(ChannelNumber, 0) = ChannelFlowTable(ChannelNumber, row)
        ChDepth(ChannelNumber, 0) = ChDepth(ChannelNumber, row)
        ChArea(ChannelNumber, 0) = ChArea(ChannelNumber, row)
        ChannelVelocityTable(ChannelNumber, 0) = ChannelVelocityTable(ChannelNumber, row)
        ChannelWettedPerimeterTable(ChannelNumber, 0) = ChannelWettedPerimeterTable(ChannelNumber, row)
        ChannelCriticalDepthTable(ChannelNumber, 0) = ChannelCriticalDepthTable(ChannelNumber, row)
        ChTopWid(ChannelNumber, 0) = ChTopWid(ChannelNumber, row)
        ChannelEglTable(ChannelNumber, 0) = ChannelEglTable(ChannelNumber, row)

    End Sub

    ''' <summary>
    ''' A new method invalidates the results. The input grid is rebuilt before the point count is
    ''' zeroed and the output grid cleared.
    ''' </summary>
    Private Sub ChMethodcmb_DropDownClosed(sender As Object, e As EventArgs) Handles ChMethodcmb.DropDownClosed

        ChMethod(ChannelNumber) = ChMethodcmb.SelectedIndex
        ChCurrentCalc(ChannelNumber) = False
        UpdateChInputGrid()
        NPointsCh(ChannelNumber) = 0
        UpdateChOutputGrid()
        PlotDirectorCh()

        UpdateChList()

        ' Moves the cursor to row 12, the row whose meaning depends on the method, as parsed in
        ' ChInputGrid_CellEditEnded.
        ChInputGrid.Select(12, 0, False)

    End Sub
    ''' <summary>
    ''' Rows 1 and 10 take no input, so the selection is pushed past them, using LastRow to tell the
    ''' direction. Moving down from row 0 to row 1 selects row 2. Moving up from row 11 to row 10
    ''' selects row 9. A row that equals LastRow is sent up.
    ''' </summary>
    Private Sub ChInputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles ChInputGrid.SelectionChanged

        Dim Row As Integer

        Row = ChInputGrid.Selection.TopRow

        If Row = 1 Or Row = 10 Then 'Skip
            Select Case Row
                Case Is > LastRow
                    ChInputGrid.Select(Row + 1, 0)
                    Row = Row + 1
                Case Else
                    ChInputGrid.Select(Row - 1, 0)
                    Row = Row - 1
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Records the row held before the selection changes, for ChInputGrid_SelectionChanged to
    ''' compare against.
    ''' </summary>
    Private Sub ChInputGrid_SelectionChanging(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles ChInputGrid.SelectionChanging

        LastRow = ChInputGrid.Selection.TopRow

    End Sub

End Class
