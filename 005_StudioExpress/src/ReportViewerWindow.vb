' Builds a one-page weir report for the weir selected by WrNo and appends it to MyReport as a
' fixed page. Every element is a Label, a Path or an Image placed absolutely on one Canvas, with
' positions in multiples of _gridSpacing from MarginT, MarginL and MarginR. The left column lists
' the weir geometry and the right column lists the discharge inputs, both read from per-weir
' arrays indexed by WrNo. When WrCurrentCalc is set, a calculation table follows, and the weir
' picture fills the remaining space. The method reuses class-level working fields (gridLines,
' sData, the Span coordinates and SharedIndex) and adds one to PageNo.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Controls.Primitives
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class ReportViewerWindow
    Inherits Window

    ''' <summary>
    ''' Each call builds a new FixedPage and adds it to MyReport, so calling it twice leaves two
    ''' pages. The page joins the report only at the very end, so any exception thrown while
    ''' building leaves no half-built page in the report.
    ''' </summary>
    Public Sub BuildWeirReport()

        ' A failure anywhere, such as an out-of-range WrNo or a Geometry.Parse error, is caught
        ' below and shown as a message box instead of being passed to the caller.
        Try

            ' Sizes are WPF device-independent units at 96 per inch, so 816 x 1056 is 8.5 x 11
            ' inches in portrait.
            Dim A4size As Windows.Size = New Windows.Size(816.0, 1056.0) 'portrait

            ' The paginator size is set first because the canvas below takes its width and height
            ' from it rather than from the local size.
            MyReport.DocumentPaginator.PageSize = A4size     'set page size of reportviewer

            ' The FixedPage matches the paginator size, so the canvas, the page and the paginated
            ' output all share one coordinate space.
            Dim page As New FixedPage()
            page.Width = A4size.Width
            page.Height = A4size.Height

            'Canvas for imaterials
            Dim pageCanvas As New Canvas()
            ' The canvas width is used later to right-align labels against MarginR, so it must be
            ' set before any measuring happens.
            pageCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
            pageCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
            page.Children.Add(pageCanvas) ' add <Canvas

            Dim notes As String = ""

            Dim textLabel As Label

            'Title
            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 24
            textLabel.Content = "Weir Report"
            Canvas.SetTop(textLabel, MarginT)
            ' The title starts a quarter grid left of MarginL, and the other left-aligned header
            ' labels use the same offset so their text lines up.
            Canvas.SetLeft(textLabel, MarginL - 0.25 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            'filename/Proj Title: 
            textLabel = New Label()
            textLabel.FontSize = 10
            ' The project file name is preferred; the project title is shown only when no file
            ' name is set.
            If STXFilename <> "" Then
                textLabel.Content = "Project filename: " & STXFilename
            Else
                textLabel.Content = " Project Name: " & ProjTitle
            End If
            ' Measure the Label so we can get its size.
            Dim capSize As Size
            ' Measuring against infinite space makes DesiredSize the label's natural size, which
            ' is needed because a label that is not yet laid out has no ActualWidth to right-align
            ' with.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT)
            ' Right alignment: left = canvas width − MarginR − label width, pushed a quarter grid
            ' right to mirror the quarter-grid left offset used on the left side.
            Canvas.SetLeft(textLabel, pageCanvas.Width - MarginR - capSize.Width + 0.25 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            'version Date
            textLabel = New Label()
            textLabel.FontSize = 10
            textLabel.Content = ("Studio Express by Example Labs " & AppVersion)
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            ' Subtracting half the measured height centres the label vertically on the row line at
            ' 2 grid units below MarginT.
            Canvas.SetTop(textLabel, MarginT + 2 * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL - 0.25 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            textLabel = New Label()
            textLabel.FontSize = 10
            ' DateString is the current system date from the Visual Basic runtime, so the report
            ' shows the date it was built, not a stored date.
            textLabel.Content = (DateString)
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + 2 * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, pageCanvas.Width - MarginR - capSize.Width + 0.25 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            'Grid
            gridLines = New Shapes.Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            ' sData is a class-level field, so it is cleared before each path; otherwise segments
            ' from an earlier path would be parsed into this one.
            sData = ""
            SpanStartX = MarginL
            SpanStartY = MarginT + 1.5 * _gridSpacing
            SpanEndX = SpanStartX + (30 * _gridSpacing)
            SpanEndY = SpanStartY
            ' The numbers are written with the invariant culture so the decimal separator is
            ' always a period; in cultures that use a comma, the comma would be read as a
            ' coordinate separator by the path syntax.
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            ' Geometry.Parse reads the path mini-language: M moves to a point and H draws a
            ' horizontal line to an x value, which gives one rule 30 grid units long at 1.5 grid
            ' below the top margin.
            gridLines.Data = Geometry.Parse(sData)
            pageCanvas.Children.Add(gridLines)

            'Reach Name:
            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            textLabel.FontSize = 18
            ' The weir's identifier from WrId is the left heading, and the weir number is
            ' right-aligned on the same row.
            textLabel.Content = WrId(WrNo)
            Canvas.SetTop(textLabel, MarginT + 3 * _gridSpacing)
            Canvas.SetLeft(textLabel, MarginL - 0.25 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            'Weir No
            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            textLabel.FontSize = 18
            textLabel.Content = ("Weir " & WrNo.ToString)
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + 3 * _gridSpacing)
            ' Unlike the 10-point header labels, this one gets no quarter-grid nudge, so its right
            ' edge sits exactly on the right margin.
            Canvas.SetLeft(textLabel, pageCanvas.Width - MarginR - capSize.Width)
            pageCanvas.Children.Add(textLabel)

            'Grid
            gridLines = New Shapes.Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            SpanStartX = MarginL
            SpanStartY = MarginT + 4.5 * _gridSpacing
            SpanEndX = SpanStartX + (30 * _gridSpacing)
            ' This outlines the body box, which runs from 4.5 to 40 grid units down and is 30 grid
            ' units wide; all later rows and the image are placed inside it.
            SpanEndY = MarginT + 40 * _gridSpacing
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            ' M, H, V, H, V traces the four sides clockwise from the top-left corner and ends back
            ' where it started.
            sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            pageCanvas.Children.Add(gridLines)


            ' Lin is the current row in grid units, and each row's label is centred on MarginT +
            ' Lin × grid; the left column starts at 5.5, one row below the box top.
            Dim Lin As Single = 4.5
            Lin = Lin + 1

            'Weir Type:
            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            textLabel.FontSize = 14
            ' Type codes map 1 to sharp rectangular, 2 to broad rectangular, 3 to trapezoidal, 4
            ' to V-notch and 5 to compound; any other value leaves the label empty while the row
            ' still takes its place.
            Select Case WrType(WrNo)
                Case 1
                    textLabel.Content = "RECTANGULAR - Sharp"
                Case 2
                    textLabel.Content = "RECTANGULAR - Broad"
                Case 3
                    textLabel.Content = ("TRAPEZOIDAL")
                    ' A trapezoid whose side slope is exactly 0.25 is reported as a Cipoletti weir
                    ' instead of a generic trapezoid.
                    If WrSideSlope(WrNo) = 0.25 Then textLabel.Content = "CIPOLETTI"
                Case 4
                    textLabel.Content = "V-NOTCH"
                Case 5
                    textLabel.Content = "COMPOUND"
            End Select
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            ' The caption column sits a quarter grid inside the box, and the matching "= value"
            ' labels sit 6 grid units in.
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            'Crest length
            If WrType(WrNo) <> 4 Then
                Lin = Lin + 1
                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                ' For a compound weir the first length shown is the total, and the lower crest
                ' length is added below it.
                If WrType(WrNo) = 5 Then textLabel.Content = "Total Crest Length" Else textLabel.Content = "Crest Length"
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)

                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                ' Lengths go through the user's number format from UnitFormat, and the length unit
                ' text is added after them.
                textLabel.Content = "= " & Format(WrCrestLen(WrNo), UnitFormat) & " " & UnitFeet
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 6 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)

                ' Only one extra geometry row is added: side slope for trapezoids or lower crest
                ' length for compound weirs; the other types go straight on to depth.
                If WrType(WrNo) = 3 Then ' trapezoidal :
                    Lin = Lin + 1
                    textLabel = New Label()
                    textLabel.Foreground = System.Windows.Media.Brushes.Black
                    textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    textLabel.FontSize = 14
                    textLabel.Content = "Side Slope, z:1"
                    ' Measure the Label so we can get its size.
                    textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    capSize = textLabel.DesiredSize
                    Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                    Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
                    pageCanvas.Children.Add(textLabel)

                    textLabel = New Label()
                    textLabel.Foreground = System.Windows.Media.Brushes.Black
                    textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    textLabel.FontSize = 14
                    ' Side slope is a z:1 ratio, so no unit text follows the number.
                    textLabel.Content = "= " & Format(WrSideSlope(WrNo), UnitFormat)
                    ' Measure the Label so we can get its size.
                    textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    capSize = textLabel.DesiredSize
                    Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                    Canvas.SetLeft(textLabel, MarginL + 6 * _gridSpacing)
                    pageCanvas.Children.Add(textLabel)

                ElseIf WrType(WrNo) = 5 Then
                    Lin = Lin + 1
                    textLabel = New Label()
                    textLabel.Foreground = System.Windows.Media.Brushes.Black
                    textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    textLabel.FontSize = 14
                    textLabel.Content = "Lower Crest Length"
                    ' Measure the Label so we can get its size.
                    textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    capSize = textLabel.DesiredSize
                    Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                    Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
                    pageCanvas.Children.Add(textLabel)

                    textLabel = New Label()
                    textLabel.Foreground = System.Windows.Media.Brushes.Black
                    textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    textLabel.FontSize = 14
                    textLabel.Content = "= " & Format(WrLenX(WrNo), UnitFormat) & " " & UnitFeet
                    ' Measure the Label so we can get its size.
                    textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    capSize = textLabel.DesiredSize
                    Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                    Canvas.SetLeft(textLabel, MarginL + 6 * _gridSpacing)
                    pageCanvas.Children.Add(textLabel)
                End If

            ElseIf WrType(WrNo) = 4 Then

                Lin = Lin + 1
                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                textLabel.Content = "Angle"
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)

                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                ' The angle uses a fixed one-decimal format rather than UnitFormat and is labelled
                ' in degrees.
                textLabel.Content = "= " & Format(WrAngle(WrNo), "0.#") & " (deg)"
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 6 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)
            End If

            'Depth
            If WrType(WrNo) = 5 Then
                Lin = Lin + 1
                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                textLabel.Content = "Upper Weir Depth"
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)

                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                textLabel.Content = "= " & Format(WrDepthDia(WrNo), UnitFormat) & " " & UnitFeet
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 6 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)

            Else
                Lin = Lin + 1
                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                textLabel.Content = "Total Depth"
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)

                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                textLabel.Content = "= " & Format(WrDepthDia(WrNo), UnitFormat) & " " & UnitFeet
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 6 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)
            End If

            ' Worked example for a compound weir: type 5.5, total crest 6.5, lower crest 7.5,
            ' upper depth 8.5, crest Dn 9.5, crest Up 10.5, coefficient 11.5 and tailwater 12.5,
            ' which still fits above the rule at row 15.
            Lin = Lin + 1
            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            ' A compound weir has two crest elevations, so the first one is captioned "Dn" and a
            ' second "Up" row follows it.
            If WrType(WrNo) = 5 Then textLabel.Content = "Crest Elevation Dn" Else textLabel.Content = "Crest Elevation"
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            textLabel.Content = "= " & Format(WrCrestEl(WrNo), UnitFormat) & " " & UnitFeet
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 6 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            If WrType(WrNo) = 5 Then

                Lin = Lin + 1
                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                textLabel.Content = "Crest Elevation Up"
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)

                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                textLabel.Content = "= " & Format(WrCrestElUp(WrNo), UnitFormat) & " " & UnitFeet
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 6 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)

            End If

            ' The coefficient row is always shown, whatever the weir type.
            Lin = Lin + 1
            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            textLabel.Content = "Weir Coefficient, Cw"
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            ' The coefficient gets at least two and at most three decimals, independent of the
            ' unit format.
            textLabel.Content = "= " & Format(WrCoeff(WrNo), "0.00#")
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 6 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            ' The tailwater row appears only for a positive elevation, so a value of zero or below
            ' hides it.
            If WrTw(WrNo) > 0 Then
                Lin = Lin + 1
                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                textLabel.Content = "Tailwater Elev"
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)

                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                textLabel.FontSize = 14
                textLabel.Content = "= " & Format(WrTw(WrNo), UnitFormat) & " " & UnitFeet
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 6 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)
            End If

            ' Lin goes back to 4.5 so the discharge column starts on the same row (5.5) as the
            ' weir type, this time at 18 and 24 grid units across.
            Lin = 4.5

            'Discharge
            Lin = Lin + 1
            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            textLabel.FontSize = 14
            textLabel.Content = "DISCHARGE"
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 18 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            Lin = Lin + 1
            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            textLabel.Content = "Method"
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 18 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            ' Method codes: 0 is a Q-versus-depth range, 1 is a known flow, 2 is a known depth and
            ' 3 is user-defined flows; any other code leaves the value label empty.
            Select Case WrMethod(WrNo)
                Case 0
                    textLabel.Content = "= Q vs Depth"
                Case 1
                    textLabel.Content = "= Known Q"
                Case 2
                    textLabel.Content = "= Known Depth"
                Case 3
                    textLabel.Content = "= User-defined"
            End Select
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 24 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            Lin = Lin + 1
            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            ' The three rows below are always created; their caption and value depend on the
            ' method, and for codes other than 0 some or all of them are empty strings, so the
            ' rows stay in place but show nothing.
            Select Case WrMethod(WrNo)
                Case 0
                    textLabel.Content = "Q Min"
                Case 1
                    textLabel.Content = "Known Q"
                Case 2
                    textLabel.Content = "known Depth"
                Case 3
                    textLabel.Content = ""
            End Select
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 18 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            Select Case WrMethod(WrNo)
                Case 0
                    textLabel.Content = "= " & Format(WrQMin(WrNo), UnitFormat) & " " & UnitQ
                Case 1
                    ' For a known-Q method the single flow shown is read from WrQMax, not from a
                    ' separate known-flow array.
                    textLabel.Content = "= " & Format(WrQMax(WrNo), UnitFormat) & " " & UnitQ
                Case 2
                    textLabel.Content = "= " & Format(WrKnownD(WrNo), UnitFormat) & " " & UnitFeet
                Case 3
                    textLabel.Content = ""
            End Select
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 24 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            Lin = Lin + 1
            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            Select Case WrMethod(WrNo)
                Case 0
                    textLabel.Content = "Q Max"
                Case 1
                    textLabel.Content = ""
                Case 2
                    textLabel.Content = ""
                Case 3
                    textLabel.Content = ""
            End Select
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 18 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            Select Case WrMethod(WrNo)
                Case 0
                    textLabel.Content = "= " & Format(WrQMax(WrNo), UnitFormat) & " " & UnitQ
                Case 1
                    textLabel.Content = ""
                Case 2
                    textLabel.Content = ""
                Case 3
                    textLabel.Content = ""
            End Select
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 24 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            Lin = Lin + 1
            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            Select Case WrMethod(WrNo)
                Case 0
                    textLabel.Content = "Increments"
                Case 1
                    textLabel.Content = ""
                Case 2
                    textLabel.Content = ""
                Case 3
                    textLabel.Content = ""
            End Select
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 18 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)

            textLabel = New Label()
            textLabel.Foreground = System.Windows.Media.Brushes.Black
            textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
            textLabel.FontSize = 14
            Select Case WrMethod(WrNo)
                Case 0
                    ' The increment is a count, so it is formatted with no decimals.
                    textLabel.Content = "= " & Format(WrQIncr(WrNo), "0")
                Case 1
                    textLabel.Content = ""
                Case 2
                    textLabel.Content = ""
                Case 3
                    textLabel.Content = ""
            End Select
            ' Measure the Label so we can get its size.
            textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            capSize = textLabel.DesiredSize
            Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
            Canvas.SetLeft(textLabel, MarginL + 24 * _gridSpacing)
            pageCanvas.Children.Add(textLabel)


            ' Lin jumps to a fixed 15 so the lower section starts at the same height whatever
            ' number of rows either column used.
            Lin = 15


            'Grid
            gridLines = New Shapes.Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            SpanStartX = MarginL
            SpanStartY = MarginT + 4.5 * _gridSpacing
            SpanEndX = SpanStartX + (30 * _gridSpacing)
            ' This later value of SpanStartY is the one drawn, so the rule sits at row 15 across
            ' the full box width.
            SpanStartY = MarginT + Lin * _gridSpacing
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            pageCanvas.Children.Add(gridLines)

            'Calc table:
            If WrCurrentCalc(WrNo) Then

                Lin = Lin + 1
                textLabel = New Label()
                textLabel.Foreground = System.Windows.Media.Brushes.Black
                textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                textLabel.FontSize = 14
                textLabel.Content = "CALCULATION SAMPLE"

                ' For user-defined flows, the heading gets the ID of each user flow slot whose
                ' value equals the first calculated flow, so a flow in several slots lists several
                ' IDs.
                If WrMethod(WrNo) = 3 Then
                    For SharedIndex = 1 To MaxUserQs
                        ' The match is an exact equality between stored values, so a slot whose
                        ' flow differs even slightly from WrQ(WrNo, 0) adds no ID.
                        If WrUserQs(SharedIndex, WrNo) = WrQ(WrNo, 0) Then
                            textLabel.Content = textLabel.Content & " " & WrUserQsID(SharedIndex, WrNo)
                        End If
                    Next
                End If
                ' Measure the Label so we can get its size.
                textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                capSize = textLabel.DesiredSize
                Canvas.SetTop(textLabel, MarginT + Lin * _gridSpacing - capSize.Height * 0.5)
                Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
                pageCanvas.Children.Add(textLabel)

                'Grid
                gridLines = New Shapes.Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                SpanStartX = MarginL
                SpanStartY = MarginT + 4.5 * _gridSpacing
                SpanEndX = SpanStartX + (30 * _gridSpacing)
                ' With Lin at 16 before the loop, this draws horizontal lines at rows 17, 18, 19
                ' and 20 and leaves Lin at 20.
                For SharedIndex = 1 To 4
                    Lin = Lin + 1
                    SpanStartY = MarginT + Lin * _gridSpacing
                    sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                Next SharedIndex
                ' Vertical lines at 3, 6, …, 27 grid units span rows 17 to 20, cutting the 30-unit
                ' width into ten 3-unit columns.
                For SharedIndex = 1 To 9
                    SpanStartX = MarginL + ((SharedIndex * 3) * _gridSpacing)
                    SpanStartY = MarginT + ((Lin - 3) * _gridSpacing)
                    SpanEndX = SpanStartX
                    SpanEndY = SpanStartY + (3 * _gridSpacing)
                    sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Next SharedIndex
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)

                'calc data:
                Dim row0 As String
                ' Only broad-crested weirs (type 2) get an eighth column for critical depth; for
                ' other types that column's header, unit and value are empty strings.
                If WrType(WrNo) = 2 Then row0 = "Crit Depth" Else row0 = ""
                ' Lin goes back from 20 to 17 so the header, unit and value rows fill the three
                ' bands between the horizontal lines.
                Lin = Lin - 3
                ' Column centres are 1.5, 4.5, … grid units, the midpoints of the first eight
                ' 3-unit columns, so each label is centred between two vertical lines.
                Dim colsWidth() As Single = New Single() {1.5, 4.5, 7.5, 10.5, 13.5, 16.5, 19.5, 22.5}
                Dim row1() As String = New String() {"Flow", "Depth", "Area", "Velocity", "Top Width", "HGL", "EGL", row0}

                ' UBound of colsWidth sets the count for all three rows, so row1, row2 and row3
                ' must each have at least as many entries as colsWidth.
                For SharedIndex = 0 To UBound(colsWidth)
                    textLabel = New Label()
                    textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    textLabel.FontSize = 12
                    textLabel.Content = row1(SharedIndex)
                    ' Measure the Label so we can get its size.
                    textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    capSize = textLabel.DesiredSize
                    Canvas.SetTop(textLabel, MarginT + (Lin * _gridSpacing))
                    ' Subtracting half the measured width centres the text on the column midpoint;
                    ' here the label's top is on the row line rather than centred on it, so the
                    ' text sits inside the band.
                    Canvas.SetLeft(textLabel, MarginL + (colsWidth(SharedIndex) * _gridSpacing) - (capSize.Width * 0.5))
                    pageCanvas.Children.Add(textLabel)
                Next

                ' The second row shows the units for each column, using the same unit strings as
                ' the values in the third row.
                If WrType(WrNo) = 2 Then row0 = "(" & UnitFeet & ")" Else row0 = ""
                Lin = Lin + 1
                Dim row2() As String = New String() {"(" & UnitQ & ")", "(" & UnitFeet & ")", "(" & UnitArea & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", row0}
                For SharedIndex = 0 To UBound(colsWidth)
                    textLabel = New Label()
                    textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    textLabel.FontSize = 12
                    textLabel.Content = row2(SharedIndex)
                    ' Measure the Label so we can get its size.
                    textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    capSize = textLabel.DesiredSize
                    Canvas.SetTop(textLabel, MarginT + (Lin * _gridSpacing))
                    Canvas.SetLeft(textLabel, MarginL + (colsWidth(SharedIndex) * _gridSpacing) - (capSize.Width * 0.5))
                    pageCanvas.Children.Add(textLabel)
                Next

                ' Only element 0 of each calculated array is shown, the first computed point,
                ' matching the flow used for the ID lookup above.
                If WrType(WrNo) = 2 Then row0 = Format(WrYc(WrNo, 0), UnitFormat) Else row0 = ""
                Lin = Lin + 1
                ' HGL and EGL are shown as elevations: the calculated depth or energy value plus
                ' the crest elevation. For example, a depth of 1.2 on a crest at 100.0 gives an
                ' HGL of 101.2.
                Dim row3() As String = New String() {Format(WrQ(WrNo, 0), UnitFormat), Format(WrDepth(WrNo, 0), UnitFormat), Format(WrArea(WrNo, 0), UnitFormat), Format(WrVel(WrNo, 0), UnitFormat), Format(WrTopWid(WrNo, 0), UnitFormat), Format(WrDepth(WrNo, 0) + WrCrestEl(WrNo), UnitFormat), Format(WrEGL(WrNo, 0) + WrCrestEl(WrNo), UnitFormat), row0}
                For SharedIndex = 0 To UBound(colsWidth)
                    textLabel = New Label()
                    textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    textLabel.FontSize = 12
                    textLabel.Content = row3(SharedIndex)
                    ' Measure the Label so we can get its size.
                    textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    capSize = textLabel.DesiredSize
                    Canvas.SetTop(textLabel, MarginT + (Lin * _gridSpacing))
                    Canvas.SetLeft(textLabel, MarginL + (colsWidth(SharedIndex) * _gridSpacing) - (capSize.Width * 0.5))
                    pageCanvas.Children.Add(textLabel)
                Next

                If notes <> "" Then
                    Lin = Lin + 1
                    textLabel = New Label()
                    textLabel.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                    textLabel.FontSize = 8
                    textLabel.Content = "Notes:" & notes
                    ' Measure the Label so we can get its size.
                    textLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    capSize = textLabel.DesiredSize
                    Canvas.SetTop(textLabel, MarginT + (Lin * _gridSpacing) + (capSize.Height * 0.15))
                    Canvas.SetLeft(textLabel, MarginL + 0.25 * _gridSpacing)
                    pageCanvas.Children.Add(textLabel)
                End If

                ' The closing rule is drawn one row below the value row, so Lin ends on that rule
                ' and the image starts one row further down.
                Lin = Lin + 1
                'Grid
                gridLines = New Shapes.Path()
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                SpanStartX = MarginL
                SpanStartY = MarginT + (Lin * _gridSpacing)
                SpanEndX = SpanStartX + (30 * _gridSpacing)
                SpanStartY = MarginT + (Lin * _gridSpacing)
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                pageCanvas.Children.Add(gridLines)
            End If

            ' The image's top row is 16 when no calculation table was drawn and 21 when one was
            ' (22 if a notes line was added).
            Lin = Lin + 1
            'weir image:
            Dim Image1 As New System.Windows.Controls.Image()
            SpanStartY = MarginT + (Lin * _gridSpacing)
            ' Row 40 is the bottom edge of the body box, so the image must fit between its top row
            ' and that edge.
            SpanEndY = MarginT + (40 * _gridSpacing)
            ' Uniform stretch keeps the picture's aspect ratio inside the width-by-height box, so
            ' only one of the two dimensions is usually filled.
            Image1.Stretch = System.Windows.Media.Stretch.Uniform
            Image1.Width = 29.5 * _gridSpacing
            Image1.Height = 15 * _gridSpacing
            ' The 15-grid height is reduced to the space left above the box bottom minus 4 units.
            ' For example, with a spacing of 20 at row 21, the space is 19 × 20 − 4 = 376, which
            ' is more than the 300 asked for, so nothing changes.
            If Image1.Height > (SpanEndY - SpanStartY - 4) Then Image1.Height = SpanEndY - SpanStartY - 4
            ' The report shows the same ImageSource as the on-screen WeirImage control, so it
            ' shows whatever picture that control holds when this runs.
            Image1.Source = WeirImage.Source
            Canvas.SetTop(Image1, MarginT + (Lin * _gridSpacing))
            Canvas.SetLeft(Image1, MarginL + (0.2 * _gridSpacing))
            pageCanvas.Children.Add(Image1)


            ' A watermark is added over the page content when the stored IsReg setting is false,
            ' after everything else so it is drawn on top.
            If My.Settings.IsReg = False Then AddWatermark(pageCanvas)

            Dim content As New PageContent()
            ' PageContent accepts its FixedPage through IAddChild when built in code, which is how
            ' the page becomes a child of the content entry.
            CType(content, IAddChild).AddChild(page) ' add <FixedPage
            MyReport.Pages.Add(content)

            ' PageNo is a running counter across report-building calls, not a value computed from
            ' the number of pages in MyReport.
            PageNo += 1

        Catch ex As Exception
            ' Only the exception message is shown; details are not logged, and the caller gets no
            ' sign that the page was not added.
            MsgBox(ex.Message)
        Finally

        End Try

    End Sub

End Class
