Imports System.Windows

''' <summary>
''' Every routine here reads and writes shared module-level arrays indexed by line number from 1 to
''' LastLineNo. These are the live design arrays, the u arrays whose first index is an undo slot
''' from 0 to urMax, and the r arrays that hold one saved copy for RenumbLogical. SaveUndo, Undo,
''' Redo and LoadURData keep urIndex and urStored in step. Both renumbering routines read their
''' source data from a saved copy rather than from the live arrays they overwrite.
''' </summary>
Module UndoMod
    ''' <summary>
    ''' True only while Undo saves the current state, so SaveUndo then neither moves urIndex nor
    ''' changes urStored.
    ''' </summary>
    Dim undoing As Boolean
    ''' <summary>
    ''' Truncated end coordinates of each line's downstream inlet and of the line itself.
    ''' SaveForRenumber fills them, and RenumbLogical reads them to match inlet links after
    ''' renumbering.
    ''' </summary>
    Dim rBypassCoord() As Point
    ''' <summary>
    ''' Indexed by old line number, like rBypassCoord. After the copy pass in RenumbLogical, a line
    ''' at its new position is recognised as old line k when its truncated end coordinates equal
    ''' OrigLineCoord(k). Fix truncates toward zero, so 12.9 and 12.1 both become 12, and -3.7
    ''' becomes -3.
    ''' </summary>
    Dim OrigLineCoord() As Point

    ''' <summary>
    ''' Moves line El to number NewLine and shifts the lines in between by one, keeping downstream
    ''' links on the same lines. TotalCount maps each old number to its new one, and 0 means not yet
    ''' assigned. Returns at once when the number does not change.
    ''' </summary>
    Public Sub RenumberMe(ByVal El As Integer, ByVal NewLine As Integer)
        ' In the first case NL only starts the shift loop and then holds each target number during
        ' the copy. In the second case it is the running counter of numbers handed out, moved on
        ' by one at each assignment.
        Dim NL As Integer
        ' Holds the old number of the first line after El that inherits El's number; the numbering
        ' scan further down starts from it.
        Dim TestThis As Integer
        If El = NewLine Then Exit Sub
        ' Exactly one case runs, since equal numbers already returned. A smaller NewLine moves El
        ' down the list and pushes the lines between up by one. A larger NewLine moves El up, and
        ' the lines draining into El are numbered right after it.
        Select Case NewLine
            Case Is < El
                ' ReDim clears the map. Element 0 stays 0, so a downstream link of 0 stays 0 when
                ' passed through the map.
                ReDim TotalCount(LastLineNo)
                ' El takes NewLine and each line from NewLine to El - 1 moves up by one. Example
                ' with El = 5 and NewLine = 2: 5 -> 2, 2 -> 3, 3 -> 4, 4 -> 5, and all other lines
                ' keep their number.
                TotalCount(El) = NewLine
                NL = NewLine
                ' With NewLine = El - 1 this maps only one line, which swaps the two numbers: El =
                ' 3 and NewLine = 2 give 3 -> 2 and 2 -> 3.
                For ColumnIndex = NL To El - 1
                    TotalCount(ColumnIndex) = ColumnIndex + 1
                Next ColumnIndex
                ' After this fill every entry from 1 to LastLineNo is nonzero and each number is
                ' used once, so the map is a one-to-one reordering; only element 0 stays 0.
                For CursorX = 1 To LastLineNo
                    If TotalCount(CursorX) = 0 Then TotalCount(CursorX) = CursorX
                Next CursorX

                ' Lines below NewLine keep their numbers and data, so copying starts at NewLine.
                ' Data is read from the latest undo snapshot, one below urIndex (slot 0 when nothing
                ' lies below), which must hold the state before the move. Writing from the live arrays
                ' in place would overwrite lines not yet copied.
                Dim XX As Integer = urIndex - 1
                If XX < 0 Then XX = 0
                For ColumnIndex = NewLine To LastLineNo
                    NL = TotalCount(ColumnIndex)
                    ' Every per-line field is copied here. A field left out of this list would
                    ' keep its data under the old number and split one line's data across two
                    ' numbers.
                    StartHG(NL) = uStartHG(XX, ColumnIndex)
                    RnId(NL) = uRnId(XX, ColumnIndex)
                    DQ(NL) = uDQ(XX, ColumnIndex)
                    RC(NL) = uRC(XX, ColumnIndex)
                    Area(NL) = uA(XX, ColumnIndex)
                    ' Drainage-area points run from index 0 to MaxDAPts and composite entries from
                    ' 1 to MaxComposite. Every index of both is copied, so a moved line brings its
                    ' whole outline and composite table.
                    For ConnectingScanIndex = 0 To MaxDAPts
                        DrainArea(NL, ConnectingScanIndex).X = uDrainArea(XX, ColumnIndex, ConnectingScanIndex).X
                        DrainArea(NL, ConnectingScanIndex).Y = uDrainArea(XX, ColumnIndex, ConnectingScanIndex).Y
                    Next ConnectingScanIndex
                    For ConnectingScanIndex = 1 To MaxComposite
                        CompA(NL, ConnectingScanIndex) = uCompA(XX, ColumnIndex, ConnectingScanIndex)
                        CompRC(NL, ConnectingScanIndex) = uCompRC(XX, ColumnIndex, ConnectingScanIndex)
                        CompDesc(NL, ConnectingScanIndex) = uCompDesc(XX, ColumnIndex, ConnectingScanIndex)
                    Next ConnectingScanIndex
                    InTm(NL) = uInTm(XX, ColumnIndex)
                    InL(NL) = uInL(XX, ColumnIndex)
                    InTh(NL) = uInTh(XX, ColumnIndex)
                    ' DnInl is copied with its old number here and translated by the loop after
                    ' the copy, once all lines sit at their new numbers.
                    DnInl(NL) = uDnInl(XX, ColumnIndex)
                    Inltype(NL) = uInltype(XX, ColumnIndex)
                    WeirOvertop(NL) = uWeirOvertop(XX, ColumnIndex)
                    WeirElev(NL) = uWeirElev(XX, ColumnIndex)
                    WeirLen(NL) = uWeirLen(XX, ColumnIndex)
                    InlSag(NL) = uInlSag(XX, ColumnIndex)
                    InLid(NL) = uInLid(XX, ColumnIndex)
                    DepInl(NL) = uDepInl(XX, ColumnIndex)
                    GutterNv(NL) = uGutterNv(XX, ColumnIndex)
                    InlEdge(NL) = uInlEdge(XX, ColumnIndex)
                    GArea(NL) = uGArea(XX, ColumnIndex)
                    GtL(NL) = uGtL(XX, ColumnIndex)
                    GtW(NL) = uGtW(XX, ColumnIndex)
                    InlCap(NL) = uInlCap(XX, ColumnIndex)
                    InGs(NL) = uInGs(XX, ColumnIndex)
                    InGw(NL) = uInGw(XX, ColumnIndex)
                    InSw(NL) = uInSw(XX, ColumnIndex)
                    InSx(NL) = uInSx(XX, ColumnIndex)
                    ' Live and stored names differ for some fields: ReachLengths pairs with uRlc,
                    ' ManningN with uNvc and Area with uA. The pairing must match the one SaveUndo
                    ' and LoadURData use.
                    ReachLengths(NL) = uRlc(XX, ColumnIndex)
                    InvD(NL) = uInvD(XX, ColumnIndex)
                    InvU(NL) = uInvU(XX, ColumnIndex)
                    SLInv(NL) = uSLInv(XX, ColumnIndex)
                    ManningN(NL) = uNvc(XX, ColumnIndex)
                    PRise(NL) = uPRise(XX, ColumnIndex)
                    DnsLn(NL) = uDnsLn(XX, ColumnIndex)
                    ' QOutLineNo is likewise copied with its old number and translated after the
                    ' copy.
                    QOutLineNo(NL) = uQOutLineNo(XX, ColumnIndex)
                    OutFallType(NL) = uOutFallType(XX, ColumnIndex)
                    ' The map is complete before this loop, so the downstream number can be
                    ' translated in the same pass.
                    DnsLn(NL) = TotalCount(DnsLn(NL))
                    Ang(NL) = uAng(XX, ColumnIndex)
                    PSpan(NL) = uPSpan(XX, ColumnIndex)
                    EndElevations(NL) = uGe(XX, ColumnIndex)
                    GroundElevationDown(NL) = uGeD(XX, ColumnIndex)
                    Benching(NL) = uBench(XX, ColumnIndex)
                    LId(NL) = uLId(XX, ColumnIndex)
                    LType(NL) = uLType(XX, ColumnIndex)
                    ' ReachEndXs pairs with uXcrd and ReachStartXs with uXcrdD, the same pairing
                    ' SaveUndo uses when it writes them.
                    ReachEndXs(NL) = uXcrd(XX, ColumnIndex)
                    ReachStartXs(NL) = uXcrdD(XX, ColumnIndex)
                    Ycrd(NL) = uYcrd(XX, ColumnIndex)
                    YcrdD(NL) = uYcrdD(XX, ColumnIndex)
                    ' Point fields are copied one coordinate at a time, X then Y.
                    InId(NL).X = uInId(XX, ColumnIndex).X
                    InId(NL).Y = uInId(XX, ColumnIndex).Y
                    LnId(NL).X = uLnId(XX, ColumnIndex).X
                    LnId(NL).Y = uLnId(XX, ColumnIndex).Y
                    TcMethod(NL) = uTcMethod(XX, ColumnIndex)
                    BaseNodeCount(NL) = uNb(XX, ColumnIndex)
                    IsDiversion(NL) = uIsDiversion(XX, ColumnIndex)
                    ' DivMateLine keeps its old number until the loop after the copy translates
                    ' it.
                    DivMateLine(NL) = uDivMateLine(XX, ColumnIndex)
                    ' Each of the sheet, shallow and channel arrays holds three entries per line,
                    ' at indexes 1 to 3, and all three move with the line.
                    For ConnectingScanIndex = 1 To 3
                        SheetNv(NL, ConnectingScanIndex) = uSheetNv(XX, ColumnIndex, ConnectingScanIndex)
                        SheetFl(NL, ConnectingScanIndex) = uSheetFl(XX, ColumnIndex, ConnectingScanIndex)
                        SheetPrecip(NL, ConnectingScanIndex) = uSheetPrecip(XX, ColumnIndex, ConnectingScanIndex)
                        SheetSlope(NL, ConnectingScanIndex) = uSheetSlope(XX, ColumnIndex, ConnectingScanIndex)
                        ShallowFl(NL, ConnectingScanIndex) = uShallowFl(XX, ColumnIndex, ConnectingScanIndex)
                        ShallowSlope(NL, ConnectingScanIndex) = uShallowSlope(XX, ColumnIndex, ConnectingScanIndex)
                        ShallowSurface(NL, ConnectingScanIndex) = uShallowSurface(XX, ColumnIndex, ConnectingScanIndex)
                        ChannelArea(NL, ConnectingScanIndex) = uChannelArea(XX, ColumnIndex, ConnectingScanIndex)
                        ChannelWp(NL, ConnectingScanIndex) = uChannelWp(XX, ColumnIndex, ConnectingScanIndex)
                        ChannelSlope(NL, ConnectingScanIndex) = uChannelSlope(XX, ColumnIndex, ConnectingScanIndex)
                        ChannelNv(NL, ConnectingScanIndex) = uChannelNv(XX, ColumnIndex, ConnectingScanIndex)
                        ChannelFl(NL, ConnectingScanIndex) = uChannelFl(XX, ColumnIndex, ConnectingScanIndex)
                    Next ConnectingScanIndex
                Next ColumnIndex
                ' Runs after the copy so each inlet, outflow and diversion-mate link is read in its
                ' new position. A map value of 0 leaves the link unchanged.
                For CursorX = 1 To LastLineNo
                    ' In this case the map is full from 1 to LastLineNo, so only a link of 0 keeps
                    ' its value. With El = 5 and NewLine = 2, a DnInl of 5 becomes 2 and a DnInl
                    ' of 3 becomes 4. Lines below NewLine were not copied, yet their links are
                    ' still translated.
                    If TotalCount(DnInl(CursorX)) > 0 Then DnInl(CursorX) = TotalCount(DnInl(CursorX))
                    If TotalCount(QOutLineNo(CursorX)) > 0 Then QOutLineNo(CursorX) = TotalCount(QOutLineNo(CursorX))
                    If TotalCount(DivMateLine(CursorX)) > 0 Then DivMateLine(CursorX) = TotalCount(DivMateLine(CursorX))
                Next CursorX
            ' Worked example for the passes below: LastLineNo = 5, El = 2, NewLine = 4, DnsLn(1) =
            ' 0, DnsLn(3) = 2, DnsLn(4) = 1 and DnsLn(5) = 1. The passes build the map 1 -> 1, 2
            ' -> 4, 3 -> 5, 4 -> 2 and 5 -> 3.
            Case Is > El

                ReDim TotalCount(LastLineNo)
                TotalCount(El) = NewLine
                NL = NewLine
                For ColumnIndex = El To LastLineNo
                    For CursorX = ColumnIndex + 1 To LastLineNo
                        ' Every line draining into El or into a line already numbered here is
                        ' upstream of El and takes the next number, also where its downstream
                        ' line happened to keep its own number.
                        If DnsLn(CursorX) = ColumnIndex And TotalCount(ColumnIndex) > 0 Then
                            TotalCount(CursorX) = NL + 1
                            NL = NL + 1
                        End If
                    Next CursorX
                Next ColumnIndex
                ' Lines below El are unaffected by the move.
                For CursorX = 1 To El - 1
                    If TotalCount(CursorX) = 0 Then TotalCount(CursorX) = CursorX
                Next CursorX
                ' The first line after El that still has no number takes El's vacated number, and
                ' TestThis records it. If every later line is already mapped, TestThis stays 0.
                For CursorX = El + 1 To LastLineNo
                    If TotalCount(CursorX) = 0 Then
                        TotalCount(CursorX) = El
                        TestThis = CursorX
                        Exit For
                    End If
                Next CursorX

                ' Numbering now continues upward from El, the lowest number freed by the move.
                NL = El
                For ColumnIndex = TestThis To LastLineNo
                    For CursorX = El + 1 To LastLineNo
                        ' Numbers are handed out in sequence but never reach NewLine, which El
                        ' already holds. Lines still at 0 afterwards are handled by the fill
                        ' below.
                        If DnsLn(CursorX) = ColumnIndex And TotalCount(ColumnIndex) > 0 And NL + 1 <> NewLine Then
                            If TotalCount(ColumnIndex) <> ColumnIndex Then
                                TotalCount(CursorX) = NL + 1
                            Else
                                TotalCount(CursorX) = NL + 1
                            End If
                            NL = NL + 1
                        ElseIf DnsLn(ColumnIndex) = 0 And TotalCount(ColumnIndex) = 0 And NL + 1 <> NewLine Then
                            TotalCount(ColumnIndex) = NL + 1
                            NL = NL + 1
                            Exit For
                        End If
                    Next CursorX

                    ' A line not reached by the scan above is numbered once its downstream line
                    ' has a number.
                    If TotalCount(ColumnIndex) = 0 And DnsLn(ColumnIndex) > 0 And TotalCount(DnsLn(ColumnIndex)) > 0 And NL + 1 <> NewLine Then
                        TotalCount(ColumnIndex) = NL + 1
                        NL = NL + 1
                    End If
                Next ColumnIndex

                ' Each old line from NewLine up that still has no number gets the smallest number
                ' from El upward that no line holds yet. The map is scanned in full for every
                ' candidate, so cost grows with the cube of the line count.
                Dim Found As Integer = 0
                ' In the example every entry is already set, so this pass changes nothing. A
                ' candidate number is accepted only when no entry from 1 to LastLineNo holds it
                ' yet.
                For CursorX = NewLine To LastLineNo
                    If TotalCount(CursorX) = 0 Then
                        For ConnectingScanIndex = El To LastLineNo
                            Found = 0
                            For ColumnIndex = 1 To LastLineNo
                                If TotalCount(ColumnIndex) = ConnectingScanIndex Then Found = 1
                            Next ColumnIndex
                            If Found = 0 Then
                                TotalCount(CursorX) = ConnectingScanIndex
                                Exit For
                            End If
                        Next ConnectingScanIndex
                    End If
                Next CursorX
                ' SaveUndo writes a snapshot and then advances urIndex, so the latest snapshot is
                ' one below urIndex. Slot 0 is used when nothing lies below.
                Dim XX As Integer = urIndex - 1
                If XX < 0 Then XX = 0
                ' Only El to LastLineNo change, and they are read from the snapshot so that writes
                ' cannot overwrite lines not yet copied.
                For ColumnIndex = El To LastLineNo
                    NL = TotalCount(ColumnIndex)
                    StartHG(NL) = uStartHG(XX, ColumnIndex)
                    RnId(NL) = uRnId(XX, ColumnIndex)
                    DQ(NL) = uDQ(XX, ColumnIndex)
                    RC(NL) = uRC(XX, ColumnIndex)
                    Area(NL) = uA(XX, ColumnIndex)
                    For ConnectingScanIndex = 0 To MaxDAPts
                        DrainArea(NL, ConnectingScanIndex).X = uDrainArea(XX, ColumnIndex, ConnectingScanIndex).X
                        DrainArea(NL, ConnectingScanIndex).Y = uDrainArea(XX, ColumnIndex, ConnectingScanIndex).Y
                    Next ConnectingScanIndex
                    For ConnectingScanIndex = 1 To MaxComposite
                        CompA(NL, ConnectingScanIndex) = uCompA(XX, ColumnIndex, ConnectingScanIndex)
                        CompRC(NL, ConnectingScanIndex) = uCompRC(XX, ColumnIndex, ConnectingScanIndex)
                        CompDesc(NL, ConnectingScanIndex) = uCompDesc(XX, ColumnIndex, ConnectingScanIndex)
                    Next ConnectingScanIndex
                    InTm(NL) = uInTm(XX, ColumnIndex)
                    InL(NL) = uInL(XX, ColumnIndex)
                    InTh(NL) = uInTh(XX, ColumnIndex)
                    ' DnInl and QOutLineNo are copied with their old numbers and translated after
                    ' the copy.
                    DnInl(NL) = uDnInl(XX, ColumnIndex)
                    QOutLineNo(NL) = uQOutLineNo(XX, ColumnIndex)
                    OutFallType(NL) = uOutFallType(XX, ColumnIndex)
                    Inltype(NL) = uInltype(XX, ColumnIndex)
                    WeirOvertop(NL) = uWeirOvertop(XX, ColumnIndex)
                    WeirElev(NL) = uWeirElev(XX, ColumnIndex)
                    WeirLen(NL) = uWeirLen(XX, ColumnIndex)
                    InlSag(NL) = uInlSag(XX, ColumnIndex)
                    InLid(NL) = uInLid(XX, ColumnIndex)
                    DepInl(NL) = uDepInl(XX, ColumnIndex)
                    GutterNv(NL) = uGutterNv(XX, ColumnIndex)
                    InlEdge(NL) = uInlEdge(XX, ColumnIndex)
                    GArea(NL) = uGArea(XX, ColumnIndex)
                    GtL(NL) = uGtL(XX, ColumnIndex)
                    GtW(NL) = uGtW(XX, ColumnIndex)
                    InlCap(NL) = uInlCap(XX, ColumnIndex)
                    InGs(NL) = uInGs(XX, ColumnIndex)
                    InGw(NL) = uInGw(XX, ColumnIndex)
                    InSw(NL) = uInSw(XX, ColumnIndex)
                    InSx(NL) = uInSx(XX, ColumnIndex)
                    ReachLengths(NL) = uRlc(XX, ColumnIndex)
                    InvD(NL) = uInvD(XX, ColumnIndex)
                    InvU(NL) = uInvU(XX, ColumnIndex)
                    SLInv(NL) = uSLInv(XX, ColumnIndex)
                    ManningN(NL) = uNvc(XX, ColumnIndex)
                    PRise(NL) = uPRise(XX, ColumnIndex)
                    DnsLn(NL) = uDnsLn(XX, ColumnIndex)
                    DnsLn(NL) = TotalCount(DnsLn(NL))
                    Ang(NL) = uAng(XX, ColumnIndex)
                    PSpan(NL) = uPSpan(XX, ColumnIndex)
                    EndElevations(NL) = uGe(XX, ColumnIndex)
                    GroundElevationDown(NL) = uGeD(XX, ColumnIndex)
                    Benching(NL) = uBench(XX, ColumnIndex)
                    LId(NL) = uLId(XX, ColumnIndex)
                    LType(NL) = uLType(XX, ColumnIndex)
                    ReachEndXs(NL) = uXcrd(XX, ColumnIndex)
                    ReachStartXs(NL) = uXcrdD(XX, ColumnIndex)
                    Ycrd(NL) = uYcrd(XX, ColumnIndex)
                    YcrdD(NL) = uYcrdD(XX, ColumnIndex)
                    InId(NL).X = uInId(XX, ColumnIndex).X
                    InId(NL).Y = uInId(XX, ColumnIndex).Y
                    LnId(NL).X = uLnId(XX, ColumnIndex).X
                    LnId(NL).Y = uLnId(XX, ColumnIndex).Y
                    TcMethod(NL) = uTcMethod(XX, ColumnIndex)
                    BaseNodeCount(NL) = uNb(XX, ColumnIndex)
                    IsDiversion(NL) = uIsDiversion(XX, ColumnIndex)
                    DivMateLine(NL) = uDivMateLine(XX, ColumnIndex)
                    For ConnectingScanIndex = 1 To 3
                        SheetNv(NL, ConnectingScanIndex) = uSheetNv(XX, ColumnIndex, ConnectingScanIndex)
                        SheetFl(NL, ConnectingScanIndex) = uSheetFl(XX, ColumnIndex, ConnectingScanIndex)
                        SheetPrecip(NL, ConnectingScanIndex) = uSheetPrecip(XX, ColumnIndex, ConnectingScanIndex)
                        SheetSlope(NL, ConnectingScanIndex) = uSheetSlope(XX, ColumnIndex, ConnectingScanIndex)
                        ShallowFl(NL, ConnectingScanIndex) = uShallowFl(XX, ColumnIndex, ConnectingScanIndex)
                        ShallowSlope(NL, ConnectingScanIndex) = uShallowSlope(XX, ColumnIndex, ConnectingScanIndex)
                        ShallowSurface(NL, ConnectingScanIndex) = uShallowSurface(XX, ColumnIndex, ConnectingScanIndex)
                        ChannelArea(NL, ConnectingScanIndex) = uChannelArea(XX, ColumnIndex, ConnectingScanIndex)
                        ChannelWp(NL, ConnectingScanIndex) = uChannelWp(XX, ColumnIndex, ConnectingScanIndex)
                        ChannelSlope(NL, ConnectingScanIndex) = uChannelSlope(XX, ColumnIndex, ConnectingScanIndex)
                        ChannelNv(NL, ConnectingScanIndex) = uChannelNv(XX, ColumnIndex, ConnectingScanIndex)
                        ChannelFl(NL, ConnectingScanIndex) = uChannelFl(XX, ColumnIndex, ConnectingScanIndex)
                    Next ConnectingScanIndex
                Next ColumnIndex
                ' Links are translated for every line, including lines below El that point into
                ' the moved range. A map value of 0 leaves the link unchanged.
                For CursorX = 1 To LastLineNo
                    ' In the example a DnInl of 2 becomes 4 and one of 4 becomes 2. A link of 0
                    ' stays 0 because element 0 of the map is never set.
                    If TotalCount(DnInl(CursorX)) > 0 Then DnInl(CursorX) = TotalCount(DnInl(CursorX))
                    If TotalCount(DivMateLine(CursorX)) > 0 Then DivMateLine(CursorX) = TotalCount(DivMateLine(CursorX))
                Next CursorX
                ' QOutLineNo is translated in a pass of its own. Each value is still read and
                ' written only once, so the order of the two passes does not change the result.
                For CursorX = 1 To LastLineNo
                    If TotalCount(QOutLineNo(CursorX)) > 0 Then QOutLineNo(CursorX) = TotalCount(QOutLineNo(CursorX))
                Next CursorX
        End Select
    End Sub
    ''' <summary>
    ''' Writes the current design into undo slot urIndex; urStored is the highest slot Redo may
    ''' reach. A normal save made after an Undo drops the slots above, so the redo history ends at
    ''' the new snapshot. Example: with urIndex 2 and urStored 2, a save writes slot 2 and sets both
    ''' to 3. Undo then writes the current state into slot 3, steps to 2 and loads it. Redo steps
    ''' back to 3 and loads what Undo saved.
    ''' </summary>
    Public Sub SaveUndo()
        ' Example of the second branch: urIndex 2 with urStored 4 sets urStored to 3, so Redo can
        ' no longer reach slot 4.
        If undoing = False And urStored = urIndex Then
            urStored = urStored + 1
        ElseIf undoing = False And urIndex < urStored Then
            urStored = urIndex + 1
        End If

        ' XX first walks the slots during a shift and then names the slot being written.
        Dim XX As Integer
        Dim NewLast As Integer
        ' When the slots are full, every snapshot moves down one slot and slot 0 is dropped, so
        ' the newest snapshot is written one slot below the top, and urIndex moves down with it.
        If urStored > urMax Then
            urStored = urMax
            urIndex = urIndex - 1
            NewLast = 0
            ' Example with urMax 10, urIndex 10 and urStored 10. urStored rises to 11 and is
            ' clamped to 10, and urIndex drops to 9. Slots 1 to 10 move into 0 to 9, the new state
            ' is written to slot 9, and urIndex ends at 10. The oldest snapshot, in slot 0, is
            ' lost.
            For XX = 0 To urMax - 1
                NewLast = XX + 1
                undoToolTip(XX) = undoToolTip(NewLast)
                redoToolTip(XX) = redoToolTip(NewLast)
                ' The tooltips and uLop move with their slot, so each slot keeps its texts and its
                ' own line count.
                uLop(XX) = uLop(NewLast)
                ' All Max lines are moved, not just the used ones, because slots can hold
                ' different line counts; uLop records how many are valid.
                For CursorX = 1 To Max
                    ' Data is copied from slot XX + 1 into XX with XX rising, so each source slot
                    ' is read before it is overwritten.
                    uStartHG(XX, CursorX) = uStartHG(NewLast, CursorX)
                    uRnId(XX, CursorX) = uRnId(NewLast, CursorX)
                    uDQ(XX, CursorX) = uDQ(NewLast, CursorX)
                    uRC(XX, CursorX) = uRC(NewLast, CursorX)
                    uA(XX, CursorX) = uA(NewLast, CursorX)
                    For ConnectingScanIndex = 0 To MaxDAPts
                        uDrainArea(XX, CursorX, ConnectingScanIndex).X = uDrainArea(NewLast, CursorX, ConnectingScanIndex).X
                        uDrainArea(XX, CursorX, ConnectingScanIndex).Y = uDrainArea(NewLast, CursorX, ConnectingScanIndex).Y
                    Next ConnectingScanIndex
                    For ConnectingScanIndex = 1 To MaxComposite
                        uCompA(XX, CursorX, ConnectingScanIndex) = uCompA(NewLast, CursorX, ConnectingScanIndex)
                        uCompRC(XX, CursorX, ConnectingScanIndex) = uCompRC(NewLast, CursorX, ConnectingScanIndex)
                        uCompDesc(XX, CursorX, ConnectingScanIndex) = uCompDesc(NewLast, CursorX, ConnectingScanIndex)
                    Next
                    uInTm(XX, CursorX) = uInTm(NewLast, CursorX)
                    uInL(XX, CursorX) = uInL(NewLast, CursorX)
                    uInTh(XX, CursorX) = uInTh(NewLast, CursorX)
                    uDnInl(XX, CursorX) = uDnInl(NewLast, CursorX)
                    uInltype(XX, CursorX) = uInltype(NewLast, CursorX)
                    uWeirOvertop(XX, CursorX) = uWeirOvertop(NewLast, CursorX)
                    uWeirElev(XX, CursorX) = uWeirElev(NewLast, CursorX)
                    uWeirLen(XX, CursorX) = uWeirLen(NewLast, CursorX)
                    uInlSag(XX, CursorX) = uInlSag(NewLast, CursorX)
                    uInLid(XX, CursorX) = uInLid(NewLast, CursorX)
                    uDepInl(XX, CursorX) = uDepInl(NewLast, CursorX)
                    uGutterNv(XX, CursorX) = uGutterNv(NewLast, CursorX)
                    uGArea(XX, CursorX) = uGArea(NewLast, CursorX)
                    uGtL(XX, CursorX) = uGtL(NewLast, CursorX)
                    uGtW(XX, CursorX) = uGtW(NewLast, CursorX)
                    uInlCap(XX, CursorX) = uInlCap(NewLast, CursorX)
                    uInGs(XX, CursorX) = uInGs(NewLast, CursorX)
                    uInGw(XX, CursorX) = uInGw(NewLast, CursorX)
                    uInSw(XX, CursorX) = uInSw(NewLast, CursorX)
                    uInSx(XX, CursorX) = uInSx(NewLast, CursorX)
                    uInlEdge(XX, CursorX) = uInlEdge(NewLast, CursorX)
                    uRlc(XX, CursorX) = uRlc(NewLast, CursorX)
                    uInvD(XX, CursorX) = uInvD(NewLast, CursorX)
                    uInvU(XX, CursorX) = uInvU(NewLast, CursorX)
                    uSLInv(XX, CursorX) = uSLInv(NewLast, CursorX)
                    uNvc(XX, CursorX) = uNvc(NewLast, CursorX)
                    uPRise(XX, CursorX) = uPRise(NewLast, CursorX)
                    uDnsLn(XX, CursorX) = uDnsLn(NewLast, CursorX)
                    uQOutLineNo(XX, CursorX) = uQOutLineNo(NewLast, CursorX)
                    uOutFallType(XX, CursorX) = uOutFallType(NewLast, CursorX)
                    uAng(XX, CursorX) = uAng(NewLast, CursorX)
                    uPSpan(XX, CursorX) = uPSpan(NewLast, CursorX)
                    uGe(XX, CursorX) = uGe(NewLast, CursorX)
                    uGeD(XX, CursorX) = uGeD(NewLast, CursorX)
                    uBench(XX, CursorX) = uBench(NewLast, CursorX)
                    uLId(XX, CursorX) = uLId(NewLast, CursorX)
                    uLType(XX, CursorX) = uLType(NewLast, CursorX)
                    uXcrd(XX, CursorX) = uXcrd(NewLast, CursorX)
                    uXcrdD(XX, CursorX) = uXcrdD(NewLast, CursorX)
                    uYcrd(XX, CursorX) = uYcrd(NewLast, CursorX)
                    uYcrdD(XX, CursorX) = uYcrdD(NewLast, CursorX)
                    uInId(XX, CursorX).X = uInId(NewLast, CursorX).X
                    uInId(XX, CursorX).Y = uInId(NewLast, CursorX).Y
                    uLnId(XX, CursorX).X = uLnId(NewLast, CursorX).X
                    uLnId(XX, CursorX).Y = uLnId(NewLast, CursorX).Y
                    uNb(XX, CursorX) = uNb(NewLast, CursorX)
                    uIsDiversion(XX, CursorX) = uIsDiversion(NewLast, CursorX)
                    uDivMateLine(XX, CursorX) = uDivMateLine(NewLast, CursorX)
                    uTcMethod(XX, CursorX) = uTcMethod(NewLast, CursorX)
                    For ConnectingScanIndex = 1 To 3
                        uSheetNv(XX, CursorX, ConnectingScanIndex) = uSheetNv(NewLast, CursorX, ConnectingScanIndex)
                        uSheetFl(XX, CursorX, ConnectingScanIndex) = uSheetFl(NewLast, CursorX, ConnectingScanIndex)
                        uSheetPrecip(XX, CursorX, ConnectingScanIndex) = uSheetPrecip(NewLast, CursorX, ConnectingScanIndex)
                        uSheetSlope(XX, CursorX, ConnectingScanIndex) = uSheetSlope(NewLast, CursorX, ConnectingScanIndex)
                        uShallowFl(XX, CursorX, ConnectingScanIndex) = uShallowFl(NewLast, CursorX, ConnectingScanIndex)
                        uShallowSlope(XX, CursorX, ConnectingScanIndex) = uShallowSlope(NewLast, CursorX, ConnectingScanIndex)
                        uShallowSurface(XX, CursorX, ConnectingScanIndex) = uShallowSurface(NewLast, CursorX, ConnectingScanIndex)
                        uChannelArea(XX, CursorX, ConnectingScanIndex) = uChannelArea(NewLast, CursorX, ConnectingScanIndex)
                        uChannelWp(XX, CursorX, ConnectingScanIndex) = uChannelWp(NewLast, CursorX, ConnectingScanIndex)
                        uChannelSlope(XX, CursorX, ConnectingScanIndex) = uChannelSlope(NewLast, CursorX, ConnectingScanIndex)
                        uChannelNv(XX, CursorX, ConnectingScanIndex) = uChannelNv(NewLast, CursorX, ConnectingScanIndex)
                        uChannelFl(XX, CursorX, ConnectingScanIndex) = uChannelFl(NewLast, CursorX, ConnectingScanIndex)
                    Next ConnectingScanIndex
                Next CursorX
                uLbIndex(XX) = uLbIndex(NewLast)
                ' The count is moved first so the loop bound matches the labels being moved.
                For CursorX = 1 To uLbIndex(XX)
                    uMyLabel(XX, CursorX).Text = uMyLabel(NewLast, CursorX).Text
                    uMyLabel(XX, CursorX).FName = uMyLabel(NewLast, CursorX).FName
                    uMyLabel(XX, CursorX).FSize = uMyLabel(NewLast, CursorX).FSize
                    uMyLabel(XX, CursorX).FColor = uMyLabel(NewLast, CursorX).FColor
                    uMyLabel(XX, CursorX).X = uMyLabel(NewLast, CursorX).X
                    uMyLabel(XX, CursorX).Y = uMyLabel(NewLast, CursorX).Y
                Next CursorX
                ' Each slot holds one crossing record, which is moved field by field.
                uCrossing(XX).X1 = uCrossing(NewLast).X1
                uCrossing(XX).Y1 = uCrossing(NewLast).Y1
                uCrossing(XX).X2 = uCrossing(NewLast).X2
                uCrossing(XX).Y2 = uCrossing(NewLast).Y2
                uCrossing(XX).Z1 = uCrossing(NewLast).Z1
                uCrossing(XX).Z2 = uCrossing(NewLast).Z2
                uCrossing(XX).Shape = uCrossing(NewLast).Shape
                uCrossing(XX).Wid = uCrossing(NewLast).Wid
                uCrossing(XX).Ht = uCrossing(NewLast).Ht
                uCrossing(XX).Exist = uCrossing(NewLast).Exist
                uCrossing(XX).Id = uCrossing(NewLast).Id
            Next XX
        End If
        ' XX now names the slot to write: the current urIndex, already lowered by one when the
        ' slots were shifted.
        XX = urIndex
        ' The line count goes into the slot first; LoadURData reads it back to decide how many
        ' lines to restore.
        uLop(XX) = LastLineNo
        For CursorX = 1 To LastLineNo
            uStartHG(XX, CursorX) = StartHG(CursorX)
            uRnId(XX, CursorX) = RnId(CursorX)
            uDQ(XX, CursorX) = DQ(CursorX)
            uRC(XX, CursorX) = RC(CursorX)
            uA(XX, CursorX) = Area(CursorX)
            For ConnectingScanIndex = 0 To MaxDAPts
                ' DrainArea has an element 0 for each line, and it is saved like the others.
                uDrainArea(XX, CursorX, ConnectingScanIndex).X = DrainArea(CursorX, ConnectingScanIndex).X
                uDrainArea(XX, CursorX, ConnectingScanIndex).Y = DrainArea(CursorX, ConnectingScanIndex).Y
            Next ConnectingScanIndex
            For ConnectingScanIndex = 1 To MaxComposite
                uCompA(XX, CursorX, ConnectingScanIndex) = CompA(CursorX, ConnectingScanIndex)
                uCompRC(XX, CursorX, ConnectingScanIndex) = CompRC(CursorX, ConnectingScanIndex)
                uCompDesc(XX, CursorX, ConnectingScanIndex) = CompDesc(CursorX, ConnectingScanIndex)
            Next ConnectingScanIndex
            uInTm(XX, CursorX) = InTm(CursorX)
            uInL(XX, CursorX) = InL(CursorX)
            uInTh(XX, CursorX) = InTh(CursorX)
            uDnInl(XX, CursorX) = DnInl(CursorX)
            uInltype(XX, CursorX) = Inltype(CursorX)
            uWeirOvertop(XX, CursorX) = WeirOvertop(CursorX)
            uWeirElev(XX, CursorX) = WeirElev(CursorX)
            uWeirLen(XX, CursorX) = WeirLen(CursorX)
            uInlSag(XX, CursorX) = InlSag(CursorX)
            uInLid(XX, CursorX) = InLid(CursorX)
            uDepInl(XX, CursorX) = DepInl(CursorX)
            uGutterNv(XX, CursorX) = GutterNv(CursorX)
            uGArea(XX, CursorX) = GArea(CursorX)
            uGtL(XX, CursorX) = GtL(CursorX)
            uGtW(XX, CursorX) = GtW(CursorX)
            uInlCap(XX, CursorX) = InlCap(CursorX)
            uInGs(XX, CursorX) = InGs(CursorX)
            uInGw(XX, CursorX) = InGw(CursorX)
            uInSw(XX, CursorX) = InSw(CursorX)
            uInSx(XX, CursorX) = InSx(CursorX)
            uInlEdge(XX, CursorX) = InlEdge(CursorX)
            uRlc(XX, CursorX) = ReachLengths(CursorX)
            uInvD(XX, CursorX) = InvD(CursorX)
            uInvU(XX, CursorX) = InvU(CursorX)
            uSLInv(XX, CursorX) = SLInv(CursorX)
            uNvc(XX, CursorX) = ManningN(CursorX)
            uPRise(XX, CursorX) = PRise(CursorX)
            uDnsLn(XX, CursorX) = DnsLn(CursorX)
            uQOutLineNo(XX, CursorX) = QOutLineNo(CursorX)
            uOutFallType(XX, CursorX) = OutFallType(CursorX)
            uAng(XX, CursorX) = Ang(CursorX)
            uPSpan(XX, CursorX) = PSpan(CursorX)
            uGe(XX, CursorX) = EndElevations(CursorX)
            uGeD(XX, CursorX) = GroundElevationDown(CursorX)
            uBench(XX, CursorX) = Benching(CursorX)
            uLId(XX, CursorX) = LId(CursorX)
            uLType(XX, CursorX) = LType(CursorX)
            uXcrd(XX, CursorX) = ReachEndXs(CursorX)
            uXcrdD(XX, CursorX) = ReachStartXs(CursorX)
            uYcrd(XX, CursorX) = Ycrd(CursorX)
            uYcrdD(XX, CursorX) = YcrdD(CursorX)
            uInId(XX, CursorX).X = InId(CursorX).X
            uInId(XX, CursorX).Y = InId(CursorX).Y
            uLnId(XX, CursorX).X = LnId(CursorX).X
            uLnId(XX, CursorX).Y = LnId(CursorX).Y
            uNb(XX, CursorX) = BaseNodeCount(CursorX)
            uIsDiversion(XX, CursorX) = IsDiversion(CursorX)
            uDivMateLine(XX, CursorX) = DivMateLine(CursorX)
            uTcMethod(XX, CursorX) = TcMethod(CursorX)
            For ConnectingScanIndex = 1 To 3
                uSheetNv(XX, CursorX, ConnectingScanIndex) = SheetNv(CursorX, ConnectingScanIndex)
                uSheetFl(XX, CursorX, ConnectingScanIndex) = SheetFl(CursorX, ConnectingScanIndex)
                uSheetPrecip(XX, CursorX, ConnectingScanIndex) = SheetPrecip(CursorX, ConnectingScanIndex)
                uSheetSlope(XX, CursorX, ConnectingScanIndex) = SheetSlope(CursorX, ConnectingScanIndex)
                uShallowFl(XX, CursorX, ConnectingScanIndex) = ShallowFl(CursorX, ConnectingScanIndex)
                uShallowSlope(XX, CursorX, ConnectingScanIndex) = ShallowSlope(CursorX, ConnectingScanIndex)
                uShallowSurface(XX, CursorX, ConnectingScanIndex) = ShallowSurface(CursorX, ConnectingScanIndex)
                uChannelArea(XX, CursorX, ConnectingScanIndex) = ChannelArea(CursorX, ConnectingScanIndex)
                uChannelWp(XX, CursorX, ConnectingScanIndex) = ChannelWp(CursorX, ConnectingScanIndex)
                uChannelSlope(XX, CursorX, ConnectingScanIndex) = ChannelSlope(CursorX, ConnectingScanIndex)
                uChannelNv(XX, CursorX, ConnectingScanIndex) = ChannelNv(CursorX, ConnectingScanIndex)
                uChannelFl(XX, CursorX, ConnectingScanIndex) = ChannelFl(CursorX, ConnectingScanIndex)
            Next ConnectingScanIndex
        Next CursorX

        ' The label count is stored with the slot for the same reason as uLop.
        uLbIndex(XX) = LbIndex
        For CursorX = 1 To LbIndex
            uMyLabel(XX, CursorX).Text = MyLabel(CursorX).Text
            uMyLabel(XX, CursorX).FName = MyLabel(CursorX).FName
            uMyLabel(XX, CursorX).FSize = MyLabel(CursorX).FSize
            uMyLabel(XX, CursorX).FColor = MyLabel(CursorX).FColor
            uMyLabel(XX, CursorX).X = MyLabel(CursorX).X
            uMyLabel(XX, CursorX).Y = MyLabel(CursorX).Y
        Next CursorX
        uCrossing(XX).X1 = Crossing.X1
        uCrossing(XX).Y1 = Crossing.Y1
        uCrossing(XX).X2 = Crossing.X2
        uCrossing(XX).Y2 = Crossing.Y2
        uCrossing(XX).Z1 = Crossing.Z1
        uCrossing(XX).Z2 = Crossing.Z2
        uCrossing(XX).Shape = Crossing.Shape
        uCrossing(XX).Wid = Crossing.Wid
        uCrossing(XX).Ht = Crossing.Ht
        uCrossing(XX).Exist = Crossing.Exist
        uCrossing(XX).Id = Crossing.Id
        ' The save made inside Undo does not advance urIndex, so the state it records sits where
        ' Redo will look.
        If undoing = False Then
            urIndex = urIndex + 1
            ' The cap keeps urIndex within the slot range 0 to urMax.
            If urIndex > urMax Then urIndex = urMax
        End If
    End Sub

    ''' <summary>
    ''' The current design is saved at urIndex before stepping back, so Redo can return to it.
    ''' urIndex stops at 0.
    ''' </summary>
    Public Sub Undo()
        ' The flag must be cleared right after the save. Left set, later saves would neither
        ' advance urIndex nor update urStored.
        undoing = True
        SaveUndo()
        undoing = False
        ' At urIndex 0 the state is saved into slot 0, the index is held at 0, and the same slot
        ' is loaded back, so the design is unchanged.
        urIndex = urIndex - 1
        If urIndex < 0 Then urIndex = 0
        LoadURData()
    End Sub

    ''' <summary>
    ''' Steps forward, but never past urMax or the last stored slot.
    ''' </summary>
    Public Sub Redo()
        ' Example: urIndex 2 with urStored 3 loads slot 3. A second Redo tries 4, is held at 3 and
        ' reloads slot 3.
        urIndex = urIndex + 1
        If urIndex > urMax Then
            urIndex = urMax
        ElseIf urIndex > urStored Then
            urIndex = urStored
        End If
        LoadURData()
    End Sub
    ''' <summary>
    ''' Restores slot urIndex. LastLineNo and LbIndex are taken from the slot first, so exactly the
    ''' saved lines and labels are restored. Entries above them are left as they were.
    ''' </summary>
    Public Sub LoadURData()
        ' The line count must be set before the loop because it is the loop bound.
        LastLineNo = uLop(urIndex)
        For CursorX = 1 To LastLineNo
            StartHG(CursorX) = uStartHG(urIndex, CursorX)
            RnId(CursorX) = uRnId(urIndex, CursorX)
            DQ(CursorX) = uDQ(urIndex, CursorX)
            RC(CursorX) = uRC(urIndex, CursorX)
            Area(CursorX) = uA(urIndex, CursorX)
            For ConnectingScanIndex = 0 To MaxDAPts
                DrainArea(CursorX, ConnectingScanIndex).X = uDrainArea(urIndex, CursorX, ConnectingScanIndex).X
                DrainArea(CursorX, ConnectingScanIndex).Y = uDrainArea(urIndex, CursorX, ConnectingScanIndex).Y
            Next ConnectingScanIndex
            For ConnectingScanIndex = 1 To MaxComposite
                CompA(CursorX, ConnectingScanIndex) = uCompA(urIndex, CursorX, ConnectingScanIndex)
                CompRC(CursorX, ConnectingScanIndex) = uCompRC(urIndex, CursorX, ConnectingScanIndex)
                CompDesc(CursorX, ConnectingScanIndex) = uCompDesc(urIndex, CursorX, ConnectingScanIndex)
            Next ConnectingScanIndex
            InTm(CursorX) = uInTm(urIndex, CursorX)
            InL(CursorX) = uInL(urIndex, CursorX)
            InTh(CursorX) = uInTh(urIndex, CursorX)
            DnInl(CursorX) = uDnInl(urIndex, CursorX)
            Inltype(CursorX) = uInltype(urIndex, CursorX)
            WeirOvertop(CursorX) = uWeirOvertop(urIndex, CursorX)
            WeirElev(CursorX) = uWeirElev(urIndex, CursorX)
            WeirLen(CursorX) = uWeirLen(urIndex, CursorX)
            InlSag(CursorX) = uInlSag(urIndex, CursorX)
            InLid(CursorX) = uInLid(urIndex, CursorX)
            DepInl(CursorX) = uDepInl(urIndex, CursorX)
            GutterNv(CursorX) = uGutterNv(urIndex, CursorX)
            GArea(CursorX) = uGArea(urIndex, CursorX)
            GtL(CursorX) = uGtL(urIndex, CursorX)
            GtW(CursorX) = uGtW(urIndex, CursorX)
            InlCap(CursorX) = uInlCap(urIndex, CursorX)
            InGs(CursorX) = uInGs(urIndex, CursorX)
            InGw(CursorX) = uInGw(urIndex, CursorX)
            InSw(CursorX) = uInSw(urIndex, CursorX)
            InSx(CursorX) = uInSx(urIndex, CursorX)
            InlEdge(CursorX) = uInlEdge(urIndex, CursorX)
            ReachLengths(CursorX) = uRlc(urIndex, CursorX)
            InvD(CursorX) = uInvD(urIndex, CursorX)
            InvU(CursorX) = uInvU(urIndex, CursorX)
            SLInv(CursorX) = uSLInv(urIndex, CursorX)
            ManningN(CursorX) = uNvc(urIndex, CursorX)
            PRise(CursorX) = uPRise(urIndex, CursorX)
            ' The link fields come back with the numbers they had when saved. Because
            ' RenumbLogical saves before renumbering, Undo restores the old links as well as the
            ' old order.
            DnsLn(CursorX) = uDnsLn(urIndex, CursorX)
            QOutLineNo(CursorX) = uQOutLineNo(urIndex, CursorX)
            OutFallType(CursorX) = uOutFallType(urIndex, CursorX)
            Ang(CursorX) = uAng(urIndex, CursorX)
            PSpan(CursorX) = uPSpan(urIndex, CursorX)
            EndElevations(CursorX) = uGe(urIndex, CursorX)
            GroundElevationDown(CursorX) = uGeD(urIndex, CursorX)
            Benching(CursorX) = uBench(urIndex, CursorX)
            LId(CursorX) = uLId(urIndex, CursorX)
            LType(CursorX) = uLType(urIndex, CursorX)
            ReachEndXs(CursorX) = uXcrd(urIndex, CursorX)
            ReachStartXs(CursorX) = uXcrdD(urIndex, CursorX)
            Ycrd(CursorX) = uYcrd(urIndex, CursorX)
            YcrdD(CursorX) = uYcrdD(urIndex, CursorX)
            InId(CursorX).X = uInId(urIndex, CursorX).X
            InId(CursorX).Y = uInId(urIndex, CursorX).Y
            LnId(CursorX).X = uLnId(urIndex, CursorX).X
            LnId(CursorX).Y = uLnId(urIndex, CursorX).Y
            BaseNodeCount(CursorX) = uNb(urIndex, CursorX)
            IsDiversion(CursorX) = uIsDiversion(urIndex, CursorX)
            DivMateLine(CursorX) = uDivMateLine(urIndex, CursorX)
            TcMethod(CursorX) = uTcMethod(urIndex, CursorX)
            For ConnectingScanIndex = 1 To 3
                SheetNv(CursorX, ConnectingScanIndex) = uSheetNv(urIndex, CursorX, ConnectingScanIndex)
                SheetFl(CursorX, ConnectingScanIndex) = uSheetFl(urIndex, CursorX, ConnectingScanIndex)
                SheetPrecip(CursorX, ConnectingScanIndex) = uSheetPrecip(urIndex, CursorX, ConnectingScanIndex)
                SheetSlope(CursorX, ConnectingScanIndex) = uSheetSlope(urIndex, CursorX, ConnectingScanIndex)
                ShallowFl(CursorX, ConnectingScanIndex) = uShallowFl(urIndex, CursorX, ConnectingScanIndex)
                ShallowSlope(CursorX, ConnectingScanIndex) = uShallowSlope(urIndex, CursorX, ConnectingScanIndex)
                ShallowSurface(CursorX, ConnectingScanIndex) = uShallowSurface(urIndex, CursorX, ConnectingScanIndex)
                ChannelArea(CursorX, ConnectingScanIndex) = uChannelArea(urIndex, CursorX, ConnectingScanIndex)
                ChannelWp(CursorX, ConnectingScanIndex) = uChannelWp(urIndex, CursorX, ConnectingScanIndex)
                ChannelSlope(CursorX, ConnectingScanIndex) = uChannelSlope(urIndex, CursorX, ConnectingScanIndex)
                ChannelNv(CursorX, ConnectingScanIndex) = uChannelNv(urIndex, CursorX, ConnectingScanIndex)
                ChannelFl(CursorX, ConnectingScanIndex) = uChannelFl(urIndex, CursorX, ConnectingScanIndex)
            Next ConnectingScanIndex
        Next CursorX
        ' LbIndex is restored before its loop for the same reason as LastLineNo.
        LbIndex = uLbIndex(urIndex)
        For CursorX = 1 To LbIndex
            MyLabel(CursorX).Text = uMyLabel(urIndex, CursorX).Text
            MyLabel(CursorX).FName = uMyLabel(urIndex, CursorX).FName
            MyLabel(CursorX).FSize = uMyLabel(urIndex, CursorX).FSize
            MyLabel(CursorX).FColor = uMyLabel(urIndex, CursorX).FColor
            MyLabel(CursorX).X = uMyLabel(urIndex, CursorX).X
            MyLabel(CursorX).Y = uMyLabel(urIndex, CursorX).Y
        Next CursorX
        ' The single crossing record is replaced field by field.
        Crossing.X1 = uCrossing(urIndex).X1
        Crossing.Y1 = uCrossing(urIndex).Y1
        Crossing.X2 = uCrossing(urIndex).X2
        Crossing.Y2 = uCrossing(urIndex).Y2
        Crossing.Z1 = uCrossing(urIndex).Z1
        Crossing.Z2 = uCrossing(urIndex).Z2
        Crossing.Shape = uCrossing(urIndex).Shape
        Crossing.Wid = uCrossing(urIndex).Wid
        Crossing.Ht = uCrossing(urIndex).Ht
        Crossing.Exist = uCrossing(urIndex).Exist
        Crossing.Id = uCrossing(urIndex).Id
    End Sub

    ''' <summary>
    ''' Saves the current design into the r arrays for RenumbLogical. It also records truncated
    ''' coordinates so inlet links can be matched again after line numbers change.
    ''' </summary>
    Public Sub SaveForRenumber()
        ' ReDim without Preserve clears both arrays and sizes them to the current line count, so
        ' coordinates from an earlier call never remain.
        ReDim rBypassCoord(LastLineNo)
        ReDim OrigLineCoord(LastLineNo)
        For CursorX = 1 To LastLineNo
            ' The coordinates of each line's downstream inlet are stored, not its number. When
            ' DnInl is 0 this reads element 0.
            rBypassCoord(CursorX).X = Fix(ReachEndXs(DnInl(CursorX)))
            rBypassCoord(CursorX).Y = Fix(Ycrd(DnInl(CursorX)))
            ' The line's own end point, truncated the same way, is what RenumbLogical later uses
            ' to recognise the line at its new number.
            OrigLineCoord(CursorX).X = Fix(ReachEndXs(CursorX))
            OrigLineCoord(CursorX).Y = Fix(Ycrd(CursorX))
            ' The r arrays have no slot index. Only one copy is kept, and each call overwrites
            ' entries 1 to LastLineNo.
            rStartHG(CursorX) = StartHG(CursorX)
            rRnId(CursorX) = RnId(CursorX)
            rDQ(CursorX) = DQ(CursorX)
            rRC(CursorX) = RC(CursorX)
            rA(CursorX) = Area(CursorX)
            For ConnectingScanIndex = 0 To MaxDAPts
                rDrainArea(CursorX, ConnectingScanIndex).X = DrainArea(CursorX, ConnectingScanIndex).X
                rDrainArea(CursorX, ConnectingScanIndex).Y = DrainArea(CursorX, ConnectingScanIndex).Y
            Next ConnectingScanIndex
            For ConnectingScanIndex = 1 To MaxComposite
                rCompA(CursorX, ConnectingScanIndex) = CompA(CursorX, ConnectingScanIndex)
                rCompRC(CursorX, ConnectingScanIndex) = CompRC(CursorX, ConnectingScanIndex)
                rCompDesc(CursorX, ConnectingScanIndex) = CompDesc(CursorX, ConnectingScanIndex)
            Next ConnectingScanIndex
            rInTm(CursorX) = InTm(CursorX)
            rInL(CursorX) = InL(CursorX)
            rInTh(CursorX) = InTh(CursorX)
            ' DnInl is saved with its old number. RenumbLogical does not translate this copy; it
            ' rebuilds DnInl from the coordinates saved above.
            rDnInl(CursorX) = DnInl(CursorX)
            rInltype(CursorX) = Inltype(CursorX)
            rWeirOvertop(CursorX) = WeirOvertop(CursorX)
            rWeirElev(CursorX) = WeirElev(CursorX)
            rWeirLen(CursorX) = WeirLen(CursorX)
            rInlSag(CursorX) = InlSag(CursorX)
            rInLid(CursorX) = InLid(CursorX)
            rDepInl(CursorX) = DepInl(CursorX)
            rGutterNv(CursorX) = GutterNv(CursorX)
            rGArea(CursorX) = GArea(CursorX)
            rGtL(CursorX) = GtL(CursorX)
            rGtW(CursorX) = GtW(CursorX)
            rInlCap(CursorX) = InlCap(CursorX)
            rInGs(CursorX) = InGs(CursorX)
            rInGw(CursorX) = InGw(CursorX)
            rInSw(CursorX) = InSw(CursorX)
            rInSx(CursorX) = InSx(CursorX)
            rInlEdge(CursorX) = InlEdge(CursorX)
            rRlc(CursorX) = ReachLengths(CursorX)
            rInvD(CursorX) = InvD(CursorX)
            rInvU(CursorX) = InvU(CursorX)
            rSLInv(CursorX) = SLInv(CursorX)
            rNvc(CursorX) = ManningN(CursorX)
            rPRise(CursorX) = PRise(CursorX)
            rDnsLn(CursorX) = DnsLn(CursorX)
            rQOutLineNo(CursorX) = QOutLineNo(CursorX)
            rOutFallType(CursorX) = OutFallType(CursorX)
            rAng(CursorX) = Ang(CursorX)
            rPSpan(CursorX) = PSpan(CursorX)
            rGe(CursorX) = EndElevations(CursorX)
            rGeD(CursorX) = GroundElevationDown(CursorX)
            rBench(CursorX) = Benching(CursorX)
            rLId(CursorX) = LId(CursorX)
            rLType(CursorX) = LType(CursorX)
            ' rXcrd receives ReachEndXs, the same value that OrigLineCoord holds in truncated
            ' form.
            rXcrd(CursorX) = ReachEndXs(CursorX)
            rXcrdD(CursorX) = ReachStartXs(CursorX)
            rYcrd(CursorX) = Ycrd(CursorX)
            rYcrdD(CursorX) = YcrdD(CursorX)
            rInId(CursorX).X = InId(CursorX).X
            rInId(CursorX).Y = InId(CursorX).Y
            rLnId(CursorX).X = LnId(CursorX).X
            rLnId(CursorX).Y = LnId(CursorX).Y
            rNb(CursorX) = BaseNodeCount(CursorX)
            rIsDiversion(CursorX) = IsDiversion(CursorX)
            rDivMateLine(CursorX) = DivMateLine(CursorX)
            rTcMethod(CursorX) = TcMethod(CursorX)
            For ConnectingScanIndex = 1 To 3
                rSheetNv(CursorX, ConnectingScanIndex) = SheetNv(CursorX, ConnectingScanIndex)
                rSheetFl(CursorX, ConnectingScanIndex) = SheetFl(CursorX, ConnectingScanIndex)
                rSheetPrecip(CursorX, ConnectingScanIndex) = SheetPrecip(CursorX, ConnectingScanIndex)
                rSheetSlope(CursorX, ConnectingScanIndex) = SheetSlope(CursorX, ConnectingScanIndex)
                rShallowFl(CursorX, ConnectingScanIndex) = ShallowFl(CursorX, ConnectingScanIndex)
                rShallowSlope(CursorX, ConnectingScanIndex) = ShallowSlope(CursorX, ConnectingScanIndex)
                rShallowSurface(CursorX, ConnectingScanIndex) = ShallowSurface(CursorX, ConnectingScanIndex)
                rChannelArea(CursorX, ConnectingScanIndex) = ChannelArea(CursorX, ConnectingScanIndex)
                rChannelWp(CursorX, ConnectingScanIndex) = ChannelWp(CursorX, ConnectingScanIndex)
                rChannelSlope(CursorX, ConnectingScanIndex) = ChannelSlope(CursorX, ConnectingScanIndex)
                rChannelNv(CursorX, ConnectingScanIndex) = ChannelNv(CursorX, ConnectingScanIndex)
                rChannelFl(CursorX, ConnectingScanIndex) = ChannelFl(CursorX, ConnectingScanIndex)
            Next ConnectingScanIndex
        Next CursorX

        ' Labels and the crossing record are saved too, so the r copy holds the whole design.
        rLbIndex = LbIndex
        For CursorX = 1 To LbIndex
            rMyLabel(CursorX).Text = MyLabel(CursorX).Text
            rMyLabel(CursorX).FName = MyLabel(CursorX).FName
            rMyLabel(CursorX).FSize = MyLabel(CursorX).FSize
            rMyLabel(CursorX).FColor = MyLabel(CursorX).FColor
            rMyLabel(CursorX).X = MyLabel(CursorX).X
            rMyLabel(CursorX).Y = MyLabel(CursorX).Y
        Next CursorX
        rCrossing.X1 = Crossing.X1
        rCrossing.Y1 = Crossing.Y1
        rCrossing.X2 = Crossing.X2
        rCrossing.Y2 = Crossing.Y2
        rCrossing.Z1 = Crossing.Z1
        rCrossing.Z2 = Crossing.Z2
        rCrossing.Shape = Crossing.Shape
        rCrossing.Wid = Crossing.Wid
        rCrossing.Ht = Crossing.Ht
        rCrossing.Exist = Crossing.Exist
        rCrossing.Id = Crossing.Id
    End Sub
    Public Sub RenumbLogical()
        ' AvH is indexed by new number and holds the old number placed there. NewDown holds the
        ' new downstream number for each new position.
        Dim AvH(LastLineNo) As Double
        ' IsDone is indexed by old number and marks lines already placed in AvH.
        Dim IsDone(LastLineNo) As Boolean
        ' Min and MnLine track the smallest absolute angle found among the lines draining into the
        ' current line.
        Dim Min As Single = 0.0
        Dim MnLine As Integer = 0
        Dim Found As Boolean = False
        Dim Last As Integer = 1
        Dim DownLine As Integer = 0
        Dim NewDown(LastLineNo) As Integer
        Dim D As Integer = 0
        Dim DInlet(LastLineNo) As Integer
        Dim DnInlet As Integer = 0
        ' NewDownInlet is filled per position in the same way as NewDown, from the new position of
        ' the old downstream inlet.
        Dim NewDownInlet(LastLineNo) As Integer

        ' The undo snapshot is taken before anything changes, so one Undo restores the old
        ' numbering. SaveForRenumber then fills the r arrays that the copy pass reads from,
        ' because the live arrays are overwritten in a different order.
        SaveUndo()
        SaveForRenumber()

        AvH(1) = 1
        IsDone(1) = True

        CursorX = 0
XLoop:
        ' Checked before the increment because the jumps below can set CursorX beyond the last
        ' line.
        If CursorX > LastLineNo Then GoTo NextCheck
        ' 500 is only the starting bound for the smallest angle; a line whose absolute Ang is 500
        ' or more is never picked here.
        Min = 500.0
        MnLine = 0
        Found = False
        CursorX = CursorX + 1
        ' Only lines numbered above the current one are searched, so the walk relies on each
        ' upstream line having a higher number than the line it drains to.
        For ColumnIndex = CursorX + 1 To LastLineNo
            If DnsLn(ColumnIndex) = CursorX And IsDone(ColumnIndex) = False Then
                Found = True
                ' The strict less-than keeps the lower-numbered line when two angles tie.
                If Math.Abs(Ang(ColumnIndex)) < Min And IsDone(ColumnIndex) = False Then
                    Min = Math.Abs(Ang(ColumnIndex))
                    MnLine = ColumnIndex
                End If
            End If
        Next ColumnIndex

        If Found = True And MnLine > CursorX Then
            Last = Last + 1
            AvH(Last) = MnLine
            DownLine = DnsLn(MnLine)
            ' The downstream line was placed earlier, so its new position is found by searching
            ' AvH for its old number. The search runs from the top and returns the highest
            ' position holding that number.
            For ConnectingScanIndex = LastLineNo To 1 Step -1
                If AvH(ConnectingScanIndex) = DownLine Then
                    NewDown(Last) = ConnectingScanIndex
                    Exit For
                End If
            Next ConnectingScanIndex
            DnInlet = DnInl(MnLine)
            If DnInlet > 0 Then
                For ConnectingScanIndex = LastLineNo To 1 Step -1
                    If AvH(ConnectingScanIndex) = DnInlet Then
                        NewDownInlet(Last) = ConnectingScanIndex
                        Exit For
                    End If
                Next ConnectingScanIndex
            Else
                NewDownInlet(Last) = 0
            End If
            ' Marking MnLine as done keeps it out of later searches when the walk comes back to
            ' its downstream line.
            IsDone(MnLine) = True
            ' One less than MnLine because XLoop adds one before searching, so the next search
            ' looks for lines draining to MnLine.
            CursorX = MnLine - 1
        Else
            ' With no unvisited upstream line left, the walk steps back to the downstream line. An
            ' outfall has DnsLn 0, which makes CursorX -1.
            CursorX = DnsLn(CursorX) - 1
            If CursorX < 0 Then
                Dim LastLoop As Boolean = True
                For ConnectingScanIndex = 2 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = 0 And IsDone(ConnectingScanIndex) = False Then
                        Last = Last + 1
                        AvH(Last) = ConnectingScanIndex
                        NewDown(Last) = 0
                        IsDone(ConnectingScanIndex) = True
                        CursorX = ConnectingScanIndex - 1
                        LastLoop = False
                        Exit For
                    End If
                Next ConnectingScanIndex
                ' With no outfall left, the walk is over. In the example, AvH ends as 1, 3, 2, 4
                ' and NewDown as 0, 1, 1, 3.
                If LastLoop = True Then GoTo NextCheck
            End If
        End If

        If CursorX <= LastLineNo Then GoTo XLoop

NextCheck:

        ' A position the walk never filled holds 0 in AvH, so it is copied from element 0 of the r
        ' arrays.
        For CursorX = 1 To LastLineNo
            ' Each new position is copied from the r arrays at its old number. Reading from the
            ' saved copy keeps data intact when one line's new number is another line's old
            ' number.
            ColumnIndex = AvH(CursorX)
            StartHG(CursorX) = rStartHG(ColumnIndex)
            RnId(CursorX) = rRnId(ColumnIndex)
            DQ(CursorX) = rDQ(ColumnIndex)
            RC(CursorX) = rRC(ColumnIndex)
            Area(CursorX) = rA(ColumnIndex)
            For ConnectingScanIndex = 0 To MaxDAPts
                DrainArea(CursorX, ConnectingScanIndex).X = rDrainArea(ColumnIndex, ConnectingScanIndex).X
                DrainArea(CursorX, ConnectingScanIndex).Y = rDrainArea(ColumnIndex, ConnectingScanIndex).Y
            Next ConnectingScanIndex
            For ConnectingScanIndex = 1 To MaxComposite
                CompA(CursorX, ConnectingScanIndex) = rCompA(ColumnIndex, ConnectingScanIndex)
                CompRC(CursorX, ConnectingScanIndex) = rCompRC(ColumnIndex, ConnectingScanIndex)
                CompDesc(CursorX, ConnectingScanIndex) = rCompDesc(ColumnIndex, ConnectingScanIndex)
            Next ConnectingScanIndex
            InTm(CursorX) = rInTm(ColumnIndex)
            InL(CursorX) = rInL(ColumnIndex)
            InTh(CursorX) = rInTh(ColumnIndex)
            ' QOutLineNo and DivMateLine are translated by finding where their old targets now sit;
            ' when no position matches, as for a line without such a link, they are 0.
            QOutLineNo(CursorX) = 0
            ' Example: if an old line's QOutLineNo was 2 and AvH(3) = 2, the new value is 3. The
            ' search stops at the lowest position holding that old number.
            For ConnectingScanIndex = 1 To LastLineNo
                If AvH(ConnectingScanIndex) = rQOutLineNo(ColumnIndex) Then
                    QOutLineNo(CursorX) = ConnectingScanIndex
                    Exit For
                End If
            Next ConnectingScanIndex
            IsDiversion(CursorX) = rIsDiversion(ColumnIndex)
            DivMateLine(CursorX) = 0
            For ConnectingScanIndex = 1 To LastLineNo
                If AvH(ConnectingScanIndex) = rDivMateLine(ColumnIndex) Then DivMateLine(CursorX) = ConnectingScanIndex : Exit For
            Next ConnectingScanIndex
            OutFallType(CursorX) = rOutFallType(ColumnIndex)
            Inltype(CursorX) = rInltype(ColumnIndex)
            WeirOvertop(CursorX) = rWeirOvertop(ColumnIndex)
            WeirElev(CursorX) = rWeirElev(ColumnIndex)
            WeirLen(CursorX) = rWeirLen(ColumnIndex)
            InlSag(CursorX) = rInlSag(ColumnIndex)
            InLid(CursorX) = rInLid(ColumnIndex)
            DepInl(CursorX) = rDepInl(ColumnIndex)
            GutterNv(CursorX) = rGutterNv(ColumnIndex)
            InlEdge(CursorX) = rInlEdge(ColumnIndex)
            GArea(CursorX) = rGArea(ColumnIndex)
            GtL(CursorX) = rGtL(ColumnIndex)
            GtW(CursorX) = rGtW(ColumnIndex)
            InlCap(CursorX) = rInlCap(ColumnIndex)
            InGs(CursorX) = rInGs(ColumnIndex)
            InGw(CursorX) = rInGw(ColumnIndex)
            InSw(CursorX) = rInSw(ColumnIndex)
            InSx(CursorX) = rInSx(ColumnIndex)
            ReachLengths(CursorX) = rRlc(ColumnIndex)
            InvD(CursorX) = rInvD(ColumnIndex)
            InvU(CursorX) = rInvU(ColumnIndex)
            SLInv(CursorX) = rSLInv(ColumnIndex)
            ManningN(CursorX) = rNvc(ColumnIndex)
            PRise(CursorX) = rPRise(ColumnIndex)
            Ang(CursorX) = rAng(ColumnIndex)
            PSpan(CursorX) = rPSpan(ColumnIndex)
            EndElevations(CursorX) = rGe(ColumnIndex)
            GroundElevationDown(CursorX) = rGeD(ColumnIndex)
            Benching(CursorX) = rBench(ColumnIndex)
            LId(CursorX) = rLId(ColumnIndex)
            LType(CursorX) = rLType(ColumnIndex)
            ' End coordinates are copied before the DnInl pass below, which compares them with the
            ' truncated values saved by SaveForRenumber.
            ReachEndXs(CursorX) = rXcrd(ColumnIndex)
            ReachStartXs(CursorX) = rXcrdD(ColumnIndex)
            Ycrd(CursorX) = rYcrd(ColumnIndex)
            YcrdD(CursorX) = rYcrdD(ColumnIndex)
            InId(CursorX).X = rInId(ColumnIndex).X
            InId(CursorX).Y = rInId(ColumnIndex).Y
            LnId(CursorX).X = rLnId(ColumnIndex).X
            LnId(CursorX).Y = rLnId(ColumnIndex).Y
            TcMethod(CursorX) = rTcMethod(ColumnIndex)
            BaseNodeCount(CursorX) = rNb(ColumnIndex)
            For ConnectingScanIndex = 1 To 3
                SheetNv(CursorX, ConnectingScanIndex) = rSheetNv(ColumnIndex, ConnectingScanIndex)
                SheetFl(CursorX, ConnectingScanIndex) = rSheetFl(ColumnIndex, ConnectingScanIndex)
                SheetPrecip(CursorX, ConnectingScanIndex) = rSheetPrecip(ColumnIndex, ConnectingScanIndex)
                SheetSlope(CursorX, ConnectingScanIndex) = rSheetSlope(ColumnIndex, ConnectingScanIndex)
                ShallowFl(CursorX, ConnectingScanIndex) = rShallowFl(ColumnIndex, ConnectingScanIndex)
                ShallowSlope(CursorX, ConnectingScanIndex) = rShallowSlope(ColumnIndex, ConnectingScanIndex)
                ShallowSurface(CursorX, ConnectingScanIndex) = rShallowSurface(ColumnIndex, ConnectingScanIndex)
                ChannelArea(CursorX, ConnectingScanIndex) = rChannelArea(ColumnIndex, ConnectingScanIndex)
                ChannelWp(CursorX, ConnectingScanIndex) = rChannelWp(ColumnIndex, ConnectingScanIndex)
                ChannelSlope(CursorX, ConnectingScanIndex) = rChannelSlope(ColumnIndex, ConnectingScanIndex)
                ChannelNv(CursorX, ConnectingScanIndex) = rChannelNv(ColumnIndex, ConnectingScanIndex)
                ChannelFl(CursorX, ConnectingScanIndex) = rChannelFl(ColumnIndex, ConnectingScanIndex)
            Next ConnectingScanIndex
        Next CursorX

        ' DnsLn is written after the copy pass, from the numbers worked out during the walk, not
        ' copied from the r arrays.
        For CursorX = 1 To LastLineNo
            DnsLn(CursorX) = NewDown(CursorX)
        Next CursorX

        ' DnInl is rebuilt by position rather than by number. A line is matched to its old self by
        ' its truncated end coordinates. Its downstream inlet is then the line whose truncated
        ' coordinates equal the ones saved for that inlet. If several lines share those
        ' coordinates, the last one found wins; a line with no match, as one without a downstream
        ' inlet, gets 0.
        For CursorX = 1 To LastLineNo
            DnInl(CursorX) = 0
            For ColumnIndex = 1 To LastLineNo
                If Fix(ReachEndXs(CursorX)) = OrigLineCoord(ColumnIndex).X And Fix(Ycrd(CursorX)) = OrigLineCoord(ColumnIndex).Y Then
                    For ConnectingScanIndex = 1 To LastLineNo
                        If Fix(ReachEndXs(ConnectingScanIndex)) = rBypassCoord(ColumnIndex).X And Fix(Ycrd(ConnectingScanIndex)) = rBypassCoord(ColumnIndex).Y Then
                            DnInl(CursorX) = ConnectingScanIndex
                        End If
                    Next ConnectingScanIndex
                End If
            Next ColumnIndex
        Next CursorX
    End Sub

End Module
