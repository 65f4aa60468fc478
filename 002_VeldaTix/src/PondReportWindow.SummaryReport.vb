' Builds the printable summary table for the currently selected storm frequency (FIndex), as one
' or more fixed pages appended to the shared savedpagecontent list. A first pass over the
' hydrograph slots finds how many pages are needed and how many rows each page holds, at 36 rows
' per page and at most three pages. Each page then gets its own header, the table's grid and
' column headings, one row per defined hydrograph, an optional footnote and page number, and a
' watermark when the IsReg setting is False. The class-level values MarginT, MarginL, MarginR,
' _gridScale, PageNo and pagecounter drive the layout and numbering, and the last two advance once
' per page.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class PondReportWindow
    Inherits Window

#Region "Annual Summary"
    ''' <summary>
    ''' Reads the class's hydrograph arrays (HydType, Qpk, Tpk, Vol, Mel, Mstor and related) for
    ''' frequency FIndex and lays the table out in grid units of _gridScale. The table runs from 2
    ''' to 40 grid units below MarginT. Any exception is shown in a message box and ends the build;
    ''' pages stored before the failure stay in savedpagecontent.
    ''' </summary>
    Public Sub BuildRepSummary()

        Try

            ' 816 by 1056 units is 8.5 by 11 inches at WPF's 96 device-independent units per inch,
            ' which gives a portrait letter page.
            Dim TSize As Object = New Size(816.0, 1056.0) 'portrait
            ' Row number within the current page, from 1 to 36; it sets each row's vertical
            ' position, separately from the hydrograph number X.
            Dim ii As Integer
            Dim NoPages As Integer = 0
            Dim LastPage As Integer = 0
            ' Indexed by page number 1 to 3 (element 0 is not used). Each entry is the last used
            ' hydrograph slot on that page, minus the page's starting offset, so it is the number
            ' of rows the page spans.
            Dim NoHyds(3) As Integer
            Dim LastHyd As Integer
            ' Set when a connected pond row is drawn and never cleared, so once set the footnote
            ' also appears on every later page in this call.
            Dim freqTitle As String = ""

            '36 hydrographs per page
            Dim MaxHydPerPage As Object = 36

            '--analyze by hydrograph
            For X = 1 To MaxHyd
                ' Slots with an empty type are not defined, so they never extend the page or row
                ' counts.
                If HydType(X) <> "" Then
                    LastHyd = X
                    ' Slots are scanned in ascending order, so after the loop each page entry
                    ' holds its highest used slot. Example: used slots 3, 10 and 38 give NoHyds(1)
                    ' = 10, NoHyds(2) = 38 - 36 = 2 and NoPages = 2.
                    Select Case X 'on page counter
                        Case Is <= MaxHydPerPage
                            NoHyds(1) = LastHyd
                            NoPages = 1
                        Case (MaxHydPerPage + 1) To 2 * MaxHydPerPage
                            NoHyds(2) = LastHyd - MaxHydPerPage
                            NoPages = 2
                        ' Every slot above 72 is counted on the third page; if no slot is defined
                        ' at all, NoPages stays 0 and no page is produced.
                        Case Is > MaxHydPerPage * 2
                            NoHyds(3) = LastHyd - 2 * MaxHydPerPage
                            NoPages = 3
                    End Select
                End If
            Next

            '-----------------------------------------------------------------------
            '----------------number of pages on the report--------------------------
            For XX = 1 To NoPages
                ' The paginator size is set before the canvas is sized, because the canvas reads
                ' its width and height back from it.
                MyReport.DocumentPaginator.PageSize = TSize
                Dim page As New FixedPage
                page.Width = TSize.Width
                page.Height = TSize.Height
                ' Every element on the page is positioned absolutely on this canvas, so it must
                ' match the page size for the right-aligned header labels to land inside the page.
                Dim can As New Canvas
                can.Width = MyReport.DocumentPaginator.PageSize.Width
                can.Height = MyReport.DocumentPaginator.PageSize.Height
                page.Children.Add(can)

                Dim lbl As Label
                Dim lblSize As Size
                '--header------------------------------------------------------------------------
                lbl = New Label
                ' The title is drawn a quarter grid unit left of MarginL, which lines its text up
                ' with the table edge despite the label's own padding.
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New FontFamily("Arial")
                lbl.FontSize = 24
                lbl.Content = "Hydrograph " & GetReturnPeriod(FIndex) & "-yr Summary"
                Canvas.SetTop(lbl, MarginT)
                Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
                can.Children.Add(lbl)

                '--project name
                If ProjTitle <> "" Then
                    ' These header labels keep WPF's default font, because only FontSize is set.
                    lbl = New Label
                    lbl.FontSize = 10
                    lbl.Content = "Project Name: " & ProjTitle
                    ' Measuring with unbounded space fills DesiredSize with the label's natural
                    ' size. The right alignment and vertical centring below depend on it, since an
                    ' unmeasured label reports zero.
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT)
                    ' Right-aligns the label: its right edge sits a quarter grid unit beyond
                    ' can.Width - MarginR, mirroring the left labels' quarter-unit shift past
                    ' MarginL.
                    Canvas.SetLeft(lbl, can.Width - MarginR - lblSize.Width + 0.25 * _gridScale)
                    can.Children.Add(lbl)
                End If

                lbl = New Label
                lbl.FontSize = 8
                lbl.Content = "VeldaTix " & AppVersion
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 1.6 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
                can.Children.Add(lbl)

                '--filename
                If HysFilename <> "" Then
                    lbl = New Label
                    lbl.FontSize = 10
                    lbl.Content = "File: " & HysFilename
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    ' The file line is centred 1 grid unit down, between the project name and the
                    ' date.
                    Canvas.SetTop(lbl, MarginT + 1 * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, can.Width - MarginR - lblSize.Width + 0.25 * _gridScale)
                    can.Children.Add(lbl)
                End If

                '--date
                lbl = New Label
                lbl.FontSize = 10
                ' DateString is the Visual Basic system date string at the moment the page is
                ' built.
                lbl.Content = DateString
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 1.6 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, can.Width - MarginR - lblSize.Width + 0.25 * _gridScale)
                can.Children.Add(lbl)

                '--summary table-------------------------------------------------------------------------
                '--grid lines

                '--horizontal lines
                gridLines = New Path
                ' The light grey band shades alternate rows. Its stroke is exactly one grid unit
                ' thick, so each horizontal line fills one whole row.
                gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
                gridLines.StrokeThickness = _gridScale

                ' sData gathers WPF path mini-language commands (M move, H horizontal, V
                ' vertical); Geometry.Parse turns the whole string into one geometry.
                sData = ""
                ' Only even rows are shaded. Row ii is centred at 3.5 + ii grid units, so for row
                ' 2 the band's centre line sits at 5.5 and its thick stroke covers 5.0 to 6.0.
                For X = 2 To NoHyds(XX) Step 2
                    X1 = MarginL
                    Y1 = MarginT + (3.5 + X) * _gridScale
                    X2 = X1 + 30 * _gridScale
                    ' Numbers are written with the invariant culture, so the decimal separator is
                    ' always a point; a comma from another locale would clash with the comma that
                    ' separates the path's x and y.
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                Next
                gridLines.Data = Geometry.Parse(sData)
                can.Children.Add(gridLines)

                '--paths
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1

                sData = ""
                X1 = MarginL
                ' This closed rectangle is the heading band, 30 grid units wide and 2 units tall,
                ' from 2 to 4 grid units below MarginT.
                Y1 = MarginT + 2 * _gridScale
                X2 = X1 + 30 * _gridScale
                Y2 = Y1 + 2 * _gridScale
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                ' Vertical column dividers run 38 units, from the top of the heading band to the
                ' bottom of the table at 40. Rows start at 4 and each is one unit tall, so 36 rows
                ' fit exactly.
                X1 = MarginL + 2 * _gridScale
                Y1 = MarginT + 2 * _gridScale
                Y2 = Y1 + 38 * _gridScale
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                X1 = MarginL + 6 * _gridScale
                Y1 = MarginT + 2 * _gridScale
                Y2 = Y1 + 38 * _gridScale
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                ' Draws dividers at 12, 15, 18, 21, 24 and 27 grid units, giving six 3-unit
                ' columns after the type column (2 to 6) and the name column (6 to 12).
                For X = 12 To 27 Step 3
                    X1 = MarginL + X * _gridScale
                    Y1 = MarginT + 2 * _gridScale
                    Y2 = Y1 + 38 * _gridScale
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                Next
                ' The grid lines are drawn before the text, so the labels added later sit on top
                ' of them.
                gridLines.Data = Geometry.Parse(sData)
                can.Children.Add(gridLines)

                '--column headings
                lbl = New Label
                ' Two-line headings are centred at 2.65 and 3.25 grid units. Three-line headings
                ' use 2.5, 3.0 and 3.5, so both fit the 2-to-4 heading band.
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Hyd."
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 2.65 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 0.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "No."
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.25 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 0.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Hydrograph"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 2.65 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 2.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Type"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.25 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 2.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Hydrograph"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 2.65 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 6.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Name"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.25 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 6.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Peak"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                ' Each data column's text starts 0.2 grid units right of its divider, here the
                ' divider at 12.
                Canvas.SetTop(lbl, MarginT + 2.5 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 12.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Flow"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.0 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 12.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                ' The unit strings in this heading row come from class values (UnitQ, UnitVol,
                ' UnitFeet) and are not fixed here.
                lbl.Content = "(" & UnitQ & ")"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.5 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 12.2 * _gridScale)
                can.Children.Add(lbl)

                ' A valid critical window needs a start of zero or more and an end strictly after
                ' it. When it holds, the column at 15 shows critical volume instead of time to
                ' peak. Each row applies the same test, so headings and data always agree.
                If CriticalTimeFrom >= 0 And CriticalTimeTo > CriticalTimeFrom Then
                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 10
                    lbl.Content = "Critical"
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 2.5 * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 15.2 * _gridScale)
                    can.Children.Add(lbl)

                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 10
                    lbl.Content = "Volume"
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 3.0 * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 15.2 * _gridScale)
                    can.Children.Add(lbl)

                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 10
                    lbl.Content = "(" & UnitVol & ")"
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 3.5 * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 15.2 * _gridScale)
                    can.Children.Add(lbl)
                Else
                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 10
                    lbl.Content = "Time to"
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 2.5 * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 15.2 * _gridScale)
                    can.Children.Add(lbl)

                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 10
                    lbl.Content = "Peak"
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 3.0 * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 15.2 * _gridScale)
                    can.Children.Add(lbl)

                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 10
                    ' The third line of this heading is whatever TimeFormat returns for the
                    ' current storm's StmDur entry.
                    lbl.Content = TimeFormat(StmDur(StormIndex))
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 3.5 * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 15.2 * _gridScale)
                    can.Children.Add(lbl)
                End If

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                ' The column at 18 always shows Vol. The word "Total" is used only to set it apart
                ' from the critical-volume column next to it.
                If CriticalTimeFrom >= 0 And CriticalTimeTo > CriticalTimeFrom Then
                    lbl.Content = "Total"
                Else
                    lbl.Content = "Hydrograph"
                End If
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 2.5 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 18.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Volume"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.0 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 18.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "(" & UnitVol & ")"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.5 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 18.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Inflow"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 2.5 * _gridScale - lblSize.Height * 0.5)
                ' The inflow column runs from 21 to 24, so this text is centred on 22.5 by
                ' subtracting half its measured width, unlike the left-aligned columns.
                Canvas.SetLeft(lbl, MarginL + 22.5 * _gridScale - lblSize.Width * 0.5)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Hyd(s)"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.0 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 22.5 * _gridScale - lblSize.Width * 0.5)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Maximum"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 2.5 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 24.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Elevation"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.0 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 24.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "(" & UnitFeet & ")"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.5 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 24.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Maximum"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 2.5 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 27.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "Storage"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.0 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 27.2 * _gridScale)
                can.Children.Add(lbl)

                lbl = New Label
                lbl.FontFamily = New FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = "(" & UnitVol & ")"
                lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lblSize = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.5 * _gridScale - lblSize.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 27.2 * _gridScale)
                can.Children.Add(lbl)

                ' The outer border is drawn again around the full table, 2 to 40 grid units, and
                ' closes the bottom edge the heading rectangle left open.
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1

                sData = ""
                X1 = MarginL
                Y1 = MarginT + 2 * _gridScale
                X2 = X1 + 30 * _gridScale
                Y2 = Y1 + 38 * _gridScale
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                can.Children.Add(gridLines)

                '--data
                Dim iOffset As Integer
                ' First hydrograph slot on page XX: 1 for page 1, 37 for page 2 and 73 for page 3.
                iOffset = XX * MaxHydPerPage - MaxHydPerPage + 1
                For X = iOffset To iOffset + NoHyds(XX) - 1
                    ' ii restarts at 1 on every page, so page 2's slot 37 is drawn in row 1.
                    ii = X - iOffset + 1
                    ' Undefined slots inside the range leave their row blank, but the row keeps
                    ' its place and its shading.
                    If HydType(X) <> "" Then

                        '--index
                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 10
                        lbl.Content = Format(X, "##0")
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        lblSize = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + (3.5 + ii) * _gridScale - lblSize.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 1 * _gridScale - lblSize.Width * 0.5)
                        can.Children.Add(lbl)

                        '--type
                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 10
                        ' A Pond Route row flagged in PondConnect is a connected pair. It is
                        ' marked "(i)" and turns on the footnote that explains the (i), U and L
                        ' markers used in the later columns.
                        If HydType(X) = "Pond Route" And PondConnect(X) Then
                            lbl.Content = "Pond Route(i)"
                            freqTitle = "(i) = Interconnected ponds, U = Upper pond, L = Lower pond"
                        Else
                            lbl.Content = HydType(X)
                        End If
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        lblSize = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + (3.5 + ii) * _gridScale - lblSize.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 2.2 * _gridScale)
                        can.Children.Add(lbl)

                        '--name long
                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 10
                        Dim s = HydName(X)
                        ' A positive HydNamePrefix value is turned into text by GetHydNamePrefix
                        ' and placed before the name, separated by a space; zero or below shows
                        ' the bare name.
                        If HydNamePrefix(X) > 0 Then s = GetHydNamePrefix(HydNamePrefix(X)) & " " & s
                        lbl.Content = s
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        lblSize = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + (3.5 + ii) * _gridScale - lblSize.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 6.2 * _gridScale)
                        can.Children.Add(lbl)

                        '--q
                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 10
                        ' The format pattern is chosen by FormatQ from the value itself, so the
                        ' number of decimals can differ from row to row.
                        lbl.Content = Format(Qpk(X, FIndex), FormatQ(Qpk(X, FIndex)))
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        lblSize = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + (3.5 + ii) * _gridScale - lblSize.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 12.2 * _gridScale)
                        can.Children.Add(lbl)

                        '--Tp
                        If CriticalTimeFrom >= 0 And CriticalTimeTo > CriticalTimeFrom Then
                            ' The critical volume comes from GetCritHydVolume for this hydrograph
                            ' and frequency, and its format is chosen by FormatVol like the other
                            ' volume columns.
                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 10
                            Dim CSum = GetCritHydVolume(X, FIndex)
                            lbl.Content = Format(CSum, FormatVol(CSum))
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            lblSize = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + (3.5 + ii) * _gridScale - lblSize.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 15.2 * _gridScale)
                            can.Children.Add(lbl)
                        Else
                            lbl = New Label
                            lbl.FontFamily = New FontFamily("Arial")
                            lbl.FontSize = 10
                            ' Tpk is formatted directly as whole numbers under "(min)" and divided
                            ' by 60 under "(hrs)", so 125 becomes "2.08". Any other TFormat value
                            ' leaves the label empty.
                            Select Case TFormat
                                Case "(min)"
                                    lbl.Content = Format(Tpk(X, FIndex), "0")
                                Case "(hrs)"
                                    lbl.Content = Format(Tpk(X, FIndex) / 60, "0.00")
                            End Select
                            lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            lblSize = lbl.DesiredSize
                            Canvas.SetTop(lbl, MarginT + (3.5 + ii) * _gridScale - lblSize.Height * 0.5)
                            Canvas.SetLeft(lbl, MarginL + 15.2 * _gridScale)
                            can.Children.Add(lbl)
                        End If

                        '--V
                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 10
                        lbl.Content = Format(Vol(X, FIndex), FormatVol(Vol(X, FIndex)))
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        lblSize = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + (3.5 + ii) * _gridScale - lblSize.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 18.2 * _gridScale)
                        can.Children.Add(lbl)


                        '--Storm/inflow hydrograph
                        lbl = New Label
                        lbl.FontFamily = New FontFamily("Arial")
                        lbl.FontSize = 10
                        ' The inflow column shows which hydrograph numbers feed this one, chosen
                        ' by type.
                        Select Case HydType(X)
                            ' These types have no upstream hydrograph and show a dash placeholder.
                            Case "NRCS Runoff", "Rational", "Mod Rational", "Manual", "Malcom"
                                lbl.Content = "----"
                            Case "Reach", "Pond Route"
                                lbl.Content = Format(InflowA(X), "#0")
                                ' For a connected pond, a second inflow is added with an "L"
                                ' marker, but only if InflowB points to a positive slot whose type
                                ' is defined.
                                If PondConnect(X) And InflowB(X) > 0 And HydType(InflowB(X)) <> "" Then
                                    lbl.Content = lbl.Content & " & " & Format(InflowB(X), "#0") & " L"
                                End If
                            Case "Junction"
                                lbl.Content = ""
                                ' Only earlier slots are checked, so a junction lists just the
                                ' lower-numbered hydrographs selected in ComboSel for it.
                                For Y = 1 To X - 1
                                    If ComboSel(X, Y) Then lbl.Content = lbl.Content & Format(Y, "#0") & ", "
                                Next
                                If lbl.Content <> "" Then
                                    ' Removes the trailing ", " left by the loop, so selections 2
                                    ' and 5 give "2, 5" instead of "2, 5, ". An empty list stays
                                    ' empty and is not trimmed.
                                    lbl.Content = Strings.Left(lbl.Content, Len(lbl.Content) - 2)
                                End If
                            ' Diversions show their single source hydrograph, the same way a
                            ' non-connected reach or pond does.
                            Case "Diversion1", "Diversion2"
                                lbl.Content = Format(InflowA(X), "#0")
                            Case Else
                                lbl.Content = ""
                        End Select
                        lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        lblSize = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + (3.5 + ii) * _gridScale - lblSize.Height * 0.5)
                        Canvas.SetLeft(lbl, MarginL + 22.5 * _gridScale - lblSize.Width * 0.5)
                        can.Children.Add(lbl)

                        '--Max Hyd. elevation

                        Select Case HydType(X)
                            ' Maximum elevation is shown only for Pond Route rows; every other
                            ' type leaves this column blank.
                            Case "Pond Route"
                                ' A connected pond draws two values in one row, a quarter grid
                                ' unit above and below the row centre (3.25 and 3.75). The upper
                                ' value comes from InMEL and the lower from Mel.
                                If PondConnect(X) Then
                                    lbl = New Label
                                    lbl.FontFamily = New FontFamily("Arial")
                                    lbl.FontSize = 10
                                    lbl.Content = Format(InMEL(X, FIndex), UnitFormat) & " U"
                                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    lblSize = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + (3.25 + ii) * _gridScale - lblSize.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 24.2 * _gridScale)
                                    can.Children.Add(lbl)

                                    lbl = New Label
                                    lbl.FontFamily = New FontFamily("Arial")
                                    lbl.FontSize = 10
                                    lbl.Content = Format(Mel(X, FIndex), UnitFormat) & " L"
                                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    lblSize = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + (3.75 + ii) * _gridScale - lblSize.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 24.2 * _gridScale)
                                    can.Children.Add(lbl)
                                Else
                                    lbl = New Label
                                    lbl.FontFamily = New FontFamily("Arial")
                                    lbl.FontSize = 10
                                    ' A single pond shows only Mel, centred on the row like the
                                    ' other columns. UnitFormat is the format pattern for
                                    ' elevations.
                                    lbl.Content = Format(Mel(X, FIndex), UnitFormat)
                                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    lblSize = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + (3.5 + ii) * _gridScale - lblSize.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 24.2 * _gridScale)
                                    can.Children.Add(lbl)
                                End If
                        End Select

                        '--max storage()
                        Select Case HydType(X)
                            Case "Pond Route"
                                ' Storage follows the same rule as elevation: a connected pond
                                ' stacks InMSTOR (U) above Mstor (L), and a single pond shows
                                ' Mstor alone.
                                If PondConnect(X) Then
                                    lbl = New Label
                                    lbl.FontFamily = New FontFamily("Arial")
                                    lbl.FontSize = 10
                                    ' Each stacked value gets its own FormatVol pattern, so the
                                    ' upper and lower numbers can show different precision.
                                    lbl.Content = Format(InMSTOR(X, FIndex), FormatVol(InMSTOR(X, FIndex))) & " U"
                                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    lblSize = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + (3.25 + ii) * _gridScale - lblSize.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 27.2 * _gridScale)
                                    can.Children.Add(lbl)

                                    lbl = New Label
                                    lbl.FontFamily = New FontFamily("Arial")
                                    lbl.FontSize = 10
                                    lbl.Content = Format(Mstor(X, FIndex), FormatVol(Mstor(X, FIndex))) & " L"
                                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    lblSize = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + (3.75 + ii) * _gridScale - lblSize.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 27.2 * _gridScale)
                                    can.Children.Add(lbl)
                                Else
                                    lbl = New Label
                                    lbl.FontFamily = New FontFamily("Arial")
                                    lbl.FontSize = 10
                                    lbl.Content = Format(Mstor(X, FIndex), FormatVol(Mstor(X, FIndex)))
                                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                                    lblSize = lbl.DesiredSize
                                    Canvas.SetTop(lbl, MarginT + (3.5 + ii) * _gridScale - lblSize.Height * 0.5)
                                    Canvas.SetLeft(lbl, MarginL + 27.2 * _gridScale)
                                    can.Children.Add(lbl)
                                End If
                        End Select

                    End If
                Next

                '------------------------Title-----------------------------
                If freqTitle <> "" Then
                    ' The footnote sits just below the table's bottom edge at 40, and appears only
                    ' once a connected pond has been drawn during this call.
                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial Italic")
                    lbl.FontSize = 8
                    lbl.Content = freqTitle
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    ' The footnote's left edge uses the same quarter-unit shift as the title, so
                    ' both line up.
                    Canvas.SetTop(lbl, MarginT + 40.25 * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
                    can.Children.Add(lbl)
                End If

                '--page number
                If Report.PageNos Then
                    ' Page numbers are drawn only when the shared Report settings ask for them,
                    ' centred under the table at 15 grid units, half its 30-unit width.
                    lbl = New Label
                    lbl.FontFamily = New FontFamily("Arial Bold")
                    lbl.FontSize = 12
                    ' The number is Report.Prefix followed by the running PageNo, so numbering
                    ' continues from whatever value PageNo had when this method started.
                    lbl.Content = Report.Prefix & Format(PageNo, "##0")
                    lbl.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lblSize = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + 40.5 * _gridScale - lblSize.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - lblSize.Width * 0.5)
                    can.Children.Add(lbl)
                End If

                ' When the IsReg setting is False, AddWatermark is given the finished canvas, so
                ' the mark is added after all other page content.
                If My.Settings.IsReg = False Then
                    AddWatermark(can)
                End If

                '--add page
                Dim content As Object = New PageContent()
                ' A FixedPage has to be wrapped in a PageContent before it can belong to a fixed
                ' document; AddChild through IAddChild attaches it.
                DirectCast(content, System.Windows.Markup.IAddChild).AddChild(page)
                ' The shared array grows by one slot per page, and the new page is stored at the
                ' new pagecounter index, so pages keep the order in which they are built.
                pagecounter += 1
                ReDim Preserve savedpagecontent(pagecounter)
                savedpagecontent(pagecounter) = content

                ' PageNo is advanced only once a page is fully built and stored, so a page that
                ' fails part-way does not use up a number.
                PageNo += 1
            Next

        Catch ex As Exception
            ' Only the message is shown. The Sub then returns normally without rethrowing, so the
            ' caller is not told that the build failed.
            MsgBox(ex.Message)
        Finally

        End Try

    End Sub

#End Region

End Class
