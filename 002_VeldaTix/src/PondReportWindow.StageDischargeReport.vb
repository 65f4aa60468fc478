' Builds one letter-size page of the pond report for a single pond: header text, a ruled table of
' culvert, orifice, weir and ancillary values, a footnote, and a stage-discharge chart. Every
' position is given in grid units, so row r lies at MarginT + r * _gridScale and column c lies at
' MarginL + c * _gridScale. Ruling lines are drawn first as Path geometry. Each label is then
' measured and placed over them. Outlet values come from arrays indexed (outlet, PNo), and the
' shared fields gridLines, sData and X1..Y2 act as scratch state that each drawing step resets
' before use.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid

Partial Public Class PondReportWindow
    Inherits Window

    ''' <summary>
    ''' Lays out the whole page for pond PNo and appends it to savedpagecontent. PNo is the second
    ''' index into every per-outlet array read here, so a pond number outside those arrays' bounds
    ''' raises an exception. The Catch below turns that exception into a message box, and no page is
    ''' stored.
    ''' </summary>
    Sub BuildStageDischarge(ByVal PNo As Integer)
        ' 816 by 1056 device-independent units is 8.5 by 11 inches at the 96 units per inch that
        ' WPF uses. The variable is declared As Object, so the .Width and .Height reads below are
        ' resolved at run time.
        Dim MyPageSize As Object = New Size(816, 1056)
        ' Collects footnote text from the table sections. It stays empty unless some column gets
        ' an (m) or (i) marker or an exfiltration rate is shown, and the footnote label at row
        ' 22.35 then has no text.
        Dim BottomLbltxt As String = ""
        Try
            ' The paginator's page size is set first because the canvas below reads its width and
            ' height back from the paginator rather than from MyPageSize.
            MyReport.DocumentPaginator.PageSize = MyPageSize
            Dim myPageContent As FixedPage = New FixedPage()
            myPageContent.Width = MyPageSize.Width
            myPageContent.Height = MyPageSize.Height

            ' Every label, rule and the chart are positioned absolutely on this one canvas, which
            ' fills the page. Canvas children render in insertion order, so text added later draws
            ' over the shaded bands and rules added earlier.
            Dim cv = New Canvas()
            cv.Width = MyReport.DocumentPaginator.PageSize.Width
            cv.Height = MyReport.DocumentPaginator.PageSize.Height
            myPageContent.Children.Add(cv)

            Dim lbl As Label
            Dim MyLabelSize As Size

            ' Create first Header
            lbl = New Label()
            lbl.Foreground = System.Windows.Media.Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 24
            lbl.Content = "Pond Report"

            Canvas.SetTop(lbl, MarginT)
            ' Left-edge header text is pulled a quarter grid unit left of MarginL. The
            ' right-aligned labels below add the same quarter unit past MarginR, so the two sides
            ' of the header match.
            Canvas.SetLeft(lbl, (MarginL - 0.25 * _gridScale))
            cv.Children.Add(lbl)
            ' Add Project Title
            If Not ProjTitle = "" Then
                lbl = New Label()
                lbl.FontSize = 10
                lbl.Content = "Project Name: " + ProjTitle
                ' Measuring with unbounded space yields the label's natural DesiredSize without a
                ' full layout pass. The width is needed because this label is right-aligned by
                ' subtracting that width from the right edge.
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT)
                ' Right alignment sets left = page width - MarginR - label width + 0.25 units.
                ' With a width of 816, MarginR 48, a label width of 200 and _gridScale 20, the
                ' label starts at 816 - 48 - 200 + 5 = 573.
                Canvas.SetLeft(lbl, cv.Width - MarginR - MyLabelSize.Width + 0.25 * _gridScale)
                cv.Children.Add(lbl)
            End If

            ' Hyd Studio Versrsion
            lbl = New Label()
            lbl.FontSize = 10
            lbl.Content = "VeldaTix " + AppVersion
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            ' Subtracting half the measured height centres the label vertically on row 2, which is
            ' the same row the date uses on the right side.
            Canvas.SetTop(lbl, MarginT + 2 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            cv.Children.Add(lbl)
            '
            If Not HysFilename = "" Then
                lbl = New Label()
                lbl.FontSize = 10
                lbl.Content = "File: " + HysFilename
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                ' The file name is centred on row 1, between the title row and the version/date
                ' row at row 2. It is skipped entirely when HysFilename is empty.
                Canvas.SetTop(lbl, MarginT + 1 * _gridScale - MyLabelSize.Height * 0.5)
                Canvas.SetLeft(lbl, cv.Width - MarginR - MyLabelSize.Width + 0.25 * _gridScale)
                cv.Children.Add(lbl)
            End If

            '     Add Today's date
            lbl = New Label()
            lbl.FontSize = 10
            ' DateAndTime.DateString returns the current system date as text, so the printed date
            ' is the day the page was built.
            lbl.Content = DateAndTime.DateString
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            Canvas.SetTop(lbl, MarginT + 2 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, cv.Width - MarginR - MyLabelSize.Width + 0.25 * _gridScale)
            cv.Children.Add(lbl)

            ' Draw Horizontal line above the Pond Information
            gridLines = New Path()
            gridLines.Stroke = System.Windows.Media.Brushes.Black
            gridLines.StrokeThickness = 1
            ' gridLines and sData are shared scratch fields. Each drawing block assigns a fresh
            ' Path and clears sData before building its path string; otherwise the previous
            ' block's segments would be carried into the new path.
            sData = ""

            X1 = MarginL : Y1 = MarginT + 1.5 * _gridScale
            X2 = X1 + 30 * _gridScale : Y2 = Y1

            ' Coordinates are written with InvariantCulture because Geometry.Parse expects '.' as
            ' the decimal separator. A culture that writes ',' would collide with the comma
            ' between x and y and corrupt the path.
            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            ' "M x,y" moves the pen and "H x" draws a horizontal line to x at the same y. The
            ' result is one 30-unit rule at row 1.5, between the file-name line and the
            ' version/date line.
            sData = sData + " H " + Convert.ToString(X2, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            ' Create Second Header
            lbl = New Label()
            lbl.Foreground = System.Windows.Media.Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 18
            ' The left side of the second header shows Rv(PNo) at row 3. Its right-hand partner,
            ' "Stage-Discharge", is right-aligned to column 30, so together they span the table
            ' width.
            lbl.Content = Rv(PNo)

            Canvas.SetTop(lbl, MarginT + 3 * _gridScale)
            Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            cv.Children.Add(lbl)
            ' Create Second Header
            lbl = New Label()
            lbl.Foreground = System.Windows.Media.Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 18
            lbl.Content = "Stage-Discharge"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            Canvas.SetTop(lbl, MarginT + 3 * _gridScale)
            ' Column 30 is the right edge of the table box, so subtracting the measured width sets
            ' the title flush against it, with no quarter-unit shift.
            Canvas.SetLeft(lbl, MarginL + 30 * _gridScale - MyLabelSize.Width)
            cv.Children.Add(lbl)

            ' Draw Horizontal line above the Contour Information
            gridLines = New Path()
            ' A stroke 2 units thick centred on row 6 paints a gray band from row 5 to row 7. This
            ' band is the background for the culvert and orifice header row.
            gridLines.StrokeThickness = _gridScale * 2
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(200, 200, 200))
            X1 = MarginL : Y1 = MarginT + 6 * _gridScale
            X2 = X1 + 30 * _gridScale

            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(X2, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            '-------------------------------------------------------------------
            ' Draw Lines for Culvert Table
            gridLines = New Path()
            gridLines.StrokeThickness = _gridScale * 1
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            ' A thin light rule at row 5.5 runs across columns 12 to 21 inside the gray header
            ' band. The "Orifice" caption is centred on that row, and the numbered column headers
            ' sit below it at row 6.5.
            X1 = MarginL + 12 * _gridScale
            Y1 = MarginT + 5.5 * _gridScale
            X2 = X1 + 9 * _gridScale

            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(X2, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            ' Bar Light Gray Band
            gridLines = New Path()
            ' An 8-unit stroke centred on column 4 shades columns 0 to 8 from row 5 to row 22.
            ' This is the background of the field-name column for both the culvert table and the
            ' weir table.
            gridLines.StrokeThickness = _gridScale * 8
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(200, 200, 200))
            X1 = MarginL + 4 * _gridScale
            Y1 = MarginT + 5 * _gridScale
            X2 = X1
            Y2 = Y1 + 17 * _gridScale

            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(Y2, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            ' Bar Light Gray Band
            gridLines = New Path()
            ' A 6-unit stroke centred on column 24 shades columns 21 to 27 over the same rows.
            ' This is the field-name column of the orifice-plate table and the ancillary table on
            ' the right.
            gridLines.StrokeThickness = _gridScale * 6
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(200, 200, 200))
            X1 = MarginL + 24 * _gridScale
            Y1 = MarginT + 5 * _gridScale
            X2 = X1
            Y2 = Y1 + 17 * _gridScale

            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(Y2, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            ' Draw Lines for Orifice Table
            gridLines = New Path()
            gridLines.StrokeThickness = _gridScale * 2
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(200, 200, 200))
            X1 = MarginL
            ' A second gray band, centred on row 16 and covering rows 15 to 17, heads the weir and
            ' ancillary half of the table.
            Y1 = MarginT + 16 * _gridScale
            X2 = X1 + 30 * _gridScale

            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(X2, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            gridLines = New Path()
            gridLines.StrokeThickness = _gridScale * 1
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            ' This draws the same thin divider as in the upper band, here at row 15.5 across
            ' columns 12 to 21, above the weir column numbers at row 16.5.
            X1 = MarginL + 12 * _gridScale
            Y1 = MarginT + 15.5 * _gridScale
            X2 = X1 + 9 * _gridScale

            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(X2, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            '-------------------------------------------------------------------
            ' Draw Horizontal Lines Everywhere
            gridLines = New Path()
            gridLines.StrokeThickness = 1
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            X1 = MarginL
            ' Draws thin rules at rows 7 through 21 in one path. Row 16 gets a zero-length segment
            ' (X2 = X1), so no rule crosses the middle of the lower gray band, yet the M/H pair is
            ' still emitted and the path string stays well formed.
            For X = 7 To 21
                If X = 16 Then
                    X2 = X1
                Else
                    X2 = X1 + 30 * _gridScale
                End If
                Y1 = MarginT + X * _gridScale

                sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData + " H " + Convert.ToString(X2, CultureInfo.InvariantCulture)
            Next
            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)
            '-------------------------------------------------------------------
            ' Draw Vertical Lines inside the Table
            gridLines = New Path()
            gridLines.StrokeThickness = 1
            ' All interior dividers share this one thin light Path. Each segment begins with its
            ' own M command, so the segments are not joined to one another.
            sData = ""

            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))

            ' Columns 8 and 12 are full-height dividers from row 5 to row 22. Column 8 closes the
            ' field-name column, and column 12 closes the first data column, which is 4 units wide
            ' while the other data columns are 3.
            X1 = MarginL + 8 * _gridScale
            Y1 = MarginT + 5 * _gridScale
            Y2 = Y1 + 17 * _gridScale

            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(Y2, CultureInfo.InvariantCulture)

            '-------------------------------------
            X1 = MarginL + 12 * _gridScale
            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' X = 1..3 places dividers at columns 15, 18 and 21 from row 6 to row 15; for example,
            ' X = 2 gives 12 + 6 = 18. Starting at row 6 leaves the top half of the band, where
            ' the "Orifice" caption sits, undivided.
            For X = 1 To 3
                X1 = MarginL + 12 * _gridScale + 3 * X * _gridScale
                Y1 = MarginT + 6 * _gridScale
                Y2 = Y1 + 9 * _gridScale

                sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData + " V " + Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next
            ' Column 27 separates field names from values in the orifice-plate table, from row 7
            ' down to row 15. This leaves the band's header row open for the centred title.
            X1 = MarginL + 27 * _gridScale
            Y1 = MarginT + 7 * _gridScale
            Y2 = Y1 + 8 * _gridScale
            X2 = X1
            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(Y2, CultureInfo.InvariantCulture)

            ' The lower half repeats the dividers from row 17 to row 22 for the weir and ancillary
            ' tables: column 27 here, then columns 15, 18 and 21 in the loop below.
            X1 = MarginL + 27 * _gridScale
            Y1 = MarginT + 17 * _gridScale
            Y2 = Y1 + 5 * _gridScale
            X2 = X1
            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(Y2, CultureInfo.InvariantCulture)

            For X = 1 To 3
                X1 = MarginL + 12 * _gridScale + 3 * X * _gridScale
                Y1 = MarginT + 17 * _gridScale
                Y2 = Y1 + 5 * _gridScale
                sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData + " V " + Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next

            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)
            '-------------------------------------------------------------------
            ' Draw Black Vertical Separator Lines
            gridLines = New Path()
            gridLines.StrokeThickness = 2
            sData = ""
            gridLines.Stroke = New SolidColorBrush(Colors.Black)
            ' A black rule 2 units wide at column 21 separates the left tables (columns 0 to 21)
            ' from the right tables (columns 21 to 30) over the full table height.
            X1 = MarginL + 21 * _gridScale
            Y1 = MarginT + 5 * _gridScale
            Y2 = Y1 + 17 * _gridScale
            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(Y2, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)
            '-------------------------------------------------------------------
            ' Draw box on all sides
            gridLines = New Path()
            gridLines.Stroke = System.Windows.Media.Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            X1 = MarginL
            Y1 = MarginT + 5 * _gridScale
            X2 = X1 + 30 * _gridScale
            ' The outer box runs from row 5 to row 40, so it encloses both the tables (rows 5 to
            ' 22) and the chart area below them. The path goes right, down, left, and back up to
            ' close the box.
            Y2 = MarginT + 40 * _gridScale

            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(X2, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(X1, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(Y1, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            ' Draw Cross Lines
            gridLines = New Path()
            gridLines.Stroke = System.Windows.Media.Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            ' The black rule at row 22 closes the tables and marks the top of the chart area. The
            ' footnote is placed just beneath it at row 22.35.
            X1 = MarginL : Y1 = MarginT + 22 * _gridScale
            X2 = X1 + 30 * _gridScale : Y2 = Y1

            sData = sData + " M " + Convert.ToString(X1, CultureInfo.InvariantCulture) + "," + Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(X2, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            cv.Children.Add(gridLines)

            ' ---------------------------------------------------------------------------
            '          Print Culvert Headers
            ' --------------------------------------------------------------------------

            ' Create Culvert Header
            lbl = New Label()
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 14
            lbl.Content = "Culvert / Orifices"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            ' Headers are centred in both directions by subtracting half the measured width and
            ' height from the target point. Here the target is column 4, the middle of the shaded
            ' field-name column.
            Canvas.SetTop(lbl, MarginT + 6 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 4 * _gridScale - MyLabelSize.Width * 0.5)
            cv.Children.Add(lbl)

            ' Create Culvert Firld Labels
            Dim FieldNames(8) As String
            ' Index 0 is never used; entries 1 to 8 map to rows at 6.5 + X, so entry 1 lands on
            ' row 7.5, between the rules at rows 7 and 8. The array is reused by the later tables,
            ' which overwrite entries 1 to 5.
            FieldNames(1) = "Rise, " + UnitIn
            FieldNames(2) = "Span, " + UnitIn
            FieldNames(3) = "No. Barrels"
            FieldNames(4) = "Invert Elevation, " + UnitFeet
            FieldNames(5) = "Orifice Coefficient, Co"
            FieldNames(6) = "Length, " + UnitFeet
            FieldNames(7) = "Barrel Slope, %"
            FieldNames(8) = "N-Value, n"

            For X = 1 To 8
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                lbl.Content = FieldNames(X)
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + (6.5 + X) * _gridScale - MyLabelSize.Height * 0.5)
                ' Field names are right-aligned to column 7.75, a quarter unit inside the divider
                ' at column 8.
                Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - MyLabelSize.Width)
                cv.Children.Add(lbl)
            Next
            ' Create Culv1 Header
            lbl = New Label()
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 12
            ' The title for the first data column comes from CulvShape(1, PNo). Only the codes 0,
            ' 1 and 2 set text here.
            Select Case CulvShape(1, PNo)
                Case 0
                    lbl.Content = "Cir Culvert"
                Case 1
                    lbl.Content = "Box Culvert"
                Case 2
                    lbl.Content = "Ell Culvert"
            End Select
            ' A positive CSRPType appends a second line via ControlChars.Cr. Because measurement
            ' happens afterwards, the two-line height is the one used to centre the label on row
            ' 6.
            If CSRPType(1, PNo) > 0 Then
                lbl.Content = lbl.Content & ControlChars.Cr & "w/ Restrictor"
            End If
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            Canvas.SetTop(lbl, MarginT + 6 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
            cv.Children.Add(lbl)
            ' Create Orif1 header
            lbl = New Label()
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Orifice"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            Canvas.SetTop(lbl, MarginT + 5.5 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 16.5 * _gridScale - MyLabelSize.Width * 0.5)
            cv.Children.Add(lbl)

            ' Create Culvert and Orifice Columns of Data
            For X = 1 To 3
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 12
                ' The headers 1, 2 and 3 label array indices 2 to 4 (X + 1). Index 1 is the first
                ' data column, whose header is the shape title above.
                lbl.Content = Format(X, "0")
                ' A column gets an (m) or (i) marker only when its rise, span and barrel count are
                ' positive and ActiveCulv is set. And evaluates every operand, so all four arrays
                ' are read even when an early test fails. CSM then chooses between m and i, and
                ' the footnote that explains the markers is switched on.
                If CSR(X + 1, PNo) > 0 And CSS(X + 1, PNo) > 0 And ActiveCulv(X + 1, PNo) And CSN(X + 1, PNo) > 0 Then
                    If CSM(X + 1, PNo) = True Then
                        lbl.Content = lbl.Content & " (m)"
                    Else
                        lbl.Content = lbl.Content & " (i)"
                    End If
                    BottomLbltxt = "m = Flows through Culvert, i = Independent"
                End If
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 6.5 * _gridScale - MyLabelSize.Height * 0.5)
                ' The column centre is 10.5 + 3X: X = 1 gives 13.5, the middle of the cell between
                ' the dividers at 12 and 15, and X = 3 gives 19.5, between 18 and 21.
                Canvas.SetLeft(lbl, (MarginL + (10.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5))
                cv.Children.Add(lbl)
            Next
            ' Rise
            For X = 1 To 4
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                ' With the "#.##" pattern a zero prints as an empty string and trailing zeros are
                ' dropped, so 36 prints as "36" and 1.5 as "1.5". Columns holding zero therefore
                ' stay blank.
                lbl.Content = Format(CSR(X, PNo), "#.##")
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - MyLabelSize.Height * 0.5)
                ' Index 1 is centred on column 10 in the wide first cell. Indices 2 to 4 are
                ' centred at 7.5 + 3X; for example, X = 2 gives 13.5, the same centre as header
                ' "1" above it.
                If X = 1 Then
                    Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                Else
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                End If
                cv.Children.Add(lbl)
            Next
            ' Span
            For X = 1 To 4
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                lbl.Content = Format(CSS(X, PNo), "#.##")
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 8.5 * _gridScale - MyLabelSize.Height * 0.5)
                If X = 1 Then
                    Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                Else
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                End If
                cv.Children.Add(lbl)
            Next
            ' Num Barrels
            For X = 1 To 4
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                ' The "##" pattern shows whole barrel counts and also prints an empty cell for
                ' zero.
                lbl.Content = Format(CSN(X, PNo), "##")
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 9.5 * _gridScale - MyLabelSize.Height * 0.5)
                If X = 1 Then
                    Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                Else
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                End If
                cv.Children.Add(lbl)
            Next

            ' Invert
            For X = 1 To 4
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                ' Invert and coefficient cells are blanked explicitly unless the value is
                ' positive, instead of relying on the format pattern to suppress zero.
                If CSI(X, PNo) > 0 Then
                    lbl.Content = Format(CSI(X, PNo), UnitFormat)
                Else
                    lbl.Content = ""
                End If
                ' When the culvert has a restrictor, the first column's invert cell shows two
                ' lines at font 10: the culvert invert, then either a plate elevation (type 1) or
                ' the restrictor diameter with its orifice elevation (type 2). Any other positive
                ' type keeps the single value at the smaller font.
                If X = 1 And CSRPType(1, PNo) > 0 Then
                    lbl.FontSize = 10
                    Select Case CSRPType(1, PNo)
                        Case 1 ' Plate
                            lbl.Content = "Culv: " & lbl.Content & ControlChars.Cr & "Plate: " & Format(CSRP(X, PNo), UnitFormat)
                        Case 2
                            lbl.Content = "Culv: " & lbl.Content & ControlChars.Cr & CSRPDia(X, PNo).ToString & " " & UnitIn & " Orif: " & Format(CSRP(X, PNo), UnitFormat)
                    End Select
                End If
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 10.5 * _gridScale - MyLabelSize.Height * 0.5)
                If X = 1 Then
                    ' With a restrictor, the cell's text is left-aligned at the column 8 divider
                    ' instead of being centred on column 10, so the longer two-line text starts at
                    ' the cell's left edge.
                    If CSRPType(1, PNo) > 0 Then
                        Canvas.SetLeft(lbl, MarginL + 8 * _gridScale)
                    Else
                        Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                    End If

                Else
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                End If
                cv.Children.Add(lbl)
            Next
            ' Coeff
            For X = 1 To 4
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                If CSC(X, PNo) > 0 Then
                    lbl.Content = Format(CSC(X, PNo), UnitFormat)
                Else
                    lbl.Content = ""
                End If
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 11.5 * _gridScale - MyLabelSize.Height * 0.5)
                If X = 1 Then
                    Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                Else
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                End If
                cv.Children.Add(lbl)
            Next

            ' Len
            For X = 1 To 4
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                ' Length and slope use UnitFormatB and print every column without a positivity
                ' check, unlike the invert and coefficient rows.
                lbl.Content = Format(RL(X, PNo), UnitFormatB)
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 12.5 * _gridScale - MyLabelSize.Height * 0.5)
                If X = 1 Then
                    Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                Else
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                End If
                cv.Children.Add(lbl)
            Next
            ' Slope
            For X = 1 To 4
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                lbl.Content = Format(SINV(X, PNo), UnitFormatB)
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 13.5 * _gridScale - MyLabelSize.Height * 0.5)
                If X = 1 Then
                    Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                Else
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                End If
                cv.Children.Add(lbl)
            Next
            ' N Value
            For X = 1 To 4
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                ' Only the first column can show a value in the N row, formatted to three decimals
                ' (for example 0.013). It appears only when that column's rise is positive;
                ' columns 2 to 4 are always blank.
                If X > 1 Then
                    lbl.Content = ""
                Else
                    If CSR(X, PNo) > 0 Then
                        lbl.Content = Format(NV(X, PNo), "0.000")
                    Else
                        lbl.Content = ""
                    End If
                End If
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 14.5 * _gridScale - MyLabelSize.Height * 0.5)
                If X = 1 Then
                    Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                Else
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                End If
                cv.Children.Add(lbl)
            Next

            '===================================================================
            ' Create Orif Table
            '===================================================================
            ' Orifice Plate Header
            lbl = New Label()
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 14
            ' Whether the right-hand table is titled "Orifice Plate" or "Perforated Riser" depends
            ' on the first weir entry (index 1): WSM set, ActiveWeir set and WSL positive. The
            ' first two field names change with the title, while entries 3 to 5 are set below for
            ' both cases.
            If WSM(1, PNo) = True And ActiveWeir(1, PNo) = True And WSL(1, PNo) > 0 Then
                lbl.Content = "Orifice Plate"
                FieldNames(1) = "Orifice Dia, " + UnitIn
                FieldNames(2) = "No. Orifices"
            Else
                lbl.Content = "Perforated Riser"
                FieldNames(1) = "Hole Diameter, " + UnitIn
                FieldNames(2) = "No. holes"
            End If
            ' The marker for this table reads the culvert arrays at index MaxOutlets, the same
            ' index whose values fill the table's value column.
            If ActiveCulv(MaxOutlets, PNo) = True And CSR(MaxOutlets, PNo) > 0 And CSN(MaxOutlets, PNo) > 0 Then
                If CSM(MaxOutlets, PNo) = True Then
                    lbl.Content = lbl.Content & " (m)"
                Else
                    lbl.Content = lbl.Content & " (i)"
                End If
                BottomLbltxt = "m = Flows through Culvert, i = Independent"
            End If
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            Canvas.SetTop(lbl, MarginT + 6 * _gridScale - MyLabelSize.Height * 0.5)
            ' The title is centred on column 25.5, the middle of columns 21 to 30.
            Canvas.SetLeft(lbl, MarginL + 25.5 * _gridScale - MyLabelSize.Width * 0.5)
            cv.Children.Add(lbl)


            ' Orifice Plate Field Labels
            FieldNames(3) = "Invert Elevation, " + UnitFeet
            FieldNames(4) = "Height, " + UnitFeet
            FieldNames(5) = "Orifice Coefficient, Co"

            For X = 1 To 5
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                lbl.Content = FieldNames(X)
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + (6.5 + X) * _gridScale - MyLabelSize.Height * 0.5)
                ' Field names are right-aligned to column 26.75, a quarter unit left of the
                ' divider at column 27, mirroring the 7.75 alignment in the left table.
                Canvas.SetLeft(lbl, MarginL + 26.75 * _gridScale - MyLabelSize.Width)
                cv.Children.Add(lbl)
            Next
            ' Orifice Plate Field Data
            If CSR(MaxOutlets, PNo) > 0 And CSS(MaxOutlets, PNo) > 0 And CSN(MaxOutlets, PNo) > 0 And ActiveCulv(MaxOutlets, PNo) Then
                For X = 1 To 5
                    lbl = New Label()
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    lbl.FontSize = 12
                    ' The rows map to the culvert arrays at MaxOutlets: row 1 takes CSR, row 2
                    ' CSN, row 3 CSI, row 4 RL and row 5 CSC. CSS is tested above but is not
                    ' printed here.
                    Select Case X
                        Case 1
                            lbl.Content = Format(CSR(MaxOutlets, PNo), UnitFormat)
                        Case 2
                            lbl.Content = Format(CSN(MaxOutlets, PNo), "##")
                        Case 3
                            lbl.Content = Format(CSI(MaxOutlets, PNo), UnitFormat)
                        Case 4
                            lbl.Content = Format(RL(MaxOutlets, PNo), UnitFormat)
                        Case 5
                            lbl.Content = Format(CSC(MaxOutlets, PNo), UnitFormat)
                    End Select
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    MyLabelSize = lbl.DesiredSize

                    Canvas.SetTop(lbl, MarginT + (6.5 + X) * _gridScale - MyLabelSize.Height * 0.5)
                    ' The value column is centred on 28.5, midway between the divider at 27 and
                    ' the box edge at 30.
                    Canvas.SetLeft(lbl, MarginL + 28.5 * _gridScale - MyLabelSize.Width * 0.5)
                    cv.Children.Add(lbl)
                Next
            End If
            '===================================================================
            ' Create Weir Table
            '===================================================================
            ' Weir Header
            lbl = New Label()
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 14
            lbl.Content = "Weirs"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            ' The weir table reuses the left-table geometry shifted down ten rows: caption at row
            ' 16, column numbers at 16.5, and data rows from 17.5 to 21.5.
            Canvas.SetTop(lbl, MarginT + 16 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 4 * _gridScale - MyLabelSize.Width * 0.5)
            cv.Children.Add(lbl)

            ' This overwrites FieldNames 1 to 5 for the weir rows. Entries 6 to 8 still hold
            ' culvert strings but are not printed again.
            FieldNames(1) = "Shape / Type"
            FieldNames(2) = "Crest Elevation, " + UnitFeet
            FieldNames(3) = "Crest Length, " + UnitFeet
            FieldNames(4) = "Angle, deg"
            FieldNames(5) = "Weir Coefficient, Cw"

            ' Create Weir Field Labels
            For X = 1 To 5
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                lbl.Content = FieldNames(X)
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + (16.5 + X) * _gridScale - MyLabelSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 7.75 * _gridScale - MyLabelSize.Width)
                cv.Children.Add(lbl)
            Next

            ' Create Risr1 Header
            lbl = New Label()
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Riser"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            Canvas.SetTop(lbl, MarginT + 16 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
            cv.Children.Add(lbl)
            ' Create Weir header
            lbl = New Label()
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 12
            lbl.Content = "Weir"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            Canvas.SetTop(lbl, MarginT + 15.5 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 16.5 * _gridScale - MyLabelSize.Width * 0.5)
            cv.Children.Add(lbl)

            '===================================================================
            ' Create Riser and Weirs
            For X = 1 To 3
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 12
                lbl.Content = Format(X, "0")
                ' Weir markers use ActiveWeir, WSL and WSM at index X + 1, the same shift as the
                ' culvert headers. Each marker assigns the identical footnote string, so several
                ' markers do not repeat it.
                If ActiveWeir(X + 1, PNo) = True And WSL(X + 1, PNo) > 0 Then
                    If WSM(X + 1, PNo) = True Then
                        lbl.Content = lbl.Content & " (m)"
                    Else
                        lbl.Content = lbl.Content & " (i)"
                    End If
                    BottomLbltxt = "m = Flows through Culvert, i = Independent"
                End If
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 16.5 * _gridScale - MyLabelSize.Height * 0.5)
                Canvas.SetLeft(lbl, (MarginL + (10.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5))
                cv.Children.Add(lbl)
            Next
            '-------------------------------------------------------------------
            ' Shape / Type
            For X = 1 To 4
                ' The shape row is printed only for active weirs with positive length. Column 1
                ' shows RiserShape(PNo), and columns 2 to 4 show WType at font 11.
                If ActiveWeir(X, PNo) = True And WSL(X, PNo) > 0 Then
                    lbl = New Label()
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    If X = 1 Then
                        lbl.FontSize = 12
                        lbl.Content = RiserShape(PNo)
                    Else
                        lbl.FontSize = 11
                        lbl.Content = WType(X, PNo)
                    End If
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    MyLabelSize = lbl.DesiredSize

                    Canvas.SetTop(lbl, MarginT + 17.5 * _gridScale - MyLabelSize.Height * 0.5)
                    If X = 1 Then
                        Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                    Else
                        Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                    End If
                    cv.Children.Add(lbl)

                End If
            Next

            'Crest Elev.
            For X = 1 To 4
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                lbl.Content = Format(WSEL(X, PNo), UnitFormatB)
                ' A "Compound" weir shows two lines at font 10: WSELUp marked " U" above WSEL
                ' marked " L". A sloped riser in column 1 gets the same pair. Both tests compare
                ' exact strings, so any other spelling falls back to the single WSEL value.
                If WType(X, PNo) = "Compound" Then
                    lbl.Content = Format(WSELUp(X, PNo), UnitFormatB) & " U" & ControlChars.Cr & lbl.Content & " L"
                    lbl.FontSize = 10
                End If
                If X = 1 And WType(X, PNo) = "Riser" And RiserShape(PNo) = "Sloped" Then
                    lbl.Content = Format(WSELUp(X, PNo), UnitFormatB) & " U" & ControlChars.Cr & lbl.Content & " L"
                    lbl.FontSize = 10
                End If
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 18.5 * _gridScale - MyLabelSize.Height * 0.5)
                If X = 1 Then
                    Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                Else
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                End If
                cv.Children.Add(lbl)
            Next
            ' Length
            For X = 1 To 4
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                ' A compound weir shows WSL followed by " Total", with WSEX marked " L" on a
                ' second line. Other types show WSL alone, and a zero prints as an empty cell only
                ' if UnitFormatB suppresses it.
                lbl.Content = Format(WSL(X, PNo), UnitFormatB)
                If WType(X, PNo) = "Compound" Then
                    lbl.Content = lbl.Content & " Total" & ControlChars.Cr & Format(WSEX(X, PNo), UnitFormatB) & " L"
                    lbl.FontSize = 10
                End If
                If X = 1 And WType(X, PNo) = "Riser" And RiserShape(PNo) = "Sloped" Then
                    ' For a sloped riser, the length cell shows WSL "W x" WSEX "L" and, on a
                    ' second line, a total of 2 * WSL + 2 * WSEX. For example, WSL 4 and WSEX 6
                    ' give a total of 20.
                    lbl.Content = lbl.Content & "W x " & Format(WSEX(X, PNo), UnitFormatB) & "L" & ControlChars.Cr & "Total = " & Format(2 * WSL(X, PNo) + 2 * WSEX(X, PNo), UnitFormat)
                    lbl.FontSize = 10
                End If
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                ' For a "V-notch" weir the length value moves down to row 20.5, the angle row. The
                ' slope/angle loop below prints nothing for that type, so the cell is free.
                If WType(X, PNo) <> "V-notch" Then
                    Canvas.SetTop(lbl, MarginT + 19.5 * _gridScale - MyLabelSize.Height * 0.5)
                Else
                    Canvas.SetTop(lbl, MarginT + 20.5 * _gridScale - MyLabelSize.Height * 0.5)
                End If
                If X = 1 Then
                    Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                Else
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                End If
                cv.Children.Add(lbl)
            Next

            'Slope or Angle
            For X = 1 To 4
                ' A sloped riser's slope is rise over run, (WSELUp - WSEL) / WSEX, printed as
                ' degrees and as run to rise. For example, 102 and 100 with WSEX 5 give a slope of
                ' 0.4; atan gives 21.8 degrees and 1 / 0.4 = 2.5, so the cell reads "21.8
                ' (2.5:1)". The WSEX > 0 test guards the division.
                If X = 1 And WType(X, PNo) = "Riser" And RiserShape(PNo) = "Sloped" And WSEX(X, PNo) > 0 Then
                    Dim nSlope As Double = (WSELUp(1, PNo) - WSEL(1, PNo)) / WSEX(1, PNo)
                    lbl = New Label()
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    lbl.FontSize = 11
                    lbl.Content = Format(Math.Atan(nSlope) * 180 / Math.PI, "#.#") & " (" & Format(1 / nSlope, "#.##") & ":1)"
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    MyLabelSize = lbl.DesiredSize

                    Canvas.SetTop(lbl, MarginT + 20.5 * _gridScale - MyLabelSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                    cv.Children.Add(lbl)
                ElseIf X > 1 And WType(X, PNo) = "Broad Crested" And WSEX(X, PNo) > 0 Then
                    lbl = New Label()
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    lbl.FontSize = 11
                    lbl.Content = Format(Math.Atan(CDbl(1 / WSEX(X, PNo))) * 180 / Math.PI, "#.#") & " (" & Format(WSEX(X, PNo), "#.##") & ":1)"
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    MyLabelSize = lbl.DesiredSize

                    Canvas.SetTop(lbl, MarginT + 20.5 * _gridScale - MyLabelSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                    cv.Children.Add(lbl)
                End If
            Next
            'Coefficient
            For X = 1 To 4
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                ' A sloped riser with positive length shows two values on one line at font 11: WSC
                ' as Cd and WSClog as n, both to two decimals. Every other column prints WSC with
                ' "#.##", which is blank when the value is zero.
                If X = 1 And WType(X, PNo) = "Riser" And RiserShape(PNo) = "Sloped" And WSL(X, PNo) > 0 Then
                    lbl.Content = "Cd= " & Format(WSC(X, PNo), "0.00") & ", n= " & Format(WSClog(1, PNo), "0.00")
                    lbl.FontSize = 11
                Else
                    lbl.Content = Format(WSC(X, PNo), "#.##")
                    lbl.FontSize = 12
                End If
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 21.5 * _gridScale - MyLabelSize.Height * 0.5)
                If X = 1 Then
                    Canvas.SetLeft(lbl, MarginL + 10 * _gridScale - MyLabelSize.Width * 0.5)
                Else
                    Canvas.SetLeft(lbl, MarginL + (7.5 + 3 * X) * _gridScale - MyLabelSize.Width * 0.5)
                End If
                cv.Children.Add(lbl)
            Next

            ' Create Ancillary header
            lbl = New Label()
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 14
            lbl.Content = "Ancillary"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            Canvas.SetTop(lbl, MarginT + 16 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 25.5 * _gridScale - MyLabelSize.Width * 0.5)
            cv.Children.Add(lbl)
            ' Exfiltration
            lbl = New Label()
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 12
            ' The exfiltration field name is always printed, but its value appears only when
            ' ExfilRate is non-zero.
            lbl.Content = "Exfiltration, " + UnitIn + "/hr"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            Canvas.SetTop(lbl, MarginT + 17.5 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 26.75 * _gridScale - MyLabelSize.Width)
            cv.Children.Add(lbl)
            ' Tailwater Field
            If MyOrigin = "PondWindow" Then

                ' The tailwater name and value are both gated on MyOrigin being "PondWindow".
                ' Pages built from any other origin leave row 18.5 of the ancillary table blank.
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                lbl.Content = "Tailwater Elevation, " + UnitFeet
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 18.5 * _gridScale - MyLabelSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 26.75 * _gridScale - MyLabelSize.Width)
                cv.Children.Add(lbl)

            End If
            ' Exfiltration Rate
            If ExfilRate(PNo) <> 0 Then
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                ' The "**" marker ties the value to the footnote. Its text is appended to
                ' BottomLbltxt, so any marker legend set earlier stays in front of it, and
                ' ExtractExfilOutflow chooses between the two wordings.
                lbl.Content = Format(ExfilRate(PNo), UnitFormat) & "**"
                If ExtractExfilOutflow(PNo) = True Then
                    BottomLbltxt = BottomLbltxt & " **Exfiltration extracted from outflow hydrograph."
                    BottomLbltxt = BottomLbltxt & " Rate applied to contours."
                Else
                    BottomLbltxt = BottomLbltxt & " **Rate applied to contours."
                End If
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 17.5 * _gridScale - MyLabelSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 28.5 * _gridScale - MyLabelSize.Width * 0.5)
                cv.Children.Add(lbl)
            End If
            ' Tailwater
            If MyOrigin = "PondWindow" Then
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 12
                lbl.Content = Format(Tail(PNo), UnitFormatB)
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 18.5 * _gridScale - MyLabelSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 28.5 * _gridScale - MyLabelSize.Width * 0.5)
                cv.Children.Add(lbl)
            End If
            '========================================
            lbl = New Label()
            ' All footnote text shares this one 8-point label at row 22.35, just below the black
            ' rule at row 22. When BottomLbltxt is empty, the label is still added but shows
            ' nothing.
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
            lbl.FontSize = 8
            lbl.Content = BottomLbltxt
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            Canvas.SetTop(lbl, MarginT + 22.35 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL)
            cv.Children.Add(lbl)
            '=======================================================
            ' CHART
            '=======================================================
            Dislegend = New C1.WPF.C1Chart.C1ChartLegend
            ' A new chart and a new legend are created for every page, so each stored page keeps
            ' its own chart. The Dischart and Dislegend fields then point at this page's pair.
            Dischart = New C1.WPF.C1Chart.C1Chart()

            Dislegend.HorizontalAlignment = HorizontalAlignment.Center
            DockPanel.SetDock(Dislegend, Dock.Bottom)
            Dislegend.Orientation = System.Windows.Controls.Orientation.Horizontal

            ' The width leaves out half a grid unit in total, and the left edge is offset by a
            ' quarter unit, so the chart sits a quarter unit inside each side margin.
            Dischart.Width = cv.Width - MarginR - MarginL - _gridScale * 0.5
            ' The top is cv.Height - height - MarginB - 0.5 units, which works out to MarginT +
            ' 23.5 units. The chart therefore starts a quarter unit below the centre of its title
            ' at row 23.25, and its bottom sits half a unit above the bottom margin.
            Dischart.Height = cv.Height - MarginT - MarginB - 24 * _gridScale
            Canvas.SetLeft(Dischart, MarginL + 0.25 * _gridScale)
            Canvas.SetTop(Dischart, cv.Height - Dischart.Height - MarginB - 0.5 * _gridScale)

            ' PlotStageDischarge runs after Dischart is assigned and sized, and before the legend
            ' and the chart are added to their parents.
            PlotStageDischarge(PNo)

            ' The legend becomes a child of the chart. Its DockPanel.Dock value (Bottom) and
            ' horizontal orientation were set above.
            Dischart.Children.Add(Dislegend)
            cv.Children.Add(Dischart)
            '-------------------------------------------------------------------
            ' CHART TITLE
            '-------------------------------------------------------------------

            lbl = New Label()
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 18
            lbl.Content = "Stage-Discharge"
            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            MyLabelSize = lbl.DesiredSize

            ' The chart title is centred on column 15, the horizontal middle of the 30-unit table.
            Canvas.SetTop(lbl, MarginT + 23.25 * _gridScale - MyLabelSize.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - MyLabelSize.Width * 0.5)
            cv.Children.Add(lbl)
            '-------------------------------------------------------------------
            ' PAGE NO
            '-------------------------------------------------------------------
            If Report.PageNos = True Then
                lbl = New Label()
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 12
                ' The page number sits at row 40.5, just under the box bottom at row 40. It is
                ' printed as Report.Prefix followed by PageNo with "##0", so 0 prints as "0" and
                ' 12 as "12".
                lbl.Content = Report.Prefix + Format(PageNo, "##0")
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                MyLabelSize = lbl.DesiredSize

                Canvas.SetTop(lbl, MarginT + 40.5 * _gridScale - MyLabelSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - MyLabelSize.Width * 0.5)
                cv.Children.Add(lbl)
            End If
            '-------------------------------------------------------------------
            ' Draw Watermark
            If My.Settings.IsReg = False Then
                ' AddWatermark receives the finished canvas after every other element has been
                ' added to it.
                AddWatermark(cv)
            End If
            '-------------------------------------------------------------------
            Dim newPage As PageContent = New System.Windows.Documents.PageContent()
            ' IAddChild.AddChild places the FixedPage inside the PageContent. The wrapped page is
            ' what gets stored, not the bare FixedPage.
            CType(newPage, IAddChild).AddChild(myPageContent)
            pagecounter += 1
            ' ReDim Preserve grows savedpagecontent so its upper bound equals the new pagecounter,
            ' and the page takes that last slot. Earlier pages keep their slots.
            ReDim Preserve savedpagecontent(pagecounter)
            savedpagecontent(pagecounter) = newPage
            ' PageNo advances only after it has been printed, so the next page built gets the
            ' following number.
            PageNo += 1

        Catch ex As Exception
            ' Any exception ends the method after a message box. Because storing happens at the
            ' end of the Try, a failure during layout adds no page and leaves pagecounter and
            ' PageNo unchanged.
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub

End Class
