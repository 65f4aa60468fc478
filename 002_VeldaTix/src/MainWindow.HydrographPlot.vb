' Draws the flow-versus-time chart for the hydrographs listed in HydSelections, for the design
' storm chosen by IdfIndex. A first pass over the selections finds the longest point count to
' plot, which sets the time unit (minutes or hours) and the line thickness. A second pass builds
' one XYDataSeries per selection. When only one hydrograph is selected, it also adds extra series
' that depend on the hydrograph type, and it can add elevation or cumulative-volume curves on a
' second Y axis. Axis limits, gridlines, legend and title are then set between BeginUpdate and
' EndUpdate, and SetupChartTable receives the final point count and time scale.
Imports System.Math
Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF
Imports C1.WPF.C1Chart
Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Reads module-level state it does not own (Hyd, Qpk, Tpk, Dur, HydSelections and the chart
    ''' toggles), and may change ElvTOn and the elevation button when exfiltration blocks the
    ''' elevation plot. Last is reused: the first pass uses it to pick the time unit, and the second
    ''' pass recomputes it for the axis range and the table.
    ''' </summary>
    Public Sub PlotHyd()
        'plots the hydrograph for the selections 
        Dim i, Scl, Last As Integer
        Dim HydMax As Single
        ' Plotted stays True and is only used as the value ChartLegendOn is compared against.
        Dim Plotted As Boolean = True
        Dim Decimals As Integer
        Dim Pts As Integer
        Dim RT, RM As Single
        Dim HydLineThick, LastMin As Integer

        Last = 0
        Scl = 0
        HydMax = 0
        ' 180 minutes is the cut-off: shorter plots use minutes on the X axis, longer ones use
        ' hours.
        Decimals = 180 'number of minutes of plot where Not using decimal hrs
        Dim Pond_TransBrush As New SolidColorBrush
        Pond_TransBrush.Color = ColorConverter.ConvertFromString("#FF4A96C2")
        ' Clears the previous series and axes before anything is added, so the secondary elevation
        ' or volume axis can be created fresh below.
        HydroChart.Reset(True)

        HydroChart.BeginUpdate()

        ' First pass: only measures how many points each selected hydrograph needs, so Scl and the
        ' line thickness are known before any series is built.
        For X = 1 To UBound(HydSelections)
            'plot the hydrograph Or channel routing reach hydrograph, If selected
            Y = HydSelections(X)

            ' Zero entries in HydSelections are empty slots, and a zero peak means there is
            ' nothing to draw.
            If Y > 0 And Qpk(Y, IdfIndex) > 0 Then 'must be selected and non-zero

                'find number of points to plot - up to the point past the peak where
                'Q drops below 0.5% of peak Q or below 1% of SIQFactor
                For Pts = 1 To MainMod.Pts
                    ' The cut-off depends on the type. Rational, Mod Rational and Manual
                    ' hydrographs stop at the first zero value after the peak time. All other
                    ' types stop once the flow after the peak falls below 0.5% of the peak or
                    ' below 1% of SIQFactor.
                    Select Case HydType(Y)
                        Case "Rational", "Mod Rational", "Manual"
                            If Pts * Dur > Tpk(Y, IdfIndex) And Hyd(Pts, Y, IdfIndex) = 0 Then Exit For
                        Case Else
                            If Pts * Dur > Tpk(Y, IdfIndex) And
                              (Hyd(Pts, Y, IdfIndex) < 0.005 * Qpk(Y, IdfIndex) Or Hyd(Pts, Y, IdfIndex) < 0.01 * SIQFactor) Then Exit For
                    End Select
                Next
                ' If no point meets the cut-off, the For loop leaves Pts one past its upper bound.
                ' For example, with MainMod.Pts = 300 it ends at 301 and is set back to 299.
                If Pts > MainMod.Pts Then Pts = MainMod.Pts - 1
                If Pts > Last Then Last = Pts

            End If
        Next X

            ' Example: Dur = 5 and Last = 40 give 200 minutes, which is over 180, so Scl = 60 and
            ' the times are plotted in hours as i * 5 / 60.
            If Last * Dur <= Decimals Then
                Scl = 1
            Else
                Scl = 60
            End If

            ' Plots covering 13 hours or more get thinner lines (3 instead of 4).
            If Last * Dur / 60 >= 13 Then
                HydLineThick = 3
            Else
                HydLineThick = 4
            End If

            ' Last is reset so the second pass records the longest series actually drawn. It can
            ' differ from the first pass, which used a type-specific cut-off.
            Last = 0
            'now actually start plotting hydrographs 
        For X = 1 To UBound(HydSelections)
            'plot the hydrograph Or channel routing reach hydrograph, If selected
            Y = HydSelections(X)
            If Y > 0 And Qpk(Y, IdfIndex) > 0 Then 'must be selected and non-zero
                'find number of points to plot
                For Pts = 1 To MainMod.Pts
                    If Pts * Dur > Tpk(Y, IdfIndex) And
                        (Hyd(Pts, Y, IdfIndex) < 0.005 * Qpk(Y, IdfIndex) Or Hyd(Pts, Y, IdfIndex) < 0.01 * SIQFactor) Then Exit For
                Next
                If Pts > MainMod.Pts Then Pts = MainMod.Pts - 1
                ' Arrays run from 0 to Pts and the fill loop starts at 1. Index 0 keeps time 0 and
                ' flow 0, so each curve starts at the origin.
                Dim Q(Pts) As Single
                Dim qt(Pts) As Single
                If Pts > Last Then Last = Pts
                For i = 1 To Pts
                    qt(i) = i * Dur / Scl
                    Q(i) = Hyd(i, Y, IdfIndex)
                Next
                ' HydMax tracks the largest peak drawn. It later sets the Y axis maximum and
                ' decides whether the chart is shown at all.
                If HydMax < Qpk(Y, IdfIndex) Then HydMax = Qpk(Y, IdfIndex)
                Dim HydSeries As New XYDataSeries

                HydSeries.XValuesSource = qt
                HydSeries.ValuesSource = Q
                HydSeries.Label = HydName(Y)
                HydSeries.ConnectionStrokeThickness = HydLineThick

                ' Colours follow the position X in the selection list, not the hydrograph number
                ' Y.
                HydSeries.ConnectionStroke = HydColors(X)

                'plot individual subwatershed
                If HydSelections(2) = 0 Then
                    ' The type-specific extras below are only added when a single hydrograph is
                    ' selected, that is, when the second slot of HydSelections is empty.
                    Select Case HydType(Y)
                        Case "Junction"
                            'add all upstream hydrographs combined at the junction
                            Dim SavePts As Integer = Pts
                            ' Only hydrographs with a lower index than the junction are checked,
                            ' and ComboSel(Y, L) marks those combined at it. Each gets its own
                            ' truncated length.
                            For L As Integer = 1 To Y - 1
                                If ComboSel(Y, L) And Qpk(L, IdfIndex) > 0 Then
                                    ' This loop reuses Pts; the count for this selection is
                                    ' restored after all upstream hydrographs are added.
                                    For Pts = 1 To MainMod.Pts
                                        If Pts * Dur > Tpk(L, IdfIndex) And
                                        (Hyd(Pts, L, IdfIndex) < 0.005 * Qpk(L, IdfIndex) Or Hyd(Pts, L, IdfIndex) < 0.01 * SIQFactor) Then Exit For
                                    Next
                                    If Pts > MainMod.Pts Then Pts = MainMod.Pts - 1
                                    ' The arrays are sized from this upstream hydrograph's own
                                    ' point count, not the junction's.
                                    Dim ElOut2(Pts) As Single
                                    Dim qt2(Pts) As Single
                                    For i = 1 To Pts
                                        qt2(i) = i * Dur / Scl
                                        ElOut2(i) = Hyd(i, L, IdfIndex)
                                    Next
                                    Dim DatUp As New XYDataSeries
                                    DatUp.XValuesSource = qt2
                                    DatUp.ValuesSource = ElOut2
                                    DatUp.Label = HydName(L)
                                    DatUp.ConnectionStrokeThickness = HydLineThick
                                    ' Upstream colours are offset by one from the hydrograph
                                    ' index, so upstream hydrograph 1 uses HydColors(2).
                                    DatUp.ConnectionStroke = HydColors(L + 1)
                                    HydroChart.Data.Children.Add(DatUp)
                                End If
                            Next
                            ' Restores the junction's own point count for the elevation and volume
                            ' code further down.
                            Pts = SavePts
                        Case "Reach", "Diversion1", "Diversion2"
                            'now plot hydrograph with inflowing hydrograph
                            Dim InOut(Pts) As Single
                            Dim qt2(Pts) As Single
                            For i = 1 To Pts
                                qt2(i) = i * Dur / Scl
                                InOut(i) = Hyd(i, InflowA(Y), IdfIndex)

                            Next
                            Dim DatIn As New XYDataSeries
                            DatIn.XValuesSource = qt2
                            DatIn.ValuesSource = InOut
                            DatIn.Label = HydName(InflowA(Y))
                            DatIn.ConnectionStrokeThickness = HydLineThick
                            DatIn.ConnectionStroke = HydColors(2)
                            HydroChart.Data.Children.Add(DatIn)
                            ' Raises HydMax to the inflow peak so the Y axis is tall enough for
                            ' the inflow curve as well as the outflow.
                            If HydMax < Qpk(InflowA(Y), IdfIndex) Then
                                HydMax = Qpk(InflowA(Y), IdfIndex)
                            End If
                        Case "Pond Route"
                            ' With exfiltration extracted from a pond that has exfiltration, the
                            ' elevation plot is switched off and its button unchecked. This
                            ' prevents the elevation block after the Select from running for this
                            ' call.
                            If ElvTOn And ExfilRate(Rn(Y)) > 0 And ExtractExfilOutflow(Rn(Y)) = True Then
                                Msg = "Cannot show Elev vs. Time after exfiltration has been extracted."
                                MessageBox.Show(Msg, "Plot Elev vs. Time", MessageBoxButton.OK, MessageBoxImage.Information)
                                ElvTOn = False
                                C1ChartButElvt.IsChecked = False
                            End If
                            ' The inflow and related curves are drawn only in plain flow mode, not
                            ' when elevation or volume is being shown.
                            If ElvTOn = False And ChartVolOn = False Then
                                Dim InOut(Pts) As Single
                                Dim qt2(Pts) As Single
                                For i = 1 To Pts
                                    qt2(i) = i * Dur / Scl
                                    InOut(i) = Hyd(i, InflowA(Y), IdfIndex)
                                Next
                                Dim DatIn As New XYDataSeries
                                DatIn.XValuesSource = qt2
                                DatIn.ValuesSource = InOut
                                DatIn.Label = HydName(InflowA(Y))
                                DatIn.ConnectionStrokeThickness = HydLineThick
                                DatIn.ConnectionStroke = Pond_TransBrush
                                If HydMax < Qpk(InflowA(Y), IdfIndex) Then
                                    HydMax = Qpk(InflowA(Y), IdfIndex)
                                End If
                                If PondConnect(Y) = False Then
                                    'plot the required storage too if no inflow hydrograph is attached to the pond... 
                                    If Pts <= 300 Then 'only do it if we aren't at the max number of hydrograph points yet
                                        Dim RS, RQp As Single
                                        ' RS is the peak time in plot units, so RS * Scl / Dur is
                                        ' the number of time steps up to the peak. Example: Tpk =
                                        ' 60 and Dur = 5 give 12 steps and arrays sized 36
                                        ' (indices 0 to 36).
                                        RS = Tpk(Y, IdfIndex) / Scl
                                        RQp = Qpk(Y, IdfIndex)
                                        Dim ReqdStor As New XYDataSeries
                                        Dim RDQt(RS * Scl / Dur * 3), RDStor(RS * Scl / Dur * 3) As Single
                                        ' s starts at -2 so the first pass of the loop writes
                                        ' slots 1, 2 and 3. Each step fills three slots: the
                                        ' inflow point, the outflow point at the same time, and a
                                        ' NaN break.
                                        Dim s As Integer = -2
                                        ReqdStor.XValuesSource = RDStor
                                        ReqdStor.ValuesSource = RDQt
                                        ReqdStor.ConnectionStrokeThickness = 1
                                        ReqdStor.Label = "Req'd Stor"
                                        ' Together with ShowNaNGap, each step draws a separate
                                        ' vertical segment between inflow and outflow up to the
                                        ' peak time. This shades the storage between the two
                                        ' curves.
                                        For i = 1 To RS * Scl / Dur
                                            s = s + 3
                                            RDQt(s) = Hyd(i, InflowA(Y), IdfIndex)
                                            RDStor(s) = i * Dur / Scl 'time
                                            RDQt(s + 1) = Hyd(i, Y, IdfIndex)
                                            RDStor(s + 1) = i * Dur / Scl
                                            RDQt(s + 2) = Single.NaN 'Null
                                            RDStor(s + 2) = Single.NaN
                                        Next
                                        ReqdStor.ConnectionStroke = Pond_TransBrush
                                        'add to hydrograph below... does not use X counter
                                        HydroChart.Data.Children.Add(ReqdStor)
                                        ' ShowNaNGap makes the chart break the line at the NaN
                                        ' entries instead of joining across them.
                                        ReqdStor.Display = SeriesDisplay.ShowNaNGap
                                    End If
                                    ' The inflow curve is added after the storage bars in this
                                    ' branch.
                                    HydroChart.Data.Children.Add(DatIn)
                                Else
                                    'add pond discharge for lower routings connected to upper pond
                                    Dim DOut(Pts) As Single
                                    Dim qt2(Pts) As Single
                                    For i = 1 To Pts
                                        qt2(i) = i * Dur / Scl
                                        DOut(i) = InH(i, Y, IdfIndex)
                                    Next
                                    Dim DatOut As New XYDataSeries
                                    DatOut.XValuesSource = qt2
                                    DatOut.ValuesSource = DOut
                                    DatOut.Label = "Upper Pond Out"
                                    DatOut.ConnectionStrokeThickness = 2
                                    DatOut.ConnectionStroke = HydColors(1)
                                    ' A dash pattern of 2 on and 2 off marks this curve as a
                                    ' dashed line.
                                    Dim AddPattern As New DoubleCollection
                                    AddPattern.Add(2)
                                    AddPattern.Add(2)
                                    DatOut.ConnectionStrokeDashes = AddPattern
                                    HydroChart.Data.Children.Add(DatIn)
                                    HydroChart.Data.Children.Add(DatOut)
                                    ' When there is also a second inflow InflowB, the combined
                                    ' inflow to the lower pond is drawn as upper outflow plus that
                                    ' hydrograph, point by point.
                                    If InflowB(Y) > 0 Then
                                        'add lower pond inflow for routings below upper pond too, if there is any...
                                        ReDim DOut(Pts)
                                        ReDim qt2(Pts)
                                        For i = 1 To Pts
                                            qt2(i) = i * Dur / Scl
                                            DOut(i) = InH(i, Y, IdfIndex) + Hyd(i, InflowB(Y), IdfIndex)
                                        Next
                                        DatOut = New XYDataSeries
                                        DatOut.XValuesSource = qt2
                                        DatOut.ValuesSource = DOut
                                        DatOut.Label = "Inflow to Lower"
                                        DatOut.ConnectionStrokeThickness = 2
                                        DatOut.ConnectionStroke = HydColors(4)
                                        HydroChart.Data.Children.Add(DatOut)
                                    End If
                                End If
                            End If
                        ' Only drawn when a target release rate MRQT exists and volume mode is
                        ' off.
                        Case "Mod Rational"
                            'for modified Rational, plot the target QT and RS if batch combo is run
                            If HydType(Y) = "Mod Rational" And MRQT(Y, IdfIndex) > 0 And ChartVolOn = False Then
                                Dim Qout(Pts) As Single
                                Dim qt2(Pts) As Single
                                For i = 1 To Pts
                                    ' Searches after the peak for the first step where the flow
                                    ' has dropped to the target rate or below.
                                    If i * Dur > Tpk(Y, IdfIndex) And Hyd(i, Y, IdfIndex) <= MRQT(Y, IdfIndex) Then
                                        'add a point at the Max target release rate
                                        'one of these points will be too low, and the other too high, for 
                                        'the chosen T time, so set it at whichever is closer...
                                        If Abs(Hyd(i, Y, IdfIndex) - MRQT(Y, IdfIndex)) < Abs(Hyd(i - 1, Y, IdfIndex) - MRQT(Y, IdfIndex)) Then
                                            Qout(i) = Hyd(i, Y, IdfIndex)
                                            qt2(i) = i * Dur / Scl
                                        Else
                                            Qout(i) = Hyd(i - 1, Y, IdfIndex)
                                            qt2(i) = (i - 1) * Dur / Scl
                                        End If
                                        ' Only index i is filled in Qout and qt2; every other
                                        ' entry stays (0, 0). The "Target Q" series therefore runs
                                        ' from the origin out to (RT, RM) and back. If no step
                                        ' qualifies, RT and RM keep their earlier values, which
                                        ' are 0 unless an earlier Mod Rational selection in this
                                        ' call set them.
                                        RT = qt2(i)
                                        RM = Qout(i)
                                        Exit For
                                    End If
                                Next
                                Dim DatOut As New XYDataSeries
                                DatOut.XValuesSource = qt2
                                DatOut.ValuesSource = Qout
                                DatOut.Label = "Target Q"
                                DatOut.ConnectionStrokeThickness = HydLineThick
                                DatOut.ConnectionStroke = HydColors(2)
                                'add rectangular solid for required storage too
                                Dim ReqdStor As New XYDataSeries
                                ' RT is in plot time units, so RT * Scl / Dur is the number of
                                ' steps up to the target point, with three slots each. Example: RT
                                ' = 0.5 hours, Scl = 60 and Dur = 5 give 6 steps and 18 slots.
                                Dim RDQt(RT * Scl / Dur * 3), RDStor(RT * Scl / Dur * 3) As Single
                                Dim s As Integer = -2
                                ReqdStor.XValuesSource = RDStor
                                ReqdStor.ValuesSource = RDQt
                                ReqdStor.ConnectionStrokeThickness = 1
                                ReqdStor.Label = "Req'd Stor"
                                ' Each step pairs a straight ramp from the origin up to the target
                                ' flow RM at time RT with the hydrograph flow at the same time,
                                ' then a NaN break. This draws vertical bars for the storage
                                ' between the ramp and the hydrograph. When RT is 0 the loop does
                                ' not run, so RM / RT is never evaluated.
                                For i = 1 To RT * Scl / Dur
                                    s = s + 3
                                    RDQt(s) = RM / RT * i * Dur / Scl
                                    RDStor(s) = i * Dur / Scl 'time
                                    RDQt(s + 1) = Hyd(i, Y, IdfIndex)
                                    RDStor(s + 1) = i * Dur / Scl
                                    RDQt(s + 2) = Single.NaN 'Null
                                    RDStor(s + 2) = Single.NaN
                                Next
                                ReqdStor.ConnectionStroke = HydColors(2)
                                'add to hydrograph below... does not use X counter
                                HydroChart.Data.Children.Add(ReqdStor)
                                ReqdStor.Display = SeriesDisplay.ShowNaNGap

                                HydroChart.Data.Children.Add(DatOut)
                            End If
                        Case Else
                    End Select
                End If
                ' The selection's own hydrograph is added after the type-specific series built
                ' above.
                HydroChart.Data.Children.Add(HydSeries)
                'if plotting the elevation hydrograph we need to make a loop and plot the 
                'routing too- but only for the single plot...
                'plot elevation time too
                If ElvTOn And HydSelections(2) = 0 And HydType(Y) = "Pond Route" Then
                    If PondConnect(Y) = False Then
                        ' Elevations are recomputed here only for a pond not connected to an upper
                        ' pond.
                        PondCalcs.ComputeElvTime(Y, IdfIndex)
                    End If
                    Dim Stage(Pts) As Single
                    Dim qt2(Pts) As Single
                    If Pts > Last Then Last = Pts
                    For i = 1 To Pts
                        qt2(i) = i * Dur / Scl
                        If PondConnect(Y) = False Then
                            ' Both branches read the stage from the index-0 column of Hyd.
                            Stage(i) = Hyd(i, 0, IdfIndex)
                        Else
                            'this is for an upper pond not connected with the inflow hydrograph
                            Stage(i) = Hyd(i, 0, IdfIndex)
                        End If
                    Next
                    ' Copies the first stage into index 0 so the curve does not start at elevation
                    ' 0.
                    Stage(0) = Stage(1)
                    ' The secondary axis is created only on the first selection, and series find
                    ' it by the name EvtAxisY. Creating it on later selections would add duplicate
                    ' axes.
                    If X = 1 Then
                        'add axis - but only on the first...
                        Dim ElvAxis As New C1.WPF.C1Chart.Axis
                        ElvAxis.AxisType = AxisType.Y
                        ElvAxis.Position = AxisPosition.Far
                        ElvAxis.Title = "Elev (" & UnitFeet & ")"
                        ElvAxis.Name = "EvtAxisY"
                        HydroChart.View.Axes.Add(ElvAxis)
                    End If
                    Dim Dat As New XYDataSeries
                    Dat.XValuesSource = qt2
                    Dat.ValuesSource = Stage
                    If PondConnect(Y) = True Then
                        Dat.Label = "Elev Lower"
                    Else
                        Dat.Label = "Elev"
                    End If
                    Dat.ConnectionStrokeThickness = HydLineThick
                    If HydSelections(2) = 0 Then
                        'if only list is the hydrograph list, add colors.
                        Dat.ConnectionStroke = HydColors(2)
                    Else
                        'if list is the pond/junction list, use hydrograph colors and start with index 2
                        Dat.ConnectionStroke = HydColors(X)
                    End If
                    HydroChart.Data.Children.Add(Dat)
                    ' Links this series to the named elevation axis instead of the flow axis.
                    Dat.AxisY = "EvtAxisY"
                    If PondConnect(Y) = True Then
                        'add elev of upper pond too
                        ReDim Stage(Pts)
                        ReDim qt2(Pts)
                        If Pts > Last Then Last = Pts
                        For i = 1 To Pts
                            qt2(i) = i * Dur / Scl
                            ' For a connected pond, IEvT supplies the upper pond's elevations,
                            ' drawn dashed on the same elevation axis.
                            Stage(i) = IEvT(i, Y, IdfIndex)
                        Next
                        Stage(0) = Stage(1)
                        Dim Datupper As New XYDataSeries
                        Datupper.XValuesSource = qt2
                        Datupper.ValuesSource = Stage
                        Datupper.Label = "Elev Upper"
                        Datupper.ConnectionStrokeThickness = 2
                        If HydSelections(2) = 0 Then
                            'if only list is the hydrograph list, add colors.
                            Datupper.ConnectionStroke = HydColors(2)
                        Else
                            'if list is the pond/junction list, use hydrograph colors and start with index 2
                            Datupper.ConnectionStroke = HydColors(X)
                        End If
                        Dim AddPattern As New DoubleCollection
                        AddPattern.Add(2)
                        AddPattern.Add(2)
                        Datupper.ConnectionStrokeDashes = AddPattern
                        HydroChart.Data.Children.Add(Datupper)
                        Datupper.AxisY = "EvtAxisY" 
                    End If
                End If
                ' Volume mode draws the running volume as a percentage of the total Vol(Y,
                ' IdfIndex).
                If ChartVolOn And HydSelections(2) = 0 Then
                    'plot volume as percent of ultimate
                    Dim VolLast As Single = 0
                    Dim VFrac(Pts) As Single
                    Dim qt2(Pts) As Single
                    If Pts > Last Then Last = Pts
                    For i = 1 To Pts
                        qt2(i) = i * Dur / Scl
                        ' Flow times Dur * 60 turns each time step from minutes into seconds
                        ' before summing. Example: flow 2 over a 5-minute step adds 600 to the
                        ' running volume.
                        VolLast = VolLast + Hyd(i, Y, IdfIndex) * Dur * 60
                        VFrac(i) = VolLast / Vol(Y, IdfIndex) * 100
                    Next
                    If X = 1 Then
                        'add axis - but only on the first...
                        Dim VolAxis As New C1.WPF.C1Chart.Axis
                        VolAxis.AxisType = AxisType.Y
                        VolAxis.Position = AxisPosition.Far
                        VolAxis.Title = "Vol (%)"
                        VolAxis.Name = "VAxisY"
                        ' The volume axis is fixed at 0 to 100 percent, regardless of the data.
                        VolAxis.Min = 0
                        VolAxis.Max = 100
                        HydroChart.View.Axes.Add(VolAxis)
                    End If
                    Dim DatVol As New XYDataSeries
                    DatVol.XValuesSource = qt2
                    DatVol.ValuesSource = VFrac
                    DatVol.Label = "Volume"
                    DatVol.ConnectionStrokeThickness = HydLineThick
                    If HydSelections(2) = 0 Then
                        'if only list is the hydrograph list, add colors.
                        DatVol.ConnectionStroke = Pond_TransBrush
                    Else
                        'if list is the pond/junction list, use hydrograph colors and start with index 2
                        DatVol.ConnectionStroke = HydColors(X)
                    End If
                    HydroChart.Data.Children.Add(DatVol)
                    DatVol.AxisY = "VAxisY"
                End If
            End If
        Next

        ' A zero HydMax means no selection had a non-zero peak, so the chart is hidden rather than
        ' shown empty.
        If HydMax > 0 Then
            HydroChart.Visibility = Windows.Visibility.Visible
        Else
            'nothing to plot
            HydroChart.Visibility = Windows.Visibility.Hidden
        End If

        'Define local actions (zoom/translate)
        HydroChart.Actions.Add(New ZoomAction)
        HydroChart.Actions.Add(New TranslateAction)
        ' Resets the Y axis to its full, unzoomed view before the limits below are applied.
        HydroChart.View.AxisY.MinScale = 1
        HydroChart.View.AxisY.Scale = 1
        HydroChart.View.AxisY.Value = 0.5
        HydroChart.View.AxisX.MinScale = 0.001

        ' With elevations on a second axis, the flow axis keeps automatic scaling.
        If ElvTOn = True Then
            HydroChart.View.AxisY.AutoMax = True
        Else
            ' Finds the smallest factor from 1.15 up to 2 that lifts the peak to a higher whole
            ' number, leaving at least 15% headroom. Example: HydMax = 10 gives 11.5, truncated to
            ' 11, so the axis maximum is 11. For small peaks where no factor reaches the next
            ' whole number, the axis maximum is left unchanged.
            For zf As Single = 1.15 To 2 Step 0.05
                If Fix(HydMax * zf) > HydMax Then
                    HydroChart.View.AxisY.AutoMax = False
                    HydroChart.View.AxisY.Max = Fix(HydMax * zf)
                    Exit For
                End If
            Next
        End If
        HydroChart.View.AxisX.AutoMin = False
        HydroChart.View.AxisX.Min = 0

        HydroChart.View.AxisX.AutoMax = True

        ' Last holds the longest point count among the plotted series.
        LastMin = Last * Dur
        With HydroChart
            Select Case LastMin
                ' Minute-scale plots shorter than 30 minutes keep the chart's default ticks.
                Case Is <= Decimals
                    'show minutes and major gridlines every 10 minutes
                    If Scl = 1 Then
                        If LastMin >= 30 Then
                            .View.AxisX.MinorUnit = 2
                            .View.AxisX.MajorUnit = 10
                            ' Rounds the X axis end up to the next 10 minutes. Example: 145
                            ' minutes gives Fix(14.5) * 10 = 140 < 145, so the maximum becomes
                            ' 150.
                            If Fix(LastMin / 10) * 10 < LastMin Then
                                .View.AxisX.AutoMax = False
                                .View.AxisX.Max = (Fix(LastMin / 10) + 1) * 10
                            End If
                        End If
                    Else
                        ' This branch covers a second-pass length of 180 minutes or less while the
                        ' first pass picked hours. Ticks are then set in tenths of an hour.
                        .View.AxisX.MinorUnit = 0.1
                        .View.AxisX.MajorUnit = 1
                    End If

                ' From here on the times are in hours, so the units are fractions of an hour.
                ' Longer plots get coarser minor ticks. Beyond 1560 minutes the chart's own tick
                ' spacing is kept.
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

            'x and y axes - gridlines
            'Set further properties for custom Grridlines
            Dim minorGridStroke As SolidColorBrush = New SolidColorBrush(Colors.LightGray)
            HydroChart.View.AxisX.MinorGridStroke = minorGridStroke
            HydroChart.View.AxisX.MinorGridStrokeThickness = 0.5
            Dim majorGridStroke As SolidColorBrush = New SolidColorBrush(Colors.DarkGray)
            HydroChart.View.AxisX.MajorGridStroke = majorGridStroke
            HydroChart.View.AxisX.MajorGridStrokeDashes = Nothing
            HydroChart.View.AxisY.MajorGridStroke = New SolidColorBrush(Colors.DarkGray)
            HydroChart.View.AxisY.MajorGridStrokeDashes = Nothing
            'Tick properties
            HydroChart.View.AxisX.MajorTickHeight = 6
            HydroChart.View.AxisX.MinorTickHeight = 4
            HydroChart.View.AxisY.MajorTickHeight = 6
            HydroChart.View.AxisY.MinorTickHeight = 4
            'titles
            If Scl = 1 Then
                HydroChart.View.AxisX.Title = "Time (min)"
            Else
                HydroChart.View.AxisX.Title = "Time (hrs)"
            End If
            ' UnitQ supplies the flow unit shown in the Y axis title.
            HydroChart.View.AxisY.Title = "Q (" & UnitQ & ")"
        End With

        LineAreaOptions.SetOptimizationRadius(HydroChart, 1)

        ' Plotted is always True, so the legend is shown exactly when ChartLegendOn is True.
        Select Case ChartLegendOn
            Case Is = Plotted
                HydroLegend.Visibility = Windows.Visibility.Visible
            Case Else
                HydroLegend.Visibility = Windows.Visibility.Collapsed
        End Select

        ' The title is only shown for a single selection. It is built from HNo rather than the
        ' loop's Y.
        If HydSelections(2) = 0 And ChartTitleOn Then
            HydChartTitle.Visibility = Windows.Visibility.Visible
            HydChartTitle.Text = HydName(HNo) & " - " & GetReturnPeriod(IdfIndex) & "-yr, Qp = " & Format(Qpk(HNo, IdfIndex), UnitFormat) & " " & UnitQ
            Select Case HydType(HNo)
                Case Is = "Mod Rational"
                    ' For a Mod Rational hydrograph, the required storage is added to the title
                    ' only when it is positive. Its number format depends on its size through
                    ' FormatVol.
                    If MRStor(HNo, IdfIndex) > 0 Then
                        HydChartTitle.Text = HydChartTitle.Text & " | Req'd Stor = " & Format(MRStor(HNo, IdfIndex), FormatVol(MRStor(HNo, IdfIndex))) & " " & UnitVol
                    End If
            End Select
        Else
            HydChartTitle.Visibility = Windows.Visibility.Collapsed
            HydChartTitle.Text = ""
        End If

        ' Sets the chart type and scrollbars before EndUpdate so the new series, axes and settings
        ' are applied together.
        HydroChart.ChartType = ChartType.AreaLine
        UpdateScrollbars()
        HydroChart.EndUpdate()
        ' Passes the second-pass point count and the chosen time scale, so the table matches the
        ' plotted time span and units.
        If ChartGridOn = True Then Call SetupChartTable(Last, Scl)

    End Sub


End Class
