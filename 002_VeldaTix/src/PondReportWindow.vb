' Lays out one letter-size design storm report page on a WPF Canvas inside a FixedPage. Everything
' is positioned in multiples of _gridScale from MarginL and MarginT, and the tables and rules span
' 30 grid units. The page has a header, a table of total rainfall per return period, a five-pair
' Time/Precip table of up to 55 cells around the storm peak, and a chart filled by PlotStorm. The
' finished page is appended to savedpagecontent and PageNo is advanced, so repeated calls build
' consecutive pages. The cumulative-or-incremental choice is read from any open WindowIDF, not
' passed in.
Imports System.Globalization
Imports System.IO
Imports System.IO.Path
Imports System.Printing
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging
Imports System.Windows.Xps.Serialization
Imports C1.C1Excel
Imports System.Windows.Media


Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Analytics
Imports C1.WPF.C1Chart.Extended
Imports Microsoft.Win32

Imports System.Windows.Documents
Imports System.Windows.Controls
Imports System.Windows.Shapes

Partial Public Class PondReportWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Builds the whole page in drawing order, so later shapes and labels paint over earlier ones.
    ''' It reads StormIndex, FIndex, Idf, Dur and the storm arrays, and writes the shared fields
    ''' sData, X1, Y1, X2, Y2, gridLines, CustomChart, CustomLegend, pagecounter and PageNo.
    ''' </summary>
    Sub BuildCustomStormReport()
        Try

            Dim fp As FixedPage
            Dim pagesize As Object

            ' 816 by 1056 device-independent units is 8.5 by 11 inches at WPF's 96 units per inch.
            pagesize = New System.Windows.Size(816, 1056)

            ' The paginator size is set first because the canvas below reads its width and height
            ' back from MyReport rather than from pagesize.
            MyReport.DocumentPaginator.PageSize = pagesize
            fp = New FixedPage
            fp.Width = pagesize.Width
            fp.Height = pagesize.Height

            Dim container As New Canvas
            container.Width = MyReport.DocumentPaginator.pagesize.Width
            container.Height = MyReport.DocumentPaginator.pagesize.height
            '---Add the Canvas to the FixedPage
            fp.Children.Add(container)

            Dim txt_block As Label
            txt_block = New Label

            txt_block.Foreground = Brushes.Black
            txt_block.FontFamily = New FontFamily("Arial")

            txt_block.FontSize = 24
            txt_block.Content = "Design Storm Report"
            ' The title and the labels that share its left edge sit a quarter grid unit left of
            ' MarginL.
            Canvas.SetTop(txt_block, MarginT)
            Canvas.SetLeft(txt_block, MarginL - 0.25 * _gridScale)
            container.Children.Add(txt_block)

            txt_block = New Label
            txt_block.FontSize = 10
            txt_block.Content = "Custom Storm filename: " & CustomStormFilename
            ' Measuring against infinite space gives the label's natural DesiredSize before any
            ' layout pass. That size is used to right-align or centre the label.
            txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
            Dim size As Size = txt_block.DesiredSize
            Canvas.SetTop(txt_block, MarginT)
            ' Right-aligns the filename against the right margin: page width minus MarginR minus
            ' the measured width, plus a quarter grid unit.
            Canvas.SetLeft(txt_block, container.Width - MarginR - size.Width + _gridScale * 0.25)
            container.Children.Add(txt_block)

            txt_block = New Label
            txt_block.FontSize = 10

            txt_block.Content = "VeldaTix " & AppVersion
            txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
            size = txt_block.DesiredSize
            Canvas.SetTop(txt_block, MarginT + _gridScale * 2 - size.Height * 0.5)
            Canvas.SetLeft(txt_block, MarginL - 0.25 * _gridScale)
            container.Children.Add(txt_block)

            ' The license line is drawn only when the setting is non-empty. It is centred
            ' horizontally using half the page width minus half the label width.
            If My.Settings.License <> "" Then
                txt_block = New Label
                txt_block.FontSize = 12

                txt_block.Content = My.Settings.License
                txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
                size = txt_block.DesiredSize
                Canvas.SetTop(txt_block, MarginT + _gridScale * 2 - size.Height * 0.5)
                Canvas.SetLeft(txt_block, container.Width * 0.5 - size.Width * 0.5)
                container.Children.Add(txt_block)
            End If

            txt_block = New Label
            txt_block.FontSize = 10

            ' DateString is the current system date as text, right-aligned on the same row as the
            ' version.
            txt_block.Content = DateString
            txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
            size = txt_block.DesiredSize
            Canvas.SetTop(txt_block, MarginT + _gridScale * 2 - size.Height * 0.5)
            Canvas.SetLeft(txt_block, container.Width - MarginR - size.Width + _gridScale * 0.25)
            container.Children.Add(txt_block)

            ' A single horizontal rule 30 grid units long, 1.5 units below the top margin,
            ' separates the header from the body.
            gridLines = New System.Windows.Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""

            X1 = MarginL
            Y1 = MarginT + _gridScale * 1.5
            X2 = X1 + 30 * _gridScale
            Y2 = Y1
            ' InvariantCulture keeps '.' as the decimal separator so Geometry.Parse reads the path
            ' mini-language the same in every locale. M moves, H draws horizontally, V draws
            ' vertically.
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            container.Children.Add(gridLines)

            'draw table
            txt_block = New Label
            txt_block.Foreground = Brushes.Black
            txt_block.FontFamily = New FontFamily("Arial")
            txt_block.FontSize = 18

            ' GetReportStormName supplies the distribution name for the current StormIndex.
            txt_block.Content = "Storm Distribution: " & GetReportStormName(StormIndex)
            Canvas.SetTop(txt_block, MarginT + _gridScale * 3)
            Canvas.SetLeft(txt_block, MarginL - _gridScale * 0.25)

            container.Children.Add(txt_block)

            gridLines = New System.Windows.Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""

            ' Outline of the volume table box, from 5 to 8 grid units below MarginT and the full
            ' 30 units wide.
            X1 = MarginL
            Y1 = MarginT + _gridScale * 5
            X2 = X1 + 30 * _gridScale
            Y2 = Y1 + _gridScale * 3
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            ' The lower area starts one grid unit below the volume box, at 9 units, and runs to
            ' the bottom margin. Its left, bottom and right sides are drawn, with no top edge.
            Y1 = Y2 + _gridScale * 1
            Y2 = container.Height - MarginB
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            ' Divider between the Storm/Duration column (0 to 3 units) and the return-period
            ' columns.
            X1 = MarginL + _gridScale * 3
            Y1 = MarginT + _gridScale * 5
            Y2 = Y1 + _gridScale * 3

            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Y1 = MarginT + _gridScale * 6
            Y2 = Y1 + _gridScale * 2
            ' X = 6, 9, …, 27 gives eight dividers, so the return-period area from 3 to 30 units
            ' holds nine 3-unit columns. They run only from 6 to 8 units so they stop below the
            ' spanning header.
            For X = 6 To 27 Step 3
                X1 = MarginL + X * _gridScale
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next

            ' Line under the spanning "Total Rainfall Volume" header, covering only the
            ' return-period columns.
            X1 = MarginL + _gridScale * 3
            Y1 = MarginT + _gridScale * 6
            X2 = X1 + 27 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

            ' Full-width line at 7 units separating the header rows from the single row of values.
            X1 = MarginL
            Y1 = MarginT + _gridScale * 7
            X2 = X1 + 30 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            container.Children.Add(gridLines)

            txt_block = New Label
            txt_block.FontFamily = New FontFamily("Arial Bold")
            txt_block.FontSize = 11
            txt_block.Content = "Total Rainfall Volume (" & UnitIn & ")"
            txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
            size = txt_block.DesiredSize
            ' Centred at 15 grid units, the horizontal middle of the 30-unit table, and at 5.5
            ' units, midway between the 5 and 6 unit lines.
            Canvas.SetTop(txt_block, MarginT + _gridScale * 5.5 - size.Height * 0.5)
            Canvas.SetLeft(txt_block, MarginL + _gridScale * 15 - size.Width * 0.5)
            container.Children.Add(txt_block)

            txt_block = New Label
            txt_block.FontFamily = New FontFamily("Arial Bold")
            txt_block.FontSize = 10
            txt_block.Content = "Storm"
            txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
            size = txt_block.DesiredSize
            Canvas.SetTop(txt_block, MarginT + _gridScale * 5.65 - size.Height * 0.5)
            Canvas.SetLeft(txt_block, MarginL + _gridScale * 0.2)
            container.Children.Add(txt_block)

            txt_block = New Label
            txt_block.FontFamily = New FontFamily("Arial Bold")
            txt_block.FontSize = 10
            txt_block.Content = "Duration"
            txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
            size = txt_block.DesiredSize
            Canvas.SetTop(txt_block, MarginT + _gridScale * 6.25 - size.Height * 0.5)
            Canvas.SetLeft(txt_block, MarginL + _gridScale * 0.2)
            container.Children.Add(txt_block)

            ' Return period X is centred at 1.5 + 3·X units, so X = 1 lands at 4.5, the middle of
            ' the 3-to-6 column. With Idf above 9 the labels continue past the 30-unit box edge.
            For X = 1 To Idf
                txt_block = New Label
                txt_block.FontFamily = New FontFamily("Arial Bold")

                txt_block.FontSize = 10
                txt_block.Content = GetReturnPeriod(X) & "-yr"
                ' The selected return period (FIndex) is marked with a check so the reader can
                ' match it to the lower table.
                If X = FIndex Then
                    txt_block.Content = "✔ " & txt_block.Content
                End If
                txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
                size = txt_block.DesiredSize
                Canvas.SetTop(txt_block, MarginT + _gridScale * 6.5 - size.Height * 0.5)
                Canvas.SetLeft(txt_block, MarginL + _gridScale * 1.5 + 3 * X * _gridScale - size.Width * 0.5)
                container.Children.Add(txt_block)
            Next

            txt_block = New Label
            txt_block.FontFamily = New FontFamily("Arial Bold")

            txt_block.FontSize = 10
            ' StmDur holds the storm duration in hours, shown under the Storm/Duration heading.
            txt_block.Content = StmDur(StormIndex) & " hrs"
            txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
            size = txt_block.DesiredSize
            Canvas.SetTop(txt_block, MarginT + _gridScale * 7.5 - size.Height * 0.5)
            Canvas.SetLeft(txt_block, MarginL + _gridScale * 1.5 - size.Width * 0.5)
            container.Children.Add(txt_block)

            For X = 1 To Idf
                txt_block = New Label
                txt_block.FontFamily = New FontFamily("Arial")
                ' For a "Synthetic" distribution the depth is computed as intensity at the storm
                ' duration in minutes times the duration in hours. Other distributions read the
                ' stored Precip value for that return period.
                If DistName(StormIndex) = "Synthetic" Then
                    Dim I As Single = 0
                    I = Intensity(X, StmDur(StormIndex) * 60) * StmDur(StormIndex)
                    txt_block.Content = Format(I, GetFormat(I))
                Else
                    txt_block.Content = Format(Precip(StormIndex, X), UnitFormat)
                End If
                txt_block.FontSize = 10

                txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
                size = txt_block.DesiredSize
                Canvas.SetTop(txt_block, MarginT + _gridScale * 7.5 - size.Height * 0.5)
                Canvas.SetLeft(txt_block, MarginL + _gridScale * 1.5 + 3 * X * _gridScale - size.Width * 0.5)
                container.Children.Add(txt_block)
            Next

            gridLines = New System.Windows.Shapes.Path
            ' Light grey stripes one grid unit thick shade alternate rows of the lower table. They
            ' are drawn before the black grid lines so the lines stay on top.
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))

            gridLines.StrokeThickness = _gridScale
            sData = ""

            ' X = 1, 3, 5, 7, 9 puts stripe centres at 13.75, 15.75, …, 21.75 units. Those match
            ' the row centres 11.75 + A for the even rows A = 2, 4, 6, 8 and 10.
            For X = 1 To 10 Step 2
                X1 = MarginL
                Y1 = MarginT + (12.75 + X) * _gridScale
                X2 = X1 + 30 * _gridScale
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            Next

            gridLines.Data = Geometry.Parse(sData)
            container.Children.Add(gridLines)

            gridLines = New System.Windows.Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""

            X1 = MarginL
            X2 = X1 + 30 * _gridScale
            ' Redraws the lower outline from 9 units to the bottom margin, then adds the
            ' horizontal rules for the lower table.
            Y1 = MarginT + 9 * _gridScale
            Y2 = container.Height - MarginB
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            X1 = MarginL
            Y1 = MarginT + 9 * _gridScale
            X2 = X1 + 30 * _gridScale
            Y2 = Y1
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

            Y1 = MarginT + 10 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

            ' Rules at 9, 10, 12 and 23.5 units bound the title row, the two heading rows and the
            ' 11 data rows; 12 + 11·1 ends at 23, plus half a unit of padding.
            Y1 = MarginT + 12 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

            Y1 = MarginT + 23.5 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)

            ' Thin lines at 3, 9, 15, 21 and 27 units split each 6-unit pair into a Time column
            ' and a Precip column.
            For X = 1 To 9 Step 2
                X1 = MarginL + _gridScale * 3 * X
                Y1 = MarginT + 10 * _gridScale
                Y2 = Y1 + _gridScale * 13.5
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next

            gridLines.Data = Geometry.Parse(sData)
            container.Children.Add(gridLines)

            gridLines = New System.Windows.Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 2
            sData = ""

            ' Thicker lines at 6, 12, 18 and 24 units separate the five Time/Precip pairs.
            For X = 2 To 8 Step 2
                X1 = MarginL + _gridScale * 3 * X
                Y1 = MarginT + 10 * _gridScale
                Y2 = Y1 + _gridScale * 13.5
                sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Next

            gridLines.Data = Geometry.Parse(sData)
            container.Children.Add(gridLines)

            Dim bCum As Boolean

            ' Takes the cumulative setting from the btnCum toggle of an open WindowIDF. If none is
            ' open, bCum keeps its default False and incremental values are shown. If several are
            ' open, the last one found wins.
            For Each win As Windows.Window In Application.Current.Windows()
                If win.GetType Is GetType(WindowIDF) Then
                    Dim windIDF = DirectCast(win, WindowIDF)
                    bCum = windIDF.btnCum.IsChecked
                End If
            Next

            txt_block = New Label
            txt_block.FontFamily = New FontFamily("Arial Bold")

            txt_block.FontSize = 11
            ' FIndex 0 yields " (name)", FIndex 1 to Idf yields ", N-yr". Any other value leaves
            ' the raw return-period text appended with no separator.
            Dim T As String = GetReturnPeriod(FIndex)
            Select Case FIndex
                Case 0
                    T = " (" & T & ")"
                Case 1 To Idf
                    T = ", " & T & "-yr"
                Case Else

            End Select
            If bCum Then
                txt_block.Content = "Cumulative Rainfall Distribution" & T
            Else
                txt_block.Content = "Incremental Rainfall Distribution" & T
            End If
            txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
            size = txt_block.DesiredSize
            Canvas.SetTop(txt_block, MarginT + _gridScale * 9.5 - size.Height * 0.5)
            Canvas.SetLeft(txt_block, MarginL + _gridScale * 15 - size.Width * 0.5)
            container.Children.Add(txt_block)

            For X = 1 To 10 Step 2
                txt_block = New Label
                txt_block.FontFamily = New FontFamily("Arial Bold")
                txt_block.FontSize = 10

                txt_block.Content = "Time"
                txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
                size = txt_block.DesiredSize
                Canvas.SetTop(txt_block, MarginT + 10.65 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(txt_block, MarginL - 1.5 * _gridScale + 3 * X * _gridScale - size.Width * 0.5)
                container.Children.Add(txt_block)
            Next

            For X = 1 To 10 Step 2
                txt_block = New Label
                txt_block.FontFamily = New FontFamily("Arial Bold")
                txt_block.FontSize = 10

                txt_block.Content = "Precip"
                txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
                size = txt_block.DesiredSize
                Canvas.SetTop(txt_block, MarginT + 10.65 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(txt_block, MarginL + _gridScale * 1.5 + 3 * X * _gridScale - size.Width * 0.5)
                container.Children.Add(txt_block)
            Next

            Dim tIncr As Integer
            Dim sIncr As String

            ' Storms of 2 hours or less label time in minutes (divisor 1). Longer storms label it
            ' in hours (divisor 60) with two decimals.
            If StmDur(StormIndex) <= 2 Then
                tIncr = 1
                sIncr = "(min)"
            Else
                tIncr = 60
                sIncr = "(hrs)"
            End If

            For X = 1 To 10 Step 2
                txt_block = New Label
                txt_block.FontFamily = New FontFamily("Arial Bold")
                txt_block.FontSize = 10

                txt_block.Content = sIncr
                txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
                size = txt_block.DesiredSize
                Canvas.SetTop(txt_block, MarginT + 11.25 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(txt_block, MarginL - 1.5 * _gridScale + 3 * X * _gridScale - size.Width * 0.5)
                container.Children.Add(txt_block)
            Next

            ' Depths are in UnitIn only when a real return period 1 to Idf is selected. FIndex 0
            ' or anything beyond Idf is labelled as a percentage.
            For X = 1 To 10 Step 2
                txt_block = New Label
                txt_block.FontFamily = New FontFamily("Arial Bold")
                txt_block.FontSize = 10

                Select Case FIndex
                    Case 1 To Idf
                        txt_block.Content = "(" & UnitIn & ")"
                    Case Else
                        txt_block.Content = "(" & "%" & ")"
                End Select

                txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
                size = txt_block.DesiredSize
                Canvas.SetTop(txt_block, MarginT + 11.25 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(txt_block, MarginL + _gridScale * 1.5 + 3 * X * _gridScale - size.Width * 0.5)
                container.Children.Add(txt_block)
            Next

            Dim Max As Single
            Dim n As Integer
            Dim span As Integer
            Dim MaxPeak As Integer
            Dim Start As Integer
            Dim Finish As Integer

            ' The lower table has 5 pairs × 11 rows = 55 cells. A window of 54 steps leaves room
            ' for one trailing "...end" cell.
            n = 0
            Max = 0
            span = 54
            ' MaxPeak is the number of time steps in the storm, with Dur the step length in
            ' minutes. A 24-hour storm with 6-minute steps gives 24·60/6 = 240 steps.
            MaxPeak = StmDur(StormIndex) * 60 / Dur
            ' Storms of up to 54 steps list every step from 1, and n stays 0, so no row is bold.
            ' Longer storms list a 54-step window around the peak.
            If MaxPeak > span Then
                ' Max starts at 0 and only a strictly larger value replaces it, so the search
                ' finds the largest positive value in column 0.
                For X = 1 To MaxPeak
                    If Pr(StormIndex, X, 0) > Max Then
                        Max = Pr(StormIndex, X, 0)
                    End If
                Next

                ' The window centres on the first step that holds the peak of column 0, whatever
                ' return period is shown. Example: a peak at step 120 gives Start 93 and Finish
                ' 146. Start is clamped at 0, not 1, and Finish at the last step.
                For X = 1 To MaxPeak
                    ' The first step equal to the maximum is taken, so with tied peaks the
                    ' earliest one centres the window.
                    If Pr(StormIndex, X, 0) = Max Then
                        n = X
                        Start = X - span * 0.5

                        If Start < 0 Then Start = 0

                        Finish = Start + span - 1
                        ' Finish is clamped to the last step, but Start is not pulled back. For
                        ' example, 240 steps with a peak at 230 gives Start 203 and Finish 240, so
                        ' only 38 steps are listed.
                        If Finish > MaxPeak Then Finish = MaxPeak

                        Exit For
                    End If
                Next
            Else
                Start = 1
                Finish = MaxPeak
            End If

            ' f is the return-period column read from Pr and Pt. Selections beyond Idf fall back
            ' to column 0.
            Dim f As Integer
            f = FIndex
            If f > Idf Then f = 0

            ' X starts one before Start and is incremented before use. Cells fill down each pair's
            ' 11 rows, then move to the next pair to the right.
            X = Start - 1
            For W = 1 To 10 Step 2
                For A = 1 To 11
                    X = X + 1
                    txt_block = New Label

                    ' Case n is tested first, so the peak step is bold. Steps past Finish are
                    ' italic, and since n is 0 for short storms no row is bold there.
                    Select Case X
                        Case n
                            txt_block.FontFamily = New FontFamily("Arial Bold")

                        Case Is > Finish
                            txt_block.FontFamily = New FontFamily("Arial Italic")

                        Case Else
                            txt_block.FontFamily = New FontFamily("Arial")

                    End Select
                    txt_block.FontSize = 10
                    ' The time label is the step's end time: with Dur = 6 minutes, step 93 in hour
                    ' mode shows 558/60 = "9.30". In minute mode a 1-minute step X shows "X".
                    Select Case tIncr
                        Case 1
                            txt_block.Content = Format(Dur * X / tIncr, "0")
                        Case 60
                            txt_block.Content = Format(Dur * X / tIncr, "0.00")
                    End Select
                    ' The first step beyond Finish replaces its text with "...end", in italics
                    ' from the Select above.
                    If X > Finish Then
                        txt_block.Content = "...end"
                    End If

                    txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
                    size = txt_block.DesiredSize
                    Canvas.SetTop(txt_block, MarginT + (11.75 + A) * _gridScale - size.Height * 0.5)
                    Canvas.SetLeft(txt_block, MarginL - 1.5 * _gridScale + 3 * W * _gridScale - size.Width * 0.5)
                    container.Children.Add(txt_block)

                    txt_block = New Label
                    Select Case X
                        Case n
                            txt_block.FontFamily = New FontFamily("Arial Bold")

                        Case Is > Finish
                            txt_block.FontFamily = New FontFamily("Arial Italic")

                        Case Else
                            txt_block.FontFamily = New FontFamily("Arial")

                    End Select
                    txt_block.FontSize = 10
                    ' Pt holds cumulative depths and Pr incremental depths, both indexed by storm,
                    ' step and return-period column f.
                    If bCum Then
                        txt_block.Content = Format(Pt(StormIndex, X, f), PrecipFormat)
                    Else
                        txt_block.Content = Format(Pr(StormIndex, X, f), PrecipFormat)
                    End If

                    If X > Finish Then
                        txt_block.Content = "...end"
                    End If
                    txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
                    size = txt_block.DesiredSize

                    Canvas.SetTop(txt_block, MarginT + (11.75 + A) * _gridScale - size.Height * 0.5)
                    Canvas.SetLeft(txt_block, MarginL + _gridScale * 1.5 + 3 * W * _gridScale - size.Width * 0.5)

                    container.Children.Add(txt_block)

                    ' Leaving both loops after the "...end" cell leaves the rest of the table
                    ' blank. A storm of 10 steps fills the first pair and one cell of the second,
                    ' then stops.
                    If X > Finish Then Exit For
                Next
                If X > Finish Then Exit For
            Next

            ' New chart and legend objects replace any from an earlier page, so each page gets its
            ' own chart. It is sized to the margins less half a grid unit and 35% of the page
            ' height.
            CustomLegend = New C1.WPF.C1Chart.C1ChartLegend

            CustomChart = New C1.WPF.C1Chart.C1Chart
            CustomChart.Width = container.Width - MarginR - MarginL - _gridScale * 0.5
            CustomChart.Height = container.Height * 0.35
            Canvas.SetLeft(CustomChart, MarginL + _gridScale * 0.25)
            ' The chart sits at the bottom of the page, half a grid unit above the bottom margin.
            Canvas.SetTop(CustomChart, container.Height - CustomChart.Height - MarginB - 0.5 * _gridScale)
            ' PlotStorm runs after CustomChart and CustomLegend are replaced and sized, and before
            ' the legend is added to the chart and the chart to the page.
            PlotStorm()
            CustomChart.Children.Add(CustomLegend)

            container.Children.Add(CustomChart)


            ' When page numbering is on, the number is Report.Prefix followed by PageNo, centred
            ' at 40.5 grid units down.
            If Report.PageNos Then
                txt_block = New Label
                txt_block.FontFamily = New FontFamily("Arial Bold")

                txt_block.FontSize = 12
                txt_block.Content = Report.Prefix & Format(PageNo, "##0")
                txt_block.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
                size = txt_block.DesiredSize
                Canvas.SetTop(txt_block, MarginT + 40.5 * _gridScale - size.Height * 0.5)
                Canvas.SetLeft(txt_block, MarginL + _gridScale * 15 - size.Width * 0.5)
                container.Children.Add(txt_block)
            End If

            ' Unregistered installs get a watermark added to the page canvas after all other
            ' content, so it draws over everything else.
            If Not My.Settings.IsReg Then
                AddWatermark(container)
            End If

            ' The FixedPage is wrapped in a PageContent through IAddChild. It is stored in
            ' savedpagecontent rather than added to MyReport here.
            Dim pagecontent As New PageContent
            CType(pagecontent, System.Windows.Markup.IAddChild).AddChild(fp)
            ' pagecounter is incremented before the ReDim Preserve, so the array grows by one and
            ' each call stores its page at the new last index.
            pagecounter = pagecounter + 1
            ReDim Preserve savedpagecontent(pagecounter)
            savedpagecontent(pagecounter) = pagecontent

            ' PageNo advances only after the page is stored, so the next page built gets the
            ' following number.
            PageNo = PageNo + 1

        Catch ex As Exception
            ' Any failure shows only the message. The page is not stored and PageNo is not
            ' advanced, so the next call reuses this page number.
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub

End Class
