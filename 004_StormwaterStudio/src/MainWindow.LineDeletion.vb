' Removes a numbered line from the window's parallel per-line arrays, and removes a text label
' from the plan. DeleteLine first dissolves any diversion pair involving the line. It then points
' references to the line at the line's own downstream targets and renumbers references above it.
' Finally it slides every later line's data down one slot, resets the emptied last slot and
' decrements LastLineNo. All these arrays share the index range 1 to LastLineNo, so they must be
' shifted together or one line's values would mix with another's.
Option Strict Off
Option Explicit On
Imports System.Math
Imports Microsoft.Win32
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.IO.File
Imports System.Windows
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' LineNo is the 1-based line to remove. ReConnect chooses between recomputing coordinates and
    ''' clearing the downstream link of the line that moves into the vacated slot. CursorX,
    ''' ConnectingScanIndex and ColumnIndex are not declared here, so they are shared counters and
    ''' their values are overwritten by this call.
    ''' </summary>
    Private Sub DeleteLine(ByVal LineNo As Integer, ByVal ReConnect As Boolean)
        'Subroutine to Delete Line 
        Dim ConstL4, ConstL6, ConstL7 As Integer
        Dim ZX As Integer

        ' A deleted diversion line gives its mate inlet type 0 and the pair is dissolved. Clearing
        ' DivExist also stops both blocks below from running.
        If IsDiversion(LineNo) Then
            IsDiversion(LineNo) = False
            Inltype(DivMateLine(LineNo)) = 0
            DivMateLine(LineNo) = 0
            DivExist = False
        End If
        ' Otherwise the deleted line may be the mate of some diversion. Only the first such
        ' diversion found is unpaired, and finding it also clears DivExist.
        If DivExist Then
            ConstL6 = LastLineNo
            CursorX = 1
            Do While CursorX <= ConstL6
                If IsDiversion(CursorX) = True And DivMateLine(CursorX) = LineNo Then
                    IsDiversion(CursorX) = False
                    DivMateLine(CursorX) = 0
                    DivExist = False
                    Exit Do
                End If
                CursorX = CursorX + 1
            Loop
        End If
        ' Every diversion line whose mate follows the deleted line has its mate number moved down.
        If DivExist Then
            ' This pass runs only when neither block above cleared DivExist, that is, when the
            ' deleted line belonged to no diversion pair.
            ConstL4 = LastLineNo
            CursorX = 1
            Do While CursorX <= ConstL4
                If IsDiversion(CursorX) Then
                    If DivMateLine(CursorX) > LineNo Then
                        DivMateLine(CursorX) = DivMateLine(CursorX) - 1
                    End If
                End If
                CursorX = CursorX + 1
            Loop
        End If
        CursorX = LineNo + 1
        Do While CursorX <= LastLineNo
            If DnsLn(CursorX) = LineNo Then
                DnsLn(CursorX) = DnsLn(LineNo)
                Ang(CursorX) = Ang(CursorX) + Ang(LineNo)
            End If
            If DnInl(CursorX) = LineNo Then DnInl(CursorX) = DnInl(LineNo)
            CursorX = CursorX + 1
        Loop
        ' Renumbering must follow the rerouting. If it came first, a reference to LineNo + 1 would
        ' drop to LineNo and be mistaken for the deleted line. Example: deleting 3, DnsLn = 4 is
        ' skipped above and becomes 3 here.
        CursorX = LineNo + 1
        Do While CursorX <= LastLineNo
            If DnsLn(CursorX) > LineNo Then DnsLn(CursorX) = DnsLn(CursorX) - 1
            If DnInl(CursorX) > LineNo Then DnInl(CursorX) = DnInl(CursorX) - 1
            CursorX = CursorX + 1
        Loop

        ' Each later line moves into the slot below it, carrying the DnsLn and DnInl values
        ' already adjusted above. Every per-line array must appear here, or its entries would stay
        ' at their old positions.
        CursorX = LineNo
        Do While CursorX <= LastLineNo - 1
            StartHG(CursorX) = StartHG(CursorX + 1)
            RnId(CursorX) = RnId(CursorX + 1)
            DQ(CursorX) = DQ(CursorX + 1)
            RC(CursorX) = RC(CursorX + 1)
            Area(CursorX) = Area(CursorX + 1)
            ConstL7 = MaxDAPts
            ConnectingScanIndex = 0
            ' DrainArea points run from 0 to MaxDAPts inclusive, while the composite entries below
            ' start at 1.
            Do While ConnectingScanIndex <= ConstL7
                DrainArea(CursorX, ConnectingScanIndex).X = DrainArea(CursorX + 1, ConnectingScanIndex).X
                DrainArea(CursorX, ConnectingScanIndex).Y = DrainArea(CursorX + 1, ConnectingScanIndex).Y
                ConnectingScanIndex = ConnectingScanIndex + 1
            Loop
            ConstL7 = MaxComposite
            ConnectingScanIndex = 1
            Do While ConnectingScanIndex <= ConstL7
                CompA(CursorX, ConnectingScanIndex) = CompA(CursorX + 1, ConnectingScanIndex)
                CompRC(CursorX, ConnectingScanIndex) = CompRC(CursorX + 1, ConnectingScanIndex)
                CompDesc(CursorX, ConnectingScanIndex) = CompDesc(CursorX + 1, ConnectingScanIndex)
                ConnectingScanIndex = ConnectingScanIndex + 1
            Loop
            InTm(CursorX) = InTm(CursorX + 1)
            InL(CursorX) = InL(CursorX + 1)
            InTh(CursorX) = InTh(CursorX + 1)
            DnInl(CursorX) = DnInl(CursorX + 1)
            Inltype(CursorX) = Inltype(CursorX + 1)
            WeirOvertop(CursorX) = WeirOvertop(CursorX + 1)
            WeirElev(CursorX) = WeirElev(CursorX + 1)
            WeirLen(CursorX) = WeirLen(CursorX + 1)
            InlSag(CursorX) = InlSag(CursorX + 1)
            InLid(CursorX) = InLid(CursorX + 1)
            DepInl(CursorX) = DepInl(CursorX + 1)
            GutterNv(CursorX) = GutterNv(CursorX + 1)
            InlEdge(CursorX) = InlEdge(CursorX + 1)
            GArea(CursorX) = GArea(CursorX + 1)
            GtL(CursorX) = GtL(CursorX + 1)
            GtW(CursorX) = GtW(CursorX + 1)
            InlCap(CursorX) = InlCap(CursorX + 1)
            InGs(CursorX) = InGs(CursorX + 1)
            InGw(CursorX) = InGw(CursorX + 1)
            InSw(CursorX) = InSw(CursorX + 1)
            InSx(CursorX) = InSx(CursorX + 1)
            ReachLengths(CursorX) = ReachLengths(CursorX + 1)
            InvD(CursorX) = InvD(CursorX + 1)
            InvU(CursorX) = InvU(CursorX + 1)
            SLInv(CursorX) = SLInv(CursorX + 1)
            ManningN(CursorX) = ManningN(CursorX + 1)
            PRise(CursorX) = PRise(CursorX + 1)
            DnsLn(CursorX) = DnsLn(CursorX + 1)
            Ang(CursorX) = Ang(CursorX + 1)
            PSpan(CursorX) = PSpan(CursorX + 1)
            EndElevations(CursorX) = EndElevations(CursorX + 1)
            GroundElevationDown(CursorX) = GroundElevationDown(CursorX + 1)
            Benching(CursorX) = Benching(CursorX + 1)
            QOutLineNo(CursorX) = QOutLineNo(CursorX + 1)
            LId(CursorX) = LId(CursorX + 1)
            LType(CursorX) = LType(CursorX + 1)
            ReachEndXs(CursorX) = ReachEndXs(CursorX + 1)
            ReachStartXs(CursorX) = ReachStartXs(CursorX + 1)
            Ycrd(CursorX) = Ycrd(CursorX + 1)
            YcrdD(CursorX) = YcrdD(CursorX + 1)
            LnId(CursorX).X = LnId(CursorX + 1).X
            LnId(CursorX).Y = LnId(CursorX + 1).Y
            InId(CursorX).X = InId(CursorX + 1).X
            InId(CursorX).Y = InId(CursorX + 1).Y
            Bearing(CursorX) = Bearing(CursorX + 1)
            BaseNodeCount(CursorX) = BaseNodeCount(CursorX + 1)
            IsDiversion(CursorX) = IsDiversion(CursorX + 1)
            DivMateLine(CursorX) = DivMateLine(CursorX + 1)
            TcMethod(CursorX) = TcMethod(CursorX + 1)
            ' Each line holds three entries for each of the sheet, shallow and channel parameter
            ' arrays.
            For ColumnIndex = 1 To 3
                SheetNv(CursorX, ColumnIndex) = SheetNv(CursorX + 1, ColumnIndex)
                SheetFl(CursorX, ColumnIndex) = SheetFl(CursorX + 1, ColumnIndex)
                SheetPrecip(CursorX, ColumnIndex) = SheetPrecip(CursorX + 1, ColumnIndex)
                SheetSlope(CursorX, ColumnIndex) = SheetSlope(CursorX + 1, ColumnIndex)
                ShallowFl(CursorX, ColumnIndex) = ShallowFl(CursorX + 1, ColumnIndex)
                ShallowSlope(CursorX, ColumnIndex) = ShallowSlope(CursorX + 1, ColumnIndex)
                ShallowSurface(CursorX, ColumnIndex) = ShallowSurface(CursorX + 1, ColumnIndex)
                ChannelArea(CursorX, ColumnIndex) = ChannelArea(CursorX + 1, ColumnIndex)
                ChannelWp(CursorX, ColumnIndex) = ChannelWp(CursorX + 1, ColumnIndex)
                ChannelSlope(CursorX, ColumnIndex) = ChannelSlope(CursorX + 1, ColumnIndex)
                ChannelNv(CursorX, ColumnIndex) = ChannelNv(CursorX + 1, ColumnIndex)
                ChannelFl(CursorX, ColumnIndex) = ChannelFl(CursorX + 1, ColumnIndex)
            Next ColumnIndex
            CursorX = CursorX + 1
        Loop

        ' The old last slot now duplicates its neighbour, so it is reset. Most fields become 0 or
        ' Nothing, but Benching, TcMethod, ShallowSurface and BaseNodeCount get non-zero defaults,
        ' matching the values a fresh line is expected to hold.
        CursorX = LastLineNo
        StartHG(CursorX) = ""
        RnId(CursorX) = Nothing
        DQ(CursorX) = 0
        RC(CursorX) = 0
        Area(CursorX) = 0
        ConstL7 = MaxDAPts
        ConnectingScanIndex = 0
        Do While ConnectingScanIndex <= ConstL7
            DrainArea(CursorX, ConnectingScanIndex).X = 0
            DrainArea(CursorX, ConnectingScanIndex).Y = 0
            ConnectingScanIndex = ConnectingScanIndex + 1
        Loop
        ConstL7 = MaxComposite
        ConnectingScanIndex = 1
        Do While ConnectingScanIndex <= ConstL7
            CompA(CursorX, ConnectingScanIndex) = 0
            CompRC(CursorX, ConnectingScanIndex) = 0
            CompDesc(CursorX, ConnectingScanIndex) = ""
            ConnectingScanIndex = ConnectingScanIndex + 1
        Loop
        Inltype(CursorX) = 0
        WeirOvertop(CursorX) = 0
        WeirElev(CursorX) = 0
        WeirLen(CursorX) = 0
        InlSag(CursorX) = 0
        InLid(CursorX) = Nothing
        DepInl(CursorX) = 0
        InTm(CursorX) = 0
        DnInl(CursorX) = 0
        GutterNv(CursorX) = 0
        InlEdge(CursorX) = 0
        InTh(CursorX) = 0
        InL(CursorX) = 0
        GArea(CursorX) = 0
        GtL(CursorX) = 0
        GtW(CursorX) = 0
        InlCap(CursorX) = 0
        InSw(CursorX) = 0
        InSx(CursorX) = 0
        InGs(CursorX) = 0
        InGw(CursorX) = 0
        ReachLengths(CursorX) = 0
        InvD(CursorX) = 0
        InvU(CursorX) = 0
        SLInv(CursorX) = 0
        ManningN(CursorX) = 0
        PRise(CursorX) = 0
        DnsLn(CursorX) = 0
        Ang(CursorX) = 0
        PSpan(CursorX) = 0
        EndElevations(CursorX) = 0
        Benching(CursorX) = "Depressed"
        QOutLineNo(CursorX) = 0
        GroundElevationDown(CursorX) = 0
        LId(CursorX) = Nothing
        LType(CursorX) = 0
        ReachEndXs(CursorX) = 0
        ReachStartXs(CursorX) = 0
        Ycrd(CursorX) = 0
        YcrdD(CursorX) = 0
        LnId(CursorX).X = 0
        LnId(CursorX).Y = 0
        InId(CursorX).X = 0
        InId(CursorX).Y = 0
        Bearing(CursorX) = 0
        BaseNodeCount(CursorX) = 1
        TcMethod(CursorX) = "User"
        For ColumnIndex = 1 To 3
            SheetNv(CursorX, ColumnIndex) = 0
            SheetFl(CursorX, ColumnIndex) = 0
            SheetPrecip(CursorX, ColumnIndex) = 0
            SheetSlope(CursorX, ColumnIndex) = 0
            ShallowFl(CursorX, ColumnIndex) = 0
            ShallowSlope(CursorX, ColumnIndex) = 0
            ShallowSurface(CursorX, ColumnIndex) = "Paved"
            ChannelArea(CursorX, ColumnIndex) = 0
            ChannelWp(CursorX, ColumnIndex) = 0
            ChannelSlope(CursorX, ColumnIndex) = 0
            ChannelNv(CursorX, ColumnIndex) = 0
            ChannelFl(CursorX, ColumnIndex) = 0
        Next
        IsDiversion(CursorX) = False
        DivMateLine(CursorX) = 0
        ' From here on LastLineNo is the new count, so LastLineNo + 1 below is the count before
        ' deletion.
        LastLineNo = LastLineNo - 1
        For CursorX = 1 To LineNo - 1
            ZX = DnInl(CursorX)
            If ZX > LastLineNo + 1 Then
                DnInl(CursorX) = 0
            Else
                If ZX > LineNo Then
                    DnInl(CursorX) = DnInl(CursorX) - 1
                ElseIf ZX = LineNo Then
                    DnInl(CursorX) = 0
                End If
            End If
        Next
        For ColumnIndex = 1 To LastLineNo
            If DnInl(ColumnIndex) > LastLineNo Then
                DnInl(ColumnIndex) = 0
            End If
            If QOutLineNo(ColumnIndex) > LastLineNo Then
                QOutLineNo(ColumnIndex) = LastLineNo
            End If
            If QOutLineNo(ColumnIndex) >= ColumnIndex Then
                QOutLineNo(ColumnIndex) = 0
            End If
        Next ColumnIndex

        ' DnsLn(LineNo) now belongs to the line that slid into the slot, or is 0 if the deleted
        ' line was last. Coordinates are rebuilt only when that line has a downstream line and
        ' ReConnect is set. Otherwise its downstream link is cleared.
        If DnsLn(LineNo) > 0 And ReConnect = True Then
            For ColumnIndex = 1 To LastLineNo
                ComputeCoords(ColumnIndex) 'define upstr. coords for all lines
            Next ColumnIndex
        Else
            DnsLn(LineNo) = 0
        End If
        LineNo = 0

    End Sub

    ''' <summary>
    ''' Removes the label at SelectedLabelNo by shifting later labels down, after recording an undo
    ''' state.
    ''' </summary>
    Public Sub DeleteLable()

        ' The snapshot is taken before any label changes, so Undo restores the deleted label. A
        ' new action also invalidates any pending redo.
        SaveUndo()
        ButRedo.IsEnabled = False
        ButUndo.IsEnabled = True

        ButUndo.ToolTip = "Undo Delete Label"
        ButRedo.ToolTip = "Redo Delete Label"

        ' The tooltip texts are stored at the current undo position so the buttons can show them
        ' again when stepping through history.
        undoToolTip(urIndex) = CStr(ButUndo.ToolTip)
        redoToolTip(urIndex) = CStr(ButRedo.ToolTip)

        ' The shift runs up to the array capacity MaxLabels rather than the label count, and it
        ' reads MaxLabels itself. MyLabel must therefore extend to that index, and its last slot
        ' keeps its previous values.
        CursorX = SelectedLabelNo
        Do While CursorX <= MaxLabels - 1
            MyLabel(CursorX).Text = MyLabel(CursorX + 1).Text
            MyLabel(CursorX).FName = MyLabel(CursorX + 1).FName
            MyLabel(CursorX).FSize = MyLabel(CursorX + 1).FSize
            MyLabel(CursorX).FColor = MyLabel(CursorX + 1).FColor
            MyLabel(CursorX).X = MyLabel(CursorX + 1).X
            MyLabel(CursorX).Y = MyLabel(CursorX + 1).Y
            CursorX = CursorX + 1
        Loop
        ' LbIndex is the label count and drops by one. The plan is then redrawn from the shifted
        ' array.
        LbIndex = LbIndex - 1
        RefreshPlan()

    End Sub

End Class
