' Draws the stage-storage chart for record Rno on Pond2DChart, with storage volume on the
' horizontal axis and elevation on the vertical axis. PlotStageStorage orders the four storage
' types by starting elevation and stacks each enabled type's curve on the running total of the
' types before it. It then overlays optional markers: required storage per return period, extended
' detention volumes, top of pond, and chamber and stone levels when storage type 2 is enabled.
' Most markers are short polylines ending at the stacked total or at the volume GetVolFromStage
' returns. All chart changes happen between BeginUpdate and EndUpdate, after Reset(True).
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits Window

    Sub PlotStageStorage()
        Dim xyDataSeries As Object
        ' Only slots 1 to 4 are used, because SeriesColorIndex is incremented before each use and
        ' so starts at 1; each plotted storage series takes the next brush in turn.
        Dim StorageBrushes(4) As SolidColorBrush
        For X = 1 To 4
            StorageBrushes(X) = New SolidColorBrush
        Next
        StorageBrushes(1).Color = Colors.DarkGreen : StorageBrushes(1).Opacity = 0.8
        StorageBrushes(2).Color = Colors.ForestGreen : StorageBrushes(2).Opacity = 0.8
        StorageBrushes(3).Color = Colors.LightGreen : StorageBrushes(3).Opacity = 0.8
        StorageBrushes(4).Color = Colors.YellowGreen : StorageBrushes(4).Opacity = 0.8

        Pond2DChart.Reset(True)

        Pond2DChart.BeginUpdate()
        Dim DataPts As Integer

        ' Row 0 of Elev holds each storage type's starting elevation; sorting these lets lower
        ' types be stacked first.
        Dim Elevations(3) As Single
        For X = 0 To 3
            Elevations(X) = Elev(X, 0, Rno)
        Next

        Array.Sort(Elevations)
        Dim SortedIndex(3) As Integer

        ' This maps sorted position back to type index. When two types share a starting elevation,
        ' each slot gets an index not already taken by an earlier slot.
        For Y = 0 To 3
            For X = 0 To 3
                ' IndexOf searches only the first Y slots. The inner loop does not stop at a
                ' match, so if several untaken types share the elevation, the highest X wins.
                If Elev(X, 0, Rno) = Elevations(Y) And Array.IndexOf(SortedIndex, X, 0, Y) < 0 Then
                    SortedIndex(Y) = X
                End If
            Next
        Next

        Dim ID As Integer = 0
        Dim SeriesColorIndex As Integer = 0
        ' Running total of storage from types already plotted; it also sizes the overlay lines and
        ' appears in the title.
        Dim CumulTS As Single = 0
        Dim xs() As Single, ys() As Single
        Dim maxellev As Single
        For Y = 0 To 3
            ID = SortedIndex(Y)
            ' A type is plotted only when both its own flag and the flag of the StorageIndex type
            ' are set.
            If StorageType(ID, Rno) And StorageType(StorageIndex, Rno) Then
                DataPts = 0
                ' Counts rows with positive storage, e.g. Ts rows 0, 100, 250, 0 give DataPts = 2.
                For X = 0 To Grows
                    If Ts(ID, X, Rno) > 0 Then
                        DataPts = DataPts + 1
                    End If
                Next

                ' Arrays run 0 to DataPts, so row 0 plus the counted rows are plotted; in the
                ' example that is rows 0, 1 and 2.
                ReDim xs(DataPts), ys(DataPts)
                maxellev = 0
                For X = 0 To DataPts
                    ' Offsetting by CumulTS stacks this curve on the earlier ones; maxellev tracks
                    ' the largest storage value, not an elevation.
                    ys(X) = Ts(ID, X, Rno) + CumulTS
                    xs(X) = Elev(ID, X, Rno)
                    If ys(X) > maxellev Then
                        maxellev = ys(X)
                    End If
                Next

                ' The last plotted row sets where the next curve starts: after the example,
                ' CumulTS is 250, and a following type with rows 0, 50 plots at 250 and 300.
                CumulTS = CumulTS + Ts(ID, DataPts, Rno)
                ' A type whose stacked values are all zero adds no series and uses no colour, so
                ' colours follow plotting order.
                If maxellev > 0 Then
                    SeriesColorIndex = SeriesColorIndex + 1
                    xyDataSeries = New XYDataSeries
                    ' Storage goes to the chart's X values and elevation to its Y values, matching
                    ' the axis titles set near the end.
                    xyDataSeries.XValuesSource = ys
                    xyDataSeries.ValuesSource = xs
                    xyDataSeries.Label = GetStorageType(ID)
                    xyDataSeries.ConnectionStrokeThickness = 6
                    xyDataSeries.ConnectionStroke = StorageBrushes(SeriesColorIndex)
                    Pond2DChart.Data.Children.Add(xyDataSeries)
                End If
            End If
        Next

        ' Required-storage markers for each return period, shown only when the setting and the
        ' checkbox are both on and some storage exists.
        If ShowStageTargets = True And CumulTS > 0 And ShowTargetsCheck.IsChecked = True Then
            For Y = 1 To Idf
                ReDim xs(2), ys(2)
                ys(0) = 0
                ' Each marker runs from zero storage across to ReqStor at the target elevation,
                ' then down to the base elevation Ele(0). For example, with base 100, target 3 and
                ' ReqStor 500, it runs (0,103) to (500,103) to (500,100).
                xs(0) = StageTarget(Y, Rno) + Ele(0, Rno)
                ys(1) = ReqStor(Y, Rno)
                xs(1) = xs(0)
                ys(2) = ys(1)
                xs(2) = Ele(0, Rno)

                If ReqStor(Y, Rno) > 0 And StageTarget(Y, Rno) > 0 Then
                    Dim xyDataSeries1 As Object = New XYDataSeries
                    xyDataSeries1.XValuesSource = ys
                    xyDataSeries1.ValuesSource = xs
                    xyDataSeries1.Label = "Req Stor " & GetReturnPeriod(Y) & "-yr"
                    Dim myDashArray As Object = New DoubleCollection
                    myDashArray.Add(2)
                    myDashArray.Add(2)
                    xyDataSeries1.ConnectionStrokeThickness = 2
                    xyDataSeries1.ConnectionStroke = IDFColors(Y)
                    Pond2DChart.Data.Children.Add(xyDataSeries1)
                End If
            Next
        End If

        Dim FSP As Boolean = False
        If ShowExtDetCheck.IsChecked = True And CumulTS > 0 Then
            For Y = 1 To 4
                ' GetFSPStage returns a stage for the detention volume; adding Ele(0) turns it
                ' into an elevation for the same L-shaped marker.
                Dim CalcStage As Single = GetFSPStage(FSpVol(Y, Rno), Rno)
                ReDim xs(2), ys(2)
                ys(0) = 0
                xs(0) = CalcStage + Ele(0, Rno)
                ys(1) = FSpVol(Y, Rno)
                xs(1) = xs(0)
                ys(2) = ys(1)
                xs(2) = Ele(0, Rno)

                If FSpVol(Y, Rno) > 0 And CalcStage > 0 Then
                    Dim xyDataSeries1 As Object = New XYDataSeries
                    xyDataSeries1.XValuesSource = ys
                    xyDataSeries1.ValuesSource = xs
                    xyDataSeries1.Label = FSpDescr(Y, Rno)
                    xyDataSeries1.ConnectionStrokeThickness = 3
                    ' Uses the even entries 2, 4, 6 and 8 of HGLColors.
                    xyDataSeries1.ConnectionStroke = HGLColors(Y * 2)
                    Pond2DChart.Data.Children.Add(xyDataSeries1)
                    FSP = True
                End If
            Next
        End If

        ReDim xs(1), ys(1)
        ys(0) = 0
        ' A horizontal line at the top-of-pond elevation across the full stacked storage, from 0
        ' to CumulTS.
        xs(0) = CurrentTopOfPond(Rno)
        ys(1) = CumulTS
        xs(1) = CurrentTopOfPond(Rno)
        If ys(1) > 0 And UGEncasement(Rno) = True Then
            Dim xyDataSeries1 As Object = New XYDataSeries
            xyDataSeries1.XValuesSource = ys
            xyDataSeries1.ValuesSource = xs
            xyDataSeries1.ConnectionStrokeThickness = 4
            xyDataSeries1.ConnectionStroke = Brushes.DarkGoldenrod
            xyDataSeries1.Label = "Top of Pond"
            If StorageType(2, Rno) And UGByManuf(Rno) Then
                ' Same elevation as the Top Stone line drawn below; when they are equal, this line
                ' is skipped so two lines don't sit at one level.
                Dim TopOfChamber As Single = UGEncElev(Rno) + (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
                If TopOfChamber <> CurrentTopOfPond(Rno) Then
                    Pond2DChart.Data.Children.Add(xyDataSeries1)
                End If
            Else
                Pond2DChart.Data.Children.Add(xyDataSeries1)
            End If
        End If

        If StorageType(2, Rno) And UGByManuf(Rno) Then
            ' Called before the chamber lines below, which draw with ChamberColor.
            GetChamberBrush(UGModel(Rno))

            ReDim xs(2), ys(2)
            ys(0) = 0
            ' UGBelow and UGRise are divided by InchesPerFt before adding: with UGEncElev 100,
            ' UGBelow 6, UGRise 30 and InchesPerFt 12, the top is 100 + 0.5 + 2.5 = 103.
            xs(0) = UGEncElev(Rno) + UGBelow(Rno) / InchesPerFt + UGRise(Rno) / InchesPerFt 'top of chamber
            ys(1) = GetVolFromStage(xs(0), Rno)
            xs(1) = xs(0)
            ys(2) = ys(1)
            xs(2) = Ele(0, Rno)
            If CumulTS > 0 Then
                Dim xyDataSeries1 As Object = New XYDataSeries
                xyDataSeries1.XValuesSource = ys
                xyDataSeries1.ValuesSource = xs
                xyDataSeries1.Label = "Top of Chamber"
                xyDataSeries1.ConnectionStrokeThickness = 5
                xyDataSeries1.ConnectionStroke = ChamberColor
                Pond2DChart.Data.Children.Add(xyDataSeries1)
            End If
            ReDim xs(2), ys(2)
            ys(0) = 0
            xs(0) = UGEncElev(Rno) + UGBelow(Rno) / InchesPerFt 'Invert of Chamber
            ys(1) = GetVolFromStage(xs(0), Rno)
            xs(1) = xs(0)
            ys(2) = ys(1)
            xs(2) = Ele(0, Rno)
            ' The invert marker is shown only when the volume at the invert is positive, while the
            ' top-of-chamber marker needs only CumulTS > 0.
            If ys(1) > 0 Then
                Dim xyDataSeries1 As Object = New XYDataSeries
                xyDataSeries1.XValuesSource = ys
                xyDataSeries1.ValuesSource = xs
                xyDataSeries1.Label = "Invert of Chamber"
                xyDataSeries1.ConnectionStrokeThickness = 5
                xyDataSeries1.ConnectionStroke = ChamberColor
                Pond2DChart.Data.Children.Add(xyDataSeries1)
            End If

            ReDim xs(1), ys(1)
            ys(0) = 0
            ' Stone levels are two-point horizontal lines spanning the whole storage range, from 0
            ' to CumulTS.
            xs(0) = UGEncElev(Rno) + (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt 'top of stone
            ys(1) = CumulTS
            xs(1) = xs(0)
            If ys(1) > 0 Then
                Dim xyDataSeries1 As Object = New XYDataSeries
                xyDataSeries1.XValuesSource = ys
                xyDataSeries1.ValuesSource = xs
                xyDataSeries1.Label = "Top Stone"
                xyDataSeries1.ConnectionStrokeThickness = 6
                xyDataSeries1.ConnectionStroke = Brushes.Gray
                Pond2DChart.Data.Children.Add(xyDataSeries1)
            End If

            ReDim xs(1), ys(1)
            ys(0) = 0
            ' Bottom of stone is the encasement elevation itself and is drawn thickest, at 12.
            xs(0) = UGEncElev(Rno) 'bottom of pond
            ys(1) = CumulTS
            xs(1) = xs(0)
            If ys(1) > 0 Then
                Dim xyDataSeries1 As Object = New XYDataSeries
                xyDataSeries1.XValuesSource = ys
                xyDataSeries1.ValuesSource = xs
                xyDataSeries1.Label = "Bottom Stone"
                xyDataSeries1.ConnectionStrokeThickness = 12
                xyDataSeries1.ConnectionStroke = Brushes.Gray
                Pond2DChart.Data.Children.Add(xyDataSeries1)
            End If

        ElseIf StorageType(2, Rno) And UGByManuf(Rno) = False And UGEncasement(Rno) Then
            ' Dash patterns for the upstream lines: 4-4 for the invert and 2-2 for the top.
            Dim myDashArray1 As Object = New DoubleCollection
            myDashArray1.Add(4)
            myDashArray1.Add(4)
            Dim myDashArray2 As Object = New DoubleCollection
            myDashArray2.Add(2)
            myDashArray2.Add(2)
            ReDim xs(2), ys(2)
            ys(0) = 0
            ' In this branch UGInv and UGRise are added directly, with no InchesPerFt conversion.
            xs(0) = UGInv(Rno) + UGRise(Rno) 'top of chamber
            ys(1) = GetVolFromStage(xs(0), Rno)
            xs(1) = xs(0)
            ys(2) = ys(1)
            xs(2) = Ele(0, Rno)
            If CumulTS > 0 Then
                Dim xyDataSeries1 As Object = New XYDataSeries
                xyDataSeries1.XValuesSource = ys
                xyDataSeries1.ValuesSource = xs
                If UGSlope(Rno) <> 0 Then
                    xyDataSeries1.Label = "Top Chamber Dn"
                Else
                    xyDataSeries1.Label = "Top Chamber"
                End If
                xyDataSeries1.ConnectionStrokeThickness = 5
                xyDataSeries1.ConnectionStroke = Brushes.SlateGray
                Pond2DChart.Data.Children.Add(xyDataSeries1)
            End If

            ' A non-zero slope adds a dashed upstream line, and the solid lines above are labelled
            ' as the downstream end.
            If UGSlope(Rno) <> 0 Then
                ReDim xs(2), ys(2)
                ys(0) = 0
                ' UGSlope is applied as a percentage of UGLength: length 100 at slope 0.5 raises
                ' the upstream top by 100 × 0.5 × 0.01 = 0.5.
                xs(0) = UGInv(Rno) + UGRise(Rno) + UGLength(Rno) * UGSlope(Rno) * 0.01 'top of chamber
                ys(1) = GetVolFromStage(xs(0), Rno)
                xs(1) = xs(0)
                ys(2) = ys(1)
                xs(2) = Ele(0, Rno)
                If CumulTS > 0 Then
                    Dim xyDataSeries1 As Object = New XYDataSeries
                    xyDataSeries1.XValuesSource = ys
                    xyDataSeries1.ValuesSource = xs
                    xyDataSeries1.Label = "Top Chamber Up"
                    xyDataSeries1.ConnectionStrokeThickness = 2
                    xyDataSeries1.ConnectionStrokeDashes = myDashArray2
                    xyDataSeries1.ConnectionStroke = Brushes.Black
                    Pond2DChart.Data.Children.Add(xyDataSeries1)
                End If
            End If

            ReDim xs(2), ys(2)
            ys(0) = 0
            xs(0) = UGInv(Rno) 'invert of chamber
            ys(1) = GetVolFromStage(xs(0), Rno)
            xs(1) = xs(0)
            ys(2) = ys(1)
            xs(2) = Ele(0, Rno)
            If ys(1) > 0 Then
                Dim xyDataSeries1 As Object = New XYDataSeries
                xyDataSeries1.XValuesSource = ys
                xyDataSeries1.ValuesSource = xs
                If UGSlope(Rno) <> 0 Then
                    xyDataSeries1.Label = "Inv Chamber Dn"
                Else
                    xyDataSeries1.Label = "Inv Chamber"
                End If
                xyDataSeries1.ConnectionStrokeThickness = 5
                xyDataSeries1.ConnectionStroke = Brushes.SlateGray
                Pond2DChart.Data.Children.Add(xyDataSeries1)
            End If

            If UGSlope(Rno) <> 0 Then
                ReDim xs(2), ys(2)
                ys(0) = 0
                ' Same percentage rise as above, applied to the invert.
                xs(0) = UGInv(Rno) + UGLength(Rno) * UGSlope(Rno) * 0.01 'invert of chamber
                ys(1) = GetVolFromStage(xs(0), Rno)
                xs(1) = xs(0)
                ys(2) = ys(1)
                xs(2) = Ele(0, Rno)
                If CumulTS > 0 Then
                    Dim xyDataSeries1 As Object = New XYDataSeries
                    xyDataSeries1.XValuesSource = ys
                    xyDataSeries1.ValuesSource = xs
                    xyDataSeries1.Label = "Inv Chamber Up"
                    xyDataSeries1.ConnectionStrokeThickness = 2
                    xyDataSeries1.ConnectionStrokeDashes = myDashArray1
                    xyDataSeries1.ConnectionStroke = Brushes.Black
                    Pond2DChart.Data.Children.Add(xyDataSeries1)
                End If
            End If
        End If

        ' A second Y axis on the far side that shows stage instead of elevation.
        Dim YAx As New Axis
        YAx.AxisType = AxisType.Y
        YAx.AxisType = AxisType.Y
        YAx.IsDependent = True
        ' Elevation minus base gives stage; with Ele(0) = 100, elevation 103 is labelled 3.
        YAx.DependentAxisConverter = Function(x As Double) x - Ele(0, Rno)
        YAx.Position = AxisPosition.Far
        ' ID and DataPts still hold values from the last pass of the storage loop, so this
        ' compares the stacked total with that type's own final storage to choose between "Stage"
        ' and "Total Stage".
        If CumulTS = Ts(ID, DataPts, Rno) Then
            YAx.Title = "Stage (" & UnitFeet & ")"
        Else
            YAx.Title = "Total Stage (" & UnitFeet & ")"
        End If

        Pond2DChart.View.Axes.Add(YAx)

        Pond2DChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        Pond2DChart.View.AxisX.MinorGridStrokeThickness = 0.5
        Pond2DChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        Pond2DChart.View.AxisX.MajorGridStrokeDashes = Nothing

        Pond2DChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        Pond2DChart.View.AxisY.MajorGridStrokeDashes = Nothing

        'start customizing tick properties
        Pond2DChart.View.AxisX.MajorTickHeight = 6
        Pond2DChart.View.AxisX.MinorTickHeight = 4
        Pond2DChart.View.AxisY.MajorTickHeight = 6
        Pond2DChart.View.AxisY.MinorTickHeight = 4

        Pond2DChart.View.AxisX.Title = "Total Storage (" & UnitVol & ")"
        Pond2DChart.View.AxisY.Title = "Elev (" & UnitFeet & ")"

        C1.WPF.C1Chart.LineAreaOptions.SetOptimizationRadius(Pond2DChart, 1) 'keep performance acceptable
        Pond2DLegend.Visibility = Visibility.Visible

        ' The chart is hidden when Rv(Rno) is empty; the title is built either way.
        If Rv(Rno) = "" Then
            Pond2DChart.Visibility = Visibility.Hidden
        Else
            Pond2DChart.Visibility = Visibility.Visible
        End If
        Pond2DChartTitle.Text = Rv(Rno) & " - Stage-Storage"

        ' FormatVol picks the number format from the total's size.
        Pond2DChartTitle.Text = Pond2DChartTitle.Text + " | Total Stor = " + Format(CumulTS, FormatVol(CumulTS)) + " " + UnitVol

        ' The title is hidden when nothing was stacked, since the total would be zero.
        If CumulTS > 0 Then
            Pond2DChartTitle.Visibility = Visibility.Visible
        Else
            Pond2DChartTitle.Visibility = Visibility.Hidden
        End If

        Pond2DChart.ChartType = CType(6, ChartType)
        ' Closes the update begun after Reset, so the series and axes added above render together.
        Pond2DChart.EndUpdate()

    End Sub

End Class
