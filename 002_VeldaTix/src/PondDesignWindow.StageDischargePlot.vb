' Draws the stage-discharge chart for the pond selected by Rno, with water-surface elevation on
' the vertical axis and discharge on the horizontal. PlotStageDischarge clears StageVQChart and
' then adds series in a fixed order inside one BeginUpdate/EndUpdate pair: top of pond, required
' storage and target flows, then each active culvert and weir, the user rating and exfiltration,
' the structure HG, and finally total discharge. Every rating series is cut from the shared
' per-point arrays indexed 0 To PondPts, using Ele for elevation. The series are followed by axis
' limits, a secondary stage axis, titles and visibility.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Each series gets freshly sized XData/YData arrays, and StorArea is reused throughout as the
    ''' running largest discharge of the series being built, so a series is added only when that
    ''' maximum is above zero.
    ''' </summary>
    Public Sub PlotStageDischarge()

        Dim YData() As Single
        Dim XData() As Single
        Dim StorArea As Single
        Dim StructCount As Integer
        Dim CulvCounter As Integer
        Dim WeirCounter As Single
        Dim CurrentDI As Integer
        Dim StartData As Integer
        Dim ColorCounter As Integer

        Dim SeriesStyle As New SolidColorBrush
        Dim loBrushAlpha As SolidColorBrush

        'format data series color brushes
        SeriesStyle.Color = ColorConverter.ConvertFromString("#FF4A96C2")
        SeriesStyle.Opacity = 0.5

        loBrushAlpha = New SolidColorBrush
        loBrushAlpha.Color = Colors.Red
        loBrushAlpha.Opacity = 0.6

        StageVQChart.Reset(True)
        StageVQChart.BeginUpdate()

        StorArea = 0
        ColorCounter = 1
        CurrentDI = 1

        ' The top-of-pond line is two points at the same elevation, from zero flow out to the
        ' widest flow that will appear on the chart.
        ReDim YData(CurrentDI)
        ReDim XData(CurrentDI)

        XData(0) = 0
        YData(0) = CurrentTopOfPond(Rno)
        XData(1) = 0
        YData(1) = CurrentTopOfPond(Rno)
        For X = 0 To PondPts
            If Dis(X, Rno) > XData(1) Then
                XData(1) = Dis(X, Rno)
            End If
        Next X

        For X = 1 To Idf
            ' Target flows widen the line only when they will also be drawn, so it spans the
            ' target markers as well as the computed discharges.
            If TargetQCheck.IsChecked = True And QTarget(X, Rno) > XData(1) And ShowStageTargets = True Then
                XData(1) = QTarget(X, Rno)
            End If
        Next X

        'if English add 1 to max flow, fix
        If GoMetric = False Then
            ' Rounds up to the next whole flow, e.g. 12.4 becomes 13, so in English units the line
            ' is at least 1 wide and always drawn; in metric a zero maximum skips it.
            XData(1) = Fix(XData(1)) + 1
        End If

        If XData(1) > 0 Then
            Dim Newser = New XYDataSeries()
            Newser.XValuesSource = XData
            Newser.ValuesSource = YData
            Newser.Label = "Top of Pond"
            Newser.ConnectionStrokeThickness = 6
            Newser.ConnectionStroke = HydColors(4)
            StageVQChart.Data.Children.Add(Newser)
        End If

        'plot req'd storage     
        If TargetQCheck.IsChecked = True And ShowStageTargets = True Then
            'if structures not being shown, need to plot target flow and stortage      
            If AllStrucCheck.IsChecked = False Then
                'compute required storate & plot
                For X = 1 To Idf
                    ' Each return period gets an L-shaped marker: across at its target stage above
                    ' the pond bottom Ele(0) to its target flow, then straight down to the bottom.
                    ReDim YData(2)
                    ReDim XData(2)
                    XData(0) = 0
                    YData(0) = StageTarget(X, Rno) + Ele(0, Rno)
                    XData(1) = QTarget(X, Rno)
                    YData(1) = YData(0)
                    XData(2) = XData(1)
                    YData(2) = Ele(0, Rno)
                    ' Periods with no required storage or no target stage are skipped, and this
                    ' loop does not look at ActiveP.
                    If ReqStor(X, Rno) > 0 And StageTarget(X, Rno) > 0 Then
                        Dim Newser = New XYDataSeries()
                        Newser.XValuesSource = XData
                        Newser.ValuesSource = YData
                        Newser.Label = "Req Stor " + GetReturnPeriod(X) + "-yr"
                        Dim aCollection = New DoubleCollection()
                        ' The dash and gap lengths both equal the period index, so period 1 is
                        ' finely dashed and later periods are drawn with longer dashes.
                        aCollection.Add(X)
                        aCollection.Add(X)
                        Newser.ConnectionStrokeDashes = aCollection
                        Newser.ConnectionStrokeThickness = 2
                        Newser.ConnectionStroke = SeriesStyle
                        StageVQChart.Data.Children.Add(Newser)
                    End If
                Next X
            End If

            'find number total number of target design points
            CurrentDI = 0
            ' The first pass only counts qualifying periods so the arrays can be sized; the second
            ' pass fills them in the same order, after a starting point at zero flow on the pond
            ' bottom.
            For X = 1 To Idf
                If ActiveP(X) = True And QTarget(X, Rno) > 0 And StageTarget(X, Rno) > 0 Then
                    CurrentDI = CurrentDI + 1
                End If
            Next X

            ReDim YData(CurrentDI)
            ReDim XData(CurrentDI)

            StorArea = 0
            XData(0) = 0
            YData(0) = Ele(0, Rno)

            CurrentDI = 0
            For X = 1 To Idf
                If ActiveP(X) = True And QTarget(X, Rno) > 0 And StageTarget(X, Rno) > 0 Then
                    CurrentDI = CurrentDI + 1
                    XData(CurrentDI) = QTarget(X, Rno)
                    YData(CurrentDI) = Ele(0, Rno) + StageTarget(X, Rno)
                    ' For example, active targets of 5 and 12 give a three-point line (0, bottom),
                    ' (5, …), (12, …), and StorArea ends at 12, so the wide band is drawn.
                    If XData(CurrentDI) > StorArea Then
                        StorArea = XData(CurrentDI)
                    End If
                End If
            Next X

            If StorArea > 0 Then
                Dim Newser = New XYDataSeries()
                Newser.XValuesSource = XData
                Newser.ValuesSource = YData
                Newser.Label = "Target Q"
                Newser.ConnectionStrokeThickness = 16
                Newser.ConnectionStroke = SeriesStyle
                StageVQChart.Data.Children.Add(Newser)
            End If

        End If 'plot target q & rs

        'plot culvert & weir discharges
        CulvCounter = 0
        WeirCounter = 0
        If AllStrucCheck.IsChecked = True Then
            ' Culvert and weir slots are checked independently for each index, so one index can
            ' add a culvert series, a weir series, both or neither.
            For StructCount = 1 To MaxOutlets

                If CSR(StructCount, Rno) > 0 And ActiveCulv(StructCount, Rno) = True Then
                    StartData = 0
                    ' CurrentDI ends as the count of points with positive flow minus one, and
                    ' StartData as the first such point; with no flow at all CurrentDI stays -1
                    ' and StartData stays 0.
                    CurrentDI = -1

                    For X = 0 To PondPts
                        If QCulv(X, StructCount, Rno) > 0 Then
                            CurrentDI = CurrentDI + 1
                        End If

                        ' While exactly one positive point has been seen, StartData follows X; it
                        ' stays on the first positive point as long as the next point is also
                        ' positive.
                        If CurrentDI = 0 Then
                            StartData = X
                        End If

                    Next X

                    ' Steps back one point so the curve starts from zero flow at the elevation
                    ' where discharge begins, e.g. flows 0,0,0,2,5,9 give StartData 3 and
                    ' CurrentDI 2, which become 2 and 3, plotting points 2 to 5.
                    If StartData > 0 Then
                        StartData = StartData - 1
                        CurrentDI = CurrentDI + 1
                    End If

                    ' With CurrentDI still -1 this makes empty arrays, the fill loop does not run,
                    ' StorArea stays 0 and no series is added.
                    ReDim YData(CurrentDI)
                    ReDim XData(CurrentDI)

                    StorArea = 0

                    For X = 0 To CurrentDI
                        XData(X) = QCulv(X + StartData, StructCount, Rno)
                        YData(X) = Ele(X + StartData, Rno)
                        If XData(X) > StorArea Then
                            StorArea = XData(X)
                        End If
                    Next X

                    If StorArea > 0 Then

                        ColorCounter = ColorCounter + 1
                        Dim Newser = New XYDataSeries()

                        Newser.XValuesSource = XData
                        Newser.ValuesSource = YData
                        Newser.Label = CulvType(StructCount, Rno)

                        ' The first structure slot is drawn thicker than the others; its colour
                        ' comes from CulvColors by slot, not from ColorCounter.
                        If StructCount = 1 Then
                            Newser.ConnectionStrokeThickness = 7
                        Else
                            Newser.ConnectionStrokeThickness = 3
                        End If
                        Newser.ConnectionStroke = CulvColors(StructCount)
                        StageVQChart.Data.Children.Add(Newser)

                    End If

                End If 'culvert count Q >0

                ' Same windowing as the culvert above, applied to this slot's weir discharges,
                ' coloured from WeirColors by slot.
                If WSEL(StructCount, Rno) > 0 And ActiveWeir(StructCount, Rno) = True Then
                    StartData = 0
                    CurrentDI = -1

                    For X = 0 To PondPts
                        If QWeir(X, StructCount, Rno) > 0 Then
                            CurrentDI = CurrentDI + 1
                        End If

                        If CurrentDI = 0 Then
                            StartData = X
                        End If

                    Next X

                    If StartData > 0 Then
                        StartData = StartData - 1
                        CurrentDI = CurrentDI + 1
                    End If

                    ReDim YData(CurrentDI)
                    ReDim XData(CurrentDI)

                    StorArea = 0

                    For X = 0 To CurrentDI
                        XData(X) = QWeir(X + StartData, StructCount, Rno)
                        YData(X) = Ele(X + StartData, Rno)
                        If XData(X) > StorArea Then
                            StorArea = XData(X)
                        End If
                    Next X

                    If StorArea > 0 Then
                        ' ColorCounter is bumped for every added structure series, so the colours
                        ' picked later for the user rating and exfiltration depend on how many
                        ' structures were drawn.
                        ColorCounter = ColorCounter + 1
                        Dim Newser = New XYDataSeries()
                        Newser.XValuesSource = XData
                        Newser.ValuesSource = YData
                        Newser.Label = WType(StructCount, Rno)
                        Newser.ConnectionStrokeThickness = 3
                        Newser.ConnectionStroke = WeirColors(StructCount)
                        StageVQChart.Data.Children.Add(Newser)
                    End If

                End If 'weir count Q > 0

            Next StructCount ' Next culvert/weir count

            'plot custom ratings
            StartData = 0
            ' The user rating starts at its first positive known flow; unlike the other series, no
            ' preceding zero-flow point is added here.
            CurrentDI = -1

            For X = 0 To PondPts
                If KnownQ(X, Rno) > 0 Then
                    CurrentDI = CurrentDI + 1
                End If

                If CurrentDI = 0 Then
                    StartData = X
                End If

            Next X

            ReDim YData(CurrentDI)
            ReDim XData(CurrentDI)

            StorArea = 0

            For X = 0 To CurrentDI
                XData(X) = KnownQ(X + StartData, Rno)
                YData(X) = Ele(X + StartData, Rno)
                If XData(X) > StorArea Then
                    StorArea = XData(X)
                End If
            Next X

            If StorArea > 0 Then

                ' ColorCounter starts at 1, so the first series coloured this way uses
                ' HydColors(2) or higher.
                ColorCounter = ColorCounter + 1
                Dim Newser = New XYDataSeries()
                Newser.XValuesSource = XData
                Newser.ValuesSource = YData
                Newser.Label = "User"
                Newser.ConnectionStrokeThickness = 3
                Newser.ConnectionStroke = HydColors(ColorCounter)
                StageVQChart.Data.Children.Add(Newser)
            End If

            'plot exfil flow
            StartData = 0
            ' Exfiltration uses the same window as the structures, including the step back to the
            ' last zero-flow point.
            CurrentDI = -1

            For X = 0 To PondPts
                If QExfil(X, Rno) > 0 Then
                    CurrentDI = CurrentDI + 1
                End If

                If CurrentDI = 0 Then
                    StartData = X
                End If

            Next X

            If StartData > 0 Then
                StartData = StartData - 1
                CurrentDI = CurrentDI + 1
            End If

            ReDim YData(CurrentDI)
            ReDim XData(CurrentDI)

            StorArea = 0

            For X = 0 To CurrentDI
                XData(X) = QExfil(X + StartData, Rno)
                YData(X) = Ele(X + StartData, Rno)
                If XData(X) > StorArea Then
                    StorArea = XData(X)
                End If
            Next X

            If StorArea > 0 Then

                ColorCounter = ColorCounter + 1
                Dim Newser = New XYDataSeries()

                Newser.XValuesSource = XData
                Newser.ValuesSource = YData
                Newser.Label = "Exfil"
                Newser.ConnectionStrokeThickness = 3
                Newser.ConnectionStroke = HydColors(ColorCounter)
                StageVQChart.Data.Children.Add(Newser)

            End If

        End If 'stage Q struct mode

        'plot struct HG
        If StructHGCheck.IsChecked = True And CulvType(1, Rno) <> Nothing And ActiveCulv(1, Rno) = True Then

            ' The window is chosen from where RiserHG is positive, while the X values come from
            ' the first culvert's discharge at the same points.
            StartData = 0
            CurrentDI = -1

            For X = 0 To PondPts
                If RiserHG(X, Rno) > 0 Then
                    CurrentDI = CurrentDI + 1
                End If

                If CurrentDI = 0 Then
                    StartData = X
                End If

            Next X

            If StartData > 0 Then
                StartData = StartData - 1
                CurrentDI = CurrentDI + 1
            End If

            ReDim YData(CurrentDI)
            ReDim XData(CurrentDI)

            StorArea = 0

            For X = 0 To CurrentDI
                YData(X) = RiserHG(X + StartData, Rno)
                ' Here the vertical value is RiserHG itself rather than Ele, and the series is
                ' kept only if that culvert's discharge somewhere in the window is positive.
                XData(X) = QCulv(X + StartData, 1, Rno)
                If XData(X) > StorArea Then
                    StorArea = XData(X)
                End If
            Next X

            If StorArea > 0 Then

                ColorCounter = ColorCounter + 1
                Dim Newser = New XYDataSeries()

                Newser.XValuesSource = XData
                Newser.ValuesSource = YData
                Newser.Label = "Struct HG"
                Newser.ConnectionStrokeThickness = 1
                Newser.ConnectionStroke = HGLColors(0)
                StageVQChart.Data.Children.Add(Newser)

            End If

        End If

        'end plot struct HG

        'plot total Q
        If TotalQCheck.IsChecked = True Then
            ' Total discharge is windowed the same way and drawn last, as a thick semi-transparent
            ' red line over the other series.
            StartData = 0
            CurrentDI = -1

            For X = 0 To PondPts
                If Dis(X, Rno) > 0 Then
                    CurrentDI = CurrentDI + 1
                End If

                If CurrentDI = 0 Then
                    StartData = X
                End If

            Next X

            If StartData > 0 Then
                StartData = StartData - 1
                CurrentDI = CurrentDI + 1
            End If

            ReDim YData(CurrentDI)
            ReDim XData(CurrentDI)

            StorArea = 0

            For X = 0 To CurrentDI
                XData(X) = Dis(X + StartData, Rno)
                YData(X) = Ele(X + StartData, Rno)
                If XData(X) > StorArea Then
                    StorArea = XData(X)
                End If
            Next X

            If StorArea > 0 Then

                Dim Newser = New XYDataSeries()
                Newser.XValuesSource = XData
                Newser.ValuesSource = YData
                Newser.Label = "Total Q"
                Newser.ConnectionStrokeThickness = 10
                Newser.ConnectionStroke = loBrushAlpha
                StageVQChart.Data.Children.Add(Newser)
            End If

        End If

        'initialize chart mouse actions
        StageVQChart.Actions.Add(New ZoomAction)
        StageVQChart.Actions.Add(New TranslateAction)

        ' Discharge starts at zero and its upper limit follows the data, while elevation is pinned
        ' between the pond bottom Ele(0) and CurrentTopOfPond, so anything above the top of pond
        ' falls outside the view.
        StageVQChart.View.AxisX.AutoMin = False
        StageVQChart.View.AxisX.Min = 0
        StageVQChart.View.AxisX.AutoMax = True
        StageVQChart.View.AxisY.AutoMin = False
        StageVQChart.View.AxisY.Min = Ele(0, Rno)
        StageVQChart.View.AxisY.AutoMax = False
        StageVQChart.View.AxisY.Max = CurrentTopOfPond(Rno)

        Dim depAxis = New Axis()
        depAxis.AxisType = AxisType.Y
        depAxis.AxisType = AxisType.Y
        depAxis.IsDependent = True
        ' The right-hand axis shows depth above the bottom: with Ele(0) at 100, an elevation of
        ' 104.5 is labelled 4.5.
        depAxis.DependentAxisConverter = New AxisConverter(Function(x) x - Ele(0, Rno))
        depAxis.Position = AxisPosition.Far
        depAxis.Title = "Stage (" + UnitFeet + ")"
        StageVQChart.View.Axes.Add(depAxis)

        'add axis grid lines
        StageVQChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        StageVQChart.View.AxisX.MinorGridStrokeThickness = 0.5
        StageVQChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        StageVQChart.View.AxisX.MajorGridStrokeDashes = Nothing
        StageVQChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        StageVQChart.View.AxisY.MajorGridStrokeDashes = Nothing

        'format axis
        StageVQChart.View.AxisX.MajorTickHeight = 6
        StageVQChart.View.AxisX.MinorTickHeight = 4
        StageVQChart.View.AxisY.MajorTickHeight = 6
        StageVQChart.View.AxisY.MinorTickHeight = 4

        StageVQChart.View.AxisX.Title = "Discharge (" + UnitQ + ")"
        StageVQChart.View.AxisY.Title = "Elev (" + UnitFeet + ")"

        C1.WPF.C1Chart.LineAreaOptions.SetOptimizationRadius(StageVQChart, 1)

        StageVQLegend.Visibility = Visibility.Visible
        ' When Rv(Rno) is empty only the chart is hidden; the legend and title are still made
        ' visible.
        If Rv(Rno) = "" Then
            StageVQChart.Visibility = Visibility.Hidden
        Else
            StageVQChart.Visibility = Visibility.Visible
        End If
        StageVQChartTitle.Text = Rv(Rno) + " - Stage-Discharge"
        StageVQChartTitle.Visibility = Visibility.Visible
        StageVQChart.ChartType = ChartType.Line

        ' Scrollbars are updated before EndUpdate, while the chart is still being configured.
        UpdateStgDisScrollbars()

        StageVQChart.EndUpdate()

    End Sub

End Class
