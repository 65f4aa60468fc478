' Lets the user step the selected pond's storage geometry up or down one grid row at a time,
' recomputes storage, and redraws an outlet headwall on the schematic. The pond index Rno, the
' storage type StorageIndex and the selected PondGrid row together pick the value that changes.
' Each step button checks the pond name first, then picks the step size, changes and clamps the
' value, and zeroes slot 0 of the per-index result arrays. After that it recomputes storage and
' rebuilds the grids and plots. The headwall drawing reads the outlet-1 culvert arrays and writes
' the shared X1, X2, Y1 and Y2 coordinates before adding a closed rectangle to SchematicDiagram.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Every control is first reset to regular weight, so a button stays bold only if the current
    ''' pond Rno still has data for it. Culvert slot 1 bolds the culvert button, slot 5 bolds the
    ''' perforated button, and any other slot bolds the orifice drop-down. A weir of type "Riser"
    ''' bolds the riser button, and any other weir type bolds the weir drop-down.
    ''' </summary>
    Private Sub HighlightOutletsButs()

        OutletsCulvBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OutletsRiserBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OutletsExfilBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OutletsPerfBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OutletsUserBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OutletsTailBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        OrificeDropDown.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")
        WeirDropDown.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")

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
        ' Any nonzero exfiltration rate, negative included, counts as set, while the tail value
        ' must be strictly positive.
        If ExfilRate(Rno) <> 0 Then
            OutletsExfilBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI Bold")
        End If
        If Tail(Rno) > 0 Then
            OutletsTailBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI Bold")
        End If
        For i = 1 To PondPts
            ' One pond point with a positive known discharge is enough to mark user-defined
            ' outflow, so the loop stops at the first match.
            If KnownQ(i, Rno) > 0 Then
                OutletsUserBut.FontFamily = New System.Windows.Media.FontFamily("Segoe UI Bold")
                Exit For
            End If
        Next

    End Sub


    Private Sub ButIncPond_Click(sender As Object, e As RoutedEventArgs) Handles ButIncPond.Click

        ' A pond name is required before any value changes. The name is stored in Rv(Rno), and the
        ' combo is reselected at Rno - 1 because the combo index starts at zero and pond numbers
        ' start at one.
        If PondName.Text = "" Then
            MessageBox.Show("Please enter a Name for this pond", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            PondName.Focus()
            Exit Sub
        Else
            Rv(Rno) = PondName.Text
            ReloadPondCombo()
            PondNocmb.SelectedIndex = Rno - 1
            Title = "Pond No. " & Rno.ToString
            If Rv(Rno) <> "" Then Title = Title & " : " & Rv(Rno)
        End If

        ' Step size is IIncr, times 10 with Shift or times 100 with Ctrl, and Shift wins when both
        ' are held. For example, IIncr 0.1 gives steps of 0.1, 1.0 or 10.
        Dim Incr As Single = IIncr
        If My.Computer.Keyboard.ShiftKeyDown = True Then
            Incr = IIncr * 10
        ElseIf My.Computer.Keyboard.CtrlKeyDown = True Then
            Incr = IIncr * 100
        End If

        ' The meaning of the selected row depends on StorageIndex and, for underground storage, on
        ' UGByManuf, so the same row number edits different values in each branch.
        Dim RowClicked As Integer = PondGrid.Selection.Row
        Select Case StorageIndex
            ' Storage types 0 and 3 have no steppable rows, so the click beeps and changes
            ' nothing.
            Case 0, 3
                Beep()
                Exit Sub
            Case 1
                Select Case RowClicked
                    Case 1
                        BtmBtmElev(Rno) = BtmBtmElev(Rno) + Incr
                    Case 2
                        BtmLength(Rno) = BtmLength(Rno) + Incr
                    Case 3
                        BtmWidth(Rno) = BtmWidth(Rno) + Incr
                    Case 4
                        BtmSS(Rno) = BtmSS(Rno) + Incr
                    Case 5
                        BtmDepth(Rno) = BtmDepth(Rno) + Incr
                    Case Else
                        Beep()
                        Exit Sub
                End Select

            Case 2
                ' In the manufacturer layout, counts and clearances step by exactly 1 whatever
                ' keys are held; only the encasement elevation uses Incr. The spanning count is
                ' capped at Nb, so it can never exceed the number of rows.
                If UGByManuf(Rno) = True Then
                    Select Case RowClicked
                        Case 5      'Rows
                            Nb(Rno) = Nb(Rno) + 1
                        Case 7      '# Spanning
                            UGRows(Rno) = UGRows(Rno) + 1
                            If UGRows(Rno) > Nb(Rno) Then UGRows(Rno) = Nb(Rno)
                        Case 8      'Spacing
                            UGSpacing(Rno) = UGSpacing(Rno) + 1
                        Case 9      'Above
                            UGAbove(Rno) = UGAbove(Rno) + 1
                        Case 10      'Below
                            UGBelow(Rno) = UGBelow(Rno) + 1
                        Case 11      'Sides
                            UGSides(Rno) = UGSides(Rno) + 1
                        Case 12      'Ends
                            UGEnds(Rno) = UGEnds(Rno) + 1
                        Case 14     'Encasement BtmElev
                            UGEncElev(Rno) = UGEncElev(Rno) + Incr
                        Case Else
                            Beep()
                            Exit Sub
                    End Select
                Else        'generic
                    Select Case RowClicked
                        Case 1
                            UGInv(Rno) = UGInv(Rno) + Incr
                        Case 2
                            UGRise(Rno) = UGRise(Rno) + Incr
                            ' For a circular shape, rise and span are kept equal, so stepping
                            ' either one moves both.
                            If UGShape(Rno) = "Circular" Then UGSpan(Rno) = UGRise(Rno)
                        Case 4
                            UGSpan(Rno) = UGSpan(Rno) + Incr
                            If UGShape(Rno) = "Circular" Then UGRise(Rno) = UGSpan(Rno)
                        Case 5
                            UGLength(Rno) = UGLength(Rno) + Incr
                        Case 6      'Rows
                            Nb(Rno) = Nb(Rno) + 1
                        Case 7      'Slope
                            UGSlope(Rno) = UGSlope(Rno) + Incr
                        Case 10      'BtmElev
                            UGEncElev(Rno) = UGEncElev(Rno) + Incr
                        Case 11      'Width
                            UGEncWidth(Rno) = UGEncWidth(Rno) + Incr
                        Case 12      'Height
                            UGEncHt(Rno) = UGEncHt(Rno) + Incr
                        Case Else
                            Beep()
                            Exit Sub
                    End Select
                End If
        End Select

        ' Slot 0 of Qpk, Mstor and Mel is zeroed for every active index from 1 to Idf before
        ' storage is recomputed from the new geometry.
        For i = 1 To Idf
            If ActiveP(i) = True Then
                Qpk(0, i) = 0
                Mstor(0, i) = 0
                Mel(0, i) = 0
            End If
        Next

        Select Case StorageIndex
            Case 1
                ' The storage type is marked in use, and its base elevation is set from the bottom
                ' elevation before CalcBBSSStorage and ComputeIntermediate run.
                StorageType(StorageIndex, Rno) = True
                Elev(StorageIndex, 0, Rno) = BtmBtmElev(Rno)
                CalcBBSSStorage()
                ComputeIntermediate()
            Case 2
                IsEditingUGLay = False
                StorageType(StorageIndex, Rno) = True
                If UGByManuf(Rno) = True Then
                    ' Encasement height and invert are derived from the inch clearances. For
                    ' example, with InchesPerFt of 12, below 6, rise 30 and above 12 give a height
                    ' of 48 / 12 = 4.0 ft, and an encasement elevation of 100 gives an invert of
                    ' 100.5.
                    UGEncHt(Rno) = (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
                    UGInv(Rno) = UGEncElev(Rno) + UGBelow(Rno) / InchesPerFt
                    StorageType(StorageIndex, Rno) = True
                    Elev(StorageIndex, 0, Rno) = UGEncElev(Rno)
                    CalcUGStorManuf()
                    ComputeIntermediate()
                Else
                    ' The header flag is read from grid cell (8,0) only when there is more than
                    ' one row; with Nb of 1 or less it is forced off.
                    UGShape(Rno) = cmbShape.SelectedItem
                    If Nb(Rno) <= 1 Then
                        Header(Rno) = False
                    Else
                        Header(Rno) = PondGrid(8, 0)
                    End If
                    UGEncasement(Rno) = PondGrid(9, 0)
                    ' These encasement checks run after the step has already been applied. On
                    ' failure the stepped value stays stored, but storage is not recomputed and
                    ' the grids are not rebuilt.
                    If UGEncElev(Rno) > UGInv(Rno) And UGEncasement(Rno) = True Then
                        MessageBox.Show("Encasement bottom elevation must be <= " & Format(UGInv(Rno), UnitFormat) & UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                    If UGEncWidth(Rno) < UGSpan(Rno) And UGEncasement(Rno) = True Then
                        MessageBox.Show("Encasement Width must be >= Span", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                    If UGEncHt(Rno) + UGEncElev(Rno) < UGInv(Rno) + UGRise(Rno) And UGEncasement(Rno) = True Then
                        MessageBox.Show("Top of Encasement is below top of chamber(s)", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                    CalcUGStorage()
                    ComputeIntermediate()
                End If
        End Select

        ' The plan schematic is redrawn only on tab 2 and only for storage types below 2.
        If PondTab.SelectedIndex = 2 And StorageIndex < 2 Then PlotPondSchematicPlan()

        ' The next-step button is enabled for every storage type except 0 and 3.
        If StorageIndex <> 0 And StorageIndex <> 3 Then
            NextStep3But.IsEnabled = True
        Else
            NextStep3But.IsEnabled = False
        End If
        ' On tab 4, underground storage is redrawn as a section or a plan layout according to
        ' SectionView, using the manufacturer or generic layout routine.
        If StorageIndex = 2 And PondTab.SelectedIndex = 4 Then
            If UGByManuf(Rno) = True Then
                If SectionView = False Then DrawUGLayout() Else DrawUGSection()
            Else
                If SectionView = False Then DrawUGGenericLayout() Else DrawUGSection()
            End If
        End If
        ' After flagging the project for saving and rebuilding input, table and stage-storage
        ' plot, focus and selection return to the same row, so repeated clicks keep stepping the
        ' same value.
        INeedSaved.ProjectFile = True
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()
        PondGrid.Focus()
        PondGrid.Select(RowClicked, 0)
        HGLOn = False

    End Sub

    ''' <summary>
    ''' Mirrors the increment handler but subtracts the step and clamps the result. Types 0 and 3
    ''' leave silently here instead of beeping.
    ''' </summary>
    Private Sub ButDecPond_Click(sender As Object, e As RoutedEventArgs) Handles ButDecPond.Click

        If PondName.Text = "" Then
            MessageBox.Show("Please enter a Name for this pond", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            PondName.Focus()
            Exit Sub
        Else
            Rv(Rno) = PondName.Text
            ReloadPondCombo()
            PondNocmb.SelectedIndex = Rno - 1
            Title = "Pond No. " & Rno.ToString
            If Rv(Rno) <> "" Then Title = Title & " : " & Rv(Rno)
        End If

        Dim Incr As Single = IIncr
        If My.Computer.Keyboard.ShiftKeyDown = True Then
            Incr = IIncr * 10
        ElseIf My.Computer.Keyboard.CtrlKeyDown = True Then
            Incr = IIncr * 100
        End If

        Dim RowClicked As Integer = PondGrid.Selection.Row
        Select Case StorageIndex
            Case 0
                Exit Sub
            Case 1
                Select Case RowClicked
                    Case 1
                        BtmBtmElev(Rno) = BtmBtmElev(Rno) - Incr
                        ' Elevation, length, width and depth that reach zero or below reset to one
                        ' base step IIncr, not to Incr, while side slope may reach 0. For example,
                        ' width 0.5 with IIncr 0.1 and Ctrl gives 0.5 - 10 = -9.5, which resets to
                        ' 0.1.
                        If BtmBtmElev(Rno) <= 0 Then BtmBtmElev(Rno) = IIncr
                    Case 2
                        BtmLength(Rno) = BtmLength(Rno) - Incr
                        If BtmLength(Rno) <= 0 Then BtmLength(Rno) = IIncr
                    Case 3
                        BtmWidth(Rno) = BtmWidth(Rno) - Incr
                        If BtmWidth(Rno) <= 0 Then BtmWidth(Rno) = IIncr
                    Case 4
                        BtmSS(Rno) = BtmSS(Rno) - Incr
                        If BtmSS(Rno) < 0 Then BtmSS(Rno) = 0
                    Case 5
                        BtmDepth(Rno) = BtmDepth(Rno) - Incr
                        If BtmDepth(Rno) <= 0 Then BtmDepth(Rno) = IIncr
                    Case Else
                        Beep()
                        Exit Sub
                End Select

            Case 2
                If UGByManuf(Rno) = True Then
                    Select Case RowClicked
                        Case 5      'Rows=Nb
                            Nb(Rno) = Nb(Rno) - 1
                            ' Rows can't drop below the spanning count or below 1, so Nb >= UGRows
                            ' >= 1 holds after either step.
                            If Nb(Rno) < UGRows(Rno) Then Nb(Rno) = UGRows(Rno)
                            If Nb(Rno) < 1 Then Nb(Rno) = 1
                        Case 7      '# Spanning
                            UGRows(Rno) = UGRows(Rno) - 1
                            If UGRows(Rno) < 1 Then UGRows(Rno) = 1
                        Case 8      'Spacing
                            UGSpacing(Rno) = UGSpacing(Rno) - 1
                            ' Clearances and spacing floor at IIncr, even though they step down by
                            ' a fixed 1.
                            If UGSpacing(Rno) < IIncr Then UGSpacing(Rno) = IIncr
                        Case 9      'Above
                            UGAbove(Rno) = UGAbove(Rno) - 1
                            If UGAbove(Rno) < IIncr Then UGAbove(Rno) = IIncr
                        Case 10      'Below
                            UGBelow(Rno) = UGBelow(Rno) - 1
                            If UGBelow(Rno) < IIncr Then UGBelow(Rno) = IIncr
                        Case 11      'Sides
                            UGSides(Rno) = UGSides(Rno) - 1
                            If UGSides(Rno) < IIncr Then UGSides(Rno) = IIncr
                        Case 12      'Ends
                            UGEnds(Rno) = UGEnds(Rno) - 1
                            If UGEnds(Rno) < IIncr Then UGEnds(Rno) = IIncr
                        Case 14      'Encasement BtmElev
                            UGEncElev(Rno) = UGEncElev(Rno) - Incr
                            If UGEncElev(Rno) < IIncr Then UGEncElev(Rno) = IIncr
                        Case Else
                            Beep()
                            Exit Sub
                    End Select

                Else        'generic
                    Select Case RowClicked
                        Case 1
                            UGInv(Rno) = UGInv(Rno) - Incr
                            ' A negative invert resets to IIncr. With encasement on, an invert
                            ' below the encasement bottom is raised to it and written back to cell
                            ' (1,0), and the handler exits before recomputing storage.
                            If UGInv(Rno) < 0 Then UGInv(Rno) = IIncr
                            If UGInv(Rno) < UGEncElev(Rno) And UGEncasement(Rno) = True Then
                                MessageBox.Show("Chamber invert elevation must be >= " & Format(UGEncElev(Rno), UnitFormat) & UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                                UGInv(Rno) = UGEncElev(Rno)
                                PondGrid(1, 0) = Format(UGInv(Rno), UnitFormat)
                                PondGrid.Focus()
                                PondGrid.Select(1, 0, True)
                                Exit Sub
                            End If

                        Case 2
                            UGRise(Rno) = UGRise(Rno) - Incr
                            If UGRise(Rno) < 0 Then UGRise(Rno) = 0
                            If UGShape(Rno) = "Circular" Then UGSpan(Rno) = UGRise(Rno)
                        Case 4
                            UGSpan(Rno) = UGSpan(Rno) - Incr
                            If UGSpan(Rno) < 0 Then UGSpan(Rno) = 0
                            If UGShape(Rno) = "Circular" Then UGRise(Rno) = UGSpan(Rno)
                        Case 5
                            UGLength(Rno) = UGLength(Rno) - Incr
                            If UGLength(Rno) < 0 Then UGLength(Rno) = 0
                        Case 6      'Rows=Nb
                            Nb(Rno) = Nb(Rno) - 1
                            If Nb(Rno) < 1 Then Nb(Rno) = 1
                        Case 7      'Slope
                            UGSlope(Rno) = UGSlope(Rno) - Incr
                            If UGSlope(Rno) < 0 Then UGSlope(Rno) = 0
                        Case 10     'BtmElev
                            ' Encasement bottom elevation has no lower clamp here; the later check
                            ' only rejects it being above the invert.
                            UGEncElev(Rno) = UGEncElev(Rno) - Incr
                        Case 11      'Width
                            UGEncWidth(Rno) = UGEncWidth(Rno) - Incr
                            ' Encasement width can't drop below the span and height can't drop
                            ' below the rise; the later checks test the combined top elevation.
                            If UGEncWidth(Rno) < UGSpan(Rno) Then UGEncWidth(Rno) = UGSpan(Rno)
                        Case 12      'Height
                            UGEncHt(Rno) = UGEncHt(Rno) - Incr
                            If UGEncHt(Rno) < UGRise(Rno) Then UGEncHt(Rno) = UGRise(Rno)
                        Case Else
                            Beep()
                            Exit Sub
                    End Select
                End If
            Case 3
                Exit Sub
        End Select

        For i = 1 To Idf
            If ActiveP(i) = True Then
                Qpk(0, i) = 0
                Mstor(0, i) = 0
                Mel(0, i) = 0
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
                If UGByManuf(Rno) = True Then
                    UGEncHt(Rno) = (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
                    UGInv(Rno) = UGEncElev(Rno) + UGBelow(Rno) / InchesPerFt
                    StorageType(StorageIndex, Rno) = True
                    Elev(StorageIndex, 0, Rno) = UGEncElev(Rno)
                    CalcUGStorManuf()
                    ComputeIntermediate()
                Else
                    UGShape(Rno) = cmbShape.SelectedItem
                    If Nb(Rno) <= 1 Then
                        Header(Rno) = False
                    Else
                        Header(Rno) = PondGrid(8, 0)
                    End If
                    UGEncasement(Rno) = PondGrid(9, 0)
                    If UGEncElev(Rno) > UGInv(Rno) And UGEncasement(Rno) = True Then
                        MessageBox.Show("Encasement bottom elevation must be <= " & Format(UGInv(Rno), UnitFormat) & UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                    If UGEncWidth(Rno) < UGSpan(Rno) And UGEncasement(Rno) = True Then
                        MessageBox.Show("Encasement Width must be >= Span", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                    If UGEncHt(Rno) + UGEncElev(Rno) < UGInv(Rno) + UGRise(Rno) And UGEncasement(Rno) = True Then
                        MessageBox.Show("Top of Encasement is below top of chamber(s)", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                    CalcUGStorage()
                    ComputeIntermediate()
                End If
        End Select

        If PondTab.SelectedIndex = 2 And StorageIndex < 2 Then PlotPondSchematicPlan()

        If StorageIndex <> 0 And StorageIndex <> 3 Then
            NextStep3But.IsEnabled = True
        Else
            NextStep3But.IsEnabled = False
        End If
        If StorageIndex = 2 And PondTab.SelectedIndex = 4 Then
            If UGByManuf(Rno) = True Then
                If SectionView = False Then DrawUGLayout() Else DrawUGSection()
            Else
                If SectionView = False Then DrawUGGenericLayout() Else DrawUGSection()
            End If
        End If

        INeedSaved.ProjectFile = True
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()
        PondGrid.Focus()
        PondGrid.Select(RowClicked, 0)
        HGLOn = False

    End Sub

    ''' <summary>
    ''' Draws the outlet-1 structure as a filled rectangle centred horizontally at canvas X of Adj,
    ''' with height and width chosen by the current view.
    ''' </summary>
    Private Sub DrawHeadwall(ByVal Adj As Single, ByVal bX As Single, ByVal XTick As Integer, ByVal scx As Single)

        Dim P As New Path
        Dim Width As Single
        Dim Pd As String = ""
        Dim YTopOfWall As Single = 0

        P.ToolTip = CulvType(1, Rno) & " Structure"
        P.Stroke = System.Windows.Media.Brushes.Gray
        P.Fill = System.Windows.Media.Brushes.WhiteSmoke
        P.StrokeThickness = 2
        ' Hit testing is turned off while Resize is true, so the shape doesn't catch mouse input
        ' during a resize.
        If Resize = True Then P.IsHitTestVisible = False Else P.IsHitTestVisible = True

        ' In plan view the wall is thin, 0.5 * SIFeetFactor wide, and its vertical extent covers
        ' the barrels: CSN barrels of size CSS plus one more size, converted to feet and cut by 5
        ' percent. For example, CSS 24, CSN 3 and InchesPerFt 12 give (72 + 24) / 12 = 8 ft, then
        ' 7.6 ft centred on CenterY.
        If PlanView = True Then
            Width = 0.5 * SIFeetFactor
            Dim Span As Single = (CSS(1, Rno) * CSN(1, Rno) + CSS(1, Rno)) / InchesPerFt
            Span = Span * 0.95
            Y1 = YCanvas(CenterY + Span * 0.5)
            Y2 = YCanvas(CenterY - Span * 0.5)
            YTopOfWall = Y2
        Else        'Side view, x-sctn view
            ' The wall bottom sits at the invert, offset by the stroke thickness. The top is the
            ' invert plus 1.5 times the rise, capped at the top of the pond, but never below the
            ' crown. For example, invert 100, rise 24 and InchesPerFt 12 give 103, capped to 102
            ' by a pond top of 102; a pond top of 101.5 is raised back to the crown at 102.
            Y1 = YCanvas(CSI(1, Rno)) + P.StrokeThickness
            Dim HW As Single = CSI(1, Rno) + CSR(1, Rno) * 1.5 / InchesPerFt
            If HW > CurrentTopOfPond(Rno) Then
                HW = CurrentTopOfPond(Rno)
                If CSI(1, Rno) + CSR(1, Rno) / InchesPerFt > HW Then
                    HW = CSI(1, Rno) + CSR(1, Rno) / InchesPerFt
                End If
            End If
            Y2 = YCanvas(HW)
            YTopOfWall = Y2
            ' In cross-section view the width spans the barrels by the same formula as the plan
            ' height; in side view the wall is drawn thin.
            If SideView = False Then
                Width = CSS(1, Rno) / InchesPerFt * CSN(1, Rno) + CSS(1, Rno) / InchesPerFt
                Width = Width * 0.95
            Else
                Width = 0.5 * SIFeetFactor
            End If
        End If

        X1 = XCanvas(0 + Adj - Width * 0.5)
        X2 = XCanvas(0 + Adj + Width * 0.5)

        ' Coordinates use the invariant culture so the path string always has period decimals, as
        ' Geometry.Parse requires. The path runs up the left side, across the top, down the right
        ' side and back to the start.
        Pd = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        Pd = Pd & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Pd = Pd & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Pd = Pd & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        Pd = Pd & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

        P.Data = Geometry.Parse(Pd)
        SchematicDiagram.Children.Add(P)

    End Sub


End Class
