Imports System.Math
Imports System.Data.OleDb
Imports System.Data.DataSet
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class WindowIDF
    Inherits System.Windows.Window


    Public Sub ComputeWesternIDFCurves()

        Dim TempA As Single

        ' Hr1 and Hr3 come from row 0 and feed the 2-yr formula. Hr2 and Hr4 come from row 1 and
        ' feed the 100-yr formula.
        Hr1 = Val(NOAATable(0, 0))
        Hr2 = Val(NOAATable(1, 0))
        Hr3 = Val(NOAATable(0, 1))
        Hr4 = Val(NOAATable(1, 1))
        HrElev = Val(NOAATable(3, 0))
        HrState = StateRegionBox.SelectedItem

        ' Hr1 and Hr3 (and, for some regions, Hr4) are divisors in GetNOAA2Coeffs, so zero must
        ' not get past this check.
        If Hr1 <= 0 Or Hr2 <= 0 Or Hr3 <= 0 Or Hr4 <= 0 Then
            Msg = "Value(s) out of realistic range."
            MsgBox(Msg, vbExclamation, "Data Error")
            Exit Sub
        End If

        ' A blank entry or no selection has no trailing region digit, so Val returns 0.
        If Val(Right(HrState, 1)) = 0 Then  'Skip if no state has been selected
            Msg = "Please select a State"
            MsgBox(Msg, vbExclamation, "Data Error")
            Exit Sub
        End If

        ' These regions' formulas in GetNOAA2Coeffs have no elevation term. Keep both lists in
        ' step.
        Select Case HrState
            Case "Colorado-2", "Idaho-1", "Idaho-3",
                "Oregon-2", "Oregon-3", "Oregon-4", "Oregon-5",
                "Washington-2", "Washington-3", "Washington-4"
            Case Else
                If HrElev <= 0 Then
                    Msg = "Please enter Average Elevation."
                    MsgBox(Msg, vbExclamation, "Data Error")
                    Exit Sub
                End If
        End Select

        Min5(1) = 0
        Min15(1) = 0
        Min60(1) = 0
        Min5(3) = 0
        Min15(3) = 0
        Min60(3) = 0

        Array.Clear(Min30, 0, Idf)
        Array.Clear(Min5, 4, 4)
        Array.Clear(Min15, 4, 4)
        Array.Clear(Min60, 4, 4)

        Call GetNOAA2Coeffs(HrState)
        Min60(2) = Hour1Depth2Yr
        ' This spaces the 5- to 50-yr depths along a line from the 2-yr to the 100-yr depth, and
        ' 4.9 steps reach P100 exactly. With P2 = 1.0 and P100 = 2.96, TempA = 0.4 and the 10-yr
        ' depth is 1.0 + 2.15*0.4 = 1.86.
        TempA = (Hour1Depth100Yr - Hour1Depth2Yr) / 4.9
        Min60(4) = Min60(2) + 1.22 * TempA
        Min60(5) = Min60(2) + 2.15 * TempA
        Min60(6) = Min60(2) + 3.2 * TempA
        Min60(7) = Min60(2) + 4.1 * TempA
        Min60(8) = Hour1Depth100Yr

        ' Account for loss of accuracy in relationship for 5-min, 15-min, 30-min

        For X = 1 To 8
            Select Case X
                Case 2, 4 To 8
                    ' Each short duration is a fixed fraction of the 60-min depth, then scaled to
                    ' an hourly intensity. For example, P60 = 1.0 gives a 5-min intensity of
                    ' 0.29*12 = 3.48.
                    Min5(X) = Min60(X) * 0.29 * 12
                    Min30(X) = Min60(X) * 0.79 * 2
                    Min15(X) = Min60(X) * 0.57 * 4
            End Select
        Next X

        ComputeBDECoeffs()

    End Sub

    ''' <summary>
    ''' This sets Hour1Depth2Yr and Hour1Depth100Yr for the named region. A name not listed here
    ''' leaves the values from the previous call in place.
    ''' </summary>
    Public Sub GetNOAA2Coeffs(State As String)
        'This program gets the regional coefficients for NOAA Atlas 2
        Select Case State

            Case "Colorado-1", "Wyoming-3"
                Intercept2Yr = 0.218
                Slope2Yr = 0.709
                Offset2Yr = 0
                Intercept100Yr = 1.897
                Slope100Yr = 0.439
                Elevation100Yr = -0.008
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                ' The elevation term uses HrElev/100. An elevation of 7000 gives -0.008*70 =
                ' -0.56.
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4) + Elevation100Yr * (HrElev / 100)

            Case "Colorado-2"
                Intercept2Yr = -0.011
                Slope2Yr = 0.942
                Offset2Yr = 0
                Intercept100Yr = 0.494
                Slope100Yr = 0.755
                Elevation100Yr = 0
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4)

            Case "Colorado-3", "Wyoming-2", "Montana-2"
                Intercept2Yr = 0.019
                Slope2Yr = 0.711
                Offset2Yr = 0
                Intercept100Yr = 0.338
                Slope100Yr = 0.67
                Elevation100Yr = 0.001
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4) + Elevation100Yr * (HrElev / 100)

            Case "Colorado-4", "Wyoming-1", "Montana-1"
                Intercept2Yr = 0.028
                Slope2Yr = 0.89
                Offset2Yr = 0
                Intercept100Yr = 0.671
                Slope100Yr = 0.757
                Elevation100Yr = -0.003
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4) + Elevation100Yr * (HrElev / 100)

            Case "Idaho-1", "Oregon-2", "Washington-2"
                Intercept2Yr = 0.077
                Slope2Yr = 0.715
                Offset2Yr = 0
                Intercept100Yr = 0.187
                Slope100Yr = 0.833
                Elevation100Yr = 0
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3) - 0.00012944571359865337
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4)

            Case "Idaho-2", "Oregon-1", "Washington-1"
                Intercept2Yr = 0.019
                Slope2Yr = 0.711
                Offset2Yr = 0.001
                Intercept100Yr = 0.338
                Slope100Yr = 0.67
                Elevation100Yr = 0.001
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4) + Elevation100Yr * (HrElev / 100)

            Case "Idaho-3"
                Intercept2Yr = 0.005
                Slope2Yr = 0.852
                Offset2Yr = 0
                Intercept100Yr = 0.322
                Slope100Yr = 0.789
                Elevation100Yr = 0
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4)

            Case "Oregon-3", "Washington-3"
                Intercept2Yr = 0.157
                Slope2Yr = 0.513
                Offset2Yr = 0
                Intercept100Yr = 0.324
                Slope100Yr = 0.752
                Elevation100Yr = 0
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                ' Here the 100-yr depth scales the computed 2-yr depth by Hr2/Hr1 instead of using
                ' Hr4.
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hour1Depth2Yr * (Hr2 / Hr1)

            Case "Oregon-4"
                Intercept2Yr = 0.16
                Slope2Yr = 0.52
                Offset2Yr = 0
                Intercept100Yr = 0.177
                Slope100Yr = 0.965
                Elevation100Yr = 0
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hour1Depth2Yr * (Hr2 / Hr1)

            Case "Oregon-5", "Washington-4"
                Intercept2Yr = 0.005
                Slope2Yr = 0.852
                Offset2Yr = 0
                Intercept100Yr = 0.322
                Slope100Yr = 0.789
                Elevation100Yr = 0
                Hour1Depth2Yr = Intercept2Yr + Slope2Yr * Hr1 * (Hr1 / Hr3)
                Hour1Depth100Yr = Intercept100Yr + Slope100Yr * Hr2 * (Hr2 / Hr4)

        End Select

    End Sub


    ' Moved from WindowIDF.2.xaml.vb, which stays out of the build with its poorer copies.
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



    ' Moved from WindowGageMngr.xaml.vb, which stays out of the build with its poorer copies.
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

End Class
