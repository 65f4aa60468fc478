' Draws the current hydrograph on the estimated-storage chart, with its target-flow line and
' required-storage hatching, and runs the hydrology input panel around it. The OK button first
' checks the grid inputs for hydrograph HyNo and clears its arrays. It then runs the rational,
' modified rational or SCS computation chosen by HydType and finds the end point. Last it
' refreshes the input grid, the plot and the output grid, in that order. Cell edits and combo
' changes store a single value, set HyCurrentCalc to False and replot, so PlotHy hides the chart
' until OK recomputes. All state lives in shared arrays indexed by hydrograph number and time
' step.
Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Builds every series from HydrographFlows and HyStor for hydrograph HyNo, then sets the axes,
    ''' grid lines and title. Each time step is Dur minutes long. The plot ends at X, the first step
    ''' past the peak where flow dies out, and X also decides whether time is shown in minutes or
    ''' hours.
    ''' </summary>
    Sub PlotHy()

        ' X is not reset when there is no hydrograph or no peak, so in that case it stays 0 and
        ' MaxTime below is 0.
        Dim X, I, IHyd As Integer
        Dim HydMaxY, Ymax As Single

        IHyd = 0
        HydMaxY = 0.0F

        'Estimated Storage ******************************************

        Dim BlueColor As New SolidColorBrush()
        Dim ColorInput = ColorConverter.ConvertFromString("#FF4A96C2")
        BlueColor.Color = CType(ColorInput, Color)

        EstStorChart.Reset(True)
        EstStorChart.BeginUpdate()

        ' SecondaryIndex is always HyNo here, so QT(HyNo) and MRStor(HyNo) below read the same
        ' entries as QT(SecondaryIndex).
        SecondaryIndex = HyNo

        'set max hyd pt for plotting
        If SecondaryIndex > 0 And Qpk(SecondaryIndex) > 0 Then
            For X = 1 To Pts
                ' Types 1 and 2 end at the first post-peak step whose flow is exactly 0. Type 3
                ' ends at the first post-peak step below 0.5% of Qpk; with Qpk = 40, that is the
                ' first flow under 0.2.
                Select Case HydType(SecondaryIndex)
                    Case 1, 2
                        If X * Dur > Tpk(SecondaryIndex) And HydrographFlows(X, SecondaryIndex) = 0 Then Exit For
                    Case 3
                        If X * Dur > Tpk(SecondaryIndex) And HydrographFlows(X, SecondaryIndex) < 0.005 * Qpk(SecondaryIndex) Then Exit For
                End Select
            Next
            ' If no cutoff is found, the For loop leaves X at Pts + 1. That, or a cutoff at Pts,
            ' is pulled back to Pts - 1 to leave room for the HyStor(I + 1) look-ahead below.
            If X >= Pts Then X = Pts - 1
            If X > IHyd Then
                IHyd = X
            End If
        End If

        'change x-units?
        If IHyd * Dur > MinTrigger Then
            TimeUnits = 60
        Else
            TimeUnits = 1
        End If
        ' IHyd is cleared only to be set again from the same X, so the storage plot uses the same
        ' cutoff as the time-unit choice.
        IHyd = 0

        'Estimated Storage Plot*******************************************************************
        If SecondaryIndex > 0 And Qpk(SecondaryIndex) > 0 Then
            ' The arrays run from 0 to X. Index 0 is never filled, so each series starts at (0,
            ' 0).
            Dim HydYvals(X), HydXvals(X) As Single
            If X > IHyd Then
                IHyd = X
            End If

            For I = 1 To X
                ' The step index becomes a time in the chosen units; step 12 with Dur = 5 and
                ' TimeUnits = 60 plots at 1 hour.
                HydXvals(I) = I * Dur / TimeUnits
                HydYvals(I) = HydrographFlows(I, SecondaryIndex)
            Next
            If HydMaxY < Qpk(SecondaryIndex) Then
                HydMaxY = Qpk(SecondaryIndex)
            End If
            'plot hydrograph
            Dim series1 As New XYDataSeries()
            series1.XValuesSource = HydXvals
            series1.ValuesSource = HydYvals
            If HyId(SecondaryIndex) = "" Then
                series1.Label = "Inflow"
            Else
                series1.Label = HyId(SecondaryIndex)
            End If
            series1.ConnectionStrokeThickness = 4
            series1.ConnectionStroke = BlueColor

            Dim StorYvals(X), StorXvals(X) As Single
            Dim TieX, TieY As Single
            TieY = 0
            TieX = 0
            'find intersection of hydrograph and qt
            For I = 1 To X
                If I * Dur > Tpk(SecondaryIndex) And HydrographFlows(I, SecondaryIndex) <= QT(SecondaryIndex) Then
                    If Math.Abs(HydrographFlows(I, SecondaryIndex) - QT(SecondaryIndex)) < Math.Abs(HydrographFlows(I - 1, SecondaryIndex) - QT(SecondaryIndex)) Then
                        TieY = HydrographFlows(I, SecondaryIndex)
                        TieX = I * Dur / TimeUnits
                    Else
                        TieY = HydrographFlows(I - 1, SecondaryIndex)
                        TieX = (I - 1) * Dur / TimeUnits
                    End If
                    Exit For
                End If

            Next

            'plot tgt Q and est'd stor
            If QT(HyNo) > 0 And MRStor(HyNo) > 0 Then

                'qt
                For I = 1 To X
                    StorXvals(I) = (I * Dur / TimeUnits)
                    ' Steps where both this and the next storage value are 0 become NaN, which
                    ' with ShowNaNGap breaks the line. The target-Q line then shows only where
                    ' storage was computed, and a lone 0 before nonzero storage still anchors the
                    ' line.
                    If HyStor(I, SecondaryIndex) = 0 And HyStor(I + 1, SecondaryIndex) = 0 Then
                        StorYvals(I) = Single.NaN
                    Else
                        StorYvals(I) = HyStor(I, SecondaryIndex)
                    End If
                Next
                Dim QTseries1 As New XYDataSeries()
                QTseries1.XValuesSource = StorXvals
                QTseries1.ValuesSource = StorYvals
                QTseries1.Label = "Target Q"
                QTseries1.ConnectionStrokeThickness = 3
                QTseries1.ConnectionStroke = Brushes.Crimson

                'determine and plot stor
                Dim CSeries As New XYDataSeries()

                ' Each step up to the tie point uses three slots: a lower point, the hydrograph
                ' flow above it, and a NaN break. These draw separate vertical strokes that shade
                ' the storage area. For a tie at step 4 the bound is 12, and the last stroke fills
                ' slots 10 to 12.
                Dim CStorY(CInt(TieX * TimeUnits / Dur * 3)), CStorX(CInt(TieX * TimeUnits / Dur * 3)) As Single
                Dim IX As Integer = -2
                Dim mcf As Integer = 1
                ' On long hydrographs of 300 or more steps, only every fifth step is stroked, to
                ' thin the shading.
                If X >= 300 Then mcf = 5

                CSeries.XValuesSource = CStorX
                CSeries.ValuesSource = CStorY
                CSeries.ConnectionStrokeThickness = 1
                CSeries.Label = "Req'd Stor"

                For I = 1 To CInt(TieX * TimeUnits / Dur) Step mcf

                    IX += 3
                    ' The stroke starts at the storage value when it lies below the flow and
                    ' storage is either positive or about to begin. It starts at 0 when storage is
                    ' 0 under positive flow. Otherwise it starts at the flow itself, giving a
                    ' zero-length stroke.
                    If HyStor(I, SecondaryIndex) < HydrographFlows(I, SecondaryIndex) And (HyStor(I, SecondaryIndex) > 0 Or HyStor(I, SecondaryIndex) = 0 And HyStor(I + 1, SecondaryIndex) > 0) Then
                        CStorY(IX) = HyStor(I, SecondaryIndex)
                    Else

                        If HyStor(I, SecondaryIndex) = 0 And HydrographFlows(I, SecondaryIndex) > 0 Then
                            CStorY(IX) = 0

                            'define other points
                        Else
                            CStorY(IX) = HydrographFlows(I, SecondaryIndex)
                        End If
                    End If

                    CStorX(IX) = I * Dur / TimeUnits

                    CStorY(IX + 1) = HydrographFlows(I, SecondaryIndex)
                    CStorX(IX + 1) = I * Dur / TimeUnits
                    CStorY(IX + 2) = Single.NaN
                    CStorX(IX + 2) = Single.NaN

                Next

                EstStorChart.Data.Children.Add(series1)
                CSeries.ConnectionStroke = BlueColor
                EstStorChart.Data.Children.Add(CSeries)
                ' ShowNaNGap makes the NaN slots break the line instead of joining across them.
                CSeries.Display = SeriesDisplay.ShowNaNGap
                EstStorChart.Data.Children.Add(QTseries1)
                QTseries1.Display = SeriesDisplay.ShowNaNGap

            Else

                EstStorChart.Data.Children.Add(series1)
            End If

            If HydType(SecondaryIndex) = 1 Or HydType(SecondaryIndex) = 2 Or HydType(SecondaryIndex) = 3 Then
                series1.Display = SeriesDisplay.ShowNaNGap
            End If
        End If

        ' A stale result (HyCurrentCalc False) or a zero peak hides the chart and shows the
        ' empty-plot message instead.
        If HydMaxY > 0 And HyCurrentCalc(HyNo) = True Then
            EstStorChart.Visibility = Windows.Visibility.Visible
            HydDockPanel.Visibility = Windows.Visibility.Visible

        Else
            EstStorChart.Visibility = Windows.Visibility.Hidden
            HydDockPanel.Visibility = Windows.Visibility.Hidden
            NothingToPlot("Hydrology")
        End If

        'zoom/pan
        EstStorChart.Actions.Add(New ZoomAction())
        EstStorChart.Actions.Add(New TranslateAction())

        'reset view
        EstStorChart.View.AxisY.MinScale = 1
        EstStorChart.View.AxisY.Scale = 1
        EstStorChart.View.AxisY.Value = 0.5
        EstStorChart.View.AxisX.MinScale = 0.001

        'Estimated storage chart
        For Ymax = 1.15 To 2.0 Step 0.05
            If Fix(HydMaxY * Ymax) > HydMaxY Then
                EstStorChart.View.AxisY.AutoMax = False
                EstStorChart.View.AxisY.Max = CDbl(Fix(HydMaxY * Ymax))
                Exit For
            End If
        Next

        EstStorChart.View.AxisX.AutoMin = False
        EstStorChart.View.AxisX.Min = 0
        EstStorChart.View.AxisX.AutoMax = True

        ' MaxTime is the cutoff span in minutes. The bands below at 360, 780 and 1560 minutes are
        ' 6, 13 and 26 hours. Longer spans keep the chart's default tick spacing.
        Dim MaxTime As Integer = X * Dur

        If MaxTime <= MinTrigger Then

            If TimeUnits = 1 Then
                'minutes 7.5, 15, 30 min
                If MaxTime >= 30 Then
                    EstStorChart.View.AxisX.MinorUnit = 2
                    EstStorChart.View.AxisX.MajorUnit = 10
                    ' Rounds the axis end up to the next 10 minutes; 47 minutes gives Fix(4.7) =
                    ' 4, so the maximum becomes 50.
                    If Fix(MaxTime / 10) * 10 < MaxTime Then
                        EstStorChart.View.AxisX.AutoMax = False
                        EstStorChart.View.AxisX.Max = (Fix(MaxTime / 10) + 1) * 10
                    End If
                End If
            Else
                'hours 0.25, 0.5, 1, 2 hrs
                EstStorChart.View.AxisX.MinorUnit = 0.1
                EstStorChart.View.AxisX.MajorUnit = 1
            End If

        ElseIf MaxTime <= 360 Then
            'hours 0.25, 0.5, 1, 2 hrs
            EstStorChart.View.AxisX.MinorUnit = 0.1
            EstStorChart.View.AxisX.MajorUnit = 1

        ElseIf MaxTime <= 780 Then
            EstStorChart.View.AxisX.MinorUnit = 0.25
            EstStorChart.View.AxisX.MajorUnit = 1

        ElseIf MaxTime <= 1560 Then
            'hours 0.5, 1, 2, 6
            EstStorChart.View.AxisX.MinorUnit = 0.5
            EstStorChart.View.AxisX.MajorUnit = 1
        End If

        'ticks
        EstStorChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        EstStorChart.View.AxisX.MinorGridStrokeThickness = 0.5
        EstStorChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        EstStorChart.View.AxisX.MajorGridStrokeDashes = Nothing
        EstStorChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        EstStorChart.View.AxisY.MajorGridStrokeDashes = Nothing
        EstStorChart.View.AxisX.MajorTickHeight = 6
        EstStorChart.View.AxisX.MinorTickHeight = 4
        EstStorChart.View.AxisY.MajorTickHeight = 6
        EstStorChart.View.AxisY.MinorTickHeight = 4

        'labels
        If TimeUnits = 1 Then
            EstStorChart.View.AxisX.Title = "Time (min)"
        Else
            EstStorChart.View.AxisX.Title = "Time (hrs)"
        End If
        EstStorChart.View.AxisY.Title = "Q (" & UnitQ & ")"

        LineAreaOptions.SetOptimizationRadius(EstStorChart, 1)

        EstStorChartTitle.Visibility = Windows.Visibility.Visible
        ' The title always shows ID, return period and peak flow; estimated storage is added only
        ' when it is positive.
        EstStorChartTitle.Text = HyId(SecondaryIndex) & " - " & GetReturnPeriod(RtnPd(SecondaryIndex)) & "-yr, Qp = " & Format(Qpk(SecondaryIndex), UnitFormat) & " " & UnitQ

        If MRStor(SecondaryIndex) > 0 Then
            EstStorChartTitle.Text = EstStorChartTitle.Text & " | Est'd Stor = " & Format(MRStor(SecondaryIndex), FormatVol(MRStor(SecondaryIndex))) & " " & UnitVol
        End If

        EstStorChart.ChartType = ChartType.Area
        EstStorChart.EndUpdate()


    End Sub

    ''' <summary>
    ''' Validation stops at the first bad field, shows a message and selects that grid row, leaving
    ''' the hydrograph marked stale. HyCurrentCalc is set True only after all checks pass and the
    ''' arrays are cleared. This means a failed run never plots old data as current.
    ''' </summary>
    Private Sub ButHyOk_Click(sender As Object, e As RoutedEventArgs) Handles ButHyOk.Click

        HyCurrentCalc(HyNo) = False
        HyId(HyNo) = HyInputGrid.Item(0, 0)
        UpdateHydList()

        If HydType(HyNo) = 0 Then
            Msg = "Please choose a hydrograph type"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            ' Grid row numbers used for selection follow the input layout: 1 type, 3 area, 4
            ' coefficient, 6 Tc, 8 return period, 10 target Q, 12 MRSDF.
            HyInputGrid.Select(1, 0)
            Exit Sub
        End If

        'If DA or C has changed, redo hyd, hydstor, qpk, tpk, & pcthyd
        'Check input errors
        DArea(HyNo) = Val(HyInputGrid.Item(3, 0))

        If DArea(HyNo) <= 0 Then
            Msg = "Drainage Area must be > 0"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            HyInputGrid.Select(3, 0)
            Exit Sub
        End If

        RunoffCoefficients(HyNo) = Val(HyInputGrid.Item(4, 0))
        ' C must lie from 0 to 1 for types 1 and 2, and the curve number above 0 and up to 100
        ' for type 3. A value outside its range is reset to 0.
        Select Case HydType(HyNo)
            Case 1, 2
                If RunoffCoefficients(HyNo) < 0 Or RunoffCoefficients(HyNo) > 1 Then
                    RunoffCoefficients(HyNo) = 0
                    Msg = "Invalid Runoff Coefficient"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    HyInputGrid.Select(4, 0)
                    Exit Sub
                End If

            Case 3
                If RunoffCoefficients(HyNo) <= 0 Or RunoffCoefficients(HyNo) > 100 Then
                    RunoffCoefficients(HyNo) = 0
                    Msg = "Invalid Curve Number"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    HyInputGrid.Select(4, 0)
                    Exit Sub
                End If
        End Select

        TcMethod(HyNo) = Tccmb.SelectedIndex
        TimeOfConcentration(HyNo) = Val(HyInputGrid.Item(6, 0))
        ' Tc is snapped to a whole number of steps. With Dur = 5, a value of 12 gives 2.4, which
        ' rounds to 2, so Tc becomes 10. CInt rounds halves to even, so 12.5 gives 2.5, which
        ' rounds to 2, also 10.
        TimeOfConcentration(HyNo) = CInt(TimeOfConcentration(HyNo) / Dur) * Dur
        If TimeOfConcentration(HyNo) < MinTc Then TimeOfConcentration(HyNo) = MinTc

        RtnPd(HyNo) = HyFrequencycmb.SelectedIndex

        ' Index 0 of the return-period combo means no selection.
        If RtnPd(HyNo) = 0 Then
            Msg = "Please select a Return Period"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            HyInputGrid.Select(8, 0)
            Exit Sub
        End If

        QT(HyNo) = Val(HyInputGrid.Item(10, 0))
        If QT(HyNo) < 0 Then QT(HyNo) = 0
        MRSDF(HyNo) = Val(HyInputGrid.Item(12, 0))
        If MRSDF(HyNo) < 1 Then MRSDF(HyNo) = 1

        ' Results from any earlier run are zeroed, so a shorter new hydrograph leaves no old tail
        ' in HydrographFlows or HyStor.
        For SharedIndex = 1 To Pts
            HydrographFlows(SharedIndex, HyNo) = 0
            HyStor(SharedIndex, HyNo) = 0
        Next
        Qpk(HyNo) = 0
        Tpk(HyNo) = 0
        Vol(HyNo) = 0
        MRStor(HyNo) = 0
        NPointsHy(HyNo) = 0
        HyCurrentCalc(HyNo) = True

        Select Case HydType(HyNo)

            Case 1
                ComputeRatHyd()

            Case 2
                PreModRat()
                ComputeModRatHyd()

            Case 3
                ' SCS hydrographs take the first storm with ActiveStorm set. StormIndex is set to
                ' it before BuildStormArrays runs. With none active, the result is marked stale
                ' and the replot hides the chart.
                StormIndex = 0
                For SharedIndex = 1 To NoStorms
                    If ActiveStorm(SharedIndex) = True Then
                        StormIndex = SharedIndex
                        Exit For
                    End If
                Next
                If StormIndex = 0 Then
                    MessageBox.Show("There are no activated storms.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    HyCurrentCalc(HyNo) = False
                    PlotHy()
                    UpdateHyOutputGrid()
                    Exit Sub

                Else
                    BuildStormArrays()
                End If
                ComputeSCSHyd()

        End Select

        'find NPtsHy
        If Qpk(HyNo) > 0 Then
            For SharedIndex = 1 To Pts
                ' NPointsHy is the first step after the peak step where flow is exactly 0. With
                ' Tpk = 32 and Dur = 5, the search must pass 6.4, so it starts counting at step 7.
                ' It stays 0 if no such step exists.
                If HydrographFlows(SharedIndex, HyNo) = 0 And SharedIndex > Tpk(HyNo) / Dur Then
                    NPointsHy(HyNo) = SharedIndex
                    Exit For
                End If
            Next
        End If

        UpdateHyInputGrid()

        PlotHy()
        UpdateHyOutputGrid()

    End Sub

    ''' <summary>
    ''' Each edited row is parsed with Val, clamped to its allowed range and written back formatted,
    ''' so the grid always shows the stored value.
    ''' </summary>
    Private Sub HyInputGrid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles HyInputGrid.CellEditEnded

        Dim I = HyInputGrid.Selection.TopRow
        Select Case I

            Case 0
                'potentially blank ID?
                HyId(HyNo) = HyInputGrid.Item(I, 0)
                UpdateHydList()

            Case 3
                ' Without registration, any area edit is replaced by a fixed value that depends on
                ' the type and unit system, and an asterisk is added to mark it.
                If My.Settings.IsReg = False Then
                    Select Case HydType(HyNo)
                        Case 1, 2
                            If GoMetric Then
                                DArea(HyNo) = 3
                            Else
                                DArea(HyNo) = 5
                            End If

                        Case 3
                            If GoMetric Then
                                DArea(HyNo) = 4
                            Else
                                DArea(HyNo) = 10
                            End If
                    End Select
                    HyInputGrid.Item(I, 0) = Format(DArea(HyNo), UnitFormat) & "*"
                Else

                    DArea(HyNo) = Val(HyInputGrid.Item(I, 0))
                    HyInputGrid.Item(I, 0) = Format(DArea(HyNo), UnitFormat)
                End If
                ' Val returns 0 for text it cannot read, so a blank or non-numeric area is stored
                ' as 0. OK then rejects it.
                If DArea(HyNo) < 0 Then DArea(HyNo) = 0

            Case 4
                RunoffCoefficients(HyNo) = Val(HyInputGrid.Item(I, 0))
                Select Case HydType(HyNo)
                    Case 1, 2
                        If RunoffCoefficients(HyNo) < 0 Or RunoffCoefficients(HyNo) > 1 Then
                            RunoffCoefficients(HyNo) = 0
                        End If
                        HyInputGrid.Item(I, 0) = Format(RunoffCoefficients(HyNo), "0.00")

                    Case 3
                        If RunoffCoefficients(HyNo) <= 0 Or RunoffCoefficients(HyNo) > 100 Then
                            RunoffCoefficients(HyNo) = 0
                        End If
                        HyInputGrid.Item(I, 0) = Format(RunoffCoefficients(HyNo), "0")

                End Select

            Case 6
                TimeOfConcentration(HyNo) = Val(HyInputGrid.Item(I, 0))
                TimeOfConcentration(HyNo) = CInt(TimeOfConcentration(HyNo) / Dur) * Dur
                If TimeOfConcentration(HyNo) < MinTc Then TimeOfConcentration(HyNo) = MinTc
                HyInputGrid.Item(I, 0) = Format(TimeOfConcentration(HyNo), "0")

            Case 8
                'cmb sets boxes, panel handles

            Case 10
                QT(HyNo) = Val(HyInputGrid.Item(I, 0))
                If QT(HyNo) < 0 Then QT(HyNo) = 0
                HyInputGrid.Item(I, 0) = Format(QT(HyNo), UnitFormat)

            Case 12
                MRSDF(HyNo) = Val(HyInputGrid.Item(I, 0))
                If MRSDF(HyNo) < 1 Then MRSDF(HyNo) = 1
                HyInputGrid.Item(I, 0) = Format(MRSDF(HyNo), "0.00")

        End Select

        ' Only rows 1 to 10 make the result stale and trigger a replot. Edits to the ID (0) and
        ' MRSDF (12) do not.
        If I > 0 And I <= 10 Then
            'mark for evaluation
            HyCurrentCalc(HyNo) = False

            INeedSaved = True


            'update applicable text fields
            NPointsHy(HyNo) = 0

            'update plot
            PlotHy()

            'clear output fields
            UpdateHyOutputGrid()

        End If

    End Sub

    Private Sub HyFrequencycmb_DropDownClosed(sender As Object, e As EventArgs) Handles HyFrequencycmb.DropDownClosed

        ' Reopening the list without changing the choice does nothing, which avoids marking a
        ' computed result stale.
        If HyFrequencycmb.SelectedIndex = RtnPd(HyNo) Then Exit Sub

        RtnPd(HyNo) = HyFrequencycmb.SelectedIndex

        UpdateHydList()

        HyCurrentCalc(HyNo) = False
        UpdateHyInputGrid()

        NPointsHy(HyNo) = 0
        UpdateHyOutputGrid()

        PlotHy()
        ' After a new return period, focus moves to the target-Q row.
        HyInputGrid.Select(10, 0, False)

    End Sub

    Private Sub HyTypecmb_DropDownClosed(sender As Object, e As EventArgs) Handles HyTypecmb.DropDownClosed

        If HyTypecmb.SelectedIndex = HydType(HyNo) Then Exit Sub

        HydType(HyNo) = HyTypecmb.SelectedIndex

        UpdateHydList()

        HyCurrentCalc(HyNo) = False
        UpdateHyInputGrid()

        NPointsHy(HyNo) = 0
        UpdateHyOutputGrid()

        PlotHy()
        ' After a new type, focus moves to the drainage-area row, whose limits and demo value
        ' depend on the type.
        HyInputGrid.Select(3, 0, False)
    End Sub

    Private Sub BtnHyRefresh_Click(sender As Object, e As RoutedEventArgs) Handles BtnHyRefresh.Click
        PlotHy()
    End Sub

    Private Sub MenuSaveEstStor_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveEstStor.Click
        ' Export is skipped when CheckTrial returns False.
        If CheckTrial() = False Then Exit Sub
        Dim dlg = New SaveFileDialog() With {
             .Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"}
        ' ShowDialog returns a nullable Boolean; a cancelled dialog gives False and nothing is
        ' written.
        If dlg.ShowDialog() Then
            Using stream = dlg.OpenFile()
                ' The extension of the chosen name, not the selected filter, decides the format. A
                ' name not ending in ".jpg" or ".bmp" (in any case) is written as PNG.
                If dlg.SafeFileName.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) Then
                    C1.WPF.C1Chart.Extended.Export.SaveImage(EstStorChart, stream, C1.WPF.C1Chart.Extended.ImageFormat.Jpg)
                ElseIf dlg.SafeFileName.EndsWith(".bmp", StringComparison.OrdinalIgnoreCase) Then
                    C1.WPF.C1Chart.Extended.Export.SaveImage(EstStorChart, stream, C1.WPF.C1Chart.Extended.ImageFormat.Bmp)
                Else
                    C1.WPF.C1Chart.Extended.Export.SaveImage(EstStorChart, stream, C1.WPF.C1Chart.Extended.ImageFormat.Png)
                End If
            End Using
        End If
    End Sub

    Private Sub MenuExportHyGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportHyGrid.Click
        ExportGrid("HyOutputGrid")

    End Sub

    Private Sub MenuCopyHyGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyHyGrid.Click
        ' Cell mode is set only for the copy, and all rows but the last column are selected.
        ' CellRange is restored afterwards.
        HyOutputGrid.SelectionMode = SelectionMode.Cell
        HyOutputGrid.Select(0, 0, HyOutputGrid.Rows.Count - 1, HyOutputGrid.Columns.Count - 2, False)

        HyOutputGrid.Copy()
        HyOutputGrid.SelectionMode = SelectionMode.CellRange
        Msg = "Hydrology Output Grid has been copied to the Windows Clipboard"
        MessageBox.Show(Msg, "Copy Output Table", MessageBoxButton.OK)

    End Sub

    Private Sub MenuSaveHyPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveHyPlot.Click
        SaveChart("Hydrology")
    End Sub

    Private Sub MenuClearHydList_Click(sender As Object, e As RoutedEventArgs) Handles MenuClearHydList.Click
        ClearHydrology()
    End Sub
End Class
