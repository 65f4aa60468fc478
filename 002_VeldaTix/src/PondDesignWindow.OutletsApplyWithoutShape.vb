' Reads the outlet input grid for the outlet kind named in OutletType, validates it, and stores
' the values in arrays indexed by an outlet slot (CI for culvert-style outlets, WI for weirs and
' risers) and the pond Rno. It then rebuilds the stage-discharge table with ComputeDischarge,
' warns if discharge is nonzero at stage 0 or fails to rise, recomputes drawdown, and optionally
' runs a trial route. Finally it redraws whichever output view is selected, resets the outlet
' toggle buttons and rebuilds the input grid. A validation failure shows a message, selects the
' offending grid row, restores the cursor and returns before any recomputation. Fields stored
' before the failing check keep their new values.
Imports System.Windows
Imports System.Windows.Input
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports System.Windows.Markup
Imports System.Resources
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Each input is read from column 0 of OutletsInputGrid, and the row number used for a field
    ''' depends on the outlet kind. Rows that follow an optional field shift down, as in the
    ''' broad-crested weir case.
    ''' </summary>
    Private Sub OutletsApplyBut_Click(sender As Object, e As RoutedEventArgs) Handles OutletsApplyBut.Click
        Try
            ' The Finally block is empty, so every early Exit Sub and the Catch must reset the
            ' cursor themselves.
            Mouse.OverrideCursor = Cursors.Wait
            Select Case OutletType
                Case "Culvert"
                    ' Culverts always occupy slot 1. Orifices keep whatever CI is already set,
                    ' while perforated risers use slot MaxOutlets.
                    CI = 1

                    CSR(CI, Rno) = Val(OutletsInputGrid(1, 0))
                    CSS(CI, Rno) = Val(OutletsInputGrid(2, 0))
                    CSN(CI, Rno) = Val(OutletsInputGrid(3, 0))
                    CSI(CI, Rno) = Val(OutletsInputGrid(4, 0))
                    CSRP(CI, Rno) = Val(OutletsInputGrid(5, 0))
                    ' The CSRP value is clamped to the band between CSI and CSI plus CSR in feet.
                    ' At or below CSI it becomes 0. For example, with CSI 100.0, CSR 24 and
                    ' InchesPerFt 12, an entry of 103 is cut to 102.0.
                    If CSRP(CI, Rno) <= CSI(CI, Rno) Then
                        CSRP(CI, Rno) = 0.0!
                    ElseIf CSRP(CI, Rno) > CSI(CI, Rno) + (CSR(CI, Rno) / InchesPerFt) Then
                        CSRP(CI, Rno) = CSI(CI, Rno) + (CSR(CI, Rno) / InchesPerFt)
                    End If
                    CSC(CI, Rno) = Val(OutletsInputGrid(6, 0))
                    ' For culverts, a coefficient at or below zero falls back to the default. The
                    ' orifice and perf branches replace only an exact 0.
                    If CSC(CI, Rno) <= 0.0! Then CSC(CI, Rno) = DefaultOrificeCoeff
                    ' The length is tested on the raw grid value, so a rejected entry never
                    ' reaches RL, although CSR through CSC are already stored.
                    If Val(OutletsInputGrid(7, 0)) <= 0 Then
                        MessageBox.Show("Culvert length must be >0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        OutletsInputGrid.Focus()
                        OutletsInputGrid.Select(7, 0)
                        Mouse.OverrideCursor = Nothing
                        Exit Sub
                    End If
                    RL(CI, Rno) = Val(OutletsInputGrid(7, 0))
                    SINV(CI, Rno) = Val(OutletsInputGrid(8, 0))
                    NV(CI, Rno) = Val(OutletsInputGrid(9, 0))
                    If NV(CI, Rno) <= 0 Then NV(CI, Rno) = DefaultnValue
                    ActiveCulv(CI, Rno) = OutletsInputGrid(10, 0)
                    ' CSM is forced False for culverts, whereas the orifice and perf branches read
                    ' it from the grid.
                    CSM(CI, Rno) = False
                    CulvType(CI, Rno) = "Culvert"
                ' CI is not assigned here, so the orifice is written to the slot chosen before
                ' this click.
                Case "Orifice"

                    CSR(CI, Rno) = Val(OutletsInputGrid(1, 0))
                    CSS(CI, Rno) = Val(OutletsInputGrid(2, 0))
                    CSN(CI, Rno) = Val(OutletsInputGrid(3, 0))
                    CSI(CI, Rno) = Val(OutletsInputGrid(4, 0))
                    ' RL, SINV and NV are zeroed because the orifice rows of the grid carry no
                    ' such fields.
                    RL(CI, Rno) = 0.0
                    SINV(CI, Rno) = 0.0
                    NV(CI, Rno) = 0.0
                    CSC(CI, Rno) = Val(OutletsInputGrid(5, 0))
                    If CSC(CI, Rno) = 0.0 Then CSC(CI, Rno) = DefaultOrificeCoeff
                    CSM(CI, Rno) = OutletsInputGrid(6, 0)
                    ActiveCulv(CI, Rno) = OutletsInputGrid(7, 0)
                    CulvType(CI, Rno) = "Orifice"
                    Dim s As String
                    ' Builds the menu label prefix. For example, a CSR of 4.5 gives "4.5-"
                    ' followed by UnitIn and a space, so the header reads like "4.5-in Orifice". A
                    ' CSR of zero or less leaves just "Orifice".
                    If CSR(CI, Rno) > 0 Then
                        s = Format(CSR(CI, Rno), "0.#") & "-" & UnitIn & " "
                    Else
                        s = ""
                    End If
                    ' Only slots 2 to 4 have a menu item whose header is refreshed. Any other CI
                    ' changes no header.
                    Select Case CI
                        Case 2
                            MenuOrif1.Header = s & CulvType(CI, Rno)
                        Case 3
                            MenuOrif2.Header = s & CulvType(CI, Rno)
                        Case 4
                            MenuOrif3.Header = s & CulvType(CI, Rno)
                    End Select

                Case "Riser"
                    ' Risers always occupy weir slot 1.
                    WI = 1

                    RiserShape(Rno) = ShapeCombo.SelectedItem
                    ' Circular and Box risers share one layout: row 2 is the crest, row 3 is WSL,
                    ' row 4 is the coefficient and row 6 is the active flag. Row 5 is not read in
                    ' this branch.
                    Select Case RiserShape(Rno)
                        Case "Circular", "Box"
                            WSEL(WI, Rno) = Val(OutletsInputGrid(2, 0))
                            ' The crest must lie strictly above Ele(0, Rno), so a crest equal to
                            ' that elevation is rejected here. The plain weir check further down
                            ' accepts equality.
                            If WSEL(WI, Rno) <= Ele(0, Rno) Then
                                MessageBox.Show("Riser crest elevation is below the pond bottom", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(2, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            End If
                            WSL(WI, Rno) = Val(OutletsInputGrid(3, 0))
                            WSC(WI, Rno) = Val(OutletsInputGrid(4, 0))
                            If WSC(WI, Rno) = 0 Then WSC(WI, Rno) = DefaultWeirCoeff
                            WSM(WI, Rno) = True
                            ActiveWeir(WI, Rno) = OutletsInputGrid(6, 0)
                            WType(WI, Rno) = "Riser"
                        ' A sloped riser needs a lower crest above the bottom, an upper crest no
                        ' lower than it, a positive width and length, and a net open area factor
                        ' in (0, 1].
                        Case "Sloped"

                            WSEL(WI, Rno) = Val(OutletsInputGrid(2, 0))
                            If WSEL(WI, Rno) <= Ele(0, Rno) Then
                                MessageBox.Show("Lower crest elevation is below the pond bottom", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(2, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            End If
                            WSELUp(WI, Rno) = Val(OutletsInputGrid(3, 0))
                            If WSELUp(WI, Rno) < WSEL(WI, Rno) Then
                                MessageBox.Show("Upper crest elevation is below the lower crest elevation", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(3, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            End If
                            WSL(WI, Rno) = Val(OutletsInputGrid(4, 0))
                            If WSL(WI, Rno) <= 0 Then
                                MessageBox.Show("Sloped Riser Width must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(4, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            End If

                            WSEX(WI, Rno) = Val(OutletsInputGrid(5, 0))
                            If WSEX(WI, Rno) <= 0 Then
                                MessageBox.Show("Sloped Riser Length must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(5, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            End If
                            WSC(WI, Rno) = Val(OutletsInputGrid(6, 0))
                            ' For the sloped riser, a zero coefficient falls back to
                            ' DefaultOrificeCoeff rather than DefaultWeirCoeff.
                            If WSC(WI, Rno) = 0.0 Then WSC(WI, Rno) = DefaultOrificeCoeff
                            WSClog(WI, Rno) = Val(OutletsInputGrid(7, 0))
                            ' An out-of-range factor is replaced by 0.7 in both the array and the
                            ' grid cell, but the method still returns, so the user must press
                            ' Apply again to accept it.
                            If WSClog(WI, Rno) <= 0.0! Or WSClog(WI, Rno) > 1.0! Then
                                MessageBox.Show("Net Open Area factor must be > 0 and <= 1.0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                WSClog(WI, Rno) = 0.7
                                OutletsInputGrid(7, 0) = Format(WSClog(WI, Rno), "0.0#")
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(7, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            End If
                            WSM(WI, Rno) = True
                            ActiveWeir(WI, Rno) = OutletsInputGrid(8, 0)
                            WType(WI, Rno) = "Riser"
                    End Select
                Case "Weir"
                    ' WI is not assigned here, so the weir is written to the slot chosen before
                    ' this click, and its type comes from ShapeCombo.
                    WType(WI, Rno) = ShapeCombo.SelectedItem
                    If WType(WI, Rno) = "Compound" Then
                        ' A compound weir packs two numbers per cell. Row 3 holds "WSL,WSEX" and
                        ' row 2 holds "lower,upper" crest, so "101.5,102.5" gives WSEL 101.5 and
                        ' WSELUp 102.5. A cell without a comma makes newarr(1) raise an exception,
                        ' which ends in the Catch.
                        Dim newarr() As String = OutletsInputGrid(3, 0).Split(",")
                        WSL(WI, Rno) = Val(newarr(0))
                        WSEX(WI, Rno) = Val(newarr(1))
                        newarr = OutletsInputGrid(2, 0).Split(",")
                        WSEL(WI, Rno) = Val(newarr(0))
                        WSELUp(WI, Rno) = Val(newarr(1))

                        If WSEL(WI, Rno) < Ele(0, Rno) Then
                            MessageBox.Show("Lower weir crest elevation is below the pond bottom", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            OutletsInputGrid.Focus()
                            OutletsInputGrid.Select(2, 0)
                            Mouse.OverrideCursor = Nothing
                            Exit Sub
                        ElseIf WSELUp(WI, Rno) <= WSEL(WI, Rno) Then
                            MessageBox.Show("Upper weir crest elevation must be above the Lower weir crest", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            OutletsInputGrid.Focus()
                            OutletsInputGrid.Select(2, 0)
                            Mouse.OverrideCursor = Nothing
                            Exit Sub
                        End If
                    Else
                        WSEL(WI, Rno) = Val(OutletsInputGrid(2, 0))
                        If WSEL(WI, Rno) < Ele(0, Rno) Then
                            MessageBox.Show("Weir crest elevation is below the pond bottom", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            OutletsInputGrid.Focus()
                            OutletsInputGrid.Select(2, 0)
                            Mouse.OverrideCursor = Nothing
                            Exit Sub
                        End If
                        WSL(WI, Rno) = Val(OutletsInputGrid(3, 0))
                        If WType(WI, Rno) = "Broad Crested" Then
                            WSEX(WI, Rno) = Val(OutletsInputGrid(4, 0))
                            ' The apron length is kept only within 0 to 10 × SIFeetFactor;
                            ' anything outside that range is stored as 0. For example, with
                            ' SIFeetFactor 1, an entry of 12 becomes 0.
                            If WSEX(WI, Rno) < 0 Or WSEX(WI, Rno) > 10.0# * SIFeetFactor Then WSEX(WI, Rno) = 0.0 'must be ft or m
                        Else
                            WSEX(WI, Rno) = 0.0 'no apron for v-notch
                        End If
                    End If
                    'now get rest of fields
                    If WType(WI, Rno) = "Broad Crested" Then
                        WSC(WI, Rno) = Val(OutletsInputGrid(5, 0))
                        WSM(WI, Rno) = OutletsInputGrid(6, 0)
                        ActiveWeir(WI, Rno) = OutletsInputGrid(7, 0)
                    Else
                        WSC(WI, Rno) = Val(OutletsInputGrid(4, 0))
                        WSM(WI, Rno) = OutletsInputGrid(5, 0)
                        ActiveWeir(WI, Rno) = OutletsInputGrid(6, 0)
                    End If

                    ' A zero coefficient takes the weir default. For V-notch weirs the next line
                    ' then overwrites any entered value.
                    If WSC(WI, Rno) = 0 Then WSC(WI, Rno) = DefaultWeirCoeff
                    ' For a V-notch, WSL is treated as an angle in degrees, and the coefficient
                    ' becomes 2.54 × tan(angle ÷ 2). For example, 90 gives tan 45° = 1 and
                    ' therefore 2.54.
                    If WType(WI, Rno) = "V-notch" Then WSC(WI, Rno) = 2.54 * Math.Tan(WSL(WI, Rno) * 0.5 * Math.PI / 180.0#)
                    ' Only weir slots 2 to 4 have menu items. Slot 1, used by the riser, is never
                    ' relabelled here.
                    Select Case WI
                        Case 2
                            MenuWeir1.Header = WType(2, Rno)
                        Case 3
                            MenuWeir2.Header = WType(3, Rno)
                        Case 4
                            MenuWeir3.Header = WType(4, Rno)
                    End Select

                Case "Perf"
                    CI = MaxOutlets
                    CSR(CI, Rno) = Val(OutletsInputGrid(1, 0))
                    CSS(CI, Rno) = Val(OutletsInputGrid(2, 0))
                    CSN(CI, Rno) = Val(OutletsInputGrid(3, 0))
                    CSI(CI, Rno) = Val(OutletsInputGrid(4, 0))
                    RL(CI, Rno) = Val(OutletsInputGrid(5, 0))
                    ' The riser top, CSI + RL, may equal the pond top but not exceed it. For
                    ' example, CSI 100 and RL 5 against a top of 104 is rejected, and row 5 is
                    ' selected.
                    If CSI(CI, Rno) + RL(CI, Rno) > CurrentTopOfPond(Rno) Then
                        MessageBox.Show("Perforated riser top cannot exceed top of pond at " & Format(CurrentTopOfPond(Rno), UnitFormat) & " " & UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        OutletsInputGrid.Focus()
                        OutletsInputGrid.Select(5, 0)
                        Mouse.OverrideCursor = Nothing
                        Exit Sub
                    End If
                    SINV(CI, Rno) = 0.0
                    NV(CI, Rno) = 0.0
                    CSC(CI, Rno) = Val(OutletsInputGrid(6, 0))
                    If CSC(CI, Rno) = 0.0 Then CSC(CI, Rno) = DefaultOrificeCoeff
                    CSM(CI, Rno) = OutletsInputGrid(7, 0)
                    ActiveCulv(CI, Rno) = OutletsInputGrid(8, 0)
                    CulvType(CI, Rno) = "Perf"

                Case "Exfil"
                    ExfilRate(Rno) = Val(OutletsInputGrid(1, 0))
                    ExtractExfilOutflow(Rno) = OutletsInputGrid(2, 0)
                    ' A negative exfiltration rate forces the extraction flag off, whatever the
                    ' grid says.
                    If ExfilRate(Rno) < 0 Then
                        ExtractExfilOutflow(Rno) = False
                    End If
                    OutletsInputGrid.Select(1, 0)
                Case "User"
                    ' User discharges are stored at every tenth KnownQ index. Grid rows 1, 2 and 3
                    ' land at X = 0, 10 and 20, because X starts at -10 and is incremented before
                    ' each store.
                    X = -10

                    For Y = 1 To OutletsInputGrid.Rows.Count - 1
                        X += 10
                        KnownQ(X, Rno) = OutletsInputGrid(Y, 0)
                    Next

                Case "Tailwater"
                    ' Tailwater comes from the combo selection, not from the grid, and Val turns a
                    ' non-numeric item into 0.
                    Tail(Rno) = Val(ShapeCombo.SelectedItem)
            End Select

            'do the rest for all outlets
            ComputeDischarge()
            ' Dis(0, Rno) is the discharge at the first stage point. A positive value there is
            ' only a warning, and processing continues.
            If Dis(0, Rno) > 0 Then
                MessageBox.Show("You have discharge at stage 0. You may continue, however inaccurate results may occur in the routing process." & vbCr &
                    "Check invert elevations.", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If

            For X = 1 To PondPts
                ' A flat or falling step is flagged only when both neighbouring values are positive, so the
                ' zero range below the lowest outlet passes. At most one message is shown.
                If Dis(X - 1, Rno) > 0 And Dis(X, Rno) > 0 And Dis(X, Rno) - Dis(X - 1, Rno) <= 0.0 Then
                    Msg = "Discharge values should increase with stage. You may experience errors during routing calculations."
                    MessageBox.Show(Msg, "Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
                    Exit For
                End If
            Next
            ' ComputeDrawDown is called only after ComputeDischarge has rebuilt Dis for this pond.
            ComputeDrawDown()
            ' Drag and resize state is cleared, and HydraulicGradeLineOn stays False unless a
            ' trial route actually runs below.
            IsDragging = False
            Resize = False
            HydraulicGradeLineOn = False
            ' With auto-route on, stage targets route the EstStorInflow(Rno) hydrograph. Otherwise
            ' the combo index plus one is used, so an empty selection (-1) gives 0 and skips
            ' routing, and only indices 1 to MaxHyd − 1 are routed.
            If ButAutoRoute.IsChecked Then
                If ShowStageTargets Then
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
            ' The trial table is always rebuilt, but each output view is redrawn only when its
            ' radio button is checked.
            SetupTrialTable()
            If OutletTableRadBut.IsChecked Then SetupOutletsOutputGrid()
            If OutletSchematicRadBut.IsChecked Then PlotNewSchematic()
            If OutletChartRadBut.IsChecked Then PlotStageDischarge()
            If OutletTrialRadBut.IsChecked Then PlotTrialHyd()
            If OutletDrainTimeRadBut.IsChecked Then PlotDrainTime()
            ' All five outlet toggle buttons are cleared before HighlightOutletsButs recomputes
            ' their appearance.
            OutletsCulvBut.IsChecked = False
            OutletsRiserBut.IsChecked = False
            OutletsExfilBut.IsChecked = False
            OutletsPerfBut.IsChecked = False
            OutletsUserBut.IsChecked = False

            HighlightOutletsButs()
            ' The project is marked as needing a save, and the input grid is rebuilt from the
            ' stored arrays, so the user sees the values as defaulted or clamped above.
            INeedSaved.ProjectFile = True
            SetupOutletsInput()
            OutletsInputGrid.Select(-1, -1, False)
            Mouse.OverrideCursor = Nothing
        Catch
            MessageBox.Show("An error ocurred during calculations. Please check your inputs", "Calculation Error", MessageBoxButton.OK)
            Mouse.OverrideCursor = Nothing
        Finally
        End Try
    End Sub


End Class
