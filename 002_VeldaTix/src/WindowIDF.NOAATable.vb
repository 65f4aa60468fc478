' Sets up the NOAA rainfall grid and the navigation for its Back button. SetupNOAATable sizes and
' labels the grid, fills it with the shared Hr1–Hr4, HrElev and HrState values, and places a
' state-region combo box inside the grid. Btn4Back_Click picks which earlier tab of MainTab to
' return to, based on the data-source option buttons.
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Math
Imports System

Partial Public Class WindowIDF
    Inherits System.Windows.Window


    ''' <summary>
    ''' Needs a grid with at least two data columns and four rows. Cells are indexed as (row,
    ''' column), so row 0 is 2-year, row 1 is 100-year, column 0 is 6-hour and column 1 is 24-hour.
    ''' </summary>
    Public Sub SetupNOAATable()
        'Column widths
        With NOAATable.RowHeaders
            .Columns(0).Width = New GridLength(102)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        ' X runs 1 to 2, so this sizes columns 0 and 1.
        For X = 1 To 2
            NOAATable.Columns(X - 1).Width = New GridLength(79)
        Next
        With NOAATable
            'Column Headers
            .ColumnHeaders.Rows(0).Height = "35"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "6-hour"
            .ColumnHeaders(0, 1) = "24-hour"
            'Row Headers
            .RowHeaders(0, 0) = "2-year (" & UnitIn & ")"
            .RowHeaders(1, 0) = "100-year (" & UnitIn & ")"
            .RowHeaders(3, 0) = "Ave. elevation (" & UnitFeet & ")"
            ' Row 2 holds the combo box, not a number, so it gets a text header with no unit.
            .RowHeaders(2, 0) = "State-Region"
        End With
        'Row heights and alignment
        NOAATable.Rows(0).Height = "28"
        NOAATable.Rows(1).Height = "28"
        NOAATable.Rows(2).Height = "28"
        NOAATable.Rows(3).Height = "28"
        NOAATable.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        NOAATable.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        NOAATable.Rows(2).HorizontalAlignment = HorizontalAlignment.Center
        NOAATable.Rows(3).HorizontalAlignment = HorizontalAlignment.Left
        'State-Region selection
        StateRegionBox.SelectedIndex = 0
        StateRegionBox.Margin = New Thickness(0, 3, 0, 3)
        StateRegionBox.Items.Add("Please choose...")
        StateRegionBox.Items.Add("Colorado-1")
        StateRegionBox.Items.Add("Colorado-2")
        StateRegionBox.Items.Add("Colorado-3")
        StateRegionBox.Items.Add("Colorado-4")
        StateRegionBox.Items.Add("Wyoming-1")
        StateRegionBox.Items.Add("Wyoming-2")
        StateRegionBox.Items.Add("Wyoming-3")
        StateRegionBox.Items.Add("Montana-1")
        StateRegionBox.Items.Add("Montana-2")
        StateRegionBox.Items.Add("Montana-3")
        StateRegionBox.Items.Add("Montana-4")
        StateRegionBox.Items.Add("Idaho-1")
        StateRegionBox.Items.Add("Idaho-2")
        StateRegionBox.Items.Add("Idaho-3")
        StateRegionBox.Items.Add("Oregon-1")
        StateRegionBox.Items.Add("Oregon-2")
        StateRegionBox.Items.Add("Oregon-3")
        StateRegionBox.Items.Add("Oregon-4")
        StateRegionBox.Items.Add("Oregon-5")
        StateRegionBox.Items.Add("Washington-1")
        StateRegionBox.Items.Add("Washington-2")
        StateRegionBox.Items.Add("Washington-3")
        StateRegionBox.Items.Add("Washington-4")
        ToolTipService.SetToolTip(StateRegionBox, "Select State and Region. See NOAA Atlas 2.")
        ' The same combo box object goes into both cells of row 2, so the two cells hold equal
        ' content and merging can show it as one cell across both durations.
        NOAATable(2, 0) = StateRegionBox
        NOAATable(2, 1) = StateRegionBox
        NOAATable.Rows(2).AllowMerging = True
        NOAATable.CellFactory = New MyCellFactory()
        'Input data
        NOAATable(0, 0) = Format(Hr1, GetFormat(Hr1))
        NOAATable(1, 0) = Format(Hr2, GetFormat(Hr2))
        NOAATable(0, 1) = Format(Hr3, GetFormat(Hr3))
        NOAATable(1, 1) = Format(Hr4, GetFormat(Hr4))
        ' Elevation does not depend on duration, so the same text goes into both columns and row 3
        ' is set to merge them.
        NOAATable(3, 0) = Format(HrElev, GetFormat(HrElev))
        NOAATable(3, 1) = Format(HrElev, GetFormat(HrElev))
        NOAATable.Rows(3).AllowMerging = True
        ' HrState is looked up in the list, so "Wyoming-1" selects item 5. A blank or unlisted
        ' HrState gives -1, which selects "Please choose...".
        StateRegionBox.SelectedIndex = Math.Max(0, StateRegionBox.Items.IndexOf(HrState))
        NOAALabel3.Content = "Note: Enter rainfall amounts in whole " & UnitIn & "."
    End Sub

    ''' <summary>
    ''' Map data returns to tab 2 for Hydro35 or tab 3 for NOAA, and existing points returns to tab
    ''' 1. If none of these options is checked, the tab stays as it is.
    ''' </summary>
    Private Sub Btn4Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Back.Click
        If OptionMapData.IsChecked = True Then
            If OptionHydro35.IsChecked = True Then
                MainTab.SelectedIndex = 2
            ElseIf OptionNOAA.IsChecked = True Then
                MainTab.SelectedIndex = 3
            End If
        ElseIf OptionExistingPts.IsChecked = True Then
            MainTab.SelectedIndex = 1
        End If
    End Sub


End Class
