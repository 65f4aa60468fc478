' Draws one hydrograph, picked by index, into the report window's chart, with an optional
' target-flow line and required-storage bars. It first trims the flow series where flow has
' receded after the peak. It uses that length to choose minutes or hours for the time axis. It
' then builds the chart series from the shared arrays HydrographFlows, HyStor, Qpk, Tpk and QT.
' Axis scale, gridlines and titles are set last, all between BeginUpdate and EndUpdate.
Imports System.Deployment.Application
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Windows.Media

Partial Public Class ReportViewerWindow
    Inherits System.Windows.Window

    Public Sub PlotHyd(HydNo As Object)
        Dim i As Integer, PMax As Integer = 0, YMax As Single
        Dim HyF(), HyT() As Single
        ' T is the 180-minute limit below which time is shown in minutes rather than hours.
        Dim T As Integer = 180
        Dim TStor As Single
        Dim TY(), MES(), QStor As Single
        Dim TStorY() As Single, Tally As Integer

        Dim gc As SolidColorBrush = New SolidColorBrush With {
            .Color = ColorConverter.ConvertFromString("#FF4A96C2")  'rgb(74, 150, 194)
            }

        ' TimeUnits is the divisor from minutes to axis units: 1 for minutes, 60 for hours.
        TimeUnits = 0
        HydroChart.Reset(True)
        HydroChart.BeginUpdate()

        SecondaryIndex = HydNo

        ' An index of zero or a zero peak skips every series and leaves i and PMax at 0. TimeUnits
        ' then becomes 1, and the axes are still set up for an empty chart.
        If SecondaryIndex > 0 And Qpk(SecondaryIndex) > 0 Then
            ' Finds the recession cutoff: the first step after the peak time where flow is zero
            ' (types 1 and 2) or below half a percent of the peak (type 3).
            For i = 1 To Pts
                Select Case HydType(SecondaryIndex)
                    Case 1, 2
                        If i * Dur > Tpk(SecondaryIndex) And HydrographFlows(i, SecondaryIndex) = 0 Then Exit For
                    Case 3  ' NRCS 
                        If i * Dur > Tpk(SecondaryIndex) And HydrographFlows(i, SecondaryIndex) < 0.005 * Qpk(SecondaryIndex) Then Exit For

                End Select

            Next i
            ' The loop leaves i at Pts + 1 when no cutoff is found, or at Pts when the cutoff is
            ' the last step. Pulling i back to Pts - 1 leaves room for the HyStor(j + 1) look-ahead.
            If i >= Pts Then i = Pts - 1
            If i > PMax Then PMax = i
        End If
        ' Dur is treated as minutes per step; e.g. 90 steps of 2 minutes is 180, so minutes are
        ' used, while 91 steps switch to hours.
        If PMax * Dur <= T Then TimeUnits = 1 Else TimeUnits = 60

            PMax = 0
        If SecondaryIndex > 0 And Qpk(SecondaryIndex) > 0 Then
            ReDim HyT(i), HyF(i)
            If i > PMax Then PMax = i
            For j = 1 To i
                ' X values are step times converted to axis units, e.g. step 30 with Dur 5 at
                ' TimeUnits 60 gives 2.5 hours.
                HyF(j) = j * Dur / TimeUnits
                HyT(j) = HydrographFlows(j, SecondaryIndex)
            Next
            If YMax < Qpk(SecondaryIndex) Then YMax = Qpk(SecondaryIndex)

            Dim target = New XYDataSeries()
            target.XValuesSource = HyF
            target.ValuesSource = HyT
            If HyId(SecondaryIndex) = "" Then target.Label = "Inflow" Else target.Label = HyId(SecondaryIndex)
            target.ConnectionStrokeThickness = 4
            target.ConnectionStroke = gc
            target.ConnectionFill = Brushes.Transparent

            ' Finds the time on the receding limb where flow first falls to QT, choosing step j or
            ' j - 1 by which flow is nearer QT; with QT 10 and flows 12 then 9, step j wins since
            ' 1 < 2.
            ReDim TY(i), MES(i)
            TStor = 0 : QStor = 0
            For j = 1 To i
                If j * Dur > Tpk(SecondaryIndex) And HydrographFlows(j, SecondaryIndex) <= QT(SecondaryIndex) Then
                    If Math.Abs(HydrographFlows(j, SecondaryIndex) - QT(SecondaryIndex)) < Math.Abs(HydrographFlows(j - 1, SecondaryIndex) - QT(SecondaryIndex)) Then
                        QStor = HydrographFlows(j, SecondaryIndex)
                        TStor = j * Dur / TimeUnits
                    Else
                        QStor = HydrographFlows(j - 1, SecondaryIndex)
                        TStor = (j - 1) * Dur / TimeUnits
                    End If
                    Exit For
                End If
            Next

            ' Storage series are drawn only when both the target flow and MRStor are positive;
            ' otherwise just the flow series is added.
            If QT(SecondaryIndex) > 0 And MRStor(SecondaryIndex) > 0 Then

                For j = 1 To i
                    MES(j) = j * Dur / TimeUnits
                    ' A step is set to NaN when it and the next step both have zero storage, so
                    ' ShowNaNGap breaks the Target Q line there while keeping the zero that starts
                    ' a nonzero run.
                    If HyStor(j, SecondaryIndex) = 0 And HyStor(j + 1, SecondaryIndex) = 0 Then TY(j) = Single.NaN _
                    Else TY(j) = HyStor(j, SecondaryIndex)
                Next

                Dim Storage = New XYDataSeries()
                Storage.XValuesSource = MES
                Storage.ValuesSource = TY
                Storage.Label = "Target Q"
                Storage.ConnectionStrokeThickness = 3
                Storage.ConnectionStroke = Brushes.Crimson
                Storage.ConnectionFill = Brushes.Transparent

                ' Req'd Stor is drawn as separate vertical bars. Each step fills three slots: a
                ' bottom, a top at the flow, and a NaN that breaks the line before the next bar.
                ' Tally starts at -2 so the first bar uses slots 1 to 3 and the next uses 4 to 6.
                Dim Stor = New XYDataSeries()
                ReDim TStorY(CInt(TStor * TimeUnits / Dur * 3)), MES(CInt(TStor * TimeUnits / Dur * 3))
                Tally = -2
                Dim Interval As Integer = 1
                ' Series of 300 or more steps draw only every fifth bar.
                If i >= 300 Then Interval = 5
                Stor.XValuesSource = MES
                Stor.ValuesSource = TStorY
                Stor.ConnectionStrokeThickness = 1
                Stor.Label = "Req'd Stor"
                For j = 1 To CInt(TStor * TimeUnits / Dur) Step Interval
                    Tally += 3
                    ' The bar bottom is the storage value when it lies below the flow and is
                    ' either positive or starts a nonzero run. It is zero when storage is zero
                    ' under positive flow, and otherwise it is the flow itself, giving a
                    ' zero-length bar.
                    If HyStor(j, SecondaryIndex) < HydrographFlows(j, SecondaryIndex) And (HyStor(j, SecondaryIndex) > 0 Or (HyStor(j, SecondaryIndex) = 0 And HyStor(j + 1, SecondaryIndex) > 0)) Then TStorY(Tally) = HyStor(j, SecondaryIndex) _
                    Else If HyStor(j, SecondaryIndex) = 0 And HydrographFlows(j, SecondaryIndex) > 0 Then TStorY(Tally) = 0 Else TStorY(Tally) = HydrographFlows(j, SecondaryIndex)
                    MES(Tally) = j * Dur / TimeUnits
                    TStorY(Tally + 1) = HydrographFlows(j, SecondaryIndex)
                    MES(Tally + 1) = j * Dur / TimeUnits
                    TStorY(Tally + 2) = Single.NaN
                    MES(Tally + 2) = Single.NaN
                Next

                HydroChart.Data.Children.Add(target)
                Stor.ConnectionStroke = gc
                HydroChart.Data.Children.Add(Stor)
                Stor.Display = SeriesDisplay.ShowNaNGap
                HydroChart.Data.Children.Add(Storage)
                Storage.Display = SeriesDisplay.ShowNaNGap

            Else
                HydroChart.Data.Children.Add(target)
            End If

            If HydType(SecondaryIndex) = 1 Or HydType(SecondaryIndex) = 2 Or HydType(SecondaryIndex) = 3 Then
                target.Display = SeriesDisplay.ShowNaNGap
            End If
        End If

        HydroChart.Actions.Add(New ZoomAction)
        HydroChart.Actions.Add(New TranslateAction)
        HydroChart.View.AxisY.MinScale = 1
        HydroChart.View.AxisY.Scale = 1
        HydroChart.View.AxisY.Value = 0.5
        HydroChart.View.AxisX.MinScale = 0.001
        ' The Y maximum is the first whole number above YMax found by raising alpha from 1.15 in
        ' 0.05 steps up to 2; e.g. YMax 3.5 gives Fix(4.025) = 4. If no alpha works, the axis
        ' keeps its automatic maximum.
        Dim alpha As Single = 1.15
        Do
            If Fix(YMax * alpha) > YMax Then
                HydroChart.View.AxisY.AutoMax = False
                HydroChart.View.AxisY.Max = Fix(YMax * alpha)
                Exit Do
            End If
            alpha += 0.05
        Loop Until alpha > 2
        HydroChart.View.AxisX.AutoMin = False
        HydroChart.View.AxisX.Min = 0
        HydroChart.View.AxisX.AutoMax = True

        ' HC is the trimmed length in minutes and picks the X grid spacing; lengths above 1560
        ' minutes keep the chart's default units.
        Dim HC As Integer = i * Dur
        Select Case HC
            Case <= T
                If TimeUnits = 1 Then
                    If HC >= 30 Then
                        HydroChart.View.AxisX.MinorUnit = 2
                        HydroChart.View.AxisX.MajorUnit = 10
                        ' Rounds the axis end up to the next multiple of 10 minutes, e.g. HC 135
                        ' gives a maximum of 140.
                        If Fix(HC / 10) * 10 < HC Then
                            HydroChart.View.AxisX.AutoMax = False
                            HydroChart.View.AxisX.Max = (Fix(HC / 10) + 1) * 10
                        End If
                    End If
                Else
                    HydroChart.View.AxisX.MinorUnit = 0.1
                    HydroChart.View.AxisX.MajorUnit = 1
                End If
            Case <= 360
                HydroChart.View.AxisX.MinorUnit = 0.1
                HydroChart.View.AxisX.MajorUnit = 1
            Case <= 780
                HydroChart.View.AxisX.MinorUnit = 0.25
                HydroChart.View.AxisX.MajorUnit = 1
            Case <= 1560
                HydroChart.View.AxisX.MinorUnit = 0.5
                HydroChart.View.AxisX.MajorUnit = 1
        End Select
        HydroChart.View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
        HydroChart.View.AxisX.MinorGridStrokeThickness = 0.5
        HydroChart.View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)

        HydroChart.View.AxisX.MajorGridStrokeDashes = Nothing
        HydroChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
        HydroChart.View.AxisY.MajorGridStrokeDashes = Nothing
        HydroChart.View.AxisX.MajorTickHeight = 6
        HydroChart.View.AxisX.MinorTickHeight = 4
        HydroChart.View.AxisY.MajorTickHeight = 6
        HydroChart.View.AxisY.MinorTickHeight = 4

        If TimeUnits = 1 Then
            HydroChart.View.AxisX.Title = "Time (min)"
        Else
            HydroChart.View.AxisX.Title = "Time (hrs)"
        End If
        HydroChart.View.AxisY.Title = "Q (" + UnitQ + ")"
        LineAreaOptions.SetOptimizationRadius(HydroChart, 1)
        HydroChart.ChartType = ChartType.LineSymbols
        HydroChart.EndUpdate()
    End Sub

End Class
