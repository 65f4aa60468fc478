' Draws one hydrograph and its companion curves for one storm column onto HydroChart. Flows,
' peaks, types and links are read from arrays shared across the partial class, not passed in, and
' the shared fields Y and X are overwritten. A first pass over the ordinates finds where the
' hydrograph has receded, which sets minutes or hours and the line thickness; a second pass sets
' how many points are plotted. The hydrograph type then adds extra series: junction contributors,
' routed inflow, pond storage bars or a target-flow ramp. Last, the Y top is rounded to a whole
' number, X ticks are chosen from the plotted span, and the legend is shown or collapsed.
Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.C1Chart

Partial Public Class PondReportWindow
    Inherits Window


    ''' <summary>
    ''' HydNo selects the hydrograph and IdfIndex the storm column in Qpk, Tpk and Hyd; a HydNo that
    ''' is not positive, or a zero peak, leaves ymax at 0 and hides the chart.
    ''' </summary>
    Public Sub PlotHyd(ByVal HydNo As Integer, ByVal IdfIndex As Integer)

        Dim i As Integer
        Dim InT As Integer = 0
        Dim Xmax As Integer = 0
        Dim YMax As Single = 0
        Dim Inc As Integer
        Dim JNo As Integer
        ' With Dur = 5, a span of 36 steps (180 min) stays in minutes, while 37 steps (185 min)
        ' switches to hours.
        Dim Tc As Integer = 180 ' Decides to use minutes or hours for time increment
        Dim AxisWidth As Integer
        Dim ScaleFactor As Single
        Dim MaxTime As Integer
     ' One brush shared by the pond inflow, the required-storage bars and the target-Q ramp, so
     ' these series match in colour.
     Dim RegBrush As New SolidColorBrush
        RegBrush.Color = ColorConverter.ConvertFromString("#FF4A96C2")


        With HydroChart
            .Reset(True)
            ' BeginUpdate pairs with EndUpdate at the end of the method, so all series and axis
            ' changes are applied together.
            .BeginUpdate()


            ' Y is not declared in this method; it is a class-level field and still holds HydNo
            ' after the method returns.
            Y = HydNo

            ' VB's And does not short-circuit, so Qpk(Y, IdfIndex) is read even when Y is 0, which
            ' needs a 0 row in Qpk.
            If Y > 0 And Qpk(Y, IdfIndex) > 0 Then
                For i = 1 To Pts
                    Select Case HydType(Y)
                        Case "Rational", "Mod Rational", "Manual"
                            ' Rational, modified rational and manual hydrographs end at the first
                            ' step past the peak time where flow is exactly zero.
                            If i * Dur > Tpk(Y, IdfIndex) And Hyd(i, Y, IdfIndex) = 0 Then Exit For
                        Case Else
                            ' Other types end at the first step past the peak below 0.5% of the
                            ' peak; e.g. Qpk = 200 stops at the first flow under 1.0 after Tpk.
                            If i * Dur > Tpk(Y, IdfIndex) And (Hyd(i, Y, IdfIndex) < 0.005 * Qpk(Y, IdfIndex) Or (Hyd(i, Y, IdfIndex) < 0.01 * SIQFactor And Qpk(Y, IdfIndex) > 10 * SIQFactor)) Then Exit For
                    End Select
                Next

                ' If no step met the test, the loop leaves i at Pts + 1; it is pulled back to Pts
                ' - 1 so the point count stays inside the ordinates.
                If i > Pts Then i = Pts - 1
                If i > Xmax Then Xmax = i
            End If

            ' Xmax * Dur is the span in minutes, since each step lasts Dur minutes; InT then
            ' divides every plotted time.
            If Xmax * Dur <= Tc Then
                InT = 1
            Else
                InT = 60
            End If

            ' Spans of 13 hours or more get a thinner line; e.g. Dur = 5 with 156 steps is 780 min
            ' = 13 h and uses 3.
            If Xmax * Dur / 60 >= 13 Then
                AxisWidth = 3
            Else
                AxisWidth = 4
            End If

            Xmax = 0

            'Add the series to each Hydrogaph
            Y = HydNo
            ' X picks the colour slot of the main series and gates the critical-volume lines; it
            ' is always 1 in this method.
            X = 1
            If Y > 0 And Qpk(Y, IdfIndex) > 0 Then
                For i = 1 To Pts
                    ' This second pass uses the receding test for every type, Rational ones
                    ' included, so the plotted length can differ from the span that chose InT and
                    ' AxisWidth.
                    If i * Dur > Tpk(Y, IdfIndex) And (Hyd(i, Y, IdfIndex) < 0.005 * Qpk(Y, IdfIndex) Or (Hyd(i, Y, IdfIndex) < 0.01 * SIQFactor And Qpk(Y, IdfIndex) > 10 * SIQFactor)) Then Exit For
                Next

                If i > Pts Then i = Pts - 1

                ' Each array has i + 1 elements; index 0 stays 0, giving a first point at the
                ' origin, and indices 1 to i hold the ordinates.
                Dim xArray(i) As Single
                Dim yArray(i) As Single

                If i > Xmax Then Xmax = i

                ' Times are in axis units: Dur = 5, InT = 60 and Inc = 18 give 1.5 hours.
                For Inc = 1 To i
                    xArray(Inc) = Inc * Dur / InT
                    yArray(Inc) = Hyd(Inc, Y, IdfIndex)
                Next

                ' Determine the highest value so axis can be adjusted
                If ymax < Qpk(Y, IdfIndex) Then ymax = Qpk(Y, IdfIndex)

                ' The main series is built here but added to the chart last, after every companion
                ' series.
                Dim dataSeries As XYDataSeries = New XYDataSeries()

                dataSeries.XValuesSource = xArray
                dataSeries.ValuesSource = yArray
                dataSeries.Label = hydname(Y)
                dataSeries.ConnectionStrokeThickness = AxisWidth
                dataSeries.ConnectionStroke = HydColors(X)
                dataSeries.ConnectionFill = System.Windows.Media.Brushes.Transparent

                ' Two dashed vertical lines mark the critical-volume window, running from 0 to the
                ' ymax known now, which is only this hydrograph's peak because inflow peaks raise
                ' ymax later.
                If CriticalTimeFrom >= 0 And CriticalTimeTo > CriticalTimeFrom And X = 1 Then

                    Dim NewCollection1 As New DoubleCollection
                    ' Dash pattern of 2 on, 2 off, shared by both lines.
                    NewCollection1.Add(2)
                    NewCollection1.Add(2)

                    ' CriticalTimeFrom and CriticalTimeTo are used directly as X values, without
                    ' the division by InT applied to hydrograph times.
                    Dim xArray1() As Single = New Single() {CriticalTimeFrom, CriticalTimeFrom}
                    Dim yArray1() As Single = New Single() {0, ymax}

                    Dim CriticalStart As XYDataSeries = New XYDataSeries()

                    CriticalStart.XValuesSource = xArray1
                    CriticalStart.ValuesSource = yArray1
                    CriticalStart.Label = "Crit Vol Begin"
                    CriticalStart.ConnectionStrokeThickness = 1
                    CriticalStart.ConnectionStroke = System.Windows.Media.Brushes.Black
                    CriticalStart.ConnectionStrokeDashes = NewCollection1
                    .Data.Children.Add(CriticalStart)

                    Dim xArray2() As Single = New Single() {CriticalTimeTo, CriticalTimeTo}
                    Dim yArray2() As Single = New Single() {0, ymax}

                    Dim CriticalEnd As XYDataSeries = New XYDataSeries()

                    CriticalEnd.XValuesSource = xArray2
                    CriticalEnd.ValuesSource = yArray2
                    CriticalEnd.Label = "Crit Vol End"
                    CriticalEnd.ConnectionStrokeThickness = 1
                    CriticalEnd.ConnectionStroke = System.Windows.Media.Brushes.Black
                    CriticalEnd.ConnectionStrokeDashes = NewCollection1
                    .Data.Children.Add(CriticalEnd)

                End If

                ' The type decides which companion series join the main hydrograph.
                Select Case HydType(Y)
                    Case "Junction"
                        ' Only hydrographs numbered below Y are candidates; ComboSel(Y, JNo)
                        ' chooses which of them are drawn.
                        For JNo = 1 To Y - 1
                            If ComboSel(Y, JNo) And Qpk(JNo, IdfIndex) > 0 Then
                                For i = 1 To Pts
                                    ' This test drops the peak-size condition, so any flow under
                                    ' 0.01 × SIQFactor past the contributor's peak also ends it.
                                    ' It reuses i, so afterwards i holds the last drawn
                                    ' contributor's length, which later sets MaxTime.
                                    If i * Dur > Tpk(JNo, IdfIndex) And (Hyd(i, JNo, IdfIndex) < 0.005 * Qpk(JNo, IdfIndex) Or (Hyd(i, JNo, IdfIndex) < 0.01 * SIQFactor)) Then Exit For
                                Next

                                If i > Pts Then i = Pts - 1

                                Dim jxArray(i) As Single
                                Dim jyArray(i) As Single

                                For Inc = 1 To i
                                    jxArray(Inc) = Inc * Dur / InT
                                    jyArray(Inc) = Hyd(Inc, JNo, IdfIndex)
                                Next

                                Dim jsource As XYDataSeries = New XYDataSeries()

                                jsource.XValuesSource = jxArray
                                jsource.ValuesSource = jyArray
                                jsource.Label = hydname(JNo)
                                jsource.ConnectionStrokeThickness = AxisWidth
                                ' Colours are offset by one because slot 1 is taken by the main
                                ' series.
                                jsource.ConnectionStroke = HydColors(JNo + 1)
                                jsource.ConnectionFill = System.Windows.Media.Brushes.Transparent

                                .Data.Children.Add(jsource)
                            End If
                        Next

                    ' Reaches and diversions plot their inflow InflowA(Y) over the same i points
                    ' as the main series, so a longer inflow tail is cut at that length.
                    Case "Reach", "Diversion1", "Diversion2"

                        Dim RxArray(i) As Single
                        Dim RyArray(i) As Single


                        For Inc = 1 To i
                            RxArray(Inc) = Inc * Dur / InT
                            RyArray(Inc) = Hyd(Inc, InflowA(Y), IdfIndex)
                        Next

                        Dim RSource1 As XYDataSeries = New XYDataSeries()

                        RSource1.XValuesSource = RxArray
                        RSource1.ValuesSource = RyArray
                        RSource1.Label = hydname(InflowA(Y))
                        RSource1.ConnectionStrokeThickness = AxisWidth
                        RSource1.ConnectionStroke = HydColors(2)
                        RSource1.ConnectionFill = System.Windows.Media.Brushes.Transparent

                        .Data.Children.Add(RSource1)

                        If ymax < Qpk(InflowA(Y), IdfIndex) Then ymax = Qpk(InflowA(Y), IdfIndex)

                    ' The pond's inflow is drawn like a reach's but in RegBrush; PondConnect(Y)
                    ' then chooses between required-storage bars and the upper-pond series.
                    Case "Pond Route"

                        Dim RxArray(i) As Single
                        Dim RyArray(i) As Single


                        For Inc = 1 To i
                            RxArray(Inc) = Inc * Dur / InT
                            RyArray(Inc) = Hyd(Inc, InflowA(Y), IdfIndex)
                        Next

                        Dim RSource1 As XYDataSeries = New XYDataSeries()

                        RSource1.XValuesSource = RxArray
                        RSource1.ValuesSource = RyArray
                        RSource1.Label = hydname(InflowA(Y))
                        RSource1.ConnectionStrokeThickness = AxisWidth
                        RSource1.ConnectionStroke = RegBrush
                        RSource1.ConnectionFill = System.Windows.Media.Brushes.Transparent

                        If ymax < Qpk(InflowA(Y), IdfIndex) Then ymax = Qpk(InflowA(Y), IdfIndex)

                        If Not PondConnect(Y) Then
                            'add in the required storage at peak

                            If i <= 300 Then 'do only if no more than 300 time increments to save memory and rendering time
                                ' Xrqd is the peak-outflow time in axis units; Xrqd * InT / Dur
                                ' turns it back into a step count, e.g. Tpk = 60 and Dur = 5 give
                                ' 12 steps.
                                Dim Xrqd As Single
                                Dim Yrqd As Single
                                Xrqd = Tpk(Y, IdfIndex) / InT
                                Yrqd = Qpk(Y, IdfIndex)

                                Dim RSource3 As XYDataSeries = New XYDataSeries()
                                ' Each step fills three slots (inflow, outflow, NaN break), so 3 ×
                                ' steps + 1 elements are needed; with 12 steps u runs 1, 4, ...,
                                ' 34 and the last write is index 36, the top of the array.
                                Dim reqdX(CInt(Xrqd * InT / Dur * 3)) As Single
                                Dim reqdY(CInt(Xrqd * InT / Dur * 3)) As Single
                                Dim u As Integer = -2

                                ' The names are crossed: reqdY holds times and feeds X, reqdX
                                ' holds flows and feeds Y. Each triple draws a vertical segment at
                                ' one step between inflow and outflow, shading the stored volume
                                ' up to peak outflow.
                                RSource3.XValuesSource = reqdY
                                RSource3.ValuesSource = reqdX
                                RSource3.ConnectionStrokeThickness = 1
                                RSource3.Label = "Req'd Stor"
                                For Inc = 1 To Xrqd * InT / Dur
                                    u = u + 3
                                reqdX(u) = Hyd(Inc, InflowA(Y), IdfIndex)
                                reqdY(u) = Inc * Dur / InT
                                reqdX(u + 1) = Hyd(Inc, Y, IdfIndex)
                                reqdY(u + 1) = Inc * Dur / InT
                                reqdX(u + 2) = Single.NaN
                                reqdY(u + 2) = Single.NaN

                            Next
                            RSource3.ConnectionStroke = RegBrush
                            .Data.Children.Add(RSource3)

                            ' ShowNaNGap makes the NaN third slot break the line, so neighbouring
                            ' segments are not joined.
                            RSource3.Display = SeriesDisplay.ShowNaNGap

                        End If

                            .Data.Children.Add(RSource1)

                    Else

                        ' With an upper pond connected, ymax follows InQPK and the upper pond's
                        ' outflow InH is drawn as a dashed series beside the inflow.
                        If ymax < InQPK(Y, IdfIndex) Then ymax = InQPK(Y, IdfIndex)

                        Dim UxArray(i) As Single
                        Dim UyArray(i) As Single


                        For Inc = 1 To i
                            UxArray(Inc) = Inc * Dur / InT
                            UyArray(Inc) = InH(Inc, Y, IdfIndex)
                        Next


                        Dim UpOut As XYDataSeries = New XYDataSeries()

                        UpOut.XValuesSource = UxArray
                        UpOut.ValuesSource = UyArray
                        UpOut.Label = "Upper Pond Out"
                        UpOut.ConnectionStrokeThickness = 2
                        UpOut.ConnectionStroke = HydColors(1)
                        UpOut.ConnectionFill = System.Windows.Media.Brushes.Transparent

                        Dim CustomCollection As New DoubleCollection
                        CustomCollection.Add(2)
                        CustomCollection.Add(2)

                        UpOut.ConnectionStrokeDashes = CustomCollection

                        .Data.Children.Add(RSource1)

                        .Data.Children.Add(UpOut)

                        ' A positive InflowB(Y) names a further hydrograph entering the lower
                        ' pond; the inner With refers to the same HydroChart as the outer one.
                        If InflowB(Y) > 0 Then
                            With HydroChart
                                'next lines just set ymax larger so series dont go outside chart area
                                If ymax < Qpk(InflowB(Y), IdfIndex) Then ymax = Qpk(InflowB(Y), IdfIndex)

                                Dim RxArray3(i) As Single
                                Dim RyArray3(i) As Single

                                For Inc = 1 To i
                                    RxArray3(Inc) = Inc * Dur / InT
                                    RyArray3(Inc) = Hyd(Inc, InflowB(Y), IdfIndex)
                                Next

                                Dim UpIn As XYDataSeries = New XYDataSeries()

                                UpIn.XValuesSource = RxArray3
                                UpIn.ValuesSource = RyArray3
                                UpIn.Label = "Addnl Inflow to Lower"
                                UpIn.ConnectionStrokeThickness = AxisWidth
                                UpIn.ConnectionStroke = HydColors(4)

                                .Data.Children.Add(UpIn)


                                'NOW ADD UP IN AND PORTION OF UP SERIES
                                Dim TotInMax As Single = 0
                                Dim RxArray2(i) As Single
                                Dim RyArray2(i) As Single

                                For Inc = 1 To i
                                    RxArray2(Inc) = Inc * Dur / InT
                                    ' Total inflow is the step-by-step sum of upper-pond outflow
                                    ' and the extra inflow, and its running maximum lifts ymax: 8
                                    ' + 5 at one step gives 13 even if neither series peaks above
                                    ' 10.
                                    RyArray2(Inc) = InH(Inc, Y, IdfIndex) + Hyd(Inc, InflowB(Y), IdfIndex)
                                    If TotInMax < RyArray2(Inc) Then TotInMax = RyArray2(Inc)
                                Next

                                If ymax < TotInMax Then ymax = TotInMax

                                Dim TotIn As XYDataSeries = New XYDataSeries()

                                TotIn.XValuesSource = RxArray2
                                TotIn.ValuesSource = RyArray2
                                TotIn.Label = "Total Inflow to Lower"
                                TotIn.ConnectionStrokeThickness = 2
                                TotIn.ConnectionStroke = HydColors(5)

                                .Data.Children.Add(TotIn)

                            End With

                        End If

                        End If

                ' A modified rational hydrograph with a positive target MRQT(Y) gets a target ramp
                ' and storage bars above it.
                Case "Mod Rational"
                    If HydType(Y) = "Mod Rational" And MRQT(Y, IdfIndex) > 0 Then
                        Dim QTargXarray(i) As Single
                        Dim QTargYarray(i) As Single
                        Dim xtend As Single = 0
                        Dim ytend As Single = 0

                        ' Finds the first step past the peak whose flow has fallen to MRQT or
                        ' below, then keeps whichever of that step or the one before is nearer
                        ' MRQT. E.g. MRQT = 4 with flows 4.6 then 3.8: 3.8 is 0.2 away against
                        ' 0.6, so that step is kept.
                        For Inc = 1 To i
                            If Inc * Dur > Tpk(Y, IdfIndex) And Hyd(Inc, Y, IdfIndex) <= MRQT(Y, IdfIndex) Then
                                If Math.Abs(Hyd(Inc, Y, IdfIndex) - MRQT(Y, IdfIndex)) < Math.Abs(Hyd(Inc - 1, Y, IdfIndex) - MRQT(Y, IdfIndex)) Then
                                    QTargYarray(Inc) = Hyd(Inc, Y, IdfIndex)
                                    QTargXarray(Inc) = Inc * Dur / InT
                                Else
                                    QTargYarray(Inc) = Hyd(Inc - 1, Y, IdfIndex)
                                    QTargXarray(Inc) = (Inc - 1) * Dur / InT
                                End If
                                ' xtend and ytend stay 0 when no step qualifies, and the storage
                                ' loop below then runs zero times.
                                xtend = QTargXarray(Inc)
                                ytend = QTargYarray(Inc)
                                Exit For
                            End If
                        Next

                        ' Only one index of the QTarg arrays is filled and the rest stay 0, so the
                        ' line runs from the origin out to (xtend, ytend) and back, forming a
                        ' ramp.
                        Dim QTarg As XYDataSeries = New XYDataSeries()

                        QTarg.XValuesSource = QTargXarray
                        QTarg.ValuesSource = QTargYarray
                        QTarg.Label = "Target Q"
                        QTarg.ConnectionStrokeThickness = AxisWidth
                        QTarg.ConnectionStroke = RegBrush
                        QTarg.ConnectionFill = System.Windows.Media.Brushes.Transparent
                        If i <= 300 Then 'do only if no more than 300 time increments to save memory and rendering time

                            Dim QT3 As XYDataSeries = New XYDataSeries()
                            Dim reqdX(CInt(xtend * InT / Dur * 3)) As Single
                            Dim reqdY(CInt(xtend * InT / Dur * 3)) As Single
                            Dim u As Integer = -2


                            QT3.XValuesSource = reqdY
                            QT3.ValuesSource = reqdX
                            QT3.ConnectionStrokeThickness = 1
                            QT3.Label = "Req'd Stor"

                            ' Each triple is a vertical segment between the ramp value ytend /
                            ' xtend × t and the hydrograph; e.g. xtend = 2 h and ytend = 4 give a
                            ' ramp of 2 per hour, so at 0.5 h the segment starts at 1.0.
                            For Inc = 1 To xtend * InT / Dur

                                u = u + 3
                                reqdX(u) = (ytend / xtend * Inc * Dur / InT)
                                reqdY(u) = Inc * Dur / InT
                                reqdX(u + 1) = Hyd(Inc, Y, IdfIndex)
                                reqdY(u + 1) = Inc * Dur / InT
                                reqdX(u + 2) = Single.NaN
                                reqdY(u + 2) = Single.NaN
                            Next

                            QT3.ConnectionStroke = RegBrush
                            .Data.Children.Add(QT3)

                            QT3.Display = SeriesDisplay.ShowNaNGap

                        End If

                        .Data.Children.Add(QTarg)

                    End If

                Case Else

            End Select

                .Data.Children.Add(dataSeries)

            End If

            ' Hidden keeps the chart's layout space, unlike Collapsed used for the legend below.
            If ymax > 0 Then
                .Visibility = Visibility.Visible
            Else
                .Visibility = Visibility.Hidden
            End If

            .View.AxisY.MinScale = 1
            .View.AxisY.Scale = 1
            .View.AxisY.Value = 0.5
            .View.AxisX.MinScale = 0.001

            ' Tries factors 1.15, 1.20, and so on up to about 2, taking the first whose truncated
            ' product exceeds ymax. E.g. ymax = 12.4: 12.4 × 1.15 = 14.26, truncated to 14, so Max
            ' = 14. Below 0.5 no factor qualifies (0.3 × 2 = 0.6 truncates to 0) and Max is not
            ' set here.
            ScaleFactor = 1.15F
            Do
                If Fix(ymax * ScaleFactor) > ymax Then
                    .View.AxisY.AutoMax = False
                    .View.AxisY.Max = Fix(ymax * ScaleFactor)
                    Exit Do
                End If
                ScaleFactor += 0.05F
            Loop While ScaleFactor <= 2

            ' X starts at 0; its top is automatic unless the minute branch below rounds it.
            .View.AxisX.AutoMin = False
            .View.AxisX.Min = 0
            .View.AxisX.AutoMax = True

            ' MaxTime is in minutes and comes from i as the last pass left it: the main series
            ' length, or the last junction contributor's.
            MaxTime = i * Dur

            ' A minute axis that runs past Tc keeps automatic ticks.
            If Not (InT = 1 And MaxTime > Tc) Then
            ' Reaching this Select with MaxTime above Tc means hours are in use, so the units
            ' below are hours: 600 min (10 h) falls under 780 and gets quarter-hour minor and
            ' one-hour major ticks. Spans over 1560 min keep automatic ticks.
            Select Case MaxTime
                Case Is <= Tc
                    If InT = 1 Then
                        ' Minute axes shorter than 30 min keep automatic ticks.
                        If Not MaxTime < 30 Then
                            .View.AxisX.MinorUnit = 2
                            .View.AxisX.MajorUnit = 10
                            ' Rounds the axis end up to the next 10 minutes: MaxTime = 125 gives
                            ' Fix(12.5) × 10 = 120 < 125, so Max = 130, while 120 stays automatic.
                            If Fix(MaxTime / 10) * 10 < MaxTime Then
                                .View.AxisX.AutoMax = False
                                .View.AxisX.Max = (Fix(MaxTime / 10) + 1) * 10
                            End If
                        End If
                    Else
                        ' An hour axis can still have MaxTime within Tc when i differs from the
                        ' first-pass span; tenths of an hour are used then.
                        .View.AxisX.MinorUnit = 0.1
                        .View.AxisX.MajorUnit = 1
                    End If
                Case Is <= 360
                    .View.AxisX.MinorUnit = 0.1
                    .View.AxisX.MajorUnit = 1
                Case Is <= 780
                    .View.AxisX.MinorUnit = 0.25
                    .View.AxisX.MajorUnit = 1
                Case Is <= 1560
                    .View.AxisX.MinorUnit = 0.5
                    .View.AxisX.MajorUnit = 1
                Case Else

            End Select
            End If

            .View.AxisX.MinorGridStroke = New SolidColorBrush(Colors.LightGray)
            .View.AxisX.MinorGridStrokeThickness = 0.5
            .View.AxisX.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
            .View.AxisX.MajorGridStrokeDashes = Nothing
            .View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
            .View.AxisY.MajorGridStrokeDashes = Nothing
            .View.AxisX.MajorTickHeight = 6
            .View.AxisX.MinorTickHeight = 4
            .View.AxisY.MajorTickHeight = 6
            .View.AxisY.MinorTickHeight = 4

            ' The title follows InT, the divisor applied to every plotted time.
            If InT = 1 Then
                .View.AxisX.Title = "Time (min)"
            Else
                .View.AxisX.Title = "Time (hrs)"
            End If

            .View.AxisY.Title = "Q (" & UnitQ & ")"

            LineAreaOptions.SetOptimizationRadius(HydroChart, 1)

            ' The legend shows for types that add companion series, otherwise only when the
            ' critical-volume lines are drawn.
            Select Case HydType(HydNo)

                Case "Pond Route", "Reach", "Diversion1", "Diversion2", "Junction"
                    HydroLegend.Visibility = Visibility.Visible
                Case Else
                    If CriticalTimeFrom >= 0 And CriticalTimeTo > CriticalTimeFrom Then
                        HydroLegend.Visibility = Visibility.Visible
                    Else
                        HydroLegend.Visibility = Visibility.Collapsed
                    End If

            End Select

            ' The chart type is set inside the update block; EndUpdate then applies series and
            ' axis settings together.
            .ChartType = ChartType.Line

            .EndUpdate()

        End With

    End Sub


End Class
