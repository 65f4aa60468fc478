' Rebuilds the stage chart from shared arrays indexed by time step, hydrograph number and
' IdfIndex. It first picks a hydrograph number Q and measures how many steps are worth plotting.
' It then adds series for Q, for the pre-dev target with optional critical-time markers, for the
' trial outflow (hydrograph 0), and optionally for a cumulative volume trace on a second axis. The
' x values come from the step length Dur, and are divided by 60 to show hours once the span passes
' 180 minutes. All drawing sits between Reset/BeginUpdate and EndUpdate, and the step count,
' divisor, Q and pre-dev number are then passed to SetupExpTrialGrid.
Imports System.Windows
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits Window

    Sub PlotTrialHyd()

        ' Q is the hydrograph number to plot: the estimated-storage inflow for the current pond
        ' Rno when stage targets are shown, otherwise InflHyd.
        Dim Q As Integer
        If ShowStageTargets = True Then
            Q = EstStorInflow(Rno)
        Else
            Q = InflHyd
        End If

        ' With no positive Q the chart is hidden and the method returns early, so the grid setup
        ' and the IsEligible reset at the end never run.
        If Q <= 0 Then
            StageVDTChart.Visibility = Windows.Visibility.Hidden
            Exit Sub
        Else
            StageVDTChart.Visibility = Windows.Visibility.Visible
        End If

        ' When IsEligible is false, ShowPostHyd is forced on so the trial hydrograph series is
        ' always drawn.
        If IsEligible = False Then
            ShowPostHyd.IsChecked = True
        End If

        Dim nn, SkipTm As Integer
        Dim MaxDT, MaxPts As Integer
        Dim ZoomMax As Integer = 180 'min, max time to display
        Dim MyBrushColor As New SolidColorBrush
        MyBrushColor.Color = ColorConverter.ConvertFromString("#FF4A96C2")
        Dim nperiods As Integer

        ' Reset(True) drops the series and axes from the previous call, and BeginUpdate holds off
        ' redrawing until EndUpdate near the end.
        StageVDTChart.Reset(True)
        StageVDTChart.BeginUpdate()

        'Plot trial hydrograph
        If Q > 0 And Qpk(Q, IdfIndex) > 0 Then

            ' The loop stops at the first step after the peak time where flow has receded. For
            ' Rational, Mod Rational and Manual types that means exactly zero. For other types it
            ' means below 0.5% of peak or below 0.01*SIQFactor; with a peak of 20, the first
            ' post-peak ordinate under 0.1 ends the scan.
            For MaxDT = 1 To Pts
                If HydType(Q) = "Rational" Or HydType(Q) = "Mod Rational" Or HydType(Q) = "Manual" Then
                    If MaxDT * Dur > Tpk(Q, IdfIndex) And Hyd(MaxDT, Q, IdfIndex) = 0 Then GoTo nextl
                Else
                    If MaxDT * Dur > Tpk(Q, IdfIndex) And (Hyd(MaxDT, Q, IdfIndex) < 0.005 * Qpk(Q, IdfIndex) Or Hyd(MaxDT, Q, IdfIndex) < (0.01 * SIQFactor)) Then GoTo nextl
                End If
            Next
nextl:
            ' If no step qualified, the For leaves MaxDT at Pts+1, which is clamped here to Pts-1.
            If MaxDT > Pts Then MaxDT = Pts - 1
            If MaxDT > MaxPts Then MaxPts = MaxDT
        End If

        ' If the Q block above was skipped, MaxDT and MaxPts are still 0 here.
        Dim MaxDTun = 0
        If Qpk(0, IdfIndex) > 0 And Mel(0, IdfIndex) > 0 Then
            For MaxDTun = 1 To Pts
                ' The recession test is repeated on hydrograph 0, the trial outflow.
                If MaxDTun * Dur > Tpk(Q, IdfIndex) And (Hyd(MaxDTun, 0, IdfIndex) < 0.005 * Qpk(0, IdfIndex) Or Hyd(MaxDTun, 0, IdfIndex) < (0.01 * SIQFactor)) Then GoTo nextlun
            Next
