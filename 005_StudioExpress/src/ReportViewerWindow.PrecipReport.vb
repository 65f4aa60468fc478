' Builds the one-page precipitation report and draws the IDF curves into the window's chart.
' BuildPrecipReport lays out a letter-size FixedPage with a header, shaded bands and grid lines
' drawn as path-markup Paths, and a table of depths. One block of rows holds the six Precip
' distributions and the other holds six IDF durations, with one column per return period. It adds
' the page to MyReport and advances PageNo. Both methods share the fields SharedIndex, Idf and the
' Intensity function, and the drawing code reuses the fields gridLines, sData and
' SpanStart/SpanEnd, resetting each one before every Path.
Imports System.Deployment.Application
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class ReportViewerWindow
    Inherits Window

    Sub BuildPrecipReport()

        Try
            ' Page size is in WPF device-independent units, 96 per inch, so letter paper becomes
            ' 816 x 1056.
            Dim PageSize As Size = New Size(8.5 * 96, 11 * 96)
            ' The table's columns are laid out from this width. Column 0 ("Active") is centered at
            ' MarginL + 6*_gridSpacing + 0.5*YrWidth, and return-period column i is centered at (i
            ' + 0.5)*YrWidth past the same origin.
            Dim YrWidth As Single = (PageSize.Width - MarginL - MarginR - _gridSpacing * 30) / 10
            ' Dth is the row height. Every vertical position below is MarginT plus a multiple of
            ' it, and the shaded bands use it as stroke thickness so that each band fills exactly
            ' one row.
            Dim Dth As Single = _gridSpacing * 0.975609756097561

            MyReport.DocumentPaginator.PageSize = PageSize

            Dim fp As New FixedPage
            fp.Width = PageSize.Width
            fp.Height = PageSize.Height

            Dim panel As New Canvas
            panel.Width = MyReport.DocumentPaginator.PageSize.Width
            panel.Height = MyReport.DocumentPaginator.PageSize.Height
            fp.Children.Add(panel)

            Dim txt As New Label 'title
            txt.Foreground = System.Windows.Media.Brushes.Black
            txt.FontFamily = New System.Windows.Media.FontFamily("Arial")
            txt.FontSize = 24
            txt.Content = "Precipitation Report"
            Canvas.SetTop(txt, MarginT)
            Canvas.SetLeft(txt, MarginL - 0.25 * _gridSpacing)
            panel.Children.Add(txt)

            txt = New Label
            txt.FontSize = 10
            txt.Content = "Precipitation filename: " & PrecipFilename
            ' A label has no size until it is measured. Measuring against infinite space gives its
            ' natural DesiredSize, which the following lines use to right-align or center it.
            txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim sz = txt.DesiredSize
            Canvas.SetTop(txt, MarginT)
            ' Right-aligns the filename against the right margin, shifted outward by a quarter
            ' grid unit to mirror the title's left offset.
            Canvas.SetLeft(txt, panel.Width - MarginR - sz.Width + 0.25 * _gridSpacing)
            panel.Children.Add(txt)

            txt = New Label 'program name
            txt.FontSize = 10
            txt.Content = "Studio Express by Contoso Software " & AppVersion
            txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = txt.DesiredSize
            Canvas.SetTop(txt, MarginT + 2 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(txt, MarginL - 0.25 * _gridSpacing)
            panel.Children.Add(txt)

            txt = New Label 'current date
            txt.FontSize = 10
            txt.Content = DateAndTime.DateString
            txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = txt.DesiredSize
            Canvas.SetTop(txt, MarginT + 2 * _gridSpacing - sz.Height * 0.5)
            Canvas.SetLeft(txt, panel.Width - MarginR - sz.Width + 0.25 * _gridSpacing)
            panel.Children.Add(txt)

            gridLines = New Path
            gridLines.Stroke = System.Windows.Media.Brushes.Black
            gridLines.StrokeThickness = 1

            sData = ""
            ' Draws a single rule under the title, 30 grid units wide, starting at the left
            ' margin.
            SpanStartX = MarginL : SpanStartY = MarginT + 1.5 * _gridSpacing : SpanEndX = SpanStartX + 30 * _gridSpacing : SpanEndY = SpanStartY
            ' Coordinates go through InvariantCulture so that the path markup always uses a period
            ' as the decimal separator. In a culture with decimal commas, the comma would be read
            ' as the coordinate separator and Geometry.Parse would misread or reject the string.
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            panel.Children.Add(gridLines)

            gridLines = New Path
            gridLines.StrokeThickness = Dth
            sData = "" : gridLines.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
            ' Two light bands, one Dth thick, shade the section-header rows at 5.5*Dth and
            ' 12.5*Dth across the data columns only. The row labels left of MarginL +
            ' 6*_gridSpacing already sit on the darker band drawn further down.
            SpanStartX = MarginL + 6 * _gridSpacing : SpanStartY = MarginT + 5.5 * Dth : SpanEndX = SpanStartX + 24 * _gridSpacing
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            SpanStartY = MarginT + 12.5 * Dth
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            panel.Children.Add(gridLines)

            gridLines = New Path
            gridLines.StrokeThickness = Dth
            sData = "" : gridLines.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(200, 200, 200))
            ' Darker band across the full width behind the column-header row. It is centered at
            ' 3.5*Dth, so it spans from the table's top edge at 3*Dth to the first rule at 4*Dth.
            SpanStartX = MarginL : SpanStartY = MarginT + 3.5 * Dth : SpanEndX = SpanStartX + panel.Width - MarginL - MarginR
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            panel.Children.Add(gridLines)

            gridLines = New Path
            ' A vertical stroke 6 grid units thick, centered at MarginL + 3*_gridSpacing, shades
            ' the whole row-label column from MarginL to MarginL + 6*_gridSpacing, running down
            ' the table's 38-row height.
            gridLines.StrokeThickness = _gridSpacing * 6
            sData = "" : gridLines.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(200, 200, 200))
            SpanStartX = MarginL + 3 * _gridSpacing : SpanStartY = MarginT + 3 * Dth : SpanEndX = SpanStartX : SpanEndY = SpanStartY + 38 * Dth
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            panel.Children.Add(gridLines)

            gridLines = New Path
            gridLines.StrokeThickness = 1
            sData = "" : gridLines.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
            SpanStartY = MarginT + 3 * Dth : SpanEndY = SpanStartY + 38 * Dth
            ' Nine vertical dividers at multiples of YrWidth bound the "Active" column and the
            ' return-period columns that follow it.
            For SharedIndex = 0 To 8
                SpanStartX = MarginL + 6 * _gridSpacing + SharedIndex * YrWidth
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            Next
            gridLines.Data = Geometry.Parse(sData)
            panel.Children.Add(gridLines)

            gridLines = New Path
            gridLines.StrokeThickness = 1
            sData = "" : gridLines.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
            SpanStartX = MarginL : SpanEndX = SpanStartX + 30 * _gridSpacing
            SpanStartY = MarginT + 3 * Dth : SpanEndY = SpanStartY + 38 * Dth

            ' Horizontal rules fall at (4 + k)*Dth, so the first is at 5*Dth. Each table row
            ' centered at (5.5 + n)*Dth sits between two rules. For example, the first
            ' distribution row, centered at 6.5*Dth, lies between the rules at 6 and 7.
            For SharedIndex = 1 To NoStorms + 6
                SpanStartY = MarginT + (4 + SharedIndex) * Dth
                sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
                sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            Next

            gridLines.Data = Geometry.Parse(sData)
            panel.Children.Add(gridLines)

            gridLines = New Path
            gridLines.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(235, 235, 235))
            gridLines.StrokeThickness = 1
            ' The rule at 4*Dth closes the column-header row. The X span still comes from the
            ' values set before the previous loop.
            sData = "" : SpanStartY = MarginT + 4 * Dth
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            panel.Children.Add(gridLines)

            gridLines = New Path
            gridLines.Stroke = Brushes.DarkGray
            gridLines.StrokeThickness = 1
            ' The outer box is drawn last among the paths so that it paints over the shaded bands.
            ' It traces a closed rectangle from (MarginL, 3*Dth) to (MarginL + 30*_gridSpacing,
            ' 41*Dth).
            sData = "" : SpanStartX = MarginL : SpanStartY = MarginT + 3 * Dth : SpanEndX = SpanStartX + 30 * _gridSpacing : SpanEndY = SpanStartY + 38 * Dth
            sData &= " M " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture) & "," & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture) : sData &= " H " & Convert.ToString(SpanEndX, CultureInfo.InvariantCulture)
            sData &= " V " & Convert.ToString(SpanEndY, CultureInfo.InvariantCulture)
            sData &= " H " & Convert.ToString(SpanStartX, CultureInfo.InvariantCulture)
            sData &= " V " & Convert.ToString(SpanStartY, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            panel.Children.Add(gridLines)

            txt = New Label
            txt.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            txt.FontSize = 10
            txt.Content = "Active"
            txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = txt.DesiredSize
            Canvas.SetTop(txt, MarginT + 3.5 * Dth - sz.Height * 0.5)
            Canvas.SetLeft(txt, MarginL + 6 * _gridSpacing + 0.5 * YrWidth - sz.Width * 0.5)
            panel.Children.Add(txt)

            ' Column headers run from 1 to Idf, one per return period, placed with the same center
            ' formula as the data cells beneath them.
            For SharedIndex = 1 To Idf
                txt = New Label
                txt.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                txt.FontSize = 10
                txt.Content = GetReturnPeriod(SharedIndex) & "-yr"
                txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = txt.DesiredSize
                Canvas.SetTop(txt, MarginT + 3.5 * Dth - sz.Height * 0.5)
                Canvas.SetLeft(txt, MarginL + 6 * _gridSpacing + (SharedIndex + 0.5) * YrWidth - sz.Width * 0.5)
                panel.Children.Add(txt)
            Next

            txt = New Label
            txt.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            txt.FontSize = 10
            txt.Content = "NRCS Storms"
            txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = txt.DesiredSize
            Canvas.SetTop(txt, MarginT + 5.5 * Dth - sz.Height * 0.5)
            ' Section and row labels are right-aligned to end at the edge of the label column, at
            ' MarginL + 6*_gridSpacing.
            Canvas.SetLeft(txt, MarginL + 6 * _gridSpacing - sz.Width)
            panel.Children.Add(txt)

            txt = New Label
            txt.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            txt.FontSize = 10
            txt.Content = "> NRCS Dimensionless Storms"
            txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = txt.DesiredSize
            Canvas.SetTop(txt, MarginT + 5.5 * Dth - sz.Height * 0.5)
            Canvas.SetLeft(txt, MarginL + 6.5 * _gridSpacing)
            panel.Children.Add(txt)

            ' Six distribution rows. Only the first name is shown as it stands, and rows 2 to 6
            ' get ", 24-hr" appended.
            For SecondaryIndex = 1 To 6
                txt = New Label
                txt.FontFamily = New System.Windows.Media.FontFamily("Arial")
                txt.FontSize = 10
                txt.Content = DistName(SecondaryIndex)
                If SecondaryIndex > 1 Then
                    txt.Content = txt.Content & ", 24-hr"
                End If
                txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = txt.DesiredSize
                Canvas.SetTop(txt, MarginT + (5.5 + SecondaryIndex) * Dth - sz.Height * 0.5)
                Canvas.SetLeft(txt, MarginL + 6 * _gridSpacing - sz.Width)
                panel.Children.Add(txt)

                For SharedIndex = 0 To Idf
                    txt = New Label
                    txt.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    txt.FontSize = 10
                    ' Column 0 shows a marker glyph when ActiveStorm for this row is True and is
                    ' otherwise left blank. For these rows ActiveStorm is indexed 1 to 6.
                    If SharedIndex = 0 Then
                        Select Case ActiveStorm(SecondaryIndex)
                            Case True : txt.Content = ChrW(10004) : Case Else : txt.Content = ""
                        End Select
                    Else
                        ' Other columns show the stored depth for this distribution and return
                        ' period, formatted with whatever pattern GetFormat picks for the value.
                        txt.Content = Format(Precip(SecondaryIndex, SharedIndex), GetFormat(Precip(SecondaryIndex, SharedIndex)))
                    End If
                    txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = txt.DesiredSize
                    Canvas.SetTop(txt, MarginT + (5.5 + SecondaryIndex) * Dth - sz.Height * 0.5)
                    Canvas.SetLeft(txt, MarginL + 6 * _gridSpacing + (SharedIndex + 0.5) * YrWidth - sz.Width * 0.5)
                    panel.Children.Add(txt)
                Next
            Next

            txt = New Label
            txt.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            txt.FontSize = 10
            txt.Content = "Synthetic Storms"
            txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = txt.DesiredSize
            Canvas.SetTop(txt, MarginT + 12.5 * Dth - sz.Height * 0.5)
            Canvas.SetLeft(txt, MarginL + 6 * _gridSpacing - sz.Width)
            panel.Children.Add(txt)

            txt = New Label
            txt.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            txt.FontSize = 10
            txt.Content = "> IDF-Based Synthetic Storms"
            txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sz = txt.DesiredSize
            Canvas.SetTop(txt, MarginT + 12.5 * Dth - sz.Height * 0.5)
            Canvas.SetLeft(txt, MarginL + 6.5 * _gridSpacing)
            panel.Children.Add(txt)

            ' Durations in hours. Index 0 is never read because the loop starts at 1, which keeps
            ' CDH(n) aligned with row n.
            Dim CDH() As Integer = {0, 1, 2, 3, 6, 12, 24}
            For SecondaryIndex = 1 To 6
                txt = New Label
                txt.FontFamily = New System.Windows.Media.FontFamily("Arial")
                txt.FontSize = 10
                txt.Content = CDH(SecondaryIndex).ToString & "-hr"
                txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sz = txt.DesiredSize
                Canvas.SetTop(txt, MarginT + (12.5 + SecondaryIndex) * Dth - sz.Height * 0.5)
                Canvas.SetLeft(txt, MarginL + 6 * _gridSpacing - sz.Width)
                panel.Children.Add(txt)

                For SharedIndex = 0 To Idf
                    txt = New Label
                    txt.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    txt.FontSize = 10
                    If SharedIndex = 0 Then
                        ' The synthetic rows use ActiveStorm entries 7 to 12, offset by six past
                        ' the distribution rows.
                        Select Case ActiveStorm(SecondaryIndex + 6)
                            Case True : txt.Content = ChrW(10004) : Case Else : txt.Content = ""
                        End Select
                    Else
                        ' Depth is intensity per hour times duration in hours. Intensity is asked
                        ' for the duration in minutes. For example, row 4 is 6 hours, so
                        ' Intensity(i, 360) is multiplied by 6.
                        Dim depth As Single = Intensity(SharedIndex, CDH(SecondaryIndex) * 60) * CDH(SecondaryIndex)
                        txt.Content = Format(depth, GetFormat(depth))
                    End If
                    txt.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    sz = txt.DesiredSize
                    Canvas.SetTop(txt, MarginT + (12.5 + SecondaryIndex) * Dth - sz.Height * 0.5)
                    Canvas.SetLeft(txt, MarginL + 6 * _gridSpacing + (SharedIndex + 0.5) * YrWidth - sz.Width * 0.5)
                    panel.Children.Add(txt)
                Next
            Next

            ' The watermark is added as the panel's last child, so it draws over the table.
            If My.Settings.IsReg = False Then AddWatermark(panel)

            Dim pc As New PageContent
            ' PageContent accepts its FixedPage through IAddChild. The page is appended and PageNo
            ' is advanced only if every step above succeeded.
            DirectCast(pc, IAddChild).AddChild(fp)
            MyReport.Pages.Add(pc)
            PageNo += 1
        Catch ex As Exception
            ' Any failure in the layout is reported in a message box and the method returns
            ' without adding the page or advancing PageNo.
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub


    Sub PlotIDF()
        ' Clears the chart's existing series and settings before rebuilding. BeginUpdate and
        ' EndUpdate bracket the changes so the chart is redrawn once.
        chart.Reset(True)

        chart.BeginUpdate()

        ' Curves are sampled once per minute from 0 to 60, giving 61 points per return period.
        Dim max As Integer = 60
        ' Return periods are added from Idf down to 1, so the series order in the chart and legend
        ' runs from the last return period to the first.
        For SharedIndex = Idf To 1 Step -1
            ' The arrays are declared inside the loop, so each series gets its own pair rather
            ' than sharing one.
            Dim vv(max) As Single
            Dim it(max) As Single
            Dim maxit As Single = 0
            Dim t As Single
            For t = 0 To max
                it(t) = t
                vv(t) = Intensity(SharedIndex, t)
                If vv(t) > maxit Then maxit = vv(t)
            Next

            ' A return period whose intensities are all zero or below gets no series, so it is
            ' left out of the chart and the legend.
            If maxit > 0 Then
                Dim s = New XYDataSeries() With {.XValuesSource = it, .ValuesSource = vv, _
                    .Label = GetReturnPeriod(SharedIndex) & "yr", .ConnectionStrokeThickness = 3, _
                    .ConnectionStroke = IDFColors(SharedIndex), .ConnectionFill = System.Windows.Media.Brushes.Transparent}
                chart.Data.Children.Add(s)
            End If
        Next

        chart.View.AxisX.MinorUnit = 1
        ' The major tick spacing is 60 / 12 = 5 minutes, and the minor ticks fall every minute.
        chart.View.AxisX.MajorUnit = max / 12
        chart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        chart.View.AxisX.MinorGridStrokeThickness = 0.5
        chart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        chart.View.AxisX.MajorGridStrokeDashes = Nothing

        chart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        chart.View.AxisY.MajorGridStrokeDashes = Nothing

        chart.View.AxisX.MajorTickHeight = 6
        chart.View.AxisX.MinorTickHeight = 4

        chart.View.AxisY.MajorTickHeight = 6
        chart.View.AxisY.MinorTickHeight = 4

        chart.View.AxisX.Title = "Time (min)"

        chart.View.AxisY.Title = "Intensity (" & UnitIn & "/hr)"

        LineAreaOptions.SetOptimizationRadius(chart, 1)

        ' A NaN log base keeps the intensity axis linear.
        chart.View.AxisY.LogBase = Double.NaN

        chart.ChartType = C1.WPF.C1Chart.ChartType.LineSymbols

        legend.VerticalAlignment = VerticalAlignment.Top

        chart.EndUpdate()

    End Sub

End Class
