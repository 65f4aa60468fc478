' Handles edits to the groundwater input grid and fills the output grid for the item selected by
' GwNo. When a cell edit ends, the edited row decides which per-item array takes the value from
' column 0, and range checks show a message and move the selection up one row. After any edit, the
' item is marked not calculated, the document is flagged for saving and its point count is reset
' to zero. The output grid and plot are then refreshed, so results disappear until a recalculation
' sets NPointsGw again. SetupGwOutputGrid builds the three header rows once, and
' UpdateGwOutputGrid writes one row per point, taking every cell from values indexed by GwNo.
Option Strict Off
Option Explicit On

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' The grid's selected top row decides which field changed. Rows such as 1, 8, 11, 12, 15 and
    ''' 17 match no case and store nothing, but still reach the reset steps after the Select. Val
    ''' gives 0 for empty or non-numeric text, so such input fails the "&gt; 0" checks.
    ''' </summary>
    Private Sub GwInputGrid_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles GwInputGrid.CellEditEnded
        Dim SelRow As Integer = GwInputGrid.Selection.TopRow
        Select Case SelRow
            Case 0
                ' The identifier is stored as the raw cell value with no check, and UpdateGwList
                ' is called so the list shows the new name.
                GwId(GwNo) = GwInputGrid.Item(SelRow, 0)
                UpdateGwList()
            Case 2 'btm elev
                GwBtmElev(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
            Case 3 'btm len
                GwBtmLen(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
                ' On a failed check the bad value stays stored in the array. Only a message is
                ' shown, and the selection moves to the row above, here row 2.
                If GwBtmLen(GwNo) <= 0 Then
                    Msg = "Bottom Length must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    GwInputGrid.Select(SelRow - 1, 0, False)
                End If
            Case 4 'Btn Width
                GwBtmWid(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
                If GwBtmWid(GwNo) <= 0 Then
                    Msg = "Bottom Width must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    GwInputGrid.Select(SelRow - 1, 0, False)
                End If
            Case 5 'pond depth
                GwPondDepth(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
                If GwPondDepth(GwNo) <= 0 Then
                    Msg = "Pond Depth must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    GwInputGrid.Select(SelRow - 1, 0, False)
                End If
            Case 6 'side slope
                GwSideSlope(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
                If GwSideSlope(GwNo) < 0 Then
                    Msg = "Side Slope must be >= 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    GwInputGrid.Select(SelRow - 1, 0, False)
                End If
            Case 7 'pond voids
                GwPondVoids(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
                If GwPondVoids(GwNo) <= 0 Or GwPondVoids(GwNo) > 100 Then
                    Msg = "Pond Voids must be > 0 and <=100"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    ' Pond voids is the only field that is also corrected. An entry of 0 or 150 is
                    ' replaced by 100 in both the grid cell and the array.
                    GwInputGrid.Item(SelRow, 0) = "100"
                    GwPondVoids(GwNo) = 100
                    GwInputGrid.Select(SelRow - 1, 0, False)
                End If
            Case 9 'SHGW
                GwSHGWElev(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
                ' An impervious elevation of exactly 0 is treated as not yet entered, so the check
                ' is skipped. For example, SHGW 95 passes with impervious 0 but fails with
                ' impervious 100.
                If GwSHGWElev(GwNo) <= GwImpElev(GwNo) And GwImpElev(GwNo) <> 0 Then
                    Msg = "Water Table elevation must be above Impervious Layer"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    GwInputGrid.Select(SelRow - 1, 0, False)
                End If
            Case 10 'Imp Layer
                GwImpElev(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
                ' This check has no zero exception. Impervious 100 against a water table of 95
                ' fails, and so does 0 against an unset water table of 0, because 0 >= 0.
                If GwImpElev(GwNo) >= GwSHGWElev(GwNo) Then
                    Msg = "Impervious layer elevation must be below Water Table"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    GwInputGrid.Select(SelRow - 1, 0, False)
                End If
            Case 13 'Kvs
                GwKvs(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
                If GwKvs(GwNo) <= 0 Then
                    Msg = "Invalid Vertical Conductivity rate"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    GwInputGrid.Select(SelRow - 1, 0, False)
                End If
            Case 14 'Static FOS
                GwFS(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
                ' Values from 1 through 10 inclusive are accepted, while 0.5 or 12 shows the
                ' message.
                If GwFS(GwNo) < 1 Or GwFS(GwNo) > 10 Then
                    Msg = "Invalid Factor of Safety (typically 2.0)"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    GwInputGrid.Select(SelRow - 1, 0, False)
                End If
            Case 16 'Kh
                GwKh(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
                If GwKh(GwNo) <= 0 Then
                    Msg = "Invalid Horizontal Conductivity rate"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    GwInputGrid.Select(SelRow - 1, 0, False)
                End If
            Case 18 'Treatment Volume
                GwTreatVol(GwNo) = Val(GwInputGrid.Item(SelRow, 0))
                If GwTreatVol(GwNo) <= 0 Then
                    Msg = "Invalid Treatment Volume"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    GwInputGrid.Select(SelRow - 1, 0, False)
                End If
        End Select

        ' These steps run for every edit, valid or not. A point count of 0 makes
        ' UpdateGwOutputGrid clear all output rows.
        GwCurrentCalc(GwNo) = False
        INeedSaved = True
        NPointsGw(GwNo) = 0

        UpdateGwOutputGrid()
        PlotDirectorGw()

    End Sub

    ''' <summary>
    ''' Assumes the grid already has at least 12 columns and 3 header rows, since captions are
    ''' addressed up to column 11 and row 2. Row 0 holds group titles, row 1 quantity names and row
    ''' 2 units taken from UnitVol and UnitFeet.
    ''' </summary>
    Sub SetupGwOutputGrid()

        ' Merging joins adjacent header cells with identical text, so the three "RECOVERY TIME"
        ' captions show as one cell.
        GwOutputGrid.ColumnHeaders.Rows(0).AllowMerging = True

        GwOutputGrid.Marquee.StrokeThickness = 1
        GwOutputGrid.IsReadOnly = True

        With GwOutputGrid
            .ColumnHeaders.Rows(0).Height = "25"
            .ColumnHeaders.Rows(0).AllowMerging = True
            .ColumnHeaders.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "RECOVERY TIME"
            .ColumnHeaders(0, 1) = "RECOVERY TIME"
            .ColumnHeaders(0, 2) = "RECOVERY TIME"
            .ColumnHeaders(0, 3) = "VOLUME"
            .ColumnHeaders(0, 4) = "VOLUME"
            .ColumnHeaders(0, 5) = "VOLUME"
            .ColumnHeaders(0, 6) = "VOLUME"
            .ColumnHeaders(0, 7) = "ELEVATION"
            .ColumnHeaders(0, 8) = "ELEVATION"
            .ColumnHeaders(0, 9) = "ELEVATION"
            .ColumnHeaders(0, 10) = "CHART"
            .ColumnHeaders(0, 11) = "CHART"

            .ColumnHeaders.Rows(1).Height = "25"
            .ColumnHeaders.Rows(1).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = "Unsaturated"
            .ColumnHeaders(1, 1) = "Saturated"
            .ColumnHeaders(1, 2) = "Total"
            .ColumnHeaders(1, 3) = "Pond"
            .ColumnHeaders(1, 4) = "Treatment"
            .ColumnHeaders(1, 5) = "Unsaturated"
            .ColumnHeaders(1, 6) = "Saturated"
            .ColumnHeaders(1, 7) = "Top of Pond"
            .ColumnHeaders(1, 8) = "Treatment"
            .ColumnHeaders(1, 9) = "Saturation"
            .ColumnHeaders(1, 10) = "Fx"
            .ColumnHeaders(1, 11) = "Fy"

            .ColumnHeaders.Rows(2).Height = "25"
            .ColumnHeaders.Rows(2).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .ColumnHeaders(2, 0) = "(days)"
            .ColumnHeaders(2, 1) = "(days)"
            .ColumnHeaders(2, 2) = "(days)"
            .ColumnHeaders(2, 3) = "(" + UnitVol + ")"
            .ColumnHeaders(2, 4) = "(" + UnitVol + ")"
            .ColumnHeaders(2, 5) = "(" + UnitVol + ")"
            .ColumnHeaders(2, 6) = "(" + UnitVol + ")"
            .ColumnHeaders(2, 7) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 8) = "(" + UnitFeet + ")"
            .ColumnHeaders(2, 9) = "(" + UnitFeet + ")"

            ' SharedIndex is not declared locally, so this loop leaves it at the last column
            ' index.
            For SharedIndex = 0 To GwOutputGrid.Columns.Count - 1
                .Columns(SharedIndex).Width = New GridLength(85)
                .Columns(SharedIndex).HorizontalAlignment = Windows.HorizontalAlignment.Center
            Next
        End With

        ' The last column then takes the remaining width through star sizing, replacing the fixed
        ' 85 set in the loop.
        GwOutputGrid.Columns(GwOutputGrid.Columns.Count - 1).MinWidth = 10 'don't let last column get squished on resizing
        GwOutputGrid.Columns(GwOutputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

    Sub UpdateGwOutputGrid()
        Dim Row As Integer

        ' A count of zero or less only clears the rows, which is the state every input edit leaves
        ' behind.
        If NPointsGw(GwNo) <= 0 Then
            GwOutputGrid.Rows.Clear()
            Exit Sub
        End If

        GwOutputGrid.Rows.Clear()
        ' The rows are rebuilt from scratch to match the point count before any cell is written.
        For SharedIndex = 1 To NPointsGw(GwNo)
            GwOutputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
        Next

        If NPointsGw(GwNo) > 0 Then
            For SharedIndex = 1 To NPointsGw(GwNo)
                Row = SharedIndex - 1
                ' Units are chosen from the total time. For example, a total of 2.5 days uses
                ' hours: unsaturated 1.2 days gives 28.8, rounded by CInt to 29, and saturated 1.3
                ' days gives 31.2, rounded to 31. The total of 60 is the sum of the rounded parts,
                ' not GwTimeTotal times 24.
                If GwTimeTotal(GwNo) < 3 Then 'if less than 3 days, switch units to hours
                    Dim hrsUnsat As Integer = CInt(GwTimeUnsat(GwNo) * 24) 'convert to hours and round to nearest hour
                    Dim hrsSat As Integer = CInt(GwTimeSat(GwNo) * 24) 'convert to hours and round
                    Dim hrsTot As Integer = hrsUnsat + hrsSat
                    ' The unit captions are rewritten on each row pass so they match the format of
                    ' the time cells. Every row tests the same GwNo value, so all rows agree.
                    GwOutputGrid.ColumnHeaders(2, 0) = "(hrs)"
                    GwOutputGrid.ColumnHeaders(2, 1) = "(hrs)"
                    GwOutputGrid.ColumnHeaders(2, 2) = "(hrs)"
                    GwOutputGrid(Row, 0) = Format(hrsUnsat, "0")
                    GwOutputGrid(Row, 1) = Format(hrsSat, "0")
                    GwOutputGrid(Row, 2) = Format(hrsTot, "0")
                Else
                    GwOutputGrid.ColumnHeaders(2, 0) = "(days)"
                    GwOutputGrid.ColumnHeaders(2, 1) = "(days)"
                    GwOutputGrid.ColumnHeaders(2, 2) = "(days)"
                    GwOutputGrid(Row, 0) = Format(GwTimeUnsat(GwNo), "0.00")
                    GwOutputGrid(Row, 1) = Format(GwTimeSat(GwNo), "0.00")
                    GwOutputGrid(Row, 2) = Format(GwTimeTotal(GwNo), "0.00")
                End If
                ' Each volume's format string comes from FormatVol, called with that same volume.
                GwOutputGrid(Row, 3) = Format(GwVolPond(GwNo), FormatVol(GwVolPond(GwNo)))
                GwOutputGrid(Row, 4) = Format(GwTreatVol(GwNo), FormatVol(GwTreatVol(GwNo)))
                GwOutputGrid(Row, 5) = Format(GwVolUnSat(GwNo), FormatVol(GwVolUnSat(GwNo)))
                GwOutputGrid(Row, 6) = Format(GwVolSat(GwNo), FormatVol(GwVolSat(GwNo)))
                ' Top of pond is not stored but derived as bottom elevation plus pond depth. For
                ' example, 100 plus 3 gives 103.
                GwOutputGrid(Row, 7) = Format(GwBtmElev(GwNo) + GwPondDepth(GwNo), UnitFormat)
                GwOutputGrid(Row, 8) = Format(GwElevTreat(GwNo), UnitFormat)
                GwOutputGrid(Row, 9) = Format(GwElevUnsat(GwNo), UnitFormat) 'approx based on unsaturated only...no water at the higher elev
                GwOutputGrid(Row, 10) = Format(GwFx(GwNo), UnitFormat)
                GwOutputGrid(Row, 11) = Format(GwFy(GwNo), UnitFormat)
            Next
            ' Moves the selection to the first cell once the rows are filled.
            GwOutputGrid.Select(0, 0)
        End If

    End Sub

End Class
