' Builds a printable, letter-sized report preview from shared project data and shows it in a
' document viewer. When the window loads, each of the Report.Culvert, Report.Channel and
' Report.IDF flags that is set makes one Build method lay out one FixedPage. The pages are
' appended to a single FixedDocument in culvert, channel, IDF order, and the document is then
' handed to the viewer. Every page is an absolutely positioned Canvas laid out on a grid of gs
' units measured from the margins. Labels are measured first so they can be centred or
' right-aligned, and table borders and shaded bands are Path geometries built as strings in the
' shared sData and ChartX1..ChartY2 variables. The IDF page also embeds a chart filled by PlotIDF,
' the culvert and channel pages end with an on-screen image's Source and an optional watermark,
' and closing the window clears the three flags.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

Imports C1.WPF.C1Chart
Imports System.Globalization

Partial Public Class ReportWindow
    ''' <summary>
    ''' BuildIDFReport replaces this with a fresh instance before calling PlotIDF, and PlotIDF draws
    ''' on whatever instance the field holds at that moment.
    ''' </summary>
    Private chart As New C1Chart
    ''' <summary>
    ''' Replaced together with the chart in BuildIDFReport. PlotIDF sets its alignment, and the
    ''' caller adds it to the chart after plotting.
    ''' </summary>
    Private legend As New C1ChartLegend
    ''' <summary>
    ''' Collects the report pages. Each Build method appends one page, and the field is never
    ''' cleared, so calling a Build method again adds another page after the existing ones.
    ''' </summary>
    Dim MyReport As New FixedDocument
    ''' <summary>
    ''' MarginL and MarginT are the origin of the gs grid used for nearly every position. MarginR is
    ''' used to right-align header labels and to size the chart. MarginB sets the bottom of the IDF
    ''' chart box and the chart itself.
    ''' </summary>
    Dim MarginL As Integer = 48 '48pts = 1/2"
    Dim MarginR As Integer = 48
    Dim MarginT As Integer = 48
    Dim MarginB As Integer = 48
    ''' <summary>
    ''' Tables are 30 gs wide, and 48 + 30 × 24 = 768 = 816 − 48, so a 30-gs table fills the page
    ''' width exactly between the left and right margins.
    ''' </summary>
    Dim gs As Single = 24 '24pts = 0.25"
    ''' <summary>
    ''' Reassigned to a new Path for each group of lines. It only holds the path being built until
    ''' that path is added to a canvas.
    ''' </summary>
    Dim gridLines As New Shapes.Path
    ''' <summary>
    ''' Holds the four coefficient-row letters of the IDF coefficient table. BuildIDFReport fills it
    ''' from IdfType and reads entries 0 to 3, with entry 3 empty for the FHA form.
    ''' </summary>
    Dim cfl(3) As String
    ''' <summary>
    ''' Counts pages that the Build methods finished and added; nothing in this class reads it.
    ''' </summary>
    Dim PageNo As Integer
    Dim PageTitle() As String
    Private Const HeavyCheckMark As Char = "✔"c

    ''' <summary>
    ''' Clears the three flags that ReportViewer_Loaded reads, so a report window opened later
    ''' builds only the pages whose flags are set again.
    ''' </summary>
    Private Sub ReportViewer_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Report.IDF = False
        Report.Channel = False
        Report.Culvert = False
    End Sub

    ''' <summary>
    ''' Builds at most one page per set flag, always in the order culvert, channel, IDF, each
    ''' appending to MyReport. With no flag set, the viewer shows an empty document.
    ''' </summary>
    Private Sub ReportViewer_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.Title = "Culvert Studio Report Viewer"
        If Report.Culvert Then BuildCulvertReport()
        If Report.Channel Then BuildChannelReport()
        If Report.IDF Then BuildIDFReport()
        ' Assigned only after all pages exist. Each Build method catches its own exceptions, so a
        ' page that fails is skipped without stopping the later ones.
        documentViewer1.Document = MyReport
    End Sub

    ''' <summary>
    ''' Sizes the window to 80% of the work-area height with a letter-page aspect ratio widened by
    ''' 25%. It is then centred horizontally and placed 40% of the way down the free vertical space.
    ''' </summary>
    Public Sub New()
        Dim h, ww As Double
        InitializeComponent()
        h = SystemParameters.WorkArea.Height
        ww = SystemParameters.WorkArea.Width
        Me.Height = h * 0.8
        ' Example: a 1000-high work area gives Height 800 and Width 800 × 8.5 × 1.25 / 11 ≈ 772.7.
        Me.Width = Me.Height * 8.5 * 1.25 / 11
        Left = (ww - Me.Width) * 0.5
        ' Using 0.4 instead of 0.5 of the leftover height puts the window slightly above centre;
        ' with the numbers above, Top = (1000 − 800) × 0.4 = 80.
        Top = (h - Me.Height) * 0.4
        'make sure the top of window is on the screen
        If Top < 0 Then Top = 5
        ' Left goes negative when the computed width is larger than the work-area width; Top and
        ' Left are then pinned 5 units from the screen edge.
        If Left < 0 Then Left = 5
    End Sub

    ''' <summary>
    ''' Fills the chart field with one XY line per return period, sampling intensity at every whole
    ''' minute from 0 to 60, then sets up axes and gridlines. It works on whichever chart and legend
    ''' the fields hold, so BuildIDFReport replaces both before calling it and adds them to the page
    ''' afterwards.
    ''' </summary>
    Public Sub PlotIDF()
        ' Plots IDF curves
        Dim ncm As Integer
        Dim xx As Single
        ' Reset clears any earlier series. BeginUpdate defers redrawing until the EndUpdate at the
        ' end, so the chart is laid out once after all series and axis settings are in place.
        chart.Reset(True)
        chart.BeginUpdate()
        Dim xVal(), yVal() As Single
        Dim ymax As Single
        ' ncm is the last sampled minute. Each array gets ncm + 1 points (minutes 0 to 60), and
        ' the X major unit is derived from it below.
        ncm = 60

        ' Runs from IdfCount down to 1, so the series for index 1 is added last. With IdfCount 0
        ' the loop does nothing and the chart shows only axes.
        For ItemIndex = IdfCount To 1 Step -1
            ReDim xVal(ncm), yVal(ncm)
            ymax = 0.0
            ' xx is a Single but steps by whole numbers, so it indexes the arrays exactly and CInt
            ' passes the same minute to Intensity.
            For xx = 0 To ncm
                ' Despite the names, yVal holds the time in minutes and xVal the intensity. The
                ' XValuesSource and ValuesSource assignments below put time on the X axis and
                ' intensity on the Y axis.
                yVal(xx) = xx
                xVal(xx) = Intensity(ItemIndex, CInt(xx))
                ' ymax records the curve's largest intensity and is used only to decide whether
                ' the curve is plotted.
                If xVal(xx) > ymax Then ymax = xVal(xx)
            Next
            ' A curve whose intensities are all zero or negative gets no series, so it has neither
            ' a line nor a legend entry.
            If ymax > 0 Then
                ' Declared As Object, so the property assignments below are resolved at run time
                ' against the XYDataSeries members.
                Dim series As Object = New XYDataSeries
                series.XValuesSource = yVal
                series.ValuesSource = xVal
                ' The legend text is the return period followed by "yr", for example 10yr for a
                ' return period of 10.
                series.Label = GetReturnPeriod(ItemIndex) & "yr"
                series.ConnectionStrokeThickness = 3
                ' The line colour comes from IDFColors at the same index, so each colour stays
                ' tied to the return-period index rather than to the order the series are added.
                series.ConnectionStroke = IDFColors(ItemIndex)
                series.ConnectionFill = Brushes.Transparent
                chart.Data.Children.Add(series)
            End If
        Next ItemIndex

        chart.View.AxisX.MinorUnit = 1.0
        ' 60 / 12 = 5, so major gridlines fall every 5 minutes and minor ticks every minute.
        chart.View.AxisX.MajorUnit = ncm / 12
        chart.View.AxisX.MinorGridStroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.LightGray)
        chart.View.AxisX.MinorGridStrokeThickness = 0.5
        chart.View.AxisX.MajorGridStroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.DarkGray)
        ' Setting the dash arrays to Nothing draws the major gridlines as solid lines on both
        ' axes.
        chart.View.AxisX.MajorGridStrokeDashes = Nothing
        chart.View.AxisY.MajorGridStroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.DarkGray)
        chart.View.AxisY.MajorGridStrokeDashes = Nothing
        chart.View.AxisX.MajorTickHeight = 6
        chart.View.AxisX.MinorTickHeight = 4
        chart.View.AxisY.MajorTickHeight = 6
        chart.View.AxisY.MinorTickHeight = 4
        chart.View.AxisX.Title = "Time (min)"
        chart.View.AxisY.Title = "Intensity (" & UnitIn & "/hr)"
        LineAreaOptions.SetOptimizationRadius(chart, 1.0)
        ' A NaN LogBase keeps the Y axis linear rather than logarithmic.
        chart.View.AxisY.LogBase = Double.NaN

        chart.ChartType = ChartType.XYPlot
        ' Sets the alignment on the legend field only. BuildIDFReport places the legend into the
        ' chart after this method returns.
        legend.VerticalAlignment = VerticalAlignment.Top
        ' Closes the BeginUpdate above; the method has no early return between the two calls.
        chart.EndUpdate()
    End Sub

    ''' <summary>
    ''' Lays out one IDF page: a header, a coefficient table for the equation type, a table of
    ''' intensities every 5 minutes for each return period, and a chart of the curves across the
    ''' lower third. Both tables share columns: the caption column spans 0 to 3 gs, and return
    ''' period i sits in the 3-gs column centred at 1.5 + 3i gs. The page is appended to MyReport,
    ''' and PageNo advanced, only if every step succeeds.
    ''' </summary>
    Public Sub BuildIDFReport()
        Dim myPage As FixedPage
        Dim pageSize As Size
        Dim size As Size
        Dim v As Single
        Dim ss As String
        Dim lbl As Label
        Dim myPageContent As PageContent
        Dim root As Canvas
        Try

            ' PageSize is set again on every build, so every page gets the same letter size
            ' whichever Build method runs first.
            pageSize = New Size(816, 1056) 'letter size in pts; 816 = 8.5 in x 96 pts per in, 1056 = 11 in x 96 pts per in
            MyReport.DocumentPaginator.PageSize = pageSize
            myPage = New FixedPage
            myPage.Width = pageSize.Width
            myPage.Height = pageSize.Height
            ' The Canvas matches the page size and is the FixedPage's only child. Every label,
            ' path, image and the chart is positioned on it absolutely.
            root = New Canvas
            root.Width = MyReport.DocumentPaginator.PageSize.Width
            root.Height = MyReport.DocumentPaginator.PageSize.Height
            myPage.Children.Add(root)

            'Report title
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 24
            lbl.Content = "IDF Report"
            Canvas.SetTop(lbl, MarginT)
            ' Offset 0.25 gs (6 units) left of the margin. The other left-edge header captions on
            ' the page use the same offset.
            Canvas.SetLeft(lbl, MarginL - 0.25 * gs)
            root.Children.Add(lbl)

            'Project file name
            lbl = New Label
            lbl.FontSize = 10
            lbl.Content = "IDF filename: " & IdfFilename
            ' Measuring with unbounded space makes DesiredSize the label's natural size, which is
            ' needed to right-align it before any layout pass runs.
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT)
            ' Right-aligns against the right margin. For a 200-wide label, Left = 816 − 48 − 200 +
            ' 6 = 574, so the label ends 6 units past the margin line.
            Canvas.SetLeft(lbl, root.Width - MarginR - size.Width + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.FontSize = 10
            lbl.Content = DateString
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            ' One grid row (24 units) below the filename, right-aligned the same way. DateString
            ' supplies the current system date.
            Canvas.SetTop(lbl, MarginT + 1.0 * gs)
            Canvas.SetLeft(lbl, root.Width - MarginR - size.Width + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.FontSize = 8
            lbl.Content = "Culvert Studio " & AppVersion
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            ' Centred vertically on row 1.7 below the top margin, under the title, in an 8-point
            ' font.
            Canvas.SetTop(lbl, MarginT + 1.7 * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL - 0.25 * gs)
            root.Children.Add(lbl)

            'IDF Parameters
            gridLines = New Shapes.Path
            ' The light shaded bands are added to the canvas before the black grid and the labels,
            ' so the children added later paint over them.
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            ' A stroke as thick as one grid row turns each horizontal line into a 24-unit band
            ' centred on its Y value.
            gridLines.StrokeThickness = gs

            'top line
            sData = ""
            ChartX1 = MarginL
            ' Y = 48 + 5.5 × 24 = 180, so the band covers 168 to 192, which is grid rows 5 to 6:
            ' the coefficient row for QIndex 1.
            ChartY1 = MarginT + 5.5 * gs
            ChartX2 = ChartX1 + 27 * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)

            ' Only the polynomial form has a fourth coefficient row. Its band at row 7.5 (QIndex
            ' 3) is therefore added only for Poly, which shades rows 1 and 3 alternately.
            If IdfType = "Poly" Then
                ChartY1 = MarginT + 7.5 * gs
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            End If

            ' Every coordinate in sData is written with InvariantCulture so the decimal separator
            ' is always a period. Geometry.Parse reads the path syntax that way, and a comma
            ' decimal separator would run into the comma between X and Y.
            gridLines.Data = Windows.Media.Geometry.Parse(sData)
            root.Children.Add(gridLines)

            gridLines = New Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1

            sData = ""
            ChartX1 = MarginL
            ' Outer frame of the coefficient table: rows 2 to 8, 30 gs wide, from (48, 96) to
            ' (768, 240), drawn as one closed M/H/V/H/V run.
            ChartY1 = MarginT + 2 * gs
            ChartX2 = ChartX1 + 30 * gs
            ChartY2 = ChartY1 + 6 * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

            ' Full-height divider at 3 gs that separates the caption column from the return-period
            ' columns.
            ChartX1 = MarginL + 3 * gs
            ChartY1 = MarginT + 2 * gs
            ChartY2 = ChartY1 + 6 * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            ChartY1 = MarginT + 3 * gs
            ChartY2 = ChartY1 + 5 * gs
            ' Column dividers at 6, 9, … 27 gs, drawn from row 3 down to row 8 so the equation
            ' cell in rows 2 to 3 spans all return-period columns. The eight dividers bound nine
            ' 3-gs columns between 3 gs and 30 gs.
            For ItemIndex = 6 To 27 Step 3
                ChartX1 = MarginL + ItemIndex * gs
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Next ItemIndex

            ' Line under the equation row. It starts at 3 gs, leaving the caption column open so
            ' "Equation" and "Coefficients" share one merged cell from row 2 to row 4.
            ChartX1 = MarginL + 3 * gs
            ChartY1 = MarginT + 3 * gs
            ChartX2 = ChartX1 + 27 * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)

            ' Full-width line at row 4 that closes the header block; the four coefficient rows
            ' below occupy rows 4 to 8.
            ChartX1 = MarginL
            ChartY1 = MarginT + 4 * gs
            ChartX2 = ChartX1 + 30 * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            gridLines.Data = Windows.Media.Geometry.Parse(sData)
            root.Children.Add(gridLines)

            lbl = New Label
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 11
            ' Both the equation text and the row letters in cfl depend on IdfType. With any value
            ' other than FHA or Poly, the label stays empty and cfl keeps its earlier contents.
            Select Case IdfType
                Case "FHA"
                    lbl.Content = "Intensity = B / (Tc + D)^E" & " (" & UnitIn & "/hr)"
                    cfl(0) = "B" : cfl(1) = "D" : cfl(2) = "E" : cfl(3) = ""
                Case "Poly"
                    lbl.Content = "Intensity = A + BX + CX^2 + DX^3" & " (" & UnitIn & "/hr)"
                    cfl(0) = "A" : cfl(1) = "B" : cfl(2) = "C" : cfl(3) = "D"
            End Select

            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 2.5 * gs - size.Height * 0.5)
            ' Centred on 15 gs, the middle of the 30-gs table, and vertically on row 2.5.
            Canvas.SetLeft(lbl, MarginL + 15 * gs - size.Width * 0.5)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 10
            lbl.Content = "Equation"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            ' Both captions sit in the merged left cell spanning rows 2 to 4, at rows 2.65 and
            ' 3.25 rather than at row centres.
            Canvas.SetTop(lbl, MarginT + 2.65 * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.2 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 10
            lbl.Content = "Coefficients"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 3.25 * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.2 * gs)
            root.Children.Add(lbl)

            'IDF return frequency
            For ItemIndex = 1 To IdfCount
                lbl = New Label
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 10
                ' One header per return period, on row 3.5 between the lines at rows 3 and 4.
                lbl.Content = GetReturnPeriod(ItemIndex) & "-yr"
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + 3.5 * gs - size.Height * 0.5)
                ' Centre = MarginL + 1.5 gs + 3i gs; for i = 1 that is 48 + 36 + 72 = 156, the
                ' middle of the 3-to-6 gs column. A tenth return period would be centred at 31.5
                ' gs, outside the 30-gs frame.
                Canvas.SetLeft(lbl, MarginL + 1.5 * gs + 3 * ItemIndex * gs - size.Width * 0.5)
                root.Children.Add(lbl)
            Next ItemIndex

            'IDF values
            For QIndex = 0 To 3

                ' For each of the four coefficient rows, this places the row letter in the caption
                ' column first, then one value per return period.
                lbl = New Label
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = cfl(QIndex)
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                ' Row QIndex is centred on row 4.5 + QIndex, giving rows 4.5, 5.5, 6.5 and 7.5
                ' inside the block from row 4 to row 8.
                Canvas.SetTop(lbl, MarginT + (4.5 + QIndex) * gs - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 1.5 * gs - size.Width * 0.5)
                root.Children.Add(lbl)

                For ItemIndex = 1 To IdfCount
                    lbl = New Label
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    ' Rows map to stored arrays by position: row 0 from CoeffB, 1 from CoeffD, 2
                    ' from CoeffE, 3 from CoeffF. For Poly, the labels A, B, C, D therefore show
                    ' CoeffB, CoeffD, CoeffE and CoeffF in that order.
                    Select Case QIndex
                        Case 0
                            ' Coefficients print with four decimals, so 12.5 becomes 12.5000.
                            lbl.Content = Format(CoeffB(ItemIndex), "0.0000")
                        Case 1
                            lbl.Content = Format(CoeffD(ItemIndex), "0.0000")
                        Case 2
                            lbl.Content = Format(CoeffE(ItemIndex), "0.0000")
                        Case 3
                            ' Row 3 shows numbers only for Poly. For FHA both its letter and its
                            ' values are empty strings, which leaves a blank row.
                            If IdfType = "Poly" Then
                                lbl.Content = Format(CoeffF(ItemIndex), "0.0000")
                            Else
                                lbl.Content = ""
                            End If
                    End Select
                    lbl.FontSize = 10
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + (4.5 + QIndex) * gs - size.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 1.5 * gs + 3 * ItemIndex * gs - size.Width * 0.5)
                    root.Children.Add(lbl)

                Next ItemIndex

            Next QIndex

            lbl = New Label
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
            lbl.FontSize = 8
            lbl.Content = "Minimum Tc = " & Format(MinTc, "0") & " minutes"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            ' Placed at the coefficient frame's bottom line (row 8), raised by 5% of its own
            ' height, at the left caption offset. MinTc is rounded to whole minutes by the "0"
            ' format.
            Canvas.SetTop(lbl, MarginT + 8 * gs - size.Height * 0.05)
            Canvas.SetLeft(lbl, MarginL - 0.25 * gs)
            root.Children.Add(lbl)

            'IDF Values
            gridLines = New Shapes.Path
            gridLines.Stroke = New SolidColorBrush(Color.FromRgb(235, 235, 235))
            gridLines.StrokeThickness = gs

            'top lines
            sData = ""
            ' Shaded bands for every other intensity row: ItemIndex 0, 2, … 10 gives centres 12.5,
            ' 14.5, … 22.5, the rows for 5, 15, 25, 35, 45 and 55 minutes.
            For ItemIndex = 0 To 10 Step 2
                ChartX1 = MarginL
                ChartY1 = MarginT + (12.5 + ItemIndex) * gs
                ChartX2 = ChartX1 + 27 * gs
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            Next ItemIndex
            gridLines.Data = Windows.Media.Geometry.Parse(sData)
            root.Children.Add(gridLines)

            gridLines = New Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1

            sData = ""
            ChartX1 = MarginL
            ChartY1 = MarginT + 9 * gs
            ChartX2 = ChartX1 + 30 * gs
            ' Outer frame of the intensity table, rows 9 to 24 (Y 264 to 624). It holds the title
            ' row, the header row and 13 data rows.
            ChartY2 = ChartY1 + 15 * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

            'vertical lines
            ChartY1 = ChartY2
            ' A second box runs from the table's bottom (624) to the bottom margin (1056 − 48 =
            ' 1008) and encloses the chart. Its sides reuse ChartX1 and ChartX2 from the frame
            ' above.
            ChartY2 = root.Height - MarginB
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

            ' Caption-column divider at 3 gs over the whole table height, rows 9 to 24.
            ChartX1 = MarginL + 3 * gs
            ChartY1 = MarginT + 9 * gs
            ChartY2 = ChartY1 + 15 * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

            ChartY1 = MarginT + 10 * gs
            ChartY2 = ChartY1 + 14 * gs
            ' Return-period dividers from row 10 to row 24, leaving the title row (9 to 10) as one
            ' cell, as in the coefficient table.
            For ItemIndex = 6 To 27 Step 3
                ChartX1 = MarginL + ItemIndex * gs
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            Next ItemIndex

            ' Line at row 10 that starts at 3 gs, so the "Tc (min)" caption occupies one merged
            ' cell across rows 9 to 11.
            ChartX1 = MarginL + 3 * gs
            ChartY1 = MarginT + 10 * gs
            ChartX2 = ChartX1 + 27 * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)

            ' Full-width line at row 11, above the first data row.
            ChartX1 = MarginL
            ChartY1 = MarginT + 11 * gs
            ChartX2 = ChartX1 + 30 * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            gridLines.Data = Windows.Media.Geometry.Parse(sData)
            root.Children.Add(gridLines)

            lbl = New Label
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 11
            lbl.Content = "Intensity Values" & " (" & UnitIn & "/hr)"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 9.5 * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 15 * gs - size.Width * 0.5)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 10
            lbl.Content = "Tc"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            ' "Tc" and "(min)" are stacked at rows 9.65 and 10.25 inside the merged caption cell.
            Canvas.SetTop(lbl, MarginT + 9.65 * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 1.5 * gs - size.Width * 0.5)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 10
            lbl.Content = "(min)"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 10.25 * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 1.5 * gs - size.Width * 0.5)
            root.Children.Add(lbl)

            'IDF return frequency
            For ItemIndex = 1 To IdfCount
                lbl = New Label
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 10
                lbl.Content = GetReturnPeriod(ItemIndex) & "-yr"
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                ' The return-period headers are repeated at row 10.5, between the lines at rows 10
                ' and 11.
                Canvas.SetTop(lbl, MarginT + 10.5 * gs - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 1.5 * gs + 3 * ItemIndex * gs - size.Width * 0.5)
                root.Children.Add(lbl)
            Next ItemIndex

            ' QIndex runs 0, 5, … 60. Row 0 is the correction-factor row; the other twelve rows
            ' list intensity at that many minutes.
            For QIndex = 0 To 60 Step 5
                lbl = New Label
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 10
                If QIndex = 0 Then
                    lbl.Content = "Cf"
                Else
                    ' Str keeps a leading space for non-negative numbers, so the caption reads "
                    ' 5" rather than "5".
                    lbl.Content = Str(QIndex)
                End If
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                ' Row centre = 11.5 + QIndex / 5. For QIndex 25 that is row 16.5, Y = 48 + 396 =
                ' 444; QIndex 60 lands on row 23.5, the last row above the frame bottom at 24.
                Canvas.SetTop(lbl, MarginT + (11.5 + QIndex / 5) * gs - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 1.5 * gs - size.Width * 0.5)
                root.Children.Add(lbl)

                For ItemIndex = 1 To IdfCount
                    lbl = New Label
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    If QIndex = 0 Then
                        ' The Cf row shows IdfScaleFactor for each return period with two
                        ' decimals.
                        lbl.Content = Format(IdfScaleFactor(ItemIndex), "0.00")
                    Else
                        ' Intensity is read at whole minute QIndex, the same function PlotIDF
                        ' samples, so the table and the chart agree at every 5-minute step.
                        ' GetFormat picks the format string from the value itself.
                        v = Intensity(ItemIndex, QIndex)
                        lbl.Content = Format(v, GetFormat(v))
                    End If
                    lbl.FontSize = 10
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + (11.5 + QIndex / 5) * gs - size.Height * 0.5)
                    Canvas.SetLeft(lbl, MarginL + 1.5 * gs + 3 * ItemIndex * gs - size.Width * 0.5)
                    root.Children.Add(lbl)
                Next

            Next QIndex

            lbl = New Label
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
            lbl.FontSize = 8
            ss = "Cf = Correction Factor applied to Rational Method runoff coefficient."
            lbl.Content = ss
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            ' Footnote for the Cf row, placed from the row-23 line and pushed down by 1.25 times
            ' its own measured height.
            Canvas.SetTop(lbl, MarginT + 23 * gs + size.Height * 1.25)
            Canvas.SetLeft(lbl, MarginL)
            root.Children.Add(lbl)

            'Define chart variables
            legend = New C1ChartLegend
            ' Fresh chart and legend instances replace the fields on every build, so PlotIDF never
            ' draws into a chart already placed on an earlier page.
            chart = New C1Chart
            ' Width = 816 − 48 − 48 − 12 = 708 and height = 1056 × 0.32 = 337.92; the left edge is
            ' inset 0.25 gs from the margin.
            chart.Width = root.Width - MarginR - MarginL - gs * 0.5
            chart.Height = root.Height * 0.32
            Canvas.SetLeft(chart, MarginL + 0.25 * gs)
            ' The bottom edge sits 0.5 gs above the bottom margin: top = 1056 − 337.92 − 48 − 12 =
            ' 658.08, inside the box drawn from 624 to 1008.
            Canvas.SetTop(chart, root.Height - chart.Height - MarginB - 0.5 * gs)
            ' PlotIDF must run after the new chart is assigned, because it draws on the chart
            ' field. The legend joins the chart after plotting, and the chart joins the canvas
            ' last.
            PlotIDF()
            chart.Children.Add(legend)
            root.Children.Add(chart)

            lbl = New Label
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 18
            lbl.Content = IDFChartTitle
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            ' Chart title, centred on 15 gs and vertically on row 25.25 (Y 654), just above the
            ' chart's top edge.
            Canvas.SetTop(lbl, MarginT + 25.25 * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 15 * gs - size.Width * 0.5)
            root.Children.Add(lbl)

            myPageContent = New PageContent
            ' PageContent takes the FixedPage through IAddChild. The page becomes part of MyReport
            ' only when the PageContent is added to Pages on the next line.
            CType(myPageContent, System.Windows.Markup.IAddChild).AddChild(myPage)
            MyReport.Pages.Add(myPageContent)

            ' Reached only when no exception was thrown, so PageNo counts pages actually added.
            PageNo += 1

        Catch ex As Exception
            ' Any failure shows the message and drops the partly built page. The method still
            ' returns normally, so the caller moves on to the next report.
            MsgBox(ex.Message)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Lays out one culvert page for the culvert selected by CulvNo, all inside a frame from row
    ''' 4.5 to row 40. It has a header and a two-column summary: barrel data on the left (captions
    ''' at 0.25 gs, values at 6 gs); embankment, discharge and tailwater on the right (18 gs and 24
    ''' gs). An optional calculation-sample table and the culvert image follow. y counts grid rows
    ''' down from MarginT and advances one row per item, so each later block's position depends on
    ''' the blocks before it.
    ''' </summary>
    Public Sub BuildCulvertReport()
        Dim myPage As FixedPage
        Dim pageSize As Size
        Dim size As Size
        Dim y As Single
        Dim lbl As Label
        Dim myPageContent As PageContent
        Dim root As Canvas
        Dim img As Image
        ' Both notes start empty. They are filled only for the Rational Method and for a channel
        ' tailwater; either one being non-empty adds a notes line to the calculation sample.
        Dim txtNote As String = ""
        Dim txtTailWaterNote As String = ""

        Try

            pageSize = New Size(816, 1056) 'letter size in pts; 816 = 8.5 in x 96 pts per in, 1056 = 11 in x 96 pts per in
            MyReport.DocumentPaginator.PageSize = pageSize
            myPage = New FixedPage
            myPage.Width = pageSize.Width
            myPage.Height = pageSize.Height
            root = New Canvas
            root.Width = MyReport.DocumentPaginator.PageSize.Width
            root.Height = MyReport.DocumentPaginator.PageSize.Height
            myPage.Children.Add(root)

            'Report title
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 24
            lbl.Content = "Culvert Report"
            Canvas.SetTop(lbl, MarginT)
            Canvas.SetLeft(lbl, MarginL - 0.25 * gs)
            root.Children.Add(lbl)

            'Project file name
            lbl = New Label
            lbl.FontSize = 10
            ' Shows the project file name when one is set, otherwise the project title.
            If CSTFilename <> "" Then
                lbl.Content = "Project filename: " & CSTFilename
            Else
                lbl.Content = " Project Name: " & ProjTitle
            End If
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT)
            Canvas.SetLeft(lbl, root.Width - MarginR - size.Width + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.FontSize = 10
            lbl.Content = "Culvert Studio " & AppVersion
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            ' Version on the left and date on the right share row 2 below the top margin, under
            ' the title.
            Canvas.SetTop(lbl, MarginT + 2 * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL - 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.FontSize = 10
            lbl.Content = DateString
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 2 * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, root.Width - MarginR - size.Width + 0.25 * gs)
            root.Children.Add(lbl)

            'Culvert names
            gridLines = New Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1

            sData = ""
            ChartX1 = MarginL
            ' Rule at row 1.5 across the full 30-gs width, under the report title.
            ChartY1 = MarginT + 1.5 * gs
            ChartX2 = ChartX1 + 30 * gs
            ChartY2 = ChartY1
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            gridLines.Data = Windows.Media.Geometry.Parse(sData)
            root.Children.Add(gridLines)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 18
            ' Culvert identifier on the left and "Culvert n" right-aligned on the same row. The
            ' right label ends exactly at the margin, without the 6-unit nudge the header labels
            ' use.
            lbl.Content = CulvId(CulvNo)
            Canvas.SetTop(lbl, MarginT + 3 * gs)
            Canvas.SetLeft(lbl, MarginL - 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 18
            lbl.Content = "Culvert " & CulvNo.ToString
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 3 * gs)
            Canvas.SetLeft(lbl, root.Width - MarginR - size.Width)
            root.Children.Add(lbl)

            gridLines = New Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1

            'top line
            sData = ""
            ChartX1 = MarginL
            ChartY1 = MarginT + 4.5 * gs
            ChartX2 = ChartX1 + 30 * gs
            ' Page frame from row 4.5 (Y 156) to row 40 (Y 48 + 960 = 1008 = 1056 − 48), so it
            ' ends exactly on the bottom margin.
            ChartY2 = MarginT + 40 * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            gridLines.Data = Windows.Media.Geometry.Parse(sData)
            root.Children.Add(gridLines)

            ' y starts at the frame top and each item adds one row, so the first heading is
            ' centred on row 5.5. Labels subtract half their height to centre on their row.
            y = 4.5
            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 14
            lbl.Content = "CULVERT"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Shape"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' GetCulvShape turns the stored shape code into display text; the same code drives the
            ' shape-specific rows below.
            lbl.Content = "= " & GetCulvShape(CuShape(CulvNo))
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Inlet Edge"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "= " & GetInletEdge(InlEdge(CulvNo))
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Material"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "= " & GetCulvMaterial(CulvMat(CulvNo))
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Manning's n"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' Shape codes 4 and 7 add the open-bottom n from settings, labelled Bottom. Code 6
            ' adds the same setting labelled Embedment. Other shapes show only the culvert's own
            ' n.
            Select Case CuShape(CulvNo)
                Case 4, 7
                    lbl.Content = "= " & Format(CulvertManningN(CulvNo), "0.000") & " (" & Format(My.Settings.nvOpenBottom, "0.000") & " Bottom)"
                Case 6
                    lbl.Content = "= " & Format(CulvertManningN(CulvNo), "0.000") & " (" & Format(My.Settings.nvOpenBottom, "0.000") & " Embedment)"
                Case Else
                    lbl.Content = "= " & Format(CulvertManningN(CulvNo), "0.000")
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' The caption depends on the shape: code 6 uses "Diameter", codes 4 and 7 use "Rise
            ' (Inside height)", and all others "Rise".
            Select Case CuShape(CulvNo)
                Case 4, 7
                    lbl.Content = "Rise (Inside height)"
                Case 6
                    lbl.Content = "Diameter"
                Case Else
                    lbl.Content = "Rise"
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' For shape 6 the diameter comes from PSpan; for other shapes the rise comes from
            ' PRise. Both are multiplied by InchesPerFt and rounded to a whole number by "##0".
            If CuShape(CulvNo) = 6 Then
                lbl.Content = "= " & Format(PSpan(CulvNo) * InchesPerFt, "##0") & " " & UnitIn
            Else
                lbl.Content = "= " & Format(PRise(CulvNo) * InchesPerFt, "##0") & " " & UnitIn
            End If
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            If CuShape(CulvNo) = 6 Then
                lbl.Content = "Embedment"
            Else
                lbl.Content = "Span"
            End If
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' For shape 6 this row is the embedment, PSpan − PRise, scaled the same way; for
            ' example, 4.0 − 3.5 gives 0.5 before scaling. Other shapes show PSpan as the span.
            If CuShape(CulvNo) = 6 Then
                lbl.Content = "= " & Format((PSpan(CulvNo) - PRise(CulvNo)) * InchesPerFt, "##0") & " " & UnitIn
            Else
                lbl.Content = "= " & Format(PSpan(CulvNo) * InchesPerFt, "##0") & " " & UnitIn
            End If
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Invert Elev. Down"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' UnitFormat and the unit strings come from shared settings, so the same code prints
            ' whichever unit system is active.
            lbl.Content = "= " & Format(InvD(CulvNo), UnitFormat) & " " & UnitFeet
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Length"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' FormatL chooses the format string from the length value itself.
            lbl.Content = "= " & Format(CulvLength(CulvNo), FormatL(CulvLength(CulvNo))) & " " & UnitFeet
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Slope"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "= " & Format(SLInv(CulvNo), "0.000") & " " & UnitSlope
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Invert Elev. Up"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "= " & Format(InvU(CulvNo), UnitFormat) & " " & UnitFeet
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "No. Barrels"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "= " & Format(BarrelCount(CulvNo), "0")
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Plan Skew Angle"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "= " & Format(SkewAng(CulvNo), "#0") & " degrees"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            ' The right column restarts at row 5.5 so its headings line up with the left column.
            ' It ends at row 17.5, the same row as the last left-column item.
            y = 4.5
            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 14
            lbl.Content = "EMBANKMENT"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Top Width"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "= " & Format(TopWidth(CulvNo), UnitFormat) & " " & UnitFeet
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Top Elevation"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' With a roadway-profile top there is no single elevation or crest length, so text
            ' replaces both numbers.
            If TopType(CulvNo) = CuTop.Profile Then
                lbl.Content = "= Roadway Profile"
            Else
                lbl.Content = "= " & Format(TopElev(CulvNo), UnitFormat) & " " & UnitFeet
            End If
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Crest Length"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            If TopType(CulvNo) = CuTop.Profile Then
                lbl.Content = "= Varied"
            Else
                lbl.Content = "= " & Format(CrestLength(CulvNo), UnitFormat) & " " & UnitFeet
            End If
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            ' A two-row step leaves a blank row between the embankment and discharge groups; the
            ' same step comes before TAILWATER.
            y = y + 2
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 14
            lbl.Content = "DISCHARGE"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Method"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' Method 0 shows Qmin, Qmax and the increment. Method 2 shows the Rational Method
            ' inputs and also records the IDF file name for the notes. Method 1 fills no further
            ' rows.
            Select Case CuQMethod(CulvNo)
                Case 0
                    lbl.Content = "= Qmin to Qmax"
                Case 1
                    lbl.Content = "= User-defined"
                Case 2
                    lbl.Content = "= Rational Method"
                    txtNote = "IDF Curves = " & IdfFilename
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' For method 1, or any code other than 0 and 2, no case matches. The caption and value
            ' labels of the next three rows stay empty but still take up their rows.
            Select Case CuQMethod(CulvNo)
                Case 0
                    lbl.Content = "Q Min"
                Case 2
                    lbl.Content = "Drainage Area"
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            Select Case CuQMethod(CulvNo)
                Case 0
                    lbl.Content = "= " & Format(QMin(CulvNo), UnitFormat) & " " & UnitQ
                Case 2
                    lbl.Content = "= " & Format(DAreaCu(CulvNo), UnitFormat) & " " & UnitAcre
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            Select Case CuQMethod(CulvNo)
                Case 0
                    lbl.Content = "Q Max"
                Case 2
                    lbl.Content = "Runoff Coefficient"
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            Select Case CuQMethod(CulvNo)
                Case 0
                    lbl.Content = "= " & Format(QMax(CulvNo), UnitFormat) & " " & UnitQ
                Case 2
                    lbl.Content = "= " & Format(CulvertRunoffCoefficient(CulvNo), "0.00")
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            Select Case CuQMethod(CulvNo)
                Case 0
                    lbl.Content = "Q Increment"
                Case 2
                    lbl.Content = "Time of Concentration"
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            Select Case CuQMethod(CulvNo)
                Case 0
                    lbl.Content = "= " & Format(QIncr(CulvNo), UnitFormat) & " " & UnitQ
                Case 2
                    lbl.Content = "= " & Format(CulvertTimeOfConcentration(CulvNo), "0.##") & " min"
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            y = y + 2
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 14
            lbl.Content = "TAILWATER"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14

            ' For a channel tailwater, the caption changes and a note is built from the channel's
            ' velocity and tailwater elevation at the current flow.
            If StartHG(CulvNo).StartsWith("Channel") Then
                lbl.Content = "Tailwater Condition"

                ' Finds the table row whose flow equals ChannelFlow exactly; ItemIndex keeps that
                ' row for the note below.
                For ItemIndex = 1 To NPoints(CulvNo)
                    If FlowTable(CulvNo, ItemIndex) = ChannelFlow(CulvNo) Then Exit For
                Next
                txtTailWaterNote = "Tailwater = " & StartHG(CulvNo)

                ' The channel number comes from the last two characters of StartHG via Val:
                ' "Channel 3" gives " 3", which is 3, and "Channel 12" gives 12.
                ZCoord = CInt(Val(Right(StartHG(CulvNo), 2)))
                If ChannelId(ZCoord) <> "" Then
                    txtTailWaterNote += ", Id = " & ChannelId(ZCoord)
                End If

                ' Velocity and tailwater elevation are read from the tables at the row found by
                ' the search above.
                txtTailWaterNote += ", Velocity = " & Format(CulvertChannelVelocityTable(CulvNo, ItemIndex), UnitFormat) & " " & UnitVel & ", Tailwater Elev. = " & Format(HglDownDepthTable(CulvNo, ItemIndex), UnitFormat) & " " & UnitFeet
            Else
                lbl.Content = "Tailwater Elevation"
            End If
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' A known elevation prints its number; any other start condition prints the condition
            ' text itself.
            If StartHG(CulvNo) = "Known Elevation" Then
                lbl.Content = "= " & Format(KnownElev(CulvNo), UnitFormat) & " " & UnitFeet
            Else
                lbl.Content = "= " & StartHG(CulvNo)
            End If
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            y = y + 1
            gridLines = New Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1
            sData = ""
            ChartX1 = MarginL
            ChartY1 = MarginT + 4.5 * gs
            ChartX2 = ChartX1 + 30 * gs
            ' ChartY1 is overwritten here, so the rule is drawn at row y = 18.5, one row below the
            ' last item of both columns.
            ChartY1 = MarginT + y * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            gridLines.Data = Windows.Media.Geometry.Parse(sData)
            root.Children.Add(gridLines)

            'Show Calculation Details
            If CuCurrentCalc(CulvNo) Then
                ' The sample table appears only when CuCurrentCalc is set for this culvert. It has
                ' four one-row bands: group headers, column titles, units and values.
                y = y + 1
                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 14
                lbl.Content = "CALCULATION SAMPLE"
                ' For the Rational Method, the title names the return period whose rational flow
                ' equals ChannelFlow exactly. With no exact match, the title stays plain.
                If CuQMethod(CulvNo) = 2 Then
                    For QIndex = 1 To IdfCount
                        If ChannelFlow(CulvNo) = CulvertRationalFlowTable(CulvNo, QIndex) Then
                            lbl.Content = lbl.Content & ", " & GetReturnPeriod(QIndex) & " - Year Event"
                            Exit For
                        End If
                    Next QIndex
                End If
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
                root.Children.Add(lbl)

                gridLines = New Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1

                sData = ""
                ChartX1 = MarginL
                ChartY1 = MarginT + 4.5 * gs
                ChartX2 = ChartX1 + 30 * gs
                ' Five full-width lines at rows 20.5, 21.5, 22.5, 23.5 and 24.5 bound the four
                ' table rows; y enters at 19.5.
                For ItemIndex = 1 To 5
                    y = y + 1
                    ChartY1 = MarginT + y * gs
                    sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
                Next ItemIndex

                ' Group-header dividers in the first band only, from y − 4 to y − 3. One sits at 9
                ' gs after the three discharge columns, another at 15 gs after the two velocity
                ' columns.
                ChartX1 = MarginL + 9 * gs
                ChartY1 = MarginT + (y - 4) * gs
                ChartX2 = ChartX1
                ChartY2 = ChartY1 + 1 * gs
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                ChartX1 = MarginL + 15 * gs
                ChartX2 = ChartX1
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)

                ' The default table splits its last five columns into Depth (15 to 21 gs) and HGL
                ' (21 to 30 gs) groups, so it needs a third divider at 21 gs. The scour and apron
                ' tables have one group from 15 to 30 gs.
                If Not Report.ScourReport And Not Report.ApronReport Then
                    ChartX1 = MarginL + 21 * gs
                    ChartX2 = ChartX1
                    sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                End If

                ' Column dividers at 3, 6, … 27 gs through the lower three bands, giving ten 3-gs
                ' columns that match the xh centres.
                For ItemIndex = 1 To 9
                    ChartX1 = MarginL + (ItemIndex * 3) * gs
                    ChartY1 = MarginT + (y - 3) * gs
                    ChartX2 = ChartX1
                    ChartY2 = ChartY1 + 3 * gs
                    sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                Next ItemIndex
                gridLines.Data = Windows.Media.Geometry.Parse(sData)
                root.Children.Add(gridLines)
                ' Steps back four rows to the group-header band. Labels in this table are placed
                ' with their top on the row line rather than centred.
                y = y - 4

                'Tailwater section
                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 12
                lbl.Content = "Discharge"
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + y * gs)
                ' "Discharge" is centred on 4.5 gs, the middle of its 0-to-9 gs group; "Velocity"
                ' on 12 gs, the middle of 9 to 15.
                Canvas.SetLeft(lbl, MarginL + 4.5 * gs - size.Width * 0.5)
                root.Children.Add(lbl)

                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 12
                lbl.Content = "Velocity"
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + y * gs)
                Canvas.SetLeft(lbl, MarginL + 9 * gs + 3 * gs - size.Width * 0.5)
                root.Children.Add(lbl)

                ' When both report flags are set, the If/ElseIf order makes the scour table win
                ' over the apron table.
                If Report.ScourReport Then
                    lbl = New Label
                    lbl.Foreground = Brushes.Black
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    lbl.FontSize = 12
                    lbl.Content = "Scour Geometry"
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + y * gs)
                    Canvas.SetLeft(lbl, MarginL + 22.5 * gs - size.Width * 0.5)
                    root.Children.Add(lbl)

                    y = y + 1
                    ' xh holds the column centres in gs, 1.5 + 3k for k = 0 to 9. The title, unit
                    ' and value arrays are indexed by the same ItemIndex, so each must keep ten
                    ' entries in this column order.
                    Dim xh() As Single = {1.5, 4.5, 7.5, 10.5, 13.5, 16.5, 19.5, 22.5, 25.5, 28.5}
                    Dim title() As String = {"Total", "Culvert", "Over Top", "Down", "Up", "Depth", "Width", "Length", "Volume", "Location"}
                    For ItemIndex = 0 To UBound(xh)
                        lbl = New Label
                        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = title(ItemIndex)
                        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + y * gs)
                        Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                        root.Children.Add(lbl)
                    Next ItemIndex
                    y = y + 1
                    Dim uu() As String = {"(" & UnitQ & ")", "(" & UnitQ & ")", "(" & UnitQ & ")",
                                    "(" & UnitVel & ")", "(" & UnitVel & ")",
                                    "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitVol & ")", "(" & UnitFeet & ")"}
                    For ItemIndex = 0 To UBound(xh)
                        lbl = New Label
                        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = uu(ItemIndex)
                        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + y * gs)
                        Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                        root.Children.Add(lbl)
                    Next ItemIndex

                    y = y + 1
                    ' Culvert flow is the total minus the overtopping flow; for example, 120 total
                    ' with 20 over the top gives 100 through the barrels.
                    Dim aa() As String = {Format(ChannelFlow(CulvNo), UnitFormat),
                                    Format(ChannelFlow(CulvNo) - QTop(CulvNo), UnitFormat), Format(QTop(CulvNo), UnitFormat),
                                    Format(VelocityDown(CulvNo), UnitFormat), Format(VelocityUp(CulvNo), UnitFormat),
                                    Format(ScourDepth(CulvNo), UnitFormat), Format(ScourWidth(CulvNo), UnitFormat), Format(ScourLength(CulvNo), UnitFormat),
                                    Format(ScourVol(CulvNo), FormatL(ScourVol(CulvNo))), Format(ScourLoc(CulvNo), UnitFormat)}
                    For ItemIndex = 0 To UBound(xh)
                        lbl = New Label
                        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = aa(ItemIndex)
                        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + y * gs)
                        Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                        root.Children.Add(lbl)
                    Next ItemIndex

                ElseIf Report.ApronReport Then
                    lbl = New Label
                    lbl.Foreground = Brushes.Black
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    lbl.FontSize = 12
                    lbl.Content = "Riprap Apron Design"
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + y * gs)
                    Canvas.SetLeft(lbl, MarginL + 22.5 * gs - size.Width * 0.5)
                    root.Children.Add(lbl)

                    y = y + 1
                    Dim xh() As Single = {1.5, 4.5, 7.5, 10.5, 13.5, 16.5, 19.5, 22.5, 25.5, 28.5}
                    Dim title() As String = {"Total", "Culvert", "Over Top", "Down", "Up", "Length", "Width", "Depth", "D50", "Velocity"}
                    For ItemIndex = 0 To UBound(xh)
                        lbl = New Label
                        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = title(ItemIndex)
                        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + y * gs)
                        Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                        root.Children.Add(lbl)
                    Next ItemIndex
                    y = y + 1
                    Dim uu() As String = {"(" & UnitQ & ")", "(" & UnitQ & ")", "(" & UnitQ & ")",
                                    "(" & UnitVel & ")", "(" & UnitVel & ")",
                                    "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitIn & ")", "(" & UnitVel & ")"}
                    For ItemIndex = 0 To UBound(xh)
                        lbl = New Label
                        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = uu(ItemIndex)
                        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + y * gs)
                        Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                        root.Children.Add(lbl)
                    Next ItemIndex

                    y = y + 1
                    ' D50 is rounded to a whole number and its unit is UnitIn, while the other
                    ' apron dimensions use UnitFeet.
                    Dim aa() As String = {Format(ChannelFlow(CulvNo), UnitFormat),
                                    Format(ChannelFlow(CulvNo) - QTop(CulvNo), UnitFormat), Format(QTop(CulvNo), UnitFormat),
                                    Format(VelocityDown(CulvNo), UnitFormat), Format(VelocityUp(CulvNo), UnitFormat),
                                    Format(ScourApronL(CulvNo), UnitFormat), Format(ScourApronW(CulvNo), UnitFormat), Format(ScourApronD(CulvNo), UnitFormat),
                                    Format(ScourApronD50(CulvNo), "0"), Format(ScourApronVel(CulvNo), UnitFormat)}
                    For ItemIndex = 0 To UBound(xh)
                        lbl = New Label
                        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = aa(ItemIndex)
                        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + y * gs)
                        Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                        root.Children.Add(lbl)
                    Next ItemIndex
                Else

                    ' Without scour or apron, the third section shows flow depths and hydraulic
                    ' grade lines.
                    lbl = New Label
                    lbl.Foreground = Brushes.Black
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    lbl.FontSize = 12
                    lbl.Content = "Depth"
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + y * gs)
                    Canvas.SetLeft(lbl, MarginL + 15 * gs + 3 * gs - size.Width * 0.5)
                    root.Children.Add(lbl)

                    lbl = New Label
                    lbl.Foreground = Brushes.Black
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    lbl.FontSize = 12
                    ' Headwater ratio = (HglJunction − InvU) / PRise; for example, (105.0 − 100.0)
                    ' / 4.0 = 1.25, formatted with UnitFormat. PRise must be non-zero for a finite
                    ' ratio.
                    Dim HwD As String = Format((HglJunction(CulvNo) - InvU(CulvNo)) / PRise(CulvNo), UnitFormat)
                    lbl.Content = "HGL @ Hw/D = " & HwD
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + y * gs)
                    Canvas.SetLeft(lbl, MarginL + 21 * gs + 4.5 * gs - size.Width * 0.5)
                    root.Children.Add(lbl)

                    y = y + 1
                    Dim xh() As Single = {1.5, 4.5, 7.5, 10.5, 13.5, 16.5, 19.5, 22.5, 25.5, 28.5}
                    Dim title() As String = {"Total", "Culvert", "Over Top", "Down", "Up", "Down", "Up", "Down", "Up", "Hw"}
                    For ItemIndex = 0 To UBound(xh)
                        lbl = New Label
                        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = title(ItemIndex)
                        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + y * gs)
                        Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                        root.Children.Add(lbl)
                    Next ItemIndex
                    y = y + 1
                    Dim uu() As String = {"(" & UnitQ & ")", "(" & UnitQ & ")", "(" & UnitQ & ")",
                                    "(" & UnitVel & ")", "(" & UnitVel & ")",
                                    "(" & UnitIn & ")", "(" & UnitIn & ")",
                                    "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")"}
                    For ItemIndex = 0 To UBound(xh)
                        lbl = New Label
                        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = uu(ItemIndex)
                        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + y * gs)
                        Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                        root.Children.Add(lbl)
                    Next ItemIndex

                    y = y + 1
                    ' Depths are multiplied by InchesPerFt for the two inch columns. The Hw column
                    ' repeats HglJunction, the same value used in the ratio above.
                    Dim aa() As String = {Format(ChannelFlow(CulvNo), UnitFormat),
                                    Format(ChannelFlow(CulvNo) - QTop(CulvNo), UnitFormat), Format(QTop(CulvNo), UnitFormat),
                                    Format(VelocityDown(CulvNo), UnitFormat), Format(VelocityUp(CulvNo), UnitFormat),
                                    Format(DepthDown(CulvNo) * InchesPerFt, InchmmFormat), Format(DepthUp(CulvNo) * InchesPerFt, InchmmFormat),
                                    Format(HglDown(CulvNo), UnitFormat), Format(HglUp(CulvNo), UnitFormat), Format(HglJunction(CulvNo), UnitFormat)}
                    For ItemIndex = 0 To UBound(xh)
                        lbl = New Label
                        lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        lbl.FontSize = 12
                        lbl.Content = aa(ItemIndex)
                        lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        size = lbl.DesiredSize
                        Canvas.SetTop(lbl, MarginT + y * gs)
                        Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                        root.Children.Add(lbl)
                    Next ItemIndex
                End If

                ' The notes row appears when either note is set. If both are set, "; " joins them,
                ' with the IDF file note first.
                If txtNote <> "" Or txtTailWaterNote <> "" Then
                    y = y + 1
                    If txtNote <> "" AndAlso txtTailWaterNote <> "" Then txtTailWaterNote = "; " & txtTailWaterNote

                    lbl = New Label
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                    lbl.FontSize = 8
                    lbl.Content = "Notes:" & txtNote & txtTailWaterNote
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + y * gs + size.Height * 0.15)
                    Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
                    root.Children.Add(lbl)
                End If

                'finish box
                y = y + 1
                ' Closing line of the sample table. It falls at row 24.5 without notes and 25.5
                ' with them.
                gridLines = New Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                ChartX1 = MarginL
                ChartY1 = MarginT + y * gs
                ChartX2 = ChartX1 + 30 * gs
                ChartY1 = MarginT + y * gs
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
                gridLines.Data = Windows.Media.Geometry.Parse(sData)
                root.Children.Add(gridLines)
            End If

            'culvert image
            y += 1
            ' The image starts one row below the last block and is stretched to 29.5 gs wide and
            ' at most 15 gs high.
            img = New Image
            ChartY1 = MarginT + y * gs
            ChartY2 = MarginT + 40 * gs
            img.Stretch = Stretch.Fill
            img.Width = 29.5 * gs
            img.Height = 15 * gs
            ' The height is clamped to stay 4 units above the frame bottom at row 40. With the
            ' sample and notes, y = 26.5: top = 684, room = 1008 − 684 − 4 = 320 < 360, so the
            ' image shrinks to 320. Without the sample, y = 19.5 and 360 fits.
            If img.Height > ChartY2 - ChartY1 - 4 Then img.Height = ChartY2 - ChartY1 - 4
            ' Takes the Source of the CulvertImage element, so the page shows whatever that
            ' element currently displays.
            img.Source = CulvertImage.Source
            Canvas.SetTop(img, MarginT + y * gs)
            Canvas.SetLeft(img, MarginL + 0.2 * gs)
            root.Children.Add(img)

            ' Unregistered installs get the watermark. It is added last, so it paints over
            ' everything else on the page.
            If Not My.Settings.IsReg Then
                AddWatermark(root)

            End If

            ' Same append sequence as the IDF report; PageNo advances only when the whole page was
            ' built.
            myPageContent = New PageContent
            CType(myPageContent, System.Windows.Markup.IAddChild).AddChild(myPage)
            MyReport.Pages.Add(myPageContent)
            PageNo += 1

        Catch ex As Exception
            ' On any exception the message is shown and no page is added for this culvert.
            MsgBox(ex.Message)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Lays out one channel page for ChannelNumber with the same header and frame as the culvert
    ''' page. Section geometry is on the left, discharge inputs on the right, then an optional
    ''' one-row calculation sample and the channel image. Unlike the culvert page, the separator
    ''' under the summary is fixed at row 15 rather than following y.
    ''' </summary>
    Public Sub BuildChannelReport()
        Dim myPage As FixedPage
        Dim pageSize As Size
        Dim size As Size
        Dim y As Single
        Dim lbl As Label
        Dim myPageContent As PageContent
        Dim root As Canvas
        Dim txt7 As String
        Dim img As Image

        Try
            pageSize = New Size(816, 1056) 'letter size in pts; 816 = 8.5 in x 96 pts per in, 1056 = 11 in x 96 pts per in
            MyReport.DocumentPaginator.PageSize = pageSize
            myPage = New FixedPage
            myPage.Width = pageSize.Width
            myPage.Height = pageSize.Height
            root = New Canvas
            root.Width = MyReport.DocumentPaginator.PageSize.Width
            root.Height = MyReport.DocumentPaginator.PageSize.Height
            myPage.Children.Add(root)

            ' txt7 holds the optional IDF-file note and is set only for the Rational Method.
            txt7 = ""

            'Report title
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 24
            lbl.Content = "Channel Report"
            Canvas.SetTop(lbl, MarginT)
            Canvas.SetLeft(lbl, MarginL - 0.25 * gs)
            root.Children.Add(lbl)

            'Project file name
            lbl = New Label
            lbl.FontSize = 10

            If CSTFilename <> "" Then
                lbl.Content = "Project filename: " & CSTFilename
            Else
                lbl.Content = " Project Name: " & ProjTitle
            End If
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT)
            Canvas.SetLeft(lbl, root.Width - MarginR - size.Width + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label

            lbl.FontSize = 10
            lbl.Content = "Culvert Studio " & AppVersion
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 2 * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL - 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label

            lbl.FontSize = 10
            lbl.Content = DateString
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 2 * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, root.Width - MarginR - size.Width + 0.25 * gs)
            root.Children.Add(lbl)

            'Channel names
            gridLines = New Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1

            sData = ""
            ChartX1 = MarginL
            ChartY1 = MarginT + 1.5 * gs
            ChartX2 = ChartX1 + 30 * gs
            ChartY2 = ChartY1
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            gridLines.Data = Windows.Media.Geometry.Parse(sData)
            root.Children.Add(gridLines)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 18
            lbl.Content = ChannelId(ChannelNumber)
            Canvas.SetTop(lbl, MarginT + 3 * gs)
            Canvas.SetLeft(lbl, MarginL - 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 18
            lbl.Content = "Channel " & ChannelNumber.ToString
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + 3 * gs)
            Canvas.SetLeft(lbl, root.Width - MarginR - size.Width)
            root.Children.Add(lbl)

            gridLines = New Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1

            'top line
            sData = ""
            ChartX1 = MarginL
            ChartY1 = MarginT + 4.5 * gs
            ChartX2 = ChartX1 + 30 * gs
            ChartY2 = MarginT + 40 * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)

            gridLines.Data = Windows.Media.Geometry.Parse(sData)
            root.Children.Add(gridLines)

            y = 4.5
            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 14
            ' Section type codes 0 to 3 choose the heading; any other code leaves the heading
            ' empty.
            Select Case ChType(ChannelNumber)
                Case 0
                    lbl.Content = "RECTANGULAR"
                Case 1
                    lbl.Content = "TRAPEZOIDAL"
                Case 2
                    lbl.Content = "TRIANGULAR"
                Case 3
                    lbl.Content = "USER-DEFINED"
            End Select

            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            ' User-defined sections (type 3) skip bottom width and both side slopes, so the rows
            ' that follow move up three rows.
            If Not ChType(ChannelNumber) = 3 Then
                y = y + 1
                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 14
                lbl.Content = "Bottom Width"
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
                root.Children.Add(lbl)

                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 14
                lbl.Content = "= " & Format(ChBWidth(ChannelNumber), UnitFormat) & " (" & UnitFeet & ")"
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 6 * gs)
                root.Children.Add(lbl)

                y = y + 1
                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 14
                lbl.Content = "Side Slope Left, z:1"
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
                root.Children.Add(lbl)

                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 14
                lbl.Content = "= " & Format(SideSlopeL(ChannelNumber), UnitFormat)
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 6 * gs)
                root.Children.Add(lbl)

                y = y + 1
                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 14
                lbl.Content = "Side Slope Right, z:1"
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
                root.Children.Add(lbl)

                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl.FontSize = 14
                lbl.Content = "= " & Format(SideSlopeR(ChannelNumber), UnitFormat)
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 6 * gs)
                root.Children.Add(lbl)
            End If

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Total Depth"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "= " & Format(ChDepthDia(ChannelNumber), UnitFormat) & " (" & UnitFeet & ")"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Invert Elevation"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "= " & Format(ChInvEl(ChannelNumber), UnitFormat) & " (" & UnitFeet & ")"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Channel Slope"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' The stored slope is divided by 100 before display, so a stored 0.5 prints as 0.005.
            lbl.Content = "= " & Format(ChSlinv(ChannelNumber) / 100, "0.000") & " (" & UnitSlope & ")"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Manning's n"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' A single n is shown only when it is positive and the section is not user-defined;
            ' otherwise "Composite" is shown. Both conditions are always evaluated, because And
            ' does not short-circuit.
            If ChannelManningN(ChannelNumber) > 0 And Not (ChType(ChannelNumber) = 3) Then
                lbl.Content = "= " & Format(ChannelManningN(ChannelNumber), "0.000")
            Else
                lbl.Content = "= Composite"
            End If
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 6 * gs)
            root.Children.Add(lbl)

            ' The right column restarts at row 5.5; its last item lands on row 9.5.
            y = 4.5
            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            lbl.FontSize = 14
            lbl.Content = "DISCHARGE"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            lbl.Content = "Method"
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            ' Method codes 0 to 4, where code 4 also sets the IDF note. Codes 1 to 3 fill fewer
            ' rows and code 3 fills none; blank rows still keep their space.
            Select Case ChMethod(ChannelNumber)
                Case 0
                    lbl.Content = "= Q vs Depth"
                Case 1
                    lbl.Content = "= Known Q"
                Case 2
                    lbl.Content = "= Known Depth"
                Case 3
                    lbl.Content = "= User-defined"
                Case 4
                    lbl.Content = "= Rational Method"
                    txt7 = "IDF Curves = " & IdfFilename
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            Select Case ChMethod(ChannelNumber)
                Case 0
                    lbl.Content = "Q Min"
                Case 1
                    lbl.Content = "Known Q"
                Case 2
                    lbl.Content = "known Depth"
                Case 3
                    lbl.Content = ""
                Case 4
                    lbl.Content = "Drainage Area"
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            Select Case ChMethod(ChannelNumber)
                Case 0
                    lbl.Content = "= " & Format(ChQMin(ChannelNumber), UnitFormat) & " " & UnitQ
                Case 1
                    lbl.Content = "= " & Format(ChQMax(ChannelNumber), UnitFormat) & " " & UnitQ
                Case 2
                    lbl.Content = "= " & Format(ChKnownD(ChannelNumber), UnitFormat) & " " & UnitFeet
                Case 3
                    lbl.Content = ""
                Case 4
                    lbl.Content = "= " & Format(DAreaCh(ChannelNumber), UnitFormat) & " " & UnitAcre
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            Select Case ChMethod(ChannelNumber)
                Case 0
                    lbl.Content = "Q Max"
                Case 1
                    lbl.Content = ""
                Case 2
                    lbl.Content = ""
                Case 3
                    lbl.Content = ""
                Case 4
                    lbl.Content = "Runoff Coefficient"
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            Select Case ChMethod(ChannelNumber)
                Case 0
                    lbl.Content = "= " & Format(ChQMax(ChannelNumber), UnitFormat) & " " & UnitQ
                Case 1
                    lbl.Content = ""
                Case 2
                    lbl.Content = ""
                Case 3
                    lbl.Content = ""
                Case 4
                    lbl.Content = "= " & Format(ChannelRunoffCoefficient(ChannelNumber), "0.00")
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            y = y + 1
            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            Select Case ChMethod(ChannelNumber)
                Case 0
                    lbl.Content = "Increments"
                Case 1
                    lbl.Content = ""
                Case 2
                    lbl.Content = ""
                Case 3
                    lbl.Content = ""
                Case 4
                    lbl.Content = "Time of Concentration"
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 18 * gs)
            root.Children.Add(lbl)

            lbl = New Label
            lbl.Foreground = Brushes.Black
            lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl.FontSize = 14
            Select Case ChMethod(ChannelNumber)
                Case 0
                    lbl.Content = "= " & Format(ChQIncr(ChannelNumber), "0")
                Case 1
                    lbl.Content = ""
                Case 2
                    lbl.Content = ""
                Case 3
                    lbl.Content = ""
                Case 4
                    lbl.Content = "= " & Format(ChannelTimeOfConcentration(ChannelNumber), "0.##") & " min"
            End Select
            lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            size = lbl.DesiredSize
            Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
            Canvas.SetLeft(lbl, MarginL + 24 * gs)
            root.Children.Add(lbl)

            ' Fixed at row 15 (Y 408). The left column ends at row 12.5 at most, so the rule
            ' always sits below both columns.
            y = 15
            gridLines = New Shapes.Path
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1

            sData = ""
            ChartX1 = MarginL
            ChartY1 = MarginT + 4.5 * gs
            ChartX2 = ChartX1 + 30 * gs
            ChartY1 = MarginT + y * gs
            sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
            gridLines.Data = Windows.Media.Geometry.Parse(sData)
            root.Children.Add(gridLines)

            'Show Calculation Details
            If ChCurrentCalc(ChannelNumber) Then
                ' Sample table, shown only when ChCurrentCalc is set: a title centred on row 16,
                ' then three bands (titles, units, values) starting at row 17.
                y = y + 1
                lbl = New Label
                lbl.Foreground = Brushes.Black
                lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                lbl.FontSize = 14
                lbl.Content = "CALCULATION SAMPLE"
                If ChMethod(ChannelNumber) = 4 Then
                    For QIndex = 1 To IdfCount
                        ' For the Rational Method, the title names the return period whose
                        ' rational flow exactly equals the first entry of the flow table.
                        If ChannelFlowTable(ChannelNumber, 0) = ChannelRationalFlowTable(ChannelNumber, QIndex) Then
                            lbl.Content = lbl.Content & ", " & GetReturnPeriod(QIndex) & " - Year Event"
                            Exit For
                        End If
                    Next QIndex
                End If
                lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                size = lbl.DesiredSize
                Canvas.SetTop(lbl, MarginT + y * gs - size.Height * 0.5)
                Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
                root.Children.Add(lbl)

                gridLines = New Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1

                sData = ""
                ChartX1 = MarginL
                ChartY1 = MarginT + 4.5 * gs
                ChartX2 = ChartX1 + 30 * gs
                ' Four lines at rows 17 to 20 bound the three bands; unlike the culvert table,
                ' there is no group-header band.
                For ItemIndex = 1 To 4
                    y = y + 1
                    ChartY1 = MarginT + y * gs
                    sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
                Next ItemIndex

                'vertical lines
                For ItemIndex = 1 To 9
                    ' Column dividers at 3, 6, … 27 gs, from row 17 to row 20.
                    ChartX1 = MarginL + (ItemIndex * 3) * gs
                    ChartY1 = MarginT + (y - 3) * gs
                    ChartX2 = ChartX1
                    ChartY2 = ChartY1 + 3 * gs
                    sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(ChartY2, CultureInfo.InvariantCulture)
                Next ItemIndex
                gridLines.Data = Windows.Media.Geometry.Parse(sData)
                root.Children.Add(gridLines)
                ' y goes back to row 17, the top of the title band.
                y = y - 3

                Dim xh() As Single = {1.5, 4.5, 7.5, 10.5, 13.5, 16.5, 19.5, 22.5, 25.5, 28.5}
                ' The title, unit and value arrays are indexed together with xh, so each must keep
                ' ten entries in the same column order.
                Dim title() As String = {"Flow", "Depth", "Area", "Velocity", "WP", "n-value", "Top Width", "Crit Depth", "HGL", "EGL"}
                For ItemIndex = 0 To UBound(xh)
                    lbl = New Label
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                    lbl.FontSize = 12
                    lbl.Content = title(ItemIndex)
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + y * gs)
                    Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                    root.Children.Add(lbl)
                Next ItemIndex


                ' The n column's unit cell reads "Composite" for user-defined sections and is
                ' blank otherwise.
                Dim nval As String
                If ChType(ChannelNumber) = 3 Then
                    nval = "Composite"
                Else
                    nval = ""
                End If
                y = y + 1
                Dim uu() As String = {"(" & UnitQ & ")", "(" & UnitFeet & ")", "(" & UnitArea & ")",
                                      "(" & UnitVel & ")", "(" & UnitFeet & ")", nval,
                                       "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")", "(" & UnitFeet & ")"}
                For ItemIndex = 0 To UBound(xh)
                    lbl = New Label
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    lbl.FontSize = 12
                    lbl.Content = uu(ItemIndex)
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + y * gs)
                    Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                    root.Children.Add(lbl)
                Next ItemIndex

                y = y + 1
                Dim nvc As Single

                ' For user-defined sections, the first composite n from the table replaces the
                ' single n value.
                If ChType(ChannelNumber) = 3 Then
                    nvc = ChannelCompositeNTable(ChannelNumber, 0)
                Else
                    nvc = ChannelManningN(ChannelNumber)
                End If

                ' Every value comes from index 0 of the per-channel tables. HGL and EGL add the
                ' invert elevation, so depth 2.0 at invert 100.0 gives an HGL of 102.0.
                Dim aa() As String = {Format(ChannelFlowTable(ChannelNumber, 0), UnitFormat),
                                Format(ChDepth(ChannelNumber, 0), UnitFormat), Format(ChArea(ChannelNumber, 0), UnitFormat),
                                Format(ChannelVelocityTable(ChannelNumber, 0), UnitFormat), Format(ChannelWettedPerimeterTable(ChannelNumber, 0), UnitFormat),
                                Format(nvc, "0.000"),
                                 Format(ChTopWid(ChannelNumber, 0), UnitFormat),
                                 Format(ChannelCriticalDepthTable(ChannelNumber, 0), UnitFormat),
                                 Format(ChDepth(ChannelNumber, 0) + ChInvEl(ChannelNumber), UnitFormat),
                                 Format(ChannelEglTable(ChannelNumber, 0) + ChInvEl(ChannelNumber), UnitFormat)}

                For ItemIndex = 0 To UBound(xh)
                    lbl = New Label
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    lbl.FontSize = 12
                    lbl.Content = aa(ItemIndex)
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + y * gs)
                    Canvas.SetLeft(lbl, MarginL + xh(ItemIndex) * gs - size.Width * 0.5)
                    root.Children.Add(lbl)
                Next ItemIndex
                ' The note row appears only when txt7 was set by the Rational Method case.
                If txt7 <> "" Then
                    'Explanation note
                    y = y + 1
                    lbl = New Label
                    lbl.FontFamily = New System.Windows.Media.FontFamily("Arial Italic")
                    lbl.FontSize = 8
                    lbl.Content = "Notes:" & txt7
                    lbl.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    size = lbl.DesiredSize
                    Canvas.SetTop(lbl, MarginT + y * gs + size.Height * 0.15)
                    Canvas.SetLeft(lbl, MarginL + 0.25 * gs)
                    root.Children.Add(lbl)

                End If
                'finish box
                y = y + 1
                ' Closing line at row 20, or at row 21 when the note row was added.
                gridLines = New Shapes.Path
                gridLines.Stroke = Brushes.Black
                gridLines.StrokeThickness = 1
                sData = ""
                ChartX1 = MarginL
                ChartY1 = MarginT + y * gs
                ChartX2 = ChartX1 + 30 * gs
                ChartY1 = MarginT + y * gs
                sData = sData & " M " & Convert.ToString(ChartX1, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChartY1, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(ChartX2, CultureInfo.InvariantCulture)
                gridLines.Data = Windows.Media.Geometry.Parse(sData)
                root.Children.Add(gridLines)
            End If

            ' The image top is one row below the last block. y reaches 16 without the sample and
            ' 22 at most with it, so top ≤ 48 + 528 = 576. The room above the frame bottom is then
            ' at least 1008 − 576 − 4 = 428, more than the 360 height, so the clamp below never
            ' shrinks the image here.
            y = y + 1
            img = New Image
            ChartY1 = MarginT + y * gs
            ChartY2 = MarginT + 40 * gs
            img.Stretch = Stretch.Fill
            img.Width = 29.5 * gs
            img.Height = 15 * gs
            If img.Height > ChartY2 - ChartY1 - 4 Then img.Height = ChartY2 - ChartY1 - 4
            ' Takes the Source of the ChannelImage element.
            img.Source = ChannelImage.Source
            Canvas.SetTop(img, MarginT + y * gs)
            Canvas.SetLeft(img, MarginL + 0.2 * gs)
            root.Children.Add(img)

            ' Watermark only when the registration setting is off, added last so it paints over
            ' the rest of the page.
            If Not My.Settings.IsReg Then
                AddWatermark(root)

            End If

            myPageContent = New PageContent
            CType(myPageContent, System.Windows.Markup.IAddChild).AddChild(myPage)
            MyReport.Pages.Add(myPageContent)
            PageNo += 1

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Adds a large, semi-transparent diagonal label to the given canvas. It checks the
    ''' registration setting itself as well, so calling it on a registered install adds nothing.
    ''' </summary>
    Public Sub AddWatermark(canvas As Canvas)
        ' Build fading watermark message on the canvas
        If Not My.Settings.IsReg Then
            Dim watermark As New Label()
            watermark.Foreground = Brushes.Gray
            watermark.Opacity = 0.6
            watermark.FontFamily = New Windows.Media.FontFamily("Arial Bold")
            watermark.FontSize = 132
            watermark.Content = "TRIAL VERSION"
            watermark.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            ' The rotation turns about the label's top-left corner. At −52 degrees it turns
            ' counter-clockwise, so the text rises from lower left toward upper right.
            watermark.RenderTransform = New Media.RotateTransform(-52)
            ' The anchor is row 36 (Y 48 + 864 = 912), 1 gs left of the margin (X 24), near the
            ' bottom-left of the page, so the rotated text runs up across the page.
            System.Windows.Controls.Canvas.SetTop(watermark, MarginT + 36 * gs)
            System.Windows.Controls.Canvas.SetLeft(watermark, MarginL - 1 * gs)
            canvas.Children.Add(watermark)

        End If

    End Sub

  End Class
