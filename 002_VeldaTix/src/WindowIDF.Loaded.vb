' Runs when the window loads and builds the window's grids from scratch, using shared values such
' as Idf, NoStorms, ActiveStorm and IdfFilename. It first hides the top row of the RibbonRain
' control's inner grid and settles StormIndex on an active storm. Each table then goes through the
' same steps: unbind and empty it, add a fixed shape of columns and rows, then call its Setup
' routine to fill it. Shape must come before Setup, which works on cells that already exist. The
' chart, window title, storm table and year radio buttons are set up last, once every table has
' been built.
Imports System.Windows.Controls
Imports System.Xml.Serialization

Imports C1.WPF
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid


Partial Public Class WindowIDF
    Inherits System.Windows.Window

    ''' <summary>
    ''' Handles Loaded, so the visual tree already exists; the GetChild call below depends on that,
    ''' because RibbonRain has no visual children before it is laid out.
    ''' </summary>
    Private Sub WindowIDF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Takes the first visual child of RibbonRain as a Grid and sets its first row definition
        ' to zero height, which collapses whatever sits in that row.
        Dim g As Grid = VisualTreeHelper.GetChild(RibbonRain, 0)
        If Not g Is DBNull.Value Then
            g.RowDefinitions(0).Height = New GridLength(0)
        End If

        ' Picks the lowest-numbered storm whose ActiveStorm flag is set. For example, with
        ' NoStorms = 4 and only storms 3 and 4 active, StormIndex becomes 3.
        For X = 1 To NoStorms
            If ActiveStorm(X) = True Then
                StormIndex = X
                Exit For
            End If
        Next X

        ' If no storm was found and StormIndex is still outside 1..NoStorms (for example 0, or
        ' NoStorms is 0), storm 1 is used and marked active.
        If StormIndex < 1 Or StormIndex > NoStorms Then
            StormIndex = 1
            ActiveStorm(StormIndex) = True
        End If

        FIndex = 0

        FinishMe = False

        ' ItemsSource is set to Nothing first so the grid is unbound. The header, row and column
        ' collections are then cleared, and the rows and columns added below start from empty each
        ' time the window loads.
        IDFTable.ItemsSource = Nothing
        IDFTable.RowHeaders.Rows.Clear()
        IDFTable.ColumnHeaders.Columns.Clear()
        IDFTable.Rows.Clear()
        IDFTable.Columns.Clear()

        ' IDFTable gets one column per Idf entry and 25 rows. If Idf is 0 or less, the loop adds
        ' no columns.
        For X = 1 To Idf
            IDFTable.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next X

        For X = 1 To 25
            IDFTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next X

        SetupIDFTable()

        Hydro35Table.ItemsSource = Nothing
        Hydro35Table.RowHeaders.Rows.Clear()
        Hydro35Table.ColumnHeaders.Columns.Clear()
        Hydro35Table.Rows.Clear()
        Hydro35Table.Columns.Clear()

        ' Hydro35Table has a fixed shape of 3 columns by 2 rows, no matter what Idf is.
        For X = 1 To 3
            Hydro35Table.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next X

        For X = 1 To 2
            Hydro35Table.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next X

        SetupHydro35Table()

        NOAATable.ItemsSource = Nothing
        NOAATable.RowHeaders.Rows.Clear()
        NOAATable.ColumnHeaders.Columns.Clear()
        NOAATable.Rows.Clear()
        NOAATable.Columns.Clear()

        ' NOAATable has a fixed shape of 2 columns by 4 rows.
        For X = 1 To 2
            NOAATable.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next X

        For X = 1 To 4
            NOAATable.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next X

        SetupNOAATable()

        ExistingIDFTable.ItemsSource = Nothing
        ExistingIDFTable.RowHeaders.Rows.Clear()
        ExistingIDFTable.ColumnHeaders.Columns.Clear()
        ExistingIDFTable.Rows.Clear()
        ExistingIDFTable.Columns.Clear()

        ' ExistingIDFTable gets one column per Idf entry, like IDFTable, but only 4 rows.
        For X = 1 To Idf
            ExistingIDFTable.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next X

        For X = 1 To 4
            ExistingIDFTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next X

        SetupExistingTable()

        CoeffTable.ItemsSource = Nothing
        CoeffTable.RowHeaders.Rows.Clear()
        CoeffTable.ColumnHeaders.Columns.Clear()
        CoeffTable.Rows.Clear()
        CoeffTable.Columns.Clear()

        ' CoeffTable gets one column per Idf entry and 5 rows.
        For X = 1 To Idf
            CoeffTable.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next X

        For X = 1 To 5
            CoeffTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next X

        SetupCoeffTable()

        PrecipTable.ItemsSource = Nothing
        PrecipTable.RowHeaders.Rows.Clear()
        PrecipTable.ColumnHeaders.Columns.Clear()
        PrecipTable.Rows.Clear()
        PrecipTable.Columns.Clear()

        ' PrecipTable has two more columns than the Idf-based tables: Idf + 2. With Idf = 6, that
        ' makes 8 columns.
        For X = 1 To Idf + 2
            PrecipTable.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next X

        ' Row positions come only from this sequence: 103 rows in all (indices 0 to 102), 14 of
        ' them GroupRow, the first GroupRow at index 1. Adding, removing or reordering a line here
        ' shifts the index of every later row, so anything that addresses PrecipTable rows by
        ' position has to change with it.
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        ' This is the first GroupRow, at index 1, and it heads rows 2 to 7. The next GroupRow is
        ' at index 8.
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)

        ' The counter runs from 21 to 30 only to add 10 plain rows. These land at indices 27 to 36
        ' under the GroupRow at index 26, so the counter values do not match row positions.
        For X = 21 To 30
            PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next X

        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        ' The GroupRow at index 71 heads the longest block, 20 plain rows from 72 to 91. The next
        ' GroupRow is at index 92.
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row)

        ' SetUpPrecipTable runs only after all 103 rows exist, so it can reach every position
        ' listed above.
        SetUpPrecipTable()
        ' Collapses every GroupRow, all 14 of them. The table opens showing only the section
        ' headers and row 0; the plain rows under each header stay hidden until that section is
        ' expanded.
        For Each grp As GroupRow In PrecipTable.Rows.OfType(Of GroupRow)()
            grp.IsCollapsed = True
        Next

        ' PlotIDF runs after every table has been rebuilt and filled.
        PlotIDF()

        ' The window title is the fixed prefix plus IdfFilename, and the chart title is taken from
        ' IDFChartTitle.
        Title = "Rainfall IDF Wizard - " + IdfFilename
        ChartTitle.Text = IDFChartTitle

        ' The storm table and year radio buttons are set up last, after StormIndex has been
        ' settled above.
        SetupStormTable()
        SetupYearRadButs()

    End Sub

End Class
