' Builds the storm label used in the project report and draws the selected storm's rainfall
' distribution on CustomChart. GetReportStormName picks a text prefix from the storm index range
' and adds DistName and StmDur. PlotStorm reads the shared StormIndex, FIndex, Idf and Dur values,
' and checks any open WindowIDF to choose between the Pr and Pt arrays. It then adds one line
' series per index and sets the axes, chart type and legend, all between BeginUpdate and
' EndUpdate.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid
Partial Public Class PondReportWindow
    Inherits System.Windows.Window

    '*****************************************************************************************************
    '***************************************FUNCTIONS AND SUBROUTINES*************************************
    '*****************************************************************************************************

    '*****************************************************************************************************
    'GetReportStormName
    '   This function determines storm name to display in project report.
    Public Function GetReportStormName(ByVal index As Integer)

        ' Each index range maps to one prefix; for example, index 3 with StmDur(3) = 24 gives
        ' "NRCS/SCS - " plus DistName(3) plus ", 24-hr". No return type is declared, so the result
        ' is an Object holding a String.
        Select Case index
            Case 1 To 6
                GetReportStormName = "NRCS/SCS - " & DistName(index) & ", " & StmDur(index).ToString() & "-hr"
            Case 7 To 12
                GetReportStormName = "IDF Based - " & DistName(index) & ", " & StmDur(index).ToString() & "-hr"
            Case 13 To 16
                GetReportStormName = "Huff 1st Quartile, " & StmDur(index).ToString() & "-hr"
            Case 17 To 18
                GetReportStormName = "Huff 2nd Quartile, " & StmDur(index).ToString() & "-hr"
            Case 19 To 20
                GetReportStormName = "Huff 3rd Quartile, " & StmDur(index).ToString() & "-hr"
            Case 21 To 30
                ' The 21 to 30 range is the only labelled case that leaves out the duration.
                GetReportStormName = "Custom - " & DistName(index)
            Case Else
                ' Indexes outside 1 to 30, including zero or negative ones, get no prefix, but
                ' DistName and StmDur must still accept that index.
                GetReportStormName = DistName(index) & ", " & StmDur(index).ToString() & "-hr"
        End Select

    End Function

    'Show plot of the rainfall distribution of the selected storm.
    Public Sub PlotStorm()

        Dim ReturnPeriodVals() As Single
        Dim TimeVals() As Single
        Dim MaxVal As Single
        Dim nv As Integer
        Dim np As Integer
        Dim j As Single
        Dim Interval As Integer
        Dim NumPtsPerHour As Integer
        ' Defaults to True, so when no WindowIDF is open the Pt values and the Area chart type are
        ' used.
        Dim MeasureOfSpread As Boolean = True

        Dim AxisY2 As Axis

        CustomChart.Reset(True)
        CustomChart.BeginUpdate()

        ' If more than one WindowIDF is open, the last one enumerated sets the flag.
        For Each win As Window In Application.Current.Windows
            If win.GetType Is GetType(WindowIDF) Then
                MeasureOfSpread = CType(win, WindowIDF).btnCum.IsChecked.Value
            End If
        Next

        ' Interval converts step counts to time: storms of 2 hours or less plot in minutes (j *
        ' Dur), longer storms in hours (j * Dur / 60). This matches the axis title set further
        ' down.
        If StmDur(StormIndex) <= 2 Then
            Interval = 1
        Else
            Interval = 60
        End If

        ' Sets the last step index. For example, a 24-hr storm with Dur = 6 gives 240, so each
        ' array holds 241 points (0 to 240).
        NumPtsPerHour = CInt((StmDur(StormIndex) * 60) / Dur)


        ' When FIndex equals Idf + 1, the loop runs i from Idf down to 1 and draws one series
        ' each. Otherwise np equals nv and a single series is drawn for i = FIndex.
        If FIndex = Idf + 1 Then
            nv = 1
            np = Idf
        Else
            nv = FIndex
            np = FIndex
        End If

        CustomChart.View.AxisX.AutoMin = False
        CustomChart.View.AxisX.Min = 0


        'add second Y axis
        AxisY2 = New Axis With {.AxisType = AxisType.Y, .Position = AxisPosition.Far}
        CustomChart.View.Axes.Add(AxisY2)

        For i = np To nv Step -1
            ReDim ReturnPeriodVals(NumPtsPerHour)
            ReDim TimeVals(NumPtsPerHour)
            MaxVal = 0
            ' An unchecked btnCum reads Pr, a checked one reads Pt. Both branches build the same
            ' time axis.
            Select Case MeasureOfSpread
                Case (False)
                    For j = 0 To NumPtsPerHour
                        TimeVals(j) = j * Dur / Interval
                        ' When FIndex is 0, values are multiplied by 100, which matches the "% of
                        ' Total" axis title.
                        If FIndex = 0 Then
                            ReturnPeriodVals(j) = (Pr(StormIndex, j, i) * 100)
                        Else
                            ReturnPeriodVals(j) = (Pr(StormIndex, j, i))
                        End If
                        If ReturnPeriodVals(j) > MaxVal Then MaxVal = ReturnPeriodVals(j)
                    Next
                Case (True)
                    For j = 0 To NumPtsPerHour
                        TimeVals(j) = j * Dur / Interval
                        If FIndex = 0 Then
                            ReturnPeriodVals(j) = (Pt(StormIndex, j, i) * 100)
                        Else
                            ReturnPeriodVals(j) = (Pt(StormIndex, j, i))
                        End If
                        If ReturnPeriodVals(j) > MaxVal Then MaxVal = ReturnPeriodVals(j)
                    Next
            End Select

            ' A series whose values are all zero or negative is not added to the chart.
            If (MaxVal > 0) Then
                Dim line1 As Object = New XYDataSeries
                line1.XValuesSource = TimeVals
                line1.ValuesSource = ReturnPeriodVals
                ' i can only be 0 when FIndex is 0, so that single series is labelled "%".
                If i > 0 Then
                    line1.Label = GetReturnPeriod(i) & "yr"
                Else
                    line1.Label = "%"
                End If
                line1.ConnectionStrokeThickness = 3
                ' With several series, each takes IDFColors(i); a single series always uses
                ' IDFColors(7).
                If FIndex = Idf + 1 Then
                    CustomChart.Palette = ColorGeneration.Default
                    line1.ConnectionStroke = IDFColors(i)
                Else
                    CustomChart.Palette = ColorGeneration.Concourse
                    line1.ConnectionStroke = IDFColors(7)
                End If
                line1.ConnectionFill = Brushes.Transparent
                CustomChart.Data.Children.Add(line1)
            End If
        Next

        If StmDur(StormIndex) <= 2 Then
            CustomChart.View.AxisX.MajorUnit = 10
            CustomChart.View.AxisX.MinorUnit = 5
        Else
            ' For a 24-hr storm, CInt(2.4) = 2, giving a major unit of 2 and a minor unit of 1.
            ' For a 3 to 5 hour storm, CInt rounds to 0, so the major unit falls back to 0.5.
            Dim ystep As Single = CInt(StmDur(StormIndex) / 10)
            If ystep < 1 Then ystep = 0.5
            CustomChart.View.AxisX.MajorUnit = ystep
            CustomChart.View.AxisX.MinorUnit = ystep * 0.5
        End If

        CustomChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        CustomChart.View.AxisX.MinorGridStrokeThickness = 0.5
        CustomChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        CustomChart.View.AxisX.MajorGridStrokeDashes = Nothing
        CustomChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        CustomChart.View.AxisY.MajorGridStrokeDashes = Nothing
        CustomChart.View.AxisX.MajorTickHeight = 6
        CustomChart.View.AxisX.MinorTickHeight = 4
        CustomChart.View.AxisY.MajorTickHeight = 6
        CustomChart.View.AxisY.MinorTickHeight = 4

        If StmDur(StormIndex) <= 2 Then
            CustomChart.View.AxisX.Title = "Time (min)"
        Else
            CustomChart.View.AxisX.Title = "Time (hrs)"
        End If

        If FIndex = 0 Then
            CustomChart.View.AxisY.Title = "% of Total"
        Else
            CustomChart.View.AxisY.Title = "Precip (" & UnitIn & ")"
        End If


        ' The far-side axis repeats the left axis title.
        AxisY2.Title = CustomChart.View.AxisY.Title
        LineAreaOptions.SetOptimizationRadius(chart, 1)
        CustomChart.View.AxisY.LogBase = Double.NaN

        ' With btnCum checked, the chart is always Area. Otherwise it is XYPlot up to 80 steps and
        ' Area beyond that, so dense series draw as filled regions.
        Select Case MeasureOfSpread
            Case (False)
                If NumPtsPerHour <= 80 Then
                    CustomChart.ChartType = C1.WPF.C1Chart.ChartType.XYPlot
                Else
                    CustomChart.ChartType = C1.WPF.C1Chart.ChartType.Area
                End If
            Case (True)
                CustomChart.ChartType = C1.WPF.C1Chart.ChartType.Area
        End Select

        ' The legend is shown only when several return-period series are plotted.
        If FIndex = Idf + 1 Then
            CustomLegend.Visibility = Visibility.Visible
            CustomLegend.VerticalAlignment = VerticalAlignment.Top
        Else
            CustomLegend.Visibility = Visibility.Collapsed
        End If

        ' Ends the deferred update started after Reset, so the chart redraws once with all series
        ' and axis settings applied.
        CustomChart.EndUpdate()
    End Sub


End Class
