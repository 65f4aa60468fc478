' Handles the Apply button for the pond outlet editor. It validates the values typed into
' OutletsInputGrid for the outlet kind in OutletType and copies them into the shared per-outlet
' arrays indexed by slot and Rno. It then recomputes the stage-discharge relation, warns about
' suspicious discharge values, and optionally re-runs trial routing. Finally it refreshes the
' trial table, the output grid, whichever plot is selected and the input grid. Every path,
' including each validation failure and the Catch, clears the wait cursor before leaving.
Imports System.Windows
Imports System.Windows.Input
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports Microsoft.Win32
Imports System.Deployment.Application
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Each outlet kind reads its values from row N, column 0 of OutletsInputGrid, and the row
    ''' layout differs by kind. Validation failures show a message, focus the offending cell and
    ''' exit without recomputing. Fields assigned before the failing check keep their new values.
    ''' </summary>
    Private Sub OutletsApplyBut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles OutletsApplyBut.Click

        Try

            ' Set here and cleared on every exit path by hand, because the Finally block is empty.
            Mouse.OverrideCursor = Cursors.Wait

            Select Case OutletType
                Case "Culvert"
                    ' Culverts always use outlet slot 1.
                    CI = 1
                    ' Shape index 0 forces span equal to rise, so the row 3 span value is ignored
                    ' for that shape.
                    CulvShape(CI, Rno) = cmbCulvShape.SelectedIndex
                    CSR(CI, Rno) = Val(OutletsInputGrid.Item(2, 0))
                    If CulvShape(CI, Rno) = 0 Then
                        CSS(CI, Rno) = CSR(CI, Rno)
                    Else
                        CSS(CI, Rno) = Val(OutletsInputGrid.Item(3, 0))
                    End If
                    CSN(CI, Rno) = Val(OutletsInputGrid.Item(4, 0))
                    CSI(CI, Rno) = Val(OutletsInputGrid.Item(5, 0))
                    CSC(CI, Rno) = Val(OutletsInputGrid.Item(6, 0))
                    ' A zero or negative coefficient falls back to the default.
                    If CSC(CI, Rno) <= 0.0# Then CSC(CI, Rno) = DefaultOrificeCoeff
                    ' The length is checked before it is stored, so on failure RL keeps its
                    ' previous value.
                    If Val(OutletsInputGrid.Item(7, 0)) <= 0.0# Then
                        MessageBox.Show("Culvert length must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        OutletsInputGrid.Focus()
                        OutletsInputGrid.Select(7, 0)
                        Mouse.OverrideCursor = Nothing
                        Exit Sub
                    Else
                        RL(CI, Rno) = Val(OutletsInputGrid.Item(7, 0))
                    End If
                    SINV(CI, Rno) = Val(OutletsInputGrid.Item(8, 0))
                    NV(CI, Rno) = Val(OutletsInputGrid.Item(9, 0))
                    If NV(CI, Rno) <= 0.0# Then NV(CI, Rno) = DefaultnValue
                    CSRPType(CI, Rno) = OutletTypeCombo.SelectedIndex
                    ' The plate type comes from the combo index: 0 leaves CSRP and CSRPDia
                    ' untouched, 1 is an orifice plate and 2 is a restrictor plate.
                    Select Case CSRPType(CI, Rno)
                        Case 0 ' none
                        Case 1 ' orifice plate
                            CSRP(CI, Rno) = Val(OutletsInputGrid.Item(11, 0))
                            ' The orifice plate must sit strictly above the invert. A plate above
                            ' the crown is clamped to the crown, invert plus rise converted to
                            ' feet.
                            If CSRP(CI, Rno) <= CSI(CI, Rno) Then
                                MessageBox.Show("Plate elevation must be > " & Format(CSI(CI, Rno), UnitFormat), "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(11, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            ElseIf CSRP(CI, Rno) > CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt Then
                                CSRP(CI, Rno) = CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt
                            End If

                        Case 2 ' restrictor plate
                            CSRP(CI, Rno) = Val(OutletsInputGrid.Item(11, 0))
                            ' Unlike the orifice plate, a restrictor plate below the invert is
                            ' silently raised to the invert instead of rejected.
                            If CSRP(CI, Rno) < CSI(CI, Rno) Then CSRP(CI, Rno) = CSI(CI, Rno)
                            If Val(OutletsInputGrid.Item(12, 0)) <= 0.0# Then
                                MessageBox.Show("Restrictor Orifice Diameter must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(12, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            ElseIf Val(OutletsInputGrid.Item(12, 0)) >= CSR(CI, Rno) Then
                                MessageBox.Show("Restrictor Orifice Diameter must be < Culvert Rise", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(12, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            Else
                                CSRPDia(CI, Rno) = Val(OutletsInputGrid.Item(12, 0))
                                ' make sure restictor plate not above outfall
                                If CSRP(CI, Rno) + CSRPDia(CI, Rno) / InchesPerFt > CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt Then
                                    ' Example with InchesPerFt at 12: invert 100.0, rise 24,
                                    ' diameter 6, plate 101.8. Then 101.8 + 0.5 = 102.3 exceeds
                                    ' 102.0, so the plate becomes 102.0 - 0.5 = 101.5 and the
                                    ' opening fits under the crown.
                                    CSRP(CI, Rno) = CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt - CSRPDia(CI, Rno) / InchesPerFt  ' set plate to invert
                                End If
                            End If

                    End Select
                    ' Grid cells are assigned without Val here, relying on implicit conversion of
                    ' the cell value.
                    ActiveCulv(CI, Rno) = OutletsInputGrid.Item(13, 0)
                    CSM(CI, Rno) = False
                    CulvType(CI, Rno) = "Culvert"

                ' This branch does not set CI, so it writes into whatever slot CI already holds.
                Case "Orifice"
                    CulvShape(CI, Rno) = cmbCulvShape.SelectedIndex
                    CSR(CI, Rno) = Val(OutletsInputGrid.Item(2, 0))
                    If CulvShape(CI, Rno) = 0 Then
                        CSS(CI, Rno) = CSR(CI, Rno)
                    Else
                        CSS(CI, Rno) = Val(OutletsInputGrid.Item(3, 0))
                    End If
                    CSN(CI, Rno) = Val(OutletsInputGrid.Item(4, 0))
                    CSI(CI, Rno) = Val(OutletsInputGrid.Item(5, 0))
                    ' Length, slope invert and n are zeroed for orifices. Only an exactly zero
                    ' coefficient is defaulted here, not a negative one.
                    RL(CI, Rno) = 0.0#
                    SINV(CI, Rno) = 0.0#
                    NV(CI, Rno) = 0.0#
                    CSC(CI, Rno) = Val(OutletsInputGrid.Item(6, 0))
                    If CSC(CI, Rno) = 0.0# Then CSC(CI, Rno) = DefaultOrificeCoeff
                    CSM(CI, Rno) = OutletsInputGrid.Item(7, 0)
                    ActiveCulv(CI, Rno) = OutletsInputGrid.Item(8, 0)
                    CulvType(CI, Rno) = "Orifice"
                    Dim OD As String
                    ' Builds a menu label prefix from the rise, for example a rise of 18 gives
                    ' "18-" followed by UnitIn, and 4.5 gives "4.5-". A zero rise gives no prefix.
                    If CSR(CI, Rno) > 0.0# Then
                        OD = Format(CSR(CI, Rno), "0.#") & "-" & UnitIn & " "
                    Else
                        OD = ""
                    End If

                    ' Only slots 2, 3 and 4 have menu items, so other CI values leave the menus
                    ' unchanged.
                    Select Case CI
                        Case 2
                            MenuOrif1.Header = OD & CulvType(CI, Rno)
                        Case 3
                            MenuOrif2.Header = OD & CulvType(CI, Rno)
                        Case 4
                            MenuOrif3.Header = OD & CulvType(CI, Rno)
                    End Select

                Case "Riser"
                    ' Risers always use weir slot 1.
                    WI = 1
                    ' Circular and Box share the same rows. Sloped risers use a longer layout with
                    ' upper crest, width, length and net open area.
                    RiserShape(Rno) = OutletTypeCombo.SelectedItem
                    Select Case RiserShape(Rno)
                        Case "Circular", "Box"
                            WSEL(WI, Rno) = Val(OutletsInputGrid.Item(2, 0))
                            ' The crest must be strictly above the pond bottom Ele(0, Rno), and
                            ' equality is rejected.
                            If WSEL(WI, Rno) <= Ele(0, Rno) Then
                                MessageBox.Show("Riser crest elevation is below the pond bottom", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(2, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            Else
                                WSL(WI, Rno) = Val(OutletsInputGrid.Item(3, 0))
                            End If
                            WSC(WI, Rno) = Val(OutletsInputGrid.Item(4, 0))
                            If WSC(WI, Rno) = 0.0# Then WSC(WI, Rno) = DefaultWeirCoeff
                            ' WSM is forced True for risers rather than read from the grid.
                            WSM(WI, Rno) = True
                            ActiveWeir(WI, Rno) = OutletsInputGrid.Item(6, 0)
                            WType(WI, Rno) = "Riser"

                        Case "Sloped"
                            WSEL(WI, Rno) = Val(OutletsInputGrid.Item(2, 0))
                            If WSEL(WI, Rno) <= Ele(0, Rno) Then
                                MessageBox.Show("Lower crest elevation is below the pond bottom", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(2, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub

                            End If
                            WSELUp(WI, Rno) = Val(OutletsInputGrid.Item(3, 0))
                            ' An upper crest equal to the lower crest is allowed here, unlike
                            ' compound weirs.
                            If WSELUp(WI, Rno) < WSEL(WI, Rno) Then
                                MessageBox.Show("Upper crest elevation is below the lower crest elevation", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(3, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            Else
                                WSL(WI, Rno) = Val(OutletsInputGrid.Item(4, 0))
                                If WSL(WI, Rno) <= 0.0# Then
                                    MessageBox.Show("Sloped Riser Width must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                    OutletsInputGrid.Focus()
                                    OutletsInputGrid.Select(4, 0)
                                    Mouse.OverrideCursor = Nothing
                                    Exit Sub
                                End If
                            End If
                            WSEX(WI, Rno) = Val(OutletsInputGrid.Item(5, 0))
                            If WSEX(WI, Rno) <= 0.0# Then
                                MessageBox.Show("Sloped Riser Length must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(5, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            End If
                            WSC(WI, Rno) = Val(OutletsInputGrid.Item(6, 0))
                            ' A zero coefficient falls back to DefaultOrificeCoeff here, while
                            ' circular and box risers use DefaultWeirCoeff.
                            If WSC(WI, Rno) = 0.0# Then WSC(WI, Rno) = DefaultOrificeCoeff
                            WSClog(WI, Rno) = Val(OutletsInputGrid.Item(7, 0))
                            ' The factor must lie in (0, 1].
                            If WSClog(WI, Rno) <= 0.0# Or WSClog(WI, Rno) > 1.0# Then
                                MessageBox.Show("Net Open Area factor must be > 0 and <= 1.0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                ' On a bad factor, 0.7 is written both to WSClog and back into the
                                ' grid. The handler still exits, so Apply must be pressed again to
                                ' use it.
                                WSClog(WI, Rno) = 0.7
                                OutletsInputGrid.Item(7, 0) = Format(WSClog(WI, Rno), "0.0#")
                                OutletsInputGrid.Focus()
                                OutletsInputGrid.Select(7, 0)
                                Mouse.OverrideCursor = Nothing
                                Exit Sub
                            End If
                            WSM(WI, Rno) = True
                            ActiveWeir(WI, Rno) = OutletsInputGrid.Item(8, 0)
                            WType(WI, Rno) = "Riser"
                    End Select

                Case "Weir"

                    ' This branch does not set WI. The weir type string from the combo selects the
                    ' row layout below.
                    WType(WI, Rno) = OutletTypeCombo.SelectedItem
                    If WType(WI, Rno) = "Compound" Then
                        WSEL(WI, Rno) = Val(OutletsInputGrid.Item(2, 0))
                        WSEX(WI, Rno) = Val(OutletsInputGrid.Item(3, 0))
                        WSELUp(WI, Rno) = Val(OutletsInputGrid.Item(4, 0))
                        WSL(WI, Rno) = Val(OutletsInputGrid.Item(5, 0))
                        ' Weirs allow a crest exactly at the pond bottom (strict <), unlike
                        ' risers.
                        If WSEL(WI, Rno) < Ele(0, Rno) Then
                            MessageBox.Show("Lower weir crest elevation is below the pond bottom", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            OutletsInputGrid.Focus()
                            OutletsInputGrid.Select(2, 0)
                            Mouse.OverrideCursor = Nothing
                            Exit Sub
                        ElseIf WSELUp(WI, Rno) <= WSEL(WI, Rno) Then
                            MessageBox.Show("Upper weir crest elevation must be above the Lower weir crest", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            OutletsInputGrid.Focus()
                            OutletsInputGrid.Select(4, 0)
                            Mouse.OverrideCursor = Nothing
                            Exit Sub
                        End If
                    Else
                        WSEL(WI, Rno) = Val(OutletsInputGrid.Item(2, 0))
                        If WSEL(WI, Rno) < Ele(0, Rno) Then
                            MessageBox.Show("Weir crest elevation is below the pond bottom", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            OutletsInputGrid.Focus()
                            OutletsInputGrid.Select(2, 0)
                            Mouse.OverrideCursor = Nothing
                            Exit Sub
                        Else
                            WSL(WI, Rno) = Val(OutletsInputGrid.Item(3, 0))
                        End If
                        If WType(WI, Rno) = "Broad Crested" Then
                            WSEX(WI, Rno) = Val(OutletsInputGrid.Item(4, 0))
                            ' A broad-crested breadth outside 0 to 10 * SIFeetFactor is reset to 0
                            ' without a message.
                            If WSEX(WI, Rno) < 0.0# Or WSEX(WI, Rno) > 10 * SIFeetFactor Then WSEX(WI, Rno) = 0.0#
                        Else
                            WSEX(WI, Rno) = 0.0#
                        End If
                    End If
                    ' The coefficient, WSM and ActiveWeir rows are 5–7 for broad crested, 6–8 for
                    ' compound and 4–6 for other types.
                    If WType(WI, Rno) = "Broad Crested" Then
                        WSC(WI, Rno) = Val(OutletsInputGrid.Item(5, 0))
                        WSM(WI, Rno) = OutletsInputGrid.Item(6, 0)
                        ActiveWeir(WI, Rno) = OutletsInputGrid.Item(7, 0)
                    ElseIf WType(WI, Rno) = "Compound" Then
                        WSC(WI, Rno) = Val(OutletsInputGrid.Item(6, 0))
                        WSM(WI, Rno) = OutletsInputGrid.Item(7, 0)
                        ActiveWeir(WI, Rno) = OutletsInputGrid.Item(8, 0)
                    Else
                        WSC(WI, Rno) = Val(OutletsInputGrid.Item(4, 0))
                        WSM(WI, Rno) = OutletsInputGrid.Item(5, 0)
                        ActiveWeir(WI, Rno) = OutletsInputGrid.Item(6, 0)
                    End If
                    If WSC(WI, Rno) = 0.0# Then WSC(WI, Rno) = DefaultWeirCoeff
                    ' For V-notch weirs WSL holds the notch angle in degrees, and the computed
                    ' value replaces any entered or default coefficient. For example, 90° gives
                    ' 2.54 * tan(45°) = 2.54, and 60° gives 2.54 * tan(30°) ≈ 1.467.
                    If WType(WI, Rno) = "V-notch" Then
                        ' V = C * tan(notch angle/2) * (h1^2.5)
                        WSC(WI, Rno) = 2.54 * Math.Tan(WSL(WI, Rno) * 0.5 * Math.PI / 180.0#)
                    End If

                    ' Menu labels exist only for weir slots 2 to 4.
                    Select Case WI
                        Case 2
                            MenuWeir1.Header = WType(2, Rno)
                        Case 3
                            MenuWeir2.Header = WType(3, Rno)
                        Case 4
                            MenuWeir3.Header = WType(4, Rno)
                    End Select

                    ' now add new Perf outlet

                Case "Perf"
                    ' Perforated risers always occupy the last outlet slot, MaxOutlets. Their
                    ' layout starts at row 1 and they are always circular with span equal to rise.
                    CI = MaxOutlets
                    CulvShape(CI, Rno) = 0
                    CSR(CI, Rno) = Val(OutletsInputGrid.Item(1, 0))
                    CSS(CI, Rno) = CSR(CI, Rno)
                    CSN(CI, Rno) = Val(OutletsInputGrid.Item(2, 0))
                    CSI(CI, Rno) = Val(OutletsInputGrid.Item(3, 0))
                    RL(CI, Rno) = Val(OutletsInputGrid.Item(4, 0))
                    ' The riser top is invert plus height. For example, invert 100.0 with height
                    ' 6.0 reaches 106.0 and is rejected if CurrentTopOfPond(Rno) is 105.0.
                    If CSI(CI, Rno) + RL(CI, Rno) > CurrentTopOfPond(Rno) Then
                        MessageBox.Show("Perforated riser top cannot exceed top of pond at " & Format(CurrentTopOfPond(Rno), UnitFormat) & " " & UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        OutletsInputGrid.Focus()
                        OutletsInputGrid.Select(4, 0)
                        Mouse.OverrideCursor = Nothing

                        Exit Sub
                    End If
                    SINV(CI, Rno) = 0.0#
                    NV(CI, Rno) = 0.0#
                    CSC(CI, Rno) = Val(OutletsInputGrid.Item(5, 0))
                    If CSC(CI, Rno) = 0.0# Then CSC(CI, Rno) = DefaultOrificeCoeff
                    CSM(CI, Rno) = OutletsInputGrid.Item(6, 0)
                    ActiveCulv(CI, Rno) = OutletsInputGrid.Item(7, 0)
                    CulvType(CI, Rno) = "Perf"

                Case "Exfil"
                    ExfilRate(Rno) = Val(OutletsInputGrid.Item(1, 0))
                    ExtractExfilOutflow(Rno) = OutletsInputGrid.Item(2, 0)
                    ' A negative exfiltration rate forces the extract flag off, whatever the grid
                    ' box says.
                    If ExfilRate(Rno) < 0.0# Then ExtractExfilOutflow(Rno) = False

                    OutletsInputGrid.Select(1, 0)

                Case "User"

                    ' Rows 1 onward are stored at KnownQ indices 0, 10, 20, and so on. Row Y lands
                    ' at index 10 * (Y - 1).
                    X = -10
                    For Y = 1 To OutletsInputGrid.Rows.Count - 1
                        X = X + 10
                        KnownQ(X, Rno) = OutletsInputGrid.Item(Y, 0)
                    Next Y

                Case "Tailwater"
                    ' The tailwater value is parsed with Val from the selected combo item. It is 0
                    ' if that item is not numeric.
                    Tail(Rno) = Val(OutletTypeCombo.SelectedItem)

            End Select

            'recompute discharge volume
            For I As Integer = 1 To Idf
                ' Clears the stored peak, storage and elevation at index 0 for each active entry 1
                ' to Idf, so stale routing results do not survive the outlet change.
                If ActiveP(I) Then
                    Qpk(0, I) = 0.0#
                    Mstor(0, I) = 0.0#
                    Mel(0, I) = 0.0#
                End If
            Next I

            ' Draw-down is computed from the zero-tailwater discharge before any tailwater pass.
            ' The checks below then read Dis as left by the last of these calls.
            Call ComputeDischarge(Rno, 0.0#)
            Call ComputeDrawDown(Rno)
            If Tail(Rno) > 0.0# Then Call ComputeDischarge(Rno, Tail(Rno))

            ' Test if discharge 0 is above other stages
            If Dis(0, Rno) > 0.0# Then
                ' This is only a warning, and processing continues.
                MessageBox.Show("You have discharge at stage 0. You may continue, however inaccurate results may occur in the routing process." & vbCr & "Check invert elevations.", "Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
            For X = 1 To PondPts
                ' This only catches a flat or falling step between two consecutive stages that both have
                ' flow. Exit For limits the warning to the first such step.
                If Dis(X - 1, Rno) > 0.0# And Dis(X, Rno) > 0.0# And (Dis(X, Rno) - Dis(X - 1, Rno)) <= 0.0# Then
                    Msg = "Discharge values should increase with stage. You may experience errors during routing calculations."
                    MessageBox.Show(Msg, "Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
                    Exit For
                End If
            Next X

            ' Resets the drag state so a pending chart drag or resize does not continue after the
            ' refresh.
            IsDragging = False
            Resize = False

            ' see if doing trial routing
            HGLOn = False
            ' Trial routing runs only when auto-route is checked. It uses either the estimated
            ' storage inflow or the hydrograph picked in the combo.
            If ButAutoRoute.IsChecked Then
                If ShowStageTargets Then
                    ' show HGL target elevs
                    HGLOn = True
                    Call TrialRoute(EstStorInflow(Rno))
                Else
                    ' use inflow hyd selected in cmb
                    InflHyd = InflowHydcmb.SelectedIndex + 1
                    ' SelectedIndex + 1 turns no selection (-1) into 0, which skips routing. The
                    ' index must also stay below MaxHyd.
                    If InflHyd > 0 And InflHyd < MaxHyd Then
                        HGLOn = True
                        Call TrialRoute(InflHyd)
                    End If
                End If
            End If

            ' Tables are rebuilt every time, but only the plot whose radio button is checked is
            ' redrawn.
            SetupTrialTable()
            SetupOutletsOutputGrid()

            If OutletSchematicRadBut.IsChecked Then Call PlotNewSchematic()
            If PlanProfRadBut.IsChecked Then Call PlotPondOutletsPlan()

            If OutletChartRadBut.IsChecked Then Call PlotStageDischarge()

            If OutletTrialRadBut.IsChecked Then Call PlotTrialHyd()
            If OutletDrainTimeRadBut.IsChecked Then Call PlotDrainTime()

            ' make sure other outlet buts are off

            OutletsCulvBut.IsChecked = False
            ' Clears the outlet toggle buttons before re-highlighting, so no editor button stays
            ' pressed after Apply.
            OutletsRiserBut.IsChecked = False
            OutletsExfilBut.IsChecked = False
            OutletsPerfBut.IsChecked = False
            OutletsUserBut.IsChecked = False
            HighlightOutletsButs()

            ' Marks the project as changed.
            INeedSaved.ProjectFile = True

            ' now update table
            SetupOutletsInput()
            ' Rebuilds the input grid from the stored arrays, then clears its selection.
            OutletsInputGrid.Select(-1, -1, False)
            Mouse.OverrideCursor = Nothing
        Catch
            ' Any exception in parsing, assignment or the recompute calls shows this generic
            ' message. Array values assigned before the exception remain in place.
            MessageBox.Show("An error ocurred during calculations. Please check your inputs.", "Calculation Error", MessageBoxButton.OK)
            Mouse.OverrideCursor = Nothing

        Finally

        End Try

    End Sub


End Class
