' Applies an edit made in the single-column section input grid to the per-section arrays indexed
' by SecNo. Which array gets the value depends on the section's type (Channel, Bridge, Culvert or
' Weir) and on the edited row. The first edit in a run records one undo point. Many rows then
' check the value: they show a message, replace it with a computed default, or move the selection
' to the row above. Afterwards the handler marks results stale, flags unsaved changes, redraws the
' section plot and refreshes the results grids when that tab is showing.
Imports System.Windows
Imports C1.WPF.FlexGrid
Imports C1.WPF

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Fires once per finished cell edit; every value lives in column 0, so the row alone decides
    ''' which section property is being edited.
    ''' </summary>
    Private Sub ChInputGrid_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles ChInputGrid.CellEditEnded
        Dim R As Integer
        Dim MaxKnownElev As Single

        ' The undo point is taken only on the first edit while StillGridEditing is False; setting
        ' the flag stops later edits in the same run from adding more undo entries, and SecNo 0
        ' never records one.
        If StillGridEditing = False And SecNo > 0 Then
            SetUndoRedo("Edit " & SectionType(SecNo) & " Section", True)
            StillGridEditing = True
        End If
        ' The top row of the current selection is taken as the edited row, and all branches below
        ' key off this single index.
        R = ChInputGrid.Selection.TopRow
        Select Case SectionType(SecNo)
            Case "Channel"
                'Channels       
                Select Case R
                    Case 0
                        'User input a different section location to ensure exact section is selected
                        Dim T As Single = Val(ChInputGrid.Item(R, 0))
                        SetSectionManually(T)
                        ' Moving the section means its ground profile points must be reloaded when
                        ' a surface is loaded; otherwise the plot keeps the old profile.
                        If SurfaceON Then GetGroundProfPts(SecNo, False)
                    Case 1
                        'SECID
                        SecId(SecNo) = ChInputGrid.Item(R, 0)
                        UpdateSecList()
                    Case 3    'DS Reach LEngth
                        RlLOB(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' A reach shorter than MinReachLen is replaced by the station gap less
                        ' half the previous section's BrWid; with stations 1000 and 1200 and a
                        ' previous width of 40 this gives 200 - 20 = 180. SecNo must be at least 1
                        ' here because SecNo - 1 is indexed.
                        If RlLOB(SecNo) < MinReachLen Then
                            RlLOB(SecNo) = RiverSta(SecNo) - RiverSta(SecNo - 1) - 0.5 * BrWid(SecNo - 1)
                            ChInputGrid.Item(R, 0) = Format(RlLOB(SecNo), "0")
                        End If
                        ' Blank channel and right-overbank rows inherit the left-overbank reach,
                        ' both in the grid and in RlCh/RlROB; both statements after Then belong to
                        ' the single-line If, so filled rows are left alone.
                        If ChInputGrid.Item(R + 1, 0) = "" Then ChInputGrid.Item(R + 1, 0) = ChInputGrid.Item(R, 0) : RlCh(SecNo) = RlLOB(SecNo)
                        If ChInputGrid.Item(R + 2, 0) = "" Then ChInputGrid.Item(R + 2, 0) = ChInputGrid.Item(R, 0) : RlROB(SecNo) = RlLOB(SecNo)
                    Case 4
                        'Channel DS Reach LEngth
                        RlCh(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' Same minimum-reach rule as the left overbank, applied only to the
                        ' channel value with no copying to neighbours.
                        If RlCh(SecNo) < MinReachLen Then
                            RlCh(SecNo) = RiverSta(SecNo) - RiverSta(SecNo - 1) - 0.5 * BrWid(SecNo - 1)
                            ChInputGrid.Item(R, 0) = Format(RlCh(SecNo), "0")
                        End If
                    Case 5
                        RlROB(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' Same minimum-reach rule for the right overbank; the grid shows the
                        ' default rounded to a whole number while the array keeps the unrounded
                        ' value.
                        If RlROB(SecNo) < MinReachLen Then
                            RlROB(SecNo) = RiverSta(SecNo) - RiverSta(SecNo - 1) - 0.5 * BrWid(SecNo - 1)
                            ChInputGrid.Item(R, 0) = Format(RlROB(SecNo), "0")
                        End If

                    ' Row 7 changes nothing here, but it still falls in the 7–12 range below, so
                    ' bank stations are recomputed after it.
                    Case 7 'uses ImportChXSForm
                    Case 8
                        ChBWidth(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' A negative width is stored as typed; the check only warns and moves the
                        ' selection to the row above.
                        If ChBWidth(SecNo) < 0 Then
                            Msg = "Bottom Width must be >= 0"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                    Case 9
                        SideSlopeL(SecNo) = Val(ChInputGrid.Item(R, 0))
                        If SideSlopeL(SecNo) < 0 Then
                            Msg = "Side Slope must be >= 0"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                        ' A blank right side slope row takes the left slope, so a symmetric shape
                        ' needs only one entry.
                        If ChInputGrid.Item(R + 1, 0) = "" Then SideSlopeR(SecNo) = SideSlopeL(SecNo) : ChInputGrid.Item(R + 1, 0) = ChInputGrid.Item(R, 0)
                    Case 10
                        SideSlopeR(SecNo) = Val(ChInputGrid.Item(R, 0))
                        If SideSlopeR(SecNo) < 0 Then
                            Msg = "Side Slope must be >= 0"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                    Case 11
                        ChDepth(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' Zero is rejected as well as negatives, unlike bottom width and side
                        ' slopes, which allow 0.
                        If ChDepth(SecNo) <= 0 Then
                            Msg = "Depth must be > 0"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                    Case 12 'CH Invert
                        ChInvEl(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' Any invert whose magnitude exceeds 10000 is flagged, but the value stays
                        ' stored.
                        If Math.Abs(ChInvEl(SecNo)) > 10000 Then
                            Msg = "Invalid invert elevation"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                    Case 14
                        ' Rows 14–16 are stored with no range check.
                        NvLOB(SecNo) = Val(ChInputGrid.Item(R, 0))
                    Case 15
                        NvCh(SecNo) = Val(ChInputGrid.Item(R, 0))
                    Case 16
                        NvROB(SecNo) = Val(ChInputGrid.Item(R, 0))
                    Case 18
                        BStaL(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' CheckSetOBSta runs before the grid is rewritten, so the cell shows the
                        ' bank station after that routine has had a chance to adjust it, to one
                        ' decimal, and the negative check below tests that adjusted value.
                        CheckSetOBSta()
                        ChInputGrid.Item(R, 0) = Format(BStaL(SecNo), "0.#")
                        If BStaL(SecNo) < 0 Then
                            Msg = "Invalid Bank Station"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                    Case 19
                        BStaR(SecNo) = Val(ChInputGrid.Item(R, 0))
                        CheckSetOBSta()
                        ChInputGrid.Item(R, 0) = Format(BStaR(SecNo), "0.#")
                        ' The right bank must lie strictly right of the left one; equal stations
                        ' are also reported.
                        If BStaR(SecNo) <= BStaL(SecNo) Then
                            Msg = "Bank Station Right must be > Bank Station Left"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                    Case 21
                        CContr(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' Only values strictly between 0 and 1 are kept; 0.05 stays, while 0 or
                        ' 1.0 becomes 0.1.
                        If CContr(SecNo) <= 0 Or CContr(SecNo) >= 1 Then
                            CContr(SecNo) = 0.1
                            ChInputGrid.Item(R, 0) = Format(CContr(SecNo), "0.0")
                        End If
                    Case 22
                        CExp(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' Same open-interval rule as row 21, with 0.3 as the replacement value.
                        If CExp(SecNo) <= 0 Or CExp(SecNo) >= 1 Then
                            CExp(SecNo) = 0.3
                            ChInputGrid.Item(R, 0) = Format(CExp(SecNo), "0.0")
                        End If
                    Case 25, 26, 27
                        'knownelels      
                        KnownEl(R - 24) = Val(ChInputGrid.Item(R, 0))
                        ' Rows 25–27 map to KnownEl(1)–KnownEl(3), an array indexed by row alone
                        ' rather than by section. A value must lie above the invert and no higher
                        ' than invert plus depth: with invert 100 and depth 5, 100 is reset to 0,
                        ' while 105 is kept.
                        If KnownEl(R - 24) <= ChInvEl(SecNo) Or KnownEl(R - 24) > ChInvEl(SecNo) + ChDepth(SecNo) Then
                            KnownEl(R - 24) = 0
                            ChInputGrid.Item(R, 0) = Format(KnownEl(R - 24), UnitFormat)
                        End If
                End Select
                'update Bank STAtion
                If R >= 7 And R <= 12 Then
                    ' Any edit to rows 7–12 can change the channel geometry, so coordinates are
                    ' rebuilt first and only then are bank stations rechecked and rewritten to
                    ' rows 18–19 as whole numbers; reversing this order would check stations
                    ' against the old shape.
                    ComputeChCoords()
                    CheckSetOBSta()
                    ChInputGrid.Item(18, 0) = Format(BStaL(SecNo), "0")
                    ChInputGrid.Item(19, 0) = Format(BStaR(SecNo), "0")
                End If

            Case "Bridge"
                'Bridges
                MaxKnownElev = 0
                For Z = 1 To MaxSecPts
                    If StaEl(Z, 1, SecNo - 1) > 0 Then
                        If StaEl(Z, 0, SecNo - 1) > MaxKnownElev Then MaxKnownElev = StaEl(Z, 0, SecNo - 1)
                    End If
                Next Z
                Select Case R
                    Case 0
                        'User input a different section location to ensure exact section is selected
                        Dim T As Single = Val(ChInputGrid.Item(R, 0))
                        SetSectionManually(T)
                        'set a reasonable reach length default
                        RlCh(SecNo) = RiverSta(SecNo) - RiverSta(SecNo - 1) - BrWid(SecNo) * 0.5
                        ChInputGrid.Item(3, 0) = Format(RlCh(SecNo), "0.#")
                    Case 1
                        'SECID
                        SecId(SecNo) = ChInputGrid.Item(R, 0)
                        UpdateSecList()
                    Case 3
                        RlCh(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' A non-positive reach is replaced by the same half-width default used in
                        ' row 0.
                        If RlCh(SecNo) <= 0 Then
                            'don't change without prompting
                            RlCh(SecNo) = RiverSta(SecNo) - RiverSta(SecNo - 1) - BrWid(SecNo) * 0.5
                            ChInputGrid.Item(R, 0) = Format(RlCh(SecNo), "0.#")
                        End If
                        'check for too narrow channel
                        If (RiverSta(SecNo - 1) + RlCh(SecNo) + BrWid(SecNo)) > RiverSta(SecNo + 1) And TotSec > SecNo Then
                            Msg = "Not enough room between Sections " & (SecNo - 1).ToString & " and " & (SecNo + 1).ToString
                            Msg = Msg & vbCr & "Please adjust section locations on Model"
                            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            'don't change without prompting
                            RlCh(SecNo) = RiverSta(SecNo + 1) - RiverSta(SecNo - 1) - BrWid(SecNo)
                            ChInputGrid.Item(R, 0) = Format(RlCh(SecNo), "0.#")
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                    Case 5
                        BrWid(SecNo) = Val(ChInputGrid.Item(R, 0))
                        If BrWid(SecNo) <= 0 Then
                            Msg = "Bridge Deck Width must be > 0."
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                        ' Same room test as row 3, but here the width gives way: it becomes next
                        ' station minus previous station minus reach.
                        If (RiverSta(SecNo - 1) + RlCh(SecNo) + BrWid(SecNo)) > RiverSta(SecNo + 1) And TotSec > SecNo Then
                            Msg = "Not enough room between Sections " & (SecNo - 1).ToString & " and " & (SecNo + 1).ToString
                            Msg = Msg & vbCr & "Please adjust section locations on Model"
                            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            'don't change without prompting
                            BrWid(SecNo) = RiverSta(SecNo + 1) - RiverSta(SecNo - 1) - RlCh(SecNo)
                            ChInputGrid.Item(R, 0) = Format(BrWid(SecNo), "0.#")
                            ChInputGrid.Select(R - 1, 0, False)
                        End If

                    Case 6   'High Chord
                        HCrdEl(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' The value stays stored even when rejected, and Exit Sub skips the
                        ' stale-results flag, the save flag and the replot at the end.
                        If HCrdEl(SecNo) <= ChInvEl(SecNo) Then
                            Msg = "Top of bridge deck must be > " & Format(ChInvEl(SecNo), UnitFormat) & " " & UnitFeet
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                            Exit Sub
                        End If
                    Case 7
                        LCrdEl(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' For the low chord, MaxKnownElev is rebuilt from this section's StaEl(X,
                        ' 1) values, replacing the figure computed above.
                        MaxKnownElev = 0
                        For X = 1 To MaxSecPts
                            If StaEl(X, 1, SecNo) > MaxKnownElev Then MaxKnownElev = StaEl(X, 1, SecNo)
                        Next X
                        ' The low chord must be positive, below the high chord and no higher than
                        ' that maximum; a failure leaves the typed value stored and exits before
                        ' the replot.
                        If LCrdEl(SecNo) <= 0 Or LCrdEl(SecNo) >= HCrdEl(SecNo) Or LCrdEl(SecNo) > MaxKnownElev Then
                            Msg = "Invalid Low Bridge Chord Elevation."
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                            Exit Sub
                        End If
                    Case 9
                        StaAbL(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' The left abutment station resets to 0 if it is negative, exceeds the
                        ' right abutment, or reaches MaxKnownElev from section SecNo - 1.
                        If StaAbL(SecNo) < 0 Or StaAbL(SecNo) > StaAbR(SecNo) Or StaAbL(SecNo) >= MaxKnownElev Then StaAbL(SecNo) = 0 : ChInputGrid.Item(R, 0) = Format(StaAbL(SecNo), "0.#")
                    Case 10
                        StaAbR(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' A positive right abutment at or left of the left abutment is replaced by
                        ' MaxKnownElev. The two checks below then turn 0 into that maximum and cap
                        ' anything above it, so the row always ends at or below MaxKnownElev.
                        If StaAbR(SecNo) <= StaAbL(SecNo) And StaAbR(SecNo) > 0 Then
                            Msg = "Abutment Station Right must be > Abutment Station Left"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            StaAbR(SecNo) = MaxKnownElev
                            ChInputGrid.Item(R, 0) = Format(StaAbR(SecNo), "0.#")
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                        If StaAbR(SecNo) = 0 Then
                            StaAbR(SecNo) = MaxKnownElev
                            ChInputGrid.Item(R, 0) = Format(StaAbR(SecNo), "0.#")
                        End If
                        If StaAbR(SecNo) > MaxKnownElev Then
                            StaAbR(SecNo) = MaxKnownElev
                            ChInputGrid.Item(R, 0) = Format(StaAbR(SecNo), "0.#")
                        End If

                    Case 11
                        ' A negative slope is stored as its absolute value; -2 is shown as "2.0".
                        AbutSl(SecNo) = Math.Abs(Val(ChInputGrid.Item(R, 0)))
                        ChInputGrid.Item(R, 0) = Format(AbutSl(SecNo), "0.0#")
                    Case 13 'Pier 1L
                        PierStaWid(1, 0, SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' Rows 13–20 pair up per pier 1–4, with station then width. A pier station
                        ' outside the open span between the abutments is reset to 0 and shown as
                        ' 0.
                        If PierStaWid(1, 0, SecNo) <= StaAbL(SecNo) Or PierStaWid(1, 0, SecNo) >= StaAbR(SecNo) Then PierStaWid(1, 0, SecNo) = 0 : ChInputGrid.Item(R, 0) = Format(PierStaWid(1, 0, SecNo), "0.#")
                    Case 14
                        PierStaWid(1, 1, SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' A negative pier width is stored as 0, but the grid cell keeps the typed
                        ' text.
                        If PierStaWid(1, 1, SecNo) < 0 Then PierStaWid(1, 1, SecNo) = 0
                    Case 15 'pier2L
                        PierStaWid(2, 0, SecNo) = Val(ChInputGrid.Item(R, 0))
                        If PierStaWid(2, 0, SecNo) <= StaAbL(SecNo) Or PierStaWid(2, 0, SecNo) >= StaAbR(SecNo) Then PierStaWid(2, 0, SecNo) = 0 : ChInputGrid.Item(R, 0) = Format(PierStaWid(2, 0, SecNo), "0.#")
                    Case 16
                        PierStaWid(2, 1, SecNo) = Val(ChInputGrid.Item(R, 0))
                        If PierStaWid(2, 1, SecNo) < 0 Then PierStaWid(2, 1, SecNo) = 0
                    Case 17
                        PierStaWid(3, 0, SecNo) = Val(ChInputGrid.Item(R, 0))
                        If PierStaWid(3, 0, SecNo) <= StaAbL(SecNo) Or PierStaWid(3, 0, SecNo) >= StaAbR(SecNo) Then PierStaWid(3, 0, SecNo) = 0 : ChInputGrid.Item(R, 0) = Format(PierStaWid(3, 0, SecNo), "0.#")
                    Case 18
                        PierStaWid(3, 1, SecNo) = Val(ChInputGrid.Item(R, 0))
                        If PierStaWid(3, 1, SecNo) < 0 Then PierStaWid(3, 1, SecNo) = 0
                    Case 19
                        PierStaWid(4, 0, SecNo) = Val(ChInputGrid.Item(R, 0))
                        If PierStaWid(4, 0, SecNo) <= StaAbL(SecNo) Or PierStaWid(4, 0, SecNo) >= StaAbR(SecNo) Then PierStaWid(4, 0, SecNo) = 0 : ChInputGrid.Item(R, 0) = Format(PierStaWid(4, 0, SecNo), "0.#")
                    Case 20
                        PierStaWid(4, 1, SecNo) = Val(ChInputGrid.Item(R, 0))
                        If PierStaWid(4, 1, SecNo) < 0 Then PierStaWid(4, 1, SecNo) = 0

                    Case 22
                        ScourD50(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' A negative value becomes 0, both in the array and in the cell.
                        If ScourD50(SecNo) < 0 Then
                            ScourD50(SecNo) = 0
                            ChInputGrid.Item(R, 0) = Format(ScourD50(SecNo), "0")
                        End If
                End Select

            Case "Culvert"
                'culvert         
                Select Case R
                    Case 0
                        'User input a different section location to ensure exact section is selected
                        Dim T As Single = Val(ChInputGrid.Item(R, 0))
                        SetSectionManually(T)
                    Case 1
                        'SECID
                        SecId(SecNo) = ChInputGrid.Item(R, 0)
                        UpdateSecList()
                    Case 3
                        RlCh(SecNo) = Val(ChInputGrid.Item(R, 0))
                        If RlCh(SecNo) <= 0 Then
                            ' For a culvert, a non-positive reach defaults to the full station
                            ' gap, with no width term, unlike bridges.
                            RlCh(SecNo) = RiverSta(SecNo) - RiverSta(SecNo - 1)
                            ChInputGrid.Item(R, 0) = Format(RlCh(SecNo), "0")
                        End If
                        ' Same room test as bridges: the reach shrinks so that previous station
                        ' plus reach plus length fits before the next section.
                        If (RiverSta(SecNo - 1) + RlCh(SecNo) + BrWid(SecNo)) > RiverSta(SecNo + 1) And TotSec > SecNo Then
                            Msg = "Not enough room between Sections " & (SecNo - 1).ToString & " and " & (SecNo + 1).ToString
                            Msg = Msg & vbCr & "Please adjust section locations on Model"
                            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            RlCh(SecNo) = RiverSta(SecNo + 1) - RiverSta(SecNo - 1) - BrWid(SecNo)
                            ChInputGrid.Item(R, 0) = Format(RlCh(SecNo), "0.#")
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                    Case 5
                        BrWid(SecNo) = Val(ChInputGrid.Item(R, 0))
                        If BrWid(SecNo) <= 0 Then
                            Msg = "Culvert Length must be > 0."
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                        ' If the length does not fit, it is reduced to the remaining gap after the
                        ' reach.
                        If (RiverSta(SecNo - 1) + RlCh(SecNo) + BrWid(SecNo)) > RiverSta(SecNo + 1) And TotSec > SecNo Then
                            Msg = "Not enough room between Sections " & (SecNo - 1).ToString & " and " & (SecNo + 1).ToString
                            Msg = Msg & vbCr & "Please adjust section locations on Model"
                            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            BrWid(SecNo) = RiverSta(SecNo + 1) - RiverSta(SecNo - 1) - RlCh(SecNo)
                            ChInputGrid.Item(R, 0) = Format(BrWid(SecNo), "0.#")
                            ChInputGrid.Select(R - 1, 0, False)
                        End If

                    Case 6 'Culvert top elevation
                        HCrdEl(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' The top is checked against the pipe crown (InvU + PRise) only when both
                        ' are positive; a low top becomes the crown plus 0.01 times SIFt. Row 6 is
                        ' rewritten in every case.
                        If HCrdEl(SecNo) < InvU(SecNo) + PRise(SecNo) And PRise(SecNo) > 0 And InvU(SecNo) > 0 Then
                            Msg = "Top Elevation must be above pipe crown"
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                            HCrdEl(SecNo) = InvU(SecNo) + PRise(SecNo) + 0.01 * SIFt
                        End If
                        ChInputGrid.Item(R, 0) = Format(HCrdEl(SecNo), UnitFormat)
                    ' Rows 8–10 take no action in this handler.
                    Case 8 'CULVERT SHAPE
                    Case 9
                    Case 10
                    Case 11
                        PRise(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ChInputGrid.Item(R, 0) = Format(PRise(SecNo), UnitFormat)
                        ' When CuShape is 0, the span copies the rise, row 12 is filled, and the
                        ' selection moves down to that row; all three statements are part of the
                        ' single-line If.
                        If CuShape(SecNo) = 0 Then PSpan(SecNo) = PRise(SecNo) : ChInputGrid.Item(R + 1, 0) = Format(PSpan(SecNo), UnitFormat) : ChInputGrid.Select(R + 1, 0)
                        UpdateSecList()
                    Case 12
                        'pipe span
                        PSpan(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' With CuShape 0 any typed span is overridden by the rise, so the two stay
                        ' equal.
                        If CuShape(SecNo) = 0 Then PSpan(SecNo) = PRise(SecNo)
                        ChInputGrid.Item(R, 0) = Format(PSpan(SecNo), UnitFormat)
                        UpdateSecList()
                    Case 13 'culvert INVD
                        InvD(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ChInputGrid.Item(R, 0) = Format(InvD(SecNo), UnitFormat)
                    Case 14 'Culvert INVU
                        InvU(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ChInputGrid.Item(R, 0) = Format(InvU(SecNo), UnitFormat)
                    Case 15 'Culv box count
                        Nb(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' A barrel count outside 1–6 is stored as 0 and displayed as "0".
                        If Nb(SecNo) < 1 Or Nb(SecNo) > 6 Then Nb(SecNo) = 0
                        ChInputGrid.Item(R, 0) = Format(Nb(SecNo), "0")
                    Case 16
                        CLStaCulv(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ChInputGrid.Item(R, 0) = Format(CLStaCulv(SecNo), "0.##")
                End Select

            Case "Weir"
                Select Case R
                    Case 0
                        'User input a different section location to ensure exact section is selected
                        Dim T As Single = Val(ChInputGrid.Item(R, 0))
                        SetSectionManually(T)
                    Case 1
                        'SECID
                        SecId(SecNo) = ChInputGrid.Item(R, 0)
                        UpdateSecList()
                    Case 3
                        RlCh(SecNo) = Val(ChInputGrid.Item(R, 0))
                        If RlCh(SecNo) <= 0 Then
                            ' Weir reach defaults and room checks follow the culvert rules
                            ' exactly.
                            RlCh(SecNo) = RiverSta(SecNo) - RiverSta(SecNo - 1)
                            ChInputGrid.Item(R, 0) = Format(RlCh(SecNo), "0")
                        End If
                        If (RiverSta(SecNo - 1) + RlCh(SecNo) + BrWid(SecNo)) > RiverSta(SecNo + 1) And TotSec > SecNo Then
                            Msg = "Not enough room between Sections " & (SecNo - 1).ToString & " and " & (SecNo + 1).ToString
                            Msg = Msg & vbCr & "Please adjust section locations on Model"
                            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            RlCh(SecNo) = RiverSta(SecNo + 1) - RiverSta(SecNo - 1) - BrWid(SecNo)
                            ChInputGrid.Item(R, 0) = Format(RlCh(SecNo), "0.#")
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                    Case 5
                        BrWid(SecNo) = Val(ChInputGrid.Item(R, 0))
                        If BrWid(SecNo) <= 0 Then
                            Msg = "Weir Length must be > 0."
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                        End If
                        ' As for culverts, the weir length is reduced to the gap left after the
                        ' reach when it would pass the next section.
                        If (RiverSta(SecNo - 1) + RlCh(SecNo) + BrWid(SecNo)) > RiverSta(SecNo + 1) And TotSec > SecNo Then
                            Msg = "Not enough room between Sections " & (SecNo - 1).ToString & " and " & (SecNo + 1).ToString
                            Msg = Msg & vbCr & "Please adjust section locations on Model"
                            MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK, MessageBoxImage.Error)
                            BrWid(SecNo) = RiverSta(SecNo + 1) - RiverSta(SecNo - 1) - RlCh(SecNo)
                            ChInputGrid.Item(R, 0) = Format(BrWid(SecNo), "0.#")
                            ChInputGrid.Select(R - 1, 0, False)
                        End If

                    Case 6   'Weir CRest
                        HCrdEl(SecNo) = Val(ChInputGrid.Item(R, 0))
                        ' The crest must exceed the invert; a rejected value is stored but leaves
                        ' early, like the bridge deck checks.
                        If HCrdEl(SecNo) <= ChInvEl(SecNo) Then
                            Msg = "Weir crest must be > " & Format(ChInvEl(SecNo), UnitFormat) & " " & UnitFeet
                            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                            ChInputGrid.Select(R - 1, 0, False)
                            Exit Sub
                        End If
                        ChInputGrid.Item(R, 0) = Format(HCrdEl(SecNo), UnitFormat)
                End Select
        End Select
        ' Row 1 only renames the section, so it is the one edit that leaves existing results
        ' marked current.
        If R <> 1 Then ResultsAreCurrent = False
        INeedSaved = True
        ' Every path that reaches here redraws the section so the plot reflects the edited arrays.
        PlotChSec()
        ' The results grids are rebuilt only when their tab is visible, avoiding work for a hidden
        ' view.
        If TabResults.IsSelected = True Then UpdateResultsGrids()
    End Sub

End Class
