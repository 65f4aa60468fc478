' Handles edits to the culvert input grid and its drop-down boxes. Each entry is parsed with Val,
' checked or clamped, stored in per-culvert arrays indexed by CulvNo, and written back to the cell
' in display form. Each handler except the selection handlers and the clear button then marks the
' culvert's results stale (CuCurrentCalc False, INeedSaved True, NPoints cleared), refreshes the
' output grid and redraws through PlotDirectorCulv. SelectionChanging stores the row being left in
' LastRow, and SelectionChanged uses it to skip blank separator rows and pick a diagram. Grid rows
' are fixed positions shared by every handler, so moving a row means changing each Select Case
' that names it.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF

Partial Public Class MainWindow

    Private Sub CulvInputGrid_CellEditEnded(ByVal sender As Object, ByVal e As C1.WPF.FlexGrid.CellEditEventArgs) Handles CulvInputGrid.CellEditEnded

        ' The row is taken from the current selection, not from e, so this assumes the edited cell
        ' is still the top of the selection when the edit ends.
        Dim row As Integer = CulvInputGrid.Selection.TopRow

        Select Case row
            Case 0 'label
                CulvId(CulvNo) = CulvInputGrid(row, 0)
                UpdateCulvList()

            ' A VB Case with no body does not fall through to the next Case. Rows 2, 3 and 4 store
            ' nothing here, but they still reach the common invalidation at the end of the method.
            Case 2 'sec Dia
            Case 3 'prof dia
            Case 4 'inlet
            Case 5 'rise
                ' When the program is not registered, the typed rise is thrown away and replaced
                ' by a fixed value: 0.75 when GoMetric is set, 2.0 otherwise. The cell shows that
                ' value times InchesPerFt with the trial note added.
                If (My.Settings.IsReg = False) Then
                    If (GoMetric) Then
                        PRise(CulvNo) = 0.75
                    Else
                        PRise(CulvNo) = 2.0
                    End If
                    CulvInputGrid(row, 0) = Format(PRise(CulvNo) * InchesPerFt, "##0") & " - Trial Version limit"
                Else
                    ' The cell holds rise in the smaller display unit, and the array holds it
                    ' divided by InchesPerFt. Format "##0" rounds the redisplay to a whole number,
                    ' but the stored value is not rounded.
                    PRise(CulvNo) = Val(CulvInputGrid(row, 0)) / InchesPerFt
                    CulvInputGrid(row, 0) = Format(PRise(CulvNo) * InchesPerFt, "##0")
                End If

                ' For shape 0, span is forced equal to rise, row 6 is rewritten, and the selection
                ' moves on to row 6.
                If CuShape(CulvNo) = 0 Then 'circular, span = dia
                    PSpan(CulvNo) = PRise(CulvNo)
                    CulvInputGrid(row + 1, 0) = Format(PSpan(CulvNo) * InchesPerFt, "##0")
                    CulvInputGrid.Select(row + 1, 0)
                End If
                UpdateCulvList()

            Case 6 'span
                ' The typed span is stored first. For shape 0 it is then overwritten by the rise,
                ' so a typed span never survives for that shape.
                PSpan(CulvNo) = Val(CulvInputGrid(row, 0)) / InchesPerFt
                Select Case CuShape(CulvNo)
                    Case 0
                        PSpan(CulvNo) = PRise(CulvNo)
                        CulvInputGrid(row, 0) = Format(PSpan(CulvNo) * InchesPerFt, "##0")
                        UpdateCulvList()
                    Case 6 ' check for Use min rise cir-em
                        Dim Mindia As Integer
                        ' Mindia is in display units: for a span shown as 48, 48 × 0.6 = 28.8,
                        ' which rounds up to 29. The rise must then show at least 29 and stay
                        ' below 48, or the message appears.
                        Mindia = Math.Ceiling(PSpan(CulvNo) * InchesPerFt * 0.6)
                        If PRise(CulvNo) >= PSpan(CulvNo) Or PRise(CulvNo) * InchesPerFt < Mindia Then
                            Msg = "Invalid Rise or Span" & vbCr & "Rise is the inside height" & vbCr & "Rise must be >= Diameter x 0.6 = " & Format(Mindia, "0") & " (" & UnitIn & ")"
                            MessageBox.Show(Msg, "Input Error - Circular-Embedded", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            ' Only the selection moves back to row 5 (rise) so the user can
                            ' re-enter it. The stored rise and span are left as typed.
                            CulvInputGrid.Select(row - 1, 0, False)
                        End If
                End Select

            Case 7 ' pipe invert depth
                ' Downstream invert is stored as typed, with no range check. Row 25 and row 27
                ' compare against it later.
                InvD(CulvNo) = Val(CulvInputGrid(row, 0))
                CulvInputGrid(row, 0) = Format(InvD(CulvNo), UnitFormat)

            Case 8 'Rim Length
                CulvLength(CulvNo) = Val(CulvInputGrid(row, 0))
                ' A length below MinLineLength is raised to it. FormatL picks the display format
                ' from the value itself.
                If CulvLength(CulvNo) < MinLineLength Then CulvLength(CulvNo) = MinLineLength
                CulvInputGrid(row, 0) = Format(CulvLength(CulvNo), FormatL(CulvLength(CulvNo)))

            Case 9 'Pipe invert (US)
                InvU(CulvNo) = Val(CulvInputGrid(row, 0))
                CulvInputGrid(row, 0) = Format(InvU(CulvNo), UnitFormat)

            Case 10 'barrels
                BarrelCount(CulvNo) = Val(CulvInputGrid(row, 0))
                ' A count below 1 becomes 1, and one above MaxBarrels becomes MaxBarrels. A blank
                ' entry, which Val reads as 0, becomes 1.
                If BarrelCount(CulvNo) < 1 Then BarrelCount(CulvNo) = 1
                If BarrelCount(CulvNo) > MaxBarrels Then BarrelCount(CulvNo) = MaxBarrels
                CulvInputGrid(row, 0) = Format(BarrelCount(CulvNo), "0")

            Case 11 'skew ang
                SkewAng(CulvNo) = Val(CulvInputGrid(row, 0))
                ' Skew is clamped to the range −MaxSkew to +MaxSkew; with MaxSkew 45, an entry of
                ' −60 becomes −45. The "0" format rounds only the display.
                If SkewAng(CulvNo) > MaxSkew Then SkewAng(CulvNo) = MaxSkew
                If SkewAng(CulvNo) < MaxSkew * -1 Then SkewAng(CulvNo) = MaxSkew * -1
                CulvInputGrid(row, 0) = Format(SkewAng(CulvNo), "0")

            Case 13 'weir top width
                TopWidth(CulvNo) = Val(CulvInputGrid(row, 0))
                ' Top width stays at least 1 ft (scaled by SIFeetFactor) less than CulvLength.
                ' For example, with CulvLength 40 and factor 1, the most allowed is 39.
                If TopWidth(CulvNo) > CulvLength(CulvNo) - 1.0! * SIFeetFactor Then
                    TopWidth(CulvNo) = CulvLength(CulvNo) - 1.0! * SIFeetFactor
                End If
                CulvInputGrid(row, 0) = Format(TopWidth(CulvNo), UnitFormat)

            Case 16 'roadway elev
                TopElev(CulvNo) = Val(CulvInputGrid(row, 0))
                ' The check runs only when both rise and upstream invert are positive. A lower top
                ' is raised to the crown InvU + PRise; for example, InvU 100 and PRise 3 give 103.
                If TopElev(CulvNo) < InvU(CulvNo) + PRise(CulvNo) And PRise(CulvNo) > 0 And InvU(CulvNo) > 0 Then
                    Msg = "Top Elevation must be above pipe crown"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    CulvInputGrid.Select(row - 1, 0, False)
                    TopElev(CulvNo) = InvU(CulvNo) + PRise(CulvNo)
                End If
                CulvInputGrid(row, 0) = Format(TopElev(CulvNo), UnitFormat)

            Case 17 'crest length
                CrestLength(CulvNo) = Val(CulvInputGrid(row, 0))
                ' A crest length of zero or less shows the message, but the entered value is kept
                ' and redisplayed.
                If CrestLength(CulvNo) <= 0 Then
                    Msg = "Crest Length must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    CulvInputGrid.Select(row - 1, 0, False)
                End If
                CulvInputGrid(row, 0) = Format(CrestLength(CulvNo), UnitFormat)

            Case 20
                ' Rows 20 to 22 mean different inputs depending on CuQMethod. Method 0 uses them
                ' for the start Q, maximum Q and Q increment. Method 2 uses them for the
                ' rational-method area, runoff coefficient and Tc. Any other method stores
                ' nothing.
                Select Case CuQMethod(CulvNo)
                    Case 0
                        QMin(CulvNo) = Val(CulvInputGrid(row, 0))
                        If QMin(CulvNo) <= 0 Then
                            Msg = "Starting Q must be > 0"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            QMin(CulvNo) = 1
                            CulvInputGrid.Select(row - 1, 0, False)
                        End If

                        ' Start Q is clamped to maximum Q only when a maximum has been set,
                        ' meaning it is above 0.
                        If QMin(CulvNo) > QMax(CulvNo) And QMax(CulvNo) > 0 Then
                            Msg = "Starting Q must be <= Maximum Q"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            QMin(CulvNo) = QMax(CulvNo)
                            CulvInputGrid.Select(row - 1, 0, False)
                        End If

                        CulvInputGrid(row, 0) = Format(QMin(CulvNo), UnitFormat)

                        ' Only the cell text of row 21 is filled with the start Q; QMax itself is
                        ' not set until row 21 is edited.
                        If CulvInputGrid(row + 1, 0) = "" Then
                            CulvInputGrid(row + 1, 0) = CulvInputGrid(row, 0)
                        End If

                    Case 2 ' rational method
                        DAreaCu(CulvNo) = Val(CulvInputGrid(row, 0))

                        If DAreaCu(CulvNo) <= 0 Then
                            Msg = "Drainage Area must be > 0"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            CulvInputGrid.Select(row - 1, 0, False)
                            DAreaCu(CulvNo) = 1
                        End If
                        CulvInputGrid(row, 0) = Format(DAreaCu(CulvNo), UnitFormat)
                End Select

            Case 21
                Select Case CuQMethod(CulvNo)
                    Case 0
                        QMax(CulvNo) = Val(CulvInputGrid(row, 0))
                        ' A maximum of zero or less, or one below the start Q, becomes the start
                        ' Q.
                        If QMax(CulvNo) <= 0 Or QMax(CulvNo) < QMin(CulvNo) Then
                            QMax(CulvNo) = QMin(CulvNo)
                        End If
                        CulvInputGrid(row, 0) = Format(QMax(CulvNo), UnitFormat)
                        ' The default increment is 10% of the range, rounded by CInt. A range of
                        ' 10 to 100 gives 9. A range of 10 to 14 gives 0.4, which rounds to 0 and
                        ' so becomes 1.
                        If QIncr(CulvNo) <= 0 Then
                            QIncr(CulvNo) = CInt((QMax(CulvNo) - QMin(CulvNo)) * 0.1)
                            If QIncr(CulvNo) = 0 Then
                                QIncr(CulvNo) = 1
                            End If
                        End If
                        ' Row 22 is rewritten on every row 21 edit, showing either the existing
                        ' increment or the new default.
                        CulvInputGrid(row + 1, 0) = Format(QIncr(CulvNo), UnitFormat)

                    Case 2 ' rational method
                        CulvertRunoffCoefficient(CulvNo) = Val(CulvInputGrid(row, 0))
                        If CulvertRunoffCoefficient(CulvNo) <= 0 Or CulvertRunoffCoefficient(CulvNo) > 1 Then
                            Msg = "Invalid Runoff Coefficient"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            CulvInputGrid.Select(row - 1, 0, False)
                            CulvertRunoffCoefficient(CulvNo) = 0.8
                        End If
                        CulvInputGrid(row, 0) = Format(CulvertRunoffCoefficient(CulvNo), "0.00")
                End Select

            Case 22
                Select Case CuQMethod(CulvNo)
                    Case 0
                        QIncr(CulvNo) = Val(CulvInputGrid(row, 0))
                        If QIncr(CulvNo) <= 0 Then
                            ' Unlike row 21, this default of 10% of the range is not rounded.
                            QIncr(CulvNo) = (QMax(CulvNo) - QMin(CulvNo)) * 0.1
                        End If
                        If QMax(CulvNo) > QMin(CulvNo) And QIncr(CulvNo) > 0 Then
                            If CInt((QMax(CulvNo) - QMin(CulvNo)) / QIncr(CulvNo)) > 100 Then
                                Msg = "Total number of Q values cannot exceed 100." & vbCr & "Please use smaller Q increment."
                                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                                QIncr(CulvNo) = CInt(QMax(CulvNo) - QMin(CulvNo)) / 100
                                CulvInputGrid.Select(row - 1, 0, False)
                            End If
                        End If
                        CulvInputGrid(row, 0) = Format(QIncr(CulvNo), UnitFormat)

                    Case 2 ' rational method
                        CulvertTimeOfConcentration(CulvNo) = Val(CulvInputGrid(row, 0))
                        ' Tc must lie from MinTc to 120. Outside that range it is reset to MinTc,
                        ' not to the nearest bound.
                        If CulvertTimeOfConcentration(CulvNo) < MinTc Or CulvertTimeOfConcentration(CulvNo) > 120 Then
                            Msg = "Invalid Time of Concentration"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            CulvInputGrid.Select(row - 1, 0, False)
                            CulvertTimeOfConcentration(CulvNo) = MinTc
                        End If
                        CulvInputGrid(row, 0) = Format(CulvertTimeOfConcentration(CulvNo), "0.0")
                End Select

            Case 25 'known elev
                KnownElev(CulvNo) = Val(CulvInputGrid(row, 0))
                ' The tailwater must lie above InvD and no higher than TopElev. Otherwise it is
                ' cleared with Nothing and the cleared value is redisplayed. A valid entry is
                ' stored but its cell is not reformatted.
                If KnownElev(CulvNo) <= InvD(CulvNo) Or KnownElev(CulvNo) > TopElev(CulvNo) Then
                    Msg = "Unrealistic Tailwater Elevation."
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    KnownElev(CulvNo) = Nothing
                    CulvInputGrid(row, 0) = Format(KnownElev(CulvNo), UnitFormat)
                    CulvInputGrid.Select(row - 1, 0, False)
                End If
            Case 27
                ScourDropHt(CulvNo) = Val(CulvInputGrid(row, 0))
                ' When the starting condition names a channel, the typed drop is replaced. The
                ' channel index is read from the last two characters of StartHG into the shared
                ' ZCoord field, and the drop becomes InvD minus that channel's invert.
                If StartHG(CulvNo).StartsWith("Channel") Then
                    ZCoord = Val(Right(StartHG(CulvNo), 2))
                    ScourDropHt(CulvNo) = InvD(CulvNo) - ChInvEl(ZCoord)
                End If
                ' The drop is capped at 4 × PRise first and floored at 0 afterwards, so a zero
                ' rise forces a drop of 0.
                If ScourDropHt(CulvNo) > 4 * PRise(CulvNo) Then
                    ScourDropHt(CulvNo) = 4 * PRise(CulvNo)
                    Msg = "Drop Height cannot exceed 4 x Pipe Rise"
                    MessageBox.Show(Msg, "Drop Height Outside of Limits", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    CulvInputGrid.Select(row - 1, 0, False)
                End If
                If ScourDropHt(CulvNo) < 0 Then ScourDropHt(CulvNo) = 0
                CulvInputGrid(row, 0) = Format(ScourDropHt(CulvNo), UnitFormat)
            Case 28 'some scour inputs are dependent on type of soil selected
            Case 29 'Culvert Scour parms specified below
                ' Row 29 stores shear strength when ScourSoilType is 1 and standard deviation
                ' otherwise, with negatives set to 0. Neither row 29 nor row 30 is reformatted.
                If ScourSoilType(CulvNo) = 1 Then   ' plastic
                    ScourShear(CulvNo) = Val(CulvInputGrid(row, 0))
                    If ScourShear(CulvNo) < 0 Then ScourShear(CulvNo) = 0
                Else : 'non-plastic
                    ScourStdDev(CulvNo) = Val(CulvInputGrid(row, 0))
                    If ScourStdDev(CulvNo) < 0 Then ScourStdDev(CulvNo) = 0
                End If
            Case 30
                ScourPI(CulvNo) = Val(CulvInputGrid(row, 0))
                ' A plasticity index outside 5 to 16 only warns and moves the selection; the value
                ' is kept.
                If ScourPI(CulvNo) < 5 Or ScourPI(CulvNo) > 16 Then
                    Msg = "PI should be >= 5 and <= 16"
                    MessageBox.Show(Msg, "Plasticity Index Outside of Limits", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    CulvInputGrid.Select(row - 1, 0, False)
                End If
        End Select

        ' Every edited row reaches this point, including rows with no Case, so any edit
        ' invalidates the culvert's computed results.
        CuCurrentCalc(CulvNo) = False
        INeedSaved = True
        NPoints(CulvNo) = Nothing
        UpdateCulvOutputGrid()

        PlotDirectorCulv()

    End Sub

    ''' <summary>
    ''' DropDownClosed fires even when the choice did not change, and this early exit avoids
    ''' invalidating the results in that case.
    ''' </summary>
    Private Sub CulvShape_DropDownClosed(sender As Object, e As EventArgs) Handles CulvShape.DropDownClosed
        If CuShape(CulvNo) = CulvShape.SelectedIndex Then Exit Sub 'shape not changed
        CuShape(CulvNo) = CulvShape.SelectedIndex
        ' Circular shape keeps span equal to rise, and the span cell is set from the rise.
        If CuShape(CulvNo) = 0 Then 'circular, span = dia
            PSpan(CulvNo) = PRise(CulvNo)
            CulvInputGrid(6, 0) = Format(PRise(CulvNo) * InchesPerFt, "##0")
        End If
        CuCurrentCalc(CulvNo) = False
        INeedSaved = True
        NPoints(CulvNo) = Nothing
        UpdateCulvOutputGrid()
        PlotDirectorCulv()
        CulvInputGrid.Select(3, 0, False)
        UpdateCulvList()
    End Sub

    ''' <summary>
    ''' Unlike the shape box, there is no unchanged check here, so closing the box always
    ''' invalidates the results.
    ''' </summary>
    Private Sub CulvInlet_DropDownClosed(sender As Object, e As EventArgs) Handles CulvInlet.DropDownClosed
        InlEdge(CulvNo) = CulvInlet.SelectedIndex
        CuCurrentCalc(CulvNo) = False
        INeedSaved = True
        NPoints(CulvNo) = Nothing
        UpdateCulvOutputGrid()
        PlotDirectorCulv()
        CulvInputGrid.Select(4, 0, False)
    End Sub

    Private Sub CulvNv_DropDownClosed(sender As Object, e As EventArgs) Handles CulvNv.DropDownClosed
        CulvMat(CulvNo) = CulvNv.SelectedIndex
        ' This is called after CulvMat is set, so it sees the new material.
        SetCulvWallThickness()
        ' Each material index takes its Manning n from the user settings. An index outside 0 to 5
        ' leaves the previous n in place.
        Select Case CulvMat(CulvNo)
            Case 0
                CulvertManningN(CulvNo) = My.Settings.nvConc
            Case 1
                CulvertManningN(CulvNo) = My.Settings.nvCorSteel
            Case 2
                CulvertManningN(CulvNo) = My.Settings.nvCorAlum
            Case 3
                CulvertManningN(CulvNo) = My.Settings.nvPVC
            Case 4
                CulvertManningN(CulvNo) = My.Settings.nvHDPE
            Case 5
                CulvertManningN(CulvNo) = My.Settings.nvCorPoly
        End Select

        CuCurrentCalc(CulvNo) = False
        INeedSaved = True
        NPoints(CulvNo) = Nothing

        UpdateCulvOutputGrid()
        ' If either section dimension is still unset, only the section diagram is drawn instead of
        ' the full plot set.
        If PSpan(CulvNo) = Nothing Or PRise(CulvNo) = Nothing Then
            PlotCulvSecDiagram()
        Else
            PlotDirectorCulv()
        End If
        CulvInputGrid.Select(5, 0, False)
    End Sub

    Private Sub CulvInputGrid_SelectionChanged(ByVal sender As Object, ByVal e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles CulvInputGrid.SelectionChanged

        Dim row As Integer = CulvInputGrid.Selection.TopRow
        'blankrows: 1,12,18,23,26
        If row = 1 Or row = 12 Or row = 18 Or row = 23 Or row = 26 Then
            Select Case row
                ' If the new row is below the row just left (LastRow), the user is moving down, so
                ' the selection goes one row further. Leaving row 11 for row 12 lands on 13, and
                ' leaving 13 for 12 lands on 11.
                Case > LastRow 'New row is > LastRow - moving down SKIP
                    CulvInputGrid.Select(row + 1, 0)
                    ' The local row is updated as well, so the diagram choice below uses the row
                    ' actually landed on.
                    row += 1
                Case Else 'moving up  SKIP
                    CulvInputGrid.Select(row - 1, 0)
                    row -= 1
            End Select
        End If

        ' No diagram is drawn while any of the four drop-downs is open.
        If CulvNv.IsDropDownOpen = True Or CulvShape.IsDropDownOpen = True Or CulvInlet.IsDropDownOpen = True Or CulvTw.IsDropDownOpen = True Then
            Exit Sub
        End If

        ' For most rows, a prompting diagram is shown only while that row's value is unset, so the
        ' current plot stays once data exists. Rows 0 and 27 to 30 always draw their diagram.
        Select Case row
            Case 0
                PlotCulvProfDiagram()
            Case 2
                If PSpan(CulvNo) = Nothing Or PRise(CulvNo) = Nothing Then PlotCulvSecDiagram()
            Case 3
                If PSpan(CulvNo) = Nothing Or PRise(CulvNo) = Nothing Then PlotCulvProfDiagram()
            Case 4
                If PSpan(CulvNo) = Nothing Or PRise(CulvNo) = Nothing Then PlotCulvSecDiagram()
            Case 5
                If PRise(CulvNo) = Nothing Then
                    PlotCulvSecDiagram()
                End If
            Case 6
                If PSpan(CulvNo) = Nothing Then PlotCulvSecDiagram()
            Case 7
                If InvD(CulvNo) = Nothing Then PlotCulvProfDiagram()
            Case 8
                If CulvLength(CulvNo) = Nothing Then PlotCulvProfDiagram()
            Case 9
                If InvU(CulvNo) = Nothing Then PlotCulvProfDiagram()
            Case 10
            Case 11 ' skew
                If SkewAng(CulvNo) = Nothing Then PlotCulvPlanDiagram()
            Case 13 'weir B and Z and TH
                If TopElev(CulvNo) = Nothing Then PlotCulvProfDiagram()
            Case 15
                If TopWidth(CulvNo) <= 0 Then
                    If TopType(CulvNo) = 0 Then PlotCulvProfDiagram() Else PlotCulvSecDiagram()
                End If
            Case 16
                If TopWidth(CulvNo) <= 0 Then PlotCulvProfDiagram()
            Case 17
                If CrestLength(CulvNo) = Nothing Then PlotCulvSecDiagram()
            Case 27, 28, 29, 30 ' invert drop, Motm scour 1,2,3
                PlotCulvScourDiagram()
        End Select

    End Sub

    Private Sub CulvInputGrid_SelectionChanging(ByVal sender As Object, ByVal e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles CulvInputGrid.SelectionChanging

        ' SelectionChanging fires before the move, so this records the row being left for use by
        ' SelectionChanged.
        LastRow = CulvInputGrid.Selection.TopRow

    End Sub

    Private Sub CulvQcmb_DropDownClosed(sender As Object, e As EventArgs) Handles DischargeMethodBox.DropDownClosed
        CuQMethod(CulvNo) = DischargeMethodBox.SelectedIndex
        ' The grid is rebuilt first so that rows 20 to 22 show the fields for the new method
        ' before row 20 is selected.
        UpdateCulvInputGrid()
        CuCurrentCalc(CulvNo) = False
        INeedSaved = True
        NPoints(CulvNo) = Nothing
        UpdateCulvOutputGrid()
        PlotDirectorCulv()
        CulvInputGrid.Select(20, 0, False)
    End Sub

    Private Sub CulvTw_DropDownClosed(sender As Object, e As EventArgs) Handles CulvTw.DropDownClosed
        ' The starting condition is kept as the item's text and compared by string here and in row
        ' 27.
        StartHG(CulvNo) = CulvTw.SelectedItem
        If StartHG(CulvNo) = "Known Elevation" Then
            ' Row 25 is shown and editable only for "Known Elevation". Hiding it does not clear
            ' the stored KnownElev.
            CulvInputGrid.Rows(25).Visible = True
            CulvInputGrid.Rows(25).IsReadOnly = False
            CulvInputGrid.Select(25, 0, False)
        Else
            CulvInputGrid.Rows(25).Visible = False
            CulvInputGrid.Rows(25).IsReadOnly = True
            CulvInputGrid.Select(24, 0, False)
        End If
        CuCurrentCalc(CulvNo) = False
        INeedSaved = True
        NPoints(CulvNo) = Nothing
        UpdateCulvOutputGrid()
        PlotDirectorCulv()
    End Sub

    Private Sub ButCulvClr_Click(sender As Object, e As RoutedEventArgs) Handles ButCulvClr.Click
        Msg = "Clear data for Culvert " & Format(CulvNo, "#0") & "?"
        Dim Result = MessageBox.Show(Msg, "Clear Data Grid ", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' The MessageBox result is compared with vbNo and vbYes. Only Yes clears the culvert, and
        ' the clear goes through ClearCulvert for the current CulvNo.
        Select Case Result
            Case vbNo
                Exit Sub
            Case vbYes
                ClearCulvert(CulvNo)
        End Select
    End Sub


End Class
