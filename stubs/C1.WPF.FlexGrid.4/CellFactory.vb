' Stand-in for the outside grid library C1.WPF.FlexGrid.4 (not served): the hook that
' makes the on-screen element of each cell. This plain factory shows a cell's value as
' text (a check box for a Boolean); a program's subclass overrides CreateCellContent to
' put a cell whose value is an element (a ComboBox ...) on screen itself, or CreateCell.

Namespace C1.WPF.FlexGrid

    Public Class CellFactory

        ''' <summary>The element shown for one cell of one panel: a Border holding the content.</summary>
        Public Overridable Function CreateCell(grid As C1FlexGrid, cellType As CellType, range As CellRange) As FrameworkElement
            Dim panel = grid.GetPanel(cellType)
            Dim row = panel.Rows(range.Row), col = panel.Columns(range.Column)
            Dim bdr As New Border With {.BorderBrush = If(grid.HorizontalGridLinesBrush, If(grid.VerticalGridLinesBrush, Brushes.LightGray)), .Padding = New Thickness(2, 0, 2, 0)}
            Dim lines = grid.GridLinesVisibility
            Dim v = If(lines = GridLinesVisibility.All OrElse lines = GridLinesVisibility.Vertical, 1, 0)
            Dim h = If(lines = GridLinesVisibility.All OrElse lines = GridLinesVisibility.Horizontal, 1, 0)
            If cellType <> CellType.Cell Then v = 1 : h = 1
            bdr.BorderThickness = New Thickness(0, 0, v, h)
            If cellType = CellType.Cell Then
                Dim sel = grid.Selection
                Dim byRow = grid.SelectionMode = SelectionMode.Row OrElse grid.SelectionMode = SelectionMode.RowRange OrElse grid.SelectionMode = SelectionMode.ListBox
                Dim selected = row.Selected OrElse sel.Contains(range.Row, If(byRow, sel.LeftColumn, range.Column))
                If range.Row = grid.Selection.Row AndAlso range.Column = grid.Selection.Column AndAlso grid.CursorBackground IsNot Nothing Then
                    bdr.Background = grid.CursorBackground
                ElseIf selected AndAlso grid.SelectionMode <> SelectionMode.None Then
                    bdr.Background = If(grid.SelectionBackground, Brushes.LightSteelBlue)
                Else
                    Dim alternate = If(range.Row Mod 2 = 1, grid.AlternatingRowBackground, Nothing)
                    bdr.Background = If(row.Background, If(col.Background, If(alternate, If(grid.RowBackground, Brushes.Transparent))))
                End If
                CreateCellContent(grid, bdr, range)
            Else
                Dim rowHeader = cellType = CellType.RowHeader
                bdr.Background = If(rowHeader, grid.ColumnHeaderBackground, If(row.Background, grid.ColumnHeaderBackground))
                Dim align = If(rowHeader, col.HorizontalAlignment, If(row.AlignmentSet, col.HeaderHorizontalAlignment))
                ShowValue(bdr, panel(range.Row, range.Column), row, col, align, If(row.FontFamily, col.HeaderFontFamily))
                If cellType = CellType.ColumnHeader Then bdr.ContextMenu = grid.ColumnHeaderContextMenu
            End If
            Return bdr
        End Function

        ''' <summary>Puts the value of a cell of the cells panel into its Border, as text.</summary>
        Public Overridable Sub CreateCellContent(grid As C1FlexGrid, bdr As Border, range As CellRange)
            Dim row = grid.Rows(range.Row), col = grid.Columns(range.Column)
            Dim align = If(row.AlignmentSet, col.HorizontalAlignment)
            ShowValue(bdr, grid(range.Row, range.Column), row, col, align, If(row.FontFamily, col.FontFamily))
        End Sub

        Private Shared Sub ShowValue(bdr As Border, value As Object, row As Row, col As Column, align As HorizontalAlignment, font As FontFamily)
            If TypeOf value Is Boolean Then
                bdr.Child = New CheckBox With {.IsChecked = CBool(value), .HorizontalAlignment = HorizontalAlignment.Center,
                    .VerticalAlignment = VerticalAlignment.Center, .IsHitTestVisible = False}
                Return
            End If
            Dim tb As New TextBlock With {.Text = C1FlexGrid.CellText(value, col), .HorizontalAlignment = align,
                .VerticalAlignment = VerticalAlignment.Center, .FontWeight = row.FontWeight}
            If font IsNot Nothing Then tb.FontFamily = font
            If row.Foreground IsNot Nothing Then
                tb.Foreground = row.Foreground
            ElseIf col.Foreground IsNot Nothing Then
                tb.Foreground = col.Foreground
            End If
            bdr.Child = tb
        End Sub
    End Class

End Namespace
