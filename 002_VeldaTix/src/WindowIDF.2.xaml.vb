Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Math
Imports System

Partial Public Class WindowIDF
    Inherits System.Windows.Window

    Private Property StateRegionBox As ComboBox

    Public Sub SetupHydro35Table()
        'Column widths
        With Hydro35Table.RowHeaders
            .Columns(0).Width = New GridLength(100)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        ' Grid columns are zero-based, so X - 1 maps the three durations to columns 0 to 2.
        For X = 1 To 3
            Hydro35Table.Columns(X - 1).Width = New GridLength(80)
            Hydro35Table.Columns(X - 1).HorizontalAlignment = HorizontalAlignment.Center
        Next
        With Hydro35Table
            'Column Headers
            .ColumnHeaders.Rows(0).Height = "35"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "5-min"
            .ColumnHeaders(0, 1) = "15-min"
            .ColumnHeaders(0, 2) = "60-min"
            'Row Headers
            .RowHeaders(0, 0) = "2-year (" & UnitIn & ")"
            .RowHeaders(1, 0) = "100-year (" & UnitIn & ")"
        End With
        Hydro35Table.Rows(0).Height = "28"
        Hydro35Table.Rows(1).Height = "28"
        'Input data
        Hydro35Table(0, 0) = Format(Min5(2), GetFormat(Min5(2)))
        Hydro35Table(0, 1) = Format(Min15(2), GetFormat(Min15(2)))
        Hydro35Table(0, 2) = Format(Min60(2), GetFormat(Min60(2)))
        Hydro35Table(1, 0) = Format(Min5(8), GetFormat(Min5(8)))
        Hydro35Table(1, 1) = Format(Min15(8), GetFormat(Min15(8)))
        Hydro35Table(1, 2) = Format(Min60(8), GetFormat(Min60(8)))
        Hydro35Label3.Content = "Note: Enter rainfall amounts in whole " & UnitIn & "."
    End Sub

    Private Sub Btn3Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Back.Click
        MainTab.SelectedIndex = 1
    End Sub

    Public Sub SetupNOAATable()
        'Column widths
        With NOAATable.RowHeaders
            .Columns(0).Width = New GridLength(102)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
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
            ' The row headers are set out of order, but the indexes match the rows filled below.
            ' Row 2 holds the state-region box and row 3 holds elevation.
            .RowHeaders(3, 0) = "Ave. elevation (" & UnitFeet & ")"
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
        ' The same ComboBox goes into both cells of row 2. With AllowMerging on, the grid merges
        ' adjacent cells of equal content, so the box spans both columns.
        NOAATable(2, 0) = StateRegionBox
        NOAATable(2, 1) = StateRegionBox
        NOAATable.Rows(2).AllowMerging = True
        NOAATable.CellFactory = New MyCellFactory()
        'Input data
        NOAATable(0, 0) = Format(Hr1, GetFormat(Hr1))
        NOAATable(1, 0) = Format(Hr2, GetFormat(Hr2))
        NOAATable(0, 1) = Format(Hr3, GetFormat(Hr3))
        NOAATable(1, 1) = Format(Hr4, GetFormat(Hr4))
        ' Elevation is written to both columns for the same reason. The merged row 3 then shows
        ' one value across the table.
        NOAATable(3, 0) = Format(HrElev, GetFormat(HrElev))
        NOAATable(3, 1) = Format(HrElev, GetFormat(HrElev))
        NOAATable.Rows(3).AllowMerging = True
        ' The last character of HrState is read as the list index, so "Colorado-3" selects item 3.
        ' A non-digit last character gives Val 0, which selects "Please choose...". Only one digit
        ' is read.
        StateRegionBox.SelectedIndex = CInt(Val(Right(HrState, 1)))
        NOAALabel3.Content = "Note: Enter rainfall amounts in whole " & UnitIn & "."
    End Sub

    Private Sub Btn4Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Back.Click
        ' Back returns to the tab that supplied the data: tab 2 for Hydro-35, tab 3 for NOAA, and
        ' tab 1 for existing points. If map data is checked with neither sub-option, the tab does
        ' not change.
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

    Public Sub SetupIDFTable()
        Dim I As Integer, N As Integer, F As Single
        With IDFTable
            'Column widths
            .RowHeaders.Columns(0).Width = New GridLength(123)
            .RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right
            'Widths of curve columns.
            For X = 1 To Idf
                .Columns(X - 1).Width = New GridLength(70)
                .Columns(X - 1).HorizontalAlignment = HorizontalAlignment.Center
            Next
            'Column Headers
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = "25-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = "100-yr"
            'Row Headers
            .RowHeaders(0, 0) = "Correction Factor, Cf"
            'Set row headers for duration values.
            For X = 1 To 24
                .RowHeaders(X, 0) = (X * 5).ToString & "-min"
            Next
            ' Rows 0 to 24 cover the Cf row plus the 24 duration rows.
            For X = 0 To 24
                .Rows(X).Height = "26"
            Next
            'Input data
            For X = 1 To Idf
                ' Cf always shows two decimals, while intensities use GetFormat for their
                ' magnitude.
                IDFTable(0, X - 1) = Format(Cf(X), "0.00")
                N = 0
                ' N counts rows 1 to 24 as Y steps 5 to 120 minutes, so row N holds Y = 5 * N
                ' minutes. For example, Y = 60 lands in row 12. This matches the row headers set
                ' above, and row 0 stays reserved for Cf.
                For Y = 5 To 120 Step 5
                    N = N + 1
                    F = Intensity(X, Y)
                    IDFTable(N, X - 1) = Format(F, GetFormat(F))
                Next
            Next
            ' Any other IdfType leaves TableLabel unchanged.
            Select Case IdfType
                Case "FHA"
                    TableLabel.Content = "I = B/(Tc + D) ^ E"
                Case "Poly"
                    TableLabel.Content = "I = A + BX + CX^2 + DX^3"
            End Select
            SmallTableLabel.Content = "Note: Rainfall intensities in " & UnitIn & "/hr."
        End With
    End Sub

    Public Sub SetupExistingTable()
        With ExistingIDFTable
            ' Column widths
            .RowHeaders.Columns(0).Width = New GridLength(96)
            .RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right
            ' Widths of curve columns.
            For X = 1 To Idf
                .Columns(X - 1).Width = New GridLength(70)
                .Columns(X - 1).HorizontalAlignment = HorizontalAlignment.Center
            Next
            'Column Headers
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = "25-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = "100-yr"
            ' Row Headers
            .RowHeaders(0, 0) = "5-min"
            .RowHeaders(1, 0) = "15-min"
            .RowHeaders(2, 0) = "30-min"
            .RowHeaders(3, 0) = "60-min"
            ' Set row heights.
            For X = 0 To 3
                .Rows(X).Height = "26"
            Next
            ' Input computed 5, 15, 30, and 60-min intensity values.
            For X = 1 To Idf
                .Item(0, X - 1) = Format(Intensity(X, 5), GetFormat(Intensity(X, 5)))
                .Item(1, X - 1) = Format(Intensity(X, 15), GetFormat(Intensity(X, 15)))
                .Item(2, X - 1) = Format(Intensity(X, 30), GetFormat(Intensity(X, 30)))
                .Item(3, X - 1) = Format(Intensity(X, 60), GetFormat(Intensity(X, 60)))
            Next
            ' The grid is editable, with Clear and the marquee enabled, only when existing curve
            ' points are the source. Map-data sources show computed values read-only.
            If OptionExistingPts.IsChecked = True Then
                ExistingLabel.Content = "Enter Intensities from Existing IDF Curves or NOAA Atlas 14"
                ExistingIDFLabel.Content = "Note: Enter rainfall intensities in " & UnitIn & "/hr."
                .IsReadOnly = False
                Btn4Clear.IsEnabled = True
                .ShowMarquee = True
            Else
                .IsReadOnly = True
                Btn4Clear.IsEnabled = False
                .ShowMarquee = False
                ExistingIDFLabel.Content = "Note: Rainfall intensities in " & UnitIn & "/hr."
                If OptionHydro35.IsChecked = True Then
                    ExistingLabel.Content = "Computed Intermediate Intensity Values"
                ElseIf OptionNOAA.IsChecked = True Then
                    ExistingLabel.Content = "Computed Intermediate Intensity Values"
                End If
            End If
            ' Apply always starts disabled after this setup, whatever the source option.
            Btn4Apply.IsEnabled = False
        End With
    End Sub


End Class
