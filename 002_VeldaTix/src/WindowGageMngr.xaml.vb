Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class WindowIDF
    Inherits Window

    Public Sub SetUpPrecipTable()

        With PrecipTable.RowHeaders
            .Columns(0).Width = New GridLength(150)
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Right
        End With
        ' Column 0 is the Active column and columns 1 to IDF are return periods. Only columns 0 to
        ' 8 get header labels below.
        For X = 1 To IDF + 1
            PrecipTable.Columns(X - 1).Width = New GridLength(61)
            PrecipTable.Columns(X - 1).HorizontalAlignment = Windows.HorizontalAlignment.Center
        Next
        With PrecipTable
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Active"
            .ColumnHeaders(0, 1) = "1-yr"
            .ColumnHeaders(0, 2) = "2-yr"
            .ColumnHeaders(0, 3) = "3-yr"
            .ColumnHeaders(0, 4) = "5-yr"
            .ColumnHeaders(0, 5) = "10-yr"
            .ColumnHeaders(0, 6) = "25-yr"
            .ColumnHeaders(0, 7) = "50-yr"
            .ColumnHeaders(0, 8) = "100-yr"

            .RowHeaders(0, 0) = "Active"
            .RowHeaders(1, 0) = "SCS Storms"
            .RowHeaders(2, 0) = "Std. 6-hr"
            .RowHeaders(3, 0) = "Type I"
            .RowHeaders(4, 0) = "Type IA"
            .RowHeaders(5, 0) = "Type II"
            .RowHeaders(6, 0) = "Type II FL Mod"
            .RowHeaders(7, 0) = "Type III"
            .RowHeaders(8, 0) = "IDF-Based"
            .RowHeaders(9, 0) = "1-hr"
            .RowHeaders(10, 0) = "2-hr"
            .RowHeaders(11, 0) = "3-hr"
            .RowHeaders(12, 0) = "6-hr"
            .RowHeaders(13, 0) = "12-hr"
            .RowHeaders(14, 0) = "24-hr"
            .RowHeaders(15, 0) = "Huff Distribution"
            .RowHeaders(16, 0) = "1-hr"
            .RowHeaders(17, 0) = "2-hr"
            .RowHeaders(18, 0) = "3-hr"
            .RowHeaders(19, 0) = "6-hr"
            .RowHeaders(20, 0) = "Huff Distribution"
            .RowHeaders(21, 0) = "8-hr"
            .RowHeaders(22, 0) = "12-hr"
            .RowHeaders(23, 0) = "Huff Distribution"
            .RowHeaders(24, 0) = "18-hr"
            .RowHeaders(25, 0) = "24-hr"
            .RowHeaders(26, 0) = "Custom Storms"
            ' Same +6 offset as the custom data rows below. The grid needs at least NoStorms + 7
            ' rows.
            For X = 21 To NoStorms
                .RowHeaders(X + 6, 0) = DistName(X)
            Next
            ' Keeps the Active row (per-return-period flags from ActiveP) visible while scrolling.
            .FrozenRows = 1
        End With

        Select Case GoMetric
            Case False
                PrecipLabel.Content = "Note: Enter precipitation values in whole inches."
            Case True
                PrecipLabel.Content = "Note: Enter precipitation values in whole millimeters."
        End Select

        Me.PrecipTable.CellFactory = New MyCellFactory()

        ' Group header rows get their titles before the active-storm loop, which appends to them.
        PrecipTable(1, 0) = "SCS Dimensionless Storms"
        PrecipTable(8, 0) = "IDF-Based Synthetic Storms"
        PrecipTable(15, 0) = "1st Quartile (0 to 6hrs)"
        PrecipTable(20, 0) = "2nd Quartile (>6 to 12 hrs)"
        PrecipTable(23, 0) = "3rd Quartile (>12 to 24 hrs)"
        PrecipTable(26, 0) = "Custom Storm Distributions"


        'Markers for Grouped rows
        PrecipTable.Rows(1).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
        PrecipTable.Rows(8).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
        PrecipTable.Rows(15).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
        PrecipTable.Rows(20).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
        PrecipTable.Rows(23).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
        PrecipTable.Rows(26).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))

        Dim SR As Integer = 0 'SR = Storm Row in data Grid
        For X = 1 To NoStorms
            If ActiveStorm(X) = True Then
                ' For example, a 24-hour storm adds "24hr" after the storm name.
                Dim Mine As String = DistName(X) & " - " & Format(StmDur(X), "#0") & "hr"
                Select Case X
                    Case 1 To 6 ' SCS
                        SR = 1
                    Case 7 To 12 ' IDF
                        SR = 8
                    Case 13 To 16 ' Huff 1
                        SR = 15
                    Case 17 To 18 'Huff 2
                        SR = 20
                    Case 19 To 20 'Huff 3
                        SR = 23
                    Case Is > 20 ' Custom
                        SR = 26
                End Select
                ' Every active storm in a group appends its own note, so one header can list
                ' several storms.
                PrecipTable(SR, 0) = PrecipTable(SR, 0) & " (" & Mine & " is Active)"
                PrecipTable.Rows(SR).Background = Brushes.LightSkyBlue
            End If
        Next
        Dim Storms() As Integer = {1, 2, 3, 6, 12, 24}
        For X = 1 To IDF
            PrecipTable(0, X) = ActiveP(X)
            For Y = 2 To 7
                PrecipTable(Y, X) = Format(Precip(Y - 1, X), GetFormat(Precip(Y - 1, X)))
                ' Rows 2 to 7 hold storms 1 to 6. Each group below adds one more header row, so
                ' the row offset grows by one per group: rows 9-14 are storms 7-12, rows 16-19 are
                ' storms 13-16, rows 21-22 are storms 17-18, and rows 24-25 are storms 19-20.
                PrecipTable(Y, 0) = ActiveStorm(Y - 1) ' Needed so it activates BEFORE updating precip table
            Next
            ' Starts at -1 so the first increment points at Storms(0), the 1-hr duration for row
            ' 9.
            Dim z As Integer = -1
            For Y = 9 To 14
                z = z + 1
                ' IDF rows are not read from Precip. Intensity is looked up at the duration in
                ' minutes and multiplied by the hours to get a depth, so the 6-hr row uses
                ' Intensity(X, 360) * 6.
                Dim val As Single = Intensity(X, Storms(z) * 60) * Storms(z)
                PrecipTable(Y, X) = Format(val, GetFormat(val))
                PrecipTable(Y, 0) = ActiveStorm(Y - 2) ' done to active cell and resolves colors
            Next
            For Y = 16 To 19
                PrecipTable(Y, X) = Format(Precip(Y - 3, X), GetFormat(Precip(Y - 3, X)))
                PrecipTable(Y, 0) = ActiveStorm(Y - 3) ' Needed so it activates BEFORE updating precip table

            Next
            For Y = 21 To 22
                PrecipTable(Y, X) = Format(Precip(Y - 4, X), GetFormat(Precip(Y - 4, X)))
                PrecipTable(Y, 0) = ActiveStorm(Y - 4) ' Needed so it activates BEFORE updating precip table
            Next
            For Y = 24 To 25
                PrecipTable(Y, X) = Format(Precip(Y - 5, X), GetFormat(Precip(Y - 5, X)))

                PrecipTable(Y, 0) = ActiveStorm(Y - 5) ' Needed so it activates BEFORE updating precip table
            Next
            For Y = 21 To NoStorms
                ' Custom storms sit six rows below their storm number, so storm 21 lands on row
                ' 27, just under the "Custom Storms" header.
                PrecipTable(Y + 6, X) = Format(Precip(Y, X), GetFormat(Precip(Y, X)))
                PrecipTable(Y + 6, 0) = ActiveStorm(Y) ' Needed so it activates BEFORE updating precip table
            Next
        Next
        With PrecipTable
            ' Runs after the fixed 61-pixel widths so the last column stretches to fill the
            ' remaining width instead of being reset.
            .Columns(.Columns.Count - 1).MinWidth = 1
            .Columns(.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        End With
    End Sub

    Public Sub SetupStormTable()
        StormTable.ItemsSource = Nothing
        Me.StormTable.RowHeaders.Rows.Clear()
        Me.StormTable.ColumnHeaders.Columns.Clear()
        Me.StormTable.Rows.Clear()
        Me.StormTable.Columns.Clear()

        'Add First Columns
        StormTable.Columns.Add(New Column())
        StormTable.Columns.Add(New Column())
        StormTable.Rows.Add(New Row())

        'Column Widths
        With StormTable.RowHeaders
            .Columns(0).Width = New GridLength(30)
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Right
        End With
        'Row Heights
        StormTable.ColumnHeaders.Rows(0).Height = "40"

        'Column Label Alignments
        StormTable.ColumnHeaders.Columns(0).HeaderHorizontalAlignment = Windows.HorizontalAlignment.Center
        StormTable.ColumnHeaders.Columns(1).HeaderHorizontalAlignment = Windows.HorizontalAlignment.Center

        'Columns
        StormTable.Columns(0).Width = New GridLength(66)
        StormTable.Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
        StormTable.Columns(1).Width = New GridLength(76)
        StormTable.Columns(1).HorizontalAlignment = Windows.HorizontalAlignment.Center

        StormTable.ColumnHeaders(0, 0) = "Time" & vbCr & "(hrs)"
        ' FIndex 0 shows the storm as percentages. Any other index shows depths in UnitIn. btnCum
        ' picks cumulative (Pt) or incremental (Pr) values.
        If FIndex = 0 Then
            If btnCum.IsChecked = True Then
                StormTable.ColumnHeaders(0, 1) = "Cumulative" & vbCr & "Precip (%)"
            Else
                StormTable.ColumnHeaders(0, 1) = "Incremental" & vbCr & "Precip (%)"
            End If
        Else
            If btnCum.IsChecked = True Then
                StormTable.ColumnHeaders(0, 1) = "Cumulative" & vbCr & "Precip (" & UnitIn & ")"
            Else
                StormTable.ColumnHeaders(0, 1) = "Incremental" & vbCr & "Precip (" & UnitIn & ")"
            End If
        End If

        Dim Steps As Integer
        If StmDur(StormIndex) = 0 Then
            ' A storm duration of zero is treated as 24 hours. Steps is minutes divided by Dur,
            ' rounded to an Integer: 6 hr with Dur 5 gives 72 steps, and the loop writes 73 rows
            ' including time zero.
            Steps = (24 * 60) / Dur
        Else
            Steps = (StmDur(StormIndex) * 60) / Dur
        End If

        For X = 0 To Steps
            StormTable.Rows.Add(New Row())
            StormTable.RowHeaders(X, 0) = Format(X, "0")
            ' Time in hours of step X, so with Dur 5, step 3 shows 0.250.
            StormTable(X, 0) = Format(((Dur * X) / 60), "0.000")
            If btnCum.IsChecked = True Then
                StormTable(X, 1) = Format(Pt(StormIndex, X, FIndex), PrecipFormat)
            Else
                StormTable(X, 1) = Format(Pr(StormIndex, X, FIndex), PrecipFormat)
            End If
        Next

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

        Dim StormName As String
        Dim CurrentItem As TreeViewItem
        For X = 1 To NoStorms
            StormName = "Index" & Format(X, "00")
            ' Every storm from 1 to NoStorms needs a tree item named Index01, Index02 and so on.
            ' If FindName returns Nothing, the FontWeight line throws.
            CurrentItem = Me.FindName(StormName)
            If ActiveStorm(X) = True Then
                CurrentItem.FontWeight = FontWeights.Bold
            Else
                CurrentItem.FontWeight = FontWeights.Normal
            End If
        Next
        ' Expands each group that holds an active storm. Groups are never collapsed here.
        For X = 1 To NoStorms
            If ActiveStorm(X) = True Then
                Select Case X
                    Case 1 To 6
                        SCSStorms.IsExpanded = True
                    Case 7 To 12
                        IDFStorms.IsExpanded = True
                    Case 13 To 16
                        Huff1.IsExpanded = True
                    Case 17 To 18
                        Huff2.IsExpanded = True
                    Case 19 To 20
                        Huff3.IsExpanded = True
                    Case Is >= 21
                        Custom.IsExpanded = True
                End Select
            End If
        Next
        ' The distribution can only be edited for custom storms (index above 20), in the
        ' percentage view, with Year000 checked. The buttons below therefore always end up enabled
        ' in this branch.
        If FIndex = 0 And StormIndex > 20 And Year000.IsChecked Then
            btnStormApply.IsEnabled = Year000.IsChecked
            btnStormClear.IsEnabled = Year000.IsChecked
            btnStormImport.IsEnabled = Year000.IsChecked

            StormTable.Columns(0).IsReadOnly = True
            ' Row 0 is time zero and stays fixed, so the selection starts on the first editable
            ' step.
            StormTable.Rows(0).IsReadOnly = True
            StormTable.Columns(1).IsReadOnly = False

            StormTable.Select(1, 1)
            StormTable.ShowMarquee = True
        Else
            btnStormApply.IsEnabled = False
            btnStormClear.IsEnabled = False
            btnStormImport.IsEnabled = False

            StormTable.Columns(0).IsReadOnly = True
            StormTable.Columns(1).IsReadOnly = True
            StormTable.Rows(1).IsReadOnly = True
            StormTable.ShowMarquee = False
        End If
    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs) Handles btnNew.Click
        MainTab.SelectedIndex = 1
        FinishMe = False
        ' IDFDevMethod 1 to 5 restores the saved choice. Any other value leaves the options as
        ' they were.
        Select Case IDFDevMethod
            Case 1
                OptionMapData.IsChecked = True
                OptionHydro35.IsChecked = True
            Case 2
                OptionMapData.IsChecked = True
                OptionNOAA.IsChecked = True
            Case 3
                OptionExistingPts.IsChecked = True
            Case 4
                OptionCoeff.IsChecked = True
                OptionCoeffBDE.IsChecked = True
            Case 5
                OptionCoeff.IsChecked = True
                OptionCoeffPoly.IsChecked = True
        End Select
        ' Sub-options are only usable while their parent option is checked.
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    ''' <summary>
    ''' All three parent-option handlers re-sync both sets of sub-options, because choosing one
    ''' parent unchecks the others.
    ''' </summary>
    Private Sub OptionMapData_Click(sender As Object, e As RoutedEventArgs) Handles OptionMapData.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    Private Sub OptionCoeff_Click(sender As Object, e As RoutedEventArgs) Handles OptionCoeff.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    Private Sub OptionExistingPts_Click(sender As Object, e As RoutedEventArgs) Handles OptionExistingPts.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    Private Sub Btn1Next_Click(sender As Object, e As RoutedEventArgs) Handles Btn1Next.Click
        ' If map data is checked but neither source is chosen, the tab does not change.
        If OptionMapData.IsChecked = True Then
            If OptionHydro35.IsChecked = True Then
                MainTab.SelectedIndex = 2
            ElseIf OptionNOAA.IsChecked = True Then
                MainTab.SelectedIndex = 3
            End If
        ElseIf OptionExistingPts.IsChecked = True Then
            ' Table setup runs before the tab switch so the page opens with current data.
            SetupExistingTable()
            MainTab.SelectedIndex = 4
        ElseIf OptionCoeff.IsChecked = True Then
            SetupCoeffTable()
            MainTab.SelectedIndex = 5
        End If
    End Sub

    Private Sub Btn2Back_Click(sender As Object, e As RoutedEventArgs) Handles Btn2Back.Click
        MainTab.SelectedIndex = 1
    End Sub

End Class
