' Loads the stored values of the current line, indexed by LineNo, into the channel, runoff and
' inlet input grids, then sets which navigation and edit buttons can be used. Each per-line array
' is read at index LineNo. Some arrays are written back during the refresh: depth and width are
' clamped, ground elevations are derived, a blank start HGL becomes "Normal", and the inlet fields
' are forced. SelSet(2) > 0 marks a lateral selection, which gets cleared runoff fields and no
' navigation. UpdateChannelInputGrid ends by calling UpdateResultsInputGrid and then applies the
' same button rules as SetButLinesPrevNext.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid
Imports System.Windows.Threading
Imports System.Data


Partial Public Class MainWindow
    Inherits Window

    Sub SetButLinesPrevNext()
        ButLinesPrev.IsEnabled = False
        ButLinesNext.IsEnabled = False
        If SelSet(2) > 0 Then ' Lateral
            ButLinesDel.IsEnabled = False
            ButLinesAdd.IsEnabled = False
        Else
            ButLinesDel.IsEnabled = True
            ButLinesAdd.IsEnabled = True
        End If
        ' Enables both buttons first; the checks below then take away Next on the last line and
        ' Prev on the first.
        If SelSet(2) = 0 Or LastLineNo > 1 Then
            ButLinesPrev.IsEnabled = True
            ButLinesNext.IsEnabled = True
        End If
        ' The inner test always holds here because LineNo equals LastLineNo, so the last line
        ' always loses Next.
        If LineNo = LastLineNo And LastLineNo > 1 Then
            ButLinesPrev.IsEnabled = True
            If LastLineNo = 1 Or LineNo = LastLineNo Then
                ButLinesNext.IsEnabled = False
            Else
                ButLinesNext.IsEnabled = True
            End If
        End If
        If LineNo = 1 Then
            ButLinesPrev.IsEnabled = False
            If LastLineNo > LineNo Then
                ButLinesNext.IsEnabled = True
            Else
                ButLinesNext.IsEnabled = False
            End If
        End If

        ' Runs last, so a lateral selection always ends with both navigation buttons disabled,
        ' whatever the line position.
        If SelSet(2) > 0 Then ' Lateral
            ButLinesPrev.IsEnabled = False
            ButLinesNext.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Must run after LineNo is set, because every array below is read at that index.
    ''' </summary>
    Sub UpdateChannelInputGrid()
        Dim GRow As GroupRow
        '----------------------------------------------------------------------------------------------------------------------
        ' Channel Grid
        '----------------------------------------------------------------------------------------------------------------------
        LineTypeSelector.SelectedIndex = LType(LineNo)
        ' Row headers carry the current length unit, so a change of units is shown on the next
        ' refresh.
        LinesInputGrid.RowHeaders(11, 0) = "Channel Depth" & " (" & UnitFeet & ") " ' Channel rise
        LinesInputGrid.RowHeaders(12, 0) = "Bottom Width" & " (" & UnitFeet & ") " ' Channel bottom width
        LinesInputGrid.RowHeaders(IeDnRow, 0) = "Invert Elev Dn" & " (" & UnitFeet & ") " ' Pipe and channel input invert elevations at dn end input
        LinesInputGrid.RowHeaders(14, 0) = "Channel Slope (%)" & " "
        LinesInputGrid.RowHeaders(IeUpRow, 0) = "Invert Elev Up" & " (" & UnitFeet & ") " ' Pipe and channel input invert elevations at upstream end
        LinesInputGrid.RowHeaders(16, 0) = "Side Slopes (Z:1)" & " "  ' SideSlopes (h:v)
        BaseNodeCount(LineNo) = 1
        ' Negative depth and width are clamped to zero in the stored arrays as well as in the
        ' display.
        If PRise(LineNo) <= 0 Then PRise(LineNo) = 0
        LinesInputGrid(11, 0) = Format(PRise(LineNo), UnitFormat) ' Pipe or channel rise or diameter if PipeType = Round, height if Not Round - Main and laterals
        If PSpan(LineNo) < 0 Then PSpan(LineNo) = 0
        LinesInputGrid(12, 0) = Format(PSpan(LineNo), UnitFormat) ' Channel bottom width
        LinesInputGrid(16, 0) = Format(InSx(LineNo), UnitFormat) ' Channel Section Side Slopes 
        LinesInputGrid(17, 0) = Format(ManningN(LineNo), "0.000") ' Channel ManningsN

        ' Group row 18 is always shown collapsed on refresh.
        For Each GRow In LinesInputGrid.Rows.OfType(Of GroupRow)()
            If GRow.Index = 18 Then GRow.IsCollapsed = True
        Next

        ' Without a surface, ground elevation is the invert plus the depth, e.g. InvD = 100 and
        ' PRise = 3 give 103. These rows are read-only because their values are derived.
        If SurfaceON = False Then GroundElevationDown(LineNo) = InvD(LineNo) + PRise(LineNo)
        LinesInputGrid(GeDnRow, 0) = Format(GroundElevationDown(LineNo), UnitFormat) ' Pipe and channel - elevation at dn end calculated from invert elevation dn plus height
        LinesInputGrid.Rows(GeDnRow).IsReadOnly = True

        If SurfaceON = False Then EndElevations(LineNo) = InvU(LineNo) + PRise(LineNo)
        LinesInputGrid(GeUpRow, 0) = Format(EndElevations(LineNo), UnitFormat) ' Pipe and channel - elevation at upstream end calculated from invert elevation upstream plus height
        LinesInputGrid.Rows(GeUpRow).IsReadOnly = True

        ' A zero downstream line opens the start-HGL group (row 22) for editing. Any other value
        ' shows "n/a" and locks rows 23 and 24.
        If DnsLn(LineNo) = 0 Then
            For Each GRow In LinesInputGrid.Rows.OfType(Of GroupRow)()
                If GRow.Index = 22 Then GRow.IsCollapsed = False
            Next
            ' Val("Normal") is 0, so the stored "Normal" keeps taking this branch on later
            ' refreshes. A number such as "102.5" is shown formatted.
            If StartHG(LineNo) = "" Or Val(StartHG(LineNo)) = 0 Then
                StartHG(LineNo) = "Normal"
                LinesInputGrid(23, 0) = StartHG(LineNo)
            Else
                LinesInputGrid(23, 0) = Format(Val(StartHG(LineNo)), UnitFormat)
            End If
            LinesInputGrid.Rows(23).IsReadOnly = False
            ' Only lines after the first show row 24. A non-positive QOutLineNo is shown as
            ' "Offsite".
            If LineNo > 1 Then ' Lateral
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
        Else
            For Each GRow In LinesInputGrid.Rows.OfType(Of GroupRow)()
                If GRow.Index = 22 Then GRow.IsCollapsed = True
            Next
            LinesInputGrid(23, 0) = "n/a"
            LinesInputGrid.Rows(23).IsReadOnly = True
            LinesInputGrid.Rows(24).IsReadOnly = True
            LinesInputGrid(24, 0) = "n/a"
        End If

        '----------------------------------------------------------------------------------------------------------------------
        ' Subcatchment Runoff Grid 
        '----------------------------------------------------------------------------------------------------------------------
        If SelSet(2) > 0 Then ' Lateral
            ' A lateral clears rows 1 to 4 and 6 and disables the Tc and composite buttons. Row 5
            ' is left as it was.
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
        Else ' Main Line
            RunoffInputGrid(1, 0) = RnId(LineNo)
            RunoffInputGrid(2, 0) = Format(DQ(LineNo), UnitFormat)
            RunoffInputGrid(3, 0) = Format(Area(LineNo), "0.000")
            RunoffInputGrid(4, 0) = Format(RC(LineNo), "0.00")
            RunoffInputGrid.Rows(3).IsReadOnly = False
            RunoffInputGrid.Rows(4).IsReadOnly = False
            ' CursorX is not declared here, so the loop changes that shared variable. Any
            ' composite entry with both a positive area and a positive coefficient locks the area
            ' and coefficient rows.
            For CursorX = 1 To MaxComposite
                If CompA(LineNo, CursorX) > 0 And CompRC(LineNo, CursorX) > 0 Then
                    RunoffInputGrid.Rows(3).IsReadOnly = True
                    RunoffInputGrid.Rows(4).IsReadOnly = True
                End If
            Next
            ButCompC.IsEnabled = True
            ' Any method other than "TR55" shows as the first combo entry, with the TR55 button
            ' off.
            Select Case TcMethod(LineNo)
                Case = "User"
                    TcComboBox.SelectedIndex = 0
                    Tr55Button.IsEnabled = False
                Case = "TR55"
                    TcComboBox.SelectedIndex = 1
                    Tr55Button.IsEnabled = True
                Case Else
                    TcComboBox.SelectedIndex = 0
                    Tr55Button.IsEnabled = False
            End Select
            ' Row 6 (Tc) is editable only when the TR55 button is disabled, that is, when the
            ' method is not TR55.
            RunoffInputGrid.Rows(6).IsReadOnly = Tr55Button.IsEnabled
            RunoffInputGrid(6, 0) = Format(InTm(LineNo), "0.0")
        End If


        '----------------------------------------------------------------------------------------------------------------------
        ' Inlet Input Grid
        '----------------------------------------------------------------------------------------------------------------------
        For Each GRow In InletsInputGrid.Rows.OfType(Of GroupRow)()
            ' Every group row of the inlet grid is collapsed on each refresh.
            GRow.IsCollapsed = True
        Next
        InletsInputGrid(0, 0) = InLid(LineNo)
        ' The inlet type, bypass target and location are overwritten in the arrays, not just
        ' displayed. Their selectors are disabled so they cannot be changed here. DnInl always
        ' follows DnsLn after this refresh.
        Inltype(LineNo) = 8 ' End Of Pipe Inlet
        InlTypecmb.SelectedIndex = Inltype(LineNo)
        InlTypecmb.IsEnabled = False
        DnInl(LineNo) = DnsLn(LineNo)
        InletBypassComboBox.SelectedIndex = DnInl(LineNo)
        InletBypassComboBox.IsEnabled = False 
        InlLoccmb.SelectedIndex = 0
        InlSag(LineNo) = 0 ' End Of Pipe Inlet, Low Point
        InlLoccmb.IsEnabled =  False
        ' Puts the selection on the first editable cell of whichever input tab is open.
        If LineNo > 0 Then
            Select Case InputTab.SelectedIndex()
                Case = 0
                    LinesInputGrid.Select(0, 0, True)
                Case = 1
                    RunoffInputGrid.Select(1, 0, True)
            End Select
        End If
        ' The results grid is refreshed after all the input grids have been filled.
        UpdateResultsInputGrid()

        ' Applies the same button rules as SetButLinesPrevNext, so any change to those rules has
        ' to be made in both places.
        ButLinesPrev.IsEnabled = False
        ButLinesNext.IsEnabled = False
        If SelSet(2) > 0 Then ' Lateral
            ButLinesDel.IsEnabled = False
            ButLinesAdd.IsEnabled = False
        Else
            ButLinesDel.IsEnabled = True
            ButLinesAdd.IsEnabled = True
        End If
        If SelSet(2) = 0 Or LastLineNo > 1 Then
            ButLinesPrev.IsEnabled = True
            ButLinesNext.IsEnabled = True
        End If
        If LineNo = LastLineNo And LastLineNo > 1 Then
            ButLinesPrev.IsEnabled = True
            If LastLineNo = 1 Or LineNo = LastLineNo Then
                ButLinesNext.IsEnabled = False
            Else
                ButLinesNext.IsEnabled = True
            End If
        End If
        If LineNo = 1 Then
            ButLinesPrev.IsEnabled = False
            If LastLineNo > LineNo Then
                ButLinesNext.IsEnabled = True
            Else
                ButLinesNext.IsEnabled = False
            End If
        End If

        If SelSet(2) > 0 Then ' Lateral
            ButLinesPrev.IsEnabled = False
            ButLinesNext.IsEnabled = False
        End If
    End Sub
End Class
