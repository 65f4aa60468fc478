' Handles three jobs for the pond design window: zooming the underground layout canvas with the
' mouse wheel, bolding outlet buttons whose outlet data is already filled in, and stepping the
' selected pond-grid value up or down. The two step handlers follow the same sequence. They store
' the pond name and title, choose a step from the modifier keys, and change the field tied to the
' selected grid row according to StorageIndex and UGByManuf. They then clear row 0 of Qpk, Mstor
' and Mel, recompute storage with a Calc routine followed by ComputeIntermediate, and redraw.
' Finally they flag the project file for saving and rebuild the input, table and stage-storage
' plot. Rno picks the current pond in every per-pond array, and xMinC, xMaxC, yMinC and yMaxC hold
' the view extents that the drawing routines read.
Imports System.Windows

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    'UG Layout


    Private Sub CanvasUGL_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles CanvasUGL.MouseWheel
        ' IsEditingUGLay is raised here before the redraw; the step handlers clear it again once
        ' storage has been recomputed.
        IsEditingUGLay = True

        ' The current width and height are captured before any extent changes, so each side moves
        ' by 5% of the old size. For example, with xMinC 0 and xMaxC 100, zooming out gives -5 to
        ' 105 and zooming in gives 5 to 95.
        DragDeltaX = xMaxC - xMinC
        DragDeltaY = yMaxC - yMinC

        ' A negative wheel delta widens the view and a positive one narrows it. A delta of zero
        ' changes nothing but still falls through to the redraw.
        If e.Delta < 0 Then
            'zoom out
            xMinC = xMinC - 0.05 * DragDeltaX
            xMaxC = xMaxC + 0.05 * DragDeltaX
            yMinC = yMinC - 0.05 * DragDeltaY
            yMaxC = yMaxC + 0.05 * DragDeltaY
        ElseIf e.Delta > 0 Then
            'zoom in
            If DragDeltaX <= 1.0# Or DragDeltaY <= 1.0# Then
                ' Zooming in is refused with a beep once either extent is 1.0 or less, so the view
                ' cannot collapse or invert. Or evaluates both sides, which is harmless here.
                Beep()
                Exit Sub
            End If
            xMinC = xMinC + 0.05 * DragDeltaX
            xMaxC = xMaxC - 0.05 * DragDeltaX
            yMinC = yMinC + 0.05 * DragDeltaY
            yMaxC = yMaxC - 0.05 * DragDeltaY
        End If
        ' Section view takes priority over the plan layout; the layout routine is then chosen by
        ' whether the pond uses a manufacturer system.
        If SectionView = True Then
            DrawUGSection()
            Exit Sub
        End If

        If UGByManuf(Rno) = True Then
            DrawUGLayout()
        Else
            DrawUGGenericLayout()
        End If
    End Sub


    ''' <summary>
    ''' Every control is first reset to regular Segoe UI, so a button that lost its data goes back
    ''' to normal. Only controls with current data for pond Rno are then bolded.
    ''' </summary>
    Private Sub HighlightOutletsButs()
        'highlight buttons with data
        OutletsCulvBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OutletsRiserBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OutletsExfilBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OutletsPerfBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OutletsUserBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OutletsTailBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OrificeDropDown.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        WeirDropDown.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")

        ' Outlet slot 1 drives the culvert button and slot 5 the perforated button. Any other
        ' filled culvert slot bolds the orifice drop-down. Weir slots bold the riser button only
        ' for the type "Riser", and the weir drop-down for any other type.
        For i = 1 To MaxOutlets
            If CulvType(i, Rno) <> Nothing Then
                If i = 1 Then
                    OutletsCulvBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI Bold")
                ElseIf i = 5 Then
                    OutletsPerfBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI Bold")
                Else
                    OrificeDropDown.FontFamily = New System.Windows.Media.FontFamily("Segoe UI Bold")
                End If
            End If
            If WType(i, Rno) <> Nothing Then
                If WType(i, Rno) = "Riser" Then
                    OutletsRiserBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI Bold")
                Else
                    WeirDropDown.FontFamily = New System.Windows.Media.FontFamily("Segoe UI Bold")
                End If
            End If

        Next
        ' Exfiltration counts as present for any nonzero rate, including a negative one. The tail
        ' and user-flow checks need a strictly positive value.
        If ExfilRate(Rno) <> 0.0! Then
            OutletsExfilBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI Bold")
        End If
        If Tail(Rno) > 0.0! Then
            OutletsTailBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI Bold")
        End If
        ' One positive KnownQ entry among the PondPts points is enough to bold the user button, so
        ' the loop stops at the first one.
        For i = 1 To PondPts
            If KnownQ(i, Rno) > 0.0! Then
                OutletsUserBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI Bold")
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Raises the value in the selected PondGrid row for pond Rno, then recomputes and redraws
    ''' everything that depends on it.
    ''' </summary>
    Private Sub ButIncPond_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButIncPond.Click

        ' Without a name nothing is changed at all, not even the title; focus moves to the name
        ' box.
        If PondName.Text = "" Then
            MessageBox.Show("Please enter a Name for this pond", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            PondName.Focus()
            Exit Sub
        End If

        'increments pond data
        Rv(Rno) = PondName.Text
        ' The combo is rebuilt so it shows the new name. Its index is Rno - 1 because Rno counts
        ' from 1 while the combo counts from 0.
        ReloadPondCombo()
        PondNocmb.SelectedIndex = Rno - 1
        Title = "Pond No. " & Rno.ToString
        If Rv(Rno) <> "" Then
            Title = Title & " : " & Rv(Rno)
        End If

        ' The step is IIncr, ten times that with Shift, or a hundred times with Ctrl; Shift wins
        ' if both keys are held. For example, with IIncr 0.1, Shift gives 1.0 and Ctrl gives 10.
        Dim Inc As Single = IIncr
        If My.Computer.Keyboard.ShiftKeyDown Then
            Inc = IIncr * 10.0!
        ElseIf My.Computer.Keyboard.CtrlKeyDown Then
            Inc = IIncr * 100.0!
        End If
        ' The grid row chooses which field changes, and the same row is reselected at the end so
        ' repeated clicks keep stepping it.
        Dim sel As Integer = PondGrid.Selection.Row
        Select Case StorageIndex
            ' StorageIndex 0 and 3 have no steppable fields, so the click beeps and leaves before
            ' any value or result is touched.
            Case 0, 3
                Beep()
                Exit Sub
            ' For StorageIndex 1, rows 1 to 5 map to bottom elevation, length, width, side slope
            ' and depth. Any other row beeps and returns with nothing changed.
            Case 1
                Select Case sel
                    Case 1
                        BtmBtmElev(Rno) = BtmBtmElev(Rno) + Inc
                    Case 2
                        BtmLength(Rno) = BtmLength(Rno) + Inc
                    Case 3
                        BtmWidth(Rno) = BtmWidth(Rno) + Inc
                    Case 4
                        BtmSS(Rno) = BtmSS(Rno) + Inc
                    Case 5
                        BtmDepth(Rno) = BtmDepth(Rno) + Inc
                    Case Else
                        Beep()
                        Exit Sub
                End Select
            Case 2
                ' In manufacturer mode, Nb and UGRows always step by 1 and the clearance and
                ' spacing fields by 1.0, whatever the modifier keys. Only row 14 uses Inc. UGAbove
                ' and UGBelow are later divided by InchesPerFt.
                If UGByManuf(Rno) = True Then
                    Select Case sel
                        Case 5
                            Nb(Rno) = Nb(Rno) + 1
                        Case 7
                            UGRows(Rno) = UGRows(Rno) + 1
                            ' UGRows is capped at Nb so there are never more rows than the count.
                            If UGRows(Rno) > Nb(Rno) Then
                                UGRows(Rno) = Nb(Rno)
                            End If
                        Case 8
                            UGSpacing(Rno) = UGSpacing(Rno) + 1.0!
                        Case 9
                            UGAbove(Rno) = UGAbove(Rno) + 1.0!
                        Case 10
                            UGBelow(Rno) = UGBelow(Rno) + 1.0!
                        Case 11
                            UGSides(Rno) = UGSides(Rno) + 1.0!
                        Case 12
                            UGEnds(Rno) = UGEnds(Rno) + 1.0!
                        Case 14
                            UGEncElev(Rno) = UGEncElev(Rno) + Inc
                        Case Else
                            Beep()
                            Exit Sub
                    End Select
                Else
                    ' In generic mode the rows map to different fields than in manufacturer mode.
                    ' When the shape is "Circular", a change to rise or span is copied to the
                    ' other so the two stay equal.
                    Select Case sel
                        Case 1
                            UGInv(Rno) = UGInv(Rno) + Inc
                        Case 2
                            UGRise(Rno) = UGRise(Rno) + Inc
                            If UGShape(Rno) = "Circular" Then
                                UGSpan(Rno) = UGRise(Rno)
                            End If
                        Case 4
                            UGSpan(Rno) = UGSpan(Rno) + Inc
                            If UGShape(Rno) = "Circular" Then
                                UGRise(Rno) = UGSpan(Rno)
                            End If
                        Case 5
                            UGLength(Rno) = UGLength(Rno) + Inc
                        Case 6
                            Nb(Rno) = Nb(Rno) + 1
                        Case 7
                            UGSlope(Rno) = UGSlope(Rno) + Inc
                        Case 10
                            UGEncElev(Rno) = UGEncElev(Rno) + Inc
                        Case 11
                            UGEncWidth(Rno) = UGEncWidth(Rno) + Inc
                        Case 12
                            UGEncHt(Rno) = UGEncHt(Rno) + Inc
                        Case Else
                            Beep()
                            Exit Sub
                    End Select
                End If
        End Select

        ' For each of the Idf indices whose ActiveP is set, row 0 of Qpk, Mstor and Mel is zeroed
        ' before storage is recomputed.
        For ic = 1 To Idf
            If ActiveP(ic) = True Then
                Qpk(0, ic) = 0.0!
                Mstor(0, ic) = 0.0!
                Mel(0, ic) = 0.0!
            End If
        Next

        Select Case StorageIndex
            Case 1
                ' The base elevation Elev(StorageIndex, 0, Rno) must be set to the bottom
                ' elevation before CalcBBSSStorage runs; ComputeIntermediate always follows the
                ' storage calculation.
                StorageType(StorageIndex, Rno) = True
                Elev(StorageIndex, 0, Rno) = BtmBtmElev(Rno)
                CalcBBSSStorage()
                ComputeIntermediate()

            Case 2
                IsEditingUGLay = False
                StorageType(StorageIndex, Rno) = True
                'UG
                If UGByManuf(Rno) = True Then
                    ' The enclosure height and invert are derived in feet from inch values. For
                    ' example, Below 6, Rise 30 and Above 12 with InchesPerFt 12 give UGEncHt = 48
                    ' / 12 = 4.0, and UGInv = UGEncElev + 0.5.
                    UGEncHt(Rno) = (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
                    UGInv(Rno) = UGEncElev(Rno) + UGBelow(Rno) / InchesPerFt

                    StorageType(StorageIndex, Rno) = True
                    Elev(StorageIndex, 0, Rno) = UGEncElev(Rno)

                    CalcUGStorManuf()
                    ComputeIntermediate()
                Else

                    ' Shape, header and encasement are read back from the combo and grid cells 8
                    ' and 9. The header flag is forced False whenever Nb is 1 or less.
                    UGShape(Rno) = cmbShape.SelectedItem

                    If Nb(Rno) <= 1.0! Then
                        Header(Rno) = False
                    Else
                        Header(Rno) = CBool(PondGrid.Item(8, 0))
                    End If

                    UGEncasement(Rno) = CBool(PondGrid.Item(9, 0))

                    ' If the encasement bottom sits above the invert, it is clamped to UGInv,
                    ' written to cell 10 and selected. The click then returns before
                    ' CalcUGStorage, so the recompute, redraw, save flag and table rebuild are all
                    ' skipped.
                    If UGEncElev(Rno) > UGInv(Rno) And UGEncasement(Rno) = True Then
                        MessageBox.Show("Encasement bottom elevation must be <= " & Format(UGInv(Rno), UnitFormat) & UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        UGEncElev(Rno) = UGInv(Rno)
                        PondGrid.Item(10, 0) = Format(UGInv(Rno), UnitFormat)
                        PondGrid.Focus()
                        PondGrid.Select(10, 0, True)
                        Exit Sub
                    End If

                    CalcUGStorage()
                    ComputeIntermediate()
                End If
        End Select

        ' The schematic plan is redrawn only for StorageIndex 1 while tab 2 is showing.
        If PondTab.SelectedIndex = 2 And StorageIndex = 1 Then
            PlotPondSchematicPlan()
        End If

        If StorageIndex = 0 Or StorageIndex = 3 Then
            NextStep3But.IsEnabled = False
        Else
            NextStep3But.IsEnabled = True
        End If

        ' The underground drawing is refreshed only while tab 4 is showing, using the same
        ' section-or-layout choice as the mouse wheel.
        If StorageIndex = 2 And PondTab.SelectedIndex = 4 Then
            If UGByManuf(Rno) = True Then
                If SectionView = False Then
                    DrawUGLayout()
                Else
                    DrawUGSection()
                End If
            Else
                If SectionView = False Then
                    DrawUGGenericLayout()
                Else
                    DrawUGSection()
                End If
            End If
        End If

        ' The save flag is set before the input panel, table and stage-storage plot are rebuilt
        ' from the updated arrays. Focus then returns to the grid on the same row.
        INeedSaved.ProjectFile = True
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()

        PondGrid.Focus()
        PondGrid.Select(sel, 0)
        HGLOn = False
    End Sub

    ''' <summary>
    ''' Mirrors the increment handler but lowers the selected value, clamping each field to its own
    ''' floor before storage is recomputed.
    ''' </summary>
    Private Sub ButDecPond_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButDecPond.Click

        'decrements pond data
        If PondName.Text = "" Then
            MessageBox.Show("Please enter a Name for this pond", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            PondName.Focus()
            Exit Sub
        End If

        Rv(Rno) = PondName.Text
        ReloadPondCombo()
        PondNocmb.SelectedIndex = Rno - 1
        Title = "Pond No. " & Rno.ToString
        If Rv(Rno) <> "" Then
            Title = Title & " : " & Rv(Rno)
        End If
        Dim Inc As Single = IIncr
        If My.Computer.Keyboard.ShiftKeyDown Then
            Inc = IIncr * 10.0!
        ElseIf My.Computer.Keyboard.CtrlKeyDown Then
            Inc = IIncr * 100.0!
        End If
        Dim sel As Integer = PondGrid.Selection.Row

        Select Case StorageIndex
            Case 0, 3
                Beep()
                Exit Sub
            Case 1
                Select Case sel
                    Case 1
                        BtmBtmElev(Rno) = BtmBtmElev(Rno) - Inc
                        ' A dimension that reaches zero or below is reset to IIncr, not to zero or
                        ' to the scaled step. For example, BtmLength 5 with IIncr 1 and Ctrl gives
                        ' -95, which becomes 1. Side slope alone may fall to exactly 0.
                        If BtmBtmElev(Rno) <= 0.0! Then
                            BtmBtmElev(Rno) = IIncr
                        End If
                    Case 2
                        BtmLength(Rno) = BtmLength(Rno) - Inc
                        If BtmLength(Rno) <= 0.0! Then
                            BtmLength(Rno) = IIncr
                        End If
                    Case 3
                        BtmWidth(Rno) = BtmWidth(Rno) - Inc
                        If BtmWidth(Rno) <= 0.0! Then
                            BtmWidth(Rno) = IIncr
                        End If
                    Case 4
                        BtmSS(Rno) = BtmSS(Rno) - Inc
                        If BtmSS(Rno) < 0.0! Then
                            BtmSS(Rno) = 0.0!
                        End If
                    Case 5
                        BtmDepth(Rno) = BtmDepth(Rno) - Inc
                        If BtmDepth(Rno) <= 0.0! Then
                            BtmDepth(Rno) = IIncr
                        End If
                    Case Else
                        Beep()
                        Exit Sub
                End Select
            Case 2
                If UGByManuf(Rno) = True Then
                    Select Case sel
                        ' Nb is held at or above UGRows and then at or above 1, so its floor is
                        ' the larger of the two.
                        Case 5
                            Nb(Rno) = Nb(Rno) - 1
                            If Nb(Rno) < UGRows(Rno) Then
                                Nb(Rno) = UGRows(Rno)
                            End If
                            If Nb(Rno) < 1.0! Then
                                Nb(Rno) = 1.0!
                            End If
                        Case 7
                            ' Lowering UGRows never changes Nb, and UGRows cannot go below 1.
                            UGRows(Rno) = UGRows(Rno) - 1
                            If UGRows(Rno) < 1 Then
                                UGRows(Rno) = 1
                            End If
                        Case 8
                            ' Spacing and clearances decrease by 1.0 and are floored at IIncr
                            ' rather than zero.
                            UGSpacing(Rno) = UGSpacing(Rno) - 1.0!
                            If UGSpacing(Rno) < IIncr Then
                                UGSpacing(Rno) = IIncr
                            End If
                        Case 9
                            UGAbove(Rno) = UGAbove(Rno) - 1.0!
                            If UGAbove(Rno) < IIncr Then
                                UGAbove(Rno) = IIncr
                            End If
                        Case 10
                            UGBelow(Rno) = UGBelow(Rno) - 1.0!
                            If UGBelow(Rno) < IIncr Then
                                UGBelow(Rno) = IIncr
                            End If
                        Case 11
                            UGSides(Rno) = UGSides(Rno) - 1.0!
                            If UGSides(Rno) < IIncr Then
                                UGSides(Rno) = IIncr
                            End If
                        Case 12
                            UGEnds(Rno) = UGEnds(Rno) - 1.0!
                            If UGEnds(Rno) < IIncr Then
                                UGEnds(Rno) = IIncr
                            End If
                        Case 14
                            ' In manufacturer mode the encasement elevation steps by Inc but
                            ' cannot fall below IIncr.
                            UGEncElev(Rno) = UGEncElev(Rno) - Inc
                            If UGEncElev(Rno) < IIncr Then
                                UGEncElev(Rno) = IIncr
                            End If
                        Case Else
                            Beep()
                            Exit Sub
                    End Select
                Else
                    Select Case sel
                        Case 1
                            ' A negative invert resets to IIncr. The encasement flag checked next
                            ' is the stored value from before this click, since it is read from
                            ' grid cell 9 only later. If the invert falls below the encasement
                            ' bottom, it is clamped and the click returns before any recompute.
                            UGInv(Rno) = UGInv(Rno) - Inc
                            If UGInv(Rno) < 0.0! Then
                                UGInv(Rno) = IIncr
                            End If
                            If UGInv(Rno) < UGEncElev(Rno) And UGEncasement(Rno) = True Then
                                MessageBox.Show("Chamber invert elevation must be >= " & Format(UGEncElev(Rno), UnitFormat) & UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                UGInv(Rno) = UGEncElev(Rno)
                                PondGrid.Item(1, 0) = Format(UGInv(Rno), UnitFormat)
                                PondGrid.Focus()
                                PondGrid.Select(1, 0, True)
                                Exit Sub
                            End If
                        Case 2
                            ' Rise and span stop at zero, and a circular shape keeps them equal as
                            ' in the increment handler.
                            UGRise(Rno) = UGRise(Rno) - Inc
                            If UGRise(Rno) < 0.0! Then
                                UGRise(Rno) = 0.0!
                            End If
                            If UGShape(Rno) = "Circular" Then
                                UGSpan(Rno) = UGRise(Rno)
                            End If
                        Case 4
                            UGSpan(Rno) = UGSpan(Rno) - Inc
                            If UGSpan(Rno) < 0.0! Then
                                UGSpan(Rno) = 0.0!
                            End If
                            If UGShape(Rno) = "Circular" Then
                                UGRise(Rno) = UGSpan(Rno)
                            End If
                        Case 5
                            UGLength(Rno) = UGLength(Rno) - Inc
                            If UGLength(Rno) < 0.0! Then
                                UGLength(Rno) = 0.0!
                            End If
                        Case 6
                            Nb(Rno) = Nb(Rno) - 1
                            If Nb(Rno) < 1.0! Then
                                Nb(Rno) = 1.0!
                            End If
                        Case 7
                            UGSlope(Rno) = UGSlope(Rno) - Inc
                            If UGSlope(Rno) < 0.0! Then
                                UGSlope(Rno) = 0.0!
                            End If
                        Case 10
                            ' The generic encasement elevation has no lower bound; the later
                            ' encasement check limits it only from above.
                            UGEncElev(Rno) = UGEncElev(Rno) - Inc
                        Case 11
                            UGEncWidth(Rno) = UGEncWidth(Rno) - Inc
                            ' The encasement width cannot shrink below the span, nor the
                            ' encasement height below the rise.
                            If UGEncWidth(Rno) < UGSpan(Rno) Then
                                UGEncWidth(Rno) = UGSpan(Rno)
                            End If
                        Case 12
                            UGEncHt(Rno) = UGEncHt(Rno) - Inc
                            If UGEncHt(Rno) < UGRise(Rno) Then
                                UGEncHt(Rno) = UGRise(Rno)
                            End If
                        Case Else
                            Beep()
                            Exit Sub
                    End Select
                End If
        End Select

        ' Results in row 0 are cleared exactly as in the increment handler, and only after the
        ' clamping above has run.
        For ic = 1 To Idf
            If ActiveP(ic) = True Then
                Qpk(0, ic) = 0.0!
                Mstor(0, ic) = 0.0!
                Mel(0, ic) = 0.0!
            End If
        Next

        Select Case StorageIndex
            Case 1
                StorageType(StorageIndex, Rno) = True
                Elev(StorageIndex, 0, Rno) = BtmBtmElev(Rno)
                CalcBBSSStorage()
                ComputeIntermediate()

            Case 2
                IsEditingUGLay = False
                StorageType(StorageIndex, Rno) = True

                'UG
                If UGByManuf(Rno) = True Then
                    ' The manufacturer-mode enclosure height and invert are recomputed here from
                    ' the possibly lowered inch values, before CalcUGStorManuf runs.
                    UGEncHt(Rno) = (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
                    UGInv(Rno) = UGEncElev(Rno) + UGBelow(Rno) / InchesPerFt

                    StorageType(StorageIndex, Rno) = True
                    Elev(StorageIndex, 0, Rno) = UGEncElev(Rno)

                    CalcUGStorManuf()
                    ComputeIntermediate()
                Else
                    UGShape(Rno) = cmbShape.SelectedItem
                    If Nb(Rno) <= 1.0! Then
                        Header(Rno) = False
                    Else
                        Header(Rno) = CBool(PondGrid.Item(8, 0))
                    End If
                    UGEncasement(Rno) = CBool(PondGrid.Item(9, 0))

                    ' Lowering UGEncElev cannot newly trip this check; it trips only when the
                    ' stored encasement bottom was already above UGInv.
                    If UGEncElev(Rno) > UGInv(Rno) And UGEncasement(Rno) = True Then
                        MessageBox.Show("Encasement bottom elevation must be <= " & Format(UGInv(Rno), UnitFormat) & UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        UGEncElev(Rno) = UGInv(Rno)
                        PondGrid.Item(10, 0) = Format(UGInv(Rno), UnitFormat)
                        PondGrid.Focus()
                        PondGrid.Select(10, 0, True)
                        Exit Sub
                    End If

                    CalcUGStorage()
                    ComputeIntermediate()
                End If

        End Select

        If PondTab.SelectedIndex = 2 And StorageIndex = 1 Then
            PlotPondSchematicPlan()
        End If

        If StorageIndex = 0 Or StorageIndex = 3 Then
            NextStep3But.IsEnabled = False
        Else
            NextStep3But.IsEnabled = True
        End If

        If StorageIndex = 2 And PondTab.SelectedIndex = 4 Then
            If UGByManuf(Rno) = True Then
                If SectionView = False Then
                    DrawUGLayout()
                Else
                    DrawUGSection()
                End If
            Else
                If SectionView = False Then
                    DrawUGGenericLayout()
                Else
                    DrawUGSection()
                End If
            End If
        End If

        INeedSaved.ProjectFile = True
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()

        PondGrid.Focus()
        ' Reselecting the same row lets repeated clicks keep lowering the same field.
        PondGrid.Select(sel, 0)
        HGLOn = False
    End Sub

End Class
