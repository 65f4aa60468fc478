' Builds one printable drain-time page for a pond and appends it to the report's saved pages.
' BuildDrainTimeReport lays out a fixed-size page with header labels, a rule and a frame, then
' creates a fresh chart and legend. It makes the pond current so its discharge and drawdown are
' recomputed, calls PlotDrainTime to fill the chart, and then restores the previously current
' pond. PlotDrainTime plots stage against drain time, plus a step line for each of up to four
' FSpVol volumes that is positive and gives a positive stage. The chart is sized with width and
' height swapped and then rotated to lie sideways on the portrait page.
Imports System.Globalization
Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Shapes
Imports System.Windows.Xps
Imports System.Windows.Xps.Packaging
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports C1.WPF.C1Chart

Partial Public Class PondReportWindow
    Inherits Window

    ''' <summary>
    ''' Fills DTchart, so BuildDrainTimeReport must create the chart first. Reset(True) clears
    ''' series left by an earlier call, and BeginUpdate/EndUpdate batch the changes into one redraw.
    ''' </summary>
    Public Sub PlotDrainTime(ByRef PNo As Integer)
        Dim PointColor As New SolidColorBrush
        PointColor.Color = Colors.ForestGreen
        PointColor.Opacity = 0.85

        DTchart.Reset(True)
        DTchart.BeginUpdate()

        Dim N As Integer = 0
        Dim S As Integer = 0
        Dim XMax As Single
        Dim YData As Single()
        Dim XData As Single()

        ' S counts the points in 1..PondPts where both Ele and Acst are positive. Only the count
        ' is kept, not which points qualified.
        For X = 1 To PondPts
            If Ele(X, PNo) > 0 And Acst(X, PNo) > 0 Then
                S += 1
            End If
        Next X

        ' ReDim to S gives S+1 slots, indices 0..S. With 3 qualifying points, for example, the
        ' loop below copies entries 0 through 3.
        ReDim YData(S)
        ReDim XData(S)

        ' XMax holds the largest drain time copied. If it stays 0, the main series gets no data
        ' sources.
        XMax = 0
        For X = 0 To S
            XData(X) = DrawDnTm(X, PNo)
            YData(X) = Ele(X, PNo)
            If XData(X) > XMax Then XMax = XData(X)
        Next X

        Dim DTser As New XYDataSeries
        If XMax > 0 Then
            N += 1
            DTser.XValuesSource = XData
            DTser.ValuesSource = YData
            DTser.Label = "Stage vs. Drain Time"
            DTser.ConnectionStrokeThickness = 5
            DTser.ConnectionStroke = PointColor
            DTser.ConnectionFill = Brushes.Transparent
        End If

        ' FSpVol has four volume slots per pond, and each positive one adds its own series.
        For Y = 1 To 4
            If FSpVol(Y, PNo) > 0 Then
                Dim QH As Single = GetFSPStage(FSpVol(Y, PNo), PNo)
                ' Builds a three-point step at the volume's level. With QH = 2, Ele(0) = 100 and a
                ' drain time of 36 hrs, the points are (0,102), (36,102), (36,100): across at the
                ' top elevation, then down to the bottom.
                ReDim YData(2)
                ReDim XData(2)
                XData(0) = 0
                YData(0) = QH + Ele(0, PNo)
                XData(1) = GetDrainTime(QH, PNo)
                YData(1) = YData(0)
                XData(2) = XData(1)
                YData(2) = Ele(0, PNo)
                If FSpVol(Y, PNo) > 0 And QH > 0 Then
                    ' Y2 is a shared field and is overwritten here with the flow at the step's top
                    ' elevation, which is then used in the label.
                    Y2 = GetQatElev(YData(0))
                    Dim FDser As New XYDataSeries
                    FDser.XValuesSource = XData
                    FDser.ValuesSource = YData
                    ' Label reads description, volume ("#,###.#", e.g. 1,234.5), drain time to one
                    ' decimal, and max flow with its elevation. Trailing spaces pad the legend
                    ' entries.
                    FDser.Label = " " & FSpDescr(Y, PNo) & " = " & Format(FSpVol(Y, PNo), "#,###.#") & " " & UnitVol & " "
                    FDser.Label = FDser.Label & "@ " & Format(XData(1), "0.0") & " hrs, "
                    FDser.Label = FDser.Label & "Max Q = " & Format(Y2, UnitFormat) & " " & UnitQ & " @ " & Format(YData(0), UnitFormat) & " " & UnitFeet & "    "
                    FDser.ConnectionStrokeThickness = 3
                    ' Volume slots 1..4 take HGLColors entries 2, 4, 6 and 8.
                    FDser.ConnectionStroke = HGLColors(Y * 2)
                    FDser.ConnectionFill = Brushes.Transparent
                    DTchart.Data.Children.Add(FDser)
                End If
            End If
        Next Y

        ' The main series is added after the step lines and is added even when it received no
        ' data.
        DTchart.Data.Children.Add(DTser)

        DTchart.View.AxisX.AutoMin = False
        DTchart.View.AxisX.Min = 0
        DTchart.View.AxisX.AutoMax = True
        ' A lambda cannot capture the ByRef PNo, so a local copy is taken: each page's converter
        ' keeps its own pond.
        Dim reportPondNo As Integer = PNo

        ' Adds a second Y axis on the far side that is dependent on the elevation axis. Its
        ' converter subtracts the pond's base elevation, so an elevation of 102 over a base of 100
        ' reads as stage 2.
        Dim YAxis As New Axis
        YAxis.AxisType = AxisType.Y
        YAxis.AxisType = AxisType.Y
        YAxis.IsDependent = True
        YAxis.DependentAxisConverter = Function(x As Double) x - Ele(0, reportPondNo)
        YAxis.Position = AxisPosition.Far
        YAxis.Title = "Stage (" & UnitFeet & ")"
        DTchart.View.Axes.Add(YAxis)

        DTchart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        DTchart.View.AxisX.MinorGridStrokeThickness = 0.5
        DTchart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        DTchart.View.AxisX.MajorGridStrokeDashes = Nothing
        DTchart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        DTchart.View.AxisY.MajorGridStrokeDashes = Nothing

        DTchart.View.AxisX.MajorTickHeight = 6
        DTchart.View.AxisX.MinorTickHeight = 4
        DTchart.View.AxisY.MajorTickHeight = 6
        DTchart.View.AxisY.MinorTickHeight = 4


        DTchart.View.AxisX.Title = "Drain Time (Hrs)"
        DTchart.View.AxisY.Title = "Elev (" & UnitFeet & ")"

        ' Sets an optimization radius of 1 on the chart and draws the series as lines.
        LineAreaOptions.SetOptimizationRadius(DTchart, 1)
        DTchart.ChartType = ChartType.Line

        DTchart.EndUpdate()

    End Sub

    Public Sub BuildDrainTimeReport(PNo As Integer)

        ' 816 x 1056 device-independent units is 8.5 x 11 inches at 96 units per inch.
        Dim PageSize As New Size(816, 1056)

        Dim PName As String = ""
        Try

            MyReport.DocumentPaginator.PageSize = PageSize
            Dim reportPage = New FixedPage()
            reportPage.Width = PageSize.Width
            reportPage.Height = PageSize.Height

            Dim reportCanvas As New Canvas()
            reportCanvas.Width = MyReport.DocumentPaginator.PageSize.Width
            reportCanvas.Height = MyReport.DocumentPaginator.PageSize.Height
            reportPage.Children.Add(reportCanvas)

            Dim labelL As New Label()
            labelL.Foreground = Brushes.Black
            labelL.FontFamily = New FontFamily("Arial")
            labelL.FontSize = 24
            labelL.Content = "Pond Report"
            ' Header items are placed in _gridScale steps below MarginT: title and project name at
            ' 0, file name at 1, version and date at 2.
            Canvas.SetTop(labelL, MarginT)
            Canvas.SetLeft(labelL, MarginL - 0.25 * _gridScale)
            reportCanvas.Children.Add(labelL)

            If ProjTitle <> "" Then
                labelL = New Label()
                labelL.FontSize = 10
                labelL.Content = "Project Name: " & ProjTitle
                ' Measuring with unlimited space yields the label's natural width. The
                ' right-aligned items need it: left = canvas width - MarginR - width + a quarter
                ' grid.
                labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim sizeL = labelL.DesiredSize
                Canvas.SetTop(labelL, MarginT)
                Canvas.SetLeft(labelL, reportCanvas.Width - MarginR - sizeL.Width + 0.25 * _gridScale)
                reportCanvas.Children.Add(labelL)
            End If

            labelL = New Label()
            labelL.FontSize = 10
            labelL.Content = "VeldaTix " & AppVersion
            labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim sizeR = labelL.DesiredSize
            Canvas.SetTop(labelL, MarginT + 2 * _gridScale - sizeR.Height * 0.5)
            Canvas.SetLeft(labelL, MarginL - 0.25 * _gridScale)
            reportCanvas.Children.Add(labelL)

            If HysFilename <> "" Then
                labelL = New Label()
                labelL.FontSize = 10
                labelL.Content = "File: " & HysFilename
                labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sizeR = labelL.DesiredSize
                Canvas.SetTop(labelL, MarginT + 1 * _gridScale - sizeR.Height * 0.5)
                Canvas.SetLeft(labelL, reportCanvas.Width - MarginR - sizeR.Width + 0.25 * _gridScale)
                reportCanvas.Children.Add(labelL)
            End If

            labelL = New Label()
            labelL.FontSize = 10
            labelL.Content = DateString
            labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizeR = labelL.DesiredSize
            Canvas.SetTop(labelL, MarginT + 2 * _gridScale - sizeR.Height * 0.5)
            Canvas.SetLeft(labelL, reportCanvas.Width - MarginR - sizeR.Width + 0.25 * _gridScale)
            reportCanvas.Children.Add(labelL)

            gridLines = New Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1

            sData = ""
            ' Draws a horizontal rule 1.5 grid units below MarginT and 30 grid units long.
            ' Coordinates use invariant culture so Geometry.Parse always sees a period as the
            ' decimal separator.
            X1 = MarginL
            Y1 = MarginT + 1.5 * _gridScale
            X2 = X1 + 30 * _gridScale
            Y2 = Y1
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            reportCanvas.Children.Add(gridLines)

            labelL = New Label()
            labelL.Foreground = Brushes.Black
            labelL.FontFamily = New FontFamily("Arial Bold")
            labelL.FontSize = 18
            labelL.Content = Rv(PNo)
            Canvas.SetTop(labelL, MarginT + 3 * _gridScale)
            Canvas.SetLeft(labelL, MarginL - 0.25 * _gridScale)
            reportCanvas.Children.Add(labelL)

            Dim labelR = New Label()
            labelR.Foreground = Brushes.Black
            labelR.FontFamily = New FontFamily("Arial Bold")
            labelR.FontSize = 18
            ' The heading is "Extended Detention" when any of the four volume slots is positive,
            ' otherwise "Pond Drawdown".
            If FSpVol(1, PNo) > 0 Or FSpVol(2, PNo) > 0 Or FSpVol(3, PNo) > 0 Or FSpVol(4, PNo) > 0 Then
                labelR.Content = "Extended Detention"
            Else
                labelR.Content = "Pond Drawdown"
            End If
            labelR.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizeR = labelR.DesiredSize
            Canvas.SetTop(labelR, MarginT + 3 * _gridScale)
            Canvas.SetLeft(labelR, MarginL + 30 * _gridScale - sizeR.Width)
            reportCanvas.Children.Add(labelR)

            gridLines = New Path()
            gridLines.Stroke = Brushes.Black
            gridLines.StrokeThickness = 1

            sData = ""
            ' Closed frame 30 grid units wide, from 5 to 40 grid units below MarginT. The path
            ' traces right, down, left and back up to its start.
            X1 = MarginL
            Y1 = MarginT + 5 * _gridScale
            X2 = X1 + 30 * _gridScale
            Y2 = MarginT + 40 * _gridScale
            sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X2, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(X1, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            gridLines.Data = Geometry.Parse(sData)
            reportCanvas.Children.Add(gridLines)

            ' A new chart and legend are made for every page, so each page keeps its own chart
            ' objects. PlotDrainTime draws into whichever chart DTchart holds.
            DTlegend = New C1.WPF.C1Chart.C1ChartLegend()
            DTchart = New C1.WPF.C1Chart.C1Chart()

            DTlegend.HorizontalAlignment = HorizontalAlignment.Left
            DockPanel.SetDock(DTlegend, Dock.Bottom)
            DTlegend.Orientation = Orientation.Horizontal

            ' Height comes from the page's usable width and Width from its usable height. After
            ' the -90 degree rotation below, the chart fills the page lengthwise.
            DTchart.Height = reportCanvas.Width - MarginR - MarginL - 2 * _gridScale
            DTchart.Width = reportCanvas.Height - MarginT - MarginB - 6 * _gridScale
            Canvas.SetLeft(DTchart, reportCanvas.Width * 0.5 - DTchart.Width * 0.5 + _gridScale - 0.5 * _gridScale)
            Canvas.SetTop(DTchart, reportCanvas.Height * 0.5 - DTchart.Height * 0.5 + MarginT + 0.5 * _gridScale)


            ' Rno is switched to this pond to compute its discharge and drawdown, then restored
            ' and recomputed, so the previously current pond's results are left in place.
            ' PlotDrainTime runs before the restore: its Max Q labels read Dis through Rno.
            Dim TRNo As Integer = Rno

            Rno = PNo
            ComputeDischarge(Rno, 0)
            ComputeDrawDown(Rno)
            If MyOrigin = "PondWindow" And Tail(Rno) > 0 Then
                ComputeDischarge(Rno, Tail(Rno))
            End If

            PlotDrainTime(PNo)

            Rno = TRNo
            ComputeDischarge(Rno, 0)
            ComputeDrawDown(Rno)
            If MyOrigin = "PondWindow" And Tail(Rno) > 0 Then
                ComputeDischarge(Rno, Tail(Rno))
            End If

            ' The legend becomes a child of the chart, docked at the bottom as set above.
            DTchart.Children.Add(DTlegend)

            reportCanvas.Children.Add(DTchart)

            labelL = New Label()
            labelL.FontFamily = New FontFamily("Arial")
            labelL.FontSize = 18
            labelL.Content = Rv(PNo) & " - Drain Time"
            labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            sizeR = labelL.DesiredSize
            ' Because half the canvas height cancels, the top works out to MarginT + 4 grid + half
            ' the chart height + half the label width. The label's width becomes its vertical
            ' extent once it is rotated.
            Canvas.SetTop(labelL, MarginT + 4 * _gridScale + reportCanvas.Height * 0.5 - (reportCanvas.Height * 0.5 - DTchart.Height * 0.5) + sizeR.Width * 0.5)
            Canvas.SetLeft(labelL, reportCanvas.Width * 0.5 - DTchart.Width * 0.5 + _gridScale - sizeR.Height * 0.5)
            reportCanvas.Children.Add(labelL)

            ' Both rotations turn about each element's centre, so the centred positions set above
            ' still hold after turning.
            DTchart.RenderTransform = New RotateTransform(-90)
            DTchart.RenderTransformOrigin = New Point(0.5, 0.5)

            labelL.RenderTransform = New RotateTransform(-90)
            labelL.RenderTransformOrigin = New Point(0.5, 0.5)

            If Report.PageNos = True Then
                labelL = New Label()
                labelL.FontFamily = New FontFamily("Arial Bold")
                labelL.FontSize = 12
                ' PageNo is shown with its prefix and is advanced only after the page is saved.
                labelL.Content = Report.Prefix & Format(PageNo, "##0")
                labelL.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                sizeR = labelL.DesiredSize
                Canvas.SetTop(labelL, MarginT + 40.5 * _gridScale - sizeR.Height * 0.5)
                Canvas.SetLeft(labelL, MarginL + 15 * _gridScale - sizeR.Width * 0.5)
                reportCanvas.Children.Add(labelL)
            End If

            ' Adds a watermark to the page whenever the registration setting is False.
            If My.Settings.IsReg = False Then AddWatermark(reportCanvas)

            Dim newPageContent = New PageContent()
            ' The fixed page is wrapped in a PageContent so it can be stored and later added to a
            ' fixed document.
            CType(newPageContent, System.Windows.Markup.IAddChild).AddChild(reportPage)

            ' The counter is raised first, so the new page goes in the slot the array was just
            ' grown to.
            pagecounter += 1
            ReDim Preserve savedpagecontent(pagecounter)

            savedpagecontent(pagecounter) = newPageContent


            PageNo += 1

        Catch ex As Exception
            ' Any error is shown in a message box. The page is then not saved and PageNo is not
            ' advanced.
            MsgBox(ex.Message)

        Finally

        End Try

    End Sub

End Class
