' Steps the selected line (LineNo) up or down through the window's shared per-line arrays, and
' resets it to a circular pipe on request. ButIIncrease_Click moves the downstream invert,
' upstream invert, rim/end elevation or pipe size by one step. It then copies any changed end
' elevation to the lines whose DnsLn entry equals this line. Finally it either runs GoCompute or
' only refreshes the grid and profile. The Checked handlers keep the size toggle apart from the
' three elevation toggles, and ButIRedesign_Click opens a context menu; MenuIRedesign1 and
' MenuIRedesign2 convert the line to type 0 and recompute, the second also clearing the upstream
' invert and running FlowCalc and DesignPipes first.
Imports System.Windows
Imports System.Windows.Input


Partial Public Class MainWindow
    Inherits Window

    Private Sub ButIIncrease_Click(sender As Object, e As RoutedEventArgs) Handles ButIIncrease.Click

        ' A LastLineNo of zero means there are no lines to adjust, so nothing changes and Revert
        ' is turned off because there is nothing to undo.
        If LastLineNo = 0 Then
            ButIRevert.IsEnabled = False
            Exit Sub
        End If

        ResultsAreCurrent = False

        ' Shift is tested before Ctrl, so holding both gives ten times the step, not a hundred.
        ' With IIncr at 0.01, Shift gives 0.1 and Ctrl gives 1.0.
        Dim Increment As Single = IIncr
        If My.Computer.Keyboard.ShiftKeyDown Then
            Increment = IIncr * 10
        ElseIf My.Computer.Keyboard.CtrlKeyDown Then
            Increment = IIncr * 100
        End If

        ' Both invert toggles can be on at once; then both ends move by the same amount and the
        ' slope stays the same.
        If ButIInvDn.IsChecked = True Then InvD(LineNo) += Increment
        If ButIInvUp.IsChecked = True Then InvU(LineNo) += Increment
        If LType(LineNo) = 3 Then 'PipeArch
            ' For type 3 with no surface, the ground elevation and end elevation are rebuilt as
            ' invert plus rise, so they follow the invert that just moved.
            If SurfaceON = False Then
                GroundElevationDown(LineNo) = InvD(LineNo) + PRise(LineNo)
                EndElevations(LineNo) = InvU(LineNo) + PRise(LineNo)
                ' Only lines numbered from LineNo upward are scanned for a DnsLn equal to this
                ' line. Type 3 lines are skipped because their ground elevation comes from their
                ' own invert and rise.
                For ConnectingScanIndex = LineNo To LastLineNo
                    If DnsLn(ConnectingScanIndex) = LineNo And Not LType(ConnectingScanIndex) = 3 Then GroundElevationDown(ConnectingScanIndex) = EndElevations(LineNo)
                Next
            End If
        End If
        ' The slope is recalculated from the new inverts. For example, InvU 101.0, InvD 100.0 and
        ' ReachLengths 200 give 0.005. The later crown match shifts both inverts equally, so it
        ' does not change this slope.
        SLInv(LineNo) = (InvU(LineNo) - InvD(LineNo)) / ReachLengths(LineNo)

        If ButIRim.IsChecked = True Then
            ' A type 3 rim step also raises the rise, because its top elevation is kept as invert
            ' plus rise. The rise, end elevation and ground elevation therefore move together.
            If LType(LineNo) = 3 Then
                PRise(LineNo) += Increment
                EndElevations(LineNo) += Increment
                GroundElevationDown(LineNo) += Increment
                For ConnectingScanIndex = LineNo To LastLineNo
                    If DnsLn(ConnectingScanIndex) = LineNo And Not LType(ConnectingScanIndex) = 3 Then GroundElevationDown(ConnectingScanIndex) = EndElevations(LineNo)
                Next
            Else
                EndElevations(LineNo) += Increment
                ' This scan starts at LineNo + 1, so only other lines draining here receive the
                ' new end elevation.
                For ConnectingScanIndex = LineNo + 1 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = LineNo And Not LType(ConnectingScanIndex) = 3 Then GroundElevationDown(ConnectingScanIndex) = EndElevations(LineNo)
                Next
            End If
        End If

        ' Sizing runs only when the toggle is both checked and enabled. The Checked handlers below
        ' keep it exclusive of the invert and rim toggles.
        If ButISize.IsChecked = True And ButISize.IsEnabled Then
            Dim Prev As Single
            If GoMetric Then
                ' The rise is converted to the table units through InchesPerFt. Each branch below
                ' then picks the next size strictly above it, so a rise already on a standard size
                ' still moves up one step.
                Prev = PRise(LineNo) * InchesPerFt
                Select Case LType(LineNo)
                    Case 0, 1
                        ' Round down to the step, then add one step. 2450 gives 8*300+300 = 2700,
                        ' 1000 gives 6*150+150 = 1050, and 600 gives 8*75+75 = 675. Values below
                        ' 75 are left as they are.
                        If Prev >= 2400 Then
                            Prev = Int(Prev / 300) : Prev *= 300 : Prev += 300
                        ElseIf Prev >= 900 Then
                            Prev = Int(Prev / 150) : Prev *= 150 : Prev += 150
                        ElseIf Prev >= 75 Then
                            Prev = Int(Prev / 75) : Prev *= 75 : Prev += 75
                        End If
                        ' The omitted sizes are checked after stepping. With Omit21 set, 450 steps
                        ' to 525 and then on to 600.
                        If Prev = 525 And Omit21 Then Prev = 600
                        If Prev = 675 And Omit27 Then Prev = 750
                        If Prev = 825 And Omit33 Then Prev = 900
                        ' MxPS is compared in the same table units as Prev, so it caps the stepped
                        ' size.
                        If Prev > MxPS Then Prev = MxPS

                    Case 2
                        Dim PrevArchSpan As Integer
                        ' Each row maps the current rise to the next listed rise and its paired
                        ' span. Anything above 2315 stays at the largest pair, 2440 by 3840.
                        Select Case Prev
                            Case Is <= 365
                                Prev = 490 : PrevArchSpan = 770
                            Case Is <= 490
                                Prev = 550 : PrevArchSpan = 865
                            Case Is <= 550
                                Prev = 610 : PrevArchSpan = 960
                            Case Is <= 610
                                Prev = 670 : PrevArchSpan = 1055
                            Case Is <= 670
                                Prev = 730 : PrevArchSpan = 1150
                            Case Is <= 730
                                Prev = 795 : PrevArchSpan = 1250
                            Case Is <= 795
                                Prev = 855 : PrevArchSpan = 1345
                            Case Is <= 855
                                Prev = 975 : PrevArchSpan = 1535
                            Case Is <= 975
                                Prev = 1095 : PrevArchSpan = 1730
                            Case Is <= 1095
                                Prev = 1220 : PrevArchSpan = 1920
                            Case Is <= 1220
                                Prev = 1340 : PrevArchSpan = 2110
                            Case Is <= 1340
                                Prev = 1465 : PrevArchSpan = 2305
                            Case Is <= 1465
                                Prev = 1585 : PrevArchSpan = 2495
                            Case Is <= 1585
                                Prev = 1705 : PrevArchSpan = 2690
                            Case Is <= 1705
                                Prev = 1830 : PrevArchSpan = 2880
                            Case Is <= 1830
                                Prev = 1950 : PrevArchSpan = 3070
                            Case Is <= 1950
                                Prev = 2075 : PrevArchSpan = 3265
                            Case Is <= 2075
                                Prev = 2195 : PrevArchSpan = 3455
                            Case Is <= 2195
                                Prev = 2315 : PrevArchSpan = 3648
                            Case Is <= 2315
                                Prev = 2440 : PrevArchSpan = 3840
                            Case Else
                                Prev = 2440 : PrevArchSpan = 3840
                        End Select
                        ' The span from the table is converted back to line units with the same
                        ' InchesPerFt factor as the rise.
                        PSpan(LineNo) = PrevArchSpan / InchesPerFt

                    Case 4
                        Dim PrevElSpan As Integer
                        ' Rises below 330 jump to the smallest pair, 330 by 430. The next row
                        ' catches exactly 330. Anything above 2110 becomes 2310 by 3610.
                        Select Case Prev
                            Case Is < 330
                                Prev = 330 : PrevElSpan = 430
                            Case Is <= 330
                                Prev = 380 : PrevElSpan = 530
                            Case Is <= 380
                                Prev = 460 : PrevElSpan = 610
                            Case Is <= 460
                                Prev = 510 : PrevElSpan = 710
                            Case Is <= 510
                                Prev = 610 : PrevElSpan = 890
                            Case Is <= 610
                                Prev = 740 : PrevElSpan = 1070
                            Case Is <= 740
                                Prev = 840 : PrevElSpan = 1240
                            Case Is <= 840
                                Prev = 970 : PrevElSpan = 1450
                            Case Is <= 970
                                Prev = 1090 : PrevElSpan = 1630
                            Case Is <= 1090
                                Prev = 1170 : PrevElSpan = 1520
                            Case Is <= 1170
                                Prev = 1190 : PrevElSpan = 1800
                            Case Is <= 1190
                                Prev = 1300 : PrevElSpan = 1680
                            Case Is <= 1300
                                Prev = 1320 : PrevElSpan = 1960
                            Case Is <= 1320
                                Prev = 1400 : PrevElSpan = 1850
                            Case Is <= 1400
                                Prev = 1450 : PrevElSpan = 2110
                            Case Is <= 1450
                                Prev = 1500 : PrevElSpan = 2060
                            Case Is <= 1500
                                Prev = 1600 : PrevElSpan = 2210
                            Case Is <= 1600
                                Prev = 1700 : PrevElSpan = 2410
                            Case Is <= 1700
                                Prev = 1800 : PrevElSpan = 2620
                            Case Is <= 1800
                                Prev = 1910 : PrevElSpan = 2840
                            Case Is <= 1910
                                Prev = 2010 : PrevElSpan = 2970
                            Case Is <= 2010
                                Prev = 2110 : PrevElSpan = 3250
                            Case Is <= 2110
                                Prev = 2210 : PrevElSpan = 3480
                            Case Else
                                Prev = 2310 : PrevElSpan = 3610
                        End Select
                        PSpan(LineNo) = PrevElSpan / InchesPerFt
                End Select
                ' For line types not handled above, such as 3, Prev is still the old rise in table
                ' units, so this conversion gives back the original rise.
                Prev /= InchesPerFt
                ' The crown (invert plus rise) is held in place by lowering both inverts by the
                ' growth in rise. For example, a rise going from 1.5 to 1.75 moves InvD from 100.0
                ' to 99.75, leaving the crown at 101.5.
                If MatchCrownsRad.IsChecked = True Then InvD(LineNo) = InvD(LineNo) + PRise(LineNo) - Prev : InvU(LineNo) = InvU(LineNo) + PRise(LineNo) - Prev
                PRise(LineNo) = Prev
                ' For type 0 the span is kept equal to the rise.
                If LType(LineNo) = 0 Then PSpan(LineNo) = PRise(LineNo)
            Else
                Prev = PRise(LineNo) * InchesPerFt
                Select Case LType(LineNo)
                    Case 0, 1
                        ' Imperial stepping follows the same rule. 36 and 40 both step to 42, 18
                        ' steps to 21, and 10 and 11 both step to 12.
                        If Prev >= 36 Then
                            Prev = Int(Prev / 6) : Prev *= 6 : Prev += 6
                        ElseIf Prev >= 12 Then
                            Prev = Int(Prev / 3) : Prev *= 3 : Prev += 3
                        Else
                            Prev = Int(Prev / 2) : Prev *= 2 : Prev += 2
                        End If
                        ' These are the same omitted-size skips as the metric branch, tested after
                        ' the step: 21 becomes 24, 27 becomes 30 and 33 becomes 36.
                        If Prev = 21 And Omit21 Then Prev = 24
                        If Prev = 27 And Omit27 Then Prev = 30
                        If Prev = 33 And Omit33 Then Prev = 36
                        If Prev > MxPS Then Prev = MxPS
                    Case 2
                        Dim PrevArchSpan As Integer
                        ' Each row maps the current rise to the next listed rise and span.
                        ' Anything above 92 stays at the largest pair, 97 by 151.
                        Select Case Prev
                            Case Is <= 12
                                Prev = 14 : PrevArchSpan = 23
                            Case Is <= 14
                                Prev = 19 : PrevArchSpan = 30
                            Case Is <= 19
                                Prev = 24 : PrevArchSpan = 38
                            Case Is <= 24
                                Prev = 29 : PrevArchSpan = 45
                            Case Is <= 29
                                Prev = 34 : PrevArchSpan = 53
                            Case Is <= 34
                                Prev = 38 : PrevArchSpan = 60
                            Case Is <= 38
                                Prev = 43 : PrevArchSpan = 68
                            Case Is <= 43
                                Prev = 48 : PrevArchSpan = 76
                            Case Is <= 48
                                Prev = 53 : PrevArchSpan = 83
                            Case Is <= 53
                                Prev = 58 : PrevArchSpan = 91
                            Case Is <= 58
                                Prev = 63 : PrevArchSpan = 98
                            Case Is <= 63
                                Prev = 68 : PrevArchSpan = 106
                            Case Is <= 68
                                Prev = 72 : PrevArchSpan = 113
                            Case Is <= 72
                                Prev = 77 : PrevArchSpan = 121
                            Case Is <= 77
                                Prev = 82 : PrevArchSpan = 128
                            Case Is <= 82
                                Prev = 87 : PrevArchSpan = 136
                            Case Is <= 87
                                Prev = 92 : PrevArchSpan = 143
                            Case Is <= 92
                                Prev = 97 : PrevArchSpan = 151
                            Case Else
                                Prev = 97 : PrevArchSpan = 151
                        End Select
                        PSpan(LineNo) = PrevArchSpan / InchesPerFt
                    Case 4
                        Dim PrevElSpan As Integer
                        ' Rises below 11 go to 11 by 18, and exactly 11 goes to 13 by 22. Anything
                        ' above 85 becomes 91 by 142.
                        Select Case Prev
                            Case Is < 11
                                Prev = 11 : PrevElSpan = 18
                            Case Is <= 11
                                Prev = 13 : PrevElSpan = 22
                            Case Is <= 13
                                Prev = 15 : PrevElSpan = 21
                            Case Is <= 15
                                Prev = 16 : PrevElSpan = 25
                            Case Is <= 16
                                Prev = 18 : PrevElSpan = 29
                            Case Is <= 18
                                Prev = 20 : PrevElSpan = 28
                            Case Is <= 20
                                Prev = 22 : PrevElSpan = 36
                            Case Is <= 22
                                Prev = 24 : PrevElSpan = 35
                            Case Is <= 24
                                Prev = 27 : PrevElSpan = 43
                            Case Is <= 27
                                Prev = 29 : PrevElSpan = 42
                            Case Is <= 29
                                Prev = 30 : PrevElSpan = 50
                            Case Is <= 30
                                Prev = 33 : PrevElSpan = 49
                            Case Is <= 33
                                Prev = 36 : PrevElSpan = 58
                            Case Is <= 36
                                Prev = 38 : PrevElSpan = 57
                            Case Is <= 38
                                Prev = 40 : PrevElSpan = 65
                            Case Is <= 40
                                Prev = 43 : PrevElSpan = 64
                            Case Is <= 43
                                Prev = 44 : PrevElSpan = 72
                            Case Is <= 44
                                Prev = 46 : PrevElSpan = 60
                            Case Is <= 46
                                Prev = 47 : PrevElSpan = 71
                            Case Is <= 47
                                Prev = 51 : PrevElSpan = 66
                            Case Is <= 51
                                Prev = 52 : PrevElSpan = 77
                            Case Is <= 52
                                Prev = 55 : PrevElSpan = 73
                            Case Is <= 55
                                Prev = 57 : PrevElSpan = 76
                            Case Is <= 57
                                Prev = 59 : PrevElSpan = 81
                            Case Is <= 59
                                Prev = 61 : PrevElSpan = 84
                            Case Is <= 61
                                Prev = 63 : PrevElSpan = 87
                            Case Is <= 63
                                Prev = 65 : PrevElSpan = 92
                            Case Is <= 65
                                Prev = 67 : PrevElSpan = 95
                            Case Is <= 67
                                Prev = 69 : PrevElSpan = 98
                            Case Is <= 69
                                Prev = 71 : PrevElSpan = 103
                            Case Is <= 71
                                Prev = 73 : PrevElSpan = 106
                            Case Is <= 73
                                Prev = 75 : PrevElSpan = 112
                            Case Is <= 75
                                Prev = 77 : PrevElSpan = 114
                            Case Is <= 77
                                Prev = 79 : PrevElSpan = 117
                            Case Is <= 79
                                Prev = 81 : PrevElSpan = 123
                            Case Is <= 81
                                Prev = 83 : PrevElSpan = 128
                            Case Is <= 83
                                Prev = 85 : PrevElSpan = 131
                            Case Is <= 85
                                Prev = 87 : PrevElSpan = 137
                            Case Else
                                Prev = 91 : PrevElSpan = 142
                        End Select
                        PSpan(LineNo) = PrevElSpan / InchesPerFt
                End Select
                Prev /= InchesPerFt
                ' Same crown match as the metric branch: both inverts drop by the increase in
                ' rise.
                If MatchCrownsRad.IsChecked = True Then InvD(LineNo) = InvD(LineNo) + PRise(LineNo) - Prev : InvU(LineNo) = InvU(LineNo) + PRise(LineNo) - Prev
                PRise(LineNo) = Prev
                If LType(LineNo) = 0 Then PSpan(LineNo) = PRise(LineNo)
            End If
        End If

        ' Revert is enabled only after a change has been applied.
        ButIRevert.IsEnabled = True

        ' With auto-run on, Cap is forced to 1 and its radio button is synced before GoCompute.
        ' Otherwise only the grid and profile are redrawn, and results stay marked as not current.
        If CheckIAutoRun.IsChecked = True Then
            Cap = 1
            CAP1Rad.IsChecked = True
            GoCompute()
        Else
            ResultsAreCurrent = False
            UpdateLinesInputGrid()
            DrawProfile()
        End If

    End Sub

    Private Sub ButIRedesign_Click(sender As Object, e As RoutedEventArgs) Handles ButIRedesign.Click
        ' With no lines, the redesign menu is not shown. Otherwise its context menu is enabled and
        ' opened at the button.
        If LastLineNo = 0 Then
            ButIRevert.IsEnabled = False
            Exit Sub
        Else
            ButIRedesign.ContextMenu.IsEnabled = True
            ButIRedesign.ContextMenu.IsOpen = True
        End If
    End Sub

    ''' <summary>
    ''' Sizing and elevation steps are exclusive, so checking Size clears all three elevation
    ''' toggles.
    ''' </summary>
    Private Sub ButISize_Checked(sender As Object, e As RoutedEventArgs) Handles ButISize.Checked
        ButIInvDn.IsChecked = False
        ButIInvUp.IsChecked = False
        ButIRim.IsChecked = False
    End Sub

    ''' <summary>
    ''' This clears only the Size toggle. The invert and rim toggles can stay on together, and one
    ''' click moves all of them.
    ''' </summary>
    Private Sub ButIInvDn_Checked(sender As Object, e As RoutedEventArgs) Handles ButIInvDn.Checked
        ButISize.IsChecked = False
    End Sub

    Private Sub ButIInvUp_Checked(sender As Object, e As RoutedEventArgs) Handles ButIInvUp.Checked
        ButISize.IsChecked = False
    End Sub

    Private Sub ButIRim_Checked(sender As Object, e As RoutedEventArgs) Handles ButIRim.Checked
        ButISize.IsChecked = False
    End Sub

    Private Sub MenuIRedesign1_Click(sender As Object, e As RoutedEventArgs) Handles MenuIRedesign1.Click

        ' A line that is not type 0 needs confirmation. Cancel leaves it untouched; OK converts it
        ' to type 0 with BaseNodeCount set to 1.
        If LType(LineNo) <> 0 Then
            Msg = "This will size for a Circular Pipe only." & vbCr & vbCr _
            & "Click Ok to continue."
            Dim Resp = MessageBox.Show(Msg, "Redesign Pipe", MessageBoxButton.OKCancel, MessageBoxImage.Information, MessageBoxResult.OK)
            If Resp = MessageBoxResult.Cancel Then Exit Sub
            LType(LineNo) = 0 : BaseNodeCount(LineNo) = 1
        End If

        ButIRevert.IsEnabled = True
        ' Rise and span are zeroed before GoCompute, which the prompt above describes as sizing a
        ' circular pipe.
        PRise(LineNo) = 0 : PSpan(LineNo) = 0
        ' CAP1Rad is checked even when CAP2Chk then changes Cap to 2.
        Cap = 1 : CAP1Rad.IsChecked = True
        If CAP2Chk.IsChecked = True Then Cap = 2
        GoCompute()
        ' Revert is set again after GoCompute, so it is enabled whatever state GoCompute leaves it
        ' in.
        ButIRevert.IsEnabled = True
    End Sub

    Private Sub MenuIRedesign2_Click(sender As Object, e As RoutedEventArgs) Handles MenuIRedesign2.Click

        If LType(LineNo) <> 0 Then
            Msg = "This will size for a Circular Pipe only." & vbCr & vbCr _
            & "Click Ok to continue."
            Dim Resp = MessageBox.Show(Msg, "Redesign Pipe", MessageBoxButton.OKCancel, MessageBoxImage.Information, MessageBoxResult.OK)
            If Resp = MessageBoxResult.Cancel Then Exit Sub
            LType(LineNo) = 0 : BaseNodeCount(LineNo) = 1
        End If

        ButIRevert.IsEnabled = True
        ' Unlike the first redesign option, this one also clears the upstream invert before the
        ' line is designed again.
        PRise(LineNo) = 0 : PSpan(LineNo) = 0 : InvU(LineNo) = 0
        Cap = 1 : CAP1Rad.IsChecked = True
        If CAP2Chk.IsChecked = True Then Cap = 2
        ' FollowGrade is read from its checkbox before FlowCalc and DesignPipes run for this line.
        ' GoCompute then runs last.
        FollowGrade = FollowGrndChk.IsChecked
        Call FlowCalc()
        Call DesignPipes(LineNo)
        GoCompute()
        ButIRevert.IsEnabled = True

    End Sub

End Class
