' Opens a dialog that edits the station, elevation and Manning's n points of channel ChNo, which
' live in the shared arrays StaEl and ChUNvc. On load the grid is rebuilt in code: SetupStaElGrid
' makes one row per MaxUserPts and then calls UpdateStaElGrid to copy the stored points in. Edits
' stay in the grid until OK parses every row back into the arrays and sets ChInvEl. Cancel closes
' without writing. The row menu items rely on SelRow, which the grid's Click handler records
' first.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Public Class DefineChannel
    Dim SelRow As Integer
    Dim ZCoord As Integer
    Public Sub New()
        ' Required for designer support
        InitializeComponent()
        Dim completeScreenHeight As Double = System.Windows.SystemParameters.WorkArea.Height
        Dim completeScreenWidth As Double = System.Windows.SystemParameters.WorkArea.Width
        Me.WindowState = Windows.WindowState.Normal
        ' Centres the window across the work area and puts its top at 30% of the spare height: a
        ' 400-high window in a 1000-high area gets Top = 180. A window larger than the area gives
        ' a negative offset, so it falls back to CenterScreen.
        Me.Left = (completeScreenWidth - Me.Width) * 0.5
        Me.Top = (completeScreenHeight - Me.Height) * 0.3
        If Me.Top < 0 Or Me.Left < 0 Then Me.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
    End Sub

    Private Sub CancelBut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CancelBut.Click
        Me.Close()
    End Sub

    Private Sub DefineChannel_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Drops any binding and all rows and columns, so the grid holds only the three unbound
        ' columns built next.
        StaElGrid.ItemsSource = Nothing
        StaElGrid.RowHeaders.Rows.Clear()
        StaElGrid.ColumnHeaders.Columns.Clear()
        StaElGrid.Rows.Clear()
        StaElGrid.Columns.Clear()

        For ItemIndex = 1 To 3
            StaElGrid.Columns.Add(New Column)
        Next
        StaElGrid.ColumnHeaders.Rows.Add(New Row)

        Call SetupStaElGrid()
    End Sub
    Public Sub SetupStaElGrid()
        StaElGrid.Rows.Clear()
        With StaElGrid.RowHeaders
            .Columns(0).Width = New GridLength(30)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        End With

        Dim maxPts As Integer = MaxUserPts
        ' Grid row index is the point index minus one, and the row header shows the 1-based point
        ' number.
        For ItemIndex = 1 To maxPts
            StaElGrid.Rows.Add(New Row)
            StaElGrid.RowHeaders(ItemIndex - 1, 0) = Format(ItemIndex, "0")
        Next

        StaElGrid.Marquee.StrokeThickness = 1
        StaElGrid.IsReadOnly = False

        With StaElGrid
            .ColumnHeaders.Rows(0).Height = "22"  '20 pt+ forces 1 row of text on 18pt font
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Station"
            .ColumnHeaders(0, 1) = "Elevation"
            .ColumnHeaders(0, 2) = "Manning's n"

            .ColumnHeaders.Rows(1).Height = "22"  '20 pt+ forces 1 row of text on 18pt font
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 1) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 2) = ""
            For ItemIndex = 0 To StaElGrid.Columns.Count - 1
                .Columns(ItemIndex).Width = New GridLength(110)
                .Columns(ItemIndex).HorizontalAlignment = HorizontalAlignment.Center
            Next
        End With
        StaElGrid.Columns(StaElGrid.Columns.Count - 1).MinWidth = 50 'otherwise error
        ' The n column is given a star width so it takes the space left after the fixed 110
        ' widths.
        StaElGrid.Columns(StaElGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

        Call UpdateStaElGrid()
        StaElGrid.Select(0, 0, False)
        StaElGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.Cell
    End Sub
    Public Sub UpdateStaElGrid()
        Dim maxPts As Integer = MaxUserPts
        For ItemIndex = 1 To maxPts
            ' A stored row is shown only when its station or elevation is nonzero; rows with both
            ' at zero stay blank in the grid.
            If StaEl(ItemIndex, 0, ChNo) <> 0 Or StaEl(ItemIndex, 1, ChNo) <> 0 Then
                StaElGrid(ItemIndex - 1, 0) = Format(StaEl(ItemIndex, 0, ChNo), UnitFormat)
                StaElGrid(ItemIndex - 1, 1) = Format(StaEl(ItemIndex, 1, ChNo), UnitFormat)
                StaElGrid(ItemIndex - 1, 2) = Format(ChUNvc(ItemIndex, ChNo), "0.000")
            End If
        Next
        ' Reformats the first station so it always shows a number in UnitFormat, even when no
        ' point was stored.
        StaElGrid(0, 0) = Format(ParseCell(StaElGrid(0, 0)), UnitFormat) 'to make sure StaElGrid(0,0)=0.000 or 0.00 as applicable for format work
        ' The first point has no n of its own. On OK, ParseCell("n/a") fails TryParse and Val
        ' gives 0, so ChUNvc for point 1 is stored as 0.
        StaElGrid(0, 2) = "n/a"
    End Sub

    Private Sub OkBut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OkBut.Click
        Dim Inv As Single
        Dim maxPts As Integer = MaxUserPts
        For ItemIndex = 1 To maxPts
            ' Every row is written back, blank ones included, so rows cleared or shifted in the
            ' grid overwrite the stored points.
            StaEl(ItemIndex, 0, ChNo) = ParseCell(StaElGrid(ItemIndex - 1, 0))
            StaEl(ItemIndex, 1, ChNo) = ParseCell(StaElGrid(ItemIndex - 1, 1))
            ChUNvc(ItemIndex, ChNo) = ParseCell(StaElGrid(ItemIndex - 1, 2))
        Next
        'define stabar and invel
        Inv = 100000
        maxPts = MaxUserPts
        For ItemIndex = 1 To maxPts
            If StaEl(ItemIndex, 0, ChNo) > 0 Or StaEl(ItemIndex, 1, ChNo) > 0 Then
                If StaEl(ItemIndex, 1, ChNo) < Inv Then Inv = StaEl(ItemIndex, 1, ChNo)
            End If
        Next
        If Inv < 100000 Then ChInvEl(ChNo) = Inv
        If Inv = 100000 Then ChInvEl(ChNo) = 0
        Me.Close()
    End Sub

    ''' <summary>
    ''' Parses with the current culture first. If that fails, Val reads any leading number, so "12.5
    ''' ft" gives 12.5.
    ''' </summary>
    Friend Shared Function ParseCell(Text As Object) As Double
        Dim Result As Double
        If Double.TryParse(Convert.ToString(Text), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, Result) Then Return Result
        Return Val(Text)
    End Function

    Private Sub StaElGrid_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles StaElGrid.Click
        ' SelRow is kept for the insert and delete menu items. Insert is refused on the last row
        ' because shifting down would push every row past it off the grid.
        SelRow = StaElGrid.Selection.TopRow
        If SelRow + 1 < StaElGrid.Rows.Count Then
            MenuInsertRow.Header = "Insert new row above Row " & Format(SelRow + 1, "0")
        Else
            MenuInsertRow.Header = "Cannot Insert"
        End If
        MenuDeleteRow.Header = "Delete Row " & Format(SelRow + 1, "0")

    End Sub

    Private Sub StaElGrid_SelectionChanged(ByVal sender As Object, ByVal e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles StaElGrid.SelectionChanged
        Dim Row As Integer = StaElGrid.Selection.TopRow
        Dim Col As Integer = StaElGrid.Selection.Column
        ' Row 0's n cell holds "n/a", so selecting it jumps to the next row's station. Row 1 gets
        ' no carry-down because the row above it has no n.
        If Col = 2 Then
            If Row > 1 Then
                ' When this row's n cell is blank or zero, the value from the row above is
                ' carried down.
                If ParseCell(StaElGrid(Row, 2)) = 0 Then StaElGrid(Row, 2) = StaElGrid(Row - 1, 2)
            ElseIf Row = 0 Then
                StaElGrid.Select(1, 0, False)
            End If
        End If
    End Sub

    Private Sub ClearBut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ClearBut.Click
        For ItemIndex = 0 To StaElGrid.Rows.Count - 1
            StaElGrid(ItemIndex, 0) = ""
            StaElGrid(ItemIndex, 1) = ""
            StaElGrid(ItemIndex, 2) = ""
        Next
        ' Val of the blank cell is 0, so the first station shows zero in the unit format.
        StaElGrid(0, 0) = Format(Val(StaElGrid(0, 0)), UnitFormat) 'to make sure StaElGrid(0,0)=0.000 or 0.00 as applicable for format work
        StaElGrid(0, 2) = "n/a"
        StaElGrid.Select(0, 0, False)
    End Sub

    Private Sub MenuInsertRow_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuInsertRow.Click
        ZCoord = SelRow
        If ZCoord + 1 >= StaElGrid.Rows.Count Then Exit Sub
        Dim Dat1, Dat2, Dat3 As String
        ' Copies run from the bottom up so each row is read before it is overwritten; a top-down
        ' order would copy the selected row into every row below. With SelRow 2 in 10 rows, rows 2
        ' to 8 move to 3 to 9 and the old row 9 is lost.
        For ItemIndex = StaElGrid.Rows.Count - 1 To ZCoord + 1 Step -1
            Dat1 = StaElGrid(ItemIndex - 1, 0)
            Dat2 = StaElGrid(ItemIndex - 1, 1)
            Dat3 = StaElGrid(ItemIndex - 1, 2)
            StaElGrid(ItemIndex, 0) = Dat1
            StaElGrid(ItemIndex, 1) = Dat2
            StaElGrid(ItemIndex, 2) = Dat3
        Next
        StaElGrid(ZCoord, 0) = ""
        StaElGrid(ZCoord, 1) = ""
        StaElGrid(ZCoord, 2) = ""
        ' Shifting can move a value into or out of row 0's n cell, so "n/a" is put back after each
        ' insert and delete.
        StaElGrid(0, 2) = "n/a"
        StaElGrid.Select(ZCoord, 0, False)
    End Sub

    Private Sub MenuDeleteRow_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuDeleteRow.Click
        ZCoord = SelRow + 1
        Dim Dat1, Dat2, Dat3 As String
        ' Copies run top down, each row taking the one below it, starting at SelRow + 1. The last
        ' row is then blanked because nothing is left to move into it.
        For ItemIndex = ZCoord To StaElGrid.Rows.Count - 1
            Dat1 = StaElGrid(ItemIndex, 0)
            Dat2 = StaElGrid(ItemIndex, 1)
            Dat3 = StaElGrid(ItemIndex, 2)
            StaElGrid(ItemIndex - 1, 0) = Dat1
            StaElGrid(ItemIndex - 1, 1) = Dat2
            StaElGrid(ItemIndex - 1, 2) = Dat3
        Next
        ZCoord = StaElGrid.Rows.Count - 1
        StaElGrid(ZCoord, 0) = ""
        StaElGrid(ZCoord, 1) = ""
        StaElGrid(ZCoord, 2) = ""
        StaElGrid(0, 2) = "n/a"
        ' Moves the cursor to the row above the deleted one, or row 0 when the first row was
        ' deleted.
        StaElGrid.Select(Math.Max(SelRow - 1, 0), 0, False)
    End Sub

    Private Sub MenuCopyUDefGrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuCopyUDefGrid.Click
        ' Selects every cell before copying so the whole table goes to the clipboard.
        StaElGrid.Select(0, 0, StaElGrid.Rows.Count - 1, StaElGrid.Columns.Count - 1, False)
        StaElGrid.Copy()
    End Sub

    Private Sub MenuPasteUDefGrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuPasteUDefGrid.Click
        ' Pastes at the current selection.
        StaElGrid.Paste()
        ' The pasted cells stay as pasted; only the first row's station format and "n/a" are reset.
        StaElGrid(0, 0) = Format(ParseCell(StaElGrid(0, 0)), UnitFormat)
        StaElGrid(0, 2) = "n/a"
    End Sub
End Class
