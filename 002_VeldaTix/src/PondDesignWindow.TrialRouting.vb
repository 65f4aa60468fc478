' Builds the trial-routing results grid for the current pond (index Rno) and handles the buttons
' that run a trial route, move between design steps, clear a pond, and reset the stage-discharge
' chart zoom. TrialRouteBut_Click routes an inflow hydrograph, sets HGLOn, redraws whichever
' outlet view is checked, then calls SetupTrialTable to refill the grid from shared arrays such as
' Qpk, Mel and Mstor. NextStep3But_Click computes discharge and drawdown before it rebuilds the
' outlet views and the table. PondDeleteBut_Click resets the storage, outlet and discharge arrays
' at index Rno, then rebuilds the inputs, tables and plots.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Rebuilds the grid from scratch with one row per active return period. Each call clears the
    ''' old source, headers, rows and columns first, so calling it again does not stack up columns.
    ''' </summary>
    Public Sub SetupTrialTable()

        TrialRoutGrid.ItemsSource = Nothing
        TrialRoutGrid.RowHeaders.Rows.Clear()
        TrialRoutGrid.ColumnHeaders.Columns.Clear()
        TrialRoutGrid.Rows.Clear()
        TrialRoutGrid.Columns.Clear()
        ' The column loop below is inclusive, so the default ColCnt of 3 gives four data columns
        ' (0 to 3). When IsEligible is set, a fifth "Net Cr Vol" column is added and columns 0 to
        ' 2 narrow from 62 to 52.
        Dim ColWidth As Integer = 62
        Dim ColCnt As Integer = 3
        ' This is looked up once and passed to GetCritVolume for each row of the fifth column.
        Dim FinalPointCategory As Integer = EstStorTarget(Rno)
        If IsEligible = True Then
            ColCnt = 4
            ColWidth = 52
        End If

        For X = 0 To ColCnt
            TrialRoutGrid.Columns.Add(New Column)
        Next

        With TrialRoutGrid.RowHeaders
            .Columns(0).Width = New GridLength(40)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        End With

        ' Columns 0 to 2 share ColWidth, column 3 is fixed at 58, and column 4, when present, is
        ' fixed at 66.
        For X = 0 To 2
            TrialRoutGrid.Columns(X).Width = New GridLength(ColWidth)
            TrialRoutGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
        Next
        TrialRoutGrid.Columns(3).Width = New GridLength(58)
        TrialRoutGrid.Columns(3).HorizontalAlignment = HorizontalAlignment.Center

        If ColCnt = 4 Then
            TrialRoutGrid.Columns(ColCnt).Width = New GridLength(66)
            TrialRoutGrid.Columns(ColCnt).HorizontalAlignment = HorizontalAlignment.Center
        End If

        TrialRoutGrid.Rows.Clear()

        ' Only periods with ActiveP set get a row. For example, Idf = 6 with periods 3 and 5
        ' inactive gives 4 rows.
        For X = 1 To Idf  'e.g., return periods 2 to 100 - add enough rows
            If ActiveP(X) = True Then
                TrialRoutGrid.Rows.Add(New Row)
            End If
        Next

        With TrialRoutGrid
            .ColumnHeaders.Rows(0).Height = "40"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            For X = 0 To ColCnt
                .Columns(X).HorizontalAlignment = HorizontalAlignment.Center
                .Columns(X).IsReadOnly = True
            Next

            ' In stage-target mode the first two columns show target against actual flow;
            ' otherwise they show peak inflow and outflow. vbCr puts the unit on a second line
            ' inside the 40-high header.
            If ShowStageTargets Then
                .ColumnHeaders(0, 0) = "Q Targ" & vbCr & "(" & UnitQ & ")"
                .ColumnHeaders(0, 1) = "Q Act" & vbCr & "(" & UnitQ & ")"
            Else
                .ColumnHeaders(0, 0) = "Qp In" & vbCr & "(" & UnitQ & ")"
                .ColumnHeaders(0, 1) = "Qp Out" & vbCr & "(" & UnitQ & ")"
            End If
            .ColumnHeaders(0, 2) = "Max Ele" & vbCr & "(" & UnitFeet & ")"
            .ColumnHeaders(0, 3) = "Max Stor" & vbCr & "(" & UnitVol & ")"
            If ColCnt = 4 Then
                .ColumnHeaders(0, 4) = "Net Cr Vol" & vbCr & "(" & UnitVol & ")"
            End If
            .TopLeftCells(0, 0) = "Freq" & vbCr & "(" & "Yr" & ")"
            .TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center

            ' Y counts active periods, so grid row Y-1 maps back to period X. The fill loop below
            ' repeats this same mapping so that values line up with their row headers.
            Y = 0
            For X = 1 To Idf
                If ActiveP(X) = True Then
                    Y += 1
                    .RowHeaders(Y - 1, 0) = GetReturnPeriod(X)
                    .Rows(Y - 1).Height = "24"
                End If
            Next
        End With

        Dim CritVol As Single = 0.0
        Y = 0
        For X = 1 To Idf
            If ActiveP(X) = True Then
                Y += 1

                If ShowStageTargets Then
                    ' Column 0 comes from QTarget in stage-target mode, or from the peak of
                    ' hydrograph InflHyd otherwise.
                    TrialRoutGrid.Item(Y - 1, 0) = Format(QTarget(X, Rno), UnitFormat)
                Else
                    TrialRoutGrid.Item(Y - 1, 0) = Format(Qpk(InflHyd, X), UnitFormat)
                End If

                TrialRoutGrid.Rows(Y - 1).Background = Brushes.White
                ' Routed results appear only when both the maximum elevation and the storage for
                ' the period are positive and HGLOn has been set by a trial route. Outflow is read
                ' from hydrograph index 0 of Qpk.
                If Mel(0, X) > 0 And (Mstor(0, X) > 0) And HGLOn = True Then
                    TrialRoutGrid.Item(Y - 1, 1) = Format(Qpk(0, X), UnitFormat)
                    TrialRoutGrid.Item(Y - 1, 2) = Format(Mel(0, X), UnitFormat)
                    TrialRoutGrid.Item(Y - 1, 3) = Format(Mstor(0, X), FormatVol(Mstor(0, X)))
                    If ColCnt = 4 Then
                        CritVol = GetCritVolume(FinalPointCategory, X)
                        TrialRoutGrid.Item(Y - 1, 4) = Format(CritVol, AcreFormat)
                    End If
                Else
                    ' A peak outflow of -1 is shown as the words SEE, TRIAL and ROUTE across
                    ' columns 1 to 3 on a light yellow row, instead of numbers.
                    If Qpk(0, X) = -1 Then
                        TrialRoutGrid.Rows(Y - 1).Background = Brushes.LightYellow
                        TrialRoutGrid.Item(Y - 1, 1) = "SEE"
                        TrialRoutGrid.Item(Y - 1, 2) = "TRIAL"
                        TrialRoutGrid.Item(Y - 1, 3) = "ROUTE"
                        If ColCnt = 4 Then
                            TrialRoutGrid.Item(Y - 1, 4) = ""
                        End If
                    Else
                        ' In every remaining case the result columns are left blank.
                        If HGLOn = False Then
                            TrialRoutGrid.Item(Y - 1, 1) = ""
                            TrialRoutGrid.Item(Y - 1, 2) = ""
                            TrialRoutGrid.Item(Y - 1, 3) = ""
                            If ColCnt = 4 Then
                                TrialRoutGrid.Item(Y - 1, 4) = ""
                            End If
                        Else
                            TrialRoutGrid.Item(Y - 1, 1) = ""
                            TrialRoutGrid.Item(Y - 1, 2) = ""
                            TrialRoutGrid.Item(Y - 1, 3) = ""
                            If ColCnt = 4 Then
                                TrialRoutGrid.Item(Y - 1, 4) = ""
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' In eligible mode, autosizing replaces the fixed widths set earlier.
        If IsEligible Then
            TrialRoutGrid.AutoSizeColumns(0, TrialRoutGrid.Columns.Count - 1, 3)
        End If

        ' The last column stretches with star sizing to take up the remaining width, but never
        ' drops below 58.
        TrialRoutGrid.Columns(TrialRoutGrid.Columns.Count - 1).MinWidth = 58
        TrialRoutGrid.Columns(TrialRoutGrid.Columns.Count - 1).Width = New System.Windows.GridLength(1, GridUnitType.Star)

        ' Selects the whole row (column -1) whose header matches the return period at IdfIndex. If
        ' no header matches, nothing is selected.
        For Y = 0 To TrialRoutGrid.Rows.Count - 1
            If TrialRoutGrid.RowHeaders(Y, 0) = GetReturnPeriod(IdfIndex) Then
                TrialRoutGrid.Select(Y, -1)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Routes one hydrograph and refreshes the open outlet view. The table is rebuilt even when the
    ''' hydrograph index fails the range check and no route runs.
    ''' </summary>
    Private Sub TrialRouteBut_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TrialRouteBut.Click 'Pond
        If ShowStageTargets = True Then
            ' In stage-target mode the hydrograph comes from EstStorInflow(Rno). It must lie
            ' strictly between 0 and MaxHyd.
            If EstStorInflow(Rno) > 0 And EstStorInflow(Rno) < MaxHyd Then
                TrialRoute(EstStorInflow(Rno))
                ' HGLOn is set only after a successful route, and SetupTrialTable needs it to show
                ' the outflow, elevation and storage columns.
                HGLOn = True
                If OutletTableRadBut.IsChecked Then SetupOutletsOutputGrid() 'outlets
                If OutletSchematicRadBut.IsChecked Then PlotNewSchematic() 'outlets
                If PlanProfRadBut.IsChecked Then PlotPondOutletsPlan()
                If OutletChartRadBut.IsChecked Then PlotStageDischarge() 'outlets
                If OutletTrialRadBut.IsChecked Then PlotTrialHyd() 'outlets
                If OutletDrainTimeRadBut.IsChecked Then PlotDrainTime() 'outlets
            End If
            SetupTrialTable()
        Else
            ' Combo index 0 maps to hydrograph 1. With no selection the index is -1, which gives 0
            ' and fails the range check. InflHyd is also the hydrograph that SetupTrialTable reads
            ' for column 0.
            InflHyd = InflowHydcmb.SelectedIndex + 1
            If InflHyd > 0 And InflHyd < MaxHyd Then
                TrialRoute(InflHyd)
                HGLOn = True
                If OutletTableRadBut.IsChecked Then SetupOutletsOutputGrid() 'outlets
                If OutletSchematicRadBut.IsChecked = True Then PlotNewSchematic() 'outlets
                If PlanProfRadBut.IsChecked = True Then PlotPondOutletsPlan()
                If OutletChartRadBut.IsChecked Then PlotStageDischarge() 'outlets
                If OutletTrialRadBut.IsChecked Then PlotTrialHyd() 'outlets
                If OutletDrainTimeRadBut.IsChecked Then PlotDrainTime() 'outlets
            End If
            SetupTrialTable()
        End If
    End Sub

    ''' <summary>
    ''' Returns to the step 2 tab and clears RnoCopy. If ImScaling is still set, it clears the flag
    ''' and refills the pond table.
    ''' </summary>
    Private Sub NextStep2But_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles NextStep2But.Click
        Step2.IsSelected = True
        RnoCopy = 0
        If ImScaling Then
            ImScaling = False
            FillPondTable()
        End If
    End Sub

    Private Sub NextStep3But_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles NextStep3But.Click
        If ImScaling = True Then
            ImScaling = False
            FillPondTable()
        End If
        ' The riser outlet button is disabled whenever StorageType(2, Rno) is set.
        If StorageType(2, Rno) Then
            OutletsRiserBut.IsEnabled = False
        Else
            OutletsRiserBut.IsEnabled = True
        End If
        HighlightOutletsButs()
        ' Discharge is first computed with zero tailwater, and drawdown follows from that pass.
        ' When Tail(Rno) is positive, discharge is computed again with the tailwater, so the
        ' stored discharge reflects it while the drawdown does not.
        PondCalcs.ComputeDischarge(Rno, 0.0!)
        PondCalcs.ComputeDrawDown(Rno)
        If Tail(Rno) > 0 Then 'perform backwater hydraulic calcs
            PondCalcs.ComputeDischarge(Rno, Tail(Rno))
        End If
        SetupOutletsOutputGrid() ' this routine outputs results
        ' The plan/profile view is offered only for storage index 0 or 1. For 2 or 3 it is hidden,
        ' and if it was checked the table view is checked instead, so a visible view stays
        ' selected.
        Select Case StorageIndex
            Case 0, 1
                PlanProfRadBut.Visibility = Visibility.Visible
                If PlanProfRadBut.IsChecked Then PlotPondOutletsPlan()
            Case 2, 3
                If PlanProfRadBut.IsChecked Then
                    PlanProfRadBut.IsChecked = False
                    OutletTableRadBut.IsChecked = True
                End If
                PlanProfRadBut.Visibility = Visibility.Collapsed
        End Select
        ' At most one plot is redrawn, in this order of precedence.
        If OutletChartRadBut.IsChecked Then
            PlotStageDischarge()
        ElseIf OutletSchematicRadBut.IsChecked Then
            PlotNewSchematic()

        ElseIf OutletTrialRadBut.IsChecked Then
            PlotTrialHyd()
        ElseIf OutletDrainTimeRadBut.IsChecked Then
            PlotDrainTime()
        End If
        SetupOutletsInput()
        SetupTrialTable()
        LabelOrificeWeirDropDowns()
        ' The step 3 tab is selected only after its grids and plots are filled.
        Step3.IsSelected = True
        FindFirstExistingOutlet()
    End Sub


    Private Sub BackStep2But_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BackStep2But.Click
        Step2.IsSelected = True
        RnoCopy = 0
    End Sub

    Private Sub StageVQChart_ActionEnter(sender As Object, e As EventArgs) Handles StageVQChart.ActionEnter
        StageVQChart.Cursor = Cursors.Hand
    End Sub
    Private Sub StageVQChart_ActionLeave(sender As Object, e As EventArgs) Handles StageVQChart.ActionLeave
        StageVQChart.Cursor = Cursors.Arrow
        ' Keeps the scrollbars in step with any pan or zoom made while the pointer was over the
        ' chart.
        UpdateStgDisScrollbars()
    End Sub

    ''' <summary>
    ''' Double-click resets both axes to scale 1 (full range) centred at 1/2. BeginUpdate and
    ''' EndUpdate batch these changes into a single redraw.
    ''' </summary>
    Private Sub StageVQChart_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles StageVQChart.MouseDoubleClick
        StageVQChart.BeginUpdate()
        StageVQChart.View.AxisX.Scale = 1
        StageVQChart.View.AxisX.Value = 1 / 2
        StageVQChart.View.AxisY.Scale = 1
        StageVQChart.View.AxisY.Value = 1 / 2
        UpdateStgDisScrollbars()
        StageVQChart.EndUpdate()
    End Sub


    ''' <summary>
    ''' After a Yes answer, resets pond Rno to defaults and rebuilds every storage and outlet view
    ''' for it.
    ''' </summary>
    Private Sub PondDeleteBut_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondDeleteBut.Click
        Dim Answer = MessageBox.Show("Clear this Pond?", "Clear Pond Data", MessageBoxButton.YesNo, MessageBoxImage.Question)
        If Answer = vbNo Then Exit Sub

        For X = 1 To Idf
            StageTarget(X, Rno) = 0
        Next
        ShowStageTargets = False

        Rv(Rno) = Nothing

        'storage pond/chambers/encasement
        CBtmElev(Rno) = 0
        ' Not every default is zero: CVoids and BtmVoids reset to 100, UGVoids to 40, and Nb to 1.
        CVoids(Rno) = 100
        For X = 0 To 3
            StorageType(X, Rno) = False
        Next

        'storage trapezoid/bottom
        BtmBtmElev(Rno) = 0
        BtmLength(Rno) = 0
        BtmWidth(Rno) = 0
        BtmSS(Rno) = 0
        BtmDepth(Rno) = 0
        BtmVoids(Rno) = 100

        'storage chambers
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
        UGRows(Rno) = 0
        UGModel(Rno) = 0
        UGSpacing(Rno) = 0
        UGAbove(Rno) = 0
        UGBelow(Rno) = 0
        UGSides(Rno) = 0
        UGEnds(Rno) = 0
        UGChStor(Rno) = 0
        UGByManuf(Rno) = 0
        MBtmElev(Rno) = 0

        'storage manual
        For X = 0 To Grows
            PondScaleIncr(X) = 0
            For Y = 0 To 3
                Stg(Y, X, Rno) = 0
                Elev(Y, X, Rno) = 0
                Cnt(Y, X, Rno) = 0
                Ins(Y, X, Rno) = 0
                Ts(Y, X, Rno) = 0
            Next
        Next

        'storage contours
        For X = 0 To PondPts
            Stag(X, Rno) = 0
            Ele(X, Rno) = 0
            Cta(X, Rno) = 0
            Inst(X, Rno) = 0
            Acst(X, Rno) = 0
        Next

        CurrentTopOfPond(Rno) = 0
        PondChambersBut.IsChecked = False
        PondManualBut.IsChecked = False
        PondTrapezoidBut.IsChecked = False
        ' Contours becomes the selected storage method, which matches StorageIndex 0.
        PondContoursBut.IsChecked = True
        StorageIndex = 0

        ' The storage views are rebuilt before the outlets are cleared, so they reflect the
        ' emptied storage.
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()

        ' Each outlet from 1 to MaxOutlets is cleared and marked active again. The menu headers
        ' are reset on every pass to the same labels.
        For X = 1 To MaxOutlets
            'culvert outlet
            CulvShape(X, Rno) = 0
            CSR(X, Rno) = 0
            CSS(X, Rno) = 0
            CSN(X, Rno) = 0
            CSI(X, Rno) = 0
            CSRP(X, Rno) = 0
            CSRPType(X, Rno) = 0
            CSRPDia(X, Rno) = 0
            RL(X, Rno) = 0
            SINV(X, Rno) = 0
            NV(X, Rno) = 0
            CSC(X, Rno) = 0
            ActiveCulv(X, Rno) = True
            CSM(X, Rno) = False
            CulvType(X, Rno) = Nothing
            MenuOrif1.Header = "Orifice 1"
            MenuOrif2.Header = "Orifice 2"
            MenuOrif3.Header = "Orifice 3"


            'riser/rectangular weir
            WType(X, Rno) = Nothing
            RiserShape(Rno) = Nothing
            WSEL(X, Rno) = 0
            WSL(X, Rno) = 0
            WSC(X, Rno) = 0
            WSM(X, Rno) = False
            ActiveWeir(X, Rno) = True
            WType(X, Rno) = Nothing
            MenuWeir1.Header = "Weir 1"
            MenuWeir2.Header = "Weir 2"
            MenuWeir3.Header = "Weir 3"

        Next

        'exfiltration
        ExfilRate(Rno) = 0
        ExtractExfilOutflow(Rno) = True

        For X = 0 To PondPts
            'user defined discharge
            KnownQ(X, Rno) = 0
            Dis(X, Rno) = 0
        Next

        ' These views are redrawn only after the outlet, exfiltration and user discharge arrays
        ' have all been cleared.
        SetupOutletsOutputGrid()
        PlotStageDischarge()
        PlotNewSchematic()
        PlotTrialHyd()

        OutletsCulvBut.IsChecked = False
        OutletsRiserBut.IsChecked = False
        OutletsExfilBut.IsChecked = False
        OutletsPerfBut.IsChecked = False
        OutletsUserBut.IsChecked = False
        FindFirstExistingOutlet()
        SetupOutletsInput()

        ' Ponds are numbered from 1, so pond Rno sits at combo index Rno - 1.
        ReloadPondCombo()
        PondNocmb.SelectedIndex = Rno - 1
        SetupPondTab()

    End Sub

End Class
