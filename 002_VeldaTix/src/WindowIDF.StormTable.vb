' Rebuilds and refreshes the grids and storm menu of a rainfall window. SetupStormTable redraws a
' two-column time and precipitation table for the selected storm from the shared arrays StmDur, Pt
' and Pr, indexed by StormIndex and FIndex. It then syncs the storm tree's custom names, bold
' marks, expanded groups and editing buttons. The data-entry handlers move between MainTab pages
' and build the existing-points or coefficients table before showing it. SetupHydro35Table formats
' a 2x3 grid and fills it from Min5, Min15 and Min60.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid

Partial Public Class WindowIDF
    Inherits System.Windows.Window

#Region " Storm Table "
    ''' <summary>
    ''' Creates the Storm Table FlexGrid based on the current design storm.
    ''' </summary>
    Public Sub SetupStormTable()

        'Declare variables
        Dim LastPoint As Integer

        ' Binding is cleared and every header, row and column is removed, so the grid is built by
        ' hand from scratch on each call.
        With StormTable
            'Turn off binding
            .ItemsSource = Nothing
            'Clear grid (skipped when changing storm in storm menu)
            .RowHeaders.Rows.Clear()
            .ColumnHeaders.Columns.Clear()
            .Rows.Clear()
            .Columns.Clear()
            'Reconstruct grid
            .Columns.Add(New Column())
            .Columns.Add(New Column())
            ' The grid starts with one row, and each loop pass below adds another, so the row
            ' written at X already exists.
            .Rows.Add(New Row())
            'Format column and row headers
            With .RowHeaders
                .Columns(0).Width = New GridLength(30)
                .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
            End With
            ' The 40-unit header height fits the two-line titles that are split with vbCr.
            .ColumnHeaders.Rows(0).Height = "40"
            .ColumnHeaders.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders.Columns(1).HeaderHorizontalAlignment = HorizontalAlignment.Center
            'Format columns
            .Columns(0).Width = New GridLength(60)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(1).Width = New GridLength(82)
            .Columns(1).HorizontalAlignment = HorizontalAlignment.Center

            'Determine if storm time should be in minutes or hours
            If StmDur(StormIndex) > 6 Then
                .ColumnHeaders(0, 0) = "Time" & vbCr & "(hrs)"
            Else
                .ColumnHeaders(0, 0) = "Time" & vbCr & "(min)"
            End If

            'Create header for precipitation column (SCS storm has different header titles)
            If FIndex = 0 Then
                'SCS storm
                If btnCum.IsChecked = True Then
                    .ColumnHeaders(0, 1) = "Cum Precip" & vbCr & "(Ratio)"
                Else
                    .ColumnHeaders(0, 1) = "Incr Precip" & vbCr & "(Ratio)"
                End If
            Else
                'Other analyses
                If btnCum.IsChecked = True Then
                    .ColumnHeaders(0, 1) = "Cumulative" & vbCr & "Precip (" & UnitIn & ")"
                Else
                    .ColumnHeaders(0, 1) = "Incremental" & vbCr & "Precip (" & UnitIn & ")"
                End If
            End If

            'Determine when the storm reaches zero
            If StmDur(StormIndex) = 0 Then
                LastPoint = CInt(1440 / Dur)
            Else
                LastPoint = CInt((StmDur(StormIndex) * 60) / Dur)
                If LastPoint > Pts Then LastPoint = Pts
            End If

            'Fill grid
            For X = 0 To LastPoint
                .Rows.Add(New Row())
                .RowHeaders(X, 0) = Format(X, "0")
                If StmDur(StormIndex) > 6 Then
                    .Item(X, 0) = Format((Dur * X) / 60, "0.000")
                Else
                    .Item(X, 0) = Format((Dur * X), "0")
                End If
                ' The cumulative view reads Pt and the incremental view reads Pr. Both are indexed
                ' by storm, point and FIndex.
                If btnCum.IsChecked = True Then
                    .Item(X, 1) = Format(Pt(StormIndex, X, FIndex), PrecipFormat)
                Else
                    .Item(X, 1) = Format(Pr(StormIndex, X, FIndex), PrecipFormat)
                End If
            Next

        End With

        'Update tree with storm names
        Index21.Header = DistName(21)
        Index22.Header = DistName(22)
        Index23.Header = DistName(23)
        Index24.Header = DistName(24)
        Index25.Header = DistName(25)
        Index26.Header = DistName(26)
        Index27.Header = DistName(27)
        Index28.Header = DistName(28)
        Index29.Header = DistName(29)
        Index30.Header = DistName(30)

        'Initialize list of active storms
        For X = 1 To NoStorms
            Dim S As String = "Index" & Format(X, "00")
            Dim L As TreeViewItem = DirectCast(Me.FindName(S), TreeViewItem)
            If ActiveStorm(X) = True Then
                L.FontWeight = FontWeights.Bold
            Else
                L.FontWeight = FontWeights.Normal
            End If
        Next

        'Expand active storm categories in the Storm menu
        For X = 1 To NoStorms
            If ActiveStorm(X) = True Then
                Select Case X
                    Case 1 To 6 : SCSStorms.IsExpanded = True
                    Case 7 To 12 : IDFStorms.IsExpanded = True
                    Case 13 To 16 : Huff1.IsExpanded = True
                    Case 17 To 18 : Huff2.IsExpanded = True
                    Case 19 To 20 : Huff3.IsExpanded = True
                    Case 21 To 30 : Custom.IsExpanded = True
                    Case 31 To 37 : Indianapolis.IsExpanded = True
                    Case 38 To 44 : Evansville.IsExpanded = True
                    Case 45 To 51 : FortWayne.IsExpanded = True
                    Case 52 To 58 : SouthBend.IsExpanded = True
                    Case 59 : NJDEPStorm.IsExpanded = True
                    Case 60 To 79 : NRCSStorms.IsExpanded = True
                    Case 80 To 86 : FDOTStorms.IsExpanded = True
                    Case 87 To 88 : AustinStorms.IsExpanded = True
                End Select
            End If
        Next

        'Allow editing of custom storms
        If FIndex = 0 And (StormIndex >= 21 And StormIndex <= 30) = True And Year000.IsChecked Then
            'Enable and disable associated buttons
            btnStormApply.IsEnabled = Year000.IsChecked
            btnStormClear.IsEnabled = Year000.IsChecked
            btnStormImport.IsEnabled = Year000.IsChecked
            'Allow cumulative ratio column to be editable
            StormTable.Columns(0).IsReadOnly = True
            StormTable.Rows(0).IsReadOnly = True
            StormTable.Columns(1).IsReadOnly = False
            StormTable.Select(1, 1)
            StormTable.ShowMarquee = True
        Else
            'Disable all associated buttons
            btnStormApply.IsEnabled = False
            btnStormClear.IsEnabled = False
            btnStormImport.IsEnabled = False
            'Disable editing
            StormTable.Columns(0).IsReadOnly = True
            StormTable.Columns(1).IsReadOnly = True
            StormTable.Rows(1).IsReadOnly = True
            StormTable.ShowMarquee = False
        End If

        'Hide these storms when duration equals 1
        If Dur = 1 Then
            Index85.Visibility = Visibility.Hidden
            Index86.Visibility = Visibility.Hidden
        Else
            Index85.Visibility = Visibility.Visible
            Index86.Visibility = Visibility.Visible
        End If

    End Sub
#End Region

#Region " Data Entry Tab "


    ''' <summary>
    ''' The map-data choice jumps straight to the Hydro 35 or NOAA page. The other choices build
    ''' their table before the tab switch, so the page opens on a filled grid. If no matching option
    ''' is checked, the tab does not change.
    ''' </summary>
    Private Sub Btn1Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn1Next.Click
        'Radio buttons that lead to pages that require additional entry of rainfall depths
        If OptionMapData.IsChecked = True Then
            If OptionHydro35.IsChecked = True Then
                MainTab.SelectedIndex = 2 'Hydro 35
            ElseIf OptionNOAA.IsChecked = True Then
                MainTab.SelectedIndex = 3 'NOAA Atlas 2
            End If
        Else
            If OptionExistingPts.IsChecked = True Then
                Call SetupExistingTable() 'Existing points
                MainTab.SelectedIndex = 4 'Existing points
            ElseIf OptionCoeff.IsChecked = True Then
                Call SetupCoeffTable() 'Coefficients
                MainTab.SelectedIndex = 5 'Coefficients
            End If
        End If
    End Sub

    Private Sub Btn2Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Back.Click
        'Return to main radio button menu
        MainTab.SelectedIndex = 1
    End Sub
