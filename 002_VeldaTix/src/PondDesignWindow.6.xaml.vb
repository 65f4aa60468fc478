Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Partial Public Class PondDesignWindow
    Inherits Window

    Private Sub ButIncrease_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButIncrease.Click
        Dim Incr As Single = IIncr
        Dim Units As Single
        ' Orifice and perforated-pipe sizes step 1000 times faster in metric. Other fields use the
        ' plain step.
        If GoMetric Then Units = 1000 Else Units = 1
        ' Shift takes precedence when both Shift and Ctrl are held. Shift gives 10 times the base
        ' step, Ctrl 100 times.
        If My.Computer.Keyboard.ShiftKeyDown Then
            Incr = IIncr * 10
        ElseIf My.Computer.Keyboard.CtrlKeyDown Then
            Incr = IIncr * 100
        End If
        Dim i As Int32 = OutletsInputGrid.Selection.Row
        Select Case OutletType
            Case "Culvert"
                ' Culvert edits always act on structure 1, and that choice carries over to later
                ' edits because CI is shared.
                CI = 1
                Select Case i
                    Case 1
                        ' Equal rise and span means a round pipe, so it steps through standard
                        ' sizes and keeps the span equal. Otherwise only the rise moves, by 100
                        ' times the step.
                        If CSR(CI, Rno) = CSS(CI, Rno) Then
                            CSR(CI, Rno) = GetPipeSizeUp(CSR(CI, Rno))
                            CSS(CI, Rno) = CSR(CI, Rno)
                        Else
                            CSR(CI, Rno) += Incr * 100
                        End If
                    Case 2
                        CSS(CI, Rno) += Incr * 100
                    Case 4
                        CSI(CI, Rno) += Incr
                    Case 5
                        ' The crown/overflow elevation only moves while it lies between the invert
                        ' and the pipe top. CSR / InchesPerFt turns the rise into the elevation
                        ' units of CSI. It is then clamped to the top.
                        If CSRP(CI, Rno) >= CSI(CI, Rno) And CSRP(CI, Rno) <= CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt Then
                            CSRP(CI, Rno) += Incr
                            If CSRP(CI, Rno) > CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt Then CSRP(CI, Rno) = CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt
                        End If
                End Select
            Case "Riser"
                Select Case RiserShape(Rno)
                    Case "Circular", "Box"
                        Select Case i
                            Case 2
                                WSEL(WI, Rno) += Incr
                            Case 3
                                WSL(WI, Rno) += Incr
                        End Select
                    Case "Sloped"
                        Select Case i
                            Case 2
                                WSEL(WI, Rno) += Incr
                                ' A sloped riser's lower elevation is never raised above its upper
                                ' elevation.
                                If WSEL(WI, Rno) > WSELUp(WI, Rno) Then WSEL(WI, Rno) = WSELUp(WI, Rno)
                            Case 3
                                WSELUp(WI, Rno) += Incr
                            Case 4
                                WSL(WI, Rno) += Incr
                            Case 5
                                WSEX(WI, Rno) += Incr
                        End Select
                End Select
            Case "Orifice"
                Select Case i
                    Case 1
                        If CSR(CI, Rno) = CSS(CI, Rno) Then
                            CSR(CI, Rno) += Incr * Units
                            CSS(CI, Rno) = CSR(CI, Rno)
                        Else
                            CSR(CI, Rno) += Incr * Units
                        End If
                    Case 2
                        CSS(CI, Rno) += Incr * Units
                    Case 4
                        CSI(CI, Rno) += Incr * Units
                End Select
            Case "Weir"
                Select Case i
                    Case 2
                        WSEL(WI, Rno) += Incr
                    Case 3
                        If ShapeCombo.SelectedItem = "V-notch" Then
                            WSL(WI, Rno) += 1.0
                            ' Caps the notch angle at 180 degrees.
                            If WSL(WI, Rno) >= 180 Then WSL(WI, Rno) = 180
                            ' The coefficient follows the half angle, e.g. 90 degrees gives 2.54 *
                            ' tan(45 degrees) = 2.54. The angle steps by whole degrees whatever
                            ' the Shift/Ctrl step.
                            WSC(WI, Rno) = 2.54 * Math.Tan(WSL(WI, Rno) * 0.5 * Math.PI / 180)
                        Else
                            WSL(WI, Rno) += Incr
                        End If
                    Case 4
                        If ShapeCombo.SelectedItem = "Broad Crested" Then
                            WSEX(WI, Rno) += Incr
                            ' The broad-crested value is capped at 10.
                            If WSEX(WI, Rno) > 10 Then WSEX(WI, Rno) = 10
                        End If
                End Select
            Case "Perf"
                Select Case i
                    Case 1
                        If CSR(CI, Rno) = CSS(CI, Rno) Then
                            CSR(CI, Rno) += Incr * Units
                            CSS(CI, Rno) = CSR(CI, Rno)
                        Else
                            CSR(CI, Rno) += Incr * Units
                        End If
                    Case 2
                        CSS(CI, Rno) += Incr * Units
                    Case 3
                        ' The hole count steps by one whatever modifier keys are held.
                        CSN(CI, Rno) += 1.0
                    Case 4
                        CSI(CI, Rno) += Incr
                    Case 5
                        RL(CI, Rno) += Incr
                End Select
        End Select
        If ButAuto.IsChecked Then
            ComputeDischarge()
            ComputeDrawDown()
            ' The grade line flag is cleared first and set only when a trial route actually runs,
            ' so the plots never show a stale line.
            HydraulicGradeLineOn = False
            If ButAutoRoute.IsChecked Then
                If ShowStageTargets = True Then
                    HydraulicGradeLineOn = True
                    TrialRoute(EstStorInflow(Rno))
                Else
                    ' SelectedIndex is -1 with nothing selected, which gives 0 and skips routing.
                    ' The upper bound is strict, so index MaxHyd is never routed.
                    InflHyd = InflowHydcmb.SelectedIndex + 1
                    If InflHyd > 0 And InflHyd < MaxHyd Then
                        HydraulicGradeLineOn = True
                        TrialRoute(InflHyd)
                    End If
                End If
            End If
            ' The trial table is rebuilt on every recompute. Only the output view whose radio
            ' button is checked is redrawn.
            SetupTrialTable()
            If OutletTableRadBut.IsChecked Then SetupOutletsOutputGrid()
            If OutletSchematicRadBut.IsChecked Then PlotNewSchematic()
            If OutletChartRadBut.IsChecked Then PlotStageDischarge()
            If OutletTrialRadBut.IsChecked Then PlotTrialHyd()
            If OutletDrainTimeRadBut.IsChecked Then PlotDrainTime()
        End If
        ' Rebuilding the input grid loses the selection. Reselecting row i keeps repeated clicks
        ' stepping the same field.
        SetupOutletsInput()
        OutletsInputGrid.Focus()
        OutletsInputGrid.Select(i, 0)
    End Sub
    ''' <summary>
    ''' Steps to the next smaller standard pipe size. The size is first floored to the step grid and
    ''' then one step is taken off, e.g. imperial 20 -&gt; 18 -&gt; 15. Metric sizes below 225 come
    ''' back unchanged. Imperial 1 gives -2, so callers must clamp.
    ''' </summary>
    Function GetPipeSizeDn(PipeSize As Int32) As Int32
        If GoMetric Then
            If PipeSize >= 2700 Then
                PipeSize = Int(PipeSize / 300)
                PipeSize *= 300
                PipeSize -= 300
            ElseIf PipeSize >= 1050 Then
                PipeSize = Int(PipeSize / 150)
                PipeSize *= 150
                PipeSize -= 150
            ElseIf PipeSize >= 225 Then
                PipeSize = CInt(PipeSize / 75)
                PipeSize *= 75
                PipeSize -= 75
            End If
        Else
            If PipeSize >= 42 Then
                PipeSize = Int(PipeSize / 6)
                PipeSize *= 6
                PipeSize -= 6
            ElseIf PipeSize >= 15 Then
                PipeSize = Int(PipeSize / 3)
                PipeSize *= 3
                PipeSize -= 3
            Else
                PipeSize = Int(PipeSize / 2)
                PipeSize *= 2
                PipeSize -= 2
            End If
        End If
        GetPipeSizeDn = PipeSize
    End Function
    ''' <summary>
    ''' Steps to the next standard pipe size: metric above 2400 by 300, from 900 by 150, from 75 by
    ''' 75; imperial from 36 by 6, from 12 by 3, else by 2. Each threshold is one step below the
    ''' matching threshold in GetPipeSizeDn, so a step up then down returns to the start, e.g. 36
    ''' -&gt; 42 -&gt; 36 and 900 -&gt; 1050 -&gt; 900.
    ''' </summary>
    Function GetPipeSizeUp(PipeSize As Int32) As Int32
        If GoMetric Then
            If PipeSize >= 2400 Then
                PipeSize = Int(PipeSize / 300)
                PipeSize *= 300
                PipeSize += 300
            ElseIf PipeSize >= 900 Then
                PipeSize = Int(PipeSize / 150)
                PipeSize *= 150
                PipeSize += 150
            ElseIf PipeSize >= 75 Then
                ' CInt rounds to the nearest value instead of truncating like Int, e.g. 75 / 75 =
                ' 1 -> 150.
                PipeSize = CInt(PipeSize / 75)
                PipeSize *= 75
                PipeSize += 75
            End If
        Else
            If PipeSize >= 36 Then
                PipeSize = Int(PipeSize / 6)
                PipeSize *= 6
                PipeSize += 6
            ElseIf PipeSize >= 12 Then
                PipeSize = Int(PipeSize / 3)
                PipeSize *= 3
                PipeSize += 3
            Else
                PipeSize = Int(PipeSize / 2)
                PipeSize *= 2
                PipeSize += 2
            End If
        End If
        GetPipeSizeUp = CInt(PipeSize)
    End Function

    Private Sub ButDecrease_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButDecrease.Click
        Dim Incr As Single = IIncr
        Dim Units As Single
        If GoMetric Then Units = 1000 Else Units = 1
        If My.Computer.Keyboard.ShiftKeyDown Then
            Incr = IIncr * 10
        ElseIf My.Computer.Keyboard.CtrlKeyDown Then
            Incr = IIncr * 100
        End If
        Dim i As Int32 = OutletsInputGrid.Selection.Row
        Select Case OutletType
            Case "Culvert"
                CI = 1
                Select Case i
                    Case 1
                        If CSR(CI, Rno) = CSS(CI, Rno) Then
                            CSR(CI, Rno) = GetPipeSizeDn(CSR(CI, Rno))
                            ' Clamps here because GetPipeSizeDn can return a negative size for
                            ' small imperial pipes.
                            If CSR(CI, Rno) < 0 Then CSR(CI, Rno) = 0
                            CSS(CI, Rno) = CSR(CI, Rno)
                        Else
                            CSR(CI, Rno) -= Incr * 100
                            If CSR(CI, Rno) < 0 Then CSR(CI, Rno) = 0
                        End If
                    Case 2
                        CSS(CI, Rno) -= Incr * 100
                        If CSS(CI, Rno) < 0 Then CSS(CI, Rno) = 0
                    Case 4
                        CSI(CI, Rno) -= Incr
                    Case 5
                        ' Moves only while above the invert and never ends below it.
                        If CSRP(CI, Rno) > CSI(CI, Rno) Then
                            CSRP(CI, Rno) -= Incr
                            If CSRP(CI, Rno) < CSI(CI, Rno) Then CSRP(CI, Rno) = CSI(CI, Rno)
                        End If
                End Select
            Case "Riser"
                Select Case RiserShape(Rno)
                    Case "Circular", "Box"
                        Select Case i
                            Case 2
                                WSEL(WI, Rno) -= Incr
                            Case 3
                                WSL(WI, Rno) -= Incr
                                If WSL(WI, Rno) < 0 Then WSL(WI, Rno) = 0
                        End Select
                    Case "Sloped"
                        Select Case i
                            Case 2
                                WSEL(WI, Rno) -= Incr
                            Case 3
                                WSELUp(WI, Rno) -= Incr
                                ' The upper elevation is not lowered below the lower one. Lowering
                                ' the lower elevation itself is unconstrained.
                                If WSELUp(WI, Rno) < WSEL(WI, Rno) Then WSELUp(WI, Rno) = WSEL(WI, Rno)
                            Case 4
                                WSL(WI, Rno) -= Incr
                                If WSL(WI, Rno) < 0 Then WSL(WI, Rno) = 0
                            Case 5
                                WSEX(WI, Rno) -= Incr
                                If WSEX(WI, Rno) < 0 Then WSEX(WI, Rno) = 0
                        End Select
                End Select
            Case "Orifice"
                Select Case i
                    Case 1
                        If CSR(CI, Rno) = CSS(CI, Rno) Then
                            CSR(CI, Rno) -= Incr * Units
                            If CSR(CI, Rno) < 0 Then CSR(CI, Rno) = 0
                            CSS(CI, Rno) = CSR(CI, Rno)
                        Else
                            CSR(CI, Rno) -= Incr * Units
                            If CSR(CI, Rno) < 0 Then CSR(CI, Rno) = 0
                        End If
                    Case 2
                        CSS(CI, Rno) -= Incr * Units
                        If CSS(CI, Rno) < 0 Then CSS(CI, Rno) = 0
                    Case 4
                        CSI(CI, Rno) -= Incr * Units
                End Select
            Case "Weir"
                Select Case i
                    Case 2
                        WSEL(WI, Rno) -= Incr
                    Case 3
                        If ShapeCombo.SelectedItem = "V-notch" Then
                            WSL(WI, Rno) -= 1.0
                            ' The notch angle stays at 1 degree or more, which keeps the tangent
                            ' above zero.
                            If WSL(WI, Rno) < 1 Then WSL(WI, Rno) = 1
                            WSC(WI, Rno) = 2.54 * Math.Tan(WSL(WI, Rno) * 0.5 * Math.PI / 180)
                        Else
                            WSL(WI, Rno) -= Incr
                            If WSL(WI, Rno) < 0 Then WSL(WI, Rno) = 0
                        End If
                    Case 4
                        If ShapeCombo.SelectedItem = "Broad Crested" Then
                            WSEX(WI, Rno) -= Incr
                            If WSEX(WI, Rno) < 0 Then WSEX(WI, Rno) = 0
                        End If
                End Select
            Case "Perf"
                Select Case i
                    Case 1
                        If CSR(CI, Rno) = CSS(CI, Rno) Then
                            CSR(CI, Rno) -= Incr * Units
                            If CSR(CI, Rno) < 0 Then CSR(CI, Rno) = 0
                            CSS(CI, Rno) = CSR(CI, Rno)
                        Else
                            CSR(CI, Rno) -= Incr * Units
                            If CSR(CI, Rno) < 0 Then CSR(CI, Rno) = 0
                        End If
                    Case 2
                        CSS(CI, Rno) -= Incr * Units
                        If CSS(CI, Rno) < 0 Then CSS(CI, Rno) = 0
                    Case 3
                        CSN(CI, Rno) -= 1.0
                        ' At least one hole is kept.
                        If CSN(CI, Rno) < 1 Then CSN(CI, Rno) = 1
                    Case 4
                        CSI(CI, Rno) -= Incr
                    Case 5
                        RL(CI, Rno) -= Incr
                        If RL(CI, Rno) < 0 Then RL(CI, Rno) = 0
                End Select
        End Select
        If ButAuto.IsChecked Then
            ComputeDischarge()
            ComputeDrawDown()
            HydraulicGradeLineOn = False
            If ButAutoRoute.IsChecked Then
                If ShowStageTargets = True Then
                    HydraulicGradeLineOn = True
                    TrialRoute(EstStorInflow(Rno))
                Else
                    InflHyd = InflowHydcmb.SelectedIndex + 1
                    If InflHyd > 0 And InflHyd < MaxHyd Then
                        HydraulicGradeLineOn = True
                        TrialRoute(InflHyd)
                    End If
                End If
            End If
            SetupTrialTable()
            If OutletTableRadBut.IsChecked Then SetupOutletsOutputGrid()
            If OutletSchematicRadBut.IsChecked Then PlotNewSchematic()
            If OutletChartRadBut.IsChecked Then PlotStageDischarge()
            If OutletTrialRadBut.IsChecked Then PlotTrialHyd()
            If OutletDrainTimeRadBut.IsChecked Then PlotDrainTime()
        End If
        SetupOutletsInput()
        OutletsInputGrid.Focus()
        OutletsInputGrid.Select(i, 0)
    End Sub

    Private Sub ShowVolCheck_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ShowVolCheck.Click
        PlotTrialHyd()
    End Sub

    Private Sub TrialRoutGrid_Click(sender As Object, e As MouseButtonEventArgs) Handles TrialRoutGrid.Click
        ' The row header holds the return period. Val gives 0 for a non-numeric header.
        Dim RP As Int32 = Val(TrialRoutGrid.RowHeaders(TrialRoutGrid.Selection.TopRow, 0))
        IdfIndex = GetReturnPeriodIndex(RP)
        ' Only the trial hydrograph and schematic views depend on the selected return period, so
        ' only they are redrawn.
        If OutletTrialRadBut.IsChecked Then
            PlotTrialHyd()
        ElseIf OutletSchematicRadBut.IsChecked Then
            PlotNewSchematic()
        End If
    End Sub

    Private Sub EDApplyBut_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles EDApplyBut.Click
        FSpDescr(1, Rno) = EDGrid(0, 0)
        ' A blank description falls back to a default label, so a stored volume always has a name.
        If FSpDescr(1, Rno) = "" Then FSpDescr(1, Rno) = "WQv"
        EDGrid(0, 0) = FSpDescr(1, Rno)
        FSpVol(1, Rno) = Val(EDGrid(0, 1))
        ' Negative volumes are stored as 0. The grid gets the stored value back, so it shows what
        ' was kept.
        If FSpVol(1, Rno) < 0 Then FSpVol(1, Rno) = 0
        EDGrid(0, 1) = Format(FSpVol(1, Rno), "#.#")
        FSpDescr(2, Rno) = EDGrid(1, 0)
        If FSpDescr(2, Rno) = "" Then FSpDescr(2, Rno) = "CPv"
        EDGrid(1, 0) = FSpDescr(2, Rno)
        FSpVol(2, Rno) = Val(EDGrid(1, 1))
        If FSpVol(2, Rno) < 0 Then FSpVol(2, Rno) = 0
        EDGrid(1, 1) = Format(FSpVol(2, Rno), "#.#")
        ' Clears the grid selection so the edited cell does not stay highlighted.
        EDGrid.Select(-1, -1, False)
    End Sub

    Private Sub EDClearBut_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles EDClearBut.Click
        FSpVol(1, Rno) = 0
        FSpVol(2, Rno) = 0
        ' Clearing leaves both descriptions empty. The defaults are applied only by
        ' EDApplyBut_Click.
        FSpDescr(1, Rno) = ""
        FSpDescr(2, Rno) = ""
        EDGrid(0, 0) = ""
        EDGrid(0, 1) = ""
        EDGrid(1, 0) = ""
        EDGrid(1, 1) = ""
        ' The grid is rebuilt after its cells are emptied so it reflects the cleared arrays.
        SetupEDGrid()
        EDGrid.Select(-1, -1, False)
    End Sub

    Private Sub OutletDrainTimeRadBut_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles OutletDrainTimeRadBut.Checked
        ' Tab 5 holds the drain time chart. Of the chart options, only the extended detention
        ' lines checkbox applies to it.
        OutletsTab.SelectedIndex = 5
        SchematicXLabel.Visibility = Windows.Visibility.Collapsed
        SchematicYLabel.Visibility = Windows.Visibility.Collapsed
        AllStrucCheck.Visibility = Windows.Visibility.Collapsed
        TotalQCheck.Visibility = Windows.Visibility.Collapsed
        StructHGCheck.Visibility = Windows.Visibility.Collapsed
        EDLinesCheck.Visibility = Windows.Visibility.Visible
        TargetQCheck.Visibility = Windows.Visibility.Collapsed
        ShowVolCheck.Visibility = Windows.Visibility.Collapsed
        PlotDrainTime()
    End Sub

End Class
