' Keeps the numbered hydrograph table, held in parallel arrays indexed by hydrograph number, in
' step with the icons on the drawing canvas. An insert shifts every slot from the insertion point
' one place down with MoveHydrographDown, working from the last slot backward, then blanks the
' freed slot and rebuilds icons, connections and the grid. MoveHydrographUp is the matching
' one-place shift toward lower numbers. Both shifts renumber the inflow and junction references
' they carry, reading the shared HNo as the slot being inserted or removed, so HNo must be set
' before they run. btnCopy_Click only records a single runoff hydrograph in CopyHyd, and
' SizeCanvas grows the canvas to fit the farthest icon.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '----------------------------------------------------------------------------------------------------------------------------

    Public Sub MoveHydrographUp(ByVal X As Integer)

        ' Copies slot X into slot X - 1. Y is not declared here, so it stays set to X - 1 after
        ' the call. Links are renumbered first, by the type of X, before the plain fields are
        ' copied.
        Y = X - 1

        Select Case HydType(X)
            Case "Pond Route", "Reach", "Diversion1", "Diversion2"
                ' A second inflow is kept only when PondConnect is set and InflowB names a
                ' hydrograph. References above HNo drop by one, a reference to HNo itself becomes
                ' 0 because that slot is going away, and lower ones are kept: with HNo = 5,
                ' InflowB 7 becomes 6, 5 becomes 0 and 3 stays 3.
                If (PondConnect(X) = True) And (InflowB(X) > 0) Then
                    If InflowB(X) > HNo Then
                        InflowB(Y) = InflowB(X) - 1
                    ElseIf InflowB(X) = HNo Then
                        InflowB(Y) = 0
                    Else
                        InflowB(Y) = InflowB(X)
                    End If
                Else
                    InflowB(Y) = 0
                End If
                ' Like InflowB, an InflowA equal to HNo is dropped to 0.
                If InflowA(X) > HNo Then
                    InflowA(Y) = InflowA(X) - 1
                ElseIf InflowA(X) = HNo Then
                    InflowA(Y) = 0
                Else
                    InflowA(Y) = InflowA(X)
                End If

            Case "Junction"
                Dim Z As Integer
                ' ComboSel holds a row per hydrograph and a flag column per hydrograph. Columns
                ' below HNo stay put and the rest shift left by one, dropping column HNo: with HNo
                ' = 5, column 6 of the row now holds the old column 7. The loop stops at MaxHyd -
                ' 1 because it reads column Z + 1.
                For Z = 1 To MaxHyd - 1
                    If Z < HNo Then
                        ComboSel(Y, Z) = ComboSel(X, Z)
                    Else
                        ComboSel(Y, Z) = ComboSel(X, Z + 1)
                    End If
                Next
                ' After the move the junction's own number is Y, so its flag for itself is cleared
                ' and a junction never lists itself.
                ComboSel(Y, Y) = False

            ' Other types keep InflowA without renumbering. Neither this branch nor the Junction
            ' branch writes InflowB(Y), so slot Y keeps whatever InflowB it held before.
            Case Else
                InflowA(Y) = InflowA(X)
        End Select

        ' From here on every field is a straight copy. A new per-hydrograph array must be added
        ' here and in MoveHydrographDown, or it will stay behind when entries shift.
        HydType(Y) = HydType(X)
        HydName(Y) = HydName(X)
        XCoord(Y) = XCoord(X)
        YCoord(Y) = YCoord(X)
        AR(Y) = AR(X)
        BS(Y) = BS(X)
        Hyl(Y) = Hyl(X)
        CN(Y) = CN(X)
        ALF(Y) = ALF(X)
        RLF(Y) = RLF(X)
        ' Arrays with a second index are copied for indices 1 to Idf only; index 0 is not moved.
        For AD = 1 To Idf
            MRQT(Y, AD) = MRQT(X, AD)
            MRSDF(Y, AD) = MRSDF(X, AD)
            MRStor(Y, AD) = MRStor(X, AD)
            Intens(Y, AD) = Intens(X, AD)
        Next
        MalcomCN(Y) = MalcomCN(X)
        TcMethod(Y) = TcMethod(X)
        Tc(Y) = Tc(X)
        Lag(Y) = Lag(X)
        HydNamePrefix(Y) = HydNamePrefix(X)
        For AD = 1 To Idf
            Qpk(Y, AD) = Qpk(X, AD)
            Tpk(Y, AD) = Tpk(X, AD)
            Vol(Y, AD) = Vol(X, AD)
            CenterOfMass(Y, AD, 0) = CenterOfMass(X, AD, 0)
            CenterOfMass(Y, AD, 1) = CenterOfMass(X, AD, 1)
        Next

        'Composite Input
        For AD = 1 To MaxComposite
            CompDesc(Y, AD) = CompDesc(X, AD)
            CompA(Y, AD) = CompA(X, AD)
            CompCN(Y, AD) = CompCN(X, AD)
        Next
        UseWeightedVol(Y) = UseWeightedVol(X)

        'Rational Input moves with place holding above

        'Channel & Sheet Flow Input
        For J = 1 To 3
            SheetDescr(Y, J) = SheetDescr(X, J)
            SheetNv(Y, J) = SheetNv(X, J)
            SheetFl(Y, J) = SheetFl(X, J)
            SheetPrecip(Y, J) = SheetPrecip(X, J)
            SheetSlope(Y, J) = SheetSlope(X, J)
            ShallowFl(Y, J) = ShallowFl(X, J)
            ShallowSlope(Y, J) = ShallowSlope(X, J)
            ShallowSurface(Y, J) = ShallowSurface(X, J)
            ChannelArea(Y, J) = ChannelArea(X, J)
            ChannelWp(Y, J) = ChannelWp(X, J)
            ChannelSlope(Y, J) = ChannelSlope(X, J)
            ChannelNv(Y, J) = ChannelNv(X, J)
            ChannelFl(Y, J) = ChannelFl(X, J)
        Next

        'Reach Input
        ReachX(Y) = ReachX(X)
        ReachM(Y) = ReachM(X)
        ReachMethod(Y) = ReachMethod(X)
        ReachNv(Y) = ReachNv(X)

        'Reach Input
        Cv(Y) = Cv(X)
        ReachType(Y) = ReachType(X)
        Cl(Y) = Cl(X)
        For AD = 1 To Idf
            AveVelocity(Y, AD) = AveVelocity(X, AD)
            Rcf(Y, AD) = Rcf(X, AD)
        Next
        Rn(Y) = Rn(X)
        StartElev(Y) = StartElev(X)
        RoutOpt(Y) = RoutOpt(X)

        'Outflow Storage Input

        For AD = 1 To Idf
            Mel(Y, AD) = Mel(X, AD)
            Mstor(Y, AD) = Mstor(X, AD)
            MaxRiser(Y, AD) = MaxRiser(X, AD)
            FPFixedTW(Y, AD) = FPFixedTW(X, AD)
        Next

        LowerRn(Y) = LowerRn(X)
        PondConnect(Y) = PondConnect(X)

        For AD = 1 To Idf
            InMEL(Y, AD) = InMEL(X, AD)
            InMSTOR(Y, AD) = InMSTOR(X, AD)
            InQPK(Y, AD) = InQPK(X, AD)
            ' InH and IEvT are copied from point 0, while Hyd below starts at point 1, so Hyd
            ' point 0 is not moved.
            For I = 0 To Pts
                InH(I, Y, AD) = InH(I, X, AD)
                IEvT(I, Y, AD) = IEvT(I, X, AD)
            Next
        Next

        'Diversion Input moves with place holding above
        DivertMethod(Y) = DivertMethod(X)
        DivertQ(Y) = DivertQ(X)
        DivertRatio(Y) = DivertRatio(X)
        DivertStruct(Y) = DivertStruct(X)
        DivertVol(Y) = DivertVol(X)

        For AD = 1 To Idf
            For J = 1 To Pts
                Hyd(J, Y, AD) = Hyd(J, X, AD)
            Next
        Next

    End Sub

    '----------------------------------------------------------------------------------------------------------------------------

    Public Sub MoveHydrographDown(ByVal X As Integer)

        ' Copies slot X - 1 into slot X, the reverse of MoveHydrographUp. btnInsert_Click calls it
        ' from MaxHyd downward so each source is read before it is overwritten.
        HydType(X) = HydType(X - 1)
        HydName(X) = HydName(X - 1)
        XCoord(X) = XCoord(X - 1)
        YCoord(X) = YCoord(X - 1)
        AR(X) = AR(X - 1)
        BS(X) = BS(X - 1)
        Hyl(X) = Hyl(X - 1)
        CN(X) = CN(X - 1)
        ALF(X) = ALF(X - 1)
        RLF(X) = RLF(X - 1)
        For AD = 1 To Idf
            MRQT(X, AD) = MRQT(X - 1, AD)
            MRSDF(X, AD) = MRSDF(X - 1, AD)
            MRStor(X, AD) = MRStor(X - 1, AD)
            Intens(X, AD) = Intens(X - 1, AD)
        Next
        MalcomCN(X) = MalcomCN(X - 1)
        TcMethod(X) = TcMethod(X - 1)
        Tc(X) = Tc(X - 1)
        Lag(X) = Lag(X - 1)
        HydNamePrefix(X) = HydNamePrefix(X - 1)
        For AD = 1 To Idf
            Qpk(X, AD) = Qpk(X - 1, AD)
            Tpk(X, AD) = Tpk(X - 1, AD)
            Vol(X, AD) = Vol(X - 1, AD)
            CenterOfMass(X, AD, 0) = CenterOfMass(X - 1, AD, 0)
            CenterOfMass(X, AD, 1) = CenterOfMass(X - 1, AD, 1)
        Next

        'Composite Input
        For AD = 1 To MaxComposite
            CompDesc(X, AD) = CompDesc(X - 1, AD)
            CompA(X, AD) = CompA(X - 1, AD)
            CompCN(X, AD) = CompCN(X - 1, AD)
        Next
        UseWeightedVol(X) = UseWeightedVol(X - 1)

        'Rational Input moves with place holding above

        'Channel & Sheet Flow Input
        For J = 1 To 3
            SheetDescr(X, J) = SheetDescr(X - 1, J)
            SheetNv(X, J) = SheetNv(X - 1, J)
            SheetFl(X, J) = SheetFl(X - 1, J)
            SheetPrecip(X, J) = SheetPrecip(X - 1, J)
            SheetSlope(X, J) = SheetSlope(X - 1, J)
            ShallowFl(X, J) = ShallowFl(X - 1, J)
            ShallowSlope(X, J) = ShallowSlope(X - 1, J)
            ShallowSurface(X, J) = ShallowSurface(X - 1, J)
            ChannelArea(X, J) = ChannelArea(X - 1, J)
            ChannelWp(X, J) = ChannelWp(X - 1, J)
            ChannelSlope(X, J) = ChannelSlope(X - 1, J)
            ChannelNv(X, J) = ChannelNv(X - 1, J)
            ChannelFl(X, J) = ChannelFl(X - 1, J)
        Next

        'Reach Input
        ReachX(X) = ReachX(X - 1)
        ReachM(X) = ReachM(X - 1)
        ReachMethod(X) = ReachMethod(X - 1)
        ReachNv(X) = ReachNv(X - 1)
        Cv(X) = Cv(X - 1)
        ReachType(X) = ReachType(X - 1)
        Cl(X) = Cl(X - 1)
        For AD = 1 To Idf
            AveVelocity(X, AD) = AveVelocity(X - 1, AD)
            Rcf(X, AD) = Rcf(X - 1, AD)
        Next

        Rn(X) = Rn(X - 1)
        StartElev(X) = StartElev(X - 1)
        RoutOpt(X) = RoutOpt(X - 1)

        'Outflow Storage Input moves with place holding above
        For AD = 1 To Idf
            Mel(X, AD) = Mel(X - 1, AD)
            Mstor(X, AD) = Mstor(X - 1, AD)
            MaxRiser(X, AD) = MaxRiser(X - 1, AD)
            FPFixedTW(X, AD) = FPFixedTW(X - 1, AD)
        Next

        LowerRn(X) = LowerRn(X - 1)
        PondConnect(X) = PondConnect(X - 1)

        For AD = 1 To Idf
            InMEL(X, AD) = InMEL(X - 1, AD)
            InMSTOR(X, AD) = InMSTOR(X - 1, AD)
            InQPK(X, AD) = InQPK(X - 1, AD)
            For I = 0 To Pts
                InH(I, X, AD) = InH(I, X - 1, AD)
                IEvT(I, X, AD) = IEvT(I, X - 1, AD)
            Next
        Next

        'Diversion Input moves with place holding above
        DivertMethod(X) = DivertMethod(X - 1)
        DivertQ(X) = DivertQ(X - 1)
        DivertRatio(X) = DivertRatio(X - 1)
        DivertStruct(X) = DivertStruct(X - 1)
        DivertVol(X) = DivertVol(X - 1)

        For AD = 1 To Idf
            For J = 1 To Pts
                Hyd(J, X, AD) = Hyd(J, X - 1, AD)
            Next
        Next

        ' Links are renumbered after the copy, so this tests the type just copied in. Every
        ' reference at or above HNo grows by one because the hydrograph it named has moved down:
        ' with HNo = 5, InflowA 5 becomes 6, 7 becomes 8 and 3 stays 3.
        Select Case HydType(X)
            Case "Pond Route", "Reach", "Diversion1", "Diversion2"
                If (PondConnect(X - 1) = True) And (InflowB(X - 1) > 0) Then
                    If InflowB(X - 1) < HNo Then
                        InflowB(X) = InflowB(X - 1)
                    Else
                        InflowB(X) = InflowB(X - 1) + 1
                    End If
                Else
                    InflowB(X) = 0
                End If
                If InflowA(X - 1) < HNo Then
                    InflowA(X) = InflowA(X - 1)
                Else
                    InflowA(X) = InflowA(X - 1) + 1
                End If
            Case "Junction"
                ' Columns below HNo keep their flags, and column HNo, the new blank hydrograph,
                ' starts unselected. Higher columns take the flag one to the left: with HNo = 5,
                ' old column 6 lands in column 7.
                For Z = 1 To MaxHyd - 1
                    Select Case Z
                        Case Is < HNo
                            ComboSel(X, Z) = ComboSel(X - 1, Z)
                        Case Is = HNo
                            ComboSel(X, Z) = False
                        Case Else
                            ComboSel(X, Z) = ComboSel(X - 1, Z - 1)
                    End Select
                Next
                InflowA(X) = 0

            ' Other types keep InflowA without renumbering and drop any InflowB.
            Case Else
                InflowA(X) = InflowA(X - 1)
                InflowB(X) = 0
        End Select

    End Sub

    '----------------------------------------------------------------------------------------------------------------------------

    Public Sub RemoveIconImage(ByVal Z As Integer)

        'Removes 1 icon
        'Renaming entry after an insert or delete is not done by this procedure

        Dim Image As Image
        Dim Name As String
        ' Icons are matched by the number in the last three characters of their Name, read with
        ' Val, so a name ending in 012 matches Z = 12. A suffix with no leading digits reads as 0.
        ' Only the first match is removed, and the loop is left at once after Children changes.
        For Each Image In Canvas1.Children.OfType(Of Image)()
            Name = Convert.ToString(Image.Name)
            If Val(Right(Name, 3)) = Z Then
                Canvas1.Children.Remove(Image)
                Exit For
            End If
        Next

        'Remove label
        IconLabel = New Label
        ' Labels use the same three-character number suffix, and again only the first match is
        ' removed.
        For Each IconLabel In Canvas1.Children.OfType(Of System.Windows.Controls.Label)()
            Name = Convert.ToString(IconLabel.Name)
            If Val(Right(Name, 3)) = Z Then
                Canvas1.Children.Remove(IconLabel)
                Exit For
            End If
        Next

    End Sub

    '----------------------------------------------------------------------------------------------------------------------------

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCopy.Click

        ' Copy only acts on tab indexes 0 to 2; on any other tab the click does nothing.
        Dim tab As Integer = TabControl1.SelectedIndex

        Select Case tab
            Case Is <= 2  'input pages
                ' A filled second slot means more than one hydrograph was picked, so all
                ' selections are cleared before leaving.
                If HydSelections(2) > 0 Then
                    MessageBox.Show("Only one hydrograph can be Copied.", "Copy Hydrograph")
                    For X = 1 To MaxSelections
                        HydSelections(X) = 0
                    Next
                    Exit Sub
                Else
                    ' Selections are cleared before any check below, so each rejection leaves
                    ' nothing selected. Only a successful copy puts HNo back into slot 1.
                    HNo = HydSelections(1)
                    For X = 1 To MaxSelections
                        HydSelections(X) = 0
                    Next
                    If HNo = 0 Then
                        Msg = "Please select a hydrograph."
                        MessageBox.Show(Msg, "Copy Hydrograph")
                        Exit Sub
                    Else
                        ' Routed and combined types are refused. CopyHyd is set only for the
                        ' remaining types; for example, HNo = 7 gives the message for Hydrograph
                        ' 7.
                        Select Case HydType(HNo)
                            Case "Reach", "Junction", "Pond Route", "Diversion1", "Diversion2"
                                Msg = "Only Runoff Hydrographs can be copied."
                                MessageBox.Show(Msg, "Copy Hydrograph")
                                Exit Sub
                        End Select
                        ' Only the source number is recorded here; this handler copies no
                        ' hydrograph data.
                        CopyHyd = HNo
                        Msg = "Hydrograph " & Format(HNo, "##0") & " (" & HydType(HNo) & ") copied."
                        MessageBox.Show(Msg, "Copy Hydrograph")
                        HydSelections(1) = HNo
                    End If
                End If
            Case Else
        End Select

    End Sub

    '----------------------------------------------------------------------------------------------------------------------------

    Private Sub btnInsert_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnInsert.Click

        ' FromHyd and ToHyd are reset on every click, before any check.
        FromHyd = 0
        ToHyd = 0

        If HydSelections(2) > 0 Then
            MessageBox.Show("Please choose a single insertion point.", "Insert Hydrograph")
            For X = 1 To MaxSelections
                HydSelections(X) = 0
            Next
            Exit Sub
        ElseIf HydSelections(1) = 0 Then
            Msg = "Please choose an insertion point."
            MessageBox.Show(Msg, "Insert Hydrograph")
            Exit Sub
        End If

        HNo = HydSelections(1)
        For X = 1 To MaxSelections
            HydSelections(X) = 0
        Next
        ' A negative selection is raised to 1, keeping the shift loop and grid row HNo - 1 in
        ' range.
        If HNo < 1 Then HNo = 1

        ' Inserting in front of a Diversion2 moves the point up one. The blank then goes above the
        ' entry before it, and the two stay adjacent.
        If HydType(HNo) = "Diversion2" Then HNo = HNo - 1


        'Check to see not too many hydrographs already defined
        If HydType(MaxHyd) <> "" Then
            Msg = "Can't insert. There are too many existing hydrographs. " & MaxHyd.ToString & " is the maximum."
            MessageBox.Show(Msg, "Insert")
            Exit Sub
        Else
            'Must have blank space at end of hyds.
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait

            'Move hydrographs down
            For X = MaxHyd To (HNo + 1) Step -1
                MoveHydrographDown(X)
            Next

            'Clear hydrograph
            ClearHydrograph(HNo)

            For X = 1 To Idf
            Next

            'Clear icon
            For X = MaxHyd To HNo Step -1
                RemoveIconImage(X)
            Next
            'Update icons/labels
            For X = HNo + 1 To MaxHyd
                If HydType(X) <> "" Then
                    AddNewIcon(X)
                End If
            Next

            ' Connections, the selector and the grid are redrawn only after every icon has been
            ' rebuilt.
            DrawConnections()
            TurnOffSelectorRect()
            SetUpTableGrid()

            ' The grid row passed is HNo - 1, one less than the hydrograph number.
            GridTable.Select(HNo - 1, 0, True)
            Select Case TabControl1.SelectedIndex
                Case 0   'structure data table
                    Msg = "A blank hydrograph has been inserted as Number " & Str(HNo) & "."
                    MessageBox.Show(Msg, "Insert Hydrograph")
                ' On this tab the new hydrograph stays selected instead of a message being shown.
                Case 1   'Hydrograph finalize tab
                    HydSelections(1) = HNo
            End Select

            ChooseInputTab()
            SetupChartList()

            ' The wait cursor is released only on this path; the too-many exit leaves before the
            ' cursor is set.
            System.Windows.Input.Mouse.OverrideCursor = Nothing
        End If

    End Sub

    '--------------------------------------------------------------------------------------------------------------------

    Public Sub SizeCanvas()

        Dim X As Integer
        Dim CanvasWidth, CanvasHt As Single

        'Find width and height of Canvas
        CanvasWidth = 0
        CanvasHt = 0
        For X = 1 To MaxHyd
            If XCoord(X) > CanvasWidth Then CanvasWidth = XCoord(X)
            If YCoord(X) > CanvasHt Then CanvasHt = YCoord(X)
        Next X
        ' Example: a largest XCoord of 900 and IconWid of 50 give 1000. In an 800-wide viewer the
        ' canvas becomes 1000 wide with an automatic scrollbar; in a 1200-wide viewer it fills the
        ' 1200 and the scrollbar is hidden.
        Select Case CanvasWidth + (2 * IconWid)
            Case Is > ScrollViewer1.ActualWidth
                Canvas1.Width = CanvasWidth + (2 * IconWid)
                ScrollViewer1.HorizontalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Auto
                ' While the grid is shown, the model is redrawn at the new size and the selector
                ' is put back on HNo, which also overwrites HydSelections(1).
                If ShowGridCheck.IsChecked Then
                    RefreshBasinModel(False)
                    HydSelections(1) = HNo
                    TurnOnSelectorRect(HydSelections(1))
                End If
            Case Else
                Canvas1.Width = ScrollViewer1.ActualWidth
                ScrollViewer1.HorizontalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Hidden
        End Select
        ' Height follows the same rule with IconHt, so if both sizes grow the grid redraw runs
        ' twice.
        Select Case CanvasHt + (2 * IconHt)
            Case Is > ScrollViewer1.ActualHeight
                Canvas1.Height = CanvasHt + (2 * IconHt)
                ScrollViewer1.VerticalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Auto
                If ShowGridCheck.IsChecked Then
                    RefreshBasinModel(False)
                    HydSelections(1) = HNo
                    TurnOnSelectorRect(HydSelections(1))
                End If
            Case Else
                Canvas1.Height = ScrollViewer1.ActualHeight
                ScrollViewer1.VerticalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Hidden
        End Select

    End Sub

    '--------------------------------------------------------------------------------------------------------------------

End Class