#End Region

#Region " Hydro 35 "
    ''' <summary>
    ''' Creates and formats the Hydro-35 data table. Default units are mm/hr.
    ''' </summary>
    Public Sub SetupHydro35Table()

        'Format column and row headers
        With Hydro35Table.RowHeaders
            ' The row headers are widened to 100 to fit labels such as "100-year" plus the unit.
            .Columns(0).Width = New GridLength(100)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        ' X runs from 1 to 3 but addresses columns 0 to 2.
        For X = 1 To 3
            Hydro35Table.Columns(X - 1).Width = New GridLength(80)
            Hydro35Table.Columns(X - 1).HorizontalAlignment = HorizontalAlignment.Center
        Next
        With Hydro35Table
            .ColumnHeaders.Rows(0).Height = "35"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center

            .ColumnHeaders(0, 0) = "5-min"
            .ColumnHeaders(0, 1) = "15-min"
            .ColumnHeaders(0, 2) = "60-min"
            ' Row header labels include UnitIn, so they follow the current unit setting.
            .RowHeaders(0, 0) = "2-year (" & UnitIn & ")"
            .RowHeaders(1, 0) = "100-year (" & UnitIn & ")"
        End With
        Hydro35Table.Rows(0).Height = "28"
        Hydro35Table.Rows(1).Height = "28"

        'Fill grid with existing values
        Hydro35Table.Item(0, 0) = Format(Min5(2), GetFormat(Min5(2)))
        Hydro35Table.Item(0, 1) = Format(Min15(2), GetFormat(Min15(2)))
        Hydro35Table.Item(0, 2) = Format(Min60(2), GetFormat(Min60(2)))
        Hydro35Table.Item(1, 0) = Format(Min5(8), GetFormat(Min5(8)))
        Hydro35Table.Item(1, 1) = Format(Min15(8), GetFormat(Min15(8)))
        Hydro35Table.Item(1, 2) = Format(Min60(8), GetFormat(Min60(8)))

        ' The note repeats UnitIn so the label matches the row headers.
        Hydro35Label3.Content = "Note: Enter rainfall amounts in total " & UnitIn & "."

    End Sub

    ''' <summary>
    ''' Goes back to the option page at tab index 1.
    ''' </summary>
    Private Sub Btn3Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn3Back.Click
        'Return to main radio button menu
        MainTab.SelectedIndex = 1
    End Sub
#End Region

#Region " NOAA Atlas 2 "


#End Region

End Class
