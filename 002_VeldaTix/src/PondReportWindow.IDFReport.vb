' Builds one letter-size FixedPage for the IDF report and appends it to the report's stored pages.
' Every element sits on a single Canvas in page pixels, placed in multiples of _gridScale measured
' from the margin fields. The page holds a header, a coefficient table whose rows depend on
' IdfType, an intensity table for Tc from 5 to 60 minutes, and a chart that PlotIDF fills. Grid
' lines are built as path command strings in the shared sData field and parsed into Path geometry,
' reusing the shared gridLines, X1..Y2, chart and legend fields. The finished page is wrapped in a
' PageContent and stored in savedpagecontent, and PageNo then advances for the next page builder.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports C1.WPF.C1Chart

Partial Public Class PondReportWindow
    Inherits Window

    ''' <summary>
    ''' Reads the margins, _gridScale, IdfType, Idf and the coefficient, Cf and Intensity data, so
    ''' these must be set before the call. The page is kept in savedpagecontent rather than
    ''' returned.
    ''' </summary>
    Public Sub BuildIDFReport()
        ' Any exception ends the build with a message box. Storing the page and advancing PageNo
        ' are the last steps in this Try block, so a failed build adds no page and leaves PageNo
        ' unchanged.
        Try
            '8.5 x 11 in at 96 dpi
            Dim paperSize As Object = New Size(816, 1056)
            Dim Pg As FixedPage
            Dim Wpc As Canvas
            Dim aux As Label
            Dim physicalSize As Size
            Dim pgContent As PageContent
            Dim v As Single

            ' The page size is set first so the Canvas below can take its size from the paginator,
            ' keeping canvas and page at 816 by 1056.
            MyReport.DocumentPaginator.PageSize = paperSize

            '1 page ----------------------------------------------------
            'Page
            Pg = New FixedPage
            ' paperSize is declared As Object, so Width and Height are late-bound lookups on the
            ' boxed Size.
            Pg.Width = paperSize.Width
            Pg.Height = paperSize.Height

            ' A Canvas does not constrain its children, so every element below is placed
            ' absolutely with Canvas.SetTop and SetLeft in page pixels.
            Wpc = New Canvas
            Wpc.Width = MyReport.DocumentPaginator.PageSize.Width
            Wpc.Height = MyReport.DocumentPaginator.PageSize.Height
            Pg.Children.Add(Wpc)

            'Report name
            aux = New Label
            aux.Foreground = Brushes.Black
            aux.FontFamily = New FontFamily("Arial")
            aux.FontSize = 24
            aux.Content = "IDF Report"
            Canvas.SetTop(aux, MarginT)
            ' The left edge is pulled a quarter grid unit left of MarginL, the same offset used
            ' for the version line and the Minimum Tc note, so their left edges align.
            Canvas.SetLeft(aux, MarginL - _gridScale * 0.25)
            Wpc.Children.Add(aux)

            aux = New Label
            aux.FontSize = 10
            aux.Content = "IDF filename: " & IdfFilename
            ' Measuring against unbounded space gives the label's natural DesiredSize before it is
            ' in a visual tree. The width is needed to right-align it.
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            Canvas.SetTop(aux, MarginT)
            ' Right-aligns the label so its right edge sits a quarter grid unit beyond Wpc.Width -
            ' MarginR, mirroring the quarter-unit left shift of the title.
            Canvas.SetLeft(aux, Wpc.Width - MarginR - physicalSize.Width + _gridScale * 0.25)
            Wpc.Children.Add(aux)

            aux = New Label
            aux.FontSize = 10
            ' DateString is the VB runtime's current system date text, so the page shows the date
            ' it was built.
            aux.Content = DateString
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            Canvas.SetTop(aux, MarginT + 1 * _gridScale)
            Canvas.SetLeft(aux, Wpc.Width - MarginR - physicalSize.Width + _gridScale * 0.25)
            Wpc.Children.Add(aux)

            aux = New Label
            aux.FontSize = 8
            aux.Content = "VeldaTix " & AppVersion
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            Canvas.SetTop(aux, MarginT + 1.7 * _gridScale - physicalSize.Height * 0.5)
            Canvas.SetLeft(aux, MarginL - _gridScale * 0.25)
            Wpc.Children.Add(aux)

            'License
            If My.Settings.License <> "" Then
                ' Shown only when a license string is stored, centred horizontally on the page at
                ' 1.6 grid units.
                aux = New Label
                aux.FontSize = 12
                aux.Content = My.Settings.License
                aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                physicalSize = aux.DesiredSize
                Canvas.SetTop(aux, MarginT + 1.6 * _gridScale - physicalSize.Height * 0.5)
                Canvas.SetLeft(aux, Wpc.Width * 0.5 - physicalSize.Width * 0.5)
                Wpc.Children.Add(aux)
            End If

            ' Shading is drawn as thick grey lines. With StrokeThickness equal to _gridScale, a
            ' horizontal line at a half-unit position fills a band one grid unit high; for
            ' example, the line at 5.5 covers 5 to 6. This path is added before the black table
            ' path, so the table lines draw over it.
            gridLines = New Path
            gridLines.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
            gridLines.StrokeThickness = _gridScale
            sData = ""

            'Row 1
            X1 = MarginL
            ' This band is centred at 5.5, behind data row Y = 1, and spans 27 grid units from
            ' MarginL.
            Y1 = MarginT + 5.5 * _gridScale
            X2 = X1 + 27 * _gridScale
            ' Coordinates are written with InvariantCulture so decimals use a point. The path
            ' syntax uses commas between coordinates, so a decimal comma would break
            ' Geometry.Parse.
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

            ' The fourth data row, centred at 7.5, only carries values for the Poly form, so its
            ' band is drawn only then.
            If IdfType = "Poly" Then
                'Row 2
                Y1 = MarginT + 7.5 * _gridScale
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            End If

            ' Geometry.Parse turns all accumulated M, H and V commands into one geometry, so a
            ' single Path strokes every band in sData.
            gridLines.Data = Geometry.Parse(sData)
            Wpc.Children.Add(gridLines)

            'Table
            gridLines = New Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""

            'Vertical lines
            X1 = MarginL
            ' The outer box runs from 2 to 8 grid units below MarginT and is 30 units wide. It
            ' holds a title row (2-3), a header row (3-4) and four data rows (4-8).
            Y1 = MarginT + 2 * _gridScale
            X2 = X1 + 30 * _gridScale
            Y2 = Y1 + 6 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            ' The divider at 3 units runs the full height and separates the row-label column from
            ' the data columns.
            X1 = MarginL + 3 * _gridScale
            Y1 = MarginT + 2 * _gridScale
            Y2 = Y1 + 6 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Y1 = MarginT + 3 * _gridScale
            Y2 = Y1 + 5 * _gridScale
            ' Dividers at 6, 9 … 27 start at row 3, leaving the title row unbroken. With the
            ' divider at 3 and the box edge at 30, they form nine 3-unit columns, so at most nine
            ' return periods fall inside the box.
            For X = 6 To 27 Step 3
                X1 = MarginL + X * _gridScale
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X

            'Horizontal lines
            X1 = MarginL + 3 * _gridScale
            ' This line starts at MarginL + 3 units, so the left column stays one merged cell over
            ' the title and header rows, where Equation and Coefficients are written.
            Y1 = MarginT + 3 * _gridScale
            X2 = X1 + 27 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

            X1 = MarginL
            ' This full-width line separates the headers from the data rows.
            Y1 = MarginT + 4 * _gridScale
            X2 = X1 + 30 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            Wpc.Children.Add(gridLines)

            'Table label
            aux = New Label
            aux.FontFamily = New FontFamily("Arial Bold")
            aux.FontSize = 11
            ' IdfType chooses the equation text and the four row labels. The values below come
            ' from the same arrays for both types, so for Poly the A, B, C and D rows show CoeffB,
            ' CoeffD, CoeffE and CoeffF.
            Select Case IdfType
                Case "FHA"
                    aux.Content = "Intensity = B / (Tc + D)^E (" & UnitIn & "/hr)"
                    FooterLabels(0) = "B"
                    FooterLabels(1) = "D"
                    FooterLabels(2) = "E"
                    ' FHA has three coefficients, so the fourth row label is blank.
                    FooterLabels(3) = ""
                Case "Poly"
                    aux.Content = "Intensity = A + BX + CX^2 + DX^3 (" & UnitIn & "/hr)"
                    FooterLabels(0) = "A"
                    FooterLabels(1) = "B"
                    FooterLabels(2) = "C"
                    FooterLabels(3) = "D"
            End Select
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            ' Centred on the title row at 2.5 and on the table's horizontal middle at 15 grid
            ' units.
            Canvas.SetTop(aux, MarginT + 2.5 * _gridScale - physicalSize.Height * 0.5)
            Canvas.SetLeft(aux, MarginL + 15 * _gridScale - physicalSize.Width * 0.5)
            Wpc.Children.Add(aux)

            aux = New Label
            aux.FontFamily = New FontFamily("Arial Bold")
            aux.FontSize = 10
            aux.Content = "Equation"
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            Canvas.SetTop(aux, MarginT + 2.65 * _gridScale - physicalSize.Height * 0.5)
            Canvas.SetLeft(aux, MarginL + 0.2 * _gridScale)
            Wpc.Children.Add(aux)

            aux = New Label
            aux.FontFamily = New FontFamily("Arial Bold")
            aux.FontSize = 10
            aux.Content = "Coefficients"
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            Canvas.SetTop(aux, MarginT + 3.25 * _gridScale - physicalSize.Height * 0.5)
            Canvas.SetLeft(aux, MarginL + 0.2 * _gridScale)
            Wpc.Children.Add(aux)

            ' Column X is centred at MarginL + (1.5 + 3X) grid units. X = 1 gives 4.5, between the
            ' dividers at 3 and 6; X = 9 gives 28.5, between 27 and 30. If Idf is 0, no column
            ' headers or values are drawn.
            For X = 1 To Idf
                aux = New Label
                aux.FontFamily = New FontFamily("Arial Bold")
                aux.FontSize = 10
                aux.Content = GetReturnPeriod(X) & "-yr"
                aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                physicalSize = aux.DesiredSize
                Canvas.SetTop(aux, MarginT + 3.5 * _gridScale - physicalSize.Height * 0.5)
                Canvas.SetLeft(aux, MarginL + 1.5 * _gridScale + (3 * X) * _gridScale - physicalSize.Width * 0.5)
                Wpc.Children.Add(aux)
            Next X

            ' Rows Y = 0 to 3 are centred at 4.5 + Y grid units. Each row writes its label in the
            ' left column, then one value per return period.
            For Y = 0 To 3
                aux = New Label
                aux.FontFamily = New FontFamily("Arial Bold")
                aux.FontSize = 10
                aux.Content = FooterLabels(Y)
                aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                physicalSize = aux.DesiredSize
                Canvas.SetTop(aux, MarginT + (4.5 + Y) * _gridScale - physicalSize.Height * 0.5)
                Canvas.SetLeft(aux, MarginL + 1.5 * _gridScale - physicalSize.Width * 0.5)
                Wpc.Children.Add(aux)

                'Data
                For X = 1 To Idf
                    aux = New Label
                    aux.FontFamily = New FontFamily("Arial")
                    ' Y selects the coefficient array, each indexed by return-period position X
                    ' from 1 to Idf and shown with four decimals.
                    Select Case Y
                        Case 0
                            aux.Content = Format(CoeffB(X), "0.0000")
                        Case 1
                            aux.Content = Format(CoeffD(X), "0.0000")
                        Case 2
                            aux.Content = Format(CoeffE(X), "0.0000")
                        Case 3
                            ' On the fourth row FHA gets an empty label, leaving that cell blank.
                            If IdfType = "Poly" Then
                                aux.Content = Format(CoeffF(X), "0.0000")
                            Else
                                aux.Content = ""
                            End If
                    End Select
                    aux.FontSize = 10
                    aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    physicalSize = aux.DesiredSize
                    Canvas.SetTop(aux, MarginT + (4.5 + Y) * _gridScale - physicalSize.Height * 0.5)
                    Canvas.SetLeft(aux, MarginL + 1.5 * _gridScale + (3 * X) * _gridScale - physicalSize.Width * 0.5)
                    Wpc.Children.Add(aux)
                Next X
            Next Y

            'Minimum Tc
            aux = New Label
            aux.FontFamily = New FontFamily("Arial Italic")
            aux.FontSize = 8
            ' The "0" format rounds MinTc to whole minutes.
            aux.Content = "Minimum Tc = " & Format(MinTc, "0") & " minutes"
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            ' Only 5% of the label height is subtracted, so the note hangs just below the table's
            ' bottom edge at 8 grid units instead of centring on it.
            Canvas.SetTop(aux, MarginT + 8 * _gridScale - physicalSize.Height * 0.05)
            Canvas.SetLeft(aux, MarginL - _gridScale * 0.25)
            Wpc.Children.Add(aux)

            'TABLE 2---------------------------------------
            gridLines = New Path
            gridLines.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
            gridLines.StrokeThickness = _gridScale
            sData = ""

            'Shaded rows
            For X = 0 To 10 Step 2
                X1 = MarginL
                Y1 = MarginT + (12.5 + X) * _gridScale
                X2 = X1 + 27 * _gridScale
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Next X

            gridLines.Data = Geometry.Parse(sData)
            Wpc.Children.Add(gridLines)

            'Table
            gridLines = New Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""

            'Vertical lines
            X1 = MarginL
            ' The second table's box spans 9 to 24 grid units: title row 9-10, header row 10-11,
            ' the Cf row 11-12, and twelve Tc rows from 12 to 24.
            Y1 = MarginT + 9 * _gridScale
            X2 = X1 + 30 * _gridScale
            Y2 = Y1 + 15 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            ' A second box runs from the table's bottom line down to the bottom margin, around the
            ' chart area. It reuses the same left and right edges, X1 and X2.
            Y1 = Y2
            Y2 = Wpc.Height - MarginB
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            X1 = MarginL + 3 * _gridScale
            Y1 = MarginT + 9 * _gridScale
            Y2 = Y1 + 15 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Y1 = MarginT + 10 * _gridScale
            Y2 = Y1 + (14) * _gridScale
            ' Same nine-column layout as the first table, with dividers starting below the title
            ' row at 10.
            For X = 6 To 27 Step 3
                X1 = MarginL + X * _gridScale
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next X

            'Horizontal lines
            X1 = MarginL + 3 * _gridScale
            Y1 = MarginT + 10 * _gridScale
            X2 = X1 + 27 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

            X1 = MarginL
            ' This full-width line at 11 separates the headers from the Cf and Tc rows.
            Y1 = MarginT + 11 * _gridScale
            X2 = X1 + 30 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

            gridLines.Data = Geometry.Parse(sData)
            Wpc.Children.Add(gridLines)

            'Table label
            aux = New Label
            aux.FontFamily = New FontFamily("Arial Bold")
            aux.FontSize = 11
            aux.Content = "Intensity Values (" & UnitIn & "/hr)"
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            Canvas.SetTop(aux, MarginT + 9.5 * _gridScale - physicalSize.Height * 0.5)
            Canvas.SetLeft(aux, MarginL + 15 * _gridScale - physicalSize.Width * 0.5)
            Wpc.Children.Add(aux)

            aux = New Label
            aux.FontFamily = New FontFamily("Arial Bold")
            aux.FontSize = 10
            aux.Content = "Tc"
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            ' "Tc" and "(min)" are stacked in the merged left header cell, centred at 9.65 and
            ' 10.25.
            Canvas.SetTop(aux, MarginT + 9.65 * _gridScale - physicalSize.Height * 0.5)
            Canvas.SetLeft(aux, MarginL + 1.5 * _gridScale - physicalSize.Width * 0.5)
            Wpc.Children.Add(aux)

            aux = New Label
            aux.FontFamily = New FontFamily("Arial Bold")
            aux.FontSize = 10
            aux.Content = "(min)"
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            Canvas.SetTop(aux, MarginT + 10.25 * _gridScale - physicalSize.Height * 0.5)
            Canvas.SetLeft(aux, MarginL + 1.5 * _gridScale - physicalSize.Width * 0.5)
            Wpc.Children.Add(aux)

            For X = 1 To Idf
                aux = New Label
                aux.FontFamily = New FontFamily("Arial Bold")
                aux.FontSize = 10
                aux.Content = GetReturnPeriod(X) & "-yr"
                aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                physicalSize = aux.DesiredSize
                Canvas.SetTop(aux, MarginT + 10.5 * _gridScale - physicalSize.Height * 0.5)
                Canvas.SetLeft(aux, MarginL + 1.5 * _gridScale + (3 * X) * _gridScale - physicalSize.Width * 0.5)
                Wpc.Children.Add(aux)
            Next X

            ' Y steps 0, 5 … 60. Y = 0 is the correction-factor row. Every other Y is both the Tc
            ' in minutes passed to Intensity and, divided by 5, the row offset; for example, Y =
            ' 30 is centred at 11.5 + 6 = 17.5 grid units.
            For Y = 0 To 60 Step 5
                aux = New Label
                aux.FontFamily = New FontFamily("Arial Bold")
                aux.FontSize = 10
                If Y = 0 Then
                    aux.Content = "Cf"
                Else
                    ' Str keeps a leading space for the sign of positive numbers. The label is
                    ' measured after this, so the centring includes that space.
                    aux.Content = Str(Y)
                End If
                aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                physicalSize = aux.DesiredSize
                Canvas.SetTop(aux, MarginT + (11.5 + Y / 5) * _gridScale - physicalSize.Height * 0.5)
                Canvas.SetLeft(aux, MarginL + 1.5 * _gridScale - physicalSize.Width * 0.5)
                Wpc.Children.Add(aux)

                'Data
                For X = 1 To Idf
                    aux = New Label
                    aux.FontFamily = New FontFamily("Arial")
                    If Y = 0 Then
                        aux.Content = Format(Cf(X), "0.00")
                    Else
                        ' v is a Single, and GetFormat chooses the format string from the value
                        ' itself.
                        v = Intensity(X, Y)
                        aux.Content = Format(v, GetFormat(v))
                    End If
                    aux.FontSize = 10
                    aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    physicalSize = aux.DesiredSize
                    Canvas.SetTop(aux, MarginT + (11.5 + Y / 5) * _gridScale - physicalSize.Height * 0.5)
                    Canvas.SetLeft(aux, MarginL + 1.5 * _gridScale + (3 * X) * _gridScale - physicalSize.Width * 0.5)
                    Wpc.Children.Add(aux)
                Next X
            Next Y

            'Runoff coefficient correction factor
            aux = New Label
            aux.FontFamily = New FontFamily("Arial Italic")
            aux.FontSize = 8
            aux.Content = "Cf = Correction Factor applied to Rational Method runoff coefficient."
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            ' Placed 23 grid units down plus 1.25 times its own measured height, so its position
            ' depends on the font size.
            Canvas.SetTop(aux, MarginT + 23 * _gridScale + physicalSize.Height * 1.25)
            Canvas.SetLeft(aux, MarginL)
            Wpc.Children.Add(aux)

            '------------------------------------------
            'CHART1
            '------------------------------------------
            '1) Create the legend
            legend = New C1.WPF.C1Chart.C1ChartLegend

            '2) Create and setup chart
            chart = New C1.WPF.C1Chart.C1Chart()
            ' The chart is inset a quarter grid unit from each margin: its width loses half a unit
            ' in total and its left edge is MarginL + 0.25 units. Its height is 32% of the page
            ' (1056 × 0.32 = 337.92 pixels), and its top is set so its bottom ends half a grid
            ' unit above the bottom margin.
            chart.Width = Wpc.Width - MarginR - MarginL - _gridScale * 0.5
            chart.Height = Wpc.Height * 0.32
            Canvas.SetLeft(chart, MarginL + _gridScale * 0.25)
            Canvas.SetTop(chart, Wpc.Height - chart.Height - MarginB - _gridScale * 0.5)

            ' chart and legend are fields, both created just above, so PlotIDF, which takes no
            ' arguments, runs after this new chart is sized and placed. The legend is added to the
            ' chart after PlotIDF returns.
            PlotIDF()

            'Add Legend
            chart.Children.Add(legend)

            'Add to canvas
            Wpc.Children.Add(chart)

            'Title
            aux = New Label
            aux.FontFamily = New FontFamily("Arial")
            aux.FontSize = 18
            aux.Content = IDFChartTitle
            aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            physicalSize = aux.DesiredSize
            ' Centred on the 15-unit middle at 25.25 grid units, just inside the box that starts
            ' at 24.
            Canvas.SetTop(aux, MarginT + 25.25 * _gridScale - physicalSize.Height * 0.5)
            Canvas.SetLeft(aux, MarginL + 15 * _gridScale - physicalSize.Width * 0.5)
            Wpc.Children.Add(aux)

            'Page #
            If Report.PageNos Then
                ' Drawn only when Report.PageNos is set. The number is centred at 40.5 grid units
                ' after Report.Prefix, and "##0" prints it as a plain integer.
                aux = New Label
                aux.FontFamily = New FontFamily("Arial Bold")
                aux.FontSize = 12
                aux.Content = Report.Prefix & Format(PageNo, "##0")
                aux.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                physicalSize = aux.DesiredSize
                Canvas.SetTop(aux, MarginT + 40.5 * _gridScale - physicalSize.Height * 0.5)
                Canvas.SetLeft(aux, MarginL + 15 * _gridScale - physicalSize.Width * 0.5)
                Wpc.Children.Add(aux)
            End If

            'If not registered, add watermark
            If My.Settings.IsReg = False Then
                ' When IsReg is False, the watermark is drawn on this same canvas, so it becomes
                ' part of this page.
                AddWatermark(Wpc)
            End If

            'Store the page
            pgContent = New PageContent()
            ' PageContent takes its FixedPage through IAddChild.AddChild; the cast reaches that
            ' interface member.
            DirectCast(pgContent, IAddChild).AddChild(Pg)
            ' pagecounter is the storage index. It is raised first and the array is resized to
            ' that upper bound while keeping earlier pages, so if pagecounter was n, this page
            ' goes in slot n + 1.
            pagecounter += 1
            ReDim Preserve savedpagecontent(pagecounter)
            savedpagecontent(pagecounter) = pgContent

            ' PageNo is the printed page number. It advances separately from pagecounter, so the
            ' next page builder prints the next number.
            PageNo += 1

        Catch ex As Exception
            ' Only the message is shown; no page is stored for this build.
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
