' Builds a window of three read-only FlexGrid reference tables: runoff curve numbers by land use
' and hydrologic soil group, runoff coefficients by land use, and Manning's n by material. The
' constructor sizes and places the window. On load, the handler fills CNGrid, CGrid and NVGrid in
' turn, and only then switches MainTab to the tab given by UsefulTblIndex. Each loader clears its
' grid before adding columns, headers, rows and hard-coded text values, so running it again
' rebuilds the table instead of appending to it. No value is computed at run time.
Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.FlexGrid

Public Class UsefulTables

    ''' <summary>
    ''' Sizes the window to 600 by 810 and places it against the usable screen area, which excludes
    ''' the taskbar.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim Height As Double = SystemParameters.WorkArea.Height
        Dim Width As Double = SystemParameters.WorkArea.Width

        ' The size is set before Left and Top, because both positions are computed from Me.Width
        ' and Me.Height.
        Me.Width = 600
        Me.Height = 810
        Me.WindowState = Windows.WindowState.Normal
        ' Centres the window horizontally and puts 40% of the spare vertical space above it. For
        ' example, a 1920 by 1040 work area gives Left = (1920 - 600) * 0.5 = 660 and Top = (1040
        ' - 810) * 0.4 = 92.
        Me.Left = (Width - Me.Width) * 0.5
        Me.Top = (Height - Me.Height) * 0.4
        ' A negative position means the work area is smaller than the window; a 768-high area
        ' gives Top = -16.8. In that case the window is centred on the screen instead of the
        ' computed offsets being kept.
        If Me.Top < 0 Or Me.Left < 0 Then
            Me.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
        End If

    End Sub

    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click

        Close()

    End Sub

    ''' <summary>
    ''' The three tables are built before the tab is chosen, so whichever tab opens first is already
    ''' filled.
    ''' </summary>
    Private Sub UsefulTables_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Call LoadCNTable()
        Call LoadCTable()
        Call LoadNTable()

        MainTab.SelectedIndex = UsefulTblIndex

    End Sub

    ''' <summary>
    ''' Builds the curve number table: four soil-group columns A to D under one merged caption, with
    ''' 19 land-use rows at a fixed height of 30.
    ''' </summary>
    Private Sub LoadCNTable()

        Dim rowIndex As Integer
        Dim dblGridWidth As Integer

        ' Detaches any bound source and clears header and body rows and columns, so that the
        ' cell-by-cell filling below starts from an empty grid.
        CNGrid.ItemsSource = Nothing

        CNGrid.RowHeaders.Rows.Clear()
        CNGrid.ColumnHeaders.Columns.Clear()

        CNGrid.Rows.Clear()
        CNGrid.Columns.Clear()

        For X = 1 To 4
            CNGrid.Columns.Add(New Column())
        Next X

        CNGrid.IsReadOnly = True
        CNGrid.BorderThickness = New Thickness(2)
        CNGrid.BorderBrush = Brushes.Gray

        ' The first header row gets the same caption in all four columns. Together with
        ' AllowMerging on this row and on the grid, this makes the identical cells display as one
        ' caption spanning A to D.
        CNGrid.ColumnHeaders.Rows(0).Height = 40
        CNGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        CNGrid.ColumnHeaders.Rows(0).FontFamily = New FontFamily("Arial Bold")
        CNGrid.ColumnHeaders.Rows(0).AllowMerging = True
        CNGrid.ColumnHeaders(0, 0) = "Hydrologic Soil Group"
        CNGrid.ColumnHeaders(0, 1) = "Hydrologic Soil Group"
        CNGrid.ColumnHeaders(0, 2) = "Hydrologic Soil Group"
        CNGrid.ColumnHeaders(0, 3) = "Hydrologic Soil Group"

        CNGrid.AllowMerging = AllowMerging.ColumnHeaders

        With CNGrid.RowHeaders
            .Columns(0).Width = New GridLength(260)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
        End With

        CNGrid.ColumnHeaders.Rows.Add(New Row())
        CNGrid.ColumnHeaders.Rows(1).Height = 30
        CNGrid.ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        CNGrid.ColumnHeaders.Rows(1).FontFamily = New FontFamily("Arial Bold")
        ' Merging is turned off on the second header row, so the letters A to D stay in separate
        ' cells.
        CNGrid.ColumnHeaders.Rows(1).AllowMerging = False
        CNGrid.ColumnHeaders(1, 0) = "A"
        CNGrid.ColumnHeaders(1, 1) = "B"
        CNGrid.ColumnHeaders(1, 2) = "C"
        CNGrid.ColumnHeaders(1, 3) = "D"

        With CNGrid
            .TopLeftCells(0, 0) = "Land Use Description"
            .TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Left
            .TopLeftCells.Columns(0).HeaderFontFamily = New FontFamily("Arial Bold")
            ' Labels the second top-left header row, beside the A to D row, with the residential
            ' group that the first rows belong to.
            .TopLeftCells(1, 0) = "Residential"
        End With

        ' Each data column gets a quarter of the grid's rendered width left after the 260-wide row
        ' header. A rendered width of 560 gives (560 - 260) / 4 = 75. The result is rounded into
        ' an Integer, and it must not go negative, because GridLength rejects negative sizes.
        dblGridWidth = ((CNGrid.ActualWidth - 260) / 4)

        For X = 0 To 3
            CNGrid.Columns(X).Width = New GridLength(dblGridWidth)
            CNGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
        Next X

        ' Each new row's height is set right after it is added, at index X - 1, so rows 0 to 18
        ' are all 30 high.
        For X = 1 To 19
            CNGrid.Rows.Add(New Row())
            CNGrid.Rows(X - 1).Height = 30
        Next X

        With CNGrid

            .RowHeaders(0, 0) = "Average Lot Size"
            .RowHeaders(1, 0) = "1/8 acre or less, 65% Impervious*"
            .RowHeaders(2, 0) = "1/4 acre, 38% Imp.*"
            .RowHeaders(3, 0) = "1/3 acre, 30% Imp.*"
            .RowHeaders(4, 0) = "1/2 acre, 25% Imp.*"
            .RowHeaders(5, 0) = "1 acre, 20% Imp.*"
            .RowHeaders(6, 0) = "2 acre, 12% Imp.*"
            .RowHeaders(7, 0) = "Paved parking, roofs"
            .RowHeaders(8, 0) = "Paved roads with curbs & storm sewers"
            .RowHeaders(9, 0) = "Paved roads with open ditches"
            .RowHeaders(10, 0) = "Gravel roads"
            .RowHeaders(11, 0) = "Commercial and business, 85% Imp.*"
            .RowHeaders(12, 0) = "Industrial districts, 72% Imp.*"
            .RowHeaders(13, 0) = "Open spaces, lawns, parks"
            .RowHeaders(14, 0) = "      Good Condition, grass cover > 75%"
            .RowHeaders(15, 0) = "      Fair Condition, grass cover 50-75%"
            .RowHeaders(16, 0) = "Fallow, bare soil"
            .RowHeaders(17, 0) = "Row Crops"

            ' The footnote row doubles as a data row. Its four cells, filled further down, hold
            ' the X value for each soil group.
            .RowHeaders(18, 0) = "* CN = 98(Imp) + X(1-Imp)    Where: X = "

        End With

        rowIndex = 0

        ' Rows 0 and 13 are heading rows and get no values. Every other row gets one string per
        ' soil group, in column order A to D.
        CNGrid(1, 0) = "77"
        CNGrid(1, 1) = "85"
        CNGrid(1, 2) = "90"
        CNGrid(1, 3) = "92"

        ' The starred rows follow the footnote formula. For a 1/4 acre lot (Imp = 0.38) in group
        ' A: 98 * 0.38 + 39 * 0.62 = 61.42, shown as 61. Group B gives 98 * 0.38 + 61 * 0.62 =
        ' 75.06, shown as 75.
        CNGrid(2, 0) = "61"
        CNGrid(2, 1) = "75"
        CNGrid(2, 2) = "83"
        CNGrid(2, 3) = "87"

        CNGrid(3, 0) = "57"
        CNGrid(3, 1) = "72"
        CNGrid(3, 2) = "81"
        CNGrid(3, 3) = "86"

        CNGrid(4, 0) = "54"
        CNGrid(4, 1) = "70"
        CNGrid(4, 2) = "80"
        CNGrid(4, 3) = "85"

        CNGrid(5, 0) = "51"
        CNGrid(5, 1) = "68"
        CNGrid(5, 2) = "79"
        CNGrid(5, 3) = "84"

        CNGrid(6, 0) = "46"
        CNGrid(6, 1) = "65"
        CNGrid(6, 2) = "77"
        CNGrid(6, 3) = "82"

        CNGrid(7, 0) = "98"
        CNGrid(7, 1) = "98"
        CNGrid(7, 2) = "98"
        CNGrid(7, 3) = "98"

        CNGrid(8, 0) = "98"
        CNGrid(8, 1) = "98"
        CNGrid(8, 2) = "98"
        CNGrid(8, 3) = "98"

        rowIndex = 9
        CNGrid(rowIndex, 0) = "83"
        CNGrid(rowIndex, 1) = "89"
        CNGrid(rowIndex, 2) = "92"
        CNGrid(rowIndex, 3) = "93"

        rowIndex = 10
        CNGrid(rowIndex, 0) = "76"
        CNGrid(rowIndex, 1) = "85"
        CNGrid(rowIndex, 2) = "89"
        CNGrid(rowIndex, 3) = "91"

        rowIndex = 11
        CNGrid(rowIndex, 0) = "89"
        CNGrid(rowIndex, 1) = "92"
        CNGrid(rowIndex, 2) = "94"
        CNGrid(rowIndex, 3) = "95"

        rowIndex = 12
        CNGrid(rowIndex, 0) = "81"
        CNGrid(rowIndex, 1) = "88"
        CNGrid(rowIndex, 2) = "91"
        CNGrid(rowIndex, 3) = "93"

        rowIndex = 14
        CNGrid(rowIndex, 0) = "39"
        CNGrid(rowIndex, 1) = "61"
        CNGrid(rowIndex, 2) = "74"
        CNGrid(rowIndex, 3) = "80"

        rowIndex = 15
        CNGrid(rowIndex, 0) = "49"
        CNGrid(rowIndex, 1) = "69"
        CNGrid(rowIndex, 2) = "79"
        CNGrid(rowIndex, 3) = "84"

        rowIndex = 16
        CNGrid(rowIndex, 0) = "77"
        CNGrid(rowIndex, 1) = "86"
        CNGrid(rowIndex, 2) = "91"
        CNGrid(rowIndex, 3) = "94"

        rowIndex = 17
        CNGrid(rowIndex, 0) = "72"
        CNGrid(rowIndex, 1) = "81"
        CNGrid(rowIndex, 2) = "88"
        CNGrid(rowIndex, 3) = "91"

        ' The X values in the footnote row are the same as the good-condition open space row, 39 /
        ' 61 / 74 / 80.
        rowIndex = 18
        CNGrid(rowIndex, 0) = "39"
        CNGrid(rowIndex, 1) = "61"
        CNGrid(rowIndex, 2) = "74"
        CNGrid(rowIndex, 3) = "80"

        ' Runs after the fixed-width loop, so the last column's computed width is replaced by a
        ' star width. That column takes up the remaining space but never shrinks below 50.
        CNGrid.Columns(CNGrid.Columns.Count - 1).MinWidth = 50
        CNGrid.Columns(CNGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

    ''' <summary>
    ''' Builds the runoff coefficient table: a range column and a typical-design column beside 20
    ''' land-use rows, with one header row and no merging.
    ''' </summary>
    Private Sub LoadCTable()

        Dim rowIndex As Integer
        Dim dblGridWidth As Integer

        CGrid.ItemsSource = Nothing

        CGrid.RowHeaders.Rows.Clear()
        CGrid.ColumnHeaders.Columns.Clear()

        CGrid.Rows.Clear()
        CGrid.Columns.Clear()

        For X = 1 To 2
            CGrid.Columns.Add(New Column())
        Next X

        CGrid.IsReadOnly = True
        CGrid.BorderThickness = New Thickness(2)
        CGrid.BorderBrush = Brushes.Gray

        CGrid.ColumnHeaders.Rows(0).Height = 40
        CGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        CGrid.ColumnHeaders.Rows(0).FontFamily = New FontFamily("Arial Bold")
        CGrid.ColumnHeaders(0, 0) = "Coefficient"
        CGrid.ColumnHeaders(0, 1) = "Typical Design"

        With CGrid.RowHeaders
            .Columns(0).Width = New GridLength(260)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
        End With

        With CGrid
            .TopLeftCells(0, 0) = "Land Use Description"
            .TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Left
            .TopLeftCells.Columns(0).HeaderFontFamily = New FontFamily("Arial Bold")
        End With

        ' The width is taken from CNGrid's rendered width, not CGrid's, minus the 260-wide row
        ' header and split over two columns.
        dblGridWidth = ((CNGrid.ActualWidth - 260) / 2)

        For X = 0 To 1
            CGrid.Columns(X).Width = New GridLength(dblGridWidth)
            CGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
        Next X

        For X = 1 To 20
            CGrid.Rows.Add(New Row())
            CGrid.Rows(X - 1).Height = 30
        Next X

        With CGrid

            .RowHeaders(0, 0) = "BUSINESS"
            .RowHeaders(1, 0) = "     Downtown"
            .RowHeaders(2, 0) = "     Neighborhood"
            .RowHeaders(3, 0) = "RESIDENTIAL"
            .RowHeaders(4, 0) = "     Single family"
            .RowHeaders(5, 0) = "     Multi-units detached"
            .RowHeaders(6, 0) = "     Suburban"
            .RowHeaders(7, 0) = "     Apartments"
            .RowHeaders(8, 0) = "INDUSTRIAL"
            .RowHeaders(9, 0) = "     Light"
            .RowHeaders(10, 0) = "     Heavy"
            .RowHeaders(11, 0) = "Parks, Cemeteries"
            .RowHeaders(12, 0) = "Playgrounds"
            .RowHeaders(13, 0) = "Railroad Yards"
            .RowHeaders(14, 0) = "Lawns, sandy soil"
            .RowHeaders(15, 0) = "Lawns, heavy soil"
            .RowHeaders(16, 0) = "Unimproved"
            .RowHeaders(17, 0) = "Asphalt"
            .RowHeaders(18, 0) = "Concrete"
            .RowHeaders(19, 0) = "Roofs"

        End With

        rowIndex = 0

        CGrid(1, 0) = "0.70 - 0.95"
        CGrid(2, 0) = "0.50 - 0.70"
        ' Category heading rows (0, 3 and 8) have no coefficient; rows 3 and 8 are set to empty
        ' text and row 0 is left unset.
        CGrid(3, 0) = ""
        CGrid(4, 0) = "0.35 - 0.45"
        CGrid(5, 0) = "0.40 - 0.75"
        CGrid(6, 0) = "0.25 - 0.40"
        CGrid(7, 0) = "0.50 - 0.70"
        CGrid(8, 0) = ""
        CGrid(9, 0) = "0.50 - 0.80"
        CGrid(10, 0) = "0.60 - 0.90"
        CGrid(11, 0) = "0.10 - 0.25"
        CGrid(12, 0) = "0.20 - 0.35"
        CGrid(13, 0) = "0.20 - 0.40"
        CGrid(14, 0) = "0.05 - 0.20"
        CGrid(15, 0) = "0.18 - 0.35"
        ' Only rows 15 to 19 carry a typical design value in the second column; it stays blank
        ' elsewhere.
        CGrid(15, 1) = "0.30"
        CGrid(16, 0) = "0.10 - 0.30"
        CGrid(16, 1) = "0.30"
        CGrid(17, 0) = "0.70 - 0.95"
        CGrid(17, 1) = "0.90"
        CGrid(18, 0) = "0.80 - 0.95"
        CGrid(18, 1) = "0.90"
        CGrid(19, 0) = "0.75 - 0.95"
        CGrid(19, 1) = "0.90"

        ' The last column is Typical Design, so that column, not the range column, stretches to
        ' fill the grid.
        CGrid.Columns(CGrid.Columns.Count - 1).MinWidth = 50
        CGrid.Columns(CGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

    ''' <summary>
    ''' Builds the Manning's n table: a single value column beside 29 material rows, grouped under
    ''' five headings.
    ''' </summary>
    Private Sub LoadNTable()

        Dim rowIndex As Integer
        Dim dblGridWidth As Integer

        NVGrid.ItemsSource = Nothing

        NVGrid.RowHeaders.Rows.Clear()
        NVGrid.ColumnHeaders.Columns.Clear()

        NVGrid.Rows.Clear()
        NVGrid.Columns.Clear()

        NVGrid.Columns.Add(New Column())

        NVGrid.IsReadOnly = True
        NVGrid.BorderThickness = New Thickness(2)
        NVGrid.BorderBrush = Brushes.Gray

        NVGrid.ColumnHeaders.Rows(0).Height = 40
        NVGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        NVGrid.ColumnHeaders.Rows(0).FontFamily = New FontFamily("Arial Bold")
        NVGrid.ColumnHeaders(0, 0) = "Manning's n"

        With NVGrid.RowHeaders
            ' The row header is wider here, at 320, to fit longer material descriptions.
            .Columns(0).Width = New GridLength(320)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
        End With

        With NVGrid
            .TopLeftCells(0, 0) = "Material"
            .TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Left
            .TopLeftCells.Columns(0).HeaderFontFamily = New FontFamily("Arial Bold")
        End With

        ' The single column gets all of CNGrid's rendered width beyond the 320-wide row header; a
        ' width of 560 gives 240.
        dblGridWidth = ((CNGrid.ActualWidth - 320) / 1)

        X = 0
        NVGrid.Columns(X).Width = New GridLength(dblGridWidth)
        NVGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center

        ' Rows are added one at a time, and each is sized to 30 through index X - 1, which gives
        ' rows 0 to 28.
        For X = 1 To 29
            NVGrid.Rows.Add(New Row())
            NVGrid.Rows(X - 1).Height = 30
        Next X

        With NVGrid

            .RowHeaders(0, 0) = "PIPES"
            .RowHeaders(1, 0) = "     Reinforced concrete"
            .RowHeaders(2, 0) = "     Vitrified clay pipe"
            .RowHeaders(3, 0) = "     Corrugated metal pipe"
            .RowHeaders(4, 0) = "     Polyvinyl chloride (PVC)"
            .RowHeaders(5, 0) = "     Smooth welded pipe"
            .RowHeaders(6, 0) = "NATURAL CHANNELS"
            .RowHeaders(7, 0) = "     Gravel beds, Straight"
            .RowHeaders(8, 0) = "     Gravel beds, large boulders"
            .RowHeaders(9, 0) = "     Earth, straight, some grass"
            .RowHeaders(10, 0) = "     Earth, winding, no vegetation"
            .RowHeaders(11, 0) = "     Earth, winding"
            .RowHeaders(12, 0) = "EXCAVATED CHANNELS"
            .RowHeaders(13, 0) = "     Clean, recently completed"
            .RowHeaders(14, 0) = "     With short grass and weeds"
            .RowHeaders(15, 0) = "     Earth bottom, rubble banks"
            .RowHeaders(16, 0) = "     Stony bottom, weedy banks"
            .RowHeaders(17, 0) = "     Not maintained, weeds high as flow depth"
            .RowHeaders(18, 0) = "LINED, CONSTRUCTED CHANNELS"
            .RowHeaders(19, 0) = "     Concrete, trowel finish"
            .RowHeaders(20, 0) = "     Concrete, unfinished"
            .RowHeaders(21, 0) = "     Gravel bottom, riprap banks"
            .RowHeaders(22, 0) = "OVERLAND SHEET FLOW"
            .RowHeaders(23, 0) = "     Smooth surfaces, Concrete, asphalt, bare Soil"
            .RowHeaders(24, 0) = "     Short grass"
            .RowHeaders(25, 0) = "     Dense grass"
            .RowHeaders(26, 0) = "     Bermuda grass"
            .RowHeaders(27, 0) = "     Light underbrush woods"
            .RowHeaders(28, 0) = "     Dense underbrush woods"

        End With

        rowIndex = 0

        NVGrid(1, 0) = "0.013"
        NVGrid(2, 0) = "0.013"
        NVGrid(3, 0) = "0.023"
        NVGrid(4, 0) = "0.010"
        NVGrid(5, 0) = "0.011"
        ' Heading rows 6, 12, 18 and 22 are set to empty text, so only material rows show a value.
        NVGrid(6, 0) = ""
        NVGrid(7, 0) = "0.025"
        NVGrid(8, 0) = "0.040"
        NVGrid(9, 0) = "0.026"
        NVGrid(10, 0) = "0.030"
        NVGrid(11, 0) = "0.050"
        NVGrid(12, 0) = ""
        NVGrid(13, 0) = "0.018"
        NVGrid(14, 0) = "0.027"
        NVGrid(15, 0) = "0.030"
        NVGrid(16, 0) = "0.035"
        NVGrid(17, 0) = "0.080"
        NVGrid(18, 0) = ""
        NVGrid(19, 0) = "0.013"
        NVGrid(20, 0) = "0.017"
        NVGrid(21, 0) = "0.033"
        NVGrid(22, 0) = ""
        NVGrid(23, 0) = "0.011"
        NVGrid(24, 0) = "0.15"
        NVGrid(25, 0) = "0.24"
        NVGrid(26, 0) = "0.41"
        NVGrid(27, 0) = "0.40"
        NVGrid(28, 0) = "0.80"

        ' The only column is also the last one, so this star width replaces the fixed width set
        ' above and makes the value column fill the grid, with a minimum of 50.
        NVGrid.Columns(NVGrid.Columns.Count - 1).MinWidth = 50
        NVGrid.Columns(NVGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

End Class
