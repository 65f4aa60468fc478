' Builds a grid on this window as a copy of OutletsOutputGrid. SetupStructurePlotGrid fills
' StructurePlotGrid, and SetupPlPrPlotGrid fills PlanProfGrid in the same way. Each method empties
' its target grid, then copies column widths, both header rows and the cell values from
' OutletsOutputGrid. OutletsOutputGrid must therefore already be filled before either method is
' called.
Imports System.Windows
Imports C1.WPF.C1Chart
Imports System.Math
Partial Public Class PondDesignWindow
    Inherits Window

    Public Sub SetupStructurePlotGrid(NoCols As Integer, NoRows As Integer)

        ' Setting ItemsSource to Nothing first detaches any bound data, so that rows and columns
        ' can then be added by hand. Clearing everything lets repeated calls start again from an
        ' empty grid.
        StructurePlotGrid.ItemsSource = Nothing
        StructurePlotGrid.RowHeaders.Rows.Clear()
        StructurePlotGrid.ColumnHeaders.Columns.Clear()
        StructurePlotGrid.Rows.Clear()
        StructurePlotGrid.Columns.Clear()
        ''Column Headers
        With StructurePlotGrid.RowHeaders
            .Columns(0).Width = New GridLength(20)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        ' Merging on the top header row lets equal adjacent captions copied from OutletsOutputGrid
        ' join into one spanning cell.
        StructurePlotGrid.ColumnHeaders.Rows(0).AllowMerging = True
        StructurePlotGrid.ColumnHeaders.Rows(0).Height = "25"
        StructurePlotGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        StructurePlotGrid.ColumnHeaders.Rows(1).Height = "25"
        StructurePlotGrid.ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        ' The bounds are inclusive. For example, NoCols = 3 creates columns 0 to 3, four in all,
        ' so OutletsOutputGrid needs at least NoCols + 1 columns.
        For i = 0 To NoCols
            StructurePlotGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
            StructurePlotGrid.Columns(i).Width = OutletsOutputGrid.Columns(i).Width
            StructurePlotGrid.Columns(i).HorizontalAlignment = HorizontalAlignment.Center
            StructurePlotGrid.ColumnHeaders(0, i) = OutletsOutputGrid.ColumnHeaders(0, i)
            StructurePlotGrid.ColumnHeaders(1, i) = OutletsOutputGrid.ColumnHeaders(1, i)
        Next

        ' NoRows is inclusive in the same way, giving NoRows + 1 rows that are each filled across
        ' every copied column.
        For i = 0 To NoRows
            StructurePlotGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            For j = 0 To NoCols
                StructurePlotGrid(i, j) = OutletsOutputGrid(i, j)
            Next
        Next
        ' The last column takes the remaining width as a star size, with a floor of 20, so the
        ' grid fills its container.
        StructurePlotGrid.Columns(StructurePlotGrid.Columns.Count - 1).MinWidth = 20
        StructurePlotGrid.Columns(StructurePlotGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
    End Sub
    ''' <summary>
    ''' Same steps as SetupStructurePlotGrid, but applied to PlanProfGrid with the same source grid.
    ''' </summary>
    Public Sub SetupPlPrPlotGrid(NoCols As Integer, NoRows As Integer)

        PlanProfGrid.ItemsSource = Nothing
        PlanProfGrid.RowHeaders.Rows.Clear()
        PlanProfGrid.ColumnHeaders.Columns.Clear()
        PlanProfGrid.Rows.Clear()
        PlanProfGrid.Columns.Clear()
        ''Column Headers
        With PlanProfGrid.RowHeaders
            .Columns(0).Width = New GridLength(20)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        PlanProfGrid.ColumnHeaders.Rows(0).AllowMerging = True
        PlanProfGrid.ColumnHeaders.Rows(0).Height = "25"
        PlanProfGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        PlanProfGrid.ColumnHeaders.Rows(1).Height = "25"
        PlanProfGrid.ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        For i = 0 To NoCols
            PlanProfGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
            PlanProfGrid.Columns(i).Width = OutletsOutputGrid.Columns(i).Width
            PlanProfGrid.Columns(i).HorizontalAlignment = HorizontalAlignment.Center
            PlanProfGrid.ColumnHeaders(0, i) = OutletsOutputGrid.ColumnHeaders(0, i)
            PlanProfGrid.ColumnHeaders(1, i) = OutletsOutputGrid.ColumnHeaders(1, i)
        Next

        For i = 0 To NoRows
            PlanProfGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            For j = 0 To NoCols
                PlanProfGrid(i, j) = OutletsOutputGrid(i, j)
            Next
        Next
        PlanProfGrid.Columns(PlanProfGrid.Columns.Count - 1).MinWidth = 20
        PlanProfGrid.Columns(PlanProfGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
    End Sub
End Class
