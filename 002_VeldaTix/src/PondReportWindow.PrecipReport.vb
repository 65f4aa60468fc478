Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports VeldaTix.MainMod

Partial Public Class PondReportWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Builds three letter-size fixed pages of rainfall depths and appends each one to
    ''' savedpagecontent. Each finished page raises pagecounter and PageNo by one, so after a full
    ''' run both are three higher than on entry. Rows read ActiveStorm, and Precip for depths, at
    ''' fixed storm indexes: 1-6 SCS, 7-12 IDF-based, 13-20 Huff quartiles, 21-30 custom, 31-58 the
    ''' four Indiana cities, 60-79 NRCS, 80-86 FDOT and 87-88 Austin. Column 0 is the Active tick
    ''' and columns 1 to Idf are return periods.
    ''' </summary>
    Public Sub BuildPrecipReport()
        '---------------------------------------------------------------------------------------------------------
        'Create precipitation summary report
        '---------------------------------------------------------------------------------------------------------
        Try
            ' 816 by 1056 units at WPF's 96 units per inch is 8.5 by 11 inches. All three pages
            ' reuse this size.
            Dim PageSize As Object = New System.Windows.Size(816.0, 1056.0)
            ' Width of one table cell in page units. The eight cells span 8 × 64.032 = 512.256
            ' units, and every cell-centre formula and all nine vertical rules are built from it.
            ' Labels are given no width of their own, so a value wider than a cell overlaps its
            ' neighbours instead of being cut off.
            Dim ColWidth As Single = 64.032
            ' Rows are slightly shorter than one grid unit, about 0.976 of _gridScale. Table rows
            ' step in RowHeight while the title bar, box width and page number step in _gridScale,
            ' so changing one does not move the other.
            Dim RowHeight As Single = 0.975609756097561 * _gridScale

            'Initalize page
            MyReport.DocumentPaginator.PageSize = PageSize
            ' Each page is a new FixedPage sized to PageSize. The canvas added below carries all
            ' the content, and it is the only child this method adds to the page itself.
            Dim newPage As New FixedPage
            ' PageSize is declared as Object, so Width and Height are resolved at run time on the
            ' Size it holds.
            newPage.Width = PageSize.Width
            newPage.Height = PageSize.Height

            'Add Title Text
            Dim vCnv As New Canvas
            ' The canvas reads its size back from the paginator, which was just set to PageSize.
            ' Canvas and page therefore have the same 816 × 1056 extent, and every margin offset
            ' is measured from the page edge.
            vCnv.Width = MyReport.DocumentPaginator.PageSize.Width
            vCnv.Height = MyReport.DocumentPaginator.PageSize.Height
            ' Canvas children draw in the order they are added. Shaded bands are therefore added
            ' before the labels that sit on them, and the watermark goes last so it lies over the
            ' table.
            newPage.Children.Add(vCnv)

            'Write report header
            Dim newLabel As Label
            ' The title is the only label given an explicit Foreground and the only one at size
            ' 24. It is placed by its top-left corner at MarginT, so the later header lines are
            ' positioned from MarginT and not from the title's height.
            newLabel = New Label
            newLabel.Foreground = Brushes.Black
            newLabel.FontFamily = New FontFamily("Arial")
            newLabel.FontSize = 24
            newLabel.Content = "Precipitation Report"
            ' MarginT, MarginL and MarginR are read for every placement on all three pages. Every
            ' position is an offset from them, so changing a margin shifts the whole layout.
            Canvas.SetTop(newLabel, MarginT)
            ' The label is pulled left by a quarter grid unit. Right-aligned header labels are
            ' pushed right by the same amount.
            Canvas.SetLeft(newLabel, MarginL - 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Add project information
            newLabel = New Label
            ' No FontFamily is set here, so this label keeps the Label's default font. The table
            ' labels all name Arial or Arial Bold explicitly.
            newLabel.FontSize = 10
            ' PrecipFilename is read when each page's header is built, so all three pages show the
            ' value it has during this call.
            newLabel.Content = "Precipitation filename: " & MainMod.PrecipFilename
            ' Measuring with unbounded space gives the label's natural size, which the
            ' right-alignment and centring below subtract. The title label skips this because only
            ' its left edge is used.
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            ' s is overwritten after every Measure. Each placement must read it after its own
            ' label has been measured, or it would use the previous label's size.
            Dim s As Size = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT)
            ' This right-aligns the label so its right edge sits a quarter grid unit past the
            ' right margin.
            Canvas.SetLeft(newLabel, vCnv.Width - MarginR - s.Width + 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            newLabel = New Label
            newLabel.FontSize = 10
            ' The second header line joins the program name, AppVersion and a unit note. GoMetric
            ' decides only the wording mm or Inches; the depths in the table are printed as
            ' stored, with no unit conversion in this method.
            newLabel.Content = "VeldaTix " & AppVersion
            If GoMetric Then
                newLabel.Content = newLabel.Content & "   (Rainfall totals in mm)"
            Else
                newLabel.Content = newLabel.Content & "   (Rainfall totals in Inches)"
            End If
            ' The label is left-aligned, so only the measured height is used, to centre it
            ' vertically on the header line.
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            ' Subtracting half the measured height puts the label's middle, not its top, on
            ' MarginT + 2 grid units. The 10-point version and date labels and the 12-point
            ' license label therefore share one centre line even though their heights differ.
            Canvas.SetTop(newLabel, MarginT + 2.0 * _gridScale - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL - 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            ' The license line appears only when a license string is stored. It is centred on the
            ' page, between the version and date labels.
            If My.Settings.License <> "" Then
                newLabel = New Label
                ' The license text is 12 point, larger than the labels beside it. Because all
                ' three labels are centred on the same line, the difference in height does not
                ' offset it.
                newLabel.FontSize = 12
                newLabel.Content = My.Settings.License
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + 2.0 * _gridScale - s.Height * 0.5)
                ' This centres the label horizontally on the page. For example, a 300-unit license
                ' on the 816-unit canvas starts at 408 − 150 = 258.
                Canvas.SetLeft(newLabel, vCnv.Width * 0.5 - s.Width * 0.5)
                vCnv.Children.Add(newLabel)
            End If

            ' The date mirrors the filename label's right alignment, one header line lower, and
            ' uses the same quarter-unit push past MarginR.
            newLabel = New Label
            newLabel.FontSize = 10
            ' DateString is the current system date at the time the report is built.
            newLabel.Content = DateString
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 2.0 * _gridScale - s.Height * 0.5)
            Canvas.SetLeft(newLabel, vCnv.Width - MarginR - s.Width + 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Draw header bar
            gridLines = New Path
            ' gridLines gets a new Path for every block, so shapes already on the canvas keep
            ' their geometry. Changing Data on a Path that has already been added would redraw
            ' that shape instead of adding a new one.
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            ' sData is only ever appended to, so it must be cleared first. Otherwise the previous
            ' block's commands would be drawn again with this block's pen.
            sData = ""
            ' This rule under the title is 30 grid units wide, the same width as the table box
            ' drawn later.
            X1 = MarginL : Y1 = MarginT + 1.5 * _gridScale : X2 = X1 + 30.0 * _gridScale : Y2 = Y1
            ' Coordinates are written with InvariantCulture so the decimal separator is always a
            ' period; a culture that uses a comma for decimals would clash with the comma between
            ' X and Y. M moves to (X1, Y1) and H draws a horizontal line to X2.
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            ' Geometry.Parse turns the path string into geometry. A malformed string throws, which
            ' the Catch at the end turns into a message box, and the rest of the build is skipped.
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Write column headers
            gridLines = New Path
            ' A stroke as thick as one row paints a shaded band, and centring it at n.5 rows fills
            ' row n. These six bands must match the section heading rows placed below: SCS at 5.5,
            ' IDF-based at 12.5, the three Huff quartiles at 19.5, 24.5 and 27.5, and custom at
            ' 30.5. Moving a section without its band leaves the heading unshaded.
            gridLines.StrokeThickness = RowHeight : sData = ""
            ' Section bands use the lighter 235 gray. The column heading row and the row-label
            ' strip use the darker 200, so section headings read lighter than the column headings.
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            ' Each band starts at the edge of the row-label strip, 6 units from MarginL, and runs
            ' 24 units, so band and table box both end 30 units from MarginL.
            X1 = MarginL + 6.0 * _gridScale : Y1 = MarginT + 5.5 * RowHeight : X2 = X1 + 24.0 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            ' Each further band is another M … H pair in the same string. One Path with one brush
            ' therefore paints all six bands, and they differ only in their Y.
            Y1 = MarginT + 12.5 * RowHeight : sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Y1 = MarginT + 19.5 * RowHeight : sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Y1 = MarginT + 24.5 * RowHeight : sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Y1 = MarginT + 27.5 * RowHeight : sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Y1 = MarginT + 30.5 * RowHeight : sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Draw grid lines
            gridLines = New Path
            gridLines.StrokeThickness = RowHeight : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(200, Byte), CType(200, Byte), CType(200, Byte)))
            ' This darker band covers row 3, the column heading row. It runs from margin to
            ' margin, wider than the 30-unit table box.
            X1 = MarginL : Y1 = MarginT + 3.5 * RowHeight : X2 = X1 + vCnv.Width - MarginL - MarginR
            ' X2 works out to MarginL + vCnv.Width − MarginL − MarginR = vCnv.Width − MarginR, so
            ' the dark band reaches the right margin, not just the 30-unit box.
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Vertical
            gridLines = New Path
            ' A stroke 6 grid units wide, centred 3 units in, shades the row-label strip from
            ' MarginL to MarginL + 6 units. Row labels are right-aligned against its edge.
            gridLines.StrokeThickness = _gridScale * 6 : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(200, Byte), CType(200, Byte), CType(200, Byte)))
            ' The table spans 38 rows, from row 3 to row 41. On this page the last custom storm
            ' fills row 40, so no spare row is left.
            X1 = MarginL + 3.0 * _gridScale : Y1 = MarginT + 3 * RowHeight : X2 = X1 : Y2 = Y1 + 38.0 * RowHeight
            ' V draws vertically from Y1 to Y2. With WPF's default flat line caps, the strip
            ' starts exactly at the table top and stops at its bottom.
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Grid vertical lines
            gridLines = New Path
            gridLines.StrokeThickness = 1 : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            ' The vertical rules share the box's top and bottom, from 3 rows to 41 rows below
            ' MarginT.
            Y1 = MarginT + 3 * RowHeight : Y2 = Y1 + 38.0 * RowHeight
            ' Nine rules at x = 0..8 bound eight cells: the Active column plus up to seven
            ' return-period columns. Cell x is centred at (x + 0.5) * ColWidth from the table's
            ' left edge; for example, x = 2 is centred at 160.08.
            For x = 0 To 8
                ' Rule x sits x × ColWidth past the strip edge. Rule 0 is the strip's right edge,
                ' rule 4 is 256.128 units further right and rule 8 is 512.256 units further right.
                X1 = MarginL + 6.0 * _gridScale + x * ColWidth
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next
            ' All nine verticals go into one geometry, drawn with a single 1-unit light pen over
            ' the bands already on the canvas.
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Embellish primary grid lines
            gridLines = New Path
            gridLines.StrokeThickness = 1 : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            ' X1 and X2 set here are reused by the single rule in the "Horizontal" block, which
            ' does not set them itself.
            X1 = MarginL : X2 = X1 + 30.0 * _gridScale : Y1 = MarginT + 3 * RowHeight : Y2 = Y1 + 38.0 * RowHeight
            ' These are the row boundaries 5 through 40. Boundary 4 is drawn separately below, and
            ' rows 3 and 41 form the top and bottom edges of the box.
            For x = 1 To 36
                ' For example, x = 1 gives MarginT + 5 × RowHeight, the line between the Active
                ' row 4 and the first section heading in row 5. x = 36 gives boundary 40, one row
                ' above the box bottom.
                Y1 = MarginT + (4 + x) * RowHeight
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Next
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Horizontal
            gridLines = New Path
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            gridLines.StrokeThickness = 1 : sData = ""
            ' This rule separates the column heading row from the Active row, using the X1 and X2
            ' left by the block above.
            Y1 = MarginT + 4 * RowHeight : sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Embellish with box
            gridLines = New Path
            ' The DarkGray outline is added after the light rules and bands, so it sits over them
            ' at the table edges. The labels added later still draw on top of it.
            gridLines.Stroke = Brushes.DarkGray
            gridLines.StrokeThickness = 1 : sData = ""
            ' These are the same corners as the rules above: left at MarginL, right 30 grid units
            ' on, top at row 3 and bottom 38 rows lower.
            X1 = MarginL : Y1 = MarginT + 3 * RowHeight : X2 = X1 + 30.0 * _gridScale : Y2 = Y1 + 38.0 * RowHeight
            ' A closed rectangle traced clockwise from the top-left corner.
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Blank table grid
            newLabel = New Label
            ' Bold text comes only from the family name "Arial Bold"; FontWeight is never changed
            ' from its default.
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "Active"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            ' Row 3 is centred at 3.5 rows, so subtracting half the measured height centres the
            ' heading text in the dark band.
            Canvas.SetTop(newLabel, MarginT + 3.5 * RowHeight - s.Height * 0.5)
            ' The centre of cell 0 is the strip edge plus 0.5 × 64.032 = 32.016 units. Subtracting
            ' half the label width centres "Active" there.
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + 0.5 * ColWidth - s.Width * 0.5)
            vCnv.Children.Add(newLabel)

            ' Columns run from 1 to Idf. If Idf is zero, only the Active column heading is
            ' written.
            For x = 1 To Idf
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
                ' GetReturnPeriod(x) supplies the number printed before "-yr". Column x = 1 is
                ' centred 1.5 × 64.032 = 96.048 units right of the strip edge, and x = 3 at
                ' 224.112.
                newLabel.Content = GetReturnPeriod(x) & "-yr" : newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + 3.5 * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                vCnv.Children.Add(newLabel)
            Next

            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "Active"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            ' Row 4 holds the Active flag for each return period. Its label is right-aligned to
            ' the row-label strip.
            Canvas.SetTop(newLabel, MarginT + 4.5 * RowHeight - s.Height * 0.5)
            ' Subtracting the full measured width from MarginL + 6 units puts each label's right
            ' edge on the strip edge, so row labels of any length line up.
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            For x = 1 To Idf
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                ' ActiveP is read at indexes 1 to Idf, one flag per return-period column. Only a
                ' True value shows a tick.
                If ActiveP(x) = True Then
                    ' U+2714 is a heavy check mark. Inactive cells get an empty string.
                    newLabel.Content = ChrW(&H2714)
                Else
                    ' An empty label is still measured and placed, so the same positioning code
                    ' runs for ticked and blank cells.
                    newLabel.Content = ""
                End If
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + 4.5 * RowHeight - s.Height * 0.5)
                ' Ticks use the same cell-centre formula as the return-period headings, so each
                ' tick sits under its own heading.
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                vCnv.Children.Add(newLabel)
            Next

            'Row header
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            ' Each section heading is made of two labels in one row: a short name right-aligned in
            ' the strip, and a longer title that starts in the shaded band.
            newLabel.Content = "SCS Storms"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 5.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            'Merge Cells
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "> SCS Dimensionless Storms"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 5.5 * RowHeight - s.Height * 0.5)
            ' The section title starts half a grid unit into the data columns and runs across
            ' them, standing in for merged cells.
            Canvas.SetLeft(newLabel, MarginL + 6.5 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Row data
            For y = 1 To 6
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                ' DistName, ActiveStorm and Precip share one storm index. Row y here reads the
                ' name, the flag and the depths of storm y.
                newLabel.Content = DistName(y)
                ' Only the first distribution name is shown without the ", 24-hr" suffix.
                If y > 1 Then newLabel.Content = newLabel.Content & ", 24-hr"
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                ' Storm y is centred at 5.5 + y rows. y = 1 lands in table row 6 and y = 6 in row
                ' 11, which leaves row 12 for the next heading.
                Canvas.SetTop(newLabel, MarginT + (5.5 + y) * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
                vCnv.Children.Add(newLabel)

                ' x = 0 is the storm's Active tick, and x = 1..Idf are its depths for each return
                ' period.
                For x = 0 To Idf
                    newLabel = New Label
                    newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                    ' Column 0 is handled apart from the others because ActiveStorm holds one flag
                    ' per storm, while Precip holds one depth per storm and return period.
                    If x = 0 Then
                        If ActiveStorm(y) = True Then
                            newLabel.Content = ChrW(&H2714)
                        Else
                            newLabel.Content = ""
                        End If
                    Else
                        ' Precip is indexed by (storm, return period), and SCS storms occupy storm
                        ' rows 1-6.
                        newLabel.Content = Format(Precip(y, x), GetFormat(Precip(y, x)))
                    End If
                    newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    s = newLabel.DesiredSize
                    Canvas.SetTop(newLabel, MarginT + (5.5 + y) * RowHeight - s.Height * 0.5)
                    ' Values use the same centre formula as the headings, so each depth sits under
                    ' its return-period heading. x = 0 puts the tick in the Active column.
                    Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                    vCnv.Children.Add(newLabel)
                Next
            Next

            'Row header
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            ' The synthetic-storm heading sits in row 12, directly after the sixth SCS row in row
            ' 11, and on the band drawn at 12.5.
            newLabel.Content = "Synthetic Storms"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 12.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            'Merge cells
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "> IDF-Based Synthetic Storms"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 12.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.5 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Row data
            Dim DurB() As Integer = {0, 1, 2, 3, 6, 12, 24}
            For y = 1 To 6
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                ' The row label is the duration; for example, y = 4 prints "6-hr". These rows fill
                ' table rows 13 to 18.
                newLabel.Content = DurB(y).ToString & "-hr"
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + (12.5 + y) * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
                vCnv.Children.Add(newLabel)

                For x = 0 To Idf
                    newLabel = New Label
                    newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                    If x = 0 Then
                        ' IDF-based storms take their Active flag from ActiveStorm rows 7-12, but
                        ' their depths are computed below rather than read from Precip.
                        If ActiveStorm(y + 6) = True Then
                            newLabel.Content = ChrW(&H2714)
                        Else
                            newLabel.Content = ""
                        End If
                    Else
                        ' Depth is the intensity at the duration in minutes times the duration in
                        ' hours, so Intensity is treated as a rate per hour. Example: the 6-hr row
                        ' looks up Intensity(x, 360), and a rate of 0.5 gives a depth of 3.0.
                        Dim depth As Single = Intensity(x, DurB(y) * 60) * DurB(y)
                        ' The computed depth is formatted through GetFormat exactly like the
                        ' stored depths. Since depth is a Single, the format is chosen from this
                        ' one value.
                        newLabel.Content = Format(depth, GetFormat(depth))
                    End If
                    newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    s = newLabel.DesiredSize
                    Canvas.SetTop(newLabel, MarginT + (12.5 + y) * RowHeight - s.Height * 0.5)
                    Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                    vCnv.Children.Add(newLabel)
                Next
            Next

            'Row Header
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            ' The first Huff heading is in row 19, right after the last IDF-based row at 18.5 =
            ' 12.5 + 6.
            newLabel.Content = "Huff Distribution"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 19.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            'Merge cells
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "> 1st Quartile (0 to 6 hrs)"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 19.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.5 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Row data
            For y = 1 To 4
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                newLabel.Content = DurB(y).ToString & "-hr"
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + (19.5 + y) * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
                vCnv.Children.Add(newLabel)

                For x = 0 To Idf
                    newLabel = New Label
                    newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                    If x = 0 Then
                        ' First-quartile storms use storm rows 13-16.
                        If ActiveStorm(y + 12) = True Then
                            newLabel.Content = ChrW(&H2714)
                        Else
                            newLabel.Content = ""
                        End If
                    Else
                        ' These are depths for storm rows 13 to 16; for example, y = 4 reads
                        ' Precip(16, x).
                        newLabel.Content = Format(Precip(y + 12, x), GetFormat(Precip(y + 12, x)))
                    End If
                    newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    s = newLabel.DesiredSize
                    Canvas.SetTop(newLabel, MarginT + (19.5 + y) * RowHeight - s.Height * 0.5)
                    Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                    vCnv.Children.Add(newLabel)
                Next
            Next

            'Row header
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            ' The second-quartile heading is in row 24, directly after row 23, and on the band
            ' drawn at 24.5.
            newLabel.Content = "Huff Distribution"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 24.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            'Merge cells
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "> 2nd Quartile (>6 to 12 hrs)"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 24.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.5 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Row data
            Dim DurB2() As Integer = {0, 8, 12, 18, 24}
            ' This loop fills table rows 25 and 26 (24.5 + y) with storm rows 17 and 18.
            For y = 1 To 2
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                newLabel.Content = DurB2(y).ToString & "-hr"
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + (24.5 + y) * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
                vCnv.Children.Add(newLabel)

                For x = 0 To Idf
                    newLabel = New Label
                    newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                    If x = 0 Then
                        ' Second-quartile storms use storm rows 17-18.
                        If ActiveStorm(y + 16) = True Then
                            newLabel.Content = ChrW(&H2714)
                        Else
                            newLabel.Content = ""
                        End If
                    Else
                        newLabel.Content = Format(Precip(y + 16, x), GetFormat(Precip(y + 16, x)))
                    End If
                    newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    s = newLabel.DesiredSize
                    Canvas.SetTop(newLabel, MarginT + (24.5 + y) * RowHeight - s.Height * 0.5)
                    Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                    vCnv.Children.Add(newLabel)
                Next
            Next

            'Row Header
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "Huff Distribution"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 27.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            'Merge cells
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "> 3rd Quartile (>12 to 24 hrs)"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 27.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.5 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Row data
            For y = 3 To 4
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                newLabel.Content = DurB2(y).ToString & "-hr"
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                ' y starts at 3 so that it can index DurB2. As a result, 25.5 + y puts the rows at
                ' 28.5 and 29.5, directly under the heading at 27.5. These are storm rows 19-20.
                Canvas.SetTop(newLabel, MarginT + (25.5 + y) * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
                vCnv.Children.Add(newLabel)

                For x = 0 To Idf
                    newLabel = New Label
                    newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                    If x = 0 Then
                        ' The table row uses 25.5 + y and the storm row uses y + 16. These are two
                        ' separate offsets, and both must change if this block moves.
                        If ActiveStorm(y + 16) = True Then
                            newLabel.Content = ChrW(&H2714)
                        Else
                            newLabel.Content = ""
                        End If
                    Else
                        newLabel.Content = Format(Precip(y + 16, x), GetFormat(Precip(y + 16, x)))
                    End If
                    newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    s = newLabel.DesiredSize
                    Canvas.SetTop(newLabel, MarginT + (25.5 + y) * RowHeight - s.Height * 0.5)
                    Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                    vCnv.Children.Add(newLabel)
                Next
            Next

            'Custom Storms
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            ' The custom heading is in row 30, right after the third-quartile rows 28 and 29, and
            ' on the band drawn at 30.5.
            newLabel.Content = "Custom Storms"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 30.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            'Merge Cells
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "> Custom Storm Distributions"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 30.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.5 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Row data
            For y = 1 To 10
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                ' Custom storms use storm rows 21-30 for their names, flags and depths.
                newLabel.Content = DistName(y + 20)
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                ' y = 1 is centred at 31.5 rows and y = 10 at 40.5, the last row inside the box,
                ' whose bottom is at 41 rows.
                Canvas.SetTop(newLabel, MarginT + (30.5 + y) * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
                vCnv.Children.Add(newLabel)

                For x = 0 To Idf
                    newLabel = New Label
                    newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                    If x = 0 Then
                        If ActiveStorm(y + 20) = True Then
                            newLabel.Content = ChrW(&H2714)
                        Else
                            newLabel.Content = ""
                        End If
                    Else
                        newLabel.Content = Format(Precip(y + 20, x), GetFormat(Precip(y + 20, x)))
                    End If
                    newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    s = newLabel.DesiredSize
                    Canvas.SetTop(newLabel, MarginT + (30.5 + y) * RowHeight - s.Height * 0.5)
                    Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                    vCnv.Children.Add(newLabel)
                Next
            Next

            ' Whether the number is printed depends on Report.PageNos, but PageNo advances for
            ' every page either way.
            If Report.PageNos = True Then
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 12
                ' "##0" prints the number without leading zeros, after the configured prefix. The
                ' vertical position is in grid units, not rows.
                newLabel.Content = Report.Prefix & Format(PageNo, "##0")
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                ' The box bottom is MarginT + 41 × RowHeight, which is 40 grid units since 41 ×
                ' 0.975609756097561 ≈ 40.0. The number is therefore centred half a grid unit below
                ' the table, and 15 units from MarginL is the middle of the 30-unit box.
                Canvas.SetTop(newLabel, MarginT + 40.5 * _gridScale - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 15.0 * _gridScale - s.Width * 0.5)
                vCnv.Children.Add(newLabel)
            End If

            'Add watermark to report if necessary
            If My.Settings.IsReg = False Then AddWatermark(vCnv)

            'Save page to collection
            Dim cntnt As New PageContent
            ' IAddChild makes the FixedPage the child of this PageContent. A FixedPage can have
            ' only one parent, which is why every page is built as a new instance.
            DirectCast(cntnt, System.Windows.Markup.IAddChild).AddChild(newPage)
            ' pagecounter goes up before the ReDim, so the new slot exists when the page is stored
            ' into it.
            pagecounter = pagecounter + 1
            ' The array's upper bound follows pagecounter, so each page lands at the new counter
            ' value. ReDim Preserve copies the whole array once per page.
            ReDim Preserve savedpagecontent(pagecounter)
            savedpagecontent(pagecounter) = cntnt
            ' The page number is printed from PageNo before this increment, so on entry PageNo
            ' must already hold the number of this report's first page.
            PageNo = PageNo + 1

            '---------------------------------------------------------------------------------------------------------
            'Add next page
            MyReport.DocumentPaginator.PageSize = PageSize
            ' The second page holds the four Huff Indiana city blocks.
            newPage = New FixedPage
            ' PageSize still holds the same Size, so the second page has the same dimensions as
            ' the first.
            newPage.Width = PageSize.Width
            newPage.Height = PageSize.Height

            'Add Title Text
            vCnv = New Canvas
            ' The canvas again takes its size from the paginator, whose PageSize was set again
            ' just above, so the canvas and the page stay the same size.
            vCnv.Width = MyReport.DocumentPaginator.PageSize.Width
            vCnv.Height = MyReport.DocumentPaginator.PageSize.Height
            ' A new Canvas is needed because the first canvas already belongs to the first page.
            ' From here on, that page is reached only through savedpagecontent.
            newPage.Children.Add(vCnv)

            'Write report header
            newLabel = New Label
            newLabel.Foreground = Brushes.Black
            newLabel.FontFamily = New FontFamily("Arial")
            newLabel.FontSize = 24
            ' On the continuation pages the second header line gives only the units, without the
            ' program name and version.
            newLabel.Content = "Precipitation Report Cont'd"
            Canvas.SetTop(newLabel, MarginT)
            Canvas.SetLeft(newLabel, MarginL - 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Add project information
            newLabel = New Label
            newLabel.FontSize = 10
            newLabel.Content = "Precipitation filename: " & MainMod.PrecipFilename
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT)
            Canvas.SetLeft(newLabel, vCnv.Width - MarginR - s.Width + 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            newLabel = New Label
            newLabel.FontSize = 10
            If GoMetric Then
                newLabel.Content = "Rainfall totals in mm"
            Else
                newLabel.Content = "Rainfall totals in Inches"
            End If
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            ' The unit note uses the same vertical centring at MarginT + 2 grid units as the
            ' version line on page one.
            Canvas.SetTop(newLabel, MarginT + 2.0 * _gridScale - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL - 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            ' The license line is repeated here with the same 12-point centred placement as on
            ' page one, again only when the setting is non-empty.
            If My.Settings.License <> "" Then
                newLabel = New Label
                newLabel.FontSize = 12
                newLabel.Content = My.Settings.License
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + 2.0 * _gridScale - s.Height * 0.5)
                Canvas.SetLeft(newLabel, vCnv.Width * 0.5 - s.Width * 0.5)
                vCnv.Children.Add(newLabel)
            End If

            newLabel = New Label
            newLabel.FontSize = 10
            ' DateString is read again for this page.
            newLabel.Content = DateString
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 2.0 * _gridScale - s.Height * 0.5)
            Canvas.SetLeft(newLabel, vCnv.Width - MarginR - s.Width + 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Draw header bar
            gridLines = New Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            X1 = MarginL : Y1 = MarginT + 1.5 * _gridScale : X2 = X1 + 30.0 * _gridScale : Y2 = Y1
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Write column headers
            gridLines = New Path
            gridLines.StrokeThickness = RowHeight : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            ' The first band, at 5.5, shades the Indianapolis heading. It uses the same 24-unit
            ' span from the strip edge as the bands on page one.
            X1 = MarginL + 6.0 * _gridScale : Y1 = MarginT + 5.5 * RowHeight : X2 = X1 + 24.0 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            ' The bands at 5.5, 13.5, 21.5 and 29.5 match the vPos of the four Indiana city
            ' headings below. Each block is a heading plus seven rows, hence the steps of 8.
            Y1 = MarginT + 13.5 * RowHeight : sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Y1 = MarginT + 21.5 * RowHeight : sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Y1 = MarginT + 29.5 * RowHeight : sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Draw grid lines
            gridLines = New Path
            gridLines.StrokeThickness = RowHeight : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(200, Byte), CType(200, Byte), CType(200, Byte)))
            X1 = MarginL : Y1 = MarginT + 3.5 * RowHeight : X2 = X1 + vCnv.Width - MarginL - MarginR
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Vertical
            gridLines = New Path
            gridLines.StrokeThickness = _gridScale * 6 : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(200, Byte), CType(200, Byte), CType(200, Byte)))
            X1 = MarginL + 3.0 * _gridScale : Y1 = MarginT + 3 * RowHeight : X2 = X1 : Y2 = Y1 + 38.0 * RowHeight
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Grid vertical lines
            gridLines = New Path
            gridLines.StrokeThickness = 1 : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            Y1 = MarginT + 3 * RowHeight : Y2 = Y1 + 38.0 * RowHeight
            ' Page two draws the same nine rules, although only cells 0 to Idf receive labels; any
            ' rules past column Idf bound empty cells.
            For x = 0 To 8
                X1 = MarginL + 6.0 * _gridScale + x * ColWidth
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Embellish primary grid lines
            gridLines = New Path
            gridLines.StrokeThickness = 1 : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            X1 = MarginL : X2 = X1 + 30.0 * _gridScale : Y1 = MarginT + 3 * RowHeight : Y2 = Y1 + 38.0 * RowHeight
            ' The rule count is fixed at 36 and is not derived from the rows written. Rows 37 to
            ' 40 on this page therefore get rules but no content.
            For x = 1 To 36
                Y1 = MarginT + (4 + x) * RowHeight
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Next
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Horizontal
            gridLines = New Path
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            gridLines.StrokeThickness = 1 : sData = ""
            Y1 = MarginT + 4 * RowHeight : sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Embellish with box
            gridLines = New Path
            gridLines.Stroke = Brushes.DarkGray
            gridLines.StrokeThickness = 1 : sData = ""
            X1 = MarginL : Y1 = MarginT + 3 * RowHeight : X2 = X1 + 30.0 * _gridScale : Y2 = Y1 + 38.0 * RowHeight
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Blank table grid
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "Active"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 3.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + 0.5 * ColWidth - s.Width * 0.5)
            vCnv.Children.Add(newLabel)

            ' The return-period headings are repeated on each page from the same GetReturnPeriod
            ' calls as on page one.
            For x = 1 To Idf
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
                newLabel.Content = GetReturnPeriod(x) & "-yr" : newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + 3.5 * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                vCnv.Children.Add(newLabel)
            Next

            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "Active"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 4.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            For x = 1 To Idf
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                ' The Active flags per return period are repeated from ActiveP and match row 4 on
                ' page one.
                If ActiveP(x) = True Then
                    newLabel.Content = ChrW(&H2714)
                Else
                    newLabel.Content = ""
                End If
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + 4.5 * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                vCnv.Children.Add(newLabel)
            Next


            'Indiana storms
            Dim DurIn() As Integer = {0, 30, 1, 2, 3, 6, 12, 24}
            Dim PlaceName As String = ""
            Dim vPos As Single = 0.0
            Dim rowCnt As Integer = 0
            ' Each city takes eight table rows (a heading plus seven durations) and seven storm
            ' rows: Indianapolis 31-37, Evansville 38-44, Fort Wayne 45-51 and South Bend 52-58.
            ' vPos must step by 8 and rowCnt by 7 together.
            For k As Integer = 1 To 4
                Select Case k
                    ' The leading space makes the heading read "> " plus the city name, matching
                    ' the other section titles.
                    Case 1 : PlaceName = " Indianapolis" : vPos = 5.5 : rowCnt = 30
                    ' For example, k = 2 puts the heading at 13.5 and its rows at 14.5 to 20.5
                    ' (table rows 14 to 20), and with rowCnt = 37 it reads storm rows 38 to 44.
                    Case 2 : PlaceName = " Evansville" : vPos = 13.5 : rowCnt = 37
                    Case 3 : PlaceName = " Fort Wayne" : vPos = 21.5 : rowCnt = 44
                    Case 4 : PlaceName = " South Bend" : vPos = 29.5 : rowCnt = 51
                End Select

                'Header row
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
                ' Each city block repeats "Huff Indiana" in the strip; only the title in the band
                ' names the city.
                newLabel.Content = "Huff Indiana"
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + vPos * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
                vCnv.Children.Add(newLabel)

                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
                ' Content becomes ">" followed by PlaceName; for example, k = 3 gives "> Fort
                ' Wayne".
                newLabel.Content = ">" & PlaceName
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + vPos * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.5 * _gridScale)
                vCnv.Children.Add(newLabel)

                ' There are seven rows per city: the heading is at vPos and the durations at vPos
                ' + 1 to vPos + 7.
                For y = 1 To 7
                    newLabel = New Label
                    newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                    ' y = 1 is the only duration in minutes: DurIn(1) = 30 prints "30-min", while
                    ' y = 2 prints "1-hr".
                    If y = 1 Then
                        newLabel.Content = DurIn(y).ToString & "-min"
                    Else
                        newLabel.Content = DurIn(y).ToString & "-hr"
                    End If
                    newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    s = newLabel.DesiredSize
                    ' With vPos = 5.5, y = 1 is centred at 6.5, which is table row 6. With vPos =
                    ' 29.5, y = 7 lands in row 36, the last row used on this page.
                    Canvas.SetTop(newLabel, MarginT + (vPos + y) * RowHeight - s.Height * 0.5)
                    Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
                    vCnv.Children.Add(newLabel)

                    For x = 0 To Idf
                        newLabel = New Label
                        newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                        If x = 0 Then
                            ' y + rowCnt gives the storm row; for example, k = 4 and y = 7 read
                            ' ActiveStorm(58), the last Indiana storm.
                            If ActiveStorm(y + rowCnt) = True Then
                                newLabel.Content = ChrW(&H2714)
                            Else
                                newLabel.Content = ""
                            End If
                        Else
                            ' Depths use the same storm row, so Precip(y + rowCnt, x) pairs with
                            ' the tick drawn in column 0 of the same table row.
                            newLabel.Content = Format(Precip(y + rowCnt, x), GetFormat(Precip(y + rowCnt, x)))
                        End If
                        newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        s = newLabel.DesiredSize
                        Canvas.SetTop(newLabel, MarginT + (vPos + y) * RowHeight - s.Height * 0.5)
                        Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                        vCnv.Children.Add(newLabel)
                    Next
                Next
            Next

            ' This page's number is PageNo after one increment, so it is one more than the number
            ' printed on page one.
            If Report.PageNos = True Then
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 12
                newLabel.Content = Report.Prefix & Format(PageNo, "##0")
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + 40.5 * _gridScale - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 15.0 * _gridScale - s.Width * 0.5)
                vCnv.Children.Add(newLabel)
            End If

            'Add watermark to report if necessary
            If My.Settings.IsReg = False Then AddWatermark(vCnv)

            'Save page to collection
            cntnt = New PageContent
            DirectCast(cntnt, System.Windows.Markup.IAddChild).AddChild(newPage)
            ' The second page is stored with the same steps as the first: a new PageContent, then
            ' the counter increment, the array growth and the PageNo step.
            pagecounter = pagecounter + 1
            ReDim Preserve savedpagecontent(pagecounter)
            savedpagecontent(pagecounter) = cntnt
            ' PageNo now holds the number the third page will print.
            PageNo = PageNo + 1

            '---------------------------------------------------------------------------------------------------------
            'Add next page
            MyReport.DocumentPaginator.PageSize = PageSize
            ' The third page holds the NRCS, FDOT and Austin storms.
            newPage = New FixedPage
            newPage.Width = PageSize.Width
            newPage.Height = PageSize.Height

            'Add Title Text
            vCnv = New Canvas
            vCnv.Width = MyReport.DocumentPaginator.PageSize.Width
            vCnv.Height = MyReport.DocumentPaginator.PageSize.Height
            newPage.Children.Add(vCnv)

            'Write report header
            newLabel = New Label
            newLabel.Foreground = Brushes.Black
            newLabel.FontFamily = New FontFamily("Arial")
            newLabel.FontSize = 24
            ' The third page repeats the continuation title. Its header adds the unit note and the
            ' date, but no license label is added on this page.
            newLabel.Content = "Precipitation Report Cont'd"
            Canvas.SetTop(newLabel, MarginT)
            Canvas.SetLeft(newLabel, MarginL - 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Add project information
            newLabel = New Label
            newLabel.FontSize = 10
            newLabel.Content = "Precipitation filename: " & MainMod.PrecipFilename
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT)
            Canvas.SetLeft(newLabel, vCnv.Width - MarginR - s.Width + 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            newLabel = New Label
            newLabel.FontSize = 10
            If GoMetric Then
                newLabel.Content = "Rainfall totals in mm"
            Else
                newLabel.Content = "Rainfall totals in Inches"
            End If
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 2.0 * _gridScale - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL - 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            newLabel = New Label
            newLabel.FontSize = 10
            newLabel.Content = DateString
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 2.0 * _gridScale - s.Height * 0.5)
            Canvas.SetLeft(newLabel, vCnv.Width - MarginR - s.Width + 0.25 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Draw header bar
            gridLines = New Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            X1 = MarginL : Y1 = MarginT + 1.5 * _gridScale : X2 = X1 + 30.0 * _gridScale : Y2 = Y1
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Write column headers
            gridLines = New Path
            gridLines.StrokeThickness = RowHeight : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            ' Only one section band is drawn here. The FDOT and Austin bands come further down,
            ' after the NRCS rows and before their own labels.
            X1 = MarginL + 6.0 * _gridScale : Y1 = MarginT + 5.5 * RowHeight : X2 = X1 + 24.0 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Draw grid lines
            gridLines = New Path
            gridLines.StrokeThickness = RowHeight : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(200, Byte), CType(200, Byte), CType(200, Byte)))
            X1 = MarginL : Y1 = MarginT + 3.5 * RowHeight : X2 = X1 + vCnv.Width - MarginL - MarginR
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Vertical
            gridLines = New Path
            gridLines.StrokeThickness = _gridScale * 6 : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(200, Byte), CType(200, Byte), CType(200, Byte)))
            ' The shaded strip still covers all 38 rows, although the last data row on this page
            ' is row 36.
            X1 = MarginL + 3.0 * _gridScale : Y1 = MarginT + 3 * RowHeight : X2 = X1 : Y2 = Y1 + 38.0 * RowHeight
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Grid vertical lines
            gridLines = New Path
            gridLines.StrokeThickness = 1 : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            Y1 = MarginT + 3 * RowHeight : Y2 = Y1 + 38.0 * RowHeight
            For x = 0 To 8
                X1 = MarginL + 6.0 * _gridScale + x * ColWidth
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Embellish primary grid lines
            gridLines = New Path
            gridLines.StrokeThickness = 1 : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            X1 = MarginL : X2 = X1 + 30.0 * _gridScale : Y1 = MarginT + 3 * RowHeight : Y2 = Y1 + 38.0 * RowHeight
            ' As on page two, rows 37 to 40 get rules under the last Austin row even though
            ' nothing is printed in them.
            For x = 1 To 36
                Y1 = MarginT + (4 + x) * RowHeight
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Next
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Horizontal
            gridLines = New Path
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            gridLines.StrokeThickness = 1 : sData = ""
            Y1 = MarginT + 4 * RowHeight : sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Embellish with box
            gridLines = New Path
            gridLines.Stroke = Brushes.DarkGray
            gridLines.StrokeThickness = 1 : sData = ""
            X1 = MarginL : Y1 = MarginT + 3 * RowHeight : X2 = X1 + 30.0 * _gridScale : Y2 = Y1 + 38.0 * RowHeight
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture) : sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Blank table grid
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "Active"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 3.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + 0.5 * ColWidth - s.Width * 0.5)
            vCnv.Children.Add(newLabel)

            For x = 1 To Idf
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
                newLabel.Content = GetReturnPeriod(x) & "-yr" : newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + 3.5 * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                vCnv.Children.Add(newLabel)
            Next

            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "Active"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 4.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            For x = 1 To Idf
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                If ActiveP(x) = True Then
                    newLabel.Content = ChrW(&H2714)
                Else
                    newLabel.Content = ""
                End If
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + 4.5 * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                vCnv.Children.Add(newLabel)
            Next

            'Row header
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            ' The NRCS heading is in row 5, matching the band at 5.5 drawn above.
            newLabel.Content = "NRCS Storms"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 5.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            'Merge Cells
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "> NRCS Dimensionless Storms"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 5.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.5 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Row data
            For y = 1 To 20
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                ' Every NRCS name gets ", 24-hr" appended; unlike the SCS block, the first row is
                ' not treated differently.
                newLabel.Content = DistName(59 + y)
                newLabel.Content = newLabel.Content & ", 24-hr"
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + (5.5 + y) * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
                vCnv.Children.Add(newLabel)

                For x = 0 To Idf
                    newLabel = New Label
                    newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                    If x = 0 Then
                        If ActiveStorm(59 + y) = True Then
                            newLabel.Content = ChrW(&H2714)
                        Else
                            newLabel.Content = ""
                        End If
                    Else
                        ' For example, y = 20 reads Precip(79, x), the last NRCS storm; the FDOT
                        ' storms start at storm row 80, right after it.
                        newLabel.Content = Format(Precip(59 + y, x), GetFormat(Precip(59 + y, x)))
                    End If
                    newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    s = newLabel.DesiredSize
                    Canvas.SetTop(newLabel, MarginT + (5.5 + y) * RowHeight - s.Height * 0.5)
                    Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                    vCnv.Children.Add(newLabel)
                Next
            Next

            'Embellish grid lines
            gridLines = New Path
            ' This band shades the FDOT heading in row 26, directly after the last NRCS row. It
            ' has to be added before the FDOT labels, or it would paint over them.
            gridLines.StrokeThickness = RowHeight : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            ' The band is centred at 26.5 rows, so it covers table row 26, the FDOT heading row.
            X1 = MarginL + 6.0 * _gridScale : Y1 = MarginT + 26.5 * RowHeight : X2 = X1 + 24.0 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Row header
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "FDOT Storms"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 26.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            'Merge Cells
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "> Florida DOT Storms"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 26.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.5 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Row data
            For y = 1 To 7
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                ' DistName(79 + y) for y = 1..7 reads names 80 to 86, the same storm rows the
                ' flags and depths below use.
                newLabel.Content = DistName(79 + y)
                ' FDOT and Austin rows take their duration label from StmDur instead of a fixed
                ' list.
                newLabel.Content = newLabel.Content & ", " & StmDur(79 + y).ToString & "-hr"
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                ' FDOT rows sit at 27 to 33. The position offset 26.5 and the storm offset 79 must
                ' move together if the number of NRCS rows changes.
                Canvas.SetTop(newLabel, MarginT + (26.5 + y) * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
                vCnv.Children.Add(newLabel)

                For x = 0 To Idf
                    newLabel = New Label
                    newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                    If x = 0 Then
                        ' FDOT storms use storm rows 80-86, in table rows 27-33.
                        If ActiveStorm(79 + y) = True Then
                            newLabel.Content = ChrW(&H2714)
                        Else
                            newLabel.Content = ""
                        End If
                    Else
                        ' These are depths from Precip(80..86, x), formatted per value through
                        ' GetFormat like every other stored depth.
                        newLabel.Content = Format(Precip(79 + y, x), GetFormat(Precip(79 + y, x)))
                    End If
                    newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    s = newLabel.DesiredSize
                    Canvas.SetTop(newLabel, MarginT + (26.5 + y) * RowHeight - s.Height * 0.5)
                    Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                    vCnv.Children.Add(newLabel)
                Next
            Next

            'Embellish grid lines
            gridLines = New Path
            gridLines.StrokeThickness = RowHeight : sData = ""
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(CType(235, Byte), CType(235, Byte), CType(235, Byte)))
            ' The Austin heading band is row 34, right after the seventh FDOT row.
            X1 = MarginL + 6.0 * _gridScale : Y1 = MarginT + 34.5 * RowHeight : X2 = X1 + 24.0 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture) : sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            vCnv.Children.Add(gridLines)

            'Row header
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            ' The Austin heading is in row 34, matching the band drawn at 34.5.
            newLabel.Content = "Austin Storms"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 34.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
            vCnv.Children.Add(newLabel)

            'Merge Cells
            newLabel = New Label
            newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 10
            newLabel.Content = "> Austin Frequency Storms"
            newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            s = newLabel.DesiredSize
            Canvas.SetTop(newLabel, MarginT + 34.5 * RowHeight - s.Height * 0.5)
            Canvas.SetLeft(newLabel, MarginL + 6.5 * _gridScale)
            vCnv.Children.Add(newLabel)

            'Row data
            For y = 1 To 2
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                ' The names come from DistName(87) and DistName(88), each followed by its StmDur
                ' value and "-hr"; for example, a StmDur of 24 gives ", 24-hr".
                newLabel.Content = DistName(86 + y)
                newLabel.Content = newLabel.Content & ", " & StmDur(86 + y).ToString & "-hr"
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                ' The Austin rows are table rows 35 and 36; rows 37 to 40 stay empty inside the
                ' box on this page.
                Canvas.SetTop(newLabel, MarginT + (34.5 + y) * RowHeight - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale - s.Width)
                vCnv.Children.Add(newLabel)

                For x = 0 To Idf
                    newLabel = New Label
                    newLabel.FontFamily = New FontFamily("Arial") : newLabel.FontSize = 10
                    If x = 0 Then
                        ' Austin storms use storm rows 87-88, in table rows 35-36.
                        If ActiveStorm(86 + y) = True Then
                            newLabel.Content = ChrW(&H2714)
                        Else
                            newLabel.Content = ""
                        End If
                    Else
                        newLabel.Content = Format(Precip(86 + y, x), GetFormat(Precip(86 + y, x)))
                    End If
                    newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    s = newLabel.DesiredSize
                    Canvas.SetTop(newLabel, MarginT + (34.5 + y) * RowHeight - s.Height * 0.5)
                    Canvas.SetLeft(newLabel, MarginL + 6.0 * _gridScale + (x + 0.5) * ColWidth - s.Width * 0.5)
                    vCnv.Children.Add(newLabel)
                Next
            Next

            If Report.PageNos = True Then
                newLabel = New Label
                newLabel.FontFamily = New FontFamily("Arial Bold") : newLabel.FontSize = 12
                ' This page's number is two above the first page's number; after this page PageNo
                ' has been advanced three times in this call.
                newLabel.Content = Report.Prefix & Format(PageNo, "##0")
                newLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                s = newLabel.DesiredSize
                Canvas.SetTop(newLabel, MarginT + 40.5 * _gridScale - s.Height * 0.5)
                Canvas.SetLeft(newLabel, MarginL + 15.0 * _gridScale - s.Width * 0.5)
                vCnv.Children.Add(newLabel)
            End If

            'Add watermark to report if necessary
            If My.Settings.IsReg = False Then AddWatermark(vCnv)

            'Save page to collection
            cntnt = New PageContent
            ' The third page is stored the same way, and the array's last slot now holds it.
            DirectCast(cntnt, System.Windows.Markup.IAddChild).AddChild(newPage)
            pagecounter = pagecounter + 1
            ReDim Preserve savedpagecontent(pagecounter)
            savedpagecontent(pagecounter) = cntnt
            PageNo = PageNo + 1


        Catch ex As Exception
            ' Any failure only shows its message and skips the rest of the method. Pages saved
            ' before the failure stay in savedpagecontent, with pagecounter and PageNo already
            ' advanced.
            MsgBox(ex.Message)
        Finally

        End Try
    End Sub

End Class
