Imports C1.WPF.FlexGrid
''' <summary>
''' The cell factory that the programs assign to their grids (Grid.CellFactory = New MyCellFactory):
''' a cell whose value is a control (the ComboBox or Button put there by the Setup*Grid routines)
''' shows that control itself, so it can be used in place; any other value is shown as usual.
''' </summary>
Public Class MyCellFactory
    Inherits C1.WPF.FlexGrid.CellFactory

    Public Overrides Sub CreateCellContent(grid As C1FlexGrid, bdr As Border, range As CellRange)
        Dim element = TryCast(grid(range.Row, range.Column), UIElement)
        If element Is Nothing Then
            MyBase.CreateCellContent(grid, bdr, range)
            Return
        End If
        ' The grid makes new cells on each redraw; the control leaves the cell it was shown in.
        Dim oldCell = TryCast(VisualTreeHelper.GetParent(element), Decorator)
        If oldCell IsNot Nothing Then oldCell.Child = Nothing
        bdr.Child = element
    End Sub

End Class
