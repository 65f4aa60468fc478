' Steps one outlet design value up or down on each click of the increase or decrease button. The
' outlet type and the selected row of the outlets input grid decide which value changes. Both
' click handlers follow the same path: compute a step from the base increment and the modifier
' keys, change one entry of the shared outlet arrays at index Rno, clear the stored routing
' results, and, when auto is on, recompute discharge and drawdown, optionally re-route a trial
' hydrograph and redraw the checked output views. The input grid is then rebuilt and the original
' row reselected. Two helpers move a circular culvert diameter to the next size on a stepped grid,
' and two check-box handlers only redraw the trial plot.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports System.Math
Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

#Region "Variable Declaration"
    Dim HGLOn As Boolean
#End Region


    ''' <summary>
    ''' Raises the value tied to the selected grid row. Comparisons and clamps keep related values
    ''' consistent, and a Beep marks a clamp or a refused step.
    ''' </summary>
    Private Sub ButIncrease_Click(sender As Object, e As RoutedEventArgs) Handles ButIncrease.Click

        'initialize increment variable
        Dim Incr As Single = IIncr

        'Modify increment based on shift or control key depressed
        If My.Computer.Keyboard.ShiftKeyDown = True Then
            ' Shift is checked first, so holding Shift and Ctrl together gives the x10 step, not
            ' x100. With IIncr of 0.01, Shift gives 0.1 and Ctrl gives 1.
            Incr = IIncr * 10
        ElseIf My.Computer.Keyboard.CtrlKeyDown = True Then
            Incr = IIncr * 100
        End If

        '*********************************************************
        'update orifice, riser or weir data based on slider position

        'initialize multiplier local variable

        Dim multi As Single
        If GoMetric = True Then
            ' multi scales only the Orifice diameter, slope and invert and the Perf diameter. For
            ' example, IIncr of 0.01 in metric steps an orifice diameter by 10 per click.
            multi = 1000
        Else
            multi = 1
        End If


        'identify active pond row
        Dim i As Integer = OutletsInputGrid.Selection.Row
        ' The row index names a different field for each outlet type, so the same row number edits
        ' different arrays in each branch. Rows not listed leave the data unchanged but still fall
        ' through to the reset and recompute below.
        Select Case OutletType
            Case "Culvert"
                ' Culvert edits always use index 1. The other branches use whatever CI already
                ' holds, so this assignment carries over to later Orifice or Perf clicks.
                CI = 1
                Select Case i
                    Case 2
                        If CulvShape(CI, Rno) = 0 Then  'circular

                            'update diameter 
                            CSR(CI, Rno) = GetPipeSizeUp(CSR(CI, Rno))
                            CSS(CI, Rno) = CSR(CI, Rno)
                        Else 'box culvert
                            ' Box dimensions step by 100 times the increment in both unit systems;
                            ' multi is not applied here.
                            CSR(CI, Rno) = CSR(CI, Rno) + Incr * 100

                        End If
                    Case 3
                        CSS(CI, Rno) = CSS(CI, Rno) + Incr * 100
                    Case 5
                        CSI(CI, Rno) = CSI(CI, Rno) + Incr
                    Case 11 'perf
                        Select Case CSRPType(CI, Rno)
                            Case 1
                                ' The perforation value only moves when it already lies between
                                ' CSI and CSI + CSR/InchesPerFt; if it starts outside that band
                                ' the click changes nothing. After the step it is clamped to the
                                ' top of the band with a beep.
                                If CSRP(CI, Rno) >= CSI(CI, Rno) And CSRP(CI, Rno) <= CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt Then
                                    CSRP(CI, Rno) = CSRP(CI, Rno) + Incr
                                    If CSRP(CI, Rno) > CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt Then
                                        CSRP(CI, Rno) = CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt
                                        Beep()
                                    End If
                                End If
                            Case 2
                                ' For type 2 the top of the opening, CSRP + CSRPDia/InchesPerFt,
                                ' must stay at or below CSI + CSR/InchesPerFt. The clamp therefore
                                ' places CSRP one opening height below that top.
                                If CSRP(CI, Rno) >= CSI(CI, Rno) And CSRP(CI, Rno) + CSRPDia(CI, Rno) / InchesPerFt <= CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt Then
                                    CSRP(CI, Rno) = CSRP(CI, Rno) + Incr
                                    If CSRP(CI, Rno) + CSRPDia(CI, Rno) / InchesPerFt > CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt Then
                                        CSRP(CI, Rno) = CSI(CI, Rno) + CSR(CI, Rno) / InchesPerFt - CSRPDia(CI, Rno) / InchesPerFt
                                        Beep()
                                    End If
                                End If
                        End Select
                    Case 12
                        CSRPDia(CI, Rno) = CSRPDia(CI, Rno) + Incr
                        ' The step is undone, with a beep, once CSRPDia would reach or exceed CSR,
                        ' so CSRPDia stays strictly below CSR.
                        If CSRPDia(CI, Rno) >= CSR(CI, Rno) Then
                            CSRPDia(CI, Rno) = CSRPDia(CI, Rno) - Incr
                            Beep()
                        End If
                    Case 4

                End Select
            Case "Riser"
                ' Riser fields depend on RiserShape; shapes other than the three named ones ignore
                ' the click.
                Select Case RiserShape(Rno)
                    Case "Circular", "Box"
                        Select Case i
                            Case 2
                                WSEL(WI, Rno) = WSEL(WI, Rno) + Incr
                            Case 3
                                WSL(WI, Rno) = WSL(WI, Rno) + Incr

                        End Select
                    Case "Sloped"
                        Select Case i
                            Case 2
                                WSEL(WI, Rno) = WSEL(WI, Rno) + Incr
                                ' For a sloped riser WSEL may not rise above WSELUp. The decrease
                                ' handler enforces the matching rule from the other side.
                                If WSEL(WI, Rno) > WSELUp(WI, Rno) Then WSEL(WI, Rno) = WSELUp(WI, Rno)
                            Case 3
                                WSELUp(WI, Rno) = WSELUp(WI, Rno) + Incr
                            Case 4
                                WSL(WI, Rno) = WSL(WI, Rno) + Incr
                            Case 5
                                WSEX(WI, Rno) = WSEX(WI, Rno) + Incr
                        End Select


                End Select
            Case "Orifice"
                Select Case i
                    Case 2      'diameter
                        If CulvShape(CI, Rno) = 0 Then  'circular
                            'update diameter
                            CSR(CI, Rno) = CSR(CI, Rno) + Incr * multi
                            CSS(CI, Rno) = CSR(CI, Rno)
                        Else 'box culvert
                            'update diameter
                            CSR(CI, Rno) = CSR(CI, Rno) + Incr * multi

                        End If
                    Case 3      'conn end slope
                        CSS(CI, Rno) = CSS(CI, Rno) + Incr * multi

                    Case 5      'invert
                        CSI(CI, Rno) = CSI(CI, Rno) + Incr * multi

                End Select
            Case "Weir"
                ' For compound weirs WSEX must stay strictly below WSL. A step that would break
                ' this beeps and leaves through Exit Sub, which also skips the routing reset, the
                ' grid rebuild and the row reselect.
                If OutletTypeCombo.SelectedItem = "Compound" Then
                    Select Case i
                        Case 2      'crest
                            WSEL(WI, Rno) = WSEL(WI, Rno) + Incr
                        Case 3      'dim coeff
                            If WSEX(WI, Rno) + Incr >= WSL(WI, Rno) Then
                                Beep()
                                Exit Sub
                            End If
                            WSEX(WI, Rno) = WSEX(WI, Rno) + Incr
                        Case 4      'angle/width
                            WSELUp(WI, Rno) = WSELUp(WI, Rno) + Incr
                        Case 5      'upstream face/wall thickness
                            WSL(WI, Rno) = WSL(WI, Rno) + Incr
                    End Select
                Else
                    Select Case i
                        Case 2      'crest
                            WSEL(WI, Rno) = WSEL(WI, Rno) + Incr
                        Case 3      'dim coeff/depth to vertex/upstream face/total width
                            If OutletTypeCombo.SelectedItem = "V-notch" Then
                                ' The V-notch angle always steps by 1 degree, whatever Incr or the
                                ' modifier keys are, and is capped at 179.
                                WSL(WI, Rno) = WSL(WI, Rno) + 1
                                If WSL(WI, Rno) > 179 Then WSL(WI, Rno) = 179
                                ' WSC is recomputed from the new angle by taking the tangent of
                                ' half of WSL after converting degrees to radians. At 90 degrees
                                ' Tan(45°) is 1, so WSC becomes 2.54.
                                WSC(WI, Rno) = 2.54 * Tan(WSL(WI, Rno) / 2 * PI / 180)

                            Else 'other
                                WSL(WI, Rno) = WSL(WI, Rno) + Incr
                            End If
                        Case 4      'angle/broad crest width
                            If OutletTypeCombo.SelectedItem = "Broad Crested" Then
                                WSEX(WI, Rno) = WSEX(WI, Rno) + Incr
                                ' Broad crested WSEX is capped at 10. For other non-compound weir
                                ' types, row 4 changes nothing.
                                If WSEX(WI, Rno) > 10 Then WSEX(WI, Rno) = 10
                            End If

                    End Select
                End If

            Case "Perf"

                ' Perf rows start at 1, unlike the other types. Only the diameter uses multi; the
                ' invert and RL steps use the plain increment.
                Select Case i
                    Case 1  'diameter
                        CSR(CI, Rno) = CSR(CI, Rno) + Incr * multi
                        CSS(CI, Rno) = CSR(CI, Rno)
                    Case 2  'No

                        ' The count moves by one per click regardless of the modifier keys, and it
                        ' has no upper bound here.
                        CSN(CI, Rno) = CSN(CI, Rno) + 1
                    Case 3  'invert
                        CSI(CI, Rno) = CSI(CI, Rno) + Incr

                    Case 4  'Riser length

                        RL(CI, Rno) = RL(CI, Rno) + Incr


                End Select


        End Select

        'reset routing
        For n As Integer = 1 To Idf
            ' On every click, whether or not auto is on, entry 0 of Qpk, Mstor and Mel is cleared
            ' for each active index from 1 to Idf. The stored results then no longer describe the
            ' outlet as it was before this edit.
            If ActiveP(n) = True Then
                Qpk(0, n) = 0
                Mstor(0, n) = 0
                Mel(0, n) = 0
            End If
        Next n

        'if auto button
        If ButAuto.IsChecked = True Then
            ' Discharge is computed with zero tail first, then drawdown. A second discharge pass
            ' with Tail(Rno) runs only when that value is positive.
            PondCalcs.ComputeDischarge(Rno, 0)
            PondCalcs.ComputeDrawDown(Rno)
            If Tail(Rno) > 0 Then PondCalcs.ComputeDischarge(Rno, Tail(Rno))
            ' HGLOn is cleared on every auto update and set true only when a trial route actually
            ' runs below.
            HGLOn = False
            If ButAutoRoute.IsChecked = True Then

                If ShowStageTargets = True Then
                    HGLOn = True
                    ' With stage targets shown, the inflow comes from EstStorInflow(Rno) instead
                    ' of the combo box.
                    TrialRoute(EstStorInflow(Rno))
                Else
                    InflHyd = InflowHydcmb.SelectedIndex + 1
                    ' SelectedIndex is -1 when nothing is chosen, which gives 0 and skips the
                    ' route. The upper test is strict, so an index equal to MaxHyd is also
                    ' skipped.
                    If InflHyd > 0 And InflHyd < MaxHyd Then
                        HGLOn = True
                        TrialRoute(InflHyd)
                    End If

                End If

            End If
            ' The trial table and output grid are rebuilt on every auto update, but only the views
            ' whose radio buttons are checked are replotted. The table option adds no extra step.
            SetupTrialTable()
            SetupOutletsOutputGrid()
            If OutletTableRadBut.IsChecked = True Then
            End If
            If OutletSchematicRadBut.IsChecked = True Then
                'update schematic
                PlotNewSchematic()

            End If


            If PlanProfRadBut.IsChecked = True Then
                'update schematic
                PlotPondOutletsPlan()

            End If

            If OutletChartRadBut.IsChecked = True Then
                'update plot
                PlotStageDischarge()
            End If
            If OutletTrialRadBut.IsChecked = True Then
                'update plot
                PlotTrialHyd()
            End If
            If OutletDrainTimeRadBut.IsChecked = True Then
                'update drain time plot
                PlotDrainTime()
            End If
        End If
        ' The input grid is rebuilt even when auto is off. It is then focused and row i is
        ' reselected at column 0, so repeated clicks keep editing the same field.
        SetupOutletsInput()
        'select original row
        OutletsInputGrid.Focus()
        OutletsInputGrid.Select(i, 0)

    End Sub
    ''' <summary>
    ''' Returns the next smaller size by flooring to the tier's step and subtracting one step.
    ''' Imperial steps are 6 from 42, 3 from 15 and 2 below; for example, 42 gives 36, 15 gives 12
    ''' and 13 gives 10. Metric steps are 300 from 2700, 150 from 1050 and 75 from 225; sizes below
    ''' 225 come back unchanged.
    ''' </summary>
    Function GetPipeSizeDn(ByVal PipeSize As Integer) As Integer

        'return next smaller culvert size given input pipe size

        If GoMetric = True Then
            ' The tier thresholds sit one step above those in GetPipeSizeUp, so the two functions
            ' undo each other across tier edges. For example, 2700 goes down to 2400 and 2400 goes
            ' up to 2700.
            If PipeSize >= 2700 Then
                PipeSize = Int(PipeSize / 300)
                PipeSize = PipeSize * 300
                PipeSize = PipeSize - 300
            ElseIf PipeSize >= 1050 Then
                PipeSize = Int(PipeSize / 150)
                PipeSize = PipeSize * 150
                PipeSize = PipeSize - 150
            ElseIf PipeSize >= 225 Then
                PipeSize = Int(PipeSize / 75)
                PipeSize = PipeSize * 75
                PipeSize = PipeSize - 75
            End If

        Else
            If PipeSize >= 42 Then
                PipeSize = Int(PipeSize / 6)
                PipeSize = PipeSize * 6
                PipeSize = PipeSize - 6
            ElseIf PipeSize >= 15 Then
                PipeSize = Int(PipeSize / 3)
                PipeSize = PipeSize * 3
                PipeSize = PipeSize - 3
            Else
                PipeSize = Int(PipeSize / 2)
                PipeSize = PipeSize * 2
                ' Below 15 the result can reach zero or less; for example, 2 gives 0 and 1 gives
                ' -2. The decrease handler clamps CSR at 0 afterwards.
                PipeSize = PipeSize - 2
            End If

        End If
        Return PipeSize

    End Function
    ''' <summary>
    ''' Returns the next larger size by flooring to the tier's step and adding one step. An off-grid
    ''' value such as 38 floors to 36 and returns 42, while 24 returns 27 and 10 returns 12. Metric
    ''' values below 75 are returned unchanged.
    ''' </summary>
    Function GetPipeSizeUp(ByVal PipeSize As Integer) As Integer

        'return next larger culvert size given input pipe size

        If GoMetric = True Then
            ' Metric tiers use steps of 75 from 75, 150 from 900 and 300 from 2400. For example,
            ' 825 returns 900 and 900 returns 1050.
            If PipeSize >= 2400 Then
                PipeSize = Int(PipeSize / 300)
                PipeSize = PipeSize * 300
                PipeSize = PipeSize + 300
            ElseIf PipeSize >= 900 Then
                PipeSize = Int(PipeSize / 150)
                PipeSize = PipeSize * 150
                PipeSize = PipeSize + 150
            ElseIf PipeSize >= 75 Then
                PipeSize = Int(PipeSize / 75)
                PipeSize = PipeSize * 75
                PipeSize = PipeSize + 75
            End If

        Else
            If PipeSize >= 36 Then
                PipeSize = Int(PipeSize / 6)
                PipeSize = PipeSize * 6
                PipeSize = PipeSize + 6
            ElseIf PipeSize >= 12 Then
                PipeSize = Int(PipeSize / 3)
                PipeSize = PipeSize * 3
                PipeSize = PipeSize + 3
            Else
                PipeSize = Int(PipeSize / 2)
                PipeSize = PipeSize * 2
                PipeSize = PipeSize + 2
            End If

        End If
        Return PipeSize

    End Function

    ''' <summary>
    ''' Mirrors ButIncrease_Click with subtraction. Most values are floored at zero here, and the
    ''' paired values are kept in order from the other side.
    ''' </summary>
    Private Sub ButDecrease_Click(sender As Object, e As RoutedEventArgs) Handles ButDecrease.Click

        'initialize increment variable
        Dim Incr As Single = IIncr

        'Modify increment based on shift or control key depressed
        If My.Computer.Keyboard.ShiftKeyDown = True Then
            Incr = IIncr * 10
        ElseIf My.Computer.Keyboard.CtrlKeyDown = True Then
            Incr = IIncr * 100
        End If

        '*********************************************************
        'update orifice, riser or weir data based on slider position

        'initialize multiplier local variable

        Dim multi As Single
        If GoMetric = True Then
            multi = 1000
        Else
            multi = 1
        End If

        'identify active pond row
        Dim i As Integer = OutletsInputGrid.Selection.Row
        Select Case OutletType
            Case "Culvert"
                CI = 1
                Select Case i
                    Case 2
                        If CulvShape(CI, Rno) = 0 Then  'circular

                            'update diameter 
                            CSR(CI, Rno) = GetPipeSizeDn(CSR(CI, Rno))
                            ' GetPipeSizeDn can return zero or a negative size for small imperial
                            ' diameters, so CSR is floored at 0 before CSS is copied from it.
                            If CSR(CI, Rno) < 0 Then CSR(CI, Rno) = 0
                            CSS(CI, Rno) = CSR(CI, Rno)
                        Else 'box culvert
                            CSR(CI, Rno) = CSR(CI, Rno) - Incr * 100
                            If CSR(CI, Rno) < 0 Then CSR(CI, Rno) = 0
                        End If
                    Case 3
                        CSS(CI, Rno) = CSS(CI, Rno) - Incr * 100
                        If CSS(CI, Rno) < 0 Then CSS(CI, Rno) = 0
                    Case 5
                        CSI(CI, Rno) = CSI(CI, Rno) - Incr

                    Case 11 'perf
                        ' Moving down, the perforation value only moves when it starts above CSI
                        ' and stops at CSI. Both CSRPType cases share this single lower limit.
                        If CSRP(CI, Rno) > CSI(CI, Rno) Then
                            CSRP(CI, Rno) = CSRP(CI, Rno) - Incr
                            If CSRP(CI, Rno) < CSI(CI, Rno) Then CSRP(CI, Rno) = CSI(CI, Rno)

                        End If

                    Case 12
                        CSRPDia(CI, Rno) = CSRPDia(CI, Rno) - Incr
                        If CSRPDia(CI, Rno) < 0 Then CSRPDia(CI, Rno) = 0

                    Case 4

                End Select
            Case "Riser"
                Select Case RiserShape(Rno)
                    Case "Circular", "Box"
                        Select Case i
                            Case 2
                                WSEL(WI, Rno) = WSEL(WI, Rno) - Incr
                            Case 3
                                WSL(WI, Rno) = WSL(WI, Rno) - Incr
                                If WSL(WI, Rno) < 0 Then WSL(WI, Rno) = 0


                        End Select
                    Case "Sloped"
                        Select Case i
                            Case 2
                                WSEL(WI, Rno) = WSEL(WI, Rno) - Incr
                            Case 3
                                WSELUp(WI, Rno) = WSELUp(WI, Rno) - Incr
                                ' WSELUp may not drop below WSEL, the counterpart of the cap
                                ' applied on increase.
                                If WSELUp(WI, Rno) < WSEL(WI, Rno) Then WSELUp(WI, Rno) = WSEL(WI, Rno)
                            Case 4
                                WSL(WI, Rno) = WSL(WI, Rno) - Incr
                                If WSL(WI, Rno) < 0 Then WSL(WI, Rno) = 0

                            Case 5

                                WSEX(WI, Rno) = WSEX(WI, Rno) - Incr
                                If WSEX(WI, Rno) < 0 Then WSEX(WI, Rno) = 0
                        End Select


                End Select
            Case "Orifice"
                Select Case i
                    Case 2      'oriface diameter

                        If CulvShape(CI, Rno) = 0 Then  'circular


                            'update diameter
                            CSR(CI, Rno) = CSR(CI, Rno) - Incr * multi
                            If CSR(CI, Rno) < 0 Then CSR(CI, Rno) = 0
                            CSS(CI, Rno) = CSR(CI, Rno)
                        Else 'box culvert

                            'update diameter
                            CSR(CI, Rno) = CSR(CI, Rno) - Incr * multi
                            If CSR(CI, Rno) < 0 Then CSR(CI, Rno) = 0

                        End If
                    Case 3      'conn end slope
                        CSS(CI, Rno) = CSS(CI, Rno) - Incr * multi
                        If CSS(CI, Rno) < 0 Then CSS(CI, Rno) = 0

                    Case 5      'invert
                        CSI(CI, Rno) = CSI(CI, Rno) - Incr * multi

                End Select
            Case "Weir"
                If OutletTypeCombo.SelectedItem = "Compound" Then
                    Select Case i
                        Case 2      'crest
                            WSEL(WI, Rno) = WSEL(WI, Rno) - Incr
                        Case 3      'dim coeff
                            WSEX(WI, Rno) = WSEX(WI, Rno) - Incr
                            If WSEX(WI, Rno) < 0 Then WSEX(WI, Rno) = 0
                        Case 4      'angle/width
                            WSELUp(WI, Rno) = WSELUp(WI, Rno) - Incr
                            If WSELUp(WI, Rno) < 0 Then WSELUp(WI, Rno) = 0
                        Case 5      'upstream face/wall thickness
                            ' The step is refused, with a beep and Exit Sub, whenever WSL would
                            ' fall to WSEX or below. This keeps WSEX strictly below WSL from this
                            ' side.
                            If WSL(WI, Rno) - Incr <= WSEX(WI, Rno) Then
                                Beep()
                                Exit Sub
                            End If
                            WSL(WI, Rno) = WSL(WI, Rno) - Incr
                            If WSL(WI, Rno) < 0 Then WSL(WI, Rno) = 0
                    End Select
                Else
                    Select Case i
                        Case 2      'crest
                            WSEL(WI, Rno) = WSEL(WI, Rno) - Incr
                        Case 3      'dim coeff/depth to vertex/upstream face/total width
                            If OutletTypeCombo.SelectedItem = "V-notch" Then
                                WSL(WI, Rno) = WSL(WI, Rno) - 1
                                ' Lowering the V-notch angle steps by 1 and stops at 1 degree, so
                                ' the tangent used for WSC stays positive.
                                If WSL(WI, Rno) < 1 Then WSL(WI, Rno) = 1
                                WSC(WI, Rno) = 2.54 * Tan(WSL(WI, Rno) / 2 * PI / 180)

                            Else
                                WSL(WI, Rno) = WSL(WI, Rno) - Incr
                                If WSL(WI, Rno) < 0 Then WSL(WI, Rno) = 0
                            End If

                        Case 4      'angle/broad crest width

                            If OutletTypeCombo.SelectedItem = "Broad Crested" Then
                                WSEX(WI, Rno) = WSEX(WI, Rno) - Incr
                                If WSEX(WI, Rno) < 0 Then WSEX(WI, Rno) = 0
                            End If

                    End Select

                End If
            Case "Perf"

                Select Case i
                    Case 1  'diameter
                        CSR(CI, Rno) = CSR(CI, Rno) - Incr * multi
                        If CSR(CI, Rno) < 0 Then CSR(CI, Rno) = 0
                        CSS(CI, Rno) = CSR(CI, Rno)
                    Case 2  'No

                        CSN(CI, Rno) = CSN(CI, Rno) - 1
                        ' The count never drops below 1.
                        If CSN(CI, Rno) < 1 Then CSN(CI, Rno) = 1
                    Case 3  'invert
                        ' Unlike the orifice invert, the Perf invert has no multi factor and no
                        ' lower limit.
                        CSI(CI, Rno) = CSI(CI, Rno) - Incr

                    Case 4   'riser length

                        RL(CI, Rno) = RL(CI, Rno) - Incr
                        If RL(CI, Rno) < 0 Then RL(CI, Rno) = 0


                End Select


        End Select
        'reset routing
        For n As Integer = 1 To Idf
            ' The clear and recompute that follow match the increase handler step for step.
            If ActiveP(n) = True Then
                Qpk(0, n) = 0
                Mstor(0, n) = 0
                Mel(0, n) = 0
            End If
        Next n
        'if auto button
        If ButAuto.IsChecked = True Then
            PondCalcs.ComputeDischarge(Rno, 0)
            PondCalcs.ComputeDrawDown(Rno)
            If Tail(Rno) > 0 Then PondCalcs.ComputeDischarge(Rno, Tail(Rno))
            HGLOn = False
            If ButAutoRoute.IsChecked = True Then

                If ShowStageTargets = True Then
                    HGLOn = True
                    TrialRoute(EstStorInflow(Rno))
                Else
                    InflHyd = InflowHydcmb.SelectedIndex + 1
                    If InflHyd > 0 And InflHyd < MaxHyd Then
                        HGLOn = True
                        TrialRoute(InflHyd)
                    End If

                End If

            End If
            SetupTrialTable()
            SetupOutletsOutputGrid()
            If OutletTableRadBut.IsChecked = True Then
            End If
            If OutletSchematicRadBut.IsChecked = True Then
                'update schematic
                PlotNewSchematic()

            End If


            If PlanProfRadBut.IsChecked = True Then
                'update schematic
                PlotPondOutletsPlan()

            End If
            If OutletChartRadBut.IsChecked = True Then
                'update plot
                PlotStageDischarge()
            End If
            If OutletTrialRadBut.IsChecked = True Then
                'update plot
                PlotTrialHyd()
            End If
            If OutletDrainTimeRadBut.IsChecked = True Then
                'update drain time plot
                PlotDrainTime()
            End If
        End If


        ' This is reached unless a compound weir step was refused above.
        SetupOutletsInput()
        'select original row
        OutletsInputGrid.Focus()
        OutletsInputGrid.Select(i, 0)

    End Sub

    ''' <summary>
    ''' Redraws the trial hydrograph plot only. No discharge or routing is recomputed, so the plot
    ''' shows the check box state against the existing results.
    ''' </summary>
    Private Sub ShowVolCheck_Click(sender As Object, e As RoutedEventArgs) Handles ShowVolCheck.Click

        PlotTrialHyd()
    End Sub
    ''' <summary>
    ''' Same redraw for the post hydrograph check box.
    ''' </summary>
    Private Sub ShowPostHyd_Click(sender As Object, e As RoutedEventArgs) Handles ShowPostHyd.Click
        PlotTrialHyd()
    End Sub

End Class
