' Stand-in for the outside grid library C1.WPF.FlexGrid.4 (not served): one of the grid's
' four cell areas (cells, column headers, row headers, top-left corner).

Namespace C1.WPF.FlexGrid

    ''' <summary>A block of cells: its rows and columns, and the values where they cross.</summary>
    Public Class GridPanel

        Friend Sub New(grid As C1FlexGrid, cellType As CellType, rows As RowCollection, columns As ColumnCollection)
            Me.Grid = grid
            Me.CellType = cellType
            Me.Rows = rows
            Me.Columns = columns
        End Sub

        Public ReadOnly Property Grid As C1FlexGrid
        Public ReadOnly Property CellType As CellType
        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Columns As ColumnCollection

        Default Public Property Item(row As Integer, column As Integer) As Object
            Get
                Dim r = Rows(row), c = Columns(column)
                Dim value As Object = Nothing
                If r.Values.TryGetValue(c, value) Then Return value
                ' A column header that was never written shows the column's own header.
                If CellType = CellType.ColumnHeader AndAlso row = Rows.Count - 1 Then
                    Return If(c.Header, CObj(c.ColumnName))
                End If
                Return Nothing
            End Get
            Set(value As Object)
                Rows(row).Values(Columns(column)) = value
                Grid.InvalidateView()
            End Set
        End Property
    End Class

End Namespace
