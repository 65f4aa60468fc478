' Lays out one letter-size fixed page for the IDF report and appends it to MyReport. Everything
' sits on a single Canvas at absolute positions measured from the page margins in multiples of
' _gridSpacing: a heading block, a coefficient table whose rows depend on IdfType, an intensity
' table with a Cf row plus one row per 5 minutes of Tc up to 60, and a framed chart that PlotIDF
' fills. Table rules and shaded bands come from path markup built up in the shared sData and Span
' fields and then parsed. Each text label is measured before it is placed so it can be centred or
' right-aligned. Class-level loop counters, chart and legend are overwritten along the way, and
' PageNo advances only once the page has been added.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.VisualBasic.Interaction
Imports System.Globalization

Partial Public Class ReportViewerWindow
    Inherits Window

#Region "BuildReport"


    ''' <summary>
    ''' Builds the whole page in one pass and adds it to the end of MyReport.Pages. Every page
    ''' element is created fresh here, but positions and contents depend on class fields (margins,
    ''' _gridSpacing, IdfType, Idf, the coefficient arrays) that must already be set.
    ''' </summary>
    Public Sub BuildIDFReport()
        ' If anything throws, the message is shown and the method stops before the page is added,
        ' so neither MyReport nor PageNo changes.
        Try
            ' 816 by 1056 device-independent units is 8.5 by 11 inches at WPF's 96 units per inch.
            Dim PageSize As New Size(816, 1056)
            MyReport.DocumentPaginator.PageSize = PageSize

            Dim page As New FixedPage()
            page.Width = PageSize.Width
            page.Height = PageSize.Height
            Dim canvas As New Canvas()
            ' The canvas takes its size from the paginator, which was just given the same page
            ' size, so canvas.Width and canvas.Height below are the page dimensions.
            canvas.Width = MyReport.DocumentPaginator.PageSize.Width
            canvas.Height = MyReport.DocumentPaginator.PageSize.Height
            page.Children.Add(canvas)

            'Page heading
            Dim l As Label = New Controls.Label()
            l.Foreground = Brushes.Black
            l.FontFamily = New System.Windows.Media.FontFamily("Arial")
            l.FontSize = 24
            l.Content = "IDF Report"
            ' Heading labels are shifted a quarter grid left of the left margin, and the
            ' right-aligned ones a quarter grid right of the right margin, so the label boxes
            ' extend past both margins by the same amount.
            Canvas.SetTop(l, MarginT)
            Canvas.SetLeft(l, MarginL - 0.25 * _gridSpacing)
            canvas.Children.Add(l)

            l = New Controls.Label()
            l.FontSize = 10
            l.Content = "IDF filename: " + IdfFilename
            ' DesiredSize stays zero until the label is measured, and the label is not yet in a
            ' laid-out tree, so it is measured against unlimited space to get its natural text
            ' size.
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim r As Size = l.DesiredSize
            Canvas.SetTop(l, MarginT)
            ' The left edge is the right margin minus the label's own width, which right-aligns
            ' the filename whatever its length.
            Canvas.SetLeft(l, canvas.Width - MarginR - r.Width + 0.25 * _gridSpacing)
            canvas.Children.Add(l)

            l = New Controls.Label()
            l.FontSize = 10
            ' DateString is the current system date as text, so the page shows when it was built,
            ' not when the data was created.
            l.Content = DateString
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            r = l.DesiredSize
            Canvas.SetTop(l, MarginT + 1 * _gridSpacing)
            Canvas.SetLeft(l, canvas.Width - MarginR - r.Width + 0.25 * _gridSpacing)
            canvas.Children.Add(l)

            l = New Controls.Label()
            l.FontSize = 8
            l.Content = "Studio Express by Northwind Software " + AppVersion
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            r = l.DesiredSize
            ' Subtracting half the label height centres the text vertically on 1.7 grid units
            ' below the top margin.
            Canvas.SetTop(l, MarginT + 1.7 * _gridSpacing - r.Height * 0.5)
            Canvas.SetLeft(l, MarginL - 0.25 * _gridSpacing)
            canvas.Children.Add(l)

            'gridline variables
            gridLines = New Path()
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            ' A stroke as thick as one grid unit turns each horizontal line into a shaded band one
            ' table row tall, centred on the line's y value.
            gridLines.StrokeThickness = _gridSpacing


            'Draw table background lines
            sData = ""
            SpanStartX = MarginL
            ' The coefficient table spans rows 2 to 8, and its data rows are centred at 4.5, 5.5,
            ' 6.5 and 7.5. A band at 5.5 therefore shades the second data row. Poly adds a band at
            ' 7.5 for the fourth row, which FHA leaves blank.
            SpanStartY = MarginT + 5.5 * _gridSpacing
            SpanEndX = SpanStartX + 27 * _gridSpacing
            ' Numbers are written with the invariant culture so the decimal separator is always a
            ' period. A culture that uses a comma would clash with the comma between x and y and
            ' break Geometry.Parse.
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            If IdfType = "Poly" Then
                SpanStartY = MarginT + 7.5 * _gridSpacing
                sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData + " H " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            End If
            ' Background bands are added to the canvas before the black rules and labels, so they
            ' are drawn underneath them.
            gridLines.Data = Geometry.Parse(sData)
            canvas.Children.Add(gridLines)


            'Draw table border
            gridLines = New Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1

            sData = ""
            SpanStartX = MarginL
            ' Outer border of the coefficient table: 30 grid units wide and 6 tall, running from 2
            ' to 8 grid units below the top margin.
            SpanStartY = MarginT + 2 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            SpanEndY = SpanStartY + 6 * _gridSpacing
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

            ' This full-height divider separates the 3-unit label column from the data area.
            SpanStartX = MarginL + 3 * _gridSpacing
            SpanStartY = MarginT + 2 * _gridSpacing
            SpanEndY = SpanStartY + 6 * _gridSpacing
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' Data-column dividers start at row 3 instead of row 2 because the equation text spans
            ' every data column in the first row.
            SpanStartY = MarginT + 3 * _gridSpacing
            SpanEndY = SpanStartY + 5 * _gridSpacing
            ' Dividers at 6, 9, ... 27 (eight lines) plus the divider at 3 and the border at 30
            ' split the data area into nine 3-unit columns, one per return period.
            For SharedIndex = 6 To 27 Step 3
                SpanStartX = MarginL + SharedIndex * _gridSpacing
                sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData + " V " + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next SharedIndex

            ' This line under the equation row runs only across the data columns, so the label
            ' column's header cell takes two rows for "Equation" and "Coefficients".
            SpanStartX = MarginL + 3 * _gridSpacing
            SpanStartY = MarginT + 3 * _gridSpacing
            SpanEndX = SpanStartX + 27 * _gridSpacing
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)

            SpanStartX = MarginL
            ' The full-width line at row 4 closes the header rows and sits above the first
            ' coefficient row.
            SpanStartY = MarginT + 4 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            canvas.Children.Add(gridLines)


            l = New Controls.Label()
            l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            l.FontSize = 11
            ' Sets both the equation heading and the row letters for the coefficient table. Any
            ' other IdfType leaves the heading empty and keeps whatever _coefficientLabels held
            ' before. FHA's fourth letter is empty because that form has only three coefficients.
            Select Case IdfType
                Case "FHA"
                    l.Content = "Intensity = B / (Tc + D)^E (" + UnitIn + "/hr)"
                    _coefficientLabels(0) = "B"
                    _coefficientLabels(1) = "D"
                    _coefficientLabels(2) = "E"
                    _coefficientLabels(3) = ""
                Case "Poly"
                    l.Content = "Intensity = A + BX + CX^2 + DX^3 (" + UnitIn + "/hr)"
                    _coefficientLabels(0) = "A"
                    _coefficientLabels(1) = "B"
                    _coefficientLabels(2) = "C"
                    _coefficientLabels(3) = "D"
            End Select
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            r = l.DesiredSize
            Canvas.SetTop(l, MarginT + 2.5 * _gridSpacing - r.Height * 0.5)
            ' Centred on 15 grid units, the middle of the 30-unit table.
            Canvas.SetLeft(l, MarginL + 15 * _gridSpacing - r.Width * 0.5)
            canvas.Children.Add(l)


            l = New Controls.Label()
            l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            l.FontSize = 10
            l.Content = "Equation"
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            r = l.DesiredSize
            Canvas.SetTop(l, MarginT + 2.65 * _gridSpacing - r.Height * 0.5)
            Canvas.SetLeft(l, MarginL + 0.2 * _gridSpacing)
            canvas.Children.Add(l)

            l = New Controls.Label()
            l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            l.FontSize = 10
            l.Content = "Coefficients"
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            r = l.DesiredSize
            Canvas.SetTop(l, MarginT + 3.25 * _gridSpacing - r.Height * 0.5)
            Canvas.SetLeft(l, MarginL + 0.2 * _gridSpacing)
            canvas.Children.Add(l)

            ' One header per return period. Column i is centred at MarginL + 1.5g + 3ig, so i = 1
            ' lands at 4.5g, the middle of the column between the dividers at 3g and 6g.
            For SharedIndex = 1 To Idf
                l = New Controls.Label()
                l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                l.FontSize = 10
                l.Content = GetReturnPeriod(SharedIndex) + "-yr"
                l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                r = l.DesiredSize
                Canvas.SetTop(l, MarginT + 3.5 * _gridSpacing - r.Height * 0.5)
                Canvas.SetLeft(l, MarginL + 1.5 * _gridSpacing + 3 * SharedIndex * _gridSpacing - r.Width * 0.5)
                canvas.Children.Add(l)
            Next SharedIndex

            Dim l_coeff As Label
            ' Row k (0 to 3) is centred at 4.5 + k grid units. The letter goes in the label column
            ' and the values go in the return-period columns.
            For SecondaryIndex = 0 To 3
                l = New Controls.Label()
                l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                l.FontSize = 10
                l.Content = _coefficientLabels(SecondaryIndex)
                l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                r = l.DesiredSize
                Canvas.SetTop(l, MarginT + (4.5 + SecondaryIndex) * _gridSpacing - r.Height * 0.5)
                Canvas.SetLeft(l, MarginL + 1.5 * _gridSpacing - r.Width * 0.5)
                canvas.Children.Add(l)

                For SharedIndex = 1 To Idf
                    l_coeff = New Controls.Label()
                    l_coeff.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    ' Rows 0 to 3 always read CoeffB, CoeffD, CoeffE and CoeffF, whatever letters
                    ' _coefficientLabels shows. Each value is printed with four decimals, so 65.1
                    ' becomes "65.1000".
                    Select Case SecondaryIndex
                        Case 0
                            l_coeff.Content = Format(CoeffB(SharedIndex), "0.0000")
                        Case 1
                            l_coeff.Content = Format(CoeffD(SharedIndex), "0.0000")
                        Case 2
                            l_coeff.Content = Format(CoeffE(SharedIndex), "0.0000")
                        Case 3
                            ' Only the polynomial form has a fourth coefficient, and for FHA the
                            ' cell is left blank to match the empty row letter.
                            If IdfType = "Poly" Then
                                l_coeff.Content = Format(CoeffF(SharedIndex), "0.0000")
                            Else
                                l_coeff.Content = ""
                            End If
                    End Select
                    l_coeff.FontSize = 10
                    l_coeff.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    r = l_coeff.DesiredSize
                    Canvas.SetTop(l_coeff, MarginT + (4.5 + SecondaryIndex) * _gridSpacing - r.Height * 0.5)
                    Canvas.SetLeft(l_coeff, MarginL + 1.5 * _gridSpacing + 3 * SharedIndex * _gridSpacing - r.Width * 0.5)
                    canvas.Children.Add(l_coeff)
                Next SharedIndex
            Next SecondaryIndex

            l = New Controls.Label()
            l.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
            l.FontSize = 8
            ' The "0" format rounds to a whole number, so a MinTc of 4.6 prints as 5.
            l.Content = "Minimum Tc = " + Format(MinTc, "0") + " minutes"
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            r = l.DesiredSize
            Canvas.SetTop(l, MarginT + 8 * _gridSpacing - r.Height * 0.05)
            Canvas.SetLeft(l, MarginL - 0.25 * _gridSpacing)
            canvas.Children.Add(l)


            'gridline variables
            gridLines = New Path()
            ' Same banding technique as above, this time for the intensity table.
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            gridLines.StrokeThickness = _gridSpacing


            'Draw table background lines
            sData = ""
            For SharedIndex = 0 To 10 Step 2
                SpanStartX = MarginL
                ' Data rows are centred at 11.5 through 23.5. Bands at 12.5, 14.5 ... 22.5 shade
                ' every other row starting with 5 minutes, leaving the Cf row unshaded.
                SpanStartY = MarginT + (12.5 + SharedIndex) * _gridSpacing
                SpanEndX = SpanStartX + 27 * _gridSpacing
                sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData + " H " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            Next SharedIndex
            gridLines.Data = Geometry.Parse(sData)
            canvas.Children.Add(gridLines)


            'Draw table border
            gridLines = New Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1

            sData = ""
            SpanStartX = MarginL
            SpanStartY = MarginT + 9 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            ' The intensity table's border runs from 9 to 24 grid units: a title row, a header row
            ' and 13 data rows.
            SpanEndY = SpanStartY + 15 * _gridSpacing
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

            ' Reuses SpanStartX, SpanEndX and SpanEndY from the table border, so this second box
            ' has the same width and begins where the table ends. It frames the chart area down to
            ' the bottom margin.
            SpanStartY = SpanEndY
            SpanEndY = canvas.Height - MarginB
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)

            SpanStartX = MarginL + 3 * _gridSpacing
            SpanStartY = MarginT + 9 * _gridSpacing
            SpanEndY = SpanStartY + 15 * _gridSpacing
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " V " + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)

            ' As in the coefficient table, the column dividers start one row down because the
            ' title spans all data columns.
            SpanStartY = MarginT + 10 * _gridSpacing
            SpanEndY = SpanStartY + 14 * _gridSpacing
            For SharedIndex = 6 To 27 Step 3
                SpanStartX = MarginL + SharedIndex * _gridSpacing
                sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData = sData + " V " + Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next SharedIndex

            SpanStartX = MarginL + 3 * _gridSpacing
            SpanStartY = MarginT + 10 * _gridSpacing
            SpanEndX = SpanStartX + 27 * _gridSpacing
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)

            SpanStartX = MarginL
            ' This full-width line at row 11 separates the headers from the first data row (Cf).
            SpanStartY = MarginT + 11 * _gridSpacing
            SpanEndX = SpanStartX + 30 * _gridSpacing
            sData = sData + " M " + Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) + "," + Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData = sData + " H " + Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            canvas.Children.Add(gridLines)

            l = New Controls.Label()
            l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            l.FontSize = 11
            l.Content = "Intensity Values (" + UnitIn + "/hr)"
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            r = l.DesiredSize
            Canvas.SetTop(l, MarginT + 9.5 * _gridSpacing - r.Height * 0.5)
            Canvas.SetLeft(l, MarginL + 15 * _gridSpacing - r.Width * 0.5)
            canvas.Children.Add(l)

            l = New Controls.Label()
            l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            l.FontSize = 10
            l.Content = "Tc"
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            r = l.DesiredSize
            ' "Tc" and "(min)" are stacked at 9.65 and 10.25 in the label column, covering the two
            ' header rows.
            Canvas.SetTop(l, MarginT + 9.65 * _gridSpacing - r.Height * 0.5)
            Canvas.SetLeft(l, MarginL + 1.5 * _gridSpacing - r.Width * 0.5)
            canvas.Children.Add(l)

            l = New Controls.Label()
            l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            l.FontSize = 10
            l.Content = "(min)"
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            r = l.DesiredSize
            Canvas.SetTop(l, MarginT + 10.25 * _gridSpacing - r.Height * 0.5)
            Canvas.SetLeft(l, MarginL + 1.5 * _gridSpacing - r.Width * 0.5)
            canvas.Children.Add(l)

            For SharedIndex = 1 To Idf
                l = New Controls.Label()
                l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                l.FontSize = 10
                l.Content = GetReturnPeriod(SharedIndex) + "-yr"
                l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                r = l.DesiredSize
                Canvas.SetTop(l, MarginT + 10.5 * _gridSpacing - r.Height * 0.5)
                Canvas.SetLeft(l, MarginL + 1.5 * _gridSpacing + 3 * SharedIndex * _gridSpacing - r.Width * 0.5)
                canvas.Children.Add(l)
            Next SharedIndex


            Dim l_int As Label
            Dim intensityValue As Single
            ' Tc runs from 0 to 60 in steps of 5, giving 13 rows. Row y is 11.5 + Tc/5, so Tc = 15
            ' sits at 14.5g, one of the shaded rows. Tc = 0 is used for the Cf row.
            For SecondaryIndex = 0 To 60 Step 5
                l = New Controls.Label()
                l.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                l.FontSize = 10
                If SecondaryIndex = 0 Then
                    l.Content = "Cf"
                Else
                    ' Str puts a leading space before non-negative numbers, and that space is part
                    ' of the width measured for centring.
                    l.Content = Str(SecondaryIndex)
                End If
                l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                r = l.DesiredSize
                Canvas.SetTop(l, MarginT + (11.5 + SecondaryIndex / 5) * _gridSpacing - r.Height * 0.5)
                Canvas.SetLeft(l, MarginL + 1.5 * _gridSpacing - r.Width * 0.5)
                canvas.Children.Add(l)

                For SharedIndex = 1 To Idf
                    l_int = New Controls.Label()
                    l_int.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    If SecondaryIndex = 0 Then
                        ' The Cf row shows each return period's scale factor with two decimals,
                        ' not an intensity.
                        l_int.Content = Format(IdfScaleFactors(SharedIndex), "0.00")
                    Else
                        ' Intensity is evaluated for return-period column SharedIndex at a Tc of
                        ' SecondaryIndex minutes. GetFormat picks the display pattern from the
                        ' value itself, so the number of decimals can differ from cell to cell.
                        intensityValue = Intensity(SharedIndex, SecondaryIndex)
                        l_int.Content = Format(intensityValue, GetFormat(intensityValue))
                    End If
                    l_int.FontSize = 10
                    l_int.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    r = l_int.DesiredSize
                    Canvas.SetTop(l_int, MarginT + (11.5 + SecondaryIndex / 5) * _gridSpacing - r.Height * 0.5)
                    Canvas.SetLeft(l_int, MarginL + 1.5 * _gridSpacing + 3 * SharedIndex * _gridSpacing - r.Width * 0.5)
                    canvas.Children.Add(l_int)
                Next SharedIndex
            Next SecondaryIndex

            l = New Controls.Label()
            l.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
            l.FontSize = 8
            l.Content = "Cf = Correction Factor applied to Rational Method runoff coefficient."
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            r = l.DesiredSize
            ' The footnote sits just below the intensity table's last row, offset by its own
            ' height so it clears the border at 24 grid units.
            Canvas.SetTop(l, MarginT + 23 * _gridSpacing + r.Height * 1.25)
            Canvas.SetLeft(l, MarginL)
            canvas.Children.Add(l)

            'chart
            legend = New C1.WPF.C1Chart.C1ChartLegend()
            chart = New C1.WPF.C1Chart.C1Chart()
            ' The chart is half a grid narrower than the space between the margins and is indented
            ' a quarter grid, leaving an equal gap inside both sides of the frame.
            chart.Width = canvas.Width - MarginR - MarginL - _gridSpacing * 0.5
            chart.Height = canvas.Height * 0.32
            Canvas.SetLeft(chart, MarginL + 0.25 * _gridSpacing)
            ' It is 32% of the page tall, and its bottom sits half a grid above the bottom margin,
            ' inside the box drawn from row 24 down.
            Canvas.SetTop(chart, canvas.Height - chart.Height - MarginB - _gridSpacing * 0.5)

            ' chart and legend are class fields just replaced with new instances, so PlotIDF works
            ' on this page's chart. The legend is attached and the chart placed on the canvas only
            ' after PlotIDF returns.
            PlotIDF()
            chart.Children.Add(legend)
            canvas.Children.Add(chart)

            'Chart heading 
            l = New Controls.Label()
            l.FontFamily = New System.Windows.Media.FontFamily("Arial")
            l.FontSize = 18
            l.Content = IDFChartTitle
            l.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            r = l.DesiredSize
            ' The title is centred at 25.25 grid units, just inside the top of the chart frame and
            ' above the chart itself.
            Canvas.SetTop(l, MarginT + 25.25 * _gridSpacing - r.Height * 0.5)
            Canvas.SetLeft(l, MarginL + 15 * _gridSpacing - r.Width * 0.5)
            canvas.Children.Add(l)

            ' The watermark is added after all other content, so it is the last canvas child and
            ' is drawn on top.
            If My.Settings.IsReg = False Then AddWatermark(canvas)

            Dim myPageContent As New PageContent()
            ' A FixedPage goes into a PageContent through its IAddChild interface, and that
            ' PageContent is what the fixed document's page collection holds.
            CType(myPageContent, IAddChild).AddChild(page)
            MyReport.Pages.Add(myPageContent)

            ' PageNo advances only after the page has been added, since any earlier exception
            ' jumps to the Catch block.
            PageNo = PageNo + 1

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub

#End Region
End Class
