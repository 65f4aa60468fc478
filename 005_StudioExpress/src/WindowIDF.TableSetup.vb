' Lays out and fills four FlexGrid tables on the IDF window from shared values: NOAA rainfall
' depths with a state-region picker, the computed intensity grid, a short grid of existing-curve
' intensities and an equation coefficient grid. Each Setup routine follows the same order: size
' the row-header column, size the data columns, write header text and row heights, write values
' formatted with GetFormat or fixed masks, then set labels and buttons from the option radio
' buttons. The shared arrays are indexed from 1 by return period, so grid column SharedIndex - 1
' holds period SharedIndex. A Back handler picks the input tab that matches the chosen data
' source.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls


Partial Public Class WindowIDF
    Inherits System.Windows.Window

    ''' <summary>
    ''' Builds a 2-column by 4-row grid: columns are 6-hour and 24-hour depths, rows 0 and 1 are the
    ''' 2-year and 100-year depths, row 2 holds the state-region picker, and row 3 holds average
    ''' elevation.
    ''' </summary>
    Public Sub SetupNOAATable()

        Dim sp As GridPanel



        '--setup row and column headers
        sp = NOAATable.RowHeaders
        ' Widens the row-header column so labels such as "Ave. elevation (...)" fit, and
        ' right-aligns them against the data.
        sp.Columns(0).Width = 102
        sp.Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Right

        ' Only two data columns exist here, so the loop is fixed at 2 rather than tied to Idf.
        For SharedIndex = 1 To 2
            NOAATable.Columns(SharedIndex - 1).Width = 79
        Next

        With NOAATable
            .ColumnHeaders.Rows(0).Height = "35"
            .ColumnHeaders.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "6-hour"
            .ColumnHeaders(0, 1) = "24-hour"

            .RowHeaders(0, 0) = "2-year (" & UnitIn & ")"
            .RowHeaders(1, 0) = "100-year (" & UnitIn & ")"
            ' Headers are written out of order, but they match the data rows filled below:
            ' elevation is row 3 and the picker is row 2.
            .RowHeaders(3, 0) = "Ave. elevation (" & UnitFeet & ")"
            .RowHeaders(2, 0) = "State-Region"
        End With


        'use oject box for State-Region choices
        NOAATable.Rows(0).Height = "28"
        NOAATable.Rows(1).Height = "28"
        NOAATable.Rows(2).Height = "28"
        NOAATable.Rows(3).Height = "28"

        NOAATable.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
        NOAATable.Rows(1).HorizontalAlignment = Windows.HorizontalAlignment.Center
        NOAATable.Rows(2).HorizontalAlignment = Windows.HorizontalAlignment.Center
        NOAATable.Rows(3).HorizontalAlignment = Windows.HorizontalAlignment.Left


        'States and Regions from NOAA Atlas
        StateCombo.SelectedIndex = 0
        StateCombo.Margin = New Thickness(0, 3, 0, 3)
        ' Index 0 is the placeholder entry. The selection made later relies on this: a stored
        ' state that is not found falls back to index 0.
        StateCombo.Items.Add("Please choose...")
        StateCombo.Items.Add("Colorado-1")
        StateCombo.Items.Add("Colorado-2")
        StateCombo.Items.Add("Colorado-3")
        StateCombo.Items.Add("Colorado-4")
        StateCombo.Items.Add("Wyoming-1")
        StateCombo.Items.Add("Wyoming-2")
        StateCombo.Items.Add("Wyoming-3")
        StateCombo.Items.Add("Montana-1")
        StateCombo.Items.Add("Montana-2")
        StateCombo.Items.Add("Montana-3")
        StateCombo.Items.Add("Montana-4")
        StateCombo.Items.Add("Idaho-1")
        StateCombo.Items.Add("Idaho-2")
        StateCombo.Items.Add("Idaho-3")
        StateCombo.Items.Add("Oregon-1")
        StateCombo.Items.Add("Oregon-2")
        StateCombo.Items.Add("Oregon-3")
        StateCombo.Items.Add("Oregon-4")
        StateCombo.Items.Add("Oregon-5")
        StateCombo.Items.Add("Washington-1")
        StateCombo.Items.Add("Washington-2")
        StateCombo.Items.Add("Washington-3")
        StateCombo.Items.Add("Washington-4")

        'set toop tip
        ToolTipService.SetToolTip(StateCombo, "Select State and Region. See NOAA Atlas 2.")

        ' Both cells hold the same control instance, so once row 2 allows merging they show as one
        ' picker spanning both columns.
        NOAATable(2, 0) = StateCombo
        NOAATable(2, 1) = StateCombo

        'allow merging (otherwise if state and region have a selection
        'and the other does not, it's not merged
        NOAATable.Rows(2).AllowMerging = True

        'allow for all types of data to be entered
        NOAATable.CellFactory = New MyCellFactory

        'populate the table
        NOAATable(0, 0) = Format(HourlyRain1, GetFormat(HourlyRain1))
        ' The values map as follows: HourlyRain1 is the 6-hour 2-year depth, HourlyRain2 the
        ' 6-hour 100-year, HourlyRain3 the 24-hour 2-year, and HourlyRain4 the 24-hour 100-year.
        NOAATable(1, 0) = Format(HourlyRain2, GetFormat(HourlyRain2))
        NOAATable(0, 1) = Format(HourlyRain3, GetFormat(HourlyRain3))
        NOAATable(1, 1) = Format(HourlyRain4, GetFormat(HourlyRain4))
        ' The same elevation goes into both cells so that their contents are equal, which lets row
        ' 3 merge into one cell.
        NOAATable(3, 0) = Format(HrElev, GetFormat(HrElev))
        NOAATable(3, 1) = Format(HrElev, GetFormat(HrElev))

        'merge Ave. elevation so data only has to be entered for one cell
        NOAATable.Rows(3).AllowMerging = True

        ' HrState holds the chosen entry's text, such as "Oregon-3". A text not in the list (none
        ' chosen yet) selects the "Please choose..." entry.
        StateCombo.SelectedIndex = Math.Max(StateCombo.Items.IndexOf(HrState), 0)

        NOAALabel3.Content = "Note: Enter rainfall amounts in total " & UnitIn & "."

    End Sub

    ''' <summary>
    ''' Returns to the tab that gathered the input. Map data uses tab 2 for Hydro35 and tab 3 for
    ''' NOAA, while existing points uses tab 1. If no option matches, the current tab stays
    ''' selected.
    ''' </summary>
    Private Sub Btn4Back_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Btn4Back.Click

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

    ''' <summary>
    ''' Builds the full intensity grid. Row 0 holds correction factors, and rows 1 to 24 hold
    ''' durations from 5 to 120 minutes in 5-minute steps, with one column per return period.
    ''' </summary>
    Public Sub SetupIDFTable()

        Dim cnt As Integer
        Dim i As Single, sp As GridPanel

        sp = IDFTable.RowHeaders
        sp.Columns(0).Width = 123
        sp.Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Right

        'set column widths and center column items
        For SharedIndex = 1 To Idf
            IDFTable.Columns(SharedIndex - 1).Width = 70
            IDFTable.Columns(SharedIndex - 1).HorizontalAlignment = Windows.HorizontalAlignment.Center
        Next

        'set the rows and column headers for the table (easier to do it this way). See COM help.
        With IDFTable
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center

            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = "25-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = "100-yr"

            .RowHeaders(0, 0) = "Correction Factor, Cf"

            ' Row n is labelled n*5 minutes. For example, SharedIndex 3 gives "15-min", which
            ' matches the data row that cnt reaches below.
            For SharedIndex = 1 To 24
                .RowHeaders(SharedIndex, 0) = (SharedIndex * 5).ToString & "-min"
            Next
        End With


        'loop and set heights of all rows
        For SharedIndex = 0 To 24
            ' There are 25 rows: the correction-factor row plus 24 duration rows.
            IDFTable.Rows(SharedIndex).Height = "26"
        Next

        'populate table with data
        For SharedIndex = 1 To Idf

            ' Scale factors always use two decimals, unlike intensities, which take their format
            ' from GetFormat.
            IDFTable(0, SharedIndex - 1) = Format(IdfScaleFactors(SharedIndex), "0.00")
            cnt = 0
            ' cnt turns the minute value into a grid row. For example, SecondaryIndex 35 gives cnt
            ' 7, and row header 7 reads "35-min". Intensity is indexed directly by minutes, not by
            ' row.
            For SecondaryIndex = 5 To 120 Step 5
                cnt = cnt + 1
                i = Intensity(SharedIndex, SecondaryIndex)
                IDFTable(cnt, SharedIndex - 1) = Format(i, GetFormat(i))
            Next

        Next

        ' Shows the equation form that matches IdfType. Any other value leaves the label text as
        ' it was.
        Select Case IdfType
            Case "FHA"
                TableLabel.Content = "I = B/(Tc + D) ^ E"
            Case "Poly"
                TableLabel.Content = "I = A + BX + CX^2 + DX^3"
        End Select

        SmallTableLabel.Content = "Note: Rainfall intensities in " & UnitIn & "/hr."

    End Sub

    ''' <summary>
    ''' Fills a 4-row grid with intensities at 5, 15, 30 and 60 minutes for each return period. The
    ''' grid is editable only when the user supplies existing points.
    ''' </summary>
    Public Sub SetupExistingTable()

        Dim sp As GridPanel

        sp = ExistingIDFTable.RowHeaders
        sp.Columns(0).Width = 96
        sp.Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Right

        'set column widths and center column items
        For SharedIndex = 1 To Idf
            ExistingIDFTable.Columns(SharedIndex - 1).Width = 70
            ExistingIDFTable.Columns(SharedIndex - 1).HorizontalAlignment = Windows.HorizontalAlignment.Center
        Next

        'set the rows and column headers for the table (easier to do it this way). See COM help.
        With ExistingIDFTable
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center

            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = "25-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = "100-yr"

            .RowHeaders(0, 0) = "5-min"
            .RowHeaders(1, 0) = "15-min"
            .RowHeaders(2, 0) = "30-min"
            .RowHeaders(3, 0) = "60-min"
        End With

        'loop and set heights of all rows
        For SharedIndex = 0 To 3
            ExistingIDFTable.Rows(SharedIndex).Height = "26"
        Next

        'populate table with data
        For SharedIndex = 1 To Idf
            ' Intensity's second index is the duration in minutes, matching the row headers. Row 2
            ' therefore reads Intensity(period, 30).
            ExistingIDFTable(0, SharedIndex - 1) = Format(Intensity(SharedIndex, 5), GetFormat(Intensity(SharedIndex, 5)))
            ExistingIDFTable(1, SharedIndex - 1) = Format(Intensity(SharedIndex, 15), GetFormat(Intensity(SharedIndex, 15)))
            ExistingIDFTable(2, SharedIndex - 1) = Format(Intensity(SharedIndex, 30), GetFormat(Intensity(SharedIndex, 30)))
            ExistingIDFTable(3, SharedIndex - 1) = Format(Intensity(SharedIndex, 60), GetFormat(Intensity(SharedIndex, 60)))
        Next

        'change lables for merging menu
        If OptionExistingPts.IsChecked = True Then

            ExistingLabel.Content = "Enter Intensities from Existing IDF Curves or NOAA Atlas 14"
            ExistingIDFLabel.Content = "Note: Enter rainfall intensities in " & UnitIn & "/hr."
            ExistingIDFTable.IsReadOnly = False
            Btn4Clear.IsEnabled = True
            ExistingIDFTable.ShowMarquee = True


        Else

            ExistingIDFTable.IsReadOnly = True
            Btn4Clear.IsEnabled = False
            ExistingIDFTable.ShowMarquee = False

            ExistingIDFLabel.Content = "Note: Rainfall intensities in " & UnitIn & "/hr."

            ' Both source options set the same heading. If neither is checked, the previous
            ' heading remains.
            If OptionHydro35.IsChecked = True Then
                ExistingLabel.Content = "Computed Intermediate Intensity Values"
            ElseIf OptionNOAA.IsChecked = True Then
                ExistingLabel.Content = "Computed Intermediate Intensity Values"
            End If


        End If

        ' Apply starts disabled each time the grid is rebuilt, whatever mode it is in.
        Btn4Apply.IsEnabled = False

    End Sub

    ''' <summary>
    ''' Row 0 holds correction factors, and rows 1 to 4 hold equation coefficients per return
    ''' period. The row headers depend on whether known polynomial coefficients are being entered.
    ''' </summary>
    Public Sub SetupCoeffTable()

        Dim sp As GridPanel

        sp = CoeffTable.RowHeaders
        sp.Columns(0).Width = 80
        sp.Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Right

        'set column widths and center column items
        For SharedIndex = 1 To Idf
            CoeffTable.Columns(SharedIndex - 1).Width = 72
            CoeffTable.Columns(SharedIndex - 1).HorizontalAlignment = Windows.HorizontalAlignment.Center
        Next

        'set the rows and column headers for the table (easier to do it this way). See COM help.
        With CoeffTable
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center

            .ColumnHeaders(0, 0) = "1-yr"
            .ColumnHeaders(0, 1) = "2-yr"
            .ColumnHeaders(0, 2) = "3-yr"
            .ColumnHeaders(0, 3) = "5-yr"
            .ColumnHeaders(0, 4) = "10-yr"
            .ColumnHeaders(0, 5) = "25-yr"
            .ColumnHeaders(0, 6) = "50-yr"
            .ColumnHeaders(0, 7) = "100-yr"

            ' Polynomial labels are used only when both OptionCoeff and OptionCoeffPoly are
            ' checked. Otherwise the B, D, E layout is shown with a blank fourth row.
            If OptionCoeff.IsChecked = True And OptionCoeffPoly.IsChecked = True Then
                .RowHeaders(0, 0) = "Cf"
                .RowHeaders(1, 0) = "A"
                .RowHeaders(2, 0) = "B"
                .RowHeaders(3, 0) = "C"
                .RowHeaders(4, 0) = "D"
            Else
                .RowHeaders(0, 0) = "Cf"
                .RowHeaders(1, 0) = "B"
                .RowHeaders(2, 0) = "D"
                .RowHeaders(3, 0) = "E"
                .RowHeaders(4, 0) = ""
            End If
        End With

        'loop and set heights of all rows
        For SharedIndex = 0 To 4
            CoeffTable.Rows(SharedIndex).Height = "26"
        Next

        'populate table with data
        For SharedIndex = 1 To Idf
            CoeffTable(0, SharedIndex - 1) = Format(IdfScaleFactors(SharedIndex), "0.00")
            ' In polynomial mode, CoeffB, CoeffD, CoeffE and CoeffF appear under headers A, B, C
            ' and D. In B, D, E mode, CoeffB, CoeffD and CoeffE appear under B, D and E.
            CoeffTable(1, SharedIndex - 1) = Format(CoeffB(SharedIndex), "0.0000")
            CoeffTable(2, SharedIndex - 1) = Format(CoeffD(SharedIndex), "0.0000")
            CoeffTable(3, SharedIndex - 1) = Format(CoeffE(SharedIndex), "0.0000")
            ' Row 4 has no meaning outside polynomial mode, so it shows "-" there instead of a
            ' number.
            If OptionCoeff.IsChecked = True And OptionCoeffPoly.IsChecked = True Then
                CoeffTable(4, SharedIndex - 1) = Format(CoeffF(SharedIndex), "0.0000")
            Else
                CoeffTable(4, SharedIndex - 1) = "-"
            End If
        Next

        ' The heading is chosen from OptionCoeffBDE, while the row headers above are chosen from
        ' OptionCoeffPoly. When OptionCoeff is unchecked, the coefficients are described as
        ' computed.
        If OptionCoeff.IsChecked = True Then
            If OptionCoeffBDE.IsChecked = True Then
                CoeffLabel.Content = "Enter Known Equation Coefficients, I = B/(Tc + D)^E"
            Else
                CoeffLabel.Content = "Enter Known Equation Coefficients, I = (A + BX + CX^2 + DX^3)"
            End If
        Else
            CoeffLabel.Content = "Computed IDF Equation Coefficients, I = B/(Tc + D)^E"
        End If


        ' Finish stays available, while Apply and Next start disabled on every rebuild.
        BtnCoeffApply.IsEnabled = False
        BtnCoeffFinish.IsEnabled = True
        BtnCoeffNext.IsEnabled = False

    End Sub

End Class
