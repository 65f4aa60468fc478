' Fills and formats the WPF FlexGrid where precipitation depths for each storm distribution and
' return period are shown and entered. SetUpPrecipTable lays out return-period column headers and
' row headers that group storms numbered 1 to 88 into titled sections. It then copies values from
' the shared Precip array into the grid, except for the IDF-based rows, which are computed from
' Intensity. Column 0 and row 0 hold the ActiveStorm and ActiveP flags. Section title rows are
' tinted, and any section containing an active storm is recolored and annotated. Idf, NoStorms,
' DistName, StmDur and the arrays must be populated before this runs.
Imports System.Windows
Imports C1.WPF.FlexGrid
Imports C1.WPF.FlexGrid.CellFactory
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF
Imports System.Windows.Media.Brush
Imports System.Windows.Media

Partial Public Class WindowIDF
    Inherits System.Windows.Window


    ''' <summary>
    ''' Each storm index maps to a grid row equal to the index plus the number of section title rows
    ''' above it, so the offset grows by one per section: storm 1 is at row 2, storm 21 at row 27
    ''' and storm 88 at row 102. Adding a storm or section means shifting the headers, the title
    ''' list, the active-storm Select Case and the fill loops together.
    ''' </summary>
    Sub SetUpPrecipTable()
        ' Serves only as the True case label in the units Select Case below; it is never changed.
        Dim UseMetric As Boolean = True
        Dim j, NewRow As Integer
        Dim IDFPrecip As Single
        Dim Dur As String
        Dim tempDur() As Integer

        ' The wide, right-aligned header column holds the storm and section names listed below.
        PrecipTable.RowHeaders.Columns(0).Width = New GridLength(150)
        PrecipTable.RowHeaders.Columns(0).HorizontalAlignment = HorizontalAlignment.Right

        ' Columns 0 through Idf get a fixed width. The last grid column is given star width at the
        ' end, which overrides this width if that column falls in this range.
        For X = 1 To Idf + 1
            PrecipTable.Columns(X - 1).Width = New GridLength(61)
            PrecipTable.Columns(X - 1).HorizontalAlignment = HorizontalAlignment.Center
        Next

        ''---------------Column and Row Headers ------------------------------

        With PrecipTable
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            ' Column 0 holds each row's active flag. Columns 1 to 8 are return periods: the first
            ' five are fixed and the last three are labelled from IDFIndex6 to IDFIndex8.
            .ColumnHeaders(0, 0) = "Active"
            .ColumnHeaders(0, 1) = "1-yr"
            .ColumnHeaders(0, 2) = "2-yr"
            .ColumnHeaders(0, 3) = "3-yr"
            .ColumnHeaders(0, 4) = "5-yr"
            .ColumnHeaders(0, 5) = "10-yr"
            .ColumnHeaders(0, 6) = IDFIndex6.ToString & "-yr"
            .ColumnHeaders(0, 7) = IDFIndex7.ToString & "-yr"
            .ColumnHeaders(0, 8) = IDFIndex8.ToString & "-yr"

            ' Row 0 holds the active flag for each return-period column. Rows that start a section
            ' repeat the section name and later get a longer title in column 0.
            .RowHeaders(0, 0) = "Active"
            .RowHeaders(1, 0) = "SCS Storms"
            .RowHeaders(2, 0) = "Std. 6-hr"
            .RowHeaders(3, 0) = "Type I"
            .RowHeaders(4, 0) = "Type IA"
            .RowHeaders(5, 0) = "Type II"
            .RowHeaders(6, 0) = "Type II FL"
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
            ' Custom storms 21 to 30 take their names from DistName and land in rows 27 to 36.
            For X = 21 To 30
                .RowHeaders(X + 6, 0) = DistName(X)
            Next
            .RowHeaders(37, 0) = "Huff Indiana"
            .RowHeaders(38, 0) = "30-min"
            .RowHeaders(39, 0) = "1-hr"
            .RowHeaders(40, 0) = "2-hr"
            .RowHeaders(41, 0) = "3-hr"
            .RowHeaders(42, 0) = "6-hr"
            .RowHeaders(43, 0) = "12-hr"
            .RowHeaders(44, 0) = "24-hr"
            .RowHeaders(45, 0) = "Huff Indiana"
            .RowHeaders(46, 0) = "30-min"
            .RowHeaders(47, 0) = "1-hr"
            .RowHeaders(48, 0) = "2-hr"
            .RowHeaders(49, 0) = "3-hr"
            .RowHeaders(50, 0) = "6-hr"
            .RowHeaders(51, 0) = "12-hr"
            .RowHeaders(52, 0) = "24-hr"
            .RowHeaders(53, 0) = "Huff Indiana"
            .RowHeaders(54, 0) = "30-min"
            .RowHeaders(55, 0) = "1-hr"
            .RowHeaders(56, 0) = "2-hr"
            .RowHeaders(57, 0) = "3-hr"
            .RowHeaders(58, 0) = "6-hr"
            .RowHeaders(59, 0) = "12-hr"
            .RowHeaders(60, 0) = "24-hr"
            .RowHeaders(61, 0) = "Huff Indiana"
            .RowHeaders(62, 0) = "30-min"
            .RowHeaders(63, 0) = "1-hr"
            .RowHeaders(64, 0) = "2-hr"
            .RowHeaders(65, 0) = "3-hr"
            .RowHeaders(66, 0) = "6-hr"
            .RowHeaders(67, 0) = "12-hr"
            .RowHeaders(68, 0) = "24-hr"
            .RowHeaders(69, 0) = "NJDEP Water Quality"
            .RowHeaders(70, 0) = "2-hour"
            .RowHeaders(71, 0) = "NRCS Distributions"
            .RowHeaders(72, 0) = "MSE1"
            .RowHeaders(73, 0) = "MSE2"
            .RowHeaders(74, 0) = "MSE3"
            .RowHeaders(75, 0) = "MSE4"
            .RowHeaders(76, 0) = "MSE5"
            .RowHeaders(77, 0) = "MSE6"
            .RowHeaders(78, 0) = "NOAA-A"
            .RowHeaders(79, 0) = "NOAA-B"
            .RowHeaders(80, 0) = "NOAA-C"
            .RowHeaders(81, 0) = "NOAA-D"
            .RowHeaders(82, 0) = "NRCC-A"
            .RowHeaders(83, 0) = "NRCC-B"
            .RowHeaders(84, 0) = "NRCC-C"
            .RowHeaders(85, 0) = "NRCC-D"
            .RowHeaders(86, 0) = "CA-1"
            .RowHeaders(87, 0) = "CA-2"
            .RowHeaders(88, 0) = "CA-3"
            .RowHeaders(89, 0) = "CA-4"
            .RowHeaders(90, 0) = "CA-5"
            .RowHeaders(91, 0) = "CA-6"
            .RowHeaders(92, 0) = "Florida DOT Distributions"
            .RowHeaders(93, 0) = "FDOT 1-hr"
            .RowHeaders(94, 0) = "FDOT 2-hr"
            .RowHeaders(95, 0) = "FDOT 4-hr"
            .RowHeaders(96, 0) = "FDOT 8-hr"
            .RowHeaders(97, 0) = "FDOT 24-hr"
            .RowHeaders(98, 0) = "FDOT 72-hr"
            .RowHeaders(99, 0) = "SFWMD 72-hr"
            .RowHeaders(100, 0) = "Austin Distributions"
            .RowHeaders(101, 0) = "Zone 1 24-hr"
            .RowHeaders(102, 0) = "Zone 2 24-hr"

            ' Freezing row 0 keeps the return-period active flags visible while scrolling through
            ' the hundred-odd rows.
            .FrozenRows = 1
        End With

        ''---------------Notes -------------------------------
        Select Case GoMetric
            ' GoMetric picks the units note; the True branch is matched through UseMetric.
            Case False
                PrecipLabel.Content = "Note: Enter precipitation values in inches."
            Case UseMetric
                PrecipLabel.Content = "Note: Enter precipitation values in millimeters."
        End Select

        ' Cell drawing goes through MyCellFactory, which is assigned before any values are
        ' written.
        PrecipTable.CellFactory = New MyCellFactory

        '---------------Set up section titles ------------------
        PrecipTable(1, 0) = "SCS Dimensionless Storms"
        PrecipTable(8, 0) = "IDF-Based Synthetic Storms"
        PrecipTable(15, 0) = "1st Quartile (0 to 6hrs)"
        PrecipTable(20, 0) = "2nd Quartile (>6 to 12 hrs)"
        PrecipTable(23, 0) = "3rd Quartile (>12 to 24 hrs)"
        PrecipTable(26, 0) = "Custom Storm Distributions"
        PrecipTable(37, 0) = "Indianapolis"
        PrecipTable(45, 0) = "Evansville"
        PrecipTable(53, 0) = "Fort Wayne"
        PrecipTable(61, 0) = "South Bend"
        PrecipTable(69, 0) = "New Jersey Water Quality Storm"
        PrecipTable(71, 0) = "NRCS Distributions"
        PrecipTable(92, 0) = "FDOT Distributions"
        PrecipTable(100, 0) = "Austin Frequency Storm"

        ' Every section title row gets the same ARGB tint so titles stand apart from data rows;
        ' the active-storm pass below can replace this tint.
        PrecipTable.Rows(1).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(8).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(15).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(20).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(23).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(26).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(37).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(45).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(53).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(61).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(69).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(71).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(92).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))
        PrecipTable.Rows(100).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFBE79C"), Color))

        '--------------Active Report Formatting--------------------------
        j = 0
        ' For each active storm, the title row of its section is found by index range, its text is
        ' extended and its color is switched. Several active storms in one section each append
        ' their own note, and the last color wins. For example, if storm 33 is active with
        ' StmDur(33) = 3, then j = 37, so row 37 reads "Indianapolis (" & DistName(33) & " - 3 hr
        ' is Active)".
        For X = 1 To NoStorms 'highlight active storms
            If ActiveStorm(X) = True Then
                Dur = DistName(X) & " - " & Format(StmDur(X), "#0") & " hr"
                ' These ranges mirror the row offsets used in the fill loops. An index above 88
                ' matches no case and reuses j from the previous active storm, or 0 if there was
                ' none.
                Select Case X
                    Case 1 To 6 : j = 1
                    Case 7 To 12 : j = 8
                    Case 13 To 16 : j = 15
                    Case 17 To 18 : j = 20
                    Case 19 To 20 : j = 23
                    Case 21 To 30 : j = 26
                    Case 31 To 37 : j = 37
                    Case 38 To 44 : j = 45
                    Case 45 To 51 : j = 53
                    Case 52 To 58 : j = 61
                    Case 59 : j = 69
                    Case 60 To 79 : j = 71
                    Case 80 To 86 : j = 92
                    Case 87 To 88 : j = 100
                End Select

                PrecipTable.Item(j, 0) = PrecipTable.Item(j, 0) & " (" & Dur & " is Active)"
                PrecipTable.Rows(j).Background = Brushes.LightSkyBlue
            End If
        Next X

        ' Durations in hours for IDF-based rows 9 to 14, in the same order as their row headers.
        tempDur = {1, 2, 3, 6, 12, 24}

        ' X walks the return-period columns 1 to Idf, and Precip is indexed by (storm, column).
        ' Each storm's flag is rewritten into column 0 on every pass with the same value.
        For X = 1 To Idf
            ' Row 0 receives the ActiveP flag for this column.
            PrecipTable(0, X) = ActiveP(X)
            For Y = 2 To 7
                PrecipTable(Y, X) = Format(Precip(Y - 1, X), GetFormat(Precip(Y - 1, X)))
                PrecipTable(Y, 0) = ActiveStorm(Y - 1)
            Next Y
            ' NewRow starts at -1 so that the first increment selects tempDur(0).
            NewRow = -1
            For Y = 9 To 14
                NewRow = NewRow + 1
                ' Depth is the rate from Intensity at the duration in minutes, multiplied by the
                ' duration in hours. For row 12, NewRow = 3, so the 6-hr storm uses Intensity(X,
                ' 360) * 6, and a rate of 0.5 would show 3. Precip is not read for storms 7 to 12.
                IDFPrecip = Intensity(X, tempDur(NewRow) * 60) * tempDur(NewRow)
                PrecipTable(Y, X) = Format(IDFPrecip, GetFormat(IDFPrecip))
                PrecipTable(Y, 0) = ActiveStorm(Y - 2)
            Next Y
            ' The Huff quartile storms 13 to 20 sit below three title rows, so the offsets step
            ' from 3 to 5 across this loop and the next two.
            For Y = 16 To 19
                PrecipTable(Y, X) = Format(Precip(Y - 3, X), GetFormat(Precip(Y - 3, X)))
                PrecipTable(Y, 0) = ActiveStorm(Y - 3)
            Next Y
            For Y = 21 To 22
                PrecipTable(Y, X) = Format(Precip(Y - 4, X), GetFormat(Precip(Y - 4, X)))
                PrecipTable(Y, 0) = ActiveStorm(Y - 4)
            Next Y
            For Y = 24 To 25
                PrecipTable(Y, X) = Format(Precip(Y - 5, X), GetFormat(Precip(Y - 5, X)))
                PrecipTable(Y, 0) = ActiveStorm(Y - 5)
            Next Y
            For Y = 21 To 30 'custom storms
                PrecipTable.Item(Y + 6, X) = Format(Precip(Y, X), GetFormat(Precip(Y, X)))
                PrecipTable.Item(Y + 6, 0) = ActiveStorm(Y)
            Next
            ' Each Indiana city group has seven storms and one title row, so the offset rises by
            ' one per group: storm 31 goes to row 38, 38 to 46, 45 to 54 and 52 to 62.
            For Y = 31 To 37 'indiana
                PrecipTable.Item(Y + 7, X) = Format(Precip(Y, X), GetFormat(Precip(Y, X)))
                PrecipTable.Item(Y + 7, 0) = ActiveStorm(Y)
            Next
            For Y = 38 To 44 'evansville
                PrecipTable.Item(Y + 8, X) = Format(Precip(Y, X), GetFormat(Precip(Y, X)))
                PrecipTable.Item(Y + 8, 0) = ActiveStorm(Y)
            Next Y
            For Y = 45 To 51 'fort wayne
                PrecipTable.Item(Y + 9, X) = Format(Precip(Y, X), GetFormat(Precip(Y, X)))
                PrecipTable.Item(Y + 9, 0) = ActiveStorm(Y)
            Next Y
            For Y = 52 To 58 'south bend
                PrecipTable.Item(Y + 10, X) = Format(Precip(Y, X), GetFormat(Precip(Y, X)))
                PrecipTable.Item(Y + 10, 0) = ActiveStorm(Y)
            Next Y
            ' This single-storm loop puts storm 59 in row 70, below its title at row 69.
            For Y = 59 To 59
                PrecipTable.Item(Y + 11, X) = Format(Precip(Y, X), GetFormat(Precip(Y, X)))
                PrecipTable.Item(Y + 11, 0) = ActiveStorm(Y)
            Next Y
            ' Storms 60 to 79 fill rows 72 to 91, storms 80 to 86 fill rows 93 to 99, and storms
            ' 87 to 88 fill rows 101 to 102.
            For Y = 60 To 79 'nrcs distributions
                PrecipTable.Item(Y + 12, X) = Format(Precip(Y, X), GetFormat(Precip(Y, X)))
                PrecipTable.Item(Y + 12, 0) = ActiveStorm(Y)
            Next
            For Y = 80 To 86
                PrecipTable.Item(Y + 13, X) = Format(Precip(Y, X), GetFormat(Precip(Y, X)))
                PrecipTable.Item(Y + 13, 0) = ActiveStorm(Y)
            Next Y
            For Y = 87 To 88
                PrecipTable.Item(Y + 14, X) = Format(Precip(Y, X), GetFormat(Precip(Y, X)))
                PrecipTable.Item(Y + 14, 0) = ActiveStorm(Y)
            Next Y

        Next X

        'set the widths of the distributions so it takes up the remaining space
        PrecipTable.Columns(PrecipTable.Columns.Count - 1).MinWidth = 1
        ' The last column stretches to take the grid's leftover width, and the MinWidth of 1 keeps
        ' it from collapsing to zero.
        PrecipTable.Columns(PrecipTable.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
    End Sub
End Class