nextlun:
            Dim CaptureVol = 0.0!
            ' CaptureVol comes from the highest pond point with a positive DrawDnTm. It is
            ' compared in hours, so with Dur 5 and CaptureVol 6 the outflow span is cut to 6*60/5
            ' = 72 steps, but only while the volume trace is off.
            For X = PondPts To 0 Step -1
                If DrawDnTm(X, Rno) > 0 Then
                    CaptureVol = DrawDnTm(X, Rno)
                    Exit For
                End If
            Next

            'Cap unmitigated hydrograph to length of capture volume
            If CaptureVol > 0 And (MaxDTun * Dur) / 60 > CaptureVol And Not ShowVolCheck.IsChecked Then
                MaxDTun = CaptureVol * 60 / Dur
            End If

            If MaxDTun > Pts Then MaxDTun = Pts - 1 'truncate unmitigated hydrograph to period of analysis
            ' The longer of the two spans sets both MaxDT and MaxPts, so every series below shares
            ' one length.
            If MaxDTun > MaxDT Then
                MaxDT = MaxDTun
                MaxPts = MaxDT
            End If
        End If

        'Set number of periods
        If MaxPts * Dur > ZoomMax Then
            ' nperiods divides minutes into the x values. For example, 40 steps of 5 min gives 200
            ' > 180, so the axis runs in hours.
            nperiods = 60
        Else
            nperiods = 1
        End If

        ' SkipTm is used as the line thickness: 3 for spans of 13 hours or more, else 4.
        If ((MaxPts * Dur) / 60) >= 13 Then
            SkipTm = 3
        Else
            SkipTm = 4
        End If

        ' Arrays are sized MaxDT+1 and index 0 is never filled, so every series starts at (0, 0).
        Dim Hr(), ArrayQ() As Single
        Dim Ymax As Single = 0     'record max obs or sim y-values
        If ShowPostHyd.IsChecked = True Then
            'Plot trial hydrograph
            If Q > 0 And Qpk(Q, IdfIndex) > 0 Then

                ReDim Hr(MaxDT), ArrayQ(MaxDT)
                For nn = 1 To MaxDT
                    Hr(nn) = (nn * Dur) / nperiods
                    ArrayQ(nn) = Hyd(nn, Q, IdfIndex)
                Next
                ' Ymax keeps the largest plotted peak; it sets the height of the critical-time
                ' lines and the y-axis max.
                If Ymax < Qpk(Q, IdfIndex) Then Ymax = Qpk(Q, IdfIndex)

                Dim xyData As Object
                xyData = New C1.WPF.C1Chart.XYDataSeries

                xyData.XValuesSource = Hr
                xyData.ValuesSource = ArrayQ
                If HydName(Q) <> "" Then
                    Dim DisplayName = HydName(Q)
                    If HydNamePrefix(Q) > 0 Then
                        DisplayName = GetHydNamePrefix(HydNamePrefix(Q)) & " " & DisplayName
                    End If
                    xyData.Label = DisplayName
                Else
                    xyData.Label = "Hyd. No. " + Q.ToString
                End If

                xyData.ConnectionStrokeThickness = SkipTm
                xyData.ConnectionStroke = MyBrushColor
                StageVDTChart.Data.Children.Add(xyData)

                ' The gap display mode is chosen from the type of the pre-dev target hydrograph,
                ' EstStorTarget(Rno).
                If HydType(EstStorTarget(Rno)) = "Rational" Or HydType(EstStorTarget(Rno)) = "Mod Rational" Then xyData.Display = C1.WPF.C1Chart.SeriesDisplay.ShowNaNGap

            End If
        End If

        'Plot pre-dev inflow hydrograph
        Dim pre = 0
        ' pre stays 0 unless a target hydrograph with a positive peak exists; that value later
        ' decides IsEligible.
        If EstStorTarget(Rno) > 0 And Qpk(EstStorTarget(Rno), IdfIndex) > 0 Then

            Dim Hr2(), ArrayQ2() As Single
            pre = EstStorTarget(Rno)
            ReDim Hr2(MaxDT), ArrayQ2(MaxDT)
            For nn = 1 To MaxDT
                Hr2(nn) = (nn * Dur) / nperiods
                ArrayQ2(nn) = Hyd(nn, pre, IdfIndex)
            Next
            If Ymax < Qpk(pre, IdfIndex) Then Ymax = Qpk(pre, IdfIndex)

            Dim xyDataPre As Object
            xyDataPre = New C1.WPF.C1Chart.XYDataSeries

            xyDataPre.XValuesSource = Hr2
            xyDataPre.ValuesSource = ArrayQ2
            xyDataPre.Label = "Pre-Dev"
            xyDataPre.ConnectionStrokeThickness = SkipTm
            xyDataPre.ConnectionStroke = Brushes.DarkOliveGreen
            StageVDTChart.Data.Children.Add(xyDataPre)

            If HydType(EstStorTarget(Rno)) = "Rational" Or HydType(EstStorTarget(Rno)) = "Mod Rational" Then xyDataPre.Display = C1.WPF.C1Chart.SeriesDisplay.ShowNaNGap


            ' Two vertical dashed lines (2 on, 2 off) mark CriticalTimeFrom and CriticalTimeTo,
            ' running from 0 up to the Ymax reached so far.
            If IsEligible = True Then
                Dim DashVals2 As Object = New DoubleCollection()
                DashVals2.Add(2)
                DashVals2.Add(2)

                Dim XData(1), YData(1) As Single
                XData(0) = CriticalTimeFrom : XData(1) = CriticalTimeFrom
                YData(0) = 0 : YData(1) = Ymax
                Dim CritStartObj As C1.WPF.C1Chart.XYDataSeries = New C1.WPF.C1Chart.XYDataSeries
                CritStartObj.XValuesSource = XData
                CritStartObj.ValuesSource = YData
                CritStartObj.Label = "Crit Vol Begin"
                CritStartObj.ConnectionStrokeThickness = 1
                CritStartObj.ConnectionStroke = Brushes.Black
                CritStartObj.ConnectionStrokeDashes = DashVals2
                StageVDTChart.Data.Children.Add(CritStartObj)

                Dim XData2(1), YData2(1) As Single
                XData2(0) = CriticalTimeTo : XData2(1) = CriticalTimeTo
                YData2(0) = 0 : YData2(1) = Ymax
                Dim CritEndObj As C1.WPF.C1Chart.XYDataSeries = New C1.WPF.C1Chart.XYDataSeries
                CritEndObj.XValuesSource = XData2
                CritEndObj.ValuesSource = YData2
                CritEndObj.Label = "Crit Vol End"
                CritEndObj.ConnectionStrokeThickness = 1
                CritEndObj.ConnectionStroke = Brushes.Black
                CritEndObj.ConnectionStrokeDashes = DashVals2
                StageVDTChart.Data.Children.Add(CritEndObj)
            End If

        End If

        ' Visibility depends only on the trial and pre-dev peaks; the outflow series below is
        ' still added while the chart is hidden.
        If Ymax > 0 Then
            StageVDTChart.Visibility = Windows.Visibility.Visible
        Else
            StageVDTChart.Visibility = Windows.Visibility.Hidden
        End If

        'Plot unmitigated hydrograph
        If Qpk(0, IdfIndex) > 0 And Mel(0, IdfIndex) > 0 Then
            Dim Hr2(), ArrayQ2() As Single
            ReDim Hr2(MaxDT), ArrayQ2(MaxDT)
            For nn = 1 To MaxDT
                Hr2(nn) = (nn * Dur) / nperiods
                ArrayQ2(nn) = Hyd(nn, 0, IdfIndex)
            Next

            Dim xyDataUn As Object
            xyDataUn = New C1.WPF.C1Chart.XYDataSeries

            xyDataUn.XValuesSource = Hr2
            xyDataUn.ValuesSource = ArrayQ2
            xyDataUn.Label = "Trial Outflow"
            xyDataUn.ConnectionStrokeThickness = SkipTm
            xyDataUn.ConnectionStroke = Brushes.Crimson
            StageVDTChart.Data.Children.Add(xyDataUn)

        ElseIf Qpk(0, IdfIndex) = -1 Then
            Dim LastPt = 0
            For nn = Pts To 0 Step -1
                If Hyd(nn, 0, IdfIndex) > 0 Then
                    LastPt = nn
                    Exit For
                End If
            Next
            If LastPt > 2 Then
                Dim Hr2(), ArrayQ2() As Single
                ReDim Hr2(LastPt), ArrayQ2(LastPt)
                For nn = 1 To LastPt
                    Hr2(nn) = (nn * Dur) / nperiods
                    ArrayQ2(nn) = Hyd(nn, 0, IdfIndex)
                Next

                Dim xyDataUn As Object
                xyDataUn = New C1.WPF.C1Chart.XYDataSeries

                xyDataUn.XValuesSource = Hr2
                xyDataUn.ValuesSource = ArrayQ2
                xyDataUn.Label = "Trial Outflow"
                xyDataUn.ConnectionStrokeThickness = SkipTm * 1.5
                xyDataUn.ConnectionStroke = Brushes.Gold
                StageVDTChart.Data.Children.Add(xyDataUn)
            End If
        End If

        'Experimental: Plot volume traces.
        If ShowVolCheck.IsChecked = True And Vol(0, IdfIndex) > 0 Then
            Dim CapVol As Single = 0.0!
            Dim VolArray(), VolHr() As Single
            ReDim VolArray(MaxDT), VolHr(MaxDT)
            For nn = 1 To MaxDT
                VolHr(nn) = (nn * Dur) / nperiods
                CapVol += Hyd(nn, 0, IdfIndex) * Dur * 60
                VolArray(nn) = (CapVol / Vol(0, IdfIndex)) * 100
            Next

            'Set new axis
            Dim VolumeAxisY As C1.WPF.C1Chart.Axis = New C1.WPF.C1Chart.Axis()
            ' The extra axis sits on the far side, and the series binds to it through the name
            ' VAxisY.
            VolumeAxisY.AxisType = C1.WPF.C1Chart.AxisType.Y
            VolumeAxisY.Position = C1.WPF.C1Chart.AxisPosition.Far
            VolumeAxisY.Title = "Vol (%)"
            VolumeAxisY.Name = "VAxisY"
            VolumeAxisY.Min = 0
            VolumeAxisY.Max = 100
            StageVDTChart.View.Axes.Add(VolumeAxisY)

            Dim xyData As Object = New C1.WPF.C1Chart.XYDataSeries()
            xyData.XValuesSource = VolHr
            xyData.ValuesSource = VolArray
            xyData.Label = "Trial Volume"
            xyData.ConnectionStrokeThickness = SkipTm
            xyData.ConnectionStroke = Brushes.OliveDrab
            StageVDTChart.Data.Children.Add(xyData)
            xyData.AxisY = "VAxisY"
        End If

        ' Adds zoom and pan; this is done again on every rebuild after the reset.
        StageVDTChart.Actions.Add(New C1.WPF.C1Chart.ZoomAction())
        StageVDTChart.Actions.Add(New C1.WPF.C1Chart.TranslateAction())

        StageVDTChart.View.AxisY.MinScale = 1
        StageVDTChart.View.AxisY.Scale = 1
        StageVDTChart.View.AxisY.Value = 0.5
        StageVDTChart.View.AxisX.MinScale = 0.001

        'Set Y-axis max above the peak flow
        For i As Single = 1.15 To 2 Step 0.05
            ' Takes the first multiplier from 1.15 to 2 whose truncated product exceeds Ymax. Ymax
            ' 10 gives 11, and Ymax 3 gives 4 at 1.35. If none qualifies, as with Ymax 0, the max
            ' is left unchanged.
            If Fix(Ymax * i) > Ymax Then
                StageVDTChart.View.AxisY.AutoMax = False
                StageVDTChart.View.AxisY.Max = Fix(Ymax * i)
                Exit For
            End If
        Next

        'Have X-axis start at time zero
        StageVDTChart.View.AxisX.AutoMin = False
        StageVDTChart.View.AxisX.Min = 0

        StageVDTChart.View.AxisX.AutoMax = True
        ' TotTm is the span in minutes. Minute spans of 30 or more get ticks every 2 and 10, with
        ' the max rounded up to the next 10 (95 becomes 100). Spans over 1560 min match no case
        ' and keep the current units.
        Dim TotTm As Integer = MaxDT * Dur
        Select Case TotTm
            Case Is <= ZoomMax
                If nperiods = 1 Then
                    If TotTm >= 30 Then
                        StageVDTChart.View.AxisX.MinorUnit = 2
                        StageVDTChart.View.AxisX.MajorUnit = 10
                        If Fix(TotTm / 10) * 10 < TotTm Then
                            StageVDTChart.View.AxisX.AutoMax = False
                            StageVDTChart.View.AxisX.Max = (Fix(TotTm / 10) + 1) * 10
                        End If
                    End If
                Else
                    StageVDTChart.View.AxisX.MinorUnit = 0.1
                    StageVDTChart.View.AxisX.MajorUnit = 1
                End If
            Case Is <= 360
                StageVDTChart.View.AxisX.MinorUnit = 0.1
                StageVDTChart.View.AxisX.MajorUnit = 1
            Case Is <= 780
                StageVDTChart.View.AxisX.MinorUnit = 0.25
                StageVDTChart.View.AxisX.MajorUnit = 1
            Case Is <= 1560
                StageVDTChart.View.AxisX.MinorUnit = 0.5
                StageVDTChart.View.AxisX.MajorUnit = 1
        End Select

        'Chart properties
        StageVDTChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        StageVDTChart.View.AxisX.MinorGridStrokeThickness = 0.5
        StageVDTChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        StageVDTChart.View.AxisX.MajorGridStrokeDashes = Nothing
        StageVDTChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        StageVDTChart.View.AxisY.MajorGridStrokeDashes = Nothing

        StageVDTChart.View.AxisX.MajorTickHeight = 6
        StageVDTChart.View.AxisX.MinorTickHeight = 4
        StageVDTChart.View.AxisY.MajorTickHeight = 6
        StageVDTChart.View.AxisY.MinorTickHeight = 4

        If nperiods = 1 Then
            StageVDTChart.View.AxisX.Title = "Time (min)"
        Else
            StageVDTChart.View.AxisX.Title = "Time (hrs)"
        End If
        StageVDTChart.View.AxisY.Title = "Q (" & UnitQ & ")"

        C1.WPF.C1Chart.LineAreaOptions.SetOptimizationRadius(StageVDTChart, 1)

        StageVDTChartTitle.Visibility = Windows.Visibility.Visible
        ' The title reports the outflow volume or peak when an outflow exists, otherwise the named
        ' Q hydrograph peak.
        If Qpk(0, IdfIndex) > 0 And Mel(0, IdfIndex) > 0 Then
            If ShowVolCheck.IsChecked = True And Vol(0, IdfIndex) > 0 Then
                StageVDTChartTitle.Text = "Trial Route - " & GetReturnPeriod(IdfIndex) & "-yr, Vol = " & Format(Vol(0, IdfIndex), AcreFormat) & " " & UnitVol
            Else
                StageVDTChartTitle.Text = "Trial Route - " & GetReturnPeriod(IdfIndex) & "-yr, Qp = " & Format(Qpk(0, IdfIndex), UnitFormat) & " " & UnitQ
            End If
        ElseIf Q > 0 And Qpk(Q, IdfIndex) > 0 Then
            Dim Dname = HydName(Q)
            If HydNamePrefix(Q) > 0 Then
                Dname = GetHydNamePrefix(HydNamePrefix(Q)) & " " & Dname
            End If
            StageVDTChartTitle.Text = Dname & " - " & GetReturnPeriod(IdfIndex) & "-yr, Qp = " & Format(Qpk(Q, IdfIndex), UnitFormat) & " " & UnitQ
        End If

        StageVDTChart.ChartType = C1.WPF.C1Chart.ChartType.XYPlot
        UpdateScrollbars()

        StageVDTChart.EndUpdate()

        ' Clearing IsEligible when no pre-dev series was drawn makes the next call force
        ' ShowPostHyd. The grid is then built with the same step count, time divisor, Q and
        ' pre-dev number used for the chart.
        If pre = 0 Then IsEligible = False

        'Update the exp trial hyd grid
        SetupExpTrialGrid(MaxDT, nperiods, Q, pre)

    End Sub


End Class
