Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits Window

    '===============================================================================================
    'SELECT HYDROGRAPH TO PLOT
    '===============================================================================================

#Region "Stage Duration Discharge"
    Public Sub PlotTrialHyd()
        ' This local shadows the field; in stage-target mode the inflow comes from
        ' EstStorInflow(Rno) rather than the field.
        Dim InflHyd As Integer
        If ShowStageTargets = True Then
            InflHyd = EstStorInflow(Rno)
        Else
            InflHyd = Me.InflHyd
        End If

        ' Without an inflow hydrograph nothing is plotted, not even the trial outflow.
        If InflHyd > 0 Then
            StageVDTChart.Visibility = Windows.Visibility.Visible
        Else
            StageVDTChart.Visibility = Windows.Visibility.Hidden
            Exit Sub
        End If

        Dim Ptsv As Integer
        Dim v As Integer
        Dim MaxV As Integer = 0
        Dim MaxPts As Integer = 0
        Dim MaxVisPts As Integer = 0
        Dim MaxQp As Single = 0
        Dim MaxTime As Integer = 180
        Dim PDecPts As Integer
        Dim XTC() As Single
        Dim XAxis() As Single
        Dim ColorSkyBlue As New SolidColorBrush
        ColorSkyBlue.Color = CType(ColorConverter.ConvertFromString("#FF4A96C2"), Color)

        ' Each call adds series and possibly a volume axis, so the chart is cleared first.
        Me.StageVDTChart.Reset(True)
        StageVDTChart.BeginUpdate()

        'first find which hyd has longer duration
        If InflHyd > 0 And Qpk(InflHyd, IdfIndex) > 0 Then
            Ptsv = Pts
            For v = 1 To Ptsv
                'make sure drawdown time is fully realized FOR NON-ROUTING METHODS
                Select Case HydType(InflHyd)
                    Case Is = "Rational", "Mod Rational", "Manual"
                        ' Rational, Mod Rational and Manual hydrographs end at the first zero
                        ' after the peak; others end once flow drops below 0.5% of peak or below
                        ' 0.01 * SIQFactor, e.g. under 0.2 for a peak of 40.
                        If (v * Dur) > Tpk(InflHyd, IdfIndex) And Hyd(v, InflHyd, IdfIndex) = 0 Then
                            Exit For
                        End If
                    Case Else
                        If (v * Dur) > Tpk(InflHyd, IdfIndex) And (Hyd(v, InflHyd, IdfIndex) < (0.005 * Qpk(InflHyd, IdfIndex)) Or Hyd(v, InflHyd, IdfIndex) < (0.01 * SIQFactor)) Then
                            Exit For
                        End If
                End Select
            Next
            ' A loop that never exits early leaves v at Pts + 1, so this caps it at Pts - 1; an
            ' exit exactly at Pts keeps Pts.
            If v > Pts Then v = Pts - 1
            MaxV = v
            If MaxV > MaxVisPts Then MaxVisPts = MaxV
        End If
        'search for trial discharge hydrograph

        If Qpk(0, IdfIndex) > 0 And Mel(0, IdfIndex) > 0 Then
            Ptsv = Pts
            For v = 1 To Ptsv
                If (v * Dur) > Tpk(InflHyd, IdfIndex) And (Hyd(v, 0, IdfIndex) < (0.005 * Qpk(0, IdfIndex)) Or Hyd(v, 0, IdfIndex) < (0.01 * SIQFactor)) Then
                    Exit For
                End If
            Next

            Dim t As Single = 0
            ' Scans from the last pond point downward for the last nonzero drawdown time.
            For X = PondPts To 0 Step -1
                If DrawDnTm(X, Rno) > 0 Then
                    t = DrawDnTm(X, Rno)
                    Exit For
                End If
            Next

            ' When volume is shown the outflow is not trimmed, so the cumulative volume can run to
            ' its end.
            If ShowVolCheck.IsChecked = False AndAlso t > 0 AndAlso (v * Dur / 60) > t Then
                ' This trims the trial outflow to the last drawdown time, in hours, converted to
                ' steps; e.g. t = 24 and Dur = 5 gives v = 288.
                v = ((t * 60) / Dur)
            End If

            If v > Pts Then v = Pts - 1
            ' MaxV becomes the longer of the inflow and trial lengths, and every series is plotted
            ' over it.
            If v > MaxV Then
                MaxV = v
                MaxVisPts = MaxV
            End If
        End If

        'time in min
        If (MaxVisPts * Dur) > MaxTime Then
            ' Spans over MaxTime switch the X values to hours; e.g. Dur = 5 and 48 steps give 240
            ' min, and step 12 plots at 1.0.
            PDecPts = 60
        Else
            PDecPts = 1
        End If

        'details
        Dim lineWidth As Integer
        If (MaxVisPts * Dur / 60) >= 13 Then
            lineWidth = 3
        Else
            lineWidth = 4
        End If

        'add inflow hydrograph for stage duration control
        If InflHyd > 0 And Qpk(InflHyd, IdfIndex) > 0 Then
            ' ReDim gives MaxV + 1 elements and only 1 to MaxV are filled, so each series starts
            ' at the point (0, 0).
            ReDim XAxis(MaxV)
            ReDim XTC(MaxV)
            For i = 1 To MaxV
                XAxis(i) = (i * Dur) / PDecPts
                XTC(i) = Hyd(i, InflHyd, IdfIndex)
            Next
            If MaxQp < Qpk(InflHyd, IdfIndex) Then MaxQp = Qpk(InflHyd, IdfIndex)

            Dim XPreDev As New XYDataSeries()
            XPreDev.XValuesSource = XAxis
            XPreDev.ValuesSource = XTC
            If HydName(InflHyd) <> "" Then
                XPreDev.Label = HydName(InflHyd)
            Else
                XPreDev.Label = "Hyd. No. " & InflHyd.ToString
            End If
            XPreDev.ConnectionStrokeThickness = lineWidth
            XPreDev.ConnectionStroke = ColorSkyBlue
            StageVDTChart.Data.Children.Add(XPreDev)

            If HydType(EstStorTarget(Rno)) = "Rational" Or HydType(EstStorTarget(Rno)) = "Mod Rational" Then
                XPreDev.Display = SeriesDisplay.ShowNaNGap
            End If
        End If

        'add PRE-DEV target hydrograph for stage duration control
        If EstStorTarget(Rno) > 0 And Qpk(EstStorTarget(Rno), IdfIndex) > 0 Then
            ' ReDim allocates fresh arrays, so the arrays already handed to the inflow series are
            ' not written into.
            ReDim XAxis(MaxV)
            ReDim XTC(MaxV)
            ' v is reused here as a hydrograph number and no longer holds a step count.
            v = EstStorTarget(Rno)
            For i = 1 To MaxV
                XAxis(i) = (i * Dur) / PDecPts
                XTC(i) = Hyd(i, v, IdfIndex)
            Next
            If MaxQp < Qpk(v, IdfIndex) Then MaxQp = Qpk(v, IdfIndex)

            Dim XPostDev As New XYDataSeries()
            XPostDev.XValuesSource = XAxis
            XPostDev.ValuesSource = XTC
            XPostDev.Label = "Pre-Dev"
            XPostDev.ConnectionStrokeThickness = lineWidth
            XPostDev.ConnectionStroke = Brushes.DarkOliveGreen
            StageVDTChart.Data.Children.Add(XPostDev)

            If HydType(EstStorTarget(Rno)) = "Rational" Or HydType(EstStorTarget(Rno)) = "Mod Rational" Then
                XPostDev.Display = SeriesDisplay.ShowNaNGap
            End If
        End If

        ' MaxQp holds only the inflow and target peaks, so the trial outflow peak does not set
        ' visibility or the Y maximum.
        If MaxQp > 0 Then
            StageVDTChart.Visibility = Windows.Visibility.Visible
        Else
            StageVDTChart.Visibility = Windows.Visibility.Hidden
        End If

        'add trial hydrograph
        If Qpk(0, IdfIndex) > 0 And Mel(0, IdfIndex) > 0 Then

            ReDim XAxis(MaxV)
            ReDim XTC(MaxV)
            For i = 1 To MaxV
                XAxis(i) = (i * Dur) / PDecPts
                XTC(i) = Hyd(i, 0, IdfIndex)
            Next

            Dim XTrial As New XYDataSeries()
            XTrial.XValuesSource = XAxis
            XTrial.ValuesSource = XTC
            XTrial.Label = "Trial Outflow"
            XTrial.ConnectionStrokeThickness = lineWidth
            XTrial.ConnectionStroke = Brushes.Crimson
            StageVDTChart.Data.Children.Add(XTrial)

        End If

        If ShowVolCheck.IsChecked = True AndAlso Vol(0, IdfIndex) > 0 Then
            Dim VV As Single = 0
            Dim XVTC() As Single
            Dim XVolTC() As Single

            ReDim XVTC(MaxV)
            ReDim XVolTC(MaxV)

            For i = 1 To MaxV
                XVolTC(i) = (i * Dur) / PDecPts

                ' Dur is in minutes, so Dur * 60 gives seconds per step; e.g. Q = 2 and Dur = 5
                ' add 600, which is 10% of a Vol of 6000.
                VV += Hyd(i, 0, IdfIndex) * Dur * 60
                XVTC(i) = ((VV) / Vol(0, IdfIndex)) * 100
            Next

            'add new axis Y for volume
            Dim YAxis As New Axis()
            YAxis.AxisType = AxisType.Y
            YAxis.Position = AxisPosition.Far
            YAxis.Title = "Vol (%)"
            ' This name must match the AxisY string given to the volume series below.
            YAxis.Name = "VAxisY"
            YAxis.Min = 0
            ' The volume axis is fixed at 0 to 100, so any part of the volume curve above 100% is
            ' not shown.
            YAxis.Max = 100
            StageVDTChart.View.Axes.Add(YAxis)

            'add PDD volume
            Dim XPDDVol As New XYDataSeries()
            XPDDVol.XValuesSource = XVolTC
            XPDDVol.ValuesSource = XVTC
            XPDDVol.Label = "Trial Volume"
            XPDDVol.ConnectionStrokeThickness = lineWidth
            XPDDVol.ConnectionStroke = Brushes.OliveDrab
            StageVDTChart.Data.Children.Add(XPDDVol)

            'embed AxisY inside XPDDVol
            XPDDVol.AxisY = "VAxisY"
        End If

        'add actions
        StageVDTChart.Actions.Add(New ZoomAction)
        StageVDTChart.Actions.Add(New TranslateAction)

        ' With a Y MinScale of 1, zoom and pan act on time only, and time can zoom to 1/1000 of
        ' its range.
        StageVDTChart.View.AxisY.MinScale = 1
        StageVDTChart.View.AxisY.Scale = 1
        StageVDTChart.View.AxisY.Value = 0.5
        StageVDTChart.View.AxisX.MinScale = 0.001

        Dim mult As Single = 1.15
        'find just max Qp
        While mult <= 2
            ' Picks the first multiplier from 1.15 up to 2 whose whole part exceeds MaxQp; e.g.
            ' 12.4 gives 14, and 0.6 gives 1 at 1.7. If MaxQp is below 0.5, none works and AutoMax
            ' stays on.
            If Fix(MaxQp * mult) > MaxQp Then
                StageVDTChart.View.AxisY.AutoMax = False
                StageVDTChart.View.AxisY.Max = Fix(MaxQp * mult)
                Exit While
            Else
                mult = mult + 0.05
            End If
        End While

        StageVDTChart.View.AxisX.AutoMin = False
        StageVDTChart.View.AxisX.Min = 0
        StageVDTChart.View.AxisX.AutoMax = True

        'select interval of gradations on horizontal axis
        Select Case MaxV * Dur
            Case Is <= MaxTime
                If PDecPts = 1 Then
                    If MaxV * Dur >= 30 Then
                        StageVDTChart.View.AxisX.MinorUnit = 2
                        StageVDTChart.View.AxisX.MajorUnit = 10
                        ' Rounds the axis end up to the next 10 minutes; e.g. 137 min gives a Max
                        ' of 140.
                        If (Fix((MaxV * Dur) / 10) * 10) < (MaxV * Dur) Then
                            StageVDTChart.View.AxisX.AutoMax = False
                            StageVDTChart.View.AxisX.Max = ((Fix((MaxV * Dur) / 10) + 1) * 10)
                        End If
                    End If
                Else
                    StageVDTChart.View.AxisX.MinorUnit = 0.1
                    StageVDTChart.View.AxisX.MajorUnit = 1
                End If

            ' Past MaxTime the X values are in hours, so these units are hours; beyond 1560 min
            ' the chart keeps its default units.
            Case Is <= 360
                StageVDTChart.View.AxisX.MinorUnit = 0.1
                StageVDTChart.View.AxisX.MajorUnit = 1

            Case Is <= 780
                StageVDTChart.View.AxisX.MinorUnit = 0.25
                StageVDTChart.View.AxisX.MajorUnit = 1

            Case Is <= 1560
                StageVDTChart.View.AxisX.MinorUnit = 0.5
                StageVDTChart.View.AxisX.MajorUnit = 1
            Case Else

        End Select

        'gridlines
        StageVDTChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        StageVDTChart.View.AxisX.MinorGridStrokeThickness = 0.5
        StageVDTChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        StageVDTChart.View.AxisX.MajorGridStrokeDashes = Nothing

        StageVDTChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        StageVDTChart.View.AxisY.MajorGridStrokeDashes = Nothing

        'axis tick marks
        StageVDTChart.View.AxisX.MajorTickHeight = 6
        StageVDTChart.View.AxisX.MinorTickHeight = 4
        StageVDTChart.View.AxisY.MajorTickHeight = 6
        StageVDTChart.View.AxisY.MinorTickHeight = 4

        If PDecPts = 1 Then
            StageVDTChart.View.AxisX.Title = "Time (min)"
        Else
            StageVDTChart.View.AxisX.Title = "Time (hrs)"
        End If

        StageVDTChart.View.AxisY.Title = "Q (" & UnitQ & ")"

        LineAreaOptions.SetOptimizationRadius(StageVDTChart, 1)
        StageVDTChartTitle.Visibility = Windows.Visibility.Visible

        'add title
        'Add trial routing route title first
        If Qpk(0, IdfIndex) > 0 And Mel(0, IdfIndex) > 0 Then
            If ShowVolCheck.IsChecked = True AndAlso Vol(0, IdfIndex) > 0 Then
                StageVDTChartTitle.Text = "Trial Route - " & GetReturnPeriod(IdfIndex) & "-yr, Vol = " & Format(Vol(0, IdfIndex), AcreFormat) & " " & UnitVol
            Else
                StageVDTChartTitle.Text = "Trial Route - " & GetReturnPeriod(IdfIndex) & "-yr, Qp = " & Format(Qpk(0, IdfIndex), UnitFormat) & " " & UnitQ
            End If
        ElseIf InflHyd > 0 And Qpk(InflHyd, IdfIndex) > 0 Then
            StageVDTChartTitle.Text = HydName(InflHyd) & " - " & GetReturnPeriod(IdfIndex) & "-yr, Qp = " & Format(Qpk(InflHyd, IdfIndex), UnitFormat) & " " & UnitQ
        End If

        'change chart type
        StageVDTChart.ChartType = ChartType.LineXY

        UpdateScrollbars()

        Me.StageVDTChart.EndUpdate()

    End Sub
    Private Sub StageVDTChart_ActionEnter(sender As Object, e As EventArgs) Handles StageVDTChart.ActionEnter
        StageVDTChart.Cursor = Cursors.Hand
    End Sub
    Private Sub StageVDTChart_ActionLeave(sender As Object, e As EventArgs) Handles StageVDTChart.ActionLeave
        StageVDTChart.Cursor = Cursors.Arrow
        ' Refreshes the scrollbar once a zoom or pan has finished.
        UpdateStgDTScrollbars()
    End Sub
    Private Sub UpdateStgDTScrollbars()
        Dim scale As Double = StageVDTChart.View.AxisX.Scale
        Dim scrollbar As AxisScrollBar = StageVDTChart.View.AxisX.ScrollBar
        ' A scale of 1 or more means the full time range is visible, so no scrollbar is needed.
        If scale >= 1 Then
            scrollbar.Visibility = Windows.Visibility.Collapsed
        Else
            scrollbar.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub StageVDTChart_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles StageVDTChart.MouseDoubleClick
        StageVDTChart.BeginUpdate()
        ' Returns both axes to the full range, centred.
        StageVDTChart.View.AxisX.Scale = 1
        StageVDTChart.View.AxisX.Value = 0.5
        StageVDTChart.View.AxisY.Scale = 1
        StageVDTChart.View.AxisY.Value = 0.5
        UpdateStgDTScrollbars()
        StageVDTChart.EndUpdate()
    End Sub
#End Region

End Class
