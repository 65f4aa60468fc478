Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports Microsoft.Win32
Imports System.Data
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window
    ''' <summary>
    ''' Draws the selected hydrographs into HydroChart. A single pond route with the pond chart
    ''' button on shows the outlet canvas instead and returns early. Otherwise every series is
    ''' built, then the axes, title, detention time and data table.
    ''' </summary>
    Public Sub PlotHyd()
        Dim g, h, i, j, k As Integer, jf As Boolean = True
        Dim cx As Single, ox, oy As Single
        Dim b, c, cz As Integer
        Dim z As Single, startsf As Boolean
        Dim br As New SolidColorBrush

        'Check to see if hydrographs in the array 'HydSelections' are actually selected 
        If HydSelections(2) = 0 Then               'Turn off pond outlet display chart and turn milestone button back on if this is a pond route being plotted
            ' HydSelections(2) = 0 is treated throughout as a single selection, held in
            ' HydSelections(1).
            Y = HydSelections(1)
            If HydType(Y) = "Pond Route" Then
                ' With the pond chart button on and a single pond route selected, the outlet
                ' canvas replaces the chart. The method then returns at the Exit Sub below,
                ' skipping all chart, title and table setup.
                If ChartButPond.IsChecked = True Then
                    'Determine if pond outlets exist
                    If FSpVol(1, Rn(HNo)) > 0 Or FSpVol(2, Rn(HNo)) > 0 Or FSpVol(3, Rn(HNo)) > 0 Or FSpVol(4, Rn(HNo)) > 0 Then
                        EDLinesCheck.Visibility = Visibility.Visible
                    Else
                        EDLinesCheck.Visibility = Visibility.Collapsed
                    End If
                    CanvasPlPr.Visibility = Visibility.Visible
                    HydroChart.Visibility = Visibility.Collapsed

                    If PondConnect(Y) Then             'Check if the pond is connected to a lower pond to determine whether to plot upper or lower pond outlets
                        If UpperPondView Then       'If upper pond is being plotted, then plot it here
                            Rno = Rn(HNo)
                            If PlanViewPond Then
                                ' The upper pond view passes InMEL, while the lower pond and
                                ' unconnected branches pass Mel.
                                PlotPondOutletsPlan(HydSelections(1), Rno, InMEL(HydSelections(1), IdfIndex))   'Plot pond outlets and vertical lines at the end of the rainfall event (if requested)
                            Else
                                PlotPondOutletsProfile(HydSelections(1), Rno, InMEL(HydSelections(1), IdfIndex))    'Plot pond outlets in profile
                            End If
                        Else                        'Plot the lower pond outlets
                            If (ExfilRate(LowerRn(HNo)) > 0) And ExtractExfilOutflow(LowerRn(HNo)) Then      'Cancels out inflow exfiltration if applicable
                                ' This writes into EvT itself, so all Pts steps keep the single
                                ' Mel value after the plot. Any later reader of EvT sees the flat
                                ' series.
                                For n As Integer = 0 To Pts - 1
                                    EvT(n, HydSelections(1), IdfIndex) = Mel(HydSelections(1), IdfIndex)
                                Next
                            End If
                            If PlanViewPond Then
                                PlotPondOutletsPlan(HydSelections(1), LowerRn(HNo), Mel(HydSelections(1), IdfIndex))   'Plot pond outlets and vertical lines at the end of the rainfall event (if requested)
                            Else
                                PlotPondOutletsProfile(HydSelections(1), LowerRn(HNo), Mel(HydSelections(1), IdfIndex))    'Plot pond outlets in profile
                            End If
                        End If
                    Else                        'If not connected to a lower pond, then plot this routing's outlets
                        ' A zero in Rn(Y) is stored back as 1, so later reads of Rn(Y) see at
                        ' least 1.
                        If Rn(Y) = 0 Then Rn(Y) = 1
                        Rno = Rn(HNo)
                        If (ExfilRate(Rno) > 0) And ExtractExfilOutflow(Rno) Then      'Cancels out inflow exfiltration if applicable
                            ' This overwrites EvT the same way as the lower pond branch above.
                            For n As Integer = 0 To Pts - 1
                                EvT(n, HydSelections(1), IdfIndex) = Mel(HydSelections(1), IdfIndex)
                            Next
                        End If
                        If PlanViewPond Then
                            PlotPondOutletsPlan(HydSelections(1), Rno, Mel(HydSelections(1), IdfIndex))   'Plot pond outlets and vertical lines at the end of the rainfall event (if requested)
                        Else
                            PlotPondOutletsProfile(HydSelections(1), Rno, Mel(HydSelections(1), IdfIndex))    'Plot pond outlets in profile
                        End If
                    End If
                    Exit Sub
                End If
            End If

        End If

        'Otherwise, hydrograph selections are good, so go ahead and plot them (or at least prepare to plot them)
        EDLinesCheck.Visibility = Visibility.Collapsed
        CanvasPlPr.Visibility = Visibility.Collapsed
        HydroChart.Visibility = Visibility.Visible

        ModRatTrialsChk.Visibility = Visibility.Collapsed
        startsf = False

        j = 0               'Set unit divisor. When j = 1, units are in minutes. When j = 60, units are in hours.
        k = 0            'Will be used to find the highest hydrograph endpoint so that all hydrographs have the same period of plot
        cx = 0             'Will be used to find the highest flow rate so that all hydrographs have the same Q axis maximum value
        cz = 180          'If tmax > 180 min, then change the plots from minutes to hours.
        br.Color = ColorConverter.ConvertFromString("#FF4A96C2")

        ' BeginUpdate is closed by EndUpdate near the end, and the only Exit Sub comes before this
        ' line. Any early return added after here must call EndUpdate first. Reset also runs only
        ' after the outlet-view exit, so that exit leaves the old series in the collapsed chart.
        HydroChart.Reset(True)
        HydroChart.BeginUpdate()

        'Get the highest overall hydrograph end point so that all hydrographs have the same period of plot
        For X = 1 To UBound(HydSelections, 1)
            ' This first pass only finds the longest end point k across selections, to choose
            ' minutes or hours and the line thickness. Rational, Mod Rational and Manual end at
            ' the first zero after the peak, and the others use the low-flow cutoff. The second
            ' pass uses the low-flow cutoff for every type, so its end points can differ.
            Y = HydSelections(X)
            If Y > 0 And Qpk(Y, IdfIndex) > 0 Then   'Make sure Y number actually has a hyd
                For g = 1 To Pts      'Use this value to optimize the hydrograph data for plotting - Find endpts of hydrographs
                    Select Case HydType(Y)
                        Case "Rational", "Mod Rational", "Manual"
                            If g * Dur > Tpk(Y, IdfIndex) And Hyd(g, Y, IdfIndex) = 0 Then Exit For
                        Case Else
                            'Find the endpt of the hydrograph (g); from this point on, the hydro can be cut off from the plot if inflow is small
                            If g * Dur > Tpk(Y, IdfIndex) And (Hyd(g, Y, IdfIndex) < 0.005 * Qpk(Y, IdfIndex) Or (Hyd(g, Y, IdfIndex) < 0.01 * SIQFactor And Qpk(Y, IdfIndex) > 10 * SIQFactor)) Then    'For low flow hyd, just plot everything
                                Exit For
                            End If
                    End Select
                Next g
                ' If no cutoff is found, the For loop leaves g at Pts + 1, which is clamped to Pts
                ' - 1. An exit at g = Pts is kept as it is.
                If g > Pts Then g = Pts - 1
                If g > k Then k = g
            End If
        Next X

        'Determine if should use units in minutes or switch to hours
        If k * Dur <= cz Then j = 1 Else j = 60     'If > 180 minutes then put in hour (60 min) units for plotting and tables
        ' Lines are 3 thick when the period reaches 13 hours (780 minutes), else 4.
        If k * Dur / 60 >= 13 Then b = 3 Else b = 4    'Determine thickness of hydrograph plot lines
        ' k is recomputed in the second pass from the plotted end points, and later sizes the data
        ' table.
        k = 0

        'Get all hydro data to plot
        For X = 1 To UBound(HydSelections, 1)
            Y = HydSelections(X)
            If Y > 0 And Qpk(Y, IdfIndex) > 0 Then   'Make sure Y number actually has a hyd
                ' The first step after Tpk below 0.5% of Qpk ends the plot, as does flow below
                ' 0.01 * SIQFactor when Qpk exceeds 10 * SIQFactor. Example: Qpk = 50 ends at the
                ' first step after the peak below 0.25, given 0.01 * SIQFactor is below that.
                For g = 1 To Pts        'Find endpoints of hydrographs
                    'Find the endpt of the hydrograph (g); from this point on, the hydro can be cut off from the plot if inflow is small
                    If g * Dur > Tpk(Y, IdfIndex) And (Hyd(g, Y, IdfIndex) < 0.005 * Qpk(Y, IdfIndex) Or (Hyd(g, Y, IdfIndex) < 0.01 * SIQFactor And Qpk(Y, IdfIndex) > 10 * SIQFactor)) Then    'For low flow hyd, just plot everything
                        Exit For
                    End If
                Next g
                If g > Pts Then g = Pts - 1
                If g > k Then k = g
                ' Element 0 is never written, so each series starts at time 0 with zero flow.
                Dim qdat(g) As Single, tdat(g) As Single     'Assign arrays to show hydro data
                For i = 1 To g       'Assign graphing array values to Q and tdat()series
                    ' Example: i = 12, Dur = 5 and j = 60 plot at 1.0 hr.
                    tdat(i) = i * Dur / j
                    qdat(i) = Hyd(i, Y, IdfIndex)
                Next i
                If cx < Qpk(Y, IdfIndex) Then cx = Qpk(Y, IdfIndex)       'Find max y-scale (Q) value

                ' Declared As Object, so the series properties bind late at run time. A misspelt
                ' property fails only when its line runs.
                Dim xyd As Object = New XYDataSeries()
                xyd.XValuesSource = tdat
                xyd.ValuesSource = qdat
                Dim temp As String = HydName(Y)
                If HydNamePrefix(Y) > 0 Then temp = GetHydNamePrefix(HydNamePrefix(Y)) & " " & temp
                xyd.Label = temp
                xyd.ConnectionStrokeThickness = b
                xyd.ConnectionStroke = HydColors(X)

                ' These lines are drawn once, with the first selection only. They reach cx as it
                ' stands then, before later peaks or inflows raise it.
                If CriticalTimeFrom >= 0 And CriticalTimeTo > CriticalTimeFrom And X = 1 Then
                    'If an critical volume needs to be identified, draw two vertical lines to show the period
                    Dim dashes As Object = New DoubleCollection
                    dashes.Add(2)
                    dashes.Add(2)
                    Dim tdat0(1), qdat0(1) As Single
                    tdat0(0) = CriticalTimeFrom
                    tdat0(1) = CriticalTimeFrom
                    qdat0(0) = 0
                    qdat0(1) = cx
                    Dim xyd0 As New XYDataSeries
                    xyd0.XValuesSource = tdat0
                    xyd0.ValuesSource = qdat0
                    xyd0.Label = "Crit Vol Begin"
                    xyd0.ConnectionStrokeThickness = 1
                    xyd0.ConnectionStroke = Brushes.Black
                    xyd0.ConnectionStrokeDashes = dashes
                    HydroChart.Data.Children.Add(xyd0)
                    Dim tdat1(1), qdat1(1) As Single
                    tdat1(0) = CriticalTimeTo
                    tdat1(1) = CriticalTimeTo
                    qdat1(0) = 0
                    qdat1(1) = cx
                    Dim xyd1 As New XYDataSeries
                    xyd1.XValuesSource = tdat1
                    xyd1.ValuesSource = qdat1
                    xyd1.Label = "Crit Vol End"
                    xyd1.ConnectionStrokeThickness = 1
                    xyd1.ConnectionStroke = Brushes.Black
                    xyd1.ConnectionStrokeDashes = dashes
                    HydroChart.Data.Children.Add(xyd1)
                End If

                'Plot all inflow hydrographs leading into the routing (only when a single hydrograph is selected),
                'Also draw inflow from upper pond and total flow into lower pond if applicable
                If HydSelections(2) = 0 Then                      'Hyd(i,j,k) i:Pts j:Numhyds k:IdfIndex
                    Select Case HydType(Y)
                        Case "Junction"
                            ' Only lower-numbered hydrographs are scanned. ComboSel(Y, up) picks
                            ' those combined at this junction, and each gets HydColors(up + 1).
                            For up As Integer = 1 To Y - 1
                                If ComboSel(Y, up) And Qpk(up, IdfIndex) > 0 Then              'ComboSel(i,j) i:Dwn hydroNum j:Up hydroNum
                                    For g = 1 To Pts      'Find endpts of hydrographs
                                        ' Unlike the selection's own cutoff, the 0.01 * SIQFactor
                                        ' test here applies whatever the inflow's peak.
                                        If g * Dur > Tpk(up, IdfIndex) And (Hyd(g, up, IdfIndex) < 0.005 * Qpk(up, IdfIndex) Or Hyd(g, up, IdfIndex) < 0.01 * SIQFactor) Then
                                            Exit For
                                        End If
                                    Next g
                                    ' This reuses g. Later code in this pass reads g as the last
                                    ' inflow processed left it.
                                    If g > Pts Then g = Pts - 1
                                    Dim qUp(g) As Single, tUp(g) As Single     'Assign arrays to show hydro data
                                    For i = 1 To g       'Assign graphing array values to Q and tdat()series
                                        tUp(i) = i * Dur / j
                                        qUp(i) = Hyd(i, up, IdfIndex)
                                    Next i

                                    Dim xydUp As Object = New XYDataSeries()
                                    xydUp.XValuesSource = tUp
                                    xydUp.ValuesSource = qUp
                                    Dim tempUp As String = HydName(up)
                                    If HydNamePrefix(up) > 0 Then tempUp = GetHydNamePrefix(HydNamePrefix(up)) & " " & tempUp
                                    xydUp.Label = tempUp
                                    xydUp.ConnectionStrokeThickness = b
                                    xydUp.ConnectionStroke = HydColors(up + 1)
                                    HydroChart.Data.Children.Add(xydUp)
                                End If
                            Next up
                        ' InflowA(Y) is drawn over the same g steps as the outflow, so any inflow
                        ' past that point is cut off.
                        Case "Reach", "Diversion1", "Diversion2"
                            'Plot time and inflow original values from InflowA
                            Dim qIn(g) As Single, tIn(g) As Single     'Assign arrays to show hydro data
                            For i = 1 To g       'Assign graphing array values to Q and tdat()series
                                tIn(i) = i * Dur / j
                                qIn(i) = Hyd(i, InflowA(Y), IdfIndex)
                            Next i
                            Dim xydIn As Object = New XYDataSeries()
                            xydIn.XValuesSource = tIn
                            xydIn.ValuesSource = qIn
                            Dim tempIn As String = HydName(InflowA(Y))
                            If HydNamePrefix(InflowA(Y)) > 0 Then tempIn = GetHydNamePrefix(HydNamePrefix(InflowA(Y))) & " " & tempIn
                            xydIn.Label = tempIn
                            xydIn.ConnectionStrokeThickness = b
                            xydIn.ConnectionStroke = HydColors(2)
                            HydroChart.Data.Children.Add(xydIn)

                            If cx < Qpk(InflowA(Y), IdfIndex) Then cx = Qpk(InflowA(Y), IdfIndex)       'Find max y-scale (Q) value
                        Case "Pond Route"
                            'If Elevation vs. Time graph is requested, check that it can be plotted
                            If ElvTOn And ExfilRate(Rn(Y)) > 0 And ExtractExfilOutflow(Rn(Y)) Then     'Exfiltration cannot be meaningfully plotted as an elev vs. time array
                                Msg = "Cannot show Elev vs. Time after exfiltration has been extracted."
                                MessageBox.Show(Msg, "Plot Elev vs. Time", MessageBoxButton.OK, MessageBoxImage.Information)
                                ' Clearing both the flag and the button keeps them in agreement,
                                ' so later redraws skip this check.
                                ElvTOn = False
                                C1ChartButElvt.IsChecked = False
                            End If
                            ' Inflow and required-storage bars are drawn only when neither
                            ' elevation nor volume mode is on.
                            If ElvTOn = False And ChartVolOn = False Then
                                'If this is a pond route, show the req'd storage vs time to demonstrate volume required to develop this hydro
                                Dim qIn(g) As Single, tIn(g) As Single     'Assign arrays to show hydro data
                                For i = 1 To g       'Assign graphing array values to Q and tdat()series
                                    tIn(i) = i * Dur / j
                                    qIn(i) = Hyd(i, InflowA(Y), IdfIndex)
                                Next i
                                Dim xydIn As Object = New XYDataSeries()
                                xydIn.XValuesSource = tIn
                                xydIn.ValuesSource = qIn
                                Dim tempIn As String = HydName(InflowA(Y))
                                If HydNamePrefix(InflowA(Y)) > 0 Then tempIn = GetHydNamePrefix(HydNamePrefix(InflowA(Y))) & " " & tempIn
                                xydIn.Label = tempIn
                                xydIn.ConnectionStrokeThickness = b
                                xydIn.ConnectionStroke = br
                                If cx < Qpk(InflowA(Y), IdfIndex) Then cx = Qpk(InflowA(Y), IdfIndex)       'Find max y-scale (Q) value
                                If PondConnect(Y) = False Then
                                    'Plot inflow hydro only if not connected to a upper pond
                                    If g <= 300 Then 'Else too slow to plot
                                        'Plot volume hydrograph for required stor
                                        z = Tpk(Y, IdfIndex) / j
                                        Dim xd1 As Object = New XYDataSeries
                                        ' Each step up to Tpk gets three points: inflow, outflow,
                                        ' then a NaN break, so it shows as a vertical bar between
                                        ' the two curves. Example: Tpk = 60 and Dur = 2 give 30
                                        ' steps and an upper bound of 90; the last write, at pwx +
                                        ' 2, lands on 90. pwx starts at -2 so the first write
                                        ' lands on index 1.
                                        Dim xd1XData(z * j / Dur * 3) As Single, xd1YData(z * j / Dur * 3) As Single   'Stor data
                                        Dim pwx As Integer = -2
                                        'Plot required storage data
                                        xd1.XValuesSource = xd1XData
                                        xd1.ValuesSource = xd1YData
                                        xd1.ConnectionStrokeThickness = 1
                                        xd1.Label = "Req'd Stor"
                                        For i = 1 To z * j / Dur    'To print individual data arrays
                                            pwx += 3
                                            xd1YData(pwx) = Hyd(i, InflowA(Y), IdfIndex)
                                            xd1XData(pwx) = i * Dur / j

                                            xd1YData(pwx + 1) = Hyd(i, Y, IdfIndex)
                                            xd1XData(pwx + 1) = i * Dur / j

                                            'Break lines
                                            xd1YData(pwx + 2) = Single.NaN
                                            xd1XData(pwx + 2) = Single.NaN
                                        Next i
                                        xd1.ConnectionStroke = br
                                        HydroChart.Data.Children.Add(xd1)
                                        ' ShowNaNGap lets the NaN pairs break the line between the
                                        ' bars.
                                        xd1.Display = C1.WPF.C1Chart.SeriesDisplay.ShowNaNGap
                                    End If
                                    'Add the inflow data to the chart
                                    HydroChart.Data.Children.Add(xydIn)
                                Else
                                    'Otherwise also show the inflow hydrograph from an upper pond
                                    If cx < InQPK(Y, IdfIndex) Then cx = InQPK(Y, IdfIndex)       'Find max y-scale (Q) value

                                    'Plot the outflow from the upper pond
                                    Dim qUp(g) As Single, tUp(g) As Single     'Assign arrays to show hydro data
                                    For i = 1 To g       'Assign graphing array values to Q and tdat()series
                                        tUp(i) = i * Dur / j
                                        qUp(i) = InH(i, Y, IdfIndex)
                                    Next i

                                    Dim xyd2 As Object = New XYDataSeries()
                                    xyd2.XValuesSource = tUp
                                    xyd2.ValuesSource = qUp
                                    xyd2.Label = "Upper Pond Out"
                                    xyd2.ConnectionStrokeThickness = 2
                                    xyd2.ConnectionStroke = HydColors(1)
                                    Dim dcol As Object = New DoubleCollection
                                    dcol.Add(2)
                                    dcol.Add(2)
                                    xyd2.ConnectionStrokeDashes = dcol

                                    HydroChart.Data.Children.Add(xydIn)
                                    HydroChart.Data.Children.Add(xyd2)

                                    If InflowB(Y) > 0 Then
                                        If cx < Qpk(InflowB(Y), IdfIndex) Then cx = Qpk(InflowB(Y), IdfIndex)       'Find max y-scale (Q) value
                                        'Plot the addnl inflow to the pond
                                        ReDim qUp(g), tUp(g)
                                        For i = 1 To g
                                            tUp(i) = i * Dur / j
                                            qUp(i) = Hyd(i, InflowB(Y), IdfIndex)
                                        Next
                                        xyd2 = New XYDataSeries()
                                        xyd2.XValuesSource = tUp
                                        xyd2.ValuesSource = qUp
                                        xyd2.Label = "Addnl Inflow to Lower"
                                        xyd2.ConnectionStrokeThickness = b
                                        xyd2.ConnectionStroke = HydColors(4)
                                        HydroChart.Data.Children.Add(xyd2)
                                        'Check for highest inflow value
                                        Dim max2 As Single = 0
                                        ReDim qUp(g), tUp(g)
                                        For i = 1 To g
                                            tUp(i) = i * Dur / j
                                            ' Upper pond outflow and added inflow are summed per
                                            ' step. The sum's maximum feeds cx because it can
                                            ' exceed either peak alone. Example: 10 and 8 at the
                                            ' same step give 18.
                                            qUp(i) = InH(i, Y, IdfIndex) + Hyd(i, InflowB(Y), IdfIndex)
                                            If max2 < qUp(i) Then max2 = qUp(i)
                                        Next
                                        If cx < max2 Then cx = max2
                                        'Plot total inflow into lower pond hydrograph
                                        xyd2 = New XYDataSeries()
                                        xyd2.XValuesSource = tUp
                                        xyd2.ValuesSource = qUp
                                        xyd2.Label = "Total Inflow to Lower"
                                        xyd2.ConnectionStrokeThickness = 2
                                        xyd2.ConnectionStroke = HydColors(5)
                                        HydroChart.Data.Children.Add(xyd2)
                                    End If
                                End If
                            End If
                        Case "Mod Rational"             'Determine plan for modified rational pond routing
                            If HydType(Y) = "Mod Rational" And MRQT(Y, IdfIndex) > 0 And Not ChartVolOn Then   'Display mod rational trials only when not in vol display mode
                                ModRatTrialsChk.Visibility = Visibility.Visible

                                If ModRatTrialsChk.IsChecked = True Then        'If the display of modified rational trials is shown...
                                    If ModRatPts(HNo, IdfIndex) = 0 Then            'First, check if mod rat data has been created
                                        BatchRun = True 'cancel out messageboxes
                                        PreModRat()
                                        ' PreModRat may clear BatchRun. ComputeModRatHyd runs only
                                        ' if it is still set, and BatchRun is cleared either way.
                                        If BatchRun Then ComputeModRatHyd()
                                        BatchRun = False
                                    End If
                                    ' Out-of-range rows fall back to row 1. DoNotPlot is raised
                                    ' only around the grid Select call.
                                    If ModRatRow <= 0 Or ModRatRow > ModRatPts(HNo, IdfIndex) Then ModRatRow = 1 : DoNotPlot = True : ChartGrid.Select(0, 0) : DoNotPlot = False   'Set grid to a range of data (if not already)
                                    Dim j2, d1, vv2 As Single
                                    ' By similar triangles, X1 is the falling limb's width from
                                    ' ModRatHyd(5) to ModRatHyd(7), with Y1 taken from
                                    ' ModRatHyd(4). X2 is the time before ModRatHyd(7) at which
                                    ' that limb drops to MRQT. Example: times 30 and 90, Y1 = 20
                                    ' and MRQT = 5 give X1 = 60, X2 = 15 and d1 = 75.
                                    X1 = ModRatHyd(7, HNo, IdfIndex, ModRatRow) - ModRatHyd(5, HNo, IdfIndex, ModRatRow)
                                    Y1 = ModRatHyd(4, HNo, IdfIndex, ModRatRow)
                                    j2 = MRQT(HNo, IdfIndex)
                                    X2 = X1 / Y1 * j2
                                    d1 = ModRatHyd(7, HNo, IdfIndex, ModRatRow) - X2        'Triangle width removal time--required stor hyd begin
                                    'Display target line
                                    Dim xk1(2), yk1(2) As Single
                                    xk1(1) = 0 : yk1(1) = 0
                                    xk1(2) = d1 / j : yk1(2) = j2
                                    Dim xyt As Object = New XYDataSeries
                                    xyt.XValuesSource = xk1
                                    xyt.ValuesSource = yk1
                                    xyt.Label = "Target"
                                    ' The trial is styled like the routing only when its duration
                                    ' equals MRSDF and its peak reaches MRQT. Other trials are
                                    ' drawn in gray.
                                    If ModRatStmDur(HNo, IdfIndex, ModRatRow) = MRSDF(HNo, IdfIndex) And ModRatQp(HNo, IdfIndex, ModRatRow) >= MRQT(HNo, IdfIndex) Then
                                        xyt.ConnectionStrokeThickness = b
                                        xyt.ConnectionStroke = br
                                    Else
                                        xyt.ConnectionStrokeThickness = 2
                                        xyt.ConnectionStroke = Brushes.Gray
                                    End If
                                    HydroChart.Data.Children.Add(xyt)

                                    'Display Required Storage
                                    Dim vc As Integer = 63
                                    Dim xdv1 As Object = New XYDataSeries
                                    Dim dt(vc + 3), vr(vc + 3) As Single   'Stor data

                                    'Plot required storage data
                                    xdv1.XValuesSource = vr
                                    xdv1.ValuesSource = dt
                                    If ModRatStmDur(HNo, IdfIndex, ModRatRow) = MRSDF(HNo, IdfIndex) And ModRatQp(HNo, IdfIndex, ModRatRow) >= MRQT(HNo, IdfIndex) Then
                                        xdv1.ConnectionStrokeThickness = 1
                                        xdv1.ConnectionStroke = br
                                    Else
                                        xdv1.ConnectionStrokeThickness = 1
                                        xdv1.ConnectionStroke = Brushes.Gray
                                    End If
                                    xdv1.Label = "Req'd Stor"

                                    Dim vr0 As Single = 0       'Time point of the current storage line
                                    ' Each of the 22 samples (vg = 0, 3, ..., 63) writes three
                                    ' points: the target line value, the trial flow at the same
                                    ' time, and a NaN pair that breaks the line. The result is
                                    ' separate vertical bars. dt and vr need vc + 3 elements
                                    ' because the last sample writes index 65.
                                    For vg As Integer = 0 To vc Step 3
                                        ' vr0 counts steps of Dur. At vg = vc it reaches d1 / Dur,
                                        ' so the last bar sits at d1, where the target line meets
                                        ' MRQT.
                                        vr0 = d1 / vc * vg / Dur
                                        dt(vg) = j2 / d1 * vr0 * Dur
                                        vr(vg) = vr0 * Dur / j

                                        'Check for different dur situations
                                        vv2 = vr0 * Dur
                                        ' The trial flow at time vv2 is piecewise linear. It rises
                                        ' from zero to ModRatHyd(4) by ModRatHyd(3), stays flat
                                        ' until ModRatHyd(5), then falls from ModRatHyd(6) to zero
                                        ' at ModRatHyd(7). Example: ModRatHyd(3) = 20 and
                                        ' ModRatHyd(4) = 20 give 10 at time 10.
                                        If vv2 < ModRatHyd(3, HNo, IdfIndex, ModRatRow) Then
                                            X1 = ModRatHyd(3, HNo, IdfIndex, ModRatRow)
                                            Y1 = ModRatHyd(4, HNo, IdfIndex, ModRatRow)
                                            X2 = vr0 * Dur
                                            Y2 = Y1 * X2 / X1
                                            dt(vg + 1) = Y2
                                        ElseIf vv2 > ModRatHyd(5, HNo, IdfIndex, ModRatRow) Then
                                            X1 = ModRatHyd(7, HNo, IdfIndex, ModRatRow) - ModRatHyd(5, HNo, IdfIndex, ModRatRow)
                                            Y1 = ModRatHyd(6, HNo, IdfIndex, ModRatRow)
                                            X2 = ModRatHyd(7, HNo, IdfIndex, ModRatRow) - vr0 * Dur
                                            Y2 = Y1 * X2 / X1
                                            dt(vg + 1) = Y2
                                        Else
                                            dt(vg + 1) = ModRatHyd(4, HNo, IdfIndex, ModRatRow)
                                        End If

                                        vr(vg + 1) = vr0 * Dur / j

                                        'Break lines
                                        dt(vg + 2) = Single.NaN
                                        vr(vg + 2) = Single.NaN 'Break line start
                                    Next
                                    HydroChart.Data.Children.Add(xdv1)
                                    xdv1.Display = C1.WPF.C1Chart.SeriesDisplay.ShowNaNGap

                                    'Then, plot the trial hydrograph
                                    'ModRatHyd(0:hydro pt#,2:Hyd#,IdfIndex:Stm#,row#)
                                    cx = ModRatHyd(4, HNo, IdfIndex, 1)
                                    ' ModRatHyd indices 1 to 8 hold four time/flow pairs (odd =
                                    ' time, even = flow) outlining the trial hydrograph. Index 0
                                    ' of trial and trialQ stays 0, so the outline starts at the
                                    ' origin.
                                    Dim trial(4), trialQ(4) As Single
                                    trial(1) = ModRatHyd(1, HNo, IdfIndex, ModRatRow) / j
                                    trialQ(1) = ModRatHyd(2, HNo, IdfIndex, ModRatRow)
                                    trial(2) = ModRatHyd(3, HNo, IdfIndex, ModRatRow) / j
                                    trialQ(2) = ModRatHyd(4, HNo, IdfIndex, ModRatRow)
                                    trial(3) = ModRatHyd(5, HNo, IdfIndex, ModRatRow) / j
                                    trialQ(3) = ModRatHyd(6, HNo, IdfIndex, ModRatRow)
                                    trial(4) = ModRatHyd(7, HNo, IdfIndex, ModRatRow) / j
                                    trialQ(4) = ModRatHyd(8, HNo, IdfIndex, ModRatRow)

                                    'Plot trial hyd
                                    Dim x2y2b As Object = New XYDataSeries
                                    x2y2b.XValuesSource = trial
                                    x2y2b.ValuesSource = trialQ
                                    x2y2b.Label = "Trial Hyd"
                                    x2y2b.ConnectionStrokeThickness = 2
                                    x2y2b.ConnectionStroke = Brushes.Gray
                                    HydroChart.Data.Children.Add(x2y2b)

                                    ' Row spans of 1 leave room for the mod rat table under the
                                    ' chart.
                                    Grid.SetRowSpan(ChartBorder, 1)
                                    Grid.SetRowSpan(ChartGridBorder, 1)
                                    Grid.SetRowSpan(HydroChart, 1)

                                    ChartGridBorder.Visibility = Visibility.Visible
                                    SetupModRatTable(j)

                                    startsf = True     'The mod rat table replaces the chart table
                                Else
                                    startsf = False

                                    'Add Q target peak flow marker to show the routing's Qp
                                    Dim stm(g), strictly(g) As Single         'x and y axis array
                                    For h = 1 To g
                                        If h * Dur > Tpk(Y, IdfIndex) And Hyd(h, Y, IdfIndex) <= MRQT(Y, IdfIndex) Then    'Find where the flow drops to the target Q
                                            ' Of steps h and h - 1, the one whose flow is nearer
                                            ' MRQT is kept.
                                            If Math.Abs(Hyd(h, Y, IdfIndex) - MRQT(Y, IdfIndex)) < Math.Abs(Hyd(h - 1, Y, IdfIndex) - MRQT(Y, IdfIndex)) Then
                                                'Determine which q value is closer to target q
                                                strictly(h) = Hyd(h, Y, IdfIndex)
                                                stm(h) = h * Dur / j
                                            Else
                                                strictly(h) = Hyd(h - 1, Y, IdfIndex)
                                                stm(h) = (h - 1) * Dur / j
                                            End If
                                            ox = stm(h)
                                            oy = strictly(h)
                                            Exit For
                                        End If
                                    Next h
                                    Dim xy3 As Object = New XYDataSeries
                                    xy3.XValuesSource = stm
                                    xy3.ValuesSource = strictly
                                    xy3.Label = "Target Q"
                                    xy3.ConnectionStrokeThickness = b
                                    xy3.ConnectionStroke = br
                                    If g <= 300 Then 'Else too slow to plot
                                        Dim xd1 As Object = New XYDataSeries
                                        ' ox is in plot units, so ox * j / Dur turns it back into
                                        ' steps. Example: h = 30 gives 30 steps and an upper bound
                                        ' of 90.
                                        Dim xd1XData(ox * j / Dur * 3) As Single, xd1YData(ox * j / Dur * 3) As Single   'Stor data
                                        Dim pwx As Integer = -2
                                        'Plot required storage data
                                        xd1.XValuesSource = xd1XData
                                        xd1.ValuesSource = xd1YData
                                        xd1.ConnectionStrokeThickness = 1
                                        xd1.Label = "Req'd Stor"

                                        'Plot volume hydrograph for required stor
                                        For h = 1 To ox * j / Dur    'To print individual data arrays
                                            pwx += 3
                                            ' Each step pairs a point on the straight line from
                                            ' the origin to (ox, oy) with the outflow at the same
                                            ' step.
                                            xd1YData(pwx) = oy / ox * h * Dur / j
                                            xd1XData(pwx) = h * Dur / j

                                            xd1YData(pwx + 1) = Hyd(h, Y, IdfIndex)
                                            xd1XData(pwx + 1) = h * Dur / j

                                            'Break lines
                                            xd1YData(pwx + 2) = Single.NaN
                                            xd1XData(pwx + 2) = Single.NaN 'Break line start
                                        Next
                                        xd1.ConnectionStroke = br
                                        HydroChart.Data.Children.Add(xd1)
                                        xd1.Display = C1.WPF.C1Chart.SeriesDisplay.ShowNaNGap
                                    End If
                                    HydroChart.Data.Children.Add(xy3)
                                End If
                            End If
                        Case Else
                    End Select

                End If
                ' This series is added after its inflow and trial series, so it comes later in the
                ' chart's series list.
                HydroChart.Data.Children.Add(xyd)            'Add the xyd curve data selected to the chart

                'Add extra pond routing data:
                'Display a graph that shows elevation vs time,
                'One that will show vol percent vs time
                If ElvTOn And HydSelections(2) = 0 And HydType(Y) = "Pond Route" Then   'Chart the elevations of the reservoir
                    Dim qEl(g) As Single, tEl(g) As Single     'Assign arrays to show hydro data
                    If g > k Then k = g
                    For i = 1 To g       'Assign graphing array values to Q and tdat()series
                        tEl(i) = i * Dur / j
                        qEl(i) = EvT(i, Y, IdfIndex)
                    Next i
                    ' Index 0 takes the first elevation, so the curve starts level at time 0
                    ' instead of dropping to zero and stretching the elevation axis.
                    qEl(0) = qEl(1)       'Line from 0,0 to the first non zero value
                    ' The extra axis is created only on the first selection. Series attach to it
                    ' by name, so "EvtAxisY" must match the AxisY strings below.
                    If X = 1 Then
                        'Add new Axis for the elevation
                        Dim z1 As Axis = New Axis()
                        z1.AxisType = C1.WPF.C1Chart.AxisType.Y
                        z1.Position = C1.WPF.C1Chart.AxisPosition.Far
                        z1.Title = "Elev (" & UnitFeet & ")"
                        z1.Name = "EvtAxisY"
                        HydroChart.View.Axes.Add(z1)
                    End If
                    Dim xy1 As Object = New XYDataSeries()
                    xy1.XValuesSource = tEl
                    xy1.ValuesSource = qEl
                    If PondConnect(Y) Then
                        xy1.Label = "Elev Lower"
                    Else
                        xy1.Label = "Elev"
                    End If
                    xy1.ConnectionStrokeThickness = b
                    If HydSelections(2) = 0 Then
                        xy1.ConnectionStroke = HydColors(2)
                    Else
                        xy1.ConnectionStroke = HydColors(X)
                    End If

                    HydroChart.Data.Children.Add(xy1)
                    'Attach the new series to the new axis
                    xy1.AxisY = "EvtAxisY"
                    'Plot upper pond elevation data
                    If PondConnect(Y) Then
                        ReDim qEl(g), tEl(g)
                        If g > k Then k = g
                        For i = 1 To g
                            tEl(i) = i * Dur / j
                            qEl(i) = IEvT(i, Y, IdfIndex)
                        Next i
                        qEl(0) = qEl(1)        'Line from 0,0 to the first non zero value
                        Dim xy0 As Object = New XYDataSeries()
                        xy0.XValuesSource = tEl
                        xy0.ValuesSource = qEl
                        xy0.Label = "Elev Upper"
                        xy0.ConnectionStrokeThickness = 2
                        If HydSelections(2) = 0 Then
                            xy0.ConnectionStroke = HydColors(2)
                        Else
                            xy0.ConnectionStroke = HydColors(X)
                        End If
                        Dim dcol As Object = New DoubleCollection
                        dcol.Add(2)
                        dcol.Add(2)
                        xy0.ConnectionStrokeDashes = dcol
                        HydroChart.Data.Children.Add(xy0)
                        'Attach the new series to the elevation axis
                        xy0.AxisY = "EvtAxisY"
                    End If
                End If
                'Vol% vs Time
                If ChartVolOn = True And HydSelections(2) = 0 Then         'Chart the % vol of the outflow of the pond
                    z = 0      'Running volume
                    Dim qVol(g) As Single, tVol(g) As Single     'Assign arrays to show hydro data
                    If g > k Then k = g
                    For i = 1 To g       'Assign graphing array values to Q and tdat()series
                        tVol(i) = i * Dur / j
                        ' Dur is in minutes, so Dur * 60 gives seconds per step. Example: a flow
                        ' of 2 over a 5-minute step adds 600.
                        z = z + Hyd(i, Y, IdfIndex) * Dur * 60      'use mins & CF
                        qVol(i) = z / Vol(Y, IdfIndex) * 100
                    Next i
                    If X = 1 Then
                        'Add new Axis for the volume
                        Dim z1 As Axis = New Axis()
                        z1.AxisType = C1.WPF.C1Chart.AxisType.Y
                        z1.Position = C1.WPF.C1Chart.AxisPosition.Far
                        z1.Title = "Vol (" & "%" & ")"
                        z1.Name = "VAxisY"
                        ' The volume axis is fixed at 0 to 100 percent.
                        z1.Min = 0
                        z1.Max = 100
                        HydroChart.View.Axes.Add(z1)
                    End If
                    Dim xy1 As Object = New XYDataSeries()
                    xy1.XValuesSource = tVol
                    xy1.ValuesSource = qVol
                    xy1.Label = ("Volume")
                    xy1.ConnectionStrokeThickness = b
                    If HydSelections(2) = 0 Then
                        xy1.ConnectionStroke = br
                    Else
                        xy1.ConnectionStroke = HydColors(X)
                    End If
                    HydroChart.Data.Children.Add(xy1)
                    'Attach the new series to the volume axis
                    xy1.AxisY = "VAxisY"
                End If
                'Plot the rainfall data if it's toggled on
                If C1ChartButRain.IsChecked AndAlso HydType(Y) = "NRCS Runoff" And HydSelections(2) = 0 AndAlso C1ChartButRain.IsVisible Then
                    'Plot the precip hyetograph
                    'NOTE: Need to convert to StmDur resolution to Dur resolution: (d * 60 min/hr) / Dur
                    Dim xdat = StmDur(StormIndex) * 60 / Dur
                    ' Rain is sampled at Dur resolution from time 0 over the storm duration.
                    ' Example: StmDur = 24 and Dur = 5 give 288, so 289 points.
                    Dim qRain(xdat) As Single, tRain(xdat) As Single     'Assign arrays to show hydro data
                    Dim maxP As Single = 0
                    For i = 0 To xdat      'Assign graphing array values to Q and tdat()series
                        tRain(i) = i * Dur / j
                        qRain(i) = Pt(StormIndex, i, IdfIndex)
                        If qRain(i) > maxP Then maxP = qRain(i)
                    Next i
                    ' An all-zero hyetograph adds neither the axis nor the series.
                    If maxP > 0 Then
                        If X = 1 Then
                            'Add new Axis for Rainfall
                            Dim S1 As Axis = New Axis()
                            S1.AxisType = C1.WPF.C1Chart.AxisType.Y
                            S1.Position = C1.WPF.C1Chart.AxisPosition.Far
                            S1.Title = "Precip (" & UnitIn & ")"
                            S1.Name = "StormAxisY"
                            S1.Min = 0
                            ' The axis top is the next whole unit above the peak: 2.3 gives 3, and
                            ' 3.0 gives 4.
                            S1.Max = Fix(maxP) + 1
                            HydroChart.View.Axes.Add(S1)
                        End If
                        Dim xyS1 As Object = New XYDataSeries()
                        xyS1.XValuesSource = tRain
                        xyS1.ValuesSource = qRain
                        xyS1.Label = GetRainfallName()
                        xyS1.ConnectionStrokeThickness = 3
                        xyS1.ConnectionStroke = IDFColors(7)
                        'Attach the new series to the rainfall axis
                        xyS1.AxisY = "StormAxisY"
                        HydroChart.Data.Children.Add(xyS1)
                    End If
                End If

            End If      'End y > 0 if
        Next X

        'Adjust the y-scale to hold the highest value to show (not higher)
        If cx > 0 Then HydroChart.Visibility = Visibility.Visible Else HydroChart.Visibility = Visibility.Hidden
        HydroChart.Actions.Add(New C1.WPF.C1Chart.ZoomAction())
        HydroChart.Actions.Add(New C1.WPF.C1Chart.TranslateAction())
        HydroChart.View.AxisY.MinScale = 1
        HydroChart.View.AxisY.Scale = 1
        HydroChart.View.AxisY.Value = 0.5
        HydroChart.View.AxisX.MinScale = 0.001
        ' The factor steps up from 1.15 by 0.05 until the truncated product exceeds cx. This gives
        ' a whole-number maximum at least 15% above the peak. Example: cx = 3 gives 4 at a factor
        ' of 1.35. Peaks below 0.5 never pass the test, so no maximum is set for them here.
        Dim cc As Single = 1.15
        If Not ElvTOn Then
            Do
                If Fix(cx * cc) > cx Then
                    HydroChart.View.AxisY.AutoMax = False
                    HydroChart.View.AxisY.Max = Fix(cx * cc)
                    Exit Do
                End If
                cc += 0.05
            Loop Until cc > 2
        Else
            ' In elevation mode the y-axis maximum is automatic.
            HydroChart.View.AxisY.AutoMax = True
        End If
        HydroChart.View.AxisX.AutoMin = False
        HydroChart.View.AxisX.Min = 0
        HydroChart.View.AxisX.AutoMax = True
        ' k is the longest plotted end point, so c is the longest series' length in minutes.
        c = k * Dur
        ' Up to 180 minutes in minute units, with c of 30 or more, ticks fall every 2 and 10 and
        ' the maximum rounds up to the next 10 (47 gives 50). Beyond 1560 minutes no units are set
        ' here.
        Select Case c       'Set the time axis units by the length of the plotted period
            Case Is <= cz
                If j = 1 Then
                    If c >= 30 Then
                        HydroChart.View.AxisX.MinorUnit = 2
                        HydroChart.View.AxisX.MajorUnit = 10
                        If Fix(c / 10) * 10 < c Then
                            HydroChart.View.AxisX.AutoMax = False
                            HydroChart.View.AxisX.Max = (Fix(c / 10) + 1) * 10
                        End If
                    End If
                Else
                    ' This branch is reached when k chose hours while c is still 180 minutes or
                    ' less.
                    HydroChart.View.AxisX.MinorUnit = 0.1
                    HydroChart.View.AxisX.MajorUnit = 1
                End If
            Case Is <= 360
                HydroChart.View.AxisX.MinorUnit = 0.1
                HydroChart.View.AxisX.MajorUnit = 1
            Case Is <= 780
                HydroChart.View.AxisX.MinorUnit = 0.25
                HydroChart.View.AxisX.MajorUnit = 1
            Case Is <= 1560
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

        If j = 1 Then HydroChart.View.AxisX.Title = "Time (min)" Else HydroChart.View.AxisX.Title = "Time (hrs)"
        HydroChart.View.AxisY.Title = "Q (" & UnitQ & ")"

        C1.WPF.C1Chart.LineAreaOptions.SetOptimizationRadius(HydroChart, 1)

        'Add chart legend & titles
        If ChartLegendOn = jf Then HydroLegend.Visibility = Visibility.Visible Else HydroLegend.Visibility = Visibility.Collapsed
        If HydSelections(2) = 0 And ChartTitleOn Then
            HydChartTitle.Visibility = Visibility.Visible
            Dim temp As String = HydName(HNo)
            If HydNamePrefix(HNo) > 0 Then temp = GetHydNamePrefix(HydNamePrefix(HNo)) & " " & temp
            ' The title uses HNo, not the selection Y.
            HydChartTitle.Text = temp & " - " & GetReturnPeriod(IdfIndex) & "-yr, Qp = " & Format(Qpk(HNo, IdfIndex), FormatQ(Qpk(HNo, IdfIndex))) & " " & UnitQ
            Select Case HydType(HNo)
                Case "Mod Rational"
                    If MRStor(HNo, IdfIndex) > 0 Then HydChartTitle.Text &= " | Req'd Stor = " & Format(MRStor(HNo, IdfIndex), FormatVol(MRStor(HNo, IdfIndex))) & " " & UnitVol
            End Select
        Else
            HydChartTitle.Visibility = Visibility.Collapsed
            HydChartTitle.Text = ""
        End If

        If HydType(HNo) = "Pond Route" Then
            ' Detention time is the outflow's center of mass minus that of InflowA, in minutes,
            ' and is shown in hours above 60. Example: 150 shows "2.50 hrs", 60 shows "60 min",
            ' and a negative value hides the label.
            Dim diff As Single = CenterOfMass(HNo, IdfIndex, 0) - CenterOfMass(InflowA(HNo), IdfIndex, 0)
            HydChartDetTime.Visibility = Visibility.Visible
            If diff > 60 Then
                diff /= 60
                HydChartDetTime.Text = "Center of mass detention time = " & Format(diff, "0.00") & " hrs"
            ElseIf diff >= 0 Then
                HydChartDetTime.Text = "Center of mass detention time = " & Format(diff, "0") & " min"
            Else
                HydChartDetTime.Visibility = Visibility.Collapsed
                HydChartDetTime.Text = ""
            End If
        Else
            HydChartDetTime.Visibility = Visibility.Collapsed
            HydChartDetTime.Text = ""
        End If

        HydroChart.ChartType = ChartType.XYPlot
        UpdateScrollbars()
        HydroChart.EndUpdate()

        ' When the mod rat table is shown, it stands in for the chart table. Without the grid, row
        ' spans of 2 let the chart fill the table's row.
        If startsf = False Then
            If ChartGridOn Then
                Grid.SetRowSpan(ChartBorder, 1)
                Grid.SetRowSpan(ChartGridBorder, 1)
                ChartGridBorder.Visibility = Visibility.Visible
                ' k is the longest plotted end point, including elevation and volume series, so
                ' the table covers every curve.
                SetupChartTable(k, j)
            Else
                Grid.SetRowSpan(ChartBorder, 2)
                Grid.SetRowSpan(ChartGridBorder, 2)
                ChartGridBorder.Visibility = Visibility.Collapsed
            End If
        End If

    End Sub

End Class
