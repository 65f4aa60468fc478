' Builds the reach input grid as an eleven-row form: a Name row, then Downstream and Upstream
' blocks of X, Y and river station, then a Reach length row, with each block opened by a read-only
' group row. Labels carry the UnitFeet text, and the column header shows RchNo. The method ends by
' calling UpdateReachInputGrid once the rows exist.
Imports ChannelStudio.MainMod
Imports C1.WPF.FlexGrid
Imports System.Windows

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Setup Grids"

    Public Sub SetupReachInputGrid()

        With ReachInputGrid.RowHeaders
            .Columns(0).Width = New GridLength(135)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        ReachInputGrid.Columns(0).Width = New GridLength(185)
        ReachInputGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Left
        ReachInputGrid.Marquee.StrokeThickness = 1

        With ReachInputGrid.ColumnHeaders
            .Rows(0).Height = "25"
            .Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Rows(0).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            ' The "#0" format shows RchNo with at least one digit and no decimals, so 3 shows as
            ' "3".
            .Item(0, 0) = Format(RchNo, "#0")
        End With
        ReachInputGrid.TopLeftCells(0, 0) = "Reach Number "
        ReachInputGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        ReachInputGrid.TopLeftCells.Columns(0).HeaderFontFamily = New System.Windows.Media.FontFamily("Arial Bold")

        ' Clearing first means a repeated call rebuilds exactly eleven rows instead of adding
        ' more.
        ReachInputGrid.Rows.Clear()
        ReachInputGrid.Visibility = System.Windows.Visibility.Visible
        'Initialize number of rows for ReachInputGrid
        ReachInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ' Rows are addressed by index below: 0 is Name, 1 to 4 are the Downstream group then X, Y
        ' and station, 5 to 8 are the same for Upstream, and 9 and 10 are the Reach group and
        ' length.
        ReachInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        ReachInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ReachInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ReachInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ReachInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        ReachInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ReachInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ReachInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ReachInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        ReachInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)

        With ReachInputGrid
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
            .Columns(0).IsReadOnly = False
            .RowHeaders(0, 0) = "Name"
            .RowHeaders(2, 0) = "Easting, X (" & UnitFeet & ") "
            .RowHeaders(3, 0) = "Northing, Y (" & UnitFeet & ") "
            .RowHeaders(4, 0) = "River Station (" & UnitFeet & ") "
            .RowHeaders(6, 0) = "Easting, X (" & UnitFeet & ") "
            .RowHeaders(7, 0) = "Northing, Y (" & UnitFeet & ") "
            .RowHeaders(8, 0) = "River Station (" & UnitFeet & ") "
            .RowHeaders(10, 0) = "Length (" & UnitFeet & ") "
        End With
        ' Group captions go in column 0, and those rows are locked so the captions can't be
        ' edited.
        ReachInputGrid(1, 0) = "Downstream"
        ReachInputGrid.Rows(1).IsReadOnly = True
        ReachInputGrid(5, 0) = "Upstream"
        ReachInputGrid.Rows(5).IsReadOnly = True
        ReachInputGrid(9, 0) = "Reach"
        ReachInputGrid.Rows(9).IsReadOnly = True

        ' Station and length rows are locked and dimmed, so in the grid only Name, X and Y are
        ' editable.
        ReachInputGrid.Rows(4).IsReadOnly = True
        ReachInputGrid.Rows(4).Foreground = System.Windows.Media.Brushes.DimGray
        ReachInputGrid.Rows(8).IsReadOnly = True
        ReachInputGrid.Rows(8).Foreground = System.Windows.Media.Brushes.DimGray
        ReachInputGrid.Rows(10).IsReadOnly = True
        ReachInputGrid.Rows(10).Foreground = System.Windows.Media.Brushes.DimGray

        ' Star sizing makes the last column fill the leftover width, and its minimum width is 1.
        ReachInputGrid.Columns(ReachInputGrid.Columns.Count - 1).MinWidth = 1
        ReachInputGrid.Columns(ReachInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        UpdateReachInputGrid()

    End Sub

#End Region

End Class
