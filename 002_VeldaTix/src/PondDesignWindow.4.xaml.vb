Imports System.Windows

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Private Sub StructHGCheck_Checked(sender As Object, e As RoutedEventArgs) Handles StructHGCheck.Checked
        ' Checked and Unchecked can fire while the XAML is still initialising. Plotting is skipped
        ' until the window has loaded.
        If Me.IsLoaded = True Then
            ' Only the chart tab (2) and the schematic tab (4) depend on this option. Other tabs
            ' are left as they are.
            Select Case OutletsTab.SelectedIndex
                Case 2
                    PlotStageDischarge()
                Case 4
                    PlotNewSchematic()
            End Select
        End If
    End Sub
    Private Sub StructHGCheck_Unchecked(sender As Object, e As RoutedEventArgs) Handles StructHGCheck.Unchecked
        If Me.IsLoaded = True Then
            Select Case OutletsTab.SelectedIndex
                Case 2
                    PlotStageDischarge()
                Case 4
                    PlotNewSchematic()
            End Select
        End If
    End Sub
    Private Sub TargetQCheck_Checked(sender As Object, e As RoutedEventArgs) Handles TargetQCheck.Checked
        If Me.IsLoaded = True Then
            Select Case OutletsTab.SelectedIndex
                Case 2
                    PlotStageDischarge()
                Case 4
                    PlotNewSchematic()
            End Select
        End If
    End Sub
    Private Sub TargetQCheck_Unchecked(sender As Object, e As RoutedEventArgs) Handles TargetQCheck.Unchecked
        If Me.IsLoaded = True Then
            Select Case OutletsTab.SelectedIndex
                Case 2
                    PlotStageDischarge()
                Case 4
                    PlotNewSchematic()
            End Select
        End If
    End Sub
    Sub SetupTrialTable()
        Dim PanelRow As C1.WPF.FlexGrid.GridPanel
        ' populate trial rout table with actives
        PanelRow = TrialRoutGrid.RowHeaders()
        PanelRow.Columns(0).Width = New System.Windows.GridLength(48)
        PanelRow.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        For X = 0 To 3
            TrialRoutGrid.Columns(X).Width = New System.Windows.GridLength(65)
            TrialRoutGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
        Next
        TrialRoutGrid.Rows.Clear()
        ' One grid row is added per active return period, so the row count equals the number of
        ' ActiveP entries that are True, not Idf.
        For X = 1 To Idf
            If ActiveP(X) = True Then
                TrialRoutGrid.Rows.Add(New C1.WPF.FlexGrid.Row())
            End If
        Next
        With TrialRoutGrid
            ' set column header values and alignments
            .ColumnHeaders().Rows(0).Height = "40"
            .ColumnHeaders().Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(1).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(2).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(3).HorizontalAlignment = HorizontalAlignment.Center

            .Columns(0).IsReadOnly = True
            .Columns(1).IsReadOnly = True
            .Columns(2).IsReadOnly = True
            .Columns(3).IsReadOnly = True

            If ShowStageTargets = True Then
                .ColumnHeaders(0, 0) = "Q Target" & vbCr & "(" & UnitQ & ")"
                .ColumnHeaders(0, 1) = "Q Actual" & vbCr & "(" & UnitQ & ")"
            Else
                .ColumnHeaders(0, 0) = "Qpk In" & vbCr & "(" & UnitQ & ")"
                .ColumnHeaders(0, 1) = "Qpk Out" & vbCr & "(" & UnitQ & ")"
            End If
            .ColumnHeaders(0, 2) = "Max Elev" & vbCr & "(" & UnitFeet & ")"
            .ColumnHeaders(0, 3) = "Max Stor" & vbCr & "(" & UnitVol & ")"
            .TopLeftCells(0, 0) = "Ret Pd" & vbCr & "(Yrs)"

            .TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center
            Y = 0
            ' Y counts only active periods, so grid row Y-1 belongs to period X. For example, if
            ' only periods 2 and 5 are active, period 5 goes in row 1. This filter must match the
            ' row-adding loop above, or labels shift or run past the last row.
            For X = 1 To Idf
                If ActiveP(X) = True Then
                    Y = Y + 1
                    .RowHeaders(Y - 1, 0) = GetReturnPeriod(X)
                    .Rows(Y - 1).Height = "24"

                End If
            Next
        End With

        Y = 0
        ' This uses the same ActiveP filter as the row-adding and header loops, so values land in
        ' the row labelled with their return period.
        For X = 1 To Idf
            If ActiveP(X) = True Then
                Y = Y + 1
                If ShowStageTargets = True Then
                    TrialRoutGrid.Item(Y - 1, 0) = Format(QTarget(X, Rno), UnitFormat)
                Else
                    TrialRoutGrid.Item(Y - 1, 0) = Format(Qpk(InflHyd, X), UnitFormat)
                End If
                ' Results are shown only once a trial route has set HydraulicGradeLineOn and both
                ' peak outflow and max elevation for that period are positive.
                If Qpk(0, X) > 0 And Mel(0, X) > 0 And HydraulicGradeLineOn = True Then
                    TrialRoutGrid.Item(Y - 1, 1) = Format(Qpk(0, X), UnitFormat)
                    TrialRoutGrid.Item(Y - 1, 2) = Format(Mel(0, X), UnitFormat)
                    ' The volume format is picked from the value itself, so rows may show
                    ' different precision.
                    TrialRoutGrid.Item(Y - 1, 3) = Format(Mstor(0, X), FormatVol(Mstor(0, X)))
                ElseIf Qpk(0, X) = -1 Or Mel(0, X) = 0 Then
                    TrialRoutGrid.Item(Y - 1, 1) = "NS"
                    TrialRoutGrid.Item(Y - 1, 2) = "NS"
                    TrialRoutGrid.Item(Y - 1, 3) = "NS"
                Else
                    If HydraulicGradeLineOn = False Then
                        TrialRoutGrid.Item(Y - 1, 1) = ""
                        TrialRoutGrid.Item(Y - 1, 2) = ""
                        TrialRoutGrid.Item(Y - 1, 3) = ""
                    Else
                        TrialRoutGrid.Item(Y - 1, 1) = ""
                        TrialRoutGrid.Item(Y - 1, 2) = ""
                        TrialRoutGrid.Item(Y - 1, 3) = ""
                    End If
                End If
            End If
        Next
        ' Columns are sized to their content first. Then the last column gets a star width with a
        ' 20-pixel minimum, so it fills whatever width is left in the grid.
        TrialRoutGrid.AutoSizeColumns(0, TrialRoutGrid.Columns.Count - 1, 3)
        TrialRoutGrid.Columns(TrialRoutGrid.Columns.Count - 1).MinWidth = 20
        TrialRoutGrid.Columns(TrialRoutGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
    End Sub
    Private Sub TrialRouteBut_Click(sender As Object, e As RoutedEventArgs) Handles TrialRouteBut.Click
        If ShowStageTargets = True Then
            ' Routing runs only for an index from 1 to MaxHyd - 1. Outside that range the table is
            ' rebuilt from the results already stored.
            If EstStorInflow(Rno) > 0 And EstStorInflow(Rno) < MaxHyd Then
                TrialRoute(EstStorInflow(Rno))
                ' This is set before the redraws and the table rebuild, so they show the new
                ' routing results.
                HydraulicGradeLineOn = True
                If OutletTableRadBut.IsChecked = True Then SetupOutletsOutputGrid()
                If OutletSchematicRadBut.IsChecked = True Then PlotNewSchematic()
                If OutletChartRadBut.IsChecked = True Then PlotStageDischarge()
                If OutletTrialRadBut.IsChecked = True Then PlotTrialHyd()
                If OutletDrainTimeRadBut.IsChecked = True Then PlotDrainTime()
            End If
            SetupTrialTable()
        Else
            ' The combo index is zero-based, so the first item routes hydrograph 1. No selection
            ' (-1) gives 0, which skips routing but still rebuilds the table.
            InflHyd = InflowHydcmb.SelectedIndex + 1
            If InflHyd > 0 And InflHyd < MaxHyd Then
                TrialRoute(InflHyd)
                HydraulicGradeLineOn = True
                If OutletTableRadBut.IsChecked = True Then SetupOutletsOutputGrid()
                If OutletSchematicRadBut.IsChecked = True Then PlotNewSchematic()
                If OutletChartRadBut.IsChecked = True Then PlotStageDischarge()
                If OutletTrialRadBut.IsChecked = True Then PlotTrialHyd()
                If OutletDrainTimeRadBut.IsChecked = True Then PlotDrainTime()

            End If
            SetupTrialTable()
        End If

    End Sub
    Private Sub NextStep2But_Click(sender As Object, e As RoutedEventArgs) Handles NextStep2But.Click
        Step2.IsSelected = True
        ' RnoCopy is reset whenever step 2 is entered, whether moving forward or back.
        RnoCopy = 0
    End Sub

    Private Sub NextStep3But_Click(sender As Object, e As RoutedEventArgs) Handles NextStep3But.Click
        HighlightOutletsButs()
        ' Discharge and drawdown are computed before the output grid and any chart is refreshed.
        PondCalcs.ComputeDischarge()
        PondCalcs.ComputeDrawDown()
        SetupOutletsOutputGrid()
        If OutletChartRadBut.IsChecked = True Then PlotStageDischarge()
        If OutletSchematicRadBut.IsChecked = True Then PlotNewSchematic()
        If OutletTrialRadBut.IsChecked = True Then PlotTrialHyd()
        If OutletDrainTimeRadBut.IsChecked = True Then PlotDrainTime()

        SetupOutletsInput()
        SetupTrialTable()
        LabelOrificeWeirDropDowns()
        ' The step 3 tab is selected only after its inputs, table and menu labels have been
        ' filled.
        Step3.IsSelected = True
    End Sub

    Private Sub BackStep1But_Click(sender As Object, e As RoutedEventArgs) Handles BackStep1But.Click
        Step1.IsSelected = True

    End Sub

    Private Sub BackStep2But_Click(sender As Object, e As RoutedEventArgs) Handles BackStep2But.Click
        Step2.IsSelected = True
        RnoCopy = 0
    End Sub
    Private Sub StageVQChart_ActionEnter(ByVal sender As Object, ByVal e As EventArgs) Handles StageVQChart.ActionEnter
        StageVQChart.Cursor = System.Windows.Input.Cursors.Hand
    End Sub
    Private Sub StageVQChart_ActionLeave(ByVal sender As Object, ByVal e As EventArgs) Handles StageVQChart.ActionLeave
        StageVQChart.Cursor = System.Windows.Input.Cursors.Arrow
        ' The scrollbars are resynced when a chart zoom or pan action ends.
        UpdateStgDisScrollbars()
    End Sub
    Private Sub StageVQChart_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles StageVQChart.MouseDoubleClick
        StageVQChart.BeginUpdate()
        ' A scale of 1 with a value of 0.5 on both axes returns the chart to its full, unzoomed
        ' range. Double-click undoes any zoom.
        StageVQChart.View.AxisX.Scale = 1
        StageVQChart.View.AxisX.Value = 0.5
        StageVQChart.View.AxisY.Scale = 1
        StageVQChart.View.AxisY.Value = 0.5
        UpdateStgDisScrollbars()
        StageVQChart.EndUpdate()
    End Sub
    ''' <summary>
    ''' Culverts take precedence: weirs are searched only when no culvert type is set. When neither
    ''' exists, culvert 1 is selected by default.
    ''' </summary>
    Private Sub FindFirstExistingOutlet()
        'this routine finds the first OutletNo Type from a pond with more than one outlet or finds the first weir or riser
        CI = 0
        WI = 0
        For X = 1 To MaxOutlets
            If CulvType(X, Rno) <> Nothing Then
                CI = X
                OutletType = CulvType(CI, Rno)
                ' The culvert button is checked here only when the first culvert is in slot 1.
                If CI = 1 Then OutletsCulvBut.IsChecked = True
                Exit For
            End If
        Next
        If CI = 0 Then
            For X = 1 To MaxOutlets
                If WType(X, Rno) <> Nothing Then
                    WI = X
                    ' Only a Riser checks a button. Any other weir type sets OutletType to "Weir"
                    ' and leaves the buttons unchanged.
                    If WType(X, Rno) = "Riser" Then
                        OutletType = "Riser"
                        OutletsRiserBut.IsChecked = True
                    Else
                        OutletType = "Weir"
                    End If
                    Exit For
                End If
            Next

        End If
        If CI = 0 And WI = 0 Then
            CI = 1   ' select the first culvert 
            OutletType = "Culvert"
            OutletsCulvBut.IsChecked = True
        End If

    End Sub
    Private Sub PondDeleteBut_Click(sender As Object, e As RoutedEventArgs) Handles PondDeleteBut.Click
        Dim MBoxResult
        MBoxResult = MessageBox.Show("Clear this Pond?", "Clear Pond Data", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' 7 is MessageBoxResult.No, so only the No answer leaves the pond untouched. The dialog
        ' offers only Yes or No, so Yes goes on to clear everything.
        If MBoxResult = 7 Then Exit Sub
        ' Stage targets are zeroed before ShowStageTargets is turned off, so the pond shows no
        ' targets afterwards.
        For X = 1 To Idf
            StageTarget(X, Rno) = 0
        Next
        ShowStageTargets = False
        Rv(Rno) = Nothing
        CBtmElev(Rno) = 0
        CVoids(Rno) = 100
        For X = 0 To 3
            StorageType(X, Rno) = False
        Next
        BtmBtmElev(Rno) = 0
        BtmLength(Rno) = 0
        BtmWidth(Rno) = 0
        BtmSS(Rno) = 0
        BtmDepth(Rno) = 0
        BtmVoids(Rno) = 100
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
        UGByManuf(Rno) = False
        MBtmElev(Rno) = 0
        For X = 0 To Grows
            For Y = 0 To 3
                Stg(Y, X, Rno) = 0
                Elev(Y, X, Rno) = 0
                Cnt(Y, X, Rno) = 0
                Ins(Y, X, Rno) = 0
                Ts(Y, X, Rno) = 0
            Next
        Next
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

        ' Contours is the only storage button left checked. The pond input, table and
        ' stage-storage plot below are redrawn after all storage arrays have been cleared.
        PondContoursBut.IsChecked = True
        StorageIndex = 0
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()

        For X = 1 To MaxOutlets
            CSS(X, Rno) = 0
            CSN(X, Rno) = 0
            CSI(X, Rno) = 0
            CSR(X, Rno) = 0
            CSRP(X, Rno) = 0
            RL(X, Rno) = 0
            SINV(X, Rno) = 0
            NV(X, Rno) = 0
            CSC(X, Rno) = 0
            ActiveCulv(X, Rno) = True
            CSM(X, Rno) = False
            CulvType(X, Rno) = Nothing
            ' The menu headers do not depend on X, so they end with the same labels whatever
            ' MaxOutlets is.
            MenuOrif1.Header = "Orifice 1"
            MenuOrif2.Header = "Orifice 2"
            MenuOrif3.Header = "Orifice 3"

            WType(X, Rno) = Nothing
            ' RiserShape is stored per pond, not per outlet, so repeating this on every pass gives
            ' the same result.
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
        ExfilRate(Rno) = 0
        ExtractExfilOutflow(Rno) = True
        For X = 0 To PondPts
            Dis(X, Rno) = 0
            KnownQ(X, Rno) = 0
        Next

        SetupOutletsOutputGrid()
        PlotStageDischarge()
        PlotNewSchematic()
        PlotTrialHyd()
        ' All outlet buttons are unchecked before the search below. With every CulvType and WType
        ' now cleared, it falls through to culvert 1 and checks the culvert button.
        OutletsCulvBut.IsChecked = False
        OutletsRiserBut.IsChecked = False
        OutletsExfilBut.IsChecked = False
        OutletsPerfBut.IsChecked = False
        OutletsUserBut.IsChecked = False
        FindFirstExistingOutlet()
        SetupOutletsInput()
        ReloadPondCombo()
        ' The combo is reloaded first, then reselects this pond. The combo is zero-based while Rno
        ' starts at 1.
        PondNocmb.SelectedIndex = Rno - 1
        SetupPondTab()

    End Sub
End Class
