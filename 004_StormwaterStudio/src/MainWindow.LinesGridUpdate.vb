' Fills the main window's line, runoff and inlet input grids from the per-line arrays for the
' current line LineNo. It blanks the per-line values when several lines are selected (SelSet(2)
' positive), and hides the grids when LineNo is 0. UpdateLinesInputGrid works top to bottom:
' header text and grid visibility, group-row collapse state, pipe rows, runoff rows, inlet rows,
' and finally focus, UpdateResultsInputGrid and SetButLinesPrevNext. While reading values it also
' rewrites some stored ones: a derived invert slope, default benching, a clamped outfall type and
' gutter n, and invalid non-circular pipe sizes. Channel lines (LType 3) and drag or move
' operations leave the method early, so they skip every later step.
Imports C1.WPF.FlexGrid
Imports System.Windows.Media
Partial Public Class MainWindow
    Inherits System.Windows.Window

    Public Sub UpdateLinesInputGrid()
        TabLinesLb.Content = "Lines"
        Dim SelText As String = "None Selected"
        ' Nested single-line Ifs, where the last Else belongs to the innermost If: a
        ' multi-selection wins, otherwise a nonzero line shows its number, with "-Split" added for
        ' a diversion. For example, LineNo 7 as a diversion gives "7-Split", and LineNo 0 with no
        ' selection keeps "None Selected".
        If SelSet(2) > 0 Then SelText = "Selected Set" Else If LineNo > 0 Then If IsDiversion(LineNo) Then SelText = LineNo.ToString & "-Split" Else SelText = LineNo.ToString

        ' The same header text goes to all four grids so the tabs agree on what is being edited.
        LinesInputGrid.ColumnHeaders(0, 0) = SelText
        RunoffInputGrid.ColumnHeaders(0, 0) = SelText
        InletsInputGrid.ColumnHeaders(0, 0) = SelText
        ResultsInputGrid.ColumnHeaders(0, 0) = SelText

        ' LineNo 0 means no current line, so every grid is hidden; the grids stay populated but
        ' are not shown.
        If LineNo = 0 Then
            LinesInputGrid.Visibility = System.Windows.Visibility.Hidden
            InletsInputGrid.Visibility = System.Windows.Visibility.Hidden
            RunoffInputGrid.Visibility = System.Windows.Visibility.Hidden
            ResultsInputGrid.Visibility = System.Windows.Visibility.Hidden
        Else
            LinesInputGrid.Visibility = System.Windows.Visibility.Visible
            InletsInputGrid.Visibility = System.Windows.Visibility.Visible
            RunoffInputGrid.Visibility = System.Windows.Visibility.Visible
            ResultsInputGrid.Visibility = System.Windows.Visibility.Visible
        End If
        ' Help images are reset to their first picture on every refresh, whatever branch follows.
        SetInletHelpImage(0)
        SetLineHelpImage(0)

        ' While lines are being added the Lines tab is forced to the front, and while a drainage
        ' area is being added the Runoff tab is; otherwise the user's tab choice stands.
        If ImAddingLines Then
            InputTab.SelectedIndex = 0
        ElseIf ImAddingDrainArea Then
            InputTab.SelectedIndex = 1
        End If
        Dim Grows As GroupRow
        ' With no current line every group in the three input grids is collapsed; the results
        ' grid's groups are left as they are.
        If LineNo = 0 Then
            For Each Grows In LinesInputGrid.Rows.OfType(Of GroupRow)()
                Grows.IsCollapsed = True
            Next
            For Each Grows In RunoffInputGrid.Rows.OfType(Of GroupRow)()
                Grows.IsCollapsed = True
            Next

            For Each Grows In InletsInputGrid.Rows.OfType(Of GroupRow)()
                Grows.IsCollapsed = True
            Next

            ButLinesPrev.IsEnabled = False
            ' Prev/Next are usable whenever at least one line exists, so the user can step from
            ' "nothing selected" into the network.
            If LastLineNo > 0 Then
                ButLinesNext.IsEnabled = True
                ButLinesPrev.IsEnabled = True
            Else
                ButLinesNext.IsEnabled = False
                ButLinesPrev.IsEnabled = False
            End If
        Else
            ' In add-lines mode only the first group is expanded, plus group 18 when SurfaceON; in
            ' every other case all groups open.
            For Each Grows In LinesInputGrid.Rows.OfType(Of GroupRow)()
                If ImAddingLines Then
                    ' VB gives And higher precedence than Or, so this reads as Index 1, or
                    ' (SurfaceON and Index 18).
                    If Grows.Index = 1 Or SurfaceON And Grows.Index = 18 Then
                        Grows.IsCollapsed = False
                    Else
                        Grows.IsCollapsed = True
                    End If
                Else
                    Grows.IsCollapsed = False
                End If
            Next

            For Each Grows In RunoffInputGrid.Rows.OfType(Of GroupRow)()
                Grows.IsCollapsed = False
            Next
            For Each Grows In InletsInputGrid.Rows.OfType(Of GroupRow)()
                Grows.IsCollapsed = False
            Next
            ' A multi-selection then overrides the expansion above: groups 1, 18 and 22 are
            ' collapsed because their per-line values are blanked or not shared, and all others
            ' open.
            If SelSet(2) > 0 Then
                For Each Grows In LinesInputGrid.Rows.OfType(Of GroupRow)()
                    Select Case Grows.Index
                        Case 1, 18, 22 : Grows.IsCollapsed = True
                        Case Else : Grows.IsCollapsed = False
                    End Select
                Next
            End If
            ' Row 22 always carries the "Outfall" label and is locked, whichever line is shown.
            LinesInputGrid(22, 0) = "Outfall"
            LinesInputGrid.Rows(22).IsReadOnly = True

            ' For a multi-selection the per-line values are blanked rather than showing the first
            ' line's numbers; rows not listed here keep whatever they last displayed.
            If SelSet(2) > 0 Then
                LinesInputGrid(0, 0) = ""   ' Label ID  row
                LinesInputGrid(2, 0) = ""   ' DnsLn
                LinesInputGrid(3, 0) = ""   'actual length
                LinesInputGrid(4, 0) = ""   'xy angle
                LinesInputGrid(5, 0) = ""   ' xcrd Dn
                LinesInputGrid(6, 0) = ""   ' ycrd Dn
                LinesInputGrid(7, 0) = ""   ' xcrd Upn
                LinesInputGrid(8, 0) = ""   ' ycrd Upn
                LinesInputGrid(11, 0) = ""   ' Rise
                LinesInputGrid(12, 0) = ""   ' Span
                LinesInputGrid(13, 0) = ""
                LinesInputGrid(14, 0) = ""   ' slope of Invert
                LinesInputGrid(15, 0) = ""
                LinesInputGrid(16, 0) = ""
                LinesInputGrid(17, 0) = ""
                LinesInputGrid(19, 0) = ""
                LinesInputGrid(20, 0) = ""
            Else
                ' The label ID is written to both the lines grid and the results grid so the two
                ' tabs stay in step.
                LinesInputGrid(0, 0) = LId(LineNo)
                ResultsInputGrid(0, 0) = LId(LineNo)   ' Label ID result row

                ' A network of one line, or a line with no downstream line (DnsLn 0), is the
                ' outfall; otherwise the downstream line number is shown, e.g. DnsLn 12 shows
                ' "12".
                If LastLineNo = 1 Or DnsLn(LineNo) = 0 Then LinesInputGrid(2, 0) = "Outfall" Else LinesInputGrid(2, 0) = Format(DnsLn(LineNo), "##0")

                ' The length format comes from FormatL for the value itself, while coordinates and
                ' elevations below use the shared UnitFormat.
                LinesInputGrid(3, 0) = Format(ReachLengths(LineNo), FormatL(ReachLengths(LineNo)))
                LinesInputGrid(4, 0) = Format(Ang(LineNo), UnitFormat)
                LinesInputGrid(5, 0) = Format(ReachStartXs(LineNo), UnitFormat)
                LinesInputGrid(6, 0) = Format(YcrdD(LineNo), UnitFormat)
                ' Only the outfall line shows its downstream X/Y rows; for any other line those
                ' two rows are hidden.
                If DnsLn(LineNo) = 0 Then   'not updated because controled by the xy design input
                    LinesInputGrid.Rows(5).Visible = True
                    LinesInputGrid.Rows(6).Visible = True
                Else
                    LinesInputGrid.Rows(5).Visible = False
                    LinesInputGrid.Rows(6).Visible = False
                End If

                LinesInputGrid(7, 0) = Format(ReachEndXs(LineNo), UnitFormat)
                LinesInputGrid(8, 0) = Format(Ycrd(LineNo), UnitFormat)
                ' IeDnRow, IeUpRow, GeDnRow and GeUpRow are named row indexes used in place of
                ' literal numbers for the invert and ground elevation rows.
                LinesInputGrid(IeDnRow, 0) = Format(InvD(LineNo), UnitFormat)
                ' The slope is derived only when both inverts and the length are positive and no
                ' slope is stored yet. For example, InvU 102.5, InvD 100 and length 250 give 0.01,
                ' and the next line shows it as "1.00" percent.
                If InvU(LineNo) > 0 And InvD(LineNo) > 0 And ReachLengths(LineNo) > 0 And SLInv(LineNo) = 0 Then SLInv(LineNo) = (InvU(LineNo) - InvD(LineNo)) / ReachLengths(LineNo)
                LinesInputGrid(14, 0) = Format(SLInv(LineNo) * 100, "0.00")
                ' While dragging, the upstream invert follows the stored slope instead of keeping
                ' its old value: InvD 100, length 300 and slope 0.01 give InvU 103. This must run
                ' after the slope is fixed above and before the upstream row is written.
                If IsDragging And SLInv(LineNo) > 0 And InvD(LineNo) > 0 Then InvU(LineNo) = InvD(LineNo) + ReachLengths(LineNo) * SLInv(LineNo)
                LinesInputGrid(IeUpRow, 0) = Format(InvU(LineNo), UnitFormat)
                ' The tab label is reset to "Pipes" here and becomes "Channel" only in the channel
                ' branch.
                TabLinesLb.Content = "Pipes"
                ' Channels hand the rest of the display to UpdateChannelInputGrid and exit, so for
                ' them none of the runoff, inlet, results or Prev/Next updates below run in this
                ' call.
                If LType(LineNo) = 3 Then 'modify the window for channel input
                    LinesInputGrid.Rows(12).Visible = True
                    UpdateChannelInputGrid()    'show the channel rows
                    TabLinesLb.Content = "Channel"
                    LinesInputGrid.Rows(25).Visible = False
                    Exit Sub
                End If

                ' A zero downstream invert means both inverts and the slope are left to design; a
                ' zero upstream invert alone marks only the slope and upstream invert. These
                ' placeholders overwrite the numbers written just above.
                If InvD(LineNo) = 0 And LineNo > 0 Then
                    LinesInputGrid(IeDnRow, 0) = "Design"
                    LinesInputGrid(14, 0) = "Design"
                    LinesInputGrid(IeUpRow, 0) = "Design"
                ElseIf InvU(LineNo) = 0 And LineNo > 0 Then
                    LinesInputGrid(14, 0) = "Design"
                    LinesInputGrid(IeUpRow, 0) = "Design"
                End If
                ' Row 16 is the barrel count; its header is set further down.
                LinesInputGrid(16, 0) = Format(BaseNodeCount(LineNo), "0")
                LinesInputGrid(17, 0) = Format(ManningN(LineNo), "0.000")
                LinesInputGrid(GeDnRow, 0) = Format(GroundElevationDown(LineNo), UnitFormat)
                ' The downstream ground elevation is editable only on the outfall line and is
                ' shown gray and locked for every other line.
                If DnsLn(LineNo) = 0 Then
                    LinesInputGrid.Rows(GeDnRow).IsReadOnly = False
                    LinesInputGrid.Rows(GeDnRow).Foreground = Brushes.Black
                Else
                    LinesInputGrid.Rows(GeDnRow).IsReadOnly = True
                    LinesInputGrid.Rows(GeDnRow).Foreground = Brushes.Gray
                End If
                ' The upstream ground elevation row shows EndElevations and starts editable for
                ' every line.
                LinesInputGrid(GeUpRow, 0) = Format(EndElevations(LineNo), UnitFormat)
                LinesInputGrid.Rows(GeUpRow).IsReadOnly = False
                LinesInputGrid.Rows(GeUpRow).Foreground = Brushes.Black
                ' With SurfaceON both ground elevation rows are locked and grayed regardless of
                ' the outfall rule above, so this block must stay after it.
                If SurfaceON Then
                    LinesInputGrid.Rows(GeDnRow).IsReadOnly = True
                    LinesInputGrid.Rows(GeUpRow).IsReadOnly = True
                    LinesInputGrid.Rows(GeDnRow).Foreground = Brushes.Gray
                    LinesInputGrid.Rows(GeUpRow).Foreground = Brushes.Gray
                End If
                ' Drag and move updates stop here, after the geometry and elevation rows, skipping
                ' the combo boxes and the outfall, size, runoff and inlet sections.
                If IsDragging Or ImMoving Then Exit Sub
                ' An empty benching value is replaced by the default DBenching and stored. A value
                ' matching none of the five cases leaves Benchcmb unchanged.
                If Benching(LineNo) = "" Then Benching(LineNo) = DBenching
                Select Case Benching(LineNo)
                    Case "Depressed" : Benchcmb.SelectedIndex = 0
                    Case "Flat" : Benchcmb.SelectedIndex = 1
                    Case "Half Benched" : Benchcmb.SelectedIndex = 2
                    Case "Full Benched" : Benchcmb.SelectedIndex = 3
                    Case "Improved" : Benchcmb.SelectedIndex = 4

                End Select
                ' On the outfall line the outfall group is expanded and its rows are filled; on
                ' other lines the group is collapsed and the rows show "n/a".
                If DnsLn(LineNo) = 0 Then 'outfall is OK
                    For Each Grows In LinesInputGrid.Rows.OfType(Of GroupRow)()
                        If Grows.Index = 22 Then Grows.IsCollapsed = False
                    Next
                    ' An empty start value defaults to "Crown" and is stored.
                    If StartHG(LineNo) = "" Then StartHG(LineNo) = "Crown"
                    ' Val of a text such as "Crown" is 0, so words are shown as typed, while a
                    ' numeric entry such as "105.2" is reformatted with UnitFormat. A typed "0"
                    ' also takes the text path.
                    If Val(StartHG(LineNo)) = 0 Then
                        LinesInputGrid(23, 0) = StartHG(LineNo)
                    Else
                        LinesInputGrid(23, 0) = Format(Val(StartHG(LineNo)), UnitFormat)
                    End If
                    LinesInputGrid.Rows(23).IsReadOnly = False
                    ' Row 24 is shown only when LineNo is above 1; a value of zero or below shows
                    ' "Offsite", otherwise the line number.
                    If LineNo > 1 Then
                        LinesInputGrid.Rows(24).Visible = True
                        LinesInputGrid.Rows(24).IsReadOnly = False
                        If Val(QOutLineNo(LineNo)) <= 0 Then
                            LinesInputGrid(24, 0) = "Offsite"
                        Else
                            LinesInputGrid(24, 0) = Format(QOutLineNo(LineNo), "##0")
                        End If
                    Else
                        LinesInputGrid.Rows(24).Visible = False
                    End If
                    ' OutFallType is clamped to 0 to 4 before use as a combo index, so an
                    ' out-of-range stored value is reset to 0.
                    If OutFallType(LineNo) < 0 Or OutFallType(LineNo) > 4 Then OutFallType(LineNo) = 0
                    Outfallcmb.SelectedIndex = OutFallType(LineNo)
                    LinesInputGrid.Rows(25).Visible = True
                Else
                    For Each Grows In LinesInputGrid.Rows.OfType(Of GroupRow)()
                        If Grows.Index = 22 Then Grows.IsCollapsed = True
                    Next

                    ' Off the outfall the row is locked and shows "n/a".
                    LinesInputGrid.Rows(23).IsReadOnly = True
                    LinesInputGrid(23, 0) = "n/a" ' HDG 
                    LinesInputGrid.Rows(23).IsReadOnly = True
                    LinesInputGrid(23, 0) = "n/a" 'TW  tailwater/HGL
                End If

                ' LType doubles as the LineTypeSelector index, so its values follow the combo's
                ' item order.
                LineTypeSelector.SelectedIndex = LType(LineNo)

                ' Size and invert headers are rebuilt on every refresh, so a change of units is
                ' reflected. The span row is shown here and hidden again below only for circular
                ' lines.
                LinesInputGrid.RowHeaders(11, 0) = "Line Rise (" & UnitIn & ") "
                LinesInputGrid.Rows(12).Visible = True

                LinesInputGrid.RowHeaders(12, 0) = "Line Span (" & UnitIn & ") "
                LinesInputGrid.RowHeaders(IeDnRow, 0) = "Invert Elev Dn (" & UnitFeet & ") "
                LinesInputGrid.RowHeaders(14, 0) = "Slope of Invert (%) "
                LinesInputGrid.RowHeaders(IeUpRow, 0) = "Invert Elev Up (" & UnitFeet & ") "
                LinesInputGrid.RowHeaders(16, 0) = "No. Barrels "
                ' The Select covers types 0, 1, 2 and 4; type 3 has already exited above, and
                ' other values leave the size rows as they were.
                Select Case LType(LineNo)    ' hides span for circular
                    Case 0
                        ' A circular line keeps its span equal to its rise, so switching it later
                        ' to a shaped type starts from a square size.
                        PSpan(LineNo) = PRise(LineNo)
                        LinesInputGrid.Rows(12).Visible = False
                        LinesInputGrid.RowHeaders(11, 0) = "Diameter (" & UnitIn & ") "
                        ' Sizes are stored in feet and multiplied by InchesPerFt for display; with
                        ' InchesPerFt 12, a PRise of 1.5 shows as "18".
                        If PRise(LineNo) > 0 Then
                            LinesInputGrid(11, 0) = Format(PRise(LineNo) * InchesPerFt, "##0")
                            LinesInputGrid(12, 0) = Format(PSpan(LineNo) * InchesPerFt, "##0")
                        Else
                            LinesInputGrid(11, 0) = "Design"
                            LinesInputGrid(12, 0) = "Design"
                        End If

                    Case 1, 2, 4 'Rectangular, Arch,Ellipsoid
                        ' A shaped line with no rise is turned back into a circular line with zero
                        ' sizes, and the selector is updated to match. Because LType is now 0, the
                        ' span check below shows "Design".
                        If PRise(LineNo) <= 0 Then
                            LType(LineNo) = 0
                            LineTypeSelector.SelectedIndex = LType(LineNo)  'set the combo box
                            PSpan(LineNo) = 0
                            PRise(LineNo) = 0
                            LinesInputGrid(11, 0) = "Design"
                            LinesInputGrid(12, 0) = "Design"
                        Else
                            LinesInputGrid(11, 0) = Format(PRise(LineNo) * InchesPerFt, "##0")
                        End If
                        ' A known span is displayed. With no span, arch (2) and ellipse (4) lines
                        ' show "Required", while rectangular lines show "Design".
                        If PSpan(LineNo) > 0 Then
                            LinesInputGrid(12, 0) = Format(PSpan(LineNo) * InchesPerFt, "##0")
                        Else
                            If LType(LineNo) = 2 Or LType(LineNo) = 4 Then
                                LinesInputGrid(12, 0) = "Required"
                            Else
                                LinesInputGrid(12, 0) = "Design"
                            End If
                        End If

                End Select
            End If
            'RUNOFF DATA
            If SelSet(2) > 0 Then
                ' For a multi-selection the runoff values are blanked, TR55 and composite C are
                ' disabled, and the area, coefficient and time rows are made editable.
                RunoffInputGrid(1, 0) = ""
                RunoffInputGrid(2, 0) = ""
                RunoffInputGrid(3, 0) = ""
                RunoffInputGrid(4, 0) = ""
                RunoffInputGrid(6, 0) = ""
                TcComboBox.SelectedIndex = 0
                Tr55Button.IsEnabled = False
                ButCompC.IsEnabled = False

                RunoffInputGrid.Rows(3).IsReadOnly = False
                RunoffInputGrid.Rows(4).IsReadOnly = False
                RunoffInputGrid.Rows(6).IsReadOnly = False

            Else
                ' If any diversion line names this line as its mate, this line's runoff groups are
                ' collapsed and its flow, area and coefficient are zeroed in storage. That happens
                ' before the rows below are written, so they show zeros.
                If DivExist Then
                    For CursorX = 1 To LastLineNo    'find if Im the a mate line
                        If IsDiversion(CursorX) And DivMateLine(CursorX) = LineNo Then
                            For Each Grows In RunoffInputGrid.Rows.OfType(Of GroupRow)()
                                Grows.IsCollapsed = True    '=the runoff does not apply to the upstrewm (split line0
                                DQ(LineNo) = 0
                                Area(LineNo) = 0
                                RC(LineNo) = 0
                            Next
                            Exit For '(the loop)
                        End If
                    Next CursorX
                End If
                ' Rows 1 to 4 and 6 show the stored runoff ID, flow, area, coefficient and inlet
                ' time.
                RunoffInputGrid(1, 0) = RnId(LineNo)
                RunoffInputGrid(2, 0) = Format(DQ(LineNo), UnitFormat)
                RunoffInputGrid(3, 0) = Format(Area(LineNo), "0.000")
                ' When the first point of this line's DrainArea has a positive X, the area row is
                ' locked and grayed; otherwise it is editable.
                If DrainArea(LineNo, 0).X > 0 Then
                    RunoffInputGrid.Rows(3).IsReadOnly = True
                    RunoffInputGrid.Rows(3).Foreground = Brushes.Gray
                Else
                    RunoffInputGrid.Rows(3).IsReadOnly = False
                    RunoffInputGrid.Rows(3).Foreground = Brushes.Black
                End If

                RunoffInputGrid(4, 0) = Format(RC(LineNo), "0.00")
                RunoffInputGrid.Rows(4).IsReadOnly = False
                ' Any composite entry with both area and coefficient positive locks the area and
                ' coefficient rows, overriding the editability just set.
                For CursorX = 1 To MaxComposite
                    If CompA(LineNo, CursorX) > 0 And CompRC(LineNo, CursorX) > 0 Then
                        RunoffInputGrid.Rows(3).IsReadOnly = True
                        RunoffInputGrid.Rows(4).IsReadOnly = True
                    End If
                Next
                ButCompC.IsEnabled = True
                ' Only "TR55" selects the second Tc option and enables its button; "User" and any
                ' other text fall back to the first option.
                Select Case TcMethod(LineNo)
                    Case "User"
                        TcComboBox.SelectedIndex = 0
                        Tr55Button.IsEnabled = False
                    Case "TR55"
                        TcComboBox.SelectedIndex = 1
                        Tr55Button.IsEnabled = True
                    Case Else
                        TcComboBox.SelectedIndex = 0
                        Tr55Button.IsEnabled = False
                End Select
                ' The time row is locked exactly when the TR55 button is enabled, so it follows
                ' the Select just above.
                RunoffInputGrid.Rows(6).IsReadOnly = Tr55Button.IsEnabled
                RunoffInputGrid(6, 0) = Format(InTm(LineNo), "0.0")
            End If
            '     INLET DATA
            InlTypecmb.IsEnabled = True
            ' These inlet rows are first made visible as a baseline; the type-specific cases below
            ' hide the ones that do not apply.
            InletsInputGrid.Rows(2).Visible = True
            InletsInputGrid.Rows(3).Visible = True
            InletsInputGrid.Rows(4).Visible = True
            InletsInputGrid.Rows(7).Visible = True
            InletsInputGrid.Rows(11).Visible = True
            ' For a multi-selection every inlet group is expanded and the values are blanked. The
            ' channel-inlet rows and both help panels are hidden.
            If SelSet(2) > 0 Then   'multiple lines are selected in the DG change the input to nothing
                For Each Grows In InletsInputGrid.Rows.OfType(Of GroupRow)()
                    Grows.IsCollapsed = False
                Next
                InletsInputGrid(0, 0) = ""   'LID
                InlLoccmb.IsEnabled = True

                InletBypassComboBox.IsEnabled = False
                InletsInputGrid(5, 0) = ""
                InletsInputGrid(6, 0) = ""
                InletsInputGrid(8, 0) = ""
                InletsInputGrid(9, 0) = ""
                InletsInputGrid(10, 0) = ""
                InletsInputGrid(12, 0) = ""
                InletsInputGrid(14, 0) = ""
                InletsInputGrid(15, 0) = ""
                InletsInputGrid(16, 0) = ""
                InletsInputGrid(17, 0) = ""
                InletsInputGrid(18, 0) = ""
                InletsInputGrid(19, 0) = ""
                InletsInputGrid.Rows(15).Visible = True
                InletsInputGrid.Rows(16).Visible = True
                InletsInputGrid.Rows(17).Visible = True
                InletsInputGrid.Rows(18).Visible = True
                InletsInputGrid.Rows(19).Visible = True
                InletsInputGrid.Rows(21).Visible = False                                                                                                                      'adjust for the channel inlet 
                InletsInputGrid.Rows(22).Visible = False
                InletsInputGrid.Rows(23).Visible = False
                InletsInputGrid.Rows(24).Visible = False
                InletHelp.Visibility = System.Windows.Visibility.Collapsed
                LineHelp.Visibility = System.Windows.Visibility.Collapsed

            Else
                InletBypassComboBox.IsEnabled = True
                InletsInputGrid(0, 0) = InLid(LineNo) 'inlet ID row
                InlTypecmb.SelectedIndex = Inltype(LineNo)
                InletBypassComboBox.Items.Clear()
                InletBypassComboBox.Items.Add("Offsite")
                For ConnectingScanIndex = 1 To LastLineNo
                    InletBypassComboBox.Items.Add("Line " & ConnectingScanIndex.ToString & "- " & GetInletName(Inltype(ConnectingScanIndex)))
                Next
                ' Type 7 forces the bypass to "Offsite" and the location to sag, and stores both
                ' before they drive the combo boxes below.
                If Inltype(LineNo) = 7 Then
                    DnInl(LineNo) = 0 'the channel must be off line
                    InlSag(LineNo) = 1  'the channel is downstream of sump
                End If
                InletBypassComboBox.SelectedIndex = DnInl(LineNo)
                InlLoccmb.SelectedIndex = InlSag(LineNo)                       'sump or sag

                ' A zero stored value in any of these rows shows "Design" instead of a number.
                If InL(LineNo) = 0 Then
                    InletsInputGrid(5, 0) = "Design"
                Else
                    InletsInputGrid(5, 0) = Format(InL(LineNo), UnitFormat)
                End If

                ' Thickness and depth values use InchmmFormat rather than UnitFormat.
                InletsInputGrid(6, 0) = Format(InTh(LineNo), InchmmFormat)
                If GArea(LineNo) = 0 Then
                    InletsInputGrid(8, 0) = "Design"
                Else
                    InletsInputGrid(8, 0) = Format(GArea(LineNo), UnitFormat)
                End If
                InletsInputGrid(9, 0) = Format(GtW(LineNo), UnitFormat)
                If GtL(LineNo) = 0 Then
                    InletsInputGrid(10, 0) = "Design"
                Else
                    InletsInputGrid(10, 0) = Format(GtL(LineNo), UnitFormat)
                End If
                If InlCap(LineNo) = 0 Then
                    InletsInputGrid(12, 0) = "Design"
                Else
                    InletsInputGrid(12, 0) = Format(InlCap(LineNo), UnitFormat)
                End If
                InletsInputGrid(14, 0) = Format(InSx(LineNo), "0.0000")                 'street x slope
                ' Row 11 is hidden here for every inlet type and shown again only for type 6.
                InletsInputGrid.Rows(11).Visible = False                                'shed Q off  channel inlet
                Select Case Inltype(LineNo)
                    ' Types 0 and 8 hide rows 2 and 3.
                    Case 0, 8   'sag
                        InletsInputGrid.Rows(2).Visible = False
                        InletsInputGrid.Rows(3).Visible = False
                    ' Type 4 hides the gutter rows and marks them "n/a"; row 18 is left to the
                    ' on-grade/sag block after the Select.
                    Case 4      'channel
                        InletsInputGrid(15, 0) = "n/a"     'Outside gutter slope                    
                        InletsInputGrid(16, 0) = "n/a"
                        InletsInputGrid(17, 0) = "n/a"     'Depth at Inlet                    
                        InletsInputGrid(19, 0) = "n/a"
                        InletsInputGrid.Rows(7).Visible = False
                        InletsInputGrid.Rows(15).Visible = False
                        InletsInputGrid.Rows(16).Visible = False
                        InletsInputGrid.Rows(17).Visible = False
                        InletsInputGrid.Rows(19).Visible = False
                    ' Type 5 keeps the grate width and gutter n rows and hides the outside-slope
                    ' and depth rows. The row 8 choice here is repeated from the same InlSag test
                    ' after the Select.
                    Case 5      'AOMD
                        InletsInputGrid.Rows(4).Visible = False                    'the depression is directly above the sump
                        InletsInputGrid(15, 0) = "n/a"
                        InletsInputGrid(16, 0) = Format(InGw(LineNo), UnitFormat)
                        InletsInputGrid(17, 0) = "n/a"
                        ' A gutter n outside the open range 0 to 1 is replaced by DGutterNv and
                        ' stored, e.g. 0 or 1.2 becomes the default.
                        If GutterNv(LineNo) <= 0 Or GutterNv(LineNo) >= 1 Then GutterNv(LineNo) = DGutterNv
                        InletsInputGrid(19, 0) = Format(GutterNv(LineNo), "0.000")
                        InletsInputGrid.Rows(15).Visible = False
                        InletsInputGrid.Rows(16).Visible = True
                        InletsInputGrid.Rows(17).Visible = False
                        InletsInputGrid.Rows(19).Visible = True
                        If InlSag(LineNo) = 0 Then
                            InletsInputGrid.Rows(8).Visible = False
                        Else
                            InletsInputGrid.Rows(8).Visible = True
                        End If
                    ' Type 7 shows the edge and headwall weir rows. The weir elevation is copied
                    ' from the line's upstream ground elevation and locked, and the elevation and
                    ' length rows are shown only when WeirOvertop is 1.
                    Case 7 ' inlet = channel
                        InletsInputGrid.Rows(2).Visible = False
                        InletsInputGrid.Rows(3).Visible = False
                        InletsInputGrid.Rows(21).Visible = True
                        InlEdgecmb.SelectedIndex = InlEdge(LineNo)
                        InletsInputGrid.Rows(22).Visible = True
                        HeadwallWeirComboBox.SelectedIndex = WeirOvertop(LineNo)
                        WeirElev(LineNo) = EndElevations(LineNo)
                        InletsInputGrid(23, 0) = Format(WeirElev(LineNo), UnitFormat)
                        InletsInputGrid.Rows(23).IsReadOnly = True
                        InletsInputGrid.Rows(23).Foreground = Brushes.Gray
                        InletsInputGrid(24, 0) = Format(WeirLen(LineNo), UnitFormat)
                        If WeirOvertop(LineNo) = 1 Then
                            InletsInputGrid.Rows(23).Visible = True
                            InletsInputGrid.Rows(24).Visible = True
                        Else
                            InletsInputGrid.Rows(23).Visible = False
                            InletsInputGrid.Rows(24).Visible = False
                        End If
                    ' All remaining types share the gutter rows; types 1, 2 and 6 then adjust
                    ' individual rows.
                    Case Else
                        If Inltype(LineNo) = 1 Then                                        'AOTD
                            InletsInputGrid.Rows(7).Visible = False
                        ElseIf Inltype(LineNo) = 2 Then   'combination
                            InletsInputGrid.Rows(4).Visible = False
                        End If

                        If Inltype(LineNo) = 6 Then 'udot curb
                            InletsInputGrid.Rows(11).Visible = True
                            InletsInputGrid.Rows(17).Visible = False
                            InletsInputGrid(17, 0) = "n/a"
                        End If
                        InletsInputGrid(15, 0) = Format(InSw(LineNo), "0.0000")                                                           ' slope of grate inlet perpendicular to the flow
                        InletsInputGrid(16, 0) = Format(InGw(LineNo), UnitFormat)                                                 'gating width
                        ' For type 1 with DCurbOpening set to "Inclined", the depth row is hidden
                        ' and shows "n/a"; otherwise the stored depth is shown.
                        If DCurbOpening = "Inclined" And Inltype(LineNo) = 1 Then                                                   'AOTD
                            InletsInputGrid.Rows(17).Visible = False
                            InletsInputGrid(17, 0) = "n/a"
                        Else
                            InletsInputGrid.Rows(17).Visible = True                             'clear reminder
                            InletsInputGrid(17, 0) = Format(DepInl(LineNo), InchmmFormat)
                        End If                                                                      ' depth at curb

                        ' Same range check as for type 5: gutter n must lie strictly between 0 and
                        ' 1.
                        If GutterNv(LineNo) <= 0 Or GutterNv(LineNo) >= 1 Then GutterNv(LineNo) = DGutterNv
                        InletsInputGrid(19, 0) = Format(GutterNv(LineNo), "0.000")          'manning's n outside gutter flow
                        InletsInputGrid.Rows(15).Visible = True
                        InletsInputGrid.Rows(16).Visible = True
                        InletsInputGrid.Rows(19).Visible = True
                        'if udot then cancel depression and modify other rows
                        If Inltype(LineNo) = 6 Then
                            ' This runs after the shared rows above so it can override row 17. It
                            ' also forces type 6 on grade by setting InlSag to 0 and syncing the
                            ' combo, which makes the block below take the on-grade branch.
                            InletsInputGrid.Rows(11).Visible = True
                            InletsInputGrid.Rows(17).Visible = False
                            InletsInputGrid(17, 0) = "n/a"
                            InlSag(LineNo) = 0 'cancel the depression option
                            InlLoccmb.SelectedIndex = InlSag(LineNo)
                        End If
                End Select
                ' This runs after the Select and sets rows 8, 18 and 19 from InlSag for every
                ' inlet type. On grade it shows the longitudinal slope, e.g. InGs 0.02 as "0.020";
                ' in a sag it shows "n/a" and hides the slope rows.
                If InlSag(LineNo) = 0 Then      'the inlet is on grade
                    InletsInputGrid.Rows(8).Visible = False
                    InletsInputGrid(18, 0) = Format(InGs(LineNo), "0.000")             'Street longitunal slope
                    InletsInputGrid.Rows(18).Visible = True
                    InletsInputGrid.Rows(19).Visible = True
                Else                                                                        'the inlet is in a sag
                    InletsInputGrid.Rows(8).Visible = True
                    InletsInputGrid(18, 0) = "n/a"                                            'Street longitunal slope
                    InletsInputGrid.Rows(18).Visible = False
                    InletsInputGrid.Rows(19).Visible = False
                End If
                ' SetupInletGroupRows is called only after all row visibility has been decided
                ' above.
                SetupInletGroupRows()
                InletHelp.Visibility = System.Windows.Visibility.Visible
                SetInletHelpImage(0)
                LineHelp.Visibility = System.Windows.Visibility.Visible
                SetLineHelpImage(0)
            End If

            ' The first row of whichever tab is active gets the selection; on the Runoff tab that
            ' is row 1.
            If LineNo > 0 Then
                Select Case InputTab.SelectedIndex
                    Case 0
                        LinesInputGrid.Select(0, 0, True)
                    Case 1
                        RunoffInputGrid.Select(1, 0, True)
                    Case 2
                        InletsInputGrid.Select(0, 0, True)
                End Select
            End If
            ' The results grid and Prev/Next buttons are refreshed last, and only on paths that
            ' did not exit earlier for channels or dragging.
            UpdateResultsInputGrid()
            SetButLinesPrevNext()
        End If
    End Sub
End Class
