' Lays out one fixed page of the IDF report and appends it to MyReport. BuildIDFReport places
' everything on a Canvas in multiples of _gridScale, measured from the margin fields. The page
' holds a heading block, a ruled table of equation coefficients per return period, a ruled table
' of intensities for durations of 5 to 60 minutes, and a framed area for a chart that PlotIDF
' fills. Ruling is drawn as Path shapes parsed from path-markup strings, and labels are measured
' before placement so they can be centred or right-aligned. The method works through class fields
' such as sData, CurrentX, CurrentY, EndX, EndY, chart, legend and PageNo, and advances PageNo
' once for each page it adds.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.C1Chart
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class CompositeReportWindow
    Inherits Window

    ''' <summary>
    ''' Builds the page in one pass. Column 0 (MarginL to MarginL + 3 grid units) holds row
    ''' captions, and each value column is three units wide, so curve CursorX is centred at MarginL
    ''' + (1.5 + 3 * CursorX) units. For example, curve 1 is centred at 4.5 and curve 9 at 28.5.
    ''' </summary>
    Public Sub BuildIDFReport()
        Dim pg As FixedPage
        Dim pageCanvas As Canvas
        Dim lbl As Label
        Dim sz As Windows.Size

        Try
            ' 816 by 1056 device-independent units is 8.5 by 11 inches at WPF's 96 units per inch.
            ' The same size is applied to the paginator and to the page.
            Dim pageDims As Object = New Windows.Size(816, 1056)

            MyReport.DocumentPaginator.PageSize = pageDims

            pg = New FixedPage
            pg.Width = pageDims.Width
            pg.Height = pageDims.Height
            pageCanvas = New Canvas
            ' The canvas reads its size back from the paginator, so it matches the page size set
            ' just above.
            pageCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
            pageCanvas.Height = MyReport.DocumentPaginator.PageSize.Height

            pg.Children.Add(pageCanvas)
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            lbl.FontSize = 24
            lbl.Content = "IDF Report"
            Canvas.SetTop(lbl, MarginT)
            Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            pageCanvas.Children.Add(lbl)
            lbl = New Label
            lbl.FontSize = 10
            lbl.Content = "IDF filename: " & IdfFilename
            ' Measuring with unlimited space gives the label's natural DesiredSize before any
            ' layout pass, which the right-alignment below needs. Every later label is measured
            ' the same way for centring.
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT)
            ' Right-aligns the label so its right edge lands a quarter grid unit past the right
            ' margin: left = width - MarginR - labelWidth + 0.25 units.
            Canvas.SetLeft(lbl, pageCanvas.Width - MarginR - sz.Width + 0.25 * _gridScale)
            pageCanvas.Children.Add(lbl)
            lbl = New Label
            lbl.FontSize = 10
            ' DateString is the current system date as text, so each build stamps the day it runs.
            lbl.Content = DateString
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 1 * _gridScale)
            Canvas.SetLeft(lbl, pageCanvas.Width - MarginR - sz.Width + 0.25 * _gridScale)
            pageCanvas.Children.Add(lbl)
            lbl = New Label
            lbl.FontSize = 8
            lbl.Content = ProdName & AppVersion
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            ' Subtracting half the measured height centres the label vertically on the y value.
            ' Row labels below use the same pattern, so y = MarginT + 4.5 units means the middle
            ' of the row between 4 and 5.
            Canvas.SetTop(lbl, MarginT + 1.7 * _gridScale - sz.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            pageCanvas.Children.Add(lbl)

            ' shaded rows for the coefficient table
            gridLines = New System.Windows.Shapes.Path
            ' Shading is a horizontal stroke one grid unit thick. A stroke is centred on its path,
            ' so a line at y = 5.5 units fills the band from 5 to 6, which is the second
            ' coefficient row. Each band runs 27 units from MarginL.
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            gridLines.StrokeThickness = _gridScale
            ' sData accumulates the markup for one whole Path and is cleared before each new group
            ' of lines.
            sData = ""
            CurrentX = MarginL
            CurrentY = MarginT + 5.5 * _gridScale
            EndX = CurrentX + 27 * _gridScale
            ' In path markup, M moves to a point, H draws horizontally to an x and V vertically to
            ' a y. Numbers use the invariant culture so the decimal separator is always a period;
            ' a comma decimal would be read as a coordinate separator by Geometry.Parse.
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            ' Only Poly fills a fourth coefficient row, so only it gets the second band at 7.5
            ' units.
            If IdfType = "Poly" Then
                CurrentY = MarginT + 7.5 * _gridScale
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            End If
            ' The shading is added to the canvas before the black ruling and the text, so those
            ' later children draw over it.
            gridLines.Data = Geometry.Parse(sData)
            pageCanvas.Children.Add(gridLines)

            ' grid for intensity equations
            gridLines = New System.Windows.Shapes.Path
            ' Black ruling for the coefficient table is an outer box 30 units wide, spanning 2 to
            ' 8 units down. This gives an equation row (2 to 3), a return-period header row (3 to
            ' 4) and four coefficient rows (4 to 8).
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            CurrentX = MarginL
            CurrentY = MarginT + 2 * _gridScale
            EndX = CurrentX + 30 * _gridScale
            EndY = CurrentY + 6 * _gridScale
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            ' The caption-column divider at 3 units runs the full box height because the Equation
            ' and Coefficients captions span both header rows.
            CurrentX = MarginL + 3 * _gridScale
            CurrentY = MarginT + 2 * _gridScale
            EndY = CurrentY + 6 * _gridScale
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            ' Value-column dividers start at 3 units so they do not cut the equation row. CursorX
            ' 6 to 27 step 3 draws eight lines (6, 9 ... 27), which together with the lines at 3
            ' and 30 form nine value columns.
            CurrentY = MarginT + 3 * _gridScale
            EndY = CurrentY + 5 * _gridScale
            For CursorX = 6 To 27 Step 3
                CurrentX = MarginL + CursorX * _gridScale
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            Next
            ' This line at 3 units starts at the caption divider, so it separates the equation row
            ' from the header row only across the value columns.
            CurrentX = MarginL + 3 * _gridScale
            CurrentY = MarginT + 3 * _gridScale
            EndX = CurrentX + 27 * _gridScale
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            ' The line at 4 units spans the full width and closes the header rows above the
            ' coefficient rows.
            CurrentX = MarginL
            CurrentY = MarginT + 4 * _gridScale
            EndX = CurrentX + 30 * _gridScale
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            pageCanvas.Children.Add(gridLines)

            ' intensity equations
            lbl = New Label
            lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 11
            ' IdfType selects both the equation text and the four row captions, which are kept in
            ' _coefficientLabels for the row loop below. Any other IdfType value leaves this label
            ' without content and keeps whatever _coefficientLabels held before.
            Select Case IdfType
                Case "FHA"
                    lbl.Content = "Intensity = B / (Tc + D)^E (" & UnitIn & "/hr)"
                    _coefficientLabels(0) = "B"
                    _coefficientLabels(1) = "D"
                    _coefficientLabels(2) = "E"
                    _coefficientLabels(3) = ""
                Case "Poly"
                    lbl.Content = "Intensity = A + BX + CX^2 + DX^3 (" & UnitIn & "/hr)"
                    _coefficientLabels(0) = "A"
                    _coefficientLabels(1) = "B"
                    _coefficientLabels(2) = "C"
                    _coefficientLabels(3) = "D"
            End Select
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 2.5 * _gridScale - sz.Height * 0.5)
            ' Centred horizontally on 15 units, the middle of the 30-unit box.
            Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - sz.Width * 0.5)
            pageCanvas.Children.Add(lbl)
            lbl = New Label
            lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 10
            lbl.Content = "Equation"
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            ' Equation and Coefficients sit at 2.65 and 3.25 units, stacked in the caption column
            ' across the two header rows and left-aligned rather than centred.
            Canvas.SetTop(lbl, MarginT + 2.65 * _gridScale - sz.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.2 * _gridScale)
            pageCanvas.Children.Add(lbl)
            lbl = New Label
            lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 10
            lbl.Content = "Coefficients"
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 3.25 * _gridScale - sz.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.2 * _gridScale)
            pageCanvas.Children.Add(lbl)
            ' One header per curve, placed with the column formula above. The grid has nine value
            ' columns, so CursorX 1 to 9 lands inside the box.
            For CursorX = 1 To CurveCount
                lbl = New Label
                lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = GetReturnPeriod(CursorX) & "-yr"
                lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.5 * _gridScale - sz.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 1.5 * _gridScale + 3 * CursorX * _gridScale - sz.Width * 0.5)
                pageCanvas.Children.Add(lbl)
            Next
            ' ColumnIndex here is a row number: values 0 to 3 place rows at 4.5 to 7.5 units.
            For ColumnIndex = 0 To 3
                lbl = New Label
                lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = _coefficientLabels(ColumnIndex)
                lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + (4.5 + ColumnIndex) * _gridScale - sz.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 1.5 * _gridScale - sz.Width * 0.5)
                pageCanvas.Children.Add(lbl)
                For CursorX = 1 To CurveCount
                    lbl = New Label
                    lbl.FontFamily = New Windows.Media.FontFamily("Arial")
                    ' Coefficient arrays map to rows by position, not by letter. Row 0 shows
                    ' CoeffB, row 1 CoeffD, row 2 CoeffE and row 3 CoeffF, whatever captions the
                    ' type assigned, so for Poly CoeffB appears under A. Values print with four
                    ' decimals, e.g. 12.3 shows as 12.3000.
                    Select Case ColumnIndex
                        Case 0
                            lbl.Content = Format(CoeffB(CursorX), "0.0000")
                        Case 1
                            lbl.Content = Format(CoeffD(CursorX), "0.0000")
                        Case 2
                            lbl.Content = Format(CoeffE(CursorX), "0.0000")
                        Case 3
                            ' The fourth row is filled only for Poly; FHA gets an empty label so
                            ' the cell stays blank.
                            If IdfType = "Poly" Then
                                lbl.Content = Format(CoeffF(CursorX), "0.0000")
                            Else
                                lbl.Content = ""
                            End If
                    End Select
                    lbl.FontSize = 10
                    lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + (4.5 + ColumnIndex) * _gridScale - sz.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 1.5 * _gridScale + 3 * CursorX * _gridScale - sz.Width * 0.5)
                    pageCanvas.Children.Add(lbl)
                Next
            Next

            ' minimum Tc statement
            lbl = New Label
            lbl.FontFamily = New Windows.Media.FontFamily("Arial Italic")
            lbl.FontSize = 8
            ' Format with 0 rounds MinTc to a whole number, e.g. 7.6 shows as 8.
            lbl.Content = "Minimum Tc = " & Format(MinTc, "0") & " minutes"
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            ' Placed just under the table's bottom edge at 8 units. Only 5% of the label height is
            ' subtracted, so the text hangs below the line.
            Canvas.SetTop(lbl, MarginT + 8 * _gridScale - sz.Height * 0.05)
            Canvas.SetLeft(lbl, MarginL - 0.25 * _gridScale)
            pageCanvas.Children.Add(lbl)

            ' shaded rows for the intensity values
            gridLines = New System.Windows.Shapes.Path
            ' These bands alternate the intensity rows. Their centres at 12.5, 14.5 ... 22.5 units
            ' (CursorX 0 to 10 step 2) shade the 5, 15, 25, 35, 45 and 55 minute rows, because
            ' duration d sits at 11.5 + d / 5 units.
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            gridLines.StrokeThickness = _gridScale
            sData = ""
            For CursorX = 0 To 10 Step 2
                CurrentX = MarginL
                CurrentY = MarginT + (12.5 + CursorX) * _gridScale
                EndX = CurrentX + 27 * _gridScale
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            Next
            gridLines.Data = Geometry.Parse(sData)
            pageCanvas.Children.Add(gridLines)

            ' grid for intensity values and chart area
            gridLines = New System.Windows.Shapes.Path
            ' The intensity box spans 9 to 24 units. It holds a title row (9 to 10), a header row
            ' (10 to 11) and thirteen data rows (11 to 24) for Cf and durations 5 to 60.
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            CurrentX = MarginL
            CurrentY = MarginT + 9 * _gridScale
            EndX = CurrentX + 30 * _gridScale
            EndY = CurrentY + 15 * _gridScale
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            ' A second, open-topped frame continues from the table's bottom edge down to the
            ' bottom margin. It reuses that edge as its top and outlines the area where the chart
            ' and its title are placed later.
            CurrentY = EndY
            EndY = pageCanvas.Height - MarginB
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            ' The caption divider again runs the full table height. The value-column dividers that
            ' follow start at 10 units, so the title row stays unbroken.
            CurrentX = MarginL + 3 * _gridScale
            CurrentY = MarginT + 9 * _gridScale
            EndY = CurrentY + 15 * _gridScale
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            CurrentY = MarginT + 10 * _gridScale
            EndY = CurrentY + 14 * _gridScale
            For CursorX = 6 To 27 Step 3
                CurrentX = MarginL + CursorX * _gridScale
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(EndY, CultureInfo.InvariantCulture)
            Next
            ' Same header split as in the coefficient table, moved 7 units lower.
            CurrentX = MarginL + 3 * _gridScale
            CurrentY = MarginT + 10 * _gridScale
            EndX = CurrentX + 27 * _gridScale
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            CurrentX = MarginL
            CurrentY = MarginT + 11 * _gridScale
            EndX = CurrentX + 30 * _gridScale
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(EndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            pageCanvas.Children.Add(gridLines)

            ' intensity values
            lbl = New Label
            lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 11
            lbl.Content = "Intensity Values (" & UnitIn & "/hr)"
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 9.5 * _gridScale - sz.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - sz.Width * 0.5)
            pageCanvas.Children.Add(lbl)
            lbl = New Label
            lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 10
            lbl.Content = "Tc"
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            ' Tc and (min) stack in the caption column across the title and header rows, centred
            ' on 1.5 units.
            Canvas.SetTop(lbl, MarginT + 9.65 * _gridScale - sz.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 1.5 * _gridScale - sz.Width * 0.5)
            pageCanvas.Children.Add(lbl)
            lbl = New Label
            lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 10
            lbl.Content = "(min)"
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 10.25 * _gridScale - sz.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 1.5 * _gridScale - sz.Width * 0.5)
            pageCanvas.Children.Add(lbl)
            For CursorX = 1 To CurveCount
                lbl = New Label
                lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = GetReturnPeriod(CursorX) & "-yr"
                lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 10.5 * _gridScale - sz.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 1.5 * _gridScale + 3 * CursorX * _gridScale - sz.Width * 0.5)
                pageCanvas.Children.Add(lbl)
            Next
            ' ColumnIndex is a duration in minutes here, 0 to 60 step 5, giving 13 rows at y =
            ' 11.5 + ColumnIndex / 5 units. For example, 30 minutes sits at 17.5 and 60 at 23.5,
            ' the last row above the box bottom at 24. Index 0 is the Cf row rather than a
            ' duration.
            For ColumnIndex = 0 To 60 Step 5
                lbl = New Label
                lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 10
                If ColumnIndex = 0 Then
                    lbl.Content = "Cf"
                Else
                    ' Str puts a leading space before a positive number, e.g. Str(5) gives " 5".
                    ' The label is measured after this, so the space counts in the centring.
                    lbl.Content = Str(ColumnIndex)
                End If
                lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + (11.5 + ColumnIndex / 5) * _gridScale - sz.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 1.5 * _gridScale - sz.Width * 0.5)
                pageCanvas.Children.Add(lbl)
                For CursorX = 1 To CurveCount
                    lbl = New Label
                    lbl.FontFamily = New Windows.Media.FontFamily("Arial")
                    If ColumnIndex = 0 Then
                        ' The Cf row shows Coefficients for each curve with two decimals. Other
                        ' rows pass the curve and the duration to Intensity and let GetFormat
                        ' choose the display pattern for that value.
                        lbl.Content = Format(Coefficients(CursorX), "0.00")
                    Else
                        Dim n As Single = Intensity(CursorX, ColumnIndex)
                        lbl.Content = Format(n, GetFormat(n))
                    End If
                    lbl.FontSize = 10
                    lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + (11.5 + ColumnIndex / 5) * _gridScale - sz.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 1.5 * _gridScale + 3 * CursorX * _gridScale - sz.Width * 0.5)
                    pageCanvas.Children.Add(lbl)
                Next
            Next

            ' statement about Cf
            lbl = New Label
            lbl.FontFamily = New Windows.Media.FontFamily("Arial Italic")
            lbl.FontSize = 8
            lbl.Content = "Cf = Correction Factor applied to Rational Method runoff coefficient."
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            ' Unlike the row labels, this position depends on the measured height, so changing
            ' FontSize moves the note.
            Canvas.SetTop(lbl, MarginT + 23 * _gridScale + sz.Height * 1.25)
            Canvas.SetLeft(lbl, MarginL)
            pageCanvas.Children.Add(lbl)

            ' Chart and legend are class fields and receive fresh instances for every page before
            ' PlotIDF is called. The legend is attached to the chart only after plotting, and then
            ' the chart goes onto the page.
            legend = New C1ChartLegend
            chart = New C1Chart
            ' Width and left position together leave a quarter-unit gap inside the margins on each
            ' side. The left edge is at MarginL + 0.25 units and the right edge at canvas width -
            ' MarginR - 0.25 units.
            chart.Width = pageCanvas.Width - MarginR - MarginL - _gridScale * 0.5
            chart.Height = pageCanvas.Height * 0.32
            Canvas.SetLeft(chart, MarginL + 0.25 * _gridScale)
            ' Height is 32% of the page, about 338 of 1056 units. The chart is anchored at the
            ' bottom, half a grid unit above the bottom margin, so its top follows the page height
            ' rather than the grid.
            Canvas.SetTop(chart, pageCanvas.Height - chart.Height - MarginB - 0.5 * _gridScale)
            PlotIDF()
            chart.Children.Add(legend)
            pageCanvas.Children.Add(chart)

            ' chart title
            lbl = New Label
            lbl.FontFamily = New Windows.Media.FontFamily("Arial")
            lbl.FontSize = 18
            lbl.Content = IDFChartTitle
            lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = lbl.DesiredSize
            ' The chart title is placed on the grid at 25.25 units, independent of the chart's
            ' bottom-anchored position.
            Canvas.SetTop(lbl, MarginT + 25.25 * _gridScale - sz.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - sz.Width * 0.5)
            pageCanvas.Children.Add(lbl)

            ' page numbers
            If Report.PageNos Then
                lbl = New Label
                lbl.FontFamily = New Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 10
                ' Format ##0 always gives at least one digit, e.g. page 7 prints as - 7 -.
                lbl.Content = "- " & Format(PageNo, "##0") & " -"
                lbl.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 40.5 * _gridScale - sz.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 15 * _gridScale - sz.Width * 0.5)
                pageCanvas.Children.Add(lbl)
            End If

            Dim pgContent As New PageContent
            ' A FixedPage goes into a PageContent through IAddChild.AddChild, and the wrapped page
            ' is then appended to MyReport's Pages.
            CType(pgContent, System.Windows.Markup.IAddChild).AddChild(pg)
            MyReport.Pages.Add(pgContent)
            ' PageNo is incremented only after the page is added, so the number printed above
            ' belongs to this page.
            PageNo += 1
        Catch ex As Exception
            ' A failure anywhere shows the message and ends the method. The unattached page and
            ' its children are dropped, nothing is added to MyReport, and PageNo stays unchanged.
            MsgBox(ex.Message)
        Finally

        End Try
    End Sub

End Class
