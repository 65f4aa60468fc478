' Applies edits to the current cross section, indexed by SecNo, through the input grid and the
' buttons beside it. Selecting a grid row skips rows that cannot be edited, fills empty
' reach-length and n-value cells from the previous section, and for structures switches the plot
' between profile and section. ChStaEl_Click opens the station-elevation dialog and disables
' section navigation. ButChSectOk_Click then validates the section's fields by section type, stops
' at the first invalid field, and otherwise re-enables navigation and redraws every view.
' CheckSetOBSta snaps bank stations onto surveyed points and runs from both paths; LastRow, set in
' SelectionChanging, is the previous row that SelectionChanged compares against.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Windows.Controls.Ribbon
Imports C1.WPF.FlexGrid
Imports ChannelStudio.MainMod

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Moves the left and right bank stations of section SecNo onto stations that exist in StaEl.
    ''' Column 0 of StaEl holds the station and column 1 the elevation, and only points with
    ''' elevation &gt; 0 count. The searches assume stations rise with the point index.
    ''' </summary>
    Public Sub CheckSetOBSta()
        Dim loweststa As Single
        Dim FoundSta As Boolean

        loweststa = 0
        FoundSta = False
        ' First pass: if BStaL already equals a valid point's station, the left bank is kept.
        For Z = 1 To MaxSecPts
            If StaEl(Z, 1, SecNo) > 0 Then
                If StaEl(Z, 0, SecNo) = BStaL(SecNo) Then
                    FoundSta = True
                    Exit For
                End If
            End If
        Next Z

        If FoundSta = False Then        'OB Left sta not on section. Set to nearest downstream sta
            ' Scans from the last point back and takes the first valid station below BStaL, which
            ' is the nearest lower station. Example: stations 0, 10, 20, 30 and BStaL 15 give 10.
            ' If no station is lower, loweststa stays 0 and BStaL becomes 0.
            For Z = MaxSecPts To 1 Step -1
                If StaEl(Z, 1, SecNo) > 0 Then
                    If StaEl(Z, 0, SecNo) < BStaL(SecNo) Then
                        loweststa = StaEl(Z, 0, SecNo)
                        Exit For
                    End If
                End If
            Next Z
            BStaL(SecNo) = loweststa
        End If

        FoundSta = False
        ' A right bank of 0 means it was never set. A natural channel takes its last valid point
        ' and counts as found. A trapezoidal channel takes point 4, but FoundSta stays False, so
        ' the fallback loop below still checks that station.
        If BStaR(SecNo) = 0 Then
            Select Case ChType(SecNo)
                Case 0          'trapezoidal
                    BStaR(SecNo) = StaEl(4, 0, SecNo)
                Case 1          'natural channel so set OB sta at edges
                    For Z = MaxSecPts To 1 Step -1
                        If StaEl(Z, 1, SecNo) > 0 Then
                            BStaR(SecNo) = StaEl(Z, 0, SecNo)
                            FoundSta = True
                            Exit For
                        End If
                    Next Z
            End Select
        Else
            For Z = 1 To MaxSecPts
                If StaEl(Z, 1, SecNo) > 0 Then
                    If StaEl(Z, 0, SecNo) = BStaR(SecNo) Then
                        FoundSta = True
                        Exit For
                    End If
                End If
            Next Z

        End If

        ' Fallback: takes the first valid station at or above BStaR, while loweststa follows the
        ' last valid station visited. Example: stations 0, 10, 20, 30 and BStaR 25 give 30. BStaR
        ' 40 matches nothing, loweststa ends at 30, and the cap below sets BStaR to 30.
        If FoundSta = False Then        'OB Right sta not on section. Set to nearest downstream sta
            For Z = 1 To MaxSecPts
                If StaEl(Z, 1, SecNo) > 0 Then
                    loweststa = StaEl(Z, 0, SecNo)
                    If StaEl(Z, 0, SecNo) >= BStaR(SecNo) Then
                        BStaR(SecNo) = StaEl(Z, 0, SecNo)
                        Exit For
                    End If
                End If
            Next Z
            If BStaR(SecNo) > loweststa Then BStaR(SecNo) = loweststa
        End If
        FoundSta = False
    End Sub

    ''' <summary>
    ''' Row numbers below are fixed positions in the grid layout for each section type. The skipped
    ''' rows can't be edited, and LastRow, set in SelectionChanging, tells which way the cursor
    ''' moved.
    ''' </summary>
    Private Sub ChInputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles ChInputGrid.SelectionChanged
        'Active whenever you select a cell in the grid
        Dim icell As Integer
        icell = ChInputGrid.Selection.TopRow
        Select Case SectionType(SecNo)
            Case "Channel"

                ' Landing on a skipped row moves the selection on in the direction of travel.
                ' Moving down goes one row further. Moving up goes one row back, or five rows when
                ' the row above is hidden. Example: from 14 up to 13 with row 12 hidden gives 13 -
                ' 5 = 8.
                If icell = 2 Or icell = 6 Or icell = 13 Or icell = 17 Or icell = 20 Or icell = 23 Then
                    If icell > LastRow Then         'Cursor is moving down
                        ChInputGrid.Select(icell + 1, 0)
                        icell = icell + 1
                    Else
                        icell = icell - If(ChInputGrid.Rows(icell - 1).Visible, 1, 5)
                        ChInputGrid.Select(icell, 0)    'Cursor is moving up (to row 8 past rows 9-12, hidden for station-elevation)
                    End If
                End If
                Select Case icell
                    ' Empty reach-length rows default to the river-station difference from the
                    ' previous section. Example: stations 1200 and 1000 give "200". StartEditing
                    ' opens the cell so the user can accept or change it.
                    Case 3, 4, 5
                        If Val(ChInputGrid(icell, 0)) = 0 And SecNo > 1 Then
                            ChInputGrid(icell, 0) = Format(Val(RiverSta(SecNo) - RiverSta(SecNo - 1)), "0")
                            ChInputGrid.StartEditing(True)
                        End If
                    ' The left overbank n-value is copied only from the previous section, so
                    ' section 1 stays empty here.
                    Case 14
                        If Val(ChInputGrid(icell, 0)) = 0 And SecNo > 1 Then
                            ChInputGrid(icell, 0) = Format(NvLOB(SecNo - 1), "0.000")
                            ChInputGrid.StartEditing(True)
                        End If
                    ' Channel n: the previous section's value is used first. If the cell is still
                    ' zero, for example on section 1, the current section's left overbank n is
                    ' used. Editing starts whether or not a value was filled.
                    Case 15
                        If Val(ChInputGrid(icell, 0)) = 0 And SecNo > 1 Then ChInputGrid(icell, 0) = Format(NvCh(SecNo - 1), "0.000")
                        If Val(ChInputGrid(icell, 0)) = 0 Then ChInputGrid(icell, 0) = Format(NvLOB(SecNo), "0.000")
                        ChInputGrid.StartEditing(True)
                    ' Right overbank n follows the same order as row 15 and also falls back to the
                    ' left overbank n of this section.
                    Case 16
                        If Val(ChInputGrid(icell, 0)) = 0 And SecNo > 1 Then ChInputGrid(icell, 0) = Format(NvROB(SecNo - 1), "0.000")
                        If Val(ChInputGrid(icell, 0)) = 0 Then ChInputGrid(icell, 0) = Format(NvLOB(SecNo), "0.000")
                        ChInputGrid.StartEditing(True)
                End Select
            Case "Bridge"
                ' Structure grids have fewer skipped rows, and moving up always steps back one
                ' row.
                If icell = 2 Or icell = 4 Or icell = 8 Or icell = 12 Then
                    If icell > LastRow Then
                        ChInputGrid.Select(icell + 1, 0)
                        icell = icell + 1
                    Else
                        ChInputGrid.Select(icell - 1, 0)
                        icell = icell - 1
                    End If
                End If
                ' Rows 3 and 5 show the bridge profile; every other row shows the section.
                Select Case icell
                    Case 3, 5
                        PlotDirectorBridge("Profile")
                    Case Else
                        PlotDirectorBridge("Section")
                End Select
            Case "Culvert"
                If icell = 2 Or icell = 4 Or icell = 7 Then
                    If icell > LastRow Then
                        ChInputGrid.Select(icell + 1, 0)
                        icell = icell + 1
                    Else
                        ChInputGrid.Select(icell - 1, 0)
                        icell = icell - 1
                    End If
                End If
                ' Rows without a case here leave the culvert plot unchanged.
                Select Case icell
                    Case 1, 3, 5
                        PlotDirectorCulv("Profile")
                    Case 9, 13, 14
                        PlotDirectorCulv("Profile")
                    Case 6, 8, 10, 11, 12, 15, 16
                        PlotDirectorCulv("Section")
                End Select
                ' Row 16 defaults the culvert centreline station to the section's CLSta when it is
                ' still zero.
                If icell = 16 And CLStaCulv(SecNo) = 0 Then
                    CLStaCulv(SecNo) = CLSta(SecNo)
                    ChInputGrid(icell, 0) = Format(CLStaCulv(SecNo), "0.##")
                End If
            Case "Weir"
                If icell = 2 Or icell = 4 Then
                    If icell > LastRow Then
                        ChInputGrid.Select(icell + 1, 0)
                        icell = icell + 1
                    Else
                        ChInputGrid.Select(icell - 1, 0)
                        icell = icell - 1
                    End If
                End If
                Select Case icell
                    Case 1, 3
                        PlotDirectorWeir("Profile")
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Runs before the selection moves, so LastRow keeps the row being left for the direction test
    ''' in SelectionChanged.
    ''' </summary>
    Private Sub ChInputGrid_SelectionChanging(sender As Object, e As CellRangeEventArgs) Handles ChInputGrid.SelectionChanging
        'Active whenever changes cell selection
        LastRow = ChInputGrid.Selection.TopRow
    End Sub

    Private Sub ChStaEl_Click(sender As Object, e As RoutedEventArgs) Handles ChStaEl.Click
        ' The undo point is recorded once per edit session. StillGridEditing stays True until
        ' ButChSectOk_Click clears it, so reopening the dialog does not push another undo entry.
        If StillGridEditing = False And SecNo > 0 Then              'Already editing the channel
            SetUndoRedo("Edit " & SectionType(SecNo) & " Section", True)
            StillGridEditing = True             'Avoids resetting the Undo Stack each time
        End If

        Dim nowin As New DefineChannel
        ' The dialog is modal, so the checks and redraws below see the station-elevation data it
        ' leaves behind.
        nowin.ShowDialog()

        ResultsAreCurrent = False

        ' The bank stations are re-snapped because the dialog may have moved or removed the points
        ' they sat on.
        CheckSetOBSta()
        UpdateSecInputGrid()
        PlotChSec()
        ' Row 14 is the left overbank n-value, the first row edited after the geometry. Navigation
        ' stays disabled until the section is accepted with ButChSectOk.
        ChInputGrid.Select(14, 0, False)
        ButNextSec.IsEnabled = False
        ButPrevSec.IsEnabled = False
        ButChSectOk.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Commits and validates the current section. Each failed check shows a message and leaves the
    ''' method with ButChSectOk still enabled and navigation still disabled, so the user must
    ''' correct the field first. Most checks also select the offending grid row; the Exit Sub checks
    ''' do not.
    ''' </summary>
    Private Sub ButChSectOk_Click(sender As Object, e As RoutedEventArgs) Handles ButChSectOk.Click
        Dim Q As Single

        StillGridEditing = False
        ResultsAreCurrent = False
        ' While adjusting, edited elevations sit in section slot 0 as a scratch copy. Only the
        ' elevation column and the invert are moved into SecNo; the stations in slot 0 are not
        ' copied. The scratch slot is then cleared.
        If ImAdjusting = True And SecNo > 0 Then         'Must insert cross section points into StaEl
            'bring current grid into SecNo Column and clear col zero
            For X = 1 To MaxSecPts
                StaEl(X, 1, SecNo) = StaEl(X, 1, 0)            'insert the elevation into the points along the ground
                StaEl(X, 1, 0) = 0
            Next X
            ChInvEl(SecNo) = ChInvEl(0)
            ChInvEl(0) = 0

        End If

        ' These flags are cleared or set before validation, so a failed check still leaves the
        ' data marked as changed and needing save.
        ImAdjusting = False
        INeedSaved = True
        Select Case SectionType(SecNo)
            Case "Channel"
                ComputeChCoords()
                CheckSetOBSta()
                ' Each reach length is raised to MinReachLen, and the grid is refreshed so it
                ' shows the clamped value.
                If RlLOB(SecNo) < MinReachLen Then
                    RlLOB(SecNo) = MinReachLen
                    UpdateSecInputGrid()
                End If
                If RlCh(SecNo) < MinReachLen Then
                    RlCh(SecNo) = MinReachLen
                    UpdateSecInputGrid()
                End If
                If RlROB(SecNo) < MinReachLen Then
                    RlROB(SecNo) = MinReachLen
                    UpdateSecInputGrid()
                End If
                If ChType(SecNo) = 0 Then       'Trapezoidal
                    If ChBWidth(SecNo) < 0 Then
                        Msg = "Bottom Width must be >= 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                        ChInputGrid.Select(8, 0, False)
                        Return
                    End If
                    If SideSlopeL(SecNo) < 0 Then
                        Msg = "Side Slope Left must be >= 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                        ChInputGrid.Select(9, 0, False)
                        Return
                    End If
                    If SideSlopeR(SecNo) < 0 Then
                        Msg = "Side Slope Right must be >= 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                        ChInputGrid.Select(10, 0, False)
                        Return
                    End If
                    If ChDepth(SecNo) <= 0 Then
                        Msg = "Channel Depth must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                        ChInputGrid.Select(11, 0, False)
                        Return
                    End If
                    ' The invert elevation is accepted only within a magnitude of 10000 scaled by
                    ' SIFt.
                    If Math.Abs(ChInvEl(SecNo)) > 10000 * SIFt Then
                        Msg = "Invalid invert elevation"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                        ChInputGrid.Select(12, 0, False)
                        Return
                    End If
                End If
                ' The left overbank n must lie strictly between 0 and 1, but only when a left
                ' overbank exists, meaning BStaL > 0.
                If (NvLOB(SecNo) <= 0 Or NvLOB(SecNo) >= 1) And BStaL(SecNo) > 0 Then
                    'Ignore n-value entry for LOB if bank sta is 0
                    Msg = "Invalid n-value Left Overbank"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(14, 0, False)
                    Return
                End If

                If NvCh(SecNo) <= 0 Or NvCh(SecNo) >= 1 Then
                    Msg = "Invalid n-value Channel"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(15, 0, False)
                    Return
                End If

                ' In the same way, the right overbank n is checked only when BStaR lies before the
                ' last station returned by FindMaxSta.
                If (NvROB(SecNo) <= 0 Or NvROB(SecNo) >= 1) And BStaR(SecNo) < FindMaxSta(SecNo) Then
                    Msg = "Invalid n-value Right Overbank"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(16, 0, False)
                    Return
                End If

                If BStaL(SecNo) < 0 Then
                    Msg = "Invalid Bank Station Left Overbank"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(18, 0, False)
                    Return
                End If

                If BStaR(SecNo) <= BStaL(SecNo) Then
                    Msg = "Bank Station Right must be > Bank Station Left"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(19, 0, False)
                    Return
                End If

                ' Out-of-range contraction and expansion coefficients are replaced silently with
                ' 0.1 and 0.3 rather than rejected.
                If CContr(SecNo) < 0 Or CContr(SecNo) >= 1 Then CContr(SecNo) = 0.1
                If CExp(SecNo) < 0 Or CExp(SecNo) >= 1 Then CExp(SecNo) = 0.3

                Select Case StartHG
                    Case "Known Elevation"      'ignore because editing channel
                    Case ""             'not yet initialized so set to Normal Depth
                        StartHG = "Normal Depth"
                    Case Else
                End Select

                UpdateSecInputGrid()

                ' A structure that follows this section inherits its whole channel description,
                ' including every station-elevation point. A later edit to the channel therefore
                ' overwrites the structure's copy.
                If SecNo < MaxSec Then       'copy channel description to next section if next section is a structure
                    Select Case SectionType(SecNo + 1)
                        Case "Bridge", "Culvert", "Weir"
                            CLSta(SecNo + 1) = CLSta(SecNo)
                            ChBWidth(SecNo + 1) = ChBWidth(SecNo)
                            SideSlopeL(SecNo + 1) = SideSlopeL(SecNo)
                            SideSlopeR(SecNo + 1) = SideSlopeR(SecNo)
                            ChDepth(SecNo + 1) = ChDepth(SecNo)
                            NvCh(SecNo + 1) = NvCh(SecNo)
                            NvLOB(SecNo + 1) = NvLOB(SecNo)
                            NvROB(SecNo + 1) = NvROB(SecNo)
                            BStaL(SecNo + 1) = BStaL(SecNo)
                            BStaR(SecNo + 1) = BStaR(SecNo)
                            For X = 1 To MaxSecPts
                                StaEl(X, 0, SecNo + 1) = StaEl(X, 0, SecNo)
                                StaEl(X, 1, SecNo + 1) = StaEl(X, 1, SecNo)
                            Next X
                            ChInvEl(SecNo + 1) = ChInvEl(SecNo)
                            ChType(SecNo + 1) = ChType(SecNo)
                        Case Else
                    End Select
                End If

            Case "Bridge"
                ' A missing reach length defaults to the river-station difference, the same rule
                ' used for the reach-length grid rows.
                If RlCh(SecNo) <= 0 Then RlCh(SecNo) = RiverSta(SecNo) - RiverSta(SecNo - 1)
                If BrWid(SecNo) <= 0 Then            'Must have bridge width > 0
                    Msg = "Bridge Deck Width must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(3, 0, False)
                    Return
                End If
                If HCrdEl(SecNo) <= LCrdEl(SecNo) Then
                    Msg = "Top of bridge deck must be above lower deck."
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(4, 0, False)
                    Return
                End If
                Q = 0
                ' Q becomes the highest point elevation. It starts at 0, so a section whose
                ' elevations are all negative gives 0.
                For X = 1 To MaxSecPts          'find the highest point in the section to check the high chord elev
                    If StaEl(X, 1, SecNo) > Q Then Q = StaEl(X, 1, SecNo)
                Next
                If HCrdEl(SecNo) > Q Then
                    Msg = "High Chord Elevation exceeds highest point(s) in channel"
                    MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                    Exit Sub
                End If

                ' The low chord must lie above the invert, below the high chord and no higher than
                ' the top of the section.
                If LCrdEl(SecNo) >= HCrdEl(SecNo) Or LCrdEl(SecNo) <= ChInvEl(SecNo) Or LCrdEl(SecNo) > Q Then
                    Msg = "Invalid Low Chord Elevation of bridge."
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(5, 0, False)
                    Return
                End If

                If StaAbL(SecNo) < 0 Or StaAbL(SecNo) > StaAbR(SecNo) Then
                    Msg = "Invalid Station of Left Abutment"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(7, 0, False)
                    Return
                End If

                If StaAbR(SecNo) <= StaAbL(SecNo) Then
                    Msg = "Invalid Station of Right Abutment"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(8, 0, False)
                    Return
                End If


                'Delete any poorly formed piers
                For X = 1 To MaxPiers
                    ' Piers are removed by zeroing their station when it lies outside the open
                    ' span between the abutments; negative pier widths are zeroed too.
                    If PierStaWid(X, 0, SecNo) <= StaAbL(SecNo) Or PierStaWid(X, 0, SecNo) >= StaAbR(SecNo) Then PierStaWid(X, 0, SecNo) = 0
                    If PierStaWid(X, 1, SecNo) < 0 Then PierStaWid(X, 1, SecNo) = 0
                Next X

                ' The D50 value is read straight from grid row 22 instead of from the section
                ' arrays.
                ScourD50(SecNo) = Val(ChInputGrid(22, 0))
                UpdateBridgeInputGrid()

            Case "Culvert"
                If RlCh(SecNo) <= 0 Then RlCh(SecNo) = RiverSta(SecNo) - RiverSta(SecNo - 1)
                ' The downstream invert is checked first; the upstream invert is checked after the
                ' length.
                If InvD(SecNo) < ChInvEl(SecNo) Then             'Must set the invert elevations of the culvert if not already set
                    Msg = "Invert Elev Down must be >= " & Format(ChInvEl(SecNo), UnitFormat)
                    MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                    Exit Sub
                End If

                If BrWid(SecNo) <= 0 Then            'Must have culvert length > 0
                    Msg = "Culvert Length must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(5, 0, False)
                    Return
                End If
                If InvU(SecNo) <= 0 Or InvU(SecNo) < ChInvEl(SecNo) Then
                    Msg = "Invert Elev Up must be >= " & Format(ChInvEl(SecNo), UnitFormat)
                    MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                    Exit Sub
                End If
                ' The length check above runs first, so BrWid is positive here and the division is
                ' defined. Example: inverts 101 and 100 over length 50 give a slope of 0.02.
                SLInv(SecNo) = (InvU(SecNo) - InvD(SecNo)) / BrWid(SecNo)

                ' Shape code 0, a circular pipe, uses the rise as its span. A zero rise forces the
                ' circular shape.
                If PRise(SecNo) < 0 Then PRise(SecNo) = 0
                If CuShape(SecNo) = 0 Then PSpan(SecNo) = PRise(SecNo)
                If PRise(SecNo) = 0 Then CuShape(SecNo) = 0            '0=circular pipe
                ' A barrel count outside 1 to 6 resets the count and both pipe dimensions to 0.
                If Nb(SecNo) < 1 Or Nb(SecNo) > 6 Then
                    Nb(SecNo) = 0 'Single barrel
                    PRise(SecNo) = 0
                    PSpan(SecNo) = 0
                End If
                Q = 0
                For X = 1 To MaxSecPts          'find the highest point in the section to check the high chord elev
                    If StaEl(X, 1, SecNo) > Q Then Q = StaEl(X, 1, SecNo)
                Next
                If HCrdEl(SecNo) > Q Then
                    Msg = "Top Elev exceeds highest point(s) in channel"
                    MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                    ChInputGrid.Select(6, 0, False)
                    Return
                End If

                ' Example: upstream invert 100 and rise 3 put the crown at 103, so the top
                ' elevation must exceed 103. The check is skipped while the invert or rise is
                ' still 0.
                If HCrdEl(SecNo) <= InvU(SecNo) + PRise(SecNo) And InvU(SecNo) > 0 And PRise(SecNo) > 0 Then
                    Msg = "Top Elevation must be above pipe crown (" & Format(InvU(SecNo) + PRise(SecNo), UnitFormat) & ")"
                    MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                    Exit Sub
                End If

            Case "Weir"
                If RlCh(SecNo) <= 0 Then RlCh(SecNo) = RiverSta(SecNo) - RiverSta(SecNo - 1)
                If BrWid(SecNo) <= 0 Then
                    Msg = "Weir Width must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    ChInputGrid.Select(3, 0, False)
                    Return
                End If
                Q = 0
                For X = 1 To MaxSecPts          'find the highest point in the section to check the high chord elev
                    If StaEl(X, 1, SecNo) > Q Then Q = StaEl(X, 1, SecNo)
                Next
                If HCrdEl(SecNo) > Q Then
                    Msg = "Weir Crest Elevation exceeds highest point(s) in channel"
                    MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                    Exit Sub
                End If

                ' The weir crest must lie above the invert and, from the check before it, no
                ' higher than the top of the section.
                If HCrdEl(SecNo) <= ChInvEl(SecNo) Then
                    Msg = "Weir crest must be > " & Format(ChInvEl(SecNo), UnitFormat) & " " & UnitFeet
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    Exit Sub
                End If
        End Select

        ' Ineffective flow areas are recomputed before plotting so the section plot can include
        ' them.
        If CheckIneff.IsChecked Then
            ComputeIneffAreas()
        End If

        PlotChSec()
        RefreshPlan()
        PlotPlanNew()
        PlotProf()

        ' The 3D view and the results grids are redrawn only when their tab is showing.
        If Tab3D.IsSelected Then PlotChannel3D()
        ButNextSec.IsEnabled = True
        ButPrevSec.IsEnabled = True
        ButChSectOk.IsEnabled = False
        If TabResults.IsSelected Then UpdateResultsGrids()

    End Sub

    ''' <summary>
    ''' Backdrops are drawn first and the channel plan is drawn over them. Drawing extents are
    ''' computed only while xMaxP or yMaxP is still 0.
    ''' </summary>
    Private Sub PlotPlanNew()
        'Plots Plan view with any surface and backdrops that are switched on
        CanvasPl.Children.Clear()

        If SurfaceON And TINVisibility.IsChecked Then
            If xMaxP = 0 Or yMaxP = 0 Then DrawingExtentsPlan()
            DrawTINSurfacePl()
        End If

        ' Only one background is drawn: DXF when on, otherwise XML.
        If DXFBackOn Then
            If xMaxP = 0 Or yMaxP = 0 Then DrawingExtentsPlan()
            DrawDXFBackPlan()
        ElseIf XMLBackOn Then
            If xMaxP = 0 Or yMaxP = 0 Then DrawingExtentsPlan()
            DrawXMLBackPlan()
        End If
        ' Fewer than two sections leave only the backdrops, since no reach can be drawn from one
        ' section.
        If TotSec < 2 Then Exit Sub

        PlotPlan()
    End Sub

End Class
