Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization
Imports C1.WPF.C1Chart

Partial Public Class PondReportWindow
    Inherits Window

#Region "Stage-Storage Report"
    ''' <summary>
    ''' Builds one fixed page for each storage type that pond PNo uses, ordered by each type's
    ''' bottom elevation, and appends each page to savedpagecontent. Layout is in grid units of
    ''' _gridScale measured from MarginL and MarginT. The content area is 30 units wide, and the
    ''' outlined box runs from 5 to 40 units down.
    ''' </summary>
    Sub BuildStageStorReport(ByVal PNo As Integer)
        ' 816 × 1056 device-independent pixels at 96 per inch is a US Letter sheet, 8.5 × 11
        ' inches. The paginator page size, the FixedPage and the canvas all take this size.
        Dim sz As New Size(816, 1056)
        ' This is the height of one stage/storage table row. With _gridScale 10, rows sit 6.7
        ' apart. The zebra stripes and every table value use this same step, so changing it moves
        ' both.
        Dim HtDivisions As Single = 0.67 * _gridScale
        Dim sTitle As String = ""
        ' The sort, every page and every table value all run inside one Try. sz and HtDivisions
        ' are set before it, so every page built by one call shares the same page size and row
        ' step. Pages are appended in sorted elevation order, not in storage-type index order.
        Try
            'sort four storage elevations to figure out which one is which
            Dim StorElev As Single() = New Single(3) {}
            ' Row 0 of Elev holds the value used here as each type's bottom elevation. Copying it
            ' into StorElev before sorting leaves Elev itself untouched, so every later lookup by
            ' type index still reads the original order.
            For X = 0 To 3
                StorElev(X) = Elev(X, 0, PNo)
            Next
            ' Array.Sort orders the copies from lowest to highest. A bottom elevation of 0 sorts
            ' ahead of every positive elevation. With bottoms 100, 0, 95, 0 the sorted list is 0,
            ' 0, 95, 100, so both zero-bottom types take the first two slots before the others.
            Array.Sort(StorElev)
            ' StorSort(Y) is the storage type index whose bottom elevation is the Y-th lowest.
            Dim StorSort As Integer() = New Integer(3) {}
            ' A new Boolean array starts all False, so every type index is free at the start. The
            ' array is local, so each call to this method begins with fresh flags and earlier
            ' calls leave nothing behind.
            Dim StorUsed As Boolean() = New Boolean(3) {}
            ' The outer loop fills the sorted slots in order, lowest elevation first. The inner
            ' loop then finds which type index owns each slot's elevation.
            For Y = 0 To 3
                ' Type indices are scanned from 0 upward. When several unused types share a bottom
                ' elevation, the lowest index takes the earlier slot, so equal bottoms keep their
                ' ascending index order in the page sequence.
                For X = 0 To 3
                    ' StorUsed stops two types with equal bottom elevations from both mapping to
                    ' the first match. Example: bottoms 100, 0, 95, 0 sort to 0, 0, 95, 100 and
                    ' give StorSort = 1, 3, 2, 0. Without the flag the result would be 1, 1, 2, 0,
                    ' and type 3 would never print while type 1 printed twice. Exact Single
                    ' equality is sound here because StorElev holds copies of the very values
                    ' being compared.
                    If Not StorUsed(X) AndAlso Elev(X, 0, PNo) = StorElev(Y) Then
                        ' StorElev holds exactly the four values being compared, so each slot
                        ' finds one still-unused match. For finite elevations StorSort therefore
                        ' ends as an ordering of 0 to 3 in which each index appears once.
                        StorSort(Y) = X
                        StorUsed(X) = True
                        ' Exit For stops the scan at the first free match, so one slot never
                        ' claims two types. Without it, a later equal index would overwrite
                        ' StorSort(Y), and the earlier index would stay flagged but never be
                        ' placed.
                        Exit For
                    End If
                Next
            Next

            ' N is declared once, outside the page loop. It is reassigned from StorSort at the top
            ' of each pass, before any lookup uses it.
            Dim N As Integer
            ' SeqNo walks the sorted order. N is the storage type index used for every Elev, Stg,
            ' Cnt, Ins and Ts lookup, and for the Select Case on inputs.
            For SeqNo = 0 To 3
                ' Pages follow the slot order, not the type index. Example: StorSort 1, 3, 2, 0
                ' with only types 0 and 2 in use gives a type 2 page and then a type 0 page. The
                ' type with the lower bottom elevation prints first.
                N = StorSort(SeqNo)
                ' Types the pond does not use are skipped before anything is built, so they
                ' produce no page and do not advance PageNo.
                If Not StorageType(N, PNo) Then Continue For

                ' This is set on every pass. The canvas size is read back from the paginator, so
                ' this must come before the canvas is sized.
                myReport.DocumentPaginator.PageSize = sz

                Dim fd As New FixedPage
                fd.Width = sz.Width
                fd.Height = sz.Height

                ' All page content goes on this one Canvas at absolute positions; the FixedPage
                ' only hosts it.
                Dim pageCanvas As Canvas = New Canvas()
                ' Read back from the paginator, which was just set to sz, so the canvas always
                ' matches the FixedPage.
                pageCanvas.Width = myReport.DocumentPaginator.PageSize.Width
                ' Height is read back the same way. The right-aligned labels and the chart size
                ' further down are computed from pageCanvas.Width and pageCanvas.Height, so they
                ' follow whatever size is set here.
                pageCanvas.Height = myReport.DocumentPaginator.PageSize.Height
                ' The canvas is attached to the page before anything is drawn on it. Labels and
                ' paths added afterwards still appear, because the page holds this same canvas
                ' object.
                fd.Children.Add(pageCanvas)
                ' lbl is reused for every label on the page. Assigning a New Label to it does not
                ' remove the previous one, because that label is already held in the canvas's
                ' Children collection.
                Dim lbl As Label

                'draw title
                lbl = New Label
                ' The title sets its foreground and font family explicitly. Several later labels
                ' set only FontSize and keep the Label defaults for the rest.
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New FontFamily("Arial")
                ' At 24 points the title is the largest text on the page. The pond name and the
                ' section headings use 18, and the table text uses 10 to 14.
                lbl.FontSize = 24
                lbl.Content = "Pond Report"
                ' The title sits at the top margin. Labels placed at the left margin are shifted
                ' 0.25 grid units left.
                Canvas.SetTop(lbl, MarginT)
                Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
                ' A Canvas draws children without a ZIndex in the order they are added, so later
                ' items paint over earlier ones. The page relies on this order: shaded bands
                ' first, then black rules, then text on top.
                pageCanvas.Children.Add(lbl)

                ' Left out when ProjTitle is empty, so the top-right slot stays blank rather than
                ' showing a bare "Project Name: ".
                If ProjTitle <> "" Then
                    lbl = New Label
                    lbl.FontSize = 10
                    ' The project name takes the top-right slot at MarginT, level with the report
                    ' title on the left.
                    lbl.Content = "Project Name: " & ProjTitle
                    ' A label has no size until it is measured. Measuring against an unbounded
                    ' size gives its natural width and height, which are then used to right-align
                    ' or centre it. A Canvas never constrains its children, so this matches how
                    ' the label will lay out once added.
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    ' DesiredSize covers the label's padding and border as well as its text.
                    ' Alignment is therefore done on the label's whole box rather than on the
                    ' glyphs themselves.
                    Dim sz1 As Size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT)
                    ' Right-aligned: the label's right edge lands 0.25 grid units past the right
                    ' margin, mirroring the −0.25 shift on left-margin labels. Example: page width
                    ' 816, MarginR 48, label width 150 and _gridScale 10 give a left edge of 816 −
                    ' 48 − 150 + 2.5 = 620.5.
                    Canvas.SetLeft(lbl, pageCanvas.Width - MarginR - sz1.Width + 0.25 * _gridScale)
                    pageCanvas.Children.Add(lbl)
                End If

                lbl = New Label
                lbl.FontSize = 10
                ' The program name and AppVersion share one label. It sits on the left under the
                ' report title.
                lbl.Content = "VeldaTix " & AppVersion
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim sz2 As Size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 2 * _gridScale - sz2.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
                pageCanvas.Children.Add(lbl)

                ' Omitted when no file name is set.
                If HysFilename <> "" Then
                    lbl = New Label
                    lbl.FontSize = 10
                    lbl.Content = "File: " & HysFilename
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    ' sz2 is overwritten here. Its earlier value was needed only to place the
                    ' version label, which is already positioned on the canvas.
                    sz2 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 1 * _gridScale - sz2.Height * 0.5)
                    ' This is the same right-alignment formula as the project name, so the file
                    ' name's right edge lines up with it whatever the length of the text.
                    Canvas.SetLeft(lbl, pageCanvas.Width - MarginR - sz2.Width + 0.25 * _gridScale)
                    pageCanvas.Children.Add(lbl)
                End If

                lbl = New Label
                lbl.FontSize = 10
                ' DateString gives the current system date as text, so each printing shows the day
                ' it was produced.
                lbl.Content = DateString
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz2 = lbl.DesiredSize
                ' The date is centred on the same 2-unit line as the version label, so the second
                ' header row has the version on the left and the date on the right.
                Canvas.SetTop(lbl, MarginT + 2 * _gridScale - sz2.Height * 0.5)
                Canvas.SetLeft(lbl, pageCanvas.Width - MarginR - sz2.Width + 0.25 * _gridScale)
                pageCanvas.Children.Add(lbl)

                'add POND name
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                ' Each path builds its geometry by appending commands to this string. Without the
                ' reset, the previous shape's commands would be parsed again into the new path and
                ' drawn a second time in its stroke.
                sData = ""
                ' A black rule under the header block, 1.5 units down and the full 30-unit content
                ' width. MarginL + 30 grid units is the right edge used by every box, rule and
                ' right-aligned heading on the page.
                X1 = MarginL
                Y1 = MarginT + 1.5 * _gridScale
                X2 = X1 + 30 * _gridScale
                Y2 = Y1
                ' Path data is geometry mini-language text: "M x,y" moves, "H x" draws
                ' horizontally and "V y" draws vertically.
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " H " & X2.ToString(CultureInfo.InvariantCulture)
                ' Coordinates are formatted with the invariant culture so the decimal separator is
                ' always a period. Under a culture that writes decimals with a comma, a value such
                ' as 12,5 would reach Geometry.Parse as two numbers, and the path would not match
                ' the intended coordinates.
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 18
                ' Rv(PNo) is printed as given. If it is empty, the label is blank, and
                ' PlotStageStorage, called later for this page, also hides the chart because Rv is
                ' empty.
                lbl.Content = Rv(PNo)
                ' The pond name and the "Stage-Storage" heading share the row 3 units down.
                Canvas.SetTop(lbl, MarginT + 3 * _gridScale)
                Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
                pageCanvas.Children.Add(lbl)

                lbl = New Label
                lbl.Foreground = Brushes.Black
                ' The bold face is requested through the family name "Arial Bold" rather than by
                ' setting FontWeight.
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 18
                lbl.Content = "Stage-Storage"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim sz3 As Size = lbl.DesiredSize
                ' The heading uses the pond name's top, so the two 18-point labels sit on one row
                ' at opposite ends of the content width.
                Canvas.SetTop(lbl, MarginT + 3 * _gridScale)
                ' The heading's right edge lands exactly on the 30-unit content edge, with no 0.25
                ' shift.
                Canvas.SetLeft(lbl, MarginL + 30 * _gridScale - sz3.Width)
                pageCanvas.Children.Add(lbl)

                'add INPUTS table
                gridLines = New Path
                ' Background shading is drawn first so that the black grid lines and the text
                ' added later paint over it. This 1-unit-thick line at 5.5 fills the band from 5
                ' to 6 across the input column, behind its title.
                gridLines.StrokeThickness = _gridScale * 1
                sData = ""
                ' Grey 235 is the light shading; grey 200 is the darker description-column and
                ' input-heading bands.
                gridLines.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
                ' The band runs from MarginL to MarginL + 13 units. That is the full width of the
                ' input table, which ends at the heavy divider drawn later at 13.
                X1 = MarginL
                Y1 = MarginT + 5.5 * _gridScale
                X2 = X1 + 13 * _gridScale
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " H " & X2.ToString(CultureInfo.InvariantCulture)
                ' Paths keep the default flat line caps, so a thick stroke stops exactly at its
                ' end points. The shaded bands therefore do not overhang the table edges or the
                ' divider at 13.
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                gridLines = New Path
                ' This 1.5-unit-thick line at 6.75 fills the band from 6 to 7.5. That is the
                ' header band of the stage/storage table, from 13 to 30.
                gridLines.StrokeThickness = _gridScale * 1.5
                sData = ""
                gridLines.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
                ' The header band starts at 13, where the stage/storage table begins. Adding 17
                ' units reaches the 30-unit right edge.
                X1 = MarginL + 13 * _gridScale
                Y1 = MarginT + 6.75 * _gridScale
                X2 = X1 + 17 * _gridScale
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " H " & X2.ToString(CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                gridLines = New Path
                ' A stroke is centred on its path, so a 9-unit-thick vertical line at 4.5 shades
                ' the band from 0 to 9. That band is the description column of the input table,
                ' from 6 to 22 units down.
                gridLines.StrokeThickness = _gridScale * 9
                sData = ""
                gridLines.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(200, 200, 200))
                X1 = MarginL + 4.5 * _gridScale
                ' The darker column starts at 6 units, so the lighter title band between 5 and 6
                ' above it keeps its own shade.
                Y1 = MarginT + 6 * _gridScale
                X2 = X1
                Y2 = Y1 + 16 * _gridScale
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " V " & Y2.ToString(CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                gridLines = New Path
                ' A darker 1-unit band from 6 to 7 over the input value column (9 to 13), behind
                ' the "Input" heading.
                gridLines.StrokeThickness = _gridScale * 1
                sData = ""
                gridLines.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(200, 200, 200))
                X1 = MarginL + 9 * _gridScale
                ' 6.5 is the centre of the band from 6 to 7. A 1-unit stroke centred there fills
                ' that band exactly.
                Y1 = MarginT + 6.5 * _gridScale
                X2 = X1 + 4 * _gridScale
                Y2 = Y1
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " H " & X2.ToString(CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                gridLines = New Path
                ' This stroke is 1 device-independent pixel and is not scaled by _gridScale. It
                ' stays a hairline at any grid scale, unlike the shaded bands above, whose
                ' thickness is multiplied by _gridScale.
                gridLines.StrokeThickness = 1
                sData = ""
                gridLines.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
                X1 = MarginL
                X2 = X1 + 9 * _gridScale
                Y1 = MarginT + 6 * _gridScale
                Y2 = MarginT + 22 * _gridScale
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                ' The V command draws from (X1, Y1) straight down to Y2. The result is a light
                ' vertical line along the left margin from 6 to 22 units down.
                sData &= " V " & Y2.ToString(CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                gridLines = New Path
                gridLines.StrokeThickness = 1
                sData = ""
                gridLines.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
                ' Light rules sit at every whole grid unit from 6 to 22 across the input column:
                ' 17 lines forming 16 rows. Input row k is centred at k + 0.5, between the rules
                ' at k and k + 1.
                X1 = MarginL
                X2 = X1 + 13 * _gridScale
                ' Here X counts whole grid units, not table rows. The same variable is reused
                ' later for the stripes and the table rows.
                For X = 6 To 22
                    Y1 = MarginT + X * _gridScale
                    ' Each pass appends one more move and one horizontal line to the same string.
                    ' All 17 light rules therefore become one Path with one shared stroke.
                    sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                    sData &= " H " & X2.ToString(CultureInfo.InvariantCulture)
                Next
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                ' Every other table row, starting with row 1, gets a stripe one row tall, centred
                ' on that row's text line. Stripes are drawn for all Grows rows whether or not the
                ' pond fills them.
                For X = 1 To Grows Step 2
                    ' Each stripe is its own Path, created inside the loop, so every stripe gets
                    ' the row-height stroke set just below.
                    gridLines = New Path
                    ' A stroke as thick as HtDivisions, centred on the row's centre line, covers
                    ' half a row above and half a row below. It therefore fills exactly one table
                    ' row.
                    gridLines.StrokeThickness = HtDivisions
                    sData = ""
                    gridLines.Stroke = New SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
                    ' Stripes span 13 to 30 units, the full width of the stage/storage table.
                    X1 = MarginL + 13 * _gridScale
                    ' This uses the same row formula as the table values: row X is centred at 8
                    ' grid units plus X × HtDivisions. With _gridScale 10, row 3 is centred at 80
                    ' + 20.1 = 100.1 below MarginT, and its stripe spans 96.75 to 103.45.
                    Y1 = MarginT + 8 * _gridScale + X * HtDivisions
                    X2 = X1 + 17 * _gridScale
                    sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                    sData &= " H " & X2.ToString(CultureInfo.InvariantCulture)
                    gridLines.Data = Geometry.Parse(sData)
                    pageCanvas.Children.Add(gridLines)
                Next

                'finish off table grid
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                X1 = MarginL
                Y1 = MarginT + 5 * _gridScale
                X2 = X1 + 30 * _gridScale
                Y2 = MarginT + 40 * _gridScale
                ' The closed box is traced as one string. It runs right along the top at 5 units,
                ' down the right edge to 40, left along the bottom, and back up the left edge to
                ' the start.
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " H " & X2.ToString(CultureInfo.InvariantCulture)
                sData &= " V " & Y2.ToString(CultureInfo.InvariantCulture)
                sData &= " H " & X1.ToString(CultureInfo.InvariantCulture)
                sData &= " V " & Y1.ToString(CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                ' The box is added after all the shading, so its black edges paint over the bands
                ' wherever they meet.
                pageCanvas.Children.Add(gridLines)

                ' A full-width rule at 22 units marks the bottom of both tables; the chart title
                ' and the chart sit below it.
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                X1 = MarginL + 0
                Y1 = MarginT + 22 * _gridScale
                X2 = X1 + 30 * _gridScale
                Y2 = Y1
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " H " & X2.ToString(CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                ' A heavier divider at 13 units separates the input table from the stage/storage
                ' table, running from the top of the box down to the 22-unit rule.
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 2
                sData = ""
                X1 = MarginL + 13 * _gridScale
                Y1 = MarginT + 5 * _gridScale
                X2 = X1
                Y2 = MarginT + 22 * _gridScale
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " V " & Y2.ToString(CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                ' Rules at 6 and 7.5 bound the two-line column header of the stage/storage table.
                ' The first data row is centred at 8, just under it.
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                X1 = MarginL + 13 * _gridScale
                Y1 = MarginT + 6 * _gridScale
                X2 = MarginL + 30 * _gridScale
                Y2 = Y1
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " H " & X2.ToString(CultureInfo.InvariantCulture)
                Y1 = MarginT + 7.5 * _gridScale
                Y2 = Y1
                ' A second M starts a separate subpath inside the same geometry. Both header rules
                ' therefore belong to one Path and share its stroke.
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " H " & X2.ToString(CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                ' Column dividers at 15, 18, 22 and 26 split the stage/storage table into five
                ' columns: 13–15, 15–18, 18–22, 22–26 and 26–30. Headings and values are centred
                ' on the midpoints 14, 16.5, 20, 24 and 28. Moving a divider means moving its
                ' heading and value offsets as well.
                X1 = MarginL + 15 * _gridScale
                Y1 = MarginT + 6 * _gridScale
                Y2 = MarginT + 22 * _gridScale
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " V " & Y2.ToString(CultureInfo.InvariantCulture)
                ' Y1 and Y2 stay fixed while X1 moves. Each M and V pair draws one full-height
                ' divider from 6 down to 22 units.
                X1 = MarginL + 18 * _gridScale
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " V " & Y2.ToString(CultureInfo.InvariantCulture)
                X1 = MarginL + 22 * _gridScale
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " V " & Y2.ToString(CultureInfo.InvariantCulture)
                X1 = MarginL + 26 * _gridScale
                sData &= " M " & X1.ToString(CultureInfo.InvariantCulture) & "," & Y1.ToString(CultureInfo.InvariantCulture)
                sData &= " V " & Y2.ToString(CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 12
                lbl.Content = "Description"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim sz4 As Size = lbl.DesiredSize
                ' Centring on 6.5 puts the heading in the middle of the 6-to-7 band shaded behind
                ' it.
                Canvas.SetTop(lbl, MarginT + 6.5 * _gridScale - sz4.Height * 0.5)
                ' The input-name column is right-aligned to 8.5 units. Its values are centred at
                ' 11, the middle of the 9-to-13 value column.
                Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                pageCanvas.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 12
                lbl.Content = "Input"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz4 = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 6.5 * _gridScale - sz4.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                pageCanvas.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 12
                lbl.Content = "Stage / Storage Table"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz4 = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 5.5 * _gridScale - sz4.Height * 0.5)
                ' The heading is centred at 21.5, the midpoint of 13 and 30. Its vertical centre
                ' of 5.5 is midway between the box top at 5 and the header rule at 6.
                Canvas.SetLeft(lbl, MarginL + 21.5 * _gridScale - sz4.Width * 0.5)
                pageCanvas.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                ' Manufacturer chamber tables (type 2 with UGByManuf) list stage in inches. The
                ' row values below convert stage by the same test, so this heading and that
                ' conversion must change together. Here And evaluates both operands.
                If N = 2 And UGByManuf(PNo) Then
                    ' vbCr separates the column name from its unit. This gives the two-line
                    ' heading that fits between the rules at 6 and 7.5.
                    lbl.Content = "Stage" & vbCr & "(" & UnitIn & ")"
                Else
                    lbl.Content = "Stage" & vbCr & "(" & UnitFeet & ")"
                End If
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz4 = lbl.DesiredSize
                ' 6.75 is the midpoint of 6 and 7.5, so each two-line heading is centred
                ' vertically in the header band.
                Canvas.SetTop(lbl, MarginT + 6.75 * _gridScale - sz4.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 14 * _gridScale - sz4.Width * 0.5)
                pageCanvas.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                ' Elevation is always headed in UnitFeet, even when the stage column is in inches,
                ' because elevation values are printed unconverted.
                lbl.Content = "Elevation" & vbCr & "(" & UnitFeet & ")"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz4 = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 6.75 * _gridScale - sz4.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 16.5 * _gridScale - sz4.Width * 0.5)
                pageCanvas.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                ' Contour area keeps its UnitArea heading even on pages where every row prints
                ' n/a.
                lbl.Content = "Contour Area" & vbCr & "(" & UnitArea & ")"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz4 = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 6.75 * _gridScale - sz4.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 20 * _gridScale - sz4.Width * 0.5)
                pageCanvas.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                ' Both storage columns use UnitVol. The incremental column prints Ins and the
                ' total column prints Ts for the same row index.
                lbl.Content = "Incr. Storage" & vbCr & "(" & UnitVol & ")"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz4 = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 6.75 * _gridScale - sz4.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 24 * _gridScale - sz4.Width * 0.5)
                pageCanvas.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Total Storage" & vbCr & "(" & UnitVol & ")"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz4 = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 6.75 * _gridScale - sz4.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 28 * _gridScale - sz4.Width * 0.5)
                pageCanvas.Children.Add(lbl)

                ' This is the input block for the storage type on this page: 0 user defined
                ' contours, 1 trapezoid, 2 underground chambers, 3 user defined storage. Every
                ' input row puts its name and its value at the same k + 0.5 offset. A block must
                ' end by 21.5 to stay above the 22-unit rule.
                Select Case N
                    Case 0
                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial Bold")
                        lbl.FontSize = 14
                        lbl.Content = "User Defined Contours"
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 5.5 * _gridScale - sz4.Height * 0.5)
                        ' Each block title is centred at 6.5 units, the middle of the 0-to-13
                        ' input table. It sits on the 5.5 line inside the light band behind it.
                        Canvas.SetLeft(lbl, MarginL + 6.5 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        ' Names are right-aligned at 8.5 units and values are centred at 11. Case
                        ' 0 uses rows 7.5, 8.5 and 9.5, and its value labels further down reuse
                        ' those same offsets in the same order.
                        lbl.Content = "Bottom Elevation, " & UnitFeet
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = "Voids (%)"
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 8.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = "Volume Calc"
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 9.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        ' CBtmElev and CVoids go through Format with the pattern held in
                        ' UnitFormat, so their decimals follow that setting.
                        lbl.Content = Format(CBtmElev(PNo), UnitFormat)
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = Format(CVoids(PNo), UnitFormat)
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 8.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        ' CVolumeBy is assigned as content without Format, so the label shows the
                        ' value as it stands.
                        lbl.Content = CVolumeBy(PNo)
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 9.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                    Case 1
                        ' The trapezoid block lists six rows, from 7.5 to 12.5. All the names are
                        ' placed first and the values after them. Each value must keep the same
                        ' offset as its name to stay on the same row.
                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial Bold")
                        lbl.FontSize = 14
                        lbl.Content = "Trapezoid"
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 5.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6.5 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = "Bottom Elevation, " & UnitFeet
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = "Bottom Length, " & UnitFeet
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 8.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = "Bottom Width, " & UnitFeet
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 9.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        ' Side slope is headed as H:1, the horizontal run for each unit of rise.
                        lbl.Content = "Side Slope, H:1"
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 10.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = "Total Depth, " & UnitFeet
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 11.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = "Voids (%)"
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 12.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        ' BtmBtmElev pairs with the Bottom Elevation row at 7.5. The value labels
                        ' below follow the order of the names above, one row at a time.
                        lbl.Content = Format(BtmBtmElev(PNo), UnitFormat)
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = Format(BtmLength(PNo), UnitFormat)
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 8.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = Format(BtmWidth(PNo), UnitFormat)
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 9.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = Format(BtmSS(PNo), UnitFormat)
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 10.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = Format(BtmDepth(PNo), UnitFormat)
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 11.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = Format(BtmVoids(PNo), UnitFormat)
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 12.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                    ' Underground chambers have two input layouts, chosen by UGByManuf. The same
                    ' flag also picks the stage unit in the column heading above and the stage
                    ' conversion in the table rows below.
                    Case 2
                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial Bold")
                        lbl.FontSize = 14
                        ' Manufacturer chambers take their block title from the selected model;
                        ' other chambers use a generic title.
                        If UGByManuf(PNo) Then lbl.Content = GetChartTitle(UGModel(PNo)) Else lbl.Content = "Underground Chambers"
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 5.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6.5 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                        ' Manufacturer chambers are described in inches and counts, in 14 rows
                        ' from 7.5 to 20.5. The other branch describes a barrel layout in feet, in
                        ' 13 rows from 7.5 to 19.5.
                        If UGByManuf(PNo) Then

                            ' All 14 names are placed first. The 14 values then follow at the same
                            ' offsets, starting with UGRise at 7.5.
                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' Manufacturer dimensions are headed in UnitIn. The exceptions are
                            ' Installed Length, headed in UnitFeet, and bare chamber storage,
                            ' headed in UnitVol.
                            lbl.Content = "Chamber Height, " & UnitIn
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Chamber Shape"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 8.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Chamber Width, " & UnitIn
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 9.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Installed Length, " & UnitFeet
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 10.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "No. Chambers"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 11.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Bare Chamber Stor, " & UnitVol
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 12.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "No. Rows"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 13.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Space Between Rows, " & UnitIn
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 14.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Stone Above, " & UnitIn
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 15.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Stone Below, " & UnitIn
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 16.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Stone Sides, " & UnitIn
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 17.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Stone Ends, " & UnitIn
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 18.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Encasement Voids, %"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 19.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Encasement Bottom Elevation, " & UnitFeet
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 20.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' Dimensions given in inches use fixed formats ("0.#", "0.##") instead
                            ' of UnitFormat, so their decimals do not follow UnitFormat.
                            lbl.Content = Format(UGRise(PNo), "0.#")
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' UGShape is assigned as content directly, without Format.
                            lbl.Content = UGShape(PNo)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 8.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' UGSpan is the chamber width here. It is in inches and shows at most
                            ' one decimal.
                            lbl.Content = Format(UGSpan(PNo), "0.#")
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 9.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' Installed Length uses UnitFormat, which matches its UnitFeet
                            ' heading, unlike the fixed inch formats around it.
                            lbl.Content = Format(UGLength(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 10.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' The chamber count is shown as a whole number.
                            lbl.Content = Format(Nb(PNo), "0")
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 11.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' Bare chamber storage is derived as chambers × storage per chamber,
                            ' and its format is picked from that same product. Example: 20
                            ' chambers at 45.9 each give 918.
                            lbl.Content = Format(Nb(PNo) * UGChStor(PNo), FormatVol(Nb(PNo) * UGChStor(PNo)))
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 12.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' The row count prints as a whole number with "0", like the chamber
                            ' count.
                            lbl.Content = Format(UGRows(PNo), "0")
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 13.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' Spacing and the four stone dimensions use "0.##", which allows up to
                            ' two decimals. The rise and width use "0.#" and allow only one.
                            lbl.Content = Format(UGSpacing(PNo), "0.##")
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 14.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = Format(UGAbove(PNo), "0.##")
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 15.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = Format(UGBelow(PNo), "0.##")
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 16.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = Format(UGSides(PNo), "0.##")
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 17.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = Format(UGEnds(PNo), "0.##")
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 18.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' Encasement voids use UnitFormat, the same pattern used for voids in
                            ' the contour and trapezoid blocks.
                            lbl.Content = Format(UGVoids(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 19.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' UGEncElev is printed as the encasement bottom. In its manufacturer
                            ' branch, PlotStageStorage builds the chamber and stone lines by
                            ' adding inch dimensions, divided by InchesPerFt, to this elevation.
                            lbl.Content = Format(UGEncElev(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 20.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                        Else

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' In this branch UGRise, UGSpan and UGLength are shown in feet with
                            ' UnitFormat. PlotStageStorage likewise adds UGRise straight to UGInv
                            ' here, while the manufacturer branch divides UGRise by InchesPerFt
                            ' first.
                            lbl.Content = "Invert Elev Down, " & UnitFeet
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Chamber Rise, " & UnitFeet
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 8.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Chamber Shape"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 9.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Chamber Span, " & UnitFeet
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 10.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Barrel Length, " & UnitFeet
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 11.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "No. Barrels"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 12.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Barrel Slope, %"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 13.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Headers, y/n"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 14.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Stone Encasement, y/n"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 15.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Encasement Bottom Elevation, " & UnitFeet
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 16.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Encasement Width per Chamber, " & UnitFeet
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 17.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Encasement Depth, " & UnitFeet
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 18.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = "Encasement Voids, %"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 19.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = Format(UGInv(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' The same UGRise field prints here with UnitFormat under a UnitFeet
                            ' heading. The manufacturer branch prints it with "0.#" under an inch
                            ' heading.
                            lbl.Content = Format(UGRise(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 8.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = UGShape(PNo)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 9.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = Format(UGSpan(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 10.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = Format(UGLength(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 11.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' The barrel count uses "0.#", unlike the whole-number chamber count
                            ' in the other branch, so a fractional Nb shows one decimal.
                            lbl.Content = Format(Nb(PNo), "0.#")
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 12.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' Barrel slope is a percent. PlotStageStorage turns it into a rise by
                            ' multiplying UGLength by UGSlope and by 0.01, and draws the extra
                            ' upstream lines only when it is nonzero.
                            lbl.Content = Format(UGSlope(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 13.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' Boolean flags print as Yes or No, matching the "y/n" in their row
                            ' names.
                            If Header(PNo) Then lbl.Content = "Yes" Else lbl.Content = "No"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 14.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            ' UGEncasement also decides, in the table rows below, whether the
                            ' contour area column prints Cnt values or n/a for this storage type.
                            If UGEncasement(PNo) Then lbl.Content = "Yes" Else lbl.Content = "No"
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 15.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = Format(UGEncElev(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 16.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = Format(UGEncWidth(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 17.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = Format(UGEncHt(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 18.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 12
                            lbl.Content = Format(UGVoids(PNo), UnitFormat)
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            sz4 = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + 19.5 * _gridScale - sz4.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                            pageCanvas.Children.Add(lbl)

                        End If

                    ' User defined storage shows only its bottom elevation. The rest of the input
                    ' column stays shaded but empty.
                    Case 3
                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial Bold")
                        lbl.FontSize = 14
                        lbl.Content = "User Defined Storage"
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 5.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6.5 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = "Bottom Elevation, " & UnitFeet
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 8.5 * _gridScale - sz4.Width)
                        pageCanvas.Children.Add(lbl)

                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 12
                        ' MBtmElev fills the single Bottom Elevation row at 7.5.
                        lbl.Content = Format(MBtmElev(PNo), UnitFormat)
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        sz4 = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + 7.5 * _gridScale - sz4.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 11 * _gridScale - sz4.Width * 0.5)
                        pageCanvas.Children.Add(lbl)

                End Select

                ' Rows run from 0 up to Grows and stop at the first row whose elevation is exactly
                ' 0. A zero elevation therefore marks the end of the table, and nothing after it
                ' prints. Rows stay above the 22-unit rule only up to X = 20, since 8 + 20 × 0.67
                ' = 21.4 grid units.
                For X = 0 To Grows

                    'add ELEV-AREA-STORAGE table
                    If Elev(N, X, PNo) = 0 Then Exit For

                    ' Every cell in this loop reads the arrays at N, the type on this page, and X,
                    ' the row. Columns are filled left to right: stage, elevation, area,
                    ' incremental storage and total storage.
                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial")
                    lbl.FontSize = 10
                    ' Manufacturer chamber stages are converted by InchesPerFt to match the inch
                    ' heading. Metric output rounds to whole numbers; otherwise one decimal is
                    ' shown.
                    If N = 2 And UGByManuf(PNo) Then
                        ' GoMetric appears only here. It chooses between whole numbers and one
                        ' decimal for the converted stages. Example: if InchesPerFt is 12, a stage
                        ' of 1.25 prints as 15.0, or as 15 when GoMetric is set.
                        If GoMetric Then
                            lbl.Content = Format(Stg(N, X, PNo) * InchesPerFt, "0")
                        Else
                            lbl.Content = Format(Stg(N, X, PNo) * InchesPerFt, "0.0")
                        End If
                    Else
                        ' Every other storage type prints its stage unconverted with UnitFormat,
                        ' matching the UnitFeet heading.
                        lbl.Content = Format(Stg(N, X, PNo), UnitFormat)
                    End If
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz4 = lbl.DesiredSize
                    ' All five columns of row X share this vertical centre: MarginT + 8 units + X
                    ' × HtDivisions, less half the label height.
                    Canvas.SetTop(lbl, MarginT + 8 * _gridScale + HtDivisions * X - sz4.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 14 * _gridScale - sz4.Width * 0.5)
                    pageCanvas.Children.Add(lbl)

                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial")
                    lbl.FontSize = 10
                    ' This is the same Elev value tested at the top of the loop, so a printed
                    ' elevation is never exactly 0.
                    lbl.Content = Format(Elev(N, X, PNo), UnitFormat)
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz4 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 8 * _gridScale + HtDivisions * X - sz4.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 16.5 * _gridScale - sz4.Width * 0.5)
                    pageCanvas.Children.Add(lbl)

                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial")
                    lbl.FontSize = 10
                    ' And binds tighter than Or, so this reads (N = 2 And Not UGEncasement) Or N =
                    ' 3. Chambers without stone encasement, and all user-defined storage, show
                    ' "n/a" for contour area. Every other row prints Cnt.
                    If N = 2 And (Not UGEncasement(PNo)) Or N = 3 Then
                        lbl.Content = "n/a"
                    Else
                        ' Contour area is rounded to whole units with thousands grouping, so
                        ' 12345.6 prints as 12,346.
                        lbl.Content = Format(Cnt(N, X, PNo), "#,##0")
                    End If
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz4 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 8 * _gridScale + HtDivisions * X - sz4.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 20 * _gridScale - sz4.Width * 0.5)
                    pageCanvas.Children.Add(lbl)

                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial")
                    lbl.FontSize = 10
                    ' Each volume picks its format string from its own value through FormatVol.
                    ' Incremental and total storage in the same row can therefore show different
                    ' decimals.
                    lbl.Content = Format(Ins(N, X, PNo), FormatVol(Ins(N, X, PNo)))
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz4 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 8 * _gridScale + HtDivisions * X - sz4.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 24 * _gridScale - sz4.Width * 0.5)
                    pageCanvas.Children.Add(lbl)

                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial")
                    lbl.FontSize = 10
                    ' Ts is the running total for this type alone. PlotStageStorage reads the same
                    ' Ts rows and adds the storage stacked beneath before plotting them.
                    lbl.Content = Format(Ts(N, X, PNo), FormatVol(Ts(N, X, PNo)))
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz4 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 8 * _gridScale + HtDivisions * X - sz4.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 28 * _gridScale - sz4.Width * 0.5)
                    pageCanvas.Children.Add(lbl)

                Next

                'draw stage-storage chart
                Stagelegend = New C1ChartLegend
                ' Stagechart and Stagelegend are class fields that are replaced on every page.
                ' When PlotStageStorage runs, they hold this page's new chart, while each earlier
                ' chart stays on its own page's canvas.
                Stagechart = New C1Chart
                ' The legend is centred, laid out as one horizontal row, and given a Dock value of
                ' Bottom.
                Stagelegend.HorizontalAlignment = HorizontalAlignment.Center
                DockPanel.SetDock(Stagelegend, Dock.Bottom)
                Stagelegend.Orientation = Orientation.Horizontal
                ' The chart width is the margin-to-margin width less half a unit. Starting 0.25
                ' units in leaves 0.25 on each side inside the box.
                Stagechart.Width = pageCanvas.Width - MarginR - MarginL - _gridScale * 0.5
                ' Example: page height 1056, MarginT and MarginB 48, and _gridScale 10 give a
                ' chart 1056 − 48 − 48 − 240 = 720 high. Its top is then 1056 − 720 − 48 − 5 =
                ' 283, which is MarginT + 235, or 23.5 units.
                Stagechart.Height = pageCanvas.Height - MarginT - MarginB - 24 * _gridScale
                Canvas.SetLeft(Stagechart, MarginL + 0.25 * _gridScale)
                ' The top works out to MarginT + 23.5 units whatever the page height: H − (H −
                ' MarginT − MarginB − 24 units) − MarginB − 0.5 units. The chart title at 23 sits
                ' just above it, and the chart's bottom edge is half a unit above the bottom
                ' margin.
                Canvas.SetTop(Stagechart, pageCanvas.Height - Stagechart.Height - MarginB - 0.5 * _gridScale)
                ' N is passed as StorageIndex, which PlotStageStorage only checks for being
                ' enabled. Pages are built only for enabled types, so that check always passes
                ' here, and every page for one pond gets the same stacked stage-storage chart.
                PlotStageStorage(PNo, N)
                ' The legend joins the chart only after PlotStageStorage has reset the chart and
                ' filled it with series.
                Stagechart.Children.Add(Stagelegend)
                ' The chart is added after the table content, so it paints over earlier items
                ' wherever they overlap. Its top at 23.5 units keeps it below the 22-unit rule and
                ' the table above it.
                pageCanvas.Children.Add(Stagechart)

                'draw title for chart
                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial")
                lbl.FontSize = 18
                lbl.Content = "Stage-Storage"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz4 = lbl.DesiredSize
                ' A centre at 23 units places the title between the 22-unit rule and the chart's
                ' top edge at 23.5.
                Canvas.SetTop(lbl, MarginT + 23 * _gridScale - sz4.Height * 0.5)
                ' Centred at 15 units, the middle of the 30-unit content width. The page number
                ' uses the same centre.
                Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - sz4.Width * 0.5)
                pageCanvas.Children.Add(lbl)

                'add PAGE NO to page
                If Report.PageNos Then
                    ' The page number sits at 40.5, just below the outer box, which ends at 40.
                    lbl = New Label
                    ' PageNo is printed before it is increased further down, so the first page
                    ' built shows the value PageNo held on entry.
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 12
                    ' Example: Prefix "P-" and PageNo 7 give "P-7". The "##0" format drops leading
                    ' zeros but always prints at least one digit.
                    lbl.Content = Report.Prefix & Format(PageNo, "##0")
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz4 = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 40.5 * _gridScale - sz4.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - sz4.Width * 0.5)
                    pageCanvas.Children.Add(lbl)
                End If

                'add page to document
                If Not My.Settings.IsReg Then AddWatermark(pageCanvas)
                ' A fresh PageContent is made for every page, so no wrapper is shared between
                ' entries of savedpagecontent.
                Dim newPageContent As PageContent = New PageContent()
                ' The FixedPage becomes the single child of the PageContent, which is the wrapper
                ' that fixed-document page collections hold.
                CType(newPageContent, IAddChild).AddChild(fd)
                ' pagecounter is raised before the ReDim so that the array's upper bound reaches
                ' the new index. ReDim Preserve copies the existing elements into a new array each
                ' time, so earlier pages are kept.
                pagecounter += 1
                ReDim Preserve savedpagecontent(pagecounter)
                ' The PageContent is stored rather than the canvas, so the page is ready to go
                ' into a fixed document. The chart, the tables and every label travel with it.
                savedpagecontent(pagecounter) = newPageContent
                ' pagecounter counts the pages stored in savedpagecontent. PageNo is the number
                ' printed on the page, and it advances once for each page actually added.
                PageNo += 1

            Next

        Catch ex As Exception
            ' Any failure shows only its message and leaves the loop, so storage types after the
            ' failing one get no page. Pages already stored remain in savedpagecontent.
            MsgBox(ex.Message)
        Finally

        End Try
    End Sub


#End Region

End Class
