' Handles outlet-tab events of the pond design window and draws its drain time chart. Grid and
' combo handlers write user input into per-pond arrays indexed by Rno, then redraw whichever
' outlet view is active. PlotDrainTime reads elevations, drain times and the four named volumes
' from those arrays. It builds one stage curve plus an optional step line per volume, clearing
' DTChart first and wrapping the build in BeginUpdate/EndUpdate. New volumes only show as lines
' after EDApplyBut has stored them and the chart is redrawn.
Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits Window

    Private Sub TrialRoutGrid_Click(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles TrialRoutGrid.Click
        'Figure out what is selected and plot
        Dim X As Integer = Val(TrialRoutGrid.RowHeaders(TrialRoutGrid.Selection.TopRow, 0))
        IdfIndex = GetReturnPeriodIndex(X)

        ' Only one view is redrawn; if none of the three radio buttons is checked, nothing is
        ' plotted.
        If OutletTrialRadBut.IsChecked Then
            PlotTrialHyd()
        ElseIf OutletSchematicRadBut.IsChecked Then
            PlotNewSchematic()
        ElseIf PlanProfRadBut.IsChecked Then
            PlotPondOutletsPlan()
        End If

    End Sub

    Private Sub EDApplyBut_Click(sender As Object, e As Windows.RoutedEventArgs) Handles EDApplyBut.Click
        'Extract values from grid, update formatting and put them back.

        FSpDescr(1, Rno) = EDGrid.Item(0, 0)
        ' Grid row r maps to slot r+1 of the FSp arrays. A blank name falls back to "WQv" here,
        ' "CPv" for row 1 and "Custom" for rows 2 and 3.
        If FSpDescr(1, Rno) = "" Then FSpDescr(1, Rno) = "WQv"
        EDGrid.Item(0, 0) = FSpDescr(1, Rno)

        ' Val reads the leading number and negatives are clamped to 0. The array keeps the
        ' unrounded value while the grid shows one decimal, so "12.34" is stored as 12.34 but
        ' displayed as "12.3".
        FSpVol(1, Rno) = Val(EDGrid.Item(0, 1))
        If FSpVol(1, Rno) < 0 Then FSpVol(1, Rno) = 0
        EDGrid.Item(0, 1) = Format(FSpVol(1, Rno), "#.#")


        FSpDescr(2, Rno) = EDGrid.Item(1, 0)
        If FSpDescr(2, Rno) = "" Then FSpDescr(2, Rno) = "CPv"
        EDGrid.Item(1, 0) = FSpDescr(2, Rno)

        FSpVol(2, Rno) = Val(EDGrid.Item(1, 1))
        If FSpVol(2, Rno) < 0 Then FSpVol(2, Rno) = 0
        EDGrid.Item(1, 1) = Format(FSpVol(2, Rno), "#.#")

        FSpDescr(3, Rno) = EDGrid.Item(2, 0)
        If FSpDescr(3, Rno) = "" Then FSpDescr(3, Rno) = "Custom"
        EDGrid.Item(2, 0) = FSpDescr(3, Rno)

        FSpVol(3, Rno) = Val(EDGrid.Item(2, 1))
        If FSpVol(3, Rno) < 0 Then FSpVol(3, Rno) = 0
        EDGrid.Item(2, 1) = Format(FSpVol(3, Rno), "#.#")

        FSpDescr(4, Rno) = EDGrid.Item(3, 0)
        If FSpDescr(4, Rno) = "" Then FSpDescr(4, Rno) = "Custom"
        EDGrid.Item(3, 0) = FSpDescr(4, Rno)

        FSpVol(4, Rno) = Val(EDGrid.Item(3, 1))
        If FSpVol(4, Rno) < 0 Then FSpVol(4, Rno) = 0
        EDGrid.Item(3, 1) = Format(FSpVol(4, Rno), "#.#")

        ' Clears the grid selection once all four rows have been written back.
        EDGrid.Select(-1, -1, False)

    End Sub


    Private Sub OutletDrainTimeRadBut_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles OutletDrainTimeRadBut.Checked
        ' Tab index 5 is the drain time page, the same index EDLinesCheck_Click tests.
        OutletsTab.SelectedIndex = 5

        'Hide controls used on other tabs
        SchematicXLabel.Visibility = Windows.Visibility.Collapsed
        SchematicYLabel.Visibility = Windows.Visibility.Collapsed
        AllStrucCheck.Visibility = Windows.Visibility.Collapsed
        TotalQCheck.Visibility = Windows.Visibility.Collapsed
        FlowPathCheck.Visibility = Windows.Visibility.Collapsed
        StructHGCheck.Visibility = Windows.Visibility.Collapsed
        ' EDLinesCheck is the one overlay option left visible, since it toggles the volume lines
        ' on this chart.
        EDLinesCheck.Visibility = Windows.Visibility.Visible
        TargetQCheck.Visibility = Windows.Visibility.Collapsed
        ShowVolCheck.Visibility = Windows.Visibility.Collapsed
        ShowPostHyd.Visibility = Windows.Visibility.Collapsed

        'Plot the data 
        PlotDrainTime()

    End Sub

    ''' <summary>
    ''' Builds a curve of elevation against drain time, plus an L-shaped line for each positive
    ''' volume.
    ''' </summary>
    Private Sub PlotDrainTime()
        'Generates a Drain Time graph of elevation versus volume
        Dim DrainBrush As New SolidColorBrush With {.Color = Colors.ForestGreen, .Opacity = 0.85}
        Dim Elevs() As Single
        Dim Times() As Single
        Dim MaxT As Single
        Dim EleChartCount As Integer = 0

        DTChart.Reset(True)
        DTChart.BeginUpdate()

        'Get count of ele
        Dim C As Integer = 0
        ' Only the count is kept. The next loop takes indexes 0 to C in order, so C qualifying
        ' points yield C+1 entries: with 3 passing, indexes 0 to 3 give four points.
        For X = 1 To PondPts
            If Ele(X, Rno) > 0 And Acst(X, Rno) > 0 Then C += 1
        Next

        ReDim Elevs(C)
        ReDim Times(C)

        'Get max drain time and lists of ele v drain time
        MaxT = 0
        For X = 0 To C
            Times(X) = DrawDnTm(X, Rno)
            Elevs(X) = Ele(X, Rno)
            ' If every drain time is 0, MaxT stays 0 and the curve series is added at the end with
            ' no data.
            If Times(X) > MaxT Then MaxT = Times(X)
        Next

        ' Declared as Object, so the property sets below are late-bound and resolved at run time.
        Dim DrainData As Object = New XYDataSeries

        'Add stage/drain time values
        If MaxT > 0 Then

            EleChartCount += 1

            DrainData.XValuesSource = Times
            DrainData.ValuesSource = Elevs
            DrainData.Label = "Drain Time"

            DrainData.ConnectionStrokeThickness = 5
            DrainData.ConnectionStroke = DrainBrush

        End If

        'Create a data series for each drain time point
        If EDLinesCheck.IsChecked Then
            For Y = 1 To 4
                If FSpVol(Y, Rno) > 0 Then

                    'Get WSE of drain time line
                    Dim FSPStg As Single = GetFSPStage(FSpVol(Y, Rno), Rno)

                    'Generate the points
                    ReDim Elevs(2)
                    ' ReDim without Preserve allocates fresh arrays, so the curve series keeps the
                    ' arrays it was given earlier.
                    ReDim Times(2)

                    ' The three points draw a horizontal run at the water surface, then a drop to
                    ' the bottom elevation. With Ele(0)=100, stage 2.5 and a drain time of 36, the
                    ' points are (0,102.5), (36,102.5) and (36,100).
                    Times(0) = 0
                    Elevs(0) = FSPStg + Ele(0, Rno)
                    Times(1) = GetDrainTime(FSPStg, Rno)
                    Elevs(1) = Elevs(0)
                    Times(2) = Times(1)
                    Elevs(2) = Ele(0, Rno)

                    ' A volume whose stage comes back as 0 draws no line.
                    If FSpVol(Y, Rno) > 0 And FSPStg > 0 Then

                        'Get max Q at this elevation
                        Y2 = GetQatElev(Elevs(0))

                        Dim DrainDataLine As Object = New XYDataSeries

                        DrainDataLine.XValuesSource = Times
                        DrainDataLine.ValuesSource = Elevs
                        DrainDataLine.Label = " " & FSpDescr(Y, Rno) & " = " & Format(FSpVol(Y, Rno), "#,###.#") & " " & UnitVol & " "
                        DrainDataLine.label = DrainDataLine.label & "@ " & Format(Times(1), "0.0") & " hrs, "
                        DrainDataLine.label = DrainDataLine.label & "Max Q = " & Format(Y2, UnitFormat) & " " & UnitQ & " @ " & Format(Elevs(0), UnitFormat) & " " & UnitFeet & "    "

                        DrainDataLine.ConnectionStrokeThickness = 3
                        ' The four volumes take colors at even indexes 2, 4, 6 and 8 of HGLColors.
                        DrainDataLine.ConnectionStroke = HGLColors(Y * 2)

                        DTChart.Data.Children.Add(DrainDataLine)

                    End If

                End If
            Next
        End If

        ' The stage curve is added after the volume lines.
        DTChart.Data.Children.Add(DrainData)

        'Zoom and pan settings
        DTChart.View.AxisX.AutoMin = False
        ' The X axis always starts at 0 hours, while its maximum follows the data.
        DTChart.View.AxisX.Min = 0
        DTChart.View.AxisX.AutoMax = True
        DTChart.Actions.Add(New ZoomAction)
        DTChart.Actions.Add(New TranslateAction)

        'Add elevation axis on the right
        Dim YAxis2format As New Axis With {.AxisType = AxisType.Y, .IsDependent = True, .DependentAxisConverter = Function(x As Double) x - Ele(0, Rno), .Position = AxisPosition.Far}
        YAxis2format.Title = "Stage (" & UnitFeet & ")"
        DTChart.View.Axes.Add(YAxis2format)

        'X Axis grid lines and tick marks
        DTChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        DTChart.View.AxisX.MinorGridStrokeThickness = 0.5
        DTChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        DTChart.View.AxisX.MajorGridStrokeDashes = Nothing

        DTChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        DTChart.View.AxisY.MajorGridStrokeDashes = Nothing

        DTChart.View.AxisX.MajorTickHeight = 6
        DTChart.View.AxisX.MinorTickHeight = 4
        DTChart.View.AxisY.MajorTickHeight = 6
        DTChart.View.AxisY.MinorTickHeight = 4

        DTChart.View.AxisX.Title = "Drain Time (Hrs)"
        DTChart.View.AxisY.Title = "Elev (" & UnitFeet & ")"

        LineAreaOptions.SetOptimizationRadius(DTChart, 1)

        'Chart legend and title
        DTChartLegend.Visibility = Windows.Visibility.Visible
        ' The chart is built in full but hidden when the pond has an empty Rv name.
        If Rv(Rno) = "" Then
            DTChart.Visibility = Windows.Visibility.Hidden
        Else
            DTChart.Visibility = Windows.Visibility.Visible
        End If
        DTChartTitle.Text = Rv(Rno) & " - Drain Time"
        DTChartTitle.Visibility = Windows.Visibility.Visible

        'Set chart style
        DTChart.ChartType = ChartType.XYPlot
        DTChart.EndUpdate()

    End Sub


    Private Sub UpdateDTScrollbars()
        'Purpose: After a doubleclick or zoom-out, hide the X scroll bar when the chart is fully zoomed out.
        Dim ScaleX As Double = DTChart.View.AxisX.Scale
        Dim SBX As AxisScrollBar = CType(DTChart.View.AxisX.ScrollBar, AxisScrollBar)
        If ScaleX >= 1 Then
            SBX.Visibility = Windows.Visibility.Collapsed
        Else
            SBX.Visibility = Windows.Visibility.Visible
        End If
    End Sub


    Private Sub EDLinesCheck_Click(sender As Object, e As Windows.RoutedEventArgs) Handles EDLinesCheck.Click
        'Reload

        Select Case OutletsTab.SelectedIndex
            Case 5 'Drain Time
                PlotDrainTime()
            Case 4 'Schematic
                PlotNewSchematic()
            Case 6 'Plan Profile
                PlotPondOutletsPlan()
        End Select

    End Sub

    Private Sub cmbUGDef_DropDownClosed(sender As Object, e As EventArgs) Handles cmbUGDef.DropDownClosed

        'Check for change in selection
        If cmbUGDef.SelectedIndex = 0 And UGByManuf(Rno) = True Or cmbUGDef.SelectedIndex = 1 And UGByManuf(Rno) = False Then

            'Reset values
            UGInv(Rno) = 0
            UGRise(Rno) = 0
            UGSpan(Rno) = 0
            UGLength(Rno) = 0
            Nb(Rno) = 1
            UGSlope(Rno) = 0
            Header(Rno) = False
            UGEncasement(Rno) = False
            UGEncElev(Rno) = 0
            UGEncWidth(Rno) = 0
            UGEncHt(Rno) = 0
            UGVoids(Rno) = 40
            UGModel(Rno) = 0
            UGSpacing(Rno) = 0
            UGAbove(Rno) = 0
            UGBelow(Rno) = 0
            UGSides(Rno) = 0
            UGEnds(Rno) = 0
            UGChStor(Rno) = 0

        End If

        'Set layout
        Select Case cmbUGDef.SelectedIndex
            ' The mode is stored after the reset test, so that test compares against the previous
            ' mode.
            Case 0 'Barrel
                UGByManuf(Rno) = False
                ChamberImage.Visibility = Windows.Visibility.Visible
                ManufChamberImage.Visibility = Windows.Visibility.Hidden
            Case 1 'By Manuf
                UGByManuf(Rno) = True
                ChamberImage.Visibility = Windows.Visibility.Hidden
                ManufChamberImage.Visibility = Windows.Visibility.Visible
        End Select

        ' Refreshes the pond inputs once the stored values and chamber images match the new mode.
        SetupPondInput()

    End Sub

End Class
