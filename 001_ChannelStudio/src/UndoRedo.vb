''' <summary>
''' Keeps a bounded history of snapshots of the channel model's global reach, section and label
''' arrays so that edits can be undone and redone. SaveUndo copies every working value into slot
''' urIndex of the parallel u-prefixed arrays and then advances urIndex, so the slot just below
''' urIndex holds the latest save. Undo first saves the current state in place and then steps
''' urIndex back. Redo steps it forward within urStored and urMax. Both then restore the chosen slot
''' through LoadURData. urIndex, urStored and urMax are shared with the rest of the program, and the
''' undoing flag here tells SaveUndo whether the call came from Undo.
''' </summary>
Module UndoRedo
    ''' <summary>
    ''' True only while Undo's own SaveUndo call runs. It stops that call from changing urStored or
    ''' advancing urIndex, so the current state is stored at urIndex without moving through the
    ''' history.
    ''' </summary>
    Dim undoing As Boolean
    ''' <summary>
    ''' Writes a full snapshot to slot urIndex, after first updating how much history is stored and
    ''' rolling the history down when it is full.
    ''' </summary>
    Public Sub SaveUndo()
        Dim i As Integer
        'set saved state --------------------------------------------
        If undoing = False And urStored = urIndex Then
            urStored = urStored + 1 'save state available to undo
        ElseIf undoing = False And urIndex < urStored Then
            ' Earlier undos left urIndex below urStored, so a new save drops the steps beyond it.
            ' For example, urIndex = 1 and urStored = 3 gives urStored = 2, and Redo can no longer
            ' reach the old slot 3.
            urStored = urIndex + 1 ' alter state available to undo
        End If

        ' A full history holds urMax + 1 snapshots, in slots 0 to urMax; slot urIndex is kept for
        ' the state that Undo saves. This branch runs once urIndex has reached urMax and another
        ' save pushes urStored to urMax + 1.
        If urStored > urMax Then
            ' Worked case with urMax = 3: three saves leave urIndex = urStored = 3. A fourth save
            ' makes urStored 4, so it is clamped back to 3, slots 1 to 3 shift into 0 to 2, the
            ' new snapshot goes to slot 2, and urIndex ends at 3.
            urStored = urMax
            'reorder storage arrays
            Dim vIndexPlusOne As Integer = 0
            ' Slot 0 is discarded and each slot i takes the contents of slot i + 1. Reading i + 1
            ' up to urMax requires every u array to have a first bound of at least urMax.
            For i = 0 To urMax - 1
                vIndexPlusOne = i + 1
                undoToolTip(i) = undoToolTip(vIndexPlusOne)
                redoToolTip(i) = redoToolTip(vIndexPlusOne)

                uTotRch(i) = uTotRch(vIndexPlusOne)
                uTotSec(i) = uTotSec(vIndexPlusOne)
                uRchNo(i) = uRchNo(vIndexPlusOne)
                uSecNo(i) = uSecNo(vIndexPlusOne)
                ' All MaxRch entries are moved, not just the first TotRch, so each slot keeps its
                ' full array contents.
                For X = 1 To MaxRch
                    uXcrdR(i, X) = uXcrdR(vIndexPlusOne, X)
                    uYcrdR(i, X) = uYcrdR(vIndexPlusOne, X)
                    uXcrdRD(i, X) = uXcrdRD(vIndexPlusOne, X)
                    uYcrdRD(i, X) = uYcrdRD(vIndexPlusOne, X)
                    uXCrdRPI(i, X) = uXCrdRPI(vIndexPlusOne, X)
                    uYCrdRPI(i, X) = uYCrdRPI(vIndexPlusOne, X)
                    uBearingR(i, X) = uBearingR(vIndexPlusOne, X)
                    uBearingRPt(i, X) = uBearingRPt(vIndexPlusOne, X)
                    uAngR(i, X) = uAngR(vIndexPlusOne, X)
                    uAngRPt(i, X) = uAngRPt(vIndexPlusOne, X)
                    uReachId(i, X) = uReachId(vIndexPlusOne, X)
                    uRlc(i, X) = uRlc(vIndexPlusOne, X)
                    uChRlc(i, X) = uChRlc(vIndexPlusOne, X)
                    uDnsRn(i, X) = uDnsRn(vIndexPlusOne, X)
                Next X

                For X = 1 To MaxSec
                    uXcrdST(i, X) = uXcrdST(vIndexPlusOne, X)
                    uYcrdST(i, X) = uYcrdST(vIndexPlusOne, X)
                    uXcrdSCL(i, X) = uXcrdSCL(vIndexPlusOne, X)
                    uYcrdSCL(i, X) = uYcrdSCL(vIndexPlusOne, X)
                    uXcrdSB(i, X) = uXcrdSB(vIndexPlusOne, X)
                    uYcrdSB(i, X) = uYcrdSB(vIndexPlusOne, X)
                    uXcrdSC(i, X) = uXcrdSC(vIndexPlusOne, X)
                    uYcrdSC(i, X) = uYcrdSC(vIndexPlusOne, X)
                    uRiverSta(i, X) = uRiverSta(vIndexPlusOne, X)
                    uSecId(i, X) = uSecId(vIndexPlusOne, X)
                    uChType(i, X) = uChType(vIndexPlusOne, X)
                    uSectionType(i, X) = uSectionType(vIndexPlusOne, X)
                    uCLSta(i, X) = uCLSta(vIndexPlusOne, X)
                    ' The middle dimension of uChFlow is walked over the fixed range 1 to 3 here
                    ' and in every other copy of it.
                    For Z = 1 To 3
                        uChFlow(i, Z, X) = uChFlow(vIndexPlusOne, Z, X)
                    Next Z
                    uChBWidth(i, X) = uChBWidth(vIndexPlusOne, X)
                    uSideSlopeL(i, X) = uSideSlopeL(vIndexPlusOne, X)
                    uSideSlopeR(i, X) = uSideSlopeR(vIndexPlusOne, X)
                    uChDepth(i, X) = uChDepth(vIndexPlusOne, X)
                    uChInvEl(i, X) = uChInvEl(vIndexPlusOne, X)
                    uNvLOB(i, X) = uNvLOB(vIndexPlusOne, X)
                    uNvCh(i, X) = uNvCh(vIndexPlusOne, X)
                    uNvROB(i, X) = uNvROB(vIndexPlusOne, X)
                    uRlLOB(i, X) = uRlLOB(vIndexPlusOne, X)
                    uRlCh(i, X) = uRlCh(vIndexPlusOne, X)
                    uRlROB(i, X) = uRlROB(vIndexPlusOne, X)

                    ' Each section point carries two values, in columns 0 and 1, and both are
                    ' moved.
                    For Z = 1 To MaxSecPts
                        uStaEl(i, Z, 0, X) = uStaEl(vIndexPlusOne, Z, 0, X)
                        uStaEl(i, Z, 1, X) = uStaEl(vIndexPlusOne, Z, 1, X)
                    Next Z

                    uBStaL(i, X) = uBStaL(vIndexPlusOne, X)
                    uBStaR(i, X) = uBStaR(vIndexPlusOne, X)
                    uCContr(i, X) = uCContr(vIndexPlusOne, X)
                    uCExp(i, X) = uCExp(vIndexPlusOne, X)
                    uStaInEffL(i, 0, X) = uStaInEffL(vIndexPlusOne, 0, X)
                    uStaInEffL(i, 1, X) = uStaInEffL(vIndexPlusOne, 1, X)
                    uStaInEffR(i, 0, X) = uStaInEffR(vIndexPlusOne, 0, X)
                    uStaInEffR(i, 1, X) = uStaInEffR(vIndexPlusOne, 1, X)
                    uInEffLB(i, X) = uInEffLB(vIndexPlusOne, X)
                    uInEffRB(i, X) = uInEffRB(vIndexPlusOne, X)
                    uBrWid(i, X) = uBrWid(vIndexPlusOne, X)
                    uHCrdEl(i, X) = uHCrdEl(vIndexPlusOne, X)
                    uLCrdEl(i, X) = uLCrdEl(vIndexPlusOne, X)
                    uStaAbL(i, X) = uStaAbL(vIndexPlusOne, X)
                    uStaAbR(i, X) = uStaAbR(vIndexPlusOne, X)
                    uAbutSl(i, X) = uAbutSl(vIndexPlusOne, X)

                    For Z = 1 To MaxPiers
                        uPierStaWid(i, Z, 0, X) = uPierStaWid(vIndexPlusOne, Z, 0, X)
                        uPierStaWid(i, Z, 1, X) = uPierStaWid(vIndexPlusOne, Z, 1, X)
                    Next Z
                    uScourD50(i, X) = uScourD50(vIndexPlusOne, X)
                    uScourPierShp(i, X) = uScourPierShp(vIndexPlusOne, X)
                    uScourAbutShp(i, X) = uScourAbutShp(vIndexPlusOne, X)
                    uInvD(i, X) = uInvD(vIndexPlusOne, X)
                    uInvU(i, X) = uInvU(vIndexPlusOne, X)
                    uSLInv(i, X) = uSLInv(vIndexPlusOne, X)
                    uPRise(i, X) = uPRise(vIndexPlusOne, X)
                    uPSpan(i, X) = uPSpan(vIndexPlusOne, X)
                    uCuShape(i, X) = uCuShape(vIndexPlusOne, X)
                    uNb(i, X) = uNb(vIndexPlusOne, X)
                    uCulvMat(i, X) = uCulvMat(vIndexPlusOne, X)
                    uInlEdge(i, X) = uInlEdge(vIndexPlusOne, X)
                    uCLStaCulv(i, X) = uCLStaCulv(vIndexPlusOne, X)
                Next X

                uLbIndex(i) = uLbIndex(vIndexPlusOne)
                ' Only the labels counted in the slot's new uLbIndex are moved. Entries above that
                ' count keep older values, but LoadURData reads no further than uLbIndex.
                For X = 1 To uLbIndex(i)
                    ' The label fields are copied one by one, so the shifted slot gets its own
                    ' values rather than sharing the entry being read.
                    uMyLabel(i, X).Text = uMyLabel(vIndexPlusOne, X).Text
                    uMyLabel(i, X).FName = uMyLabel(vIndexPlusOne, X).FName
                    uMyLabel(i, X).FSize = uMyLabel(vIndexPlusOne, X).FSize
                    uMyLabel(i, X).FColor = uMyLabel(vIndexPlusOne, X).FColor
                    uMyLabel(i, X).X = uMyLabel(vIndexPlusOne, X).X
                    uMyLabel(i, X).Y = uMyLabel(vIndexPlusOne, X).Y
                Next
            Next i
            ' This puts the newest snapshot in slot urMax - 1. The increment at the end of this
            ' method then returns urIndex to urMax.
            urIndex = urMax - 1
        End If

        ' ACTUAL DATA FOR CURRENT ITEM ----------------------------------------------------------------------------

        i = urIndex
        ' i is urIndex. After a roll, urIndex is urMax - 1, so the newest snapshot lands below the
        ' top slot, which stays free for the state that Undo saves.
        uTotRch(i) = TotRch
        uTotSec(i) = TotSec
        uRchNo(i) = RchNo
        uSecNo(i) = SecNo
        ' Reach and section data are stored over the full MaxRch and MaxSec ranges whatever TotRch
        ' and TotSec are. LoadURData uses the saved counts to decide which entries to restore and
        ' which to clear.
        For X = 1 To MaxRch
            uXcrdR(i, X) = XcrdR(X)
            uYcrdR(i, X) = YcrdR(X)
            uXcrdRD(i, X) = XcrdRD(X)
            uYcrdRD(i, X) = YcrdRD(X)
            uXCrdRPI(i, X) = XCrdRPI(X)
            uYCrdRPI(i, X) = YCrdRPI(X)
            uBearingR(i, X) = BearingR(X)
            uBearingRPt(i, X) = BearingRPt(X)
            uAngR(i, X) = AngR(X)
            uAngRPt(i, X) = AngRPt(X)
            uReachId(i, X) = ReachId(X)
            uRlc(i, X) = Rlc(X)
            uChRlc(i, X) = ChRlc(X)
            uDnsRn(i, X) = DnsRn(X)
        Next X

        For X = 1 To MaxSec
            uXcrdST(i, X) = XcrdST(X)
            uYcrdST(i, X) = YcrdST(X)
            uXcrdSCL(i, X) = XcrdSCL(X)
            uYcrdSCL(i, X) = YcrdSCL(X)
            uXcrdSB(i, X) = XcrdSB(X)
            uYcrdSB(i, X) = YcrdSB(X)
            uXcrdSC(i, X) = XcrdSC(X)
            uYcrdSC(i, X) = YcrdSC(X)
            uRiverSta(i, X) = RiverSta(X)
            uSecId(i, X) = SecId(X)
            uChType(i, X) = ChType(X)
            uSectionType(i, X) = SectionType(X)
            uCLSta(i, X) = CLSta(X)
            For Z = 1 To 3
                uChFlow(i, Z, X) = ChFlow(Z, X)
            Next Z
            uChBWidth(i, X) = ChBWidth(X)
            uSideSlopeL(i, X) = SideSlopeL(X)
            uSideSlopeR(i, X) = SideSlopeR(X)
            uChDepth(i, X) = ChDepth(X)
            uChInvEl(i, X) = ChInvEl(X)
            uNvLOB(i, X) = NvLOB(X)
            uNvCh(i, X) = NvCh(X)
            uNvROB(i, X) = NvROB(X)
            uRlLOB(i, X) = RlLOB(X)
            uRlCh(i, X) = RlCh(X)
            uRlROB(i, X) = RlROB(X)

            For Z = 1 To MaxSecPts
                uStaEl(i, Z, 0, X) = StaEl(Z, 0, X)
                uStaEl(i, Z, 1, X) = StaEl(Z, 1, X)
            Next Z

            uBStaL(i, X) = BStaL(X)
            uBStaR(i, X) = BStaR(X)
            uCContr(i, X) = CContr(X)
            uCExp(i, X) = CExp(X)
            uStaInEffL(i, 0, X) = StaInEffL(0, X)
            uStaInEffL(i, 1, X) = StaInEffL(1, X)
            uStaInEffR(i, 0, X) = StaInEffR(0, X)
            uStaInEffR(i, 1, X) = StaInEffR(1, X)
            uInEffLB(i, X) = InEffLB(X)
            uInEffRB(i, X) = InEffRB(X)
            uBrWid(i, X) = BrWid(X)
            uHCrdEl(i, X) = HCrdEl(X)
            uLCrdEl(i, X) = LCrdEl(X)
            uStaAbL(i, X) = StaAbL(X)
            uStaAbR(i, X) = StaAbR(X)
            uAbutSl(i, X) = AbutSl(X)

            For Z = 1 To MaxPiers
                uPierStaWid(i, Z, 0, X) = PierStaWid(Z, 0, X)
                uPierStaWid(i, Z, 1, X) = PierStaWid(Z, 1, X)
            Next Z
            uScourD50(i, X) = ScourD50(X)
            uScourPierShp(i, X) = ScourPierShp(X)
            uScourAbutShp(i, X) = ScourAbutShp(X)
            uInvD(i, X) = InvD(X)
            uInvU(i, X) = InvU(X)
            uSLInv(i, X) = SLInv(X)
            uPRise(i, X) = PRise(X)
            uPSpan(i, X) = PSpan(X)
            uCuShape(i, X) = CuShape(X)
            uNb(i, X) = Nb(X)
            uCulvMat(i, X) = CulvMat(X)
            uInlEdge(i, X) = InlEdge(X)
            uCLStaCulv(i, X) = CLStaCulv(X)
        Next X

        ' The label count is saved with the slot so that LoadURData and the roll above know how
        ' many label entries are meaningful.
        uLbIndex(i) = LbIndex
        For X = 1 To LbIndex
            uMyLabel(i, X).Text = MyLabel(X).Text
            uMyLabel(i, X).FName = MyLabel(X).FName
            uMyLabel(i, X).FSize = MyLabel(X).FSize
            uMyLabel(i, X).FColor = MyLabel(X).FColor
            uMyLabel(i, X).X = MyLabel(X).X
            uMyLabel(i, X).Y = MyLabel(X).Y
        Next

        ' urIndex stops at urMax, so a full history rolls on each later save and writes below the
        ' top slot.
        If undoing = False Then
            ' Only ordinary saves advance the pointer. Undo's save leaves urIndex on the slot it
            ' just wrote, so that slot becomes the target for a later Redo.
            urIndex = urIndex + 1
            If urIndex > urMax Then urIndex = urMax
        End If
    End Sub

    ''' <summary>
    ''' Saves the current state at urIndex, then loads the slot below it. Example: with urIndex = 2
    ''' and urStored = 2, the current state goes to slot 2 and slot 1 is loaded, and Redo can later
    ''' reload slot 2. At urIndex = 0, slot 0 is overwritten with the current state and then
    ''' reloaded, so the model is unchanged.
    ''' </summary>
    Public Sub Undo()
        ' The flag is set only around this call and cleared straight after it, so later saves
        ' update urStored and urIndex normally.
        undoing = True
        SaveUndo()
        undoing = False
        'if current state is changed - store state before undo.
        urIndex = urIndex - 1
        If urIndex < 0 Then urIndex = 0

        ' Replaces the working arrays with the contents of the slot urIndex now points at.
        LoadURData()

    End Sub

    ''' <summary>
    ''' Moves one slot forward and reloads it, without going past the top slot or the last stored
    ''' slot. Example: urIndex = 1 and urStored = 2 loads slot 2. Called again, urIndex is clamped
    ''' back to 2 and the same slot is reloaded.
    ''' </summary>
    Public Sub Redo()
        urIndex = urIndex + 1
        ' Only one cap applies per call. SaveUndo clamps urStored to at most urMax, so the urMax
        ' cap also leaves the pointer within the slots that SaveUndo has written.
        If urIndex > urMax Then
            urIndex = urMax
        ElseIf urIndex > urStored Then
            urIndex = urStored
        End If
        LoadURData()
    End Sub

    ''' <summary>
    ''' Copies slot urIndex back into the working globals. The caller must set urIndex first; this
    ''' method does not check or change it.
    ''' </summary>
    Public Sub LoadURData()
        TotRch = uTotRch(urIndex)
        TotSec = uTotSec(urIndex)
        RchNo = uRchNo(urIndex)
        SecNo = uSecNo(urIndex)
        ' Reach entries 1 to TotRch are restored from the slot. TotRch is read from the slot just
        ' above, so it must lie between 0 and MaxRch.
        For X = 1 To TotRch
            XcrdR(X) = uXcrdR(urIndex, X)
            YcrdR(X) = uYcrdR(urIndex, X)
            XcrdRD(X) = uXcrdRD(urIndex, X)
            YcrdRD(X) = uYcrdRD(urIndex, X)
            XCrdRPI(X) = uXCrdRPI(urIndex, X)
            YCrdRPI(X) = uYCrdRPI(urIndex, X)
            BearingR(X) = uBearingR(urIndex, X)
            BearingRPt(X) = uBearingRPt(urIndex, X)
            AngR(X) = uAngR(urIndex, X)
            AngRPt(X) = uAngRPt(urIndex, X)
            ReachId(X) = uReachId(urIndex, X)
            Rlc(X) = uRlc(urIndex, X)
            ChRlc(X) = uChRlc(urIndex, X)
            DnsRn(X) = uDnsRn(urIndex, X)
        Next
        ' Reach entries beyond the restored count are reset, with numbers set to zero and ReachId
        ' set to an empty string. Example: TotRch = 2 and MaxRch = 5 restores entries 1 and 2 and
        ' clears 3 to 5. TotRch = 0 clears them all.
        For X = TotRch + 1 To MaxRch
            XcrdR(X) = 0
            YcrdR(X) = 0
            XcrdRD(X) = 0
            YcrdRD(X) = 0
            XCrdRPI(X) = 0
            YCrdRPI(X) = 0
            BearingR(X) = 0
            BearingRPt(X) = 0
            AngR(X) = 0
            AngRPt(X) = 0
            ReachId(X) = ""
            Rlc(X) = 0
            ChRlc(X) = 0
            DnsRn(X) = 0
        Next
        ' Section entries 1 to TotSec are restored from the slot, and that includes the full
        ' MaxSecPts point table and MaxPiers pier table of each section.
        For X = 1 To TotSec
            XcrdST(X) = uXcrdST(urIndex, X)
            YcrdST(X) = uYcrdST(urIndex, X)
            XcrdSCL(X) = uXcrdSCL(urIndex, X)
            YcrdSCL(X) = uYcrdSCL(urIndex, X)
            XcrdSB(X) = uXcrdSB(urIndex, X)
            YcrdSB(X) = uYcrdSB(urIndex, X)
            XcrdSC(X) = uXcrdSC(urIndex, X)
            YcrdSC(X) = uYcrdSC(urIndex, X)
            RiverSta(X) = uRiverSta(urIndex, X)
            SecId(X) = uSecId(urIndex, X)
            ChType(X) = uChType(urIndex, X)
            SectionType(X) = uSectionType(urIndex, X)
            CLSta(X) = uCLSta(urIndex, X)
            For Z = 1 To 3
                ChFlow(Z, X) = uChFlow(urIndex, Z, X)
            Next Z
            ChBWidth(X) = uChBWidth(urIndex, X)
            SideSlopeL(X) = uSideSlopeL(urIndex, X)
            SideSlopeR(X) = uSideSlopeR(urIndex, X)
            ChDepth(X) = uChDepth(urIndex, X)
            ChInvEl(X) = uChInvEl(urIndex, X)
            NvLOB(X) = uNvLOB(urIndex, X)
            NvCh(X) = uNvCh(urIndex, X)
            NvROB(X) = uNvROB(urIndex, X)
            RlLOB(X) = uRlLOB(urIndex, X)
            RlCh(X) = uRlCh(urIndex, X)
            RlROB(X) = uRlROB(urIndex, X)

            For Z = 1 To MaxSecPts
                StaEl(Z, 0, X) = uStaEl(urIndex, Z, 0, X)
                StaEl(Z, 1, X) = uStaEl(urIndex, Z, 1, X)
            Next Z

            BStaL(X) = uBStaL(urIndex, X)
            BStaR(X) = uBStaR(urIndex, X)
            CContr(X) = uCContr(urIndex, X)
            CExp(X) = uCExp(urIndex, X)
            StaInEffL(0, X) = uStaInEffL(urIndex, 0, X)
            StaInEffL(1, X) = uStaInEffL(urIndex, 1, X)
            StaInEffR(0, X) = uStaInEffR(urIndex, 0, X)
            StaInEffR(1, X) = uStaInEffR(urIndex, 1, X)
            InEffLB(X) = uInEffLB(urIndex, X)
            InEffRB(X) = uInEffRB(urIndex, X)
            BrWid(X) = uBrWid(urIndex, X)
            HCrdEl(X) = uHCrdEl(urIndex, X)
            LCrdEl(X) = uLCrdEl(urIndex, X)
            StaAbL(X) = uStaAbL(urIndex, X)
            StaAbR(X) = uStaAbR(urIndex, X)
            AbutSl(X) = uAbutSl(urIndex, X)

            For Z = 1 To MaxPiers
                PierStaWid(Z, 0, X) = uPierStaWid(urIndex, Z, 0, X)
                PierStaWid(Z, 1, X) = uPierStaWid(urIndex, Z, 1, X)
            Next Z
            ScourD50(X) = uScourD50(urIndex, X)
            ScourPierShp(X) = uScourPierShp(urIndex, X)
            ScourAbutShp(X) = uScourAbutShp(urIndex, X)
            InvD(X) = uInvD(urIndex, X)
            InvU(X) = uInvU(urIndex, X)
            SLInv(X) = uSLInv(urIndex, X)
            PRise(X) = uPRise(urIndex, X)
            PSpan(X) = uPSpan(urIndex, X)
            CuShape(X) = uCuShape(urIndex, X)
            Nb(X) = uNb(urIndex, X)
            CulvMat(X) = uCulvMat(urIndex, X)
            InlEdge(X) = uInlEdge(urIndex, X)
            CLStaCulv(X) = uCLStaCulv(urIndex, X)
        Next X
        ' Sections beyond TotSec are reset the same way, including their point and pier tables, so
        ' a snapshot with fewer sections leaves no leftover data behind.
        For X = TotSec + 1 To MaxSec
            XcrdST(X) = 0
            YcrdST(X) = 0
            XcrdSCL(X) = 0
            YcrdSCL(X) = 0
            XcrdSB(X) = 0
            YcrdSB(X) = 0
            XcrdSC(X) = 0
            YcrdSC(X) = 0
            RiverSta(X) = 0
            SecId(X) = ""
            ChType(X) = 0
            SectionType(X) = 0
            CLSta(X) = 0
            For Z = 1 To 3
                ChFlow(Z, X) = 0
            Next Z
            ChBWidth(X) = 0
            SideSlopeL(X) = 0
            SideSlopeR(X) = 0
            ChDepth(X) = 0
            ChInvEl(X) = 0
            NvLOB(X) = 0
            NvCh(X) = 0
            NvROB(X) = 0
            RlLOB(X) = 0
            RlCh(X) = 0
            RlROB(X) = 0

            For Z = 1 To MaxSecPts
                StaEl(Z, 0, X) = 0
                StaEl(Z, 1, X) = 0
            Next Z

            BStaL(X) = 0
            BStaR(X) = 0
            CContr(X) = 0
            CExp(X) = 0
            StaInEffL(0, X) = 0
            StaInEffL(1, X) = 0
            StaInEffR(0, X) = 0
            StaInEffR(1, X) = 0
            InEffLB(X) = 0
            InEffRB(X) = 0
            BrWid(X) = 0
            HCrdEl(X) = 0
            LCrdEl(X) = 0
            StaAbL(X) = 0
            StaAbR(X) = 0
            AbutSl(X) = 0

            For Z = 1 To MaxPiers
                PierStaWid(Z, 0, X) = 0
                PierStaWid(Z, 1, X) = 0
            Next Z
            ScourD50(X) = 0
            ScourPierShp(X) = 0
            ScourAbutShp(X) = 0
            InvD(X) = 0
            InvU(X) = 0
            SLInv(X) = 0
            PRise(X) = 0
            PSpan(X) = 0
            CuShape(X) = 0
            Nb(X) = 0
            CulvMat(X) = 0
            InlEdge(X) = 0
            CLStaCulv(X) = 0
        Next X

        ' Labels 1 to LbIndex are restored from the slot. Labels above the restored count are not
        ' reset here and keep whatever values they already had.
        LbIndex = uLbIndex(urIndex)
        For X = 1 To LbIndex
            MyLabel(X).Text = uMyLabel(urIndex, X).Text
            MyLabel(X).FName = uMyLabel(urIndex, X).FName
            MyLabel(X).FSize = uMyLabel(urIndex, X).FSize
            MyLabel(X).FColor = uMyLabel(urIndex, X).FColor
            MyLabel(X).X = uMyLabel(urIndex, X).X
            MyLabel(X).Y = uMyLabel(urIndex, X).Y
        Next
    End Sub
End Module
