' Lays out one letter-size fixed page describing the orifice selected by OrNo, and appends it to
' the MyReport document. BuildOrificeReport places absolutely positioned WPF labels and path
' geometries on a Canvas, and most positions are multiples of _gridSpacing measured from MarginT,
' MarginL and MarginR. A row counter r steps down the page. The left column lists geometry and
' hydraulic inputs chosen by OrType, and the right column lists discharge settings chosen by
' OrMethod. An optional sample-calculation table and the orifice picture follow below. All orifice
' values come from arrays indexed by OrNo, the method overwrites the shared drawing fields
' gridLines, sData, SpanStartX/Y, SpanEndX/Y and SharedIndex, and PageNo goes up only after the
' page is added.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Shapes
Imports System.Windows.Controls.Primitives
Imports System.Globalization

Partial Public Class ReportViewerWindow
    Inherits Window

    ''' <summary>
    ''' Builds the page for the orifice at index OrNo and adds it to MyReport. It reads only the Or*
    ''' arrays at OrNo, plus row 0 of the per-result arrays, so OrNo must be set and those arrays
    ''' filled before the call. On any exception the message is shown and no page is added.
    ''' </summary>
    Public Sub BuildOrificeReport()
        Try
            ' Page size is in WPF device-independent units of 1/96 inch: 8.5 × 96 = 816 wide and
            ' 11 × 96 = 1056 tall, a US Letter sheet.
            Dim pgSize As New Size(8.5 * 96, 11 * 96)
            ' The paginator is set first because the canvas size below is read back from it, so
            ' the page and the canvas stay the same size.
            MyReport.DocumentPaginator.PageSize = pgSize

            'add the page to the document
            Dim page As New FixedPage()
            page.Width = pgSize.Width
            page.Height = pgSize.Height
            ' Canvas gives absolute placement; every element below is positioned with
            ' Canvas.SetTop/SetLeft relative to the page's top-left corner.
            Dim myCan As New Canvas
            myCan.Width = MyReport.DocumentPaginator.PageSize.Width
            myCan.Height = MyReport.DocumentPaginator.PageSize.Height
            page.Children.Add(myCan)

            ' Starts empty; the notes line in the calculation table is drawn only when this holds
            ' text.
            Dim sNote As String = ""

            Dim label As New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 24
            label.Content = "Orifice Report"
            ' The title sits on the top margin, shifted a quarter grid step left; the other
            ' left-aligned header labels use the same offset so they share one left edge.
            Canvas.SetTop(label, MarginT)
            Canvas.SetLeft(label, MarginL - _gridSpacing * 0.25)
            myCan.Children.Add(label)
            label = New Label
            label.FontSize = 10
            ' Shows the project filename when one is set, otherwise falls back to the project
            ' title.
            If STXFilename <> "" Then label.Content = "Project filename: " & STXFilename Else _
                label.Content = " Project Name: " & ProjTitle
            ' Measuring against an unbounded size yields the label's natural DesiredSize, whose
            ' width is needed to right-align it before it is placed.
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim textSize As Size = label.DesiredSize
            Canvas.SetTop(label, MarginT)
            ' Right alignment: left = canvas width − right margin − text width, plus a quarter
            ' grid step, so the right edge mirrors the quarter-step overhang of the left header
            ' labels.
            Canvas.SetLeft(label, myCan.Width - MarginR - textSize.Width + _gridSpacing * 0.25)
            myCan.Children.Add(label)
            label = New Label
            label.FontSize = 10
            label.Content = "Studio Express by Fabrikam Water Tools " & AppVersion
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            ' Subtracting half the measured height centres the label vertically on grid row 2
            ' below the top margin; most labels further down use the same centring.
            Canvas.SetTop(label, MarginT + 2 * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL - _gridSpacing * 0.25)
            myCan.Children.Add(label)
            label = New Label
            label.FontSize = 10
            ' DateString is the current system date as text, so the page shows the day it was
            ' built.
            label.Content = DateString
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + 2 * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, myCan.Width - MarginR - textSize.Width + _gridSpacing * 0.25)
            myCan.Children.Add(label)
            ' In path markup, "M x,y" moves the pen to a point and "H x" draws a horizontal line
            ' to x; sData is rebuilt from empty for every path.
            gridLines = New Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            SpanStartX = MarginL
            SpanStartY = MarginT + 1.5 * _gridSpacing
            ' Draws a rule 1.5 grid steps below the top margin and 30 grid steps long, between the
            ' two header lines.
            SpanEndX = SpanStartX + 30 * _gridSpacing : SpanEndY = SpanStartY
            ' Coordinates are converted with the invariant culture so the decimal separator is
            ' always a period, as path markup expects, whatever the user's locale.
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            myCan.Children.Add(gridLines)

            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            label.FontSize = 18
            ' The orifice identifier goes on the left, and "Orifice" followed by its index goes on
            ' the right of the same line.
            label.Content = OrId(OrNo)
            Canvas.SetTop(label, MarginT + 3 * _gridSpacing)
            Canvas.SetLeft(label, MarginL - _gridSpacing * 0.25)
            myCan.Children.Add(label)
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            label.FontSize = 18
            label.Content = "Orifice " & OrNo.ToString
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + 3 * _gridSpacing)
            ' Unlike the header labels, this one has no quarter-step overhang, so its right edge
            ' sits exactly on the right margin.
            Canvas.SetLeft(label, myCan.Width - MarginR - textSize.Width)
            myCan.Children.Add(label)
            gridLines = New Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            SpanStartX = MarginL
            SpanStartY = MarginT + 4.5 * _gridSpacing
            ' Box outline: start at row 4.5, go right 30 steps, down to row 40, back left and up
            ' to the start. This closes a 30 × 35.5 grid-step rectangle that frames the body of
            ' the page.
            SpanEndX = SpanStartX + 30 * _gridSpacing : SpanEndY = MarginT + 40 * _gridSpacing
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            myCan.Children.Add(gridLines)
            ' r is the current row in grid steps. Starting at 4.5 (the box top) and incrementing
            ' before each row puts the first row at 5.5, one step inside the box.
            Dim r As Single = 4.5
            r = r + 1
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            label.FontSize = 14
            ' Type codes 1, 2 and 3 select the heading; any other value leaves the heading blank.
            If OrType(OrNo) = 1 Then label.Content = "CIRCULAR ORIFICE"
            If OrType(OrNo) = 2 Then label.Content = "RECTANGULAR ORIFICE"
            If OrType(OrNo) = 3 Then label.Content = "ORIFICE PLATE"
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + _gridSpacing * 0.25)
            myCan.Children.Add(label)
            r = r + 1
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            ' Circular orifices and plates show OrDia as a diameter. Rectangular ones show the
            ' same array as the rise, paired with OrSpan below.
            If OrType(OrNo) = 1 Or OrType(OrNo) = 3 Then label.Content = "Orifice Diameter"
            If OrType(OrNo) = 2 Then label.Content = "Orifice Rise"
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + _gridSpacing * 0.25)
            myCan.Children.Add(label)
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            ' The value column starts 6 grid steps from the margin; values use UnitFormat and the
            ' inch unit label.
            label.Content = "= " & Format(OrDia(OrNo), UnitFormat) & " " & UnitIn
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 6 * _gridSpacing)
            myCan.Children.Add(label)

            ' Extra row for rectangular orifices only. Trace for type 2: title at 5.5, rise 6.5,
            ' span 7.5, elevation 8.5, headwater 9.5, coefficient 10.5.
            If OrType(OrNo) = 2 Then
                r = r + 1
                label = New Label
                label.Foreground = Brushes.Black
                label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                label.FontSize = 14
                label.Content = "Orifice Span"
                label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                textSize = label.DesiredSize
                Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
                Canvas.SetLeft(label, MarginL + _gridSpacing * 0.25)
                myCan.Children.Add(label)
                label = New Label
                label.Foreground = Brushes.Black
                label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                label.FontSize = 14
                label.Content = "= " & Format(OrSpan(OrNo), UnitFormat) & " " & UnitIn
                label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                textSize = label.DesiredSize
                Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
                Canvas.SetLeft(label, MarginL + 6 * _gridSpacing)
                myCan.Children.Add(label)
            End If
            ' Plate rows show the hole count as a whole number and the plate height in feet. For a
            ' plate the rows run: title 5.5, diameter 6.5, holes 7.5, plate height 8.5, invert
            ' 9.5, headwater 10.5, coefficient 11.5.
            If OrType(OrNo) = 3 Then
                r = r + 1
                label = New Label
                label.Foreground = Brushes.Black
                label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                label.FontSize = 14
                label.Content = "No. Holes"
                label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                textSize = label.DesiredSize
                Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
                Canvas.SetLeft(label, MarginL + _gridSpacing * 0.25)
                myCan.Children.Add(label)
                label = New Label
                label.Foreground = Brushes.Black
                label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                label.FontSize = 14
                label.Content = "= " & Format(OrHoles(OrNo), "0")
                label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                textSize = label.DesiredSize
                Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
                Canvas.SetLeft(label, MarginL + 6 * _gridSpacing)
                myCan.Children.Add(label)
                r = r + 1
                label = New Label
                label.Foreground = Brushes.Black
                label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                label.FontSize = 14
                label.Content = "Plate Height"
                label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                textSize = label.DesiredSize
                Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
                Canvas.SetLeft(label, MarginL + _gridSpacing * 0.25)
                myCan.Children.Add(label)
                label = New Label
                label.Foreground = Brushes.Black
                label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                label.FontSize = 14
                label.Content = "= " & Format(OrHt(OrNo), UnitFormat) & " " & UnitFeet
                label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                textSize = label.DesiredSize
                Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
                Canvas.SetLeft(label, MarginL + 6 * _gridSpacing)
                myCan.Children.Add(label)
            End If
            r = r + 1
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            ' OrElev is labelled as the invert for plates and as the centroid elevation for the
            ' other types; the value line is the same either way.
            If OrType(OrNo) = 3 Then label.Content = "Invert Elevation" Else label.Content = "Centroid Elevation"
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + _gridSpacing * 0.25)
            myCan.Children.Add(label)
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            label.Content = "= " & Format(OrElev(OrNo), UnitFormat) & " " & UnitFeet
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 6 * _gridSpacing)
            myCan.Children.Add(label)

            r = r + 1
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            label.Content = "Maximum Headwater"
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + _gridSpacing * 0.25)
            myCan.Children.Add(label)
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            label.Content = "= " & Format(OrMaxHd(OrNo), UnitFormat) & " " & UnitFeet
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 6 * _gridSpacing)
            myCan.Children.Add(label)
            r = r + 1
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            label.Content = "Orifice Coefficient, Co"
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + _gridSpacing * 0.25)
            myCan.Children.Add(label)
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            ' The coefficient uses a fixed pattern instead of UnitFormat, with two to three
            ' decimals: 0.6 → "0.60", 0.615 → "0.615".
            label.Content = "= " & Format(OrCoeff(OrNo), "0.00#")
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 6 * _gridSpacing)
            myCan.Children.Add(label)

            ' The tailwater row appears only when a positive tailwater is stored and the type is
            ' not a plate, so a zero tailwater counts as none. For a circular orifice this is the
            ' sixth row, at 10.5; for a rectangular one it is at 11.5.
            If OrTw(OrNo) > 0 And OrType(OrNo) <> 3 Then
                r = r + 1
                label = New Label
                label.Foreground = Brushes.Black
                label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                label.FontSize = 14
                label.Content = "Tailwater Elev"
                label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                textSize = label.DesiredSize
                Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
                Canvas.SetLeft(label, MarginL + _gridSpacing * 0.25)
                myCan.Children.Add(label)
                label = New Label
                label.Foreground = Brushes.Black
                label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                label.FontSize = 14
                label.Content = "= " & Format(OrTw(OrNo), UnitFormat) & " " & UnitFeet
                label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                textSize = label.DesiredSize
                Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
                Canvas.SetLeft(label, MarginL + 6 * _gridSpacing)
                myCan.Children.Add(label)
            End If

            ' Resets r so the discharge column, 18 grid steps in, starts on the same row (5.5) as
            ' the left column.
            r = 4.5
            r = r + 1
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            label.FontSize = 14
            label.Content = "DISCHARGE"
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 18 * _gridSpacing)
            myCan.Children.Add(label)
            r = r + 1
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            label.Content = "Method"
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 18 * _gridSpacing)
            myCan.Children.Add(label)
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            ' Method codes 0–3 select the wording. Labels sit at 18 grid steps and values at 24.
            If OrMethod(OrNo) = 0 Then label.Content = "= Q vs Depth"
            If OrMethod(OrNo) = 1 Then label.Content = "= Known Q"
            If OrMethod(OrNo) = 2 Then label.Content = "= Known Depth"
            If OrMethod(OrNo) = 3 Then label.Content = "= User-defined"
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 24 * _gridSpacing)
            myCan.Children.Add(label)
            r = r + 1
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            ' The second row depends on the method. Q vs Depth shows the minimum flow, Known Q
            ' shows OrQMax as the known flow, and Known Depth shows OrKnownD in feet; user-defined
            ' leaves it blank.
            If OrMethod(OrNo) = 0 Then label.Content = "Q Min"
            If OrMethod(OrNo) = 1 Then label.Content = "Known Q"
            If OrMethod(OrNo) = 2 Then label.Content = "known Depth"
            If OrMethod(OrNo) = 3 Then label.Content = ""
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 18 * _gridSpacing)
            myCan.Children.Add(label)
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            If OrMethod(OrNo) = 0 Then label.Content = "= " & Format(OrQMin(OrNo), UnitFormat) & " " & UnitQ
            If OrMethod(OrNo) = 1 Then label.Content = "= " & Format(OrQMax(OrNo), UnitFormat) & " " & UnitQ
            If OrMethod(OrNo) = 2 Then label.Content = "= " & Format(OrKnownD(OrNo), UnitFormat) & " " & UnitFeet
            If OrMethod(OrNo) = 3 Then label.Content = ""
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 24 * _gridSpacing)
            myCan.Children.Add(label)
            r = r + 1
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            ' Only method 0 fills the third and fourth rows (maximum flow and increment count).
            ' Other methods draw empty labels in those places, so the row positions stay the same.
            If OrMethod(OrNo) = 0 Then label.Content = "Q Max"
            If OrMethod(OrNo) = 1 Then label.Content = ""
            If OrMethod(OrNo) = 2 Then label.Content = ""
            If OrMethod(OrNo) = 3 Then label.Content = ""
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 18 * _gridSpacing)
            myCan.Children.Add(label)
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            Select Case OrMethod(OrNo)
                Case 0
                    label.Content = "= " & Format(OrQMax(OrNo), UnitFormat) & " " & UnitQ
                Case 1, 2, 3
                    label.Content = ""
            End Select
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 24 * _gridSpacing)
            myCan.Children.Add(label)
            r = r + 1
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            Select Case OrMethod(OrNo)
                Case 0
                    label.Content = "Increments"
                Case 1, 2, 3
                    label.Content = ""
            End Select
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 18 * _gridSpacing)
            myCan.Children.Add(label)
            label = New Label
            label.Foreground = Brushes.Black
            label.FontFamily = New System.Windows.Media.FontFamily("Arial")
            label.FontSize = 14
            Select Case OrMethod(OrNo)
                Case 0
                    label.Content = "= " & Format(OrQIncr(OrNo), "0")
                Case 1, 2, 3
                    label.Content = ""
            End Select
            label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            textSize = label.DesiredSize
            Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
            Canvas.SetLeft(label, MarginL + 24 * _gridSpacing)
            myCan.Children.Add(label)

            ' The separator is fixed at row 15, whatever number of input rows was drawn. The
            ' longest left column (plate or rectangular with tailwater, last row 11.5) and the
            ' right column (last row 9.5) both end above it.
            r = 15
            gridLines = New Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            SpanStartX = MarginL
            SpanStartY = MarginT + 4.5 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            SpanStartY = MarginT + r * _gridSpacing
            sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            myCan.Children.Add(gridLines)

            ' The table appears only when OrCurrentCalc is set and the stored head at index 0 is
            ' positive. Index 0 of OrQ, OrHead, OrArea and OrVel holds the sample row printed
            ' below.
            If OrCurrentCalc(OrNo) And OrHead(OrNo, 0) > 0 Then

                r = r + 1
                label = New Label
                label.Foreground = Brushes.Black
                label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                label.FontSize = 14
                label.Content = "CALCULATION SAMPLE"

                If OrMethod(OrNo) = 3 Then
                    For SharedIndex = 1 To MaxUserQs
                        ' For user-defined discharge, appends the ID of every user flow equal to
                        ' the sample flow OrQ(OrNo, 0) to the title. With no match the plain title
                        ' remains.
                        If OrUserQs(SharedIndex, OrNo) = OrQ(OrNo, 0) Then label.Content = label.Content & " " & OrUserQsID(SharedIndex, OrNo)
                    Next
                End If


                label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                textSize = label.DesiredSize
                Canvas.SetTop(label, MarginT + r * _gridSpacing - textSize.Height * 0.5)
                Canvas.SetLeft(label, MarginL + _gridSpacing * 0.25)
                myCan.Children.Add(label)

                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                SpanStartX = MarginL
                SpanStartY = MarginT + 4.5 * _gridSpacing
                SpanEndX = SpanStartX + 30 * _gridSpacing
                ' Table grid with the title at row 16: four horizontal rules at rows 17–20. Then
                ' nine verticals every 3 steps (x = 3, 6, … 27) run from row 17 down to row 20,
                ' giving three cell rows.
                For SharedIndex = 1 To 4
                    r = r + 1
                    SpanStartY = MarginT + r * _gridSpacing
                    sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                Next SharedIndex
                For SharedIndex = 1 To 9
                    SpanStartX = MarginL + SharedIndex * 3 * _gridSpacing : SpanStartY = MarginT + (r - 3) * _gridSpacing : SpanEndX = SpanStartX : SpanEndY = SpanStartY + 3 * _gridSpacing
                    sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
                Next SharedIndex
                gridLines.Data = Geometry.Parse(sData)
                myCan.Children.Add(gridLines)
                Dim cSub As String = ""
                ' Moves back to row 17, the top rule, for the header row. Headers, units and
                ' values then sit at rows 17, 18 and 19, with their tops on the rule rather than
                ' centred.
                r = r - 3
                ' Column centres 1.5, 4.5 … 16.5 are the midpoints of the first six 3-step cells.
                ' Each label's left edge is the centre minus half its measured width, so the text
                ' is centred in its cell.
                Dim colOffset() As Single = {1.5, 4.5, 7.5, 10.5, 13.5, 16.5}
                Dim colText() = {"Flow", "Head", "Area", "Velocity", "Vel Head", "WS Elev"}
                For SharedIndex = 0 To UBound(colOffset)
                    label = New Label
                    label.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    label.FontSize = 12
                    label.Content = colText(SharedIndex)
                    label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = label.DesiredSize
                    Canvas.SetTop(label, MarginT + r * _gridSpacing)
                    Canvas.SetLeft(label, MarginL + colOffset(SharedIndex) * _gridSpacing - textSize.Width * 0.5)
                    myCan.Children.Add(label)
                Next SharedIndex
                r = r + 1
                ' Units row; UnitFeet appears three times because head, velocity head and
                ' water-surface elevation are all lengths.
                Dim colSub() = {"(" & UnitQ & ")", "(" & UnitFeet & ")", "(" & UnitArea & ")", "(" & UnitVel & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")"}
                For SharedIndex = 0 To UBound(colOffset)
                    label = New Label
                    label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    label.FontSize = 12
                    label.Content = colSub(SharedIndex)
                    label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = label.DesiredSize
                    Canvas.SetTop(label, MarginT + r * _gridSpacing)
                    Canvas.SetLeft(label, MarginL + colOffset(SharedIndex) * _gridSpacing - textSize.Width * 0.5)
                    myCan.Children.Add(label)
                Next SharedIndex
                r = r + 1
                ' Water-surface elevation adds the head to the higher of tailwater and orifice
                ' elevation. For example, OrElev 100, OrTw 102 and head 1.5 give "103.500"; with
                ' OrTw 0 they give "101.500".
                If OrTw(OrNo) > OrElev(OrNo) Then
                    cSub = Format(OrTw(OrNo) + OrHead(OrNo, 0), "0.000")
                Else
                    cSub = Format(OrElev(OrNo) + OrHead(OrNo, 0), "0.000")
                End If
                ' Velocity head is V²/(2·Gravity); V = 8 with Gravity = 32.2 gives 64/64.4 ≈
                ' "0.994". Every value is fixed to three decimals.
                Dim colValues() = {Format(OrQ(OrNo, 0), "0.000"), Format(OrHead(OrNo, 0), "0.000"), Format(OrArea(OrNo, 0), "0.000"), Format(OrVel(OrNo, 0), "0.000"), Format(OrVel(OrNo, 0) ^ 2 / (2 * Gravity), "0.000"), cSub}
                For SharedIndex = 0 To UBound(colOffset)
                    label = New Label
                    label.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    label.FontSize = 12
                    label.Content = colValues(SharedIndex)
                    label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = label.DesiredSize
                    Canvas.SetTop(label, MarginT + r * _gridSpacing)
                    Canvas.SetLeft(label, MarginL + colOffset(SharedIndex) * _gridSpacing - textSize.Width * 0.5)
                    myCan.Children.Add(label)
                Next SharedIndex

                ' Adds a small italic line below the values and pushes the closing rule down one
                ' row.
                If sNote <> "" Then
                    r = r + 1
                    label = New Label
                    label.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                    label.FontSize = 8
                    label.Content = "Notes:" & sNote
                    label.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    textSize = label.DesiredSize
                    Canvas.SetTop(label, MarginT + r * _gridSpacing + textSize.Height * 0.15)
                    Canvas.SetLeft(label, MarginL + _gridSpacing * 0.25)
                    myCan.Children.Add(label)
                End If
                ' The closing rule goes one row below the values (row 20 without a note), and r
                ' stays there for the image.
                r = r + 1
                gridLines = New Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                SpanStartX = MarginL
                SpanStartY = MarginT + r * _gridSpacing
                SpanEndX = SpanStartX + 30 * _gridSpacing
                SpanStartY = MarginT + r * _gridSpacing
                sData = sData & " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
                gridLines.Data = Geometry.Parse(sData)
                myCan.Children.Add(gridLines)

            End If

            ' The image starts one row lower: row 21 after a table without a note, or row 16 when
            ' no table was drawn.
            r = r + 1
            Dim im As Image = New Image()
            SpanStartY = MarginT + r * _gridSpacing
            SpanEndY = MarginT + 40 * _gridSpacing
            im.Stretch = Stretch.Uniform
            im.Width = 29.5 * _gridSpacing
            im.Height = 15 * _gridSpacing
            ' The height is 15 grid steps unless that would come within 4 units of the box bottom
            ' at row 40. Stretch.Uniform then scales the picture into that area while keeping its
            ' aspect ratio.
            If im.Height > SpanEndY - SpanStartY - 4 Then im.Height = SpanEndY - SpanStartY - 4
            ' Uses the source already loaded into the window's OrificeImage control, so the report
            ' shows the same picture as the screen.
            im.Source = OrificeImage.Source
            Canvas.SetTop(im, MarginT + r * _gridSpacing)
            Canvas.SetLeft(im, MarginL + 0.2 * _gridSpacing)
            myCan.Children.Add(im)


            ' When the IsReg setting is False, a watermark is drawn on the canvas before the page
            ' is added.
            If My.Settings.IsReg = False Then AddWatermark(myCan)

            ' add the page to the page content
            Dim pageContent As New PageContent()
            ' PageContent takes its FixedPage through IAddChild, and adding it to MyReport.Pages
            ' puts this page at the end of the document.
            CType(pageContent, IAddChild).AddChild(page)
            MyReport.Pages.Add(pageContent)
            ' PageNo counts only pages actually added; an exception above jumps to Catch before
            ' this line.
            PageNo += 1

        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so the caller sees no exception and
            ' the partly built page is dropped.
            MsgBox(ex.Message)
        Finally


        End Try
    End Sub

End Class
