' Handles two inlet-view buttons that act on the currently selected line, LineNo. One button
' recomputes the network. The other lowers that line's chosen inverts and rim by a keyboard-scaled
' step, pushes the new rim to the lines that drain into it, and can step the conduit down one size
' for its shape. Both return at once when LastLineNo is zero. After a change, the decrease handler
' either recomputes through the same Cap = 1 and GoCompute path as the compute button, or only
' refreshes the input grid and profile drawing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Inlet"

    Private Sub ButICompute_Click(sender As Object, e As RoutedEventArgs) Handles ButICompute.Click

        ' With no lines in the network there is nothing to compute, so revert is also turned off.
        If LastLineNo = 0 Then
            ButIRevert.IsEnabled = False
            Return
        End If
        ' Cap = 1 and the first capacity radio button are set together so the chosen mode matches
        ' what GoCompute runs with.
        Cap = 1
        ' IsChecked is a Nullable(Of Boolean), so the value is wrapped rather than assigned as a
        ' plain Boolean.
        CAP1Rad.IsChecked = New Boolean?(True)
        GoCompute()

    End Sub

    Private Sub ButIDecrease_Click(sender As Object, e As RoutedEventArgs) Handles ButIDecrease.Click
        Dim Increment As Single

        If LastLineNo = 0 Then
            ButIRevert.IsEnabled = False
            Return
        End If
        ' Any edit makes earlier results stale; this flag is cleared before the geometry is
        ' touched.
        ResultsAreCurrent = False
        Increment = IIncr
        ' Shift is tested first, so with Shift and Ctrl both held the step is ten times IIncr, not
        ' a hundred.
        If My.Computer.Keyboard.ShiftKeyDown Then
            Increment = IIncr * 10.0F
        ElseIf My.Computer.Keyboard.CtrlKeyDown Then
            Increment = IIncr * 100.0F
        End If

        ' The invert toggles are tested separately, so both ends can drop together and the slope
        ' stays unchanged when they move by the same step.
        If ButIInvDn.IsChecked = True Then
            InvD(LineNo) -= Increment
        End If
        If ButIInvUp.IsChecked = True Then
            InvU(LineNo) -= Increment
        End If

        ' For type 3 lines with the surface off, the ground and end elevations follow the inverts
        ' at one rise above them. The new end elevation is then copied as the downstream ground of
        ' every non-type-3 line whose DnsLn points here.
        If LType(LineNo) = 3 Then
            If Not SurfaceON Then
                GroundElevationDown(LineNo) = InvD(LineNo) + PRise(LineNo)
                EndElevations(LineNo) = InvU(LineNo) + PRise(LineNo)
                ' Only indexes from LineNo onward are scanned, so a connecting line stored at a
                ' lower index is not updated here.
                For ConnectingScanIndex = LineNo To LastLineNo
                    If DnsLn(ConnectingScanIndex) = LineNo And LType(ConnectingScanIndex) <> 3 Then GroundElevationDown(ConnectingScanIndex) = EndElevations(LineNo)
                Next ConnectingScanIndex
            End If
        End If
        ' Slope is rise over run from the current inverts; it is computed before any resizing. A
        ' later crown match shifts both inverts equally, so the slope stays valid.
        SLInv(LineNo) = (InvU(LineNo) - InvD(LineNo)) / ReachLengths(LineNo)
        ' Lowering the rim differs by type: a type 3 line also loses rise and downstream ground,
        ' other types only lose the end elevation.
        If ButIRim.IsChecked = True Then
            If LType(LineNo) = 3 Then
                PRise(LineNo) -= Increment
                EndElevations(LineNo) -= Increment
                GroundElevationDown(LineNo) -= Increment
                For ConnectingScanIndex = LineNo To LastLineNo
                    If DnsLn(ConnectingScanIndex) = LineNo And LType(ConnectingScanIndex) <> 3 Then GroundElevationDown(ConnectingScanIndex) = EndElevations(LineNo)
                Next ConnectingScanIndex
            Else
                EndElevations(LineNo) -= Increment
                ' The scan starts after LineNo because a non-type-3 line must not overwrite its
                ' own downstream ground with its own end elevation.
                For ConnectingScanIndex = LineNo + 1 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = LineNo And LType(ConnectingScanIndex) <> 3 Then GroundElevationDown(ConnectingScanIndex) = EndElevations(LineNo)
                Next ConnectingScanIndex
            End If
        End If

        ' The size step runs only when the toggle is both checked and enabled; the disabled state
        ' overrides a leftover checked state.
        If ButISize.IsChecked = True And ButISize.IsEnabled Then
            Select Case GoMetric
                Case True
                    Dim NewRise As Single
                    ' The rise is scaled by InchesPerFt into the small units the size tables use,
                    ' and scaled back afterwards.
                    NewRise = PRise(LineNo) * InchesPerFt
                    Select Case LType(LineNo)
                        ' Round shapes floor to the step for their range, then drop one more step.
                        ' Example: 900 gives Int(900/75) = 12, and 12*75 - 75 = 825, or 750 when
                        ' Omit33 is set. A value below 225 is left as is until the MnPS clamp.
                        Case 0, 1
                            If NewRise >= 2700 Then
                                NewRise = Int(NewRise / 300)
                                NewRise = NewRise * 300 - 300
                            ElseIf NewRise >= 1050 Then
                                NewRise = Int(NewRise / 150)
                                NewRise = NewRise * 150 - 150
                            ElseIf NewRise >= 225 Then
                                NewRise = Int(NewRise / 75)
                                NewRise = NewRise * 75 - 75
                            End If
                            If NewRise = 525 And Omit21 Then NewRise = 450
                            If NewRise = 675 And Omit27 Then NewRise = 600
                            If NewRise = 825 And Omit33 Then NewRise = 750
                            ' The MnPS floor is applied in the same small units, so repeated
                            ' presses stop at the minimum size.
                            If NewRise < MnPS Then NewRise = MnPS
                        ' Arch shapes take the table entry one below the first threshold that is
                        ' not under the current rise, and set the span from the paired width. The
                        ' smallest entry maps to itself, and any rise above the top threshold
                        ' becomes the top entry.
                        Case 2
                            Dim ArchWidth As Integer
                            Select Case NewRise
                                Case Is <= 490
                                    NewRise = 365 : ArchWidth = 575
                                Case Is <= 550
                                    NewRise = 490 : ArchWidth = 770
                                Case Is <= 610
                                    NewRise = 550 : ArchWidth = 865
                                Case Is <= 670
                                    NewRise = 610 : ArchWidth = 960
                                Case Is <= 730
                                    NewRise = 670 : ArchWidth = 1055
                                Case Is <= 795
                                    NewRise = 730 : ArchWidth = 1150
                                Case Is <= 855
                                    NewRise = 795 : ArchWidth = 1250
                                Case Is <= 975
                                    NewRise = 855 : ArchWidth = 1345
                                Case Is <= 1095
                                    NewRise = 975 : ArchWidth = 1535
                                Case Is <= 1220
                                    NewRise = 1095 : ArchWidth = 1730
                                Case Is <= 1340
                                    NewRise = 1220 : ArchWidth = 1920
                                Case Is <= 1465
                                    NewRise = 1340 : ArchWidth = 2110
                                Case Is <= 1585
                                    NewRise = 1465 : ArchWidth = 2305
                                Case Is <= 1705
                                    NewRise = 1585 : ArchWidth = 2495
                                Case Is <= 1830
                                    NewRise = 1705 : ArchWidth = 2690
                                Case Is <= 1950
                                    NewRise = 1830 : ArchWidth = 2880
                                Case Is <= 2075
                                    NewRise = 1950 : ArchWidth = 3070
                                Case Is <= 2195
                                    NewRise = 2075 : ArchWidth = 3265
                                Case Is <= 2315
                                    NewRise = 2195 : ArchWidth = 3455
                                Case Else
                                    NewRise = 2315 : ArchWidth = 3648
                            End Select
                            PSpan(LineNo) = ArchWidth / InchesPerFt
                        ' Type 4 uses its own rise/width table with the same one-step-down lookup.
                        ' Some widths are smaller than the width of the next lower rise, so the
                        ' span does not always fall as the rise falls.
                        Case 4
                            Dim Width As Integer
                            Select Case NewRise
                                Case Is <= 380
                                    NewRise = 330 : Width = 430
                                Case Is <= 460
                                    NewRise = 380 : Width = 530
                                Case Is <= 510
                                    NewRise = 460 : Width = 610
                                Case Is <= 610
                                    NewRise = 510 : Width = 710
                                Case Is <= 740
                                    NewRise = 610 : Width = 890
                                Case Is <= 840
                                    NewRise = 740 : Width = 1070
                                Case Is <= 970
                                    NewRise = 840 : Width = 1240
                                Case Is <= 1090
                                    NewRise = 970 : Width = 1450
                                Case Is <= 1170
                                    NewRise = 1090 : Width = 1630
                                Case Is <= 1190
                                    NewRise = 1170 : Width = 1520
                                Case Is <= 1300
                                    NewRise = 1190 : Width = 1800
                                Case Is <= 1320
                                    NewRise = 1300 : Width = 1680
                                Case Is <= 1400
                                    NewRise = 1320 : Width = 1960
                                Case Is <= 1450
                                    NewRise = 1400 : Width = 1850
                                Case Is <= 1500
                                    NewRise = 1450 : Width = 2110
                                Case Is <= 1600
                                    NewRise = 1500 : Width = 2060
                                Case Is <= 1700
                                    NewRise = 1600 : Width = 2210
                                Case Is <= 1800
                                    NewRise = 1700 : Width = 2410
                                Case Is <= 1910
                                    NewRise = 1800 : Width = 2620
                                Case Is <= 2010
                                    NewRise = 1910 : Width = 2840
                                Case Is <= 2110
                                    NewRise = 2010 : Width = 2970
                                Case Is <= 2210
                                    NewRise = 2110 : Width = 3250
                                Case Is <= 2310
                                    NewRise = 2210 : Width = 3480
                                Case Else
                                    NewRise = 2310 : Width = 3610
                            End Select
                            PSpan(LineNo) = Width / InchesPerFt
                    End Select
                    ' For any type without a table branch, NewRise is still the converted rise, so
                    ' this round trip leaves PRise in effect unchanged.
                    NewRise = NewRise / InchesPerFt
                    ' Casting to ToggleButton exposes the nullable IsChecked; comparing it to True
                    ' fails for both False and Nothing.
                    If CType(MatchCrownsRad, ToggleButton).IsChecked = True Then
                        ' Each invert is raised by the old rise minus the new rise, which keeps
                        ' the crown (invert plus rise) fixed. With a rise of 3.0 cut to 2.75, both
                        ' inverts go up 0.25. This must run before PRise is overwritten.
                        InvD(LineNo) = InvD(LineNo) + PRise(LineNo) - NewRise
                        InvU(LineNo) = InvU(LineNo) + PRise(LineNo) - NewRise
                    End If
                    PRise(LineNo) = NewRise
                    ' Type 0 keeps its span equal to its rise, so the span follows the new rise.
                    If LType(LineNo) = 0 Then PSpan(LineNo) = PRise(LineNo)
                Case Else
                    Dim NewRise As Single
                    ' The non-metric branch repeats the metric steps with smaller unit values.
                    ' Example: 36 is in the 15 to 41 range, so Int(36/3)*3 - 3 = 33, which becomes
                    ' 30 if Omit33 is set. A non-multiple such as 37 also lands on 33, because the
                    ' floor to 36 comes before the extra step is removed.
                    NewRise = PRise(LineNo) * InchesPerFt
                    Select Case LType(LineNo)
                        Case 0, 1
                            If NewRise >= 42 Then
                                NewRise = Int(NewRise / 6)
                                NewRise = NewRise * 6 - 6
                            ElseIf NewRise >= 15 Then
                                NewRise = Int(NewRise / 3)
                                NewRise = NewRise * 3 - 3
                            Else
                                ' Below 15 the step is 2: 10 becomes Int(5)*2 - 2 = 8, and values
                                ' below MnPS are then lifted back to it.
                                NewRise = Int(NewRise / 2)
                                NewRise = NewRise * 2 - 2
                            End If
                            If NewRise = 21 And Omit21 Then NewRise = 18
                            If NewRise = 27 And Omit27 Then NewRise = 24
                            If NewRise = 33 And Omit33 Then NewRise = 30
                            If NewRise < MnPS Then NewRise = MnPS
                        Case 2
                            Dim ArchWidth As Integer
                            ' Example: a rise of 24 meets the <= 24 case first, so it becomes 19
                            ' with a width of 30. Anything above 97 falls to 97 with a width of
                            ' 151.
                            Select Case NewRise
                                Case Is <= 14
                                    NewRise = 12 : ArchWidth = 18
                                Case Is <= 19
                                    NewRise = 14 : ArchWidth = 23
                                Case Is <= 24
                                    NewRise = 19 : ArchWidth = 30
                                Case Is <= 29
                                    NewRise = 24 : ArchWidth = 38
                                Case Is <= 34
                                    NewRise = 29 : ArchWidth = 45
                                Case Is <= 38
                                    NewRise = 34 : ArchWidth = 53
                                Case Is <= 43
                                    NewRise = 38 : ArchWidth = 60
                                Case Is <= 48
                                    NewRise = 43 : ArchWidth = 68
                                Case Is <= 53
                                    NewRise = 48 : ArchWidth = 76
                                Case Is <= 58
                                    NewRise = 53 : ArchWidth = 83
                                Case Is <= 63
                                    NewRise = 58 : ArchWidth = 91
                                Case Is <= 68
                                    NewRise = 63 : ArchWidth = 98
                                Case Is <= 72
                                    NewRise = 68 : ArchWidth = 106
                                Case Is <= 77
                                    NewRise = 72 : ArchWidth = 113
                                Case Is <= 82
                                    NewRise = 77 : ArchWidth = 121
                                Case Is <= 87
                                    NewRise = 82 : ArchWidth = 128
                                Case Is <= 92
                                    NewRise = 87 : ArchWidth = 136
                                Case Is <= 97
                                    NewRise = 92 : ArchWidth = 143
                                Case Else
                                    NewRise = 97 : ArchWidth = 151
                            End Select
                            PSpan(LineNo) = ArchWidth / InchesPerFt
                        Case 4
                            Dim Width As Integer
                            ' Thresholds are checked in ascending order, so a rise of 16 matches
                            ' <= 16 and becomes 15 with a width of 21, narrower than the 22 paired
                            ' with 13.
                            Select Case NewRise
                                Case Is <= 13
                                    NewRise = 11 : Width = 18
                                Case Is <= 15
                                    NewRise = 13 : Width = 22
                                Case Is <= 16
                                    NewRise = 15 : Width = 21
                                Case Is <= 18
                                    NewRise = 16 : Width = 25
                                Case Is <= 20
                                    NewRise = 18 : Width = 29
                                Case Is <= 22
                                    NewRise = 20 : Width = 28
                                Case Is <= 24
                                    NewRise = 22 : Width = 36
                                Case Is <= 27
                                    NewRise = 24 : Width = 35
                                Case Is <= 29
                                    NewRise = 27 : Width = 43
                                Case Is <= 30
                                    NewRise = 29 : Width = 42
                                Case Is <= 33
                                    NewRise = 30 : Width = 50
                                Case Is <= 36
                                    NewRise = 33 : Width = 49
                                Case Is <= 38
                                    NewRise = 36 : Width = 58
                                Case Is <= 40
                                    NewRise = 38 : Width = 57
                                Case Is <= 43
                                    NewRise = 40 : Width = 65
                                Case Is <= 44
                                    NewRise = 43 : Width = 64
                                Case Is <= 46
                                    NewRise = 44 : Width = 72
                                Case Is <= 47
                                    NewRise = 46 : Width = 60
                                Case Is <= 51
                                    NewRise = 47 : Width = 71
                                Case Is <= 52
                                    NewRise = 51 : Width = 66
                                Case Is <= 55
                                    NewRise = 52 : Width = 77
                                Case Is <= 57
                                    NewRise = 55 : Width = 73
                                Case Is <= 59
                                    NewRise = 57 : Width = 76
                                Case Is <= 61
                                    NewRise = 59 : Width = 81
                                Case Is <= 63
                                    NewRise = 61 : Width = 84
                                Case Is <= 65
                                    NewRise = 63 : Width = 87
                                Case Is <= 67
                                    NewRise = 65 : Width = 92
                                Case Is <= 69
                                    NewRise = 67 : Width = 95
                                Case Is <= 71
                                    NewRise = 69 : Width = 98
                                Case Is <= 73
                                    NewRise = 71 : Width = 103
                                Case Is <= 75
                                    NewRise = 73 : Width = 106
                                Case Is <= 77
                                    NewRise = 75 : Width = 112
                                Case Is <= 79
                                    NewRise = 77 : Width = 114
                                Case Is <= 81
                                    NewRise = 79 : Width = 117
                                Case Is <= 83
                                    NewRise = 81 : Width = 123
                                Case Is <= 85
                                    NewRise = 83 : Width = 128
                                Case Is <= 87
                                    NewRise = 85 : Width = 131
                                Case Is <= 91
                                    NewRise = 87 : Width = 137
                                Case Else
                                    NewRise = 91 : Width = 142
                            End Select
                            PSpan(LineNo) = Width / InchesPerFt
                    End Select
                    NewRise = NewRise / InchesPerFt
                    ' The crown is matched here as in the metric branch, again using the old PRise
                    ' before it is replaced.
                    If CType(MatchCrownsRad, ToggleButton).IsChecked = True Then
                        InvD(LineNo) = InvD(LineNo) + PRise(LineNo) - NewRise
                        InvU(LineNo) = InvU(LineNo) + PRise(LineNo) - NewRise
                    End If
                    PRise(LineNo) = NewRise
                    If LType(LineNo) = 0 Then PSpan(LineNo) = PRise(LineNo)
            End Select
        End If

        ' Revert is enabled only after a change has been applied, never on the early return.
        ButIRevert.IsEnabled = True
        ' Auto-run repeats the compute button's setup and calculation. Without it, only the input
        ' grid and the profile drawing are refreshed, and results stay marked as not current.
        If CheckIAutoRun.IsChecked = True Then
            Cap = 1
            CAP1Rad.IsChecked = New Boolean?(True)
            GoCompute()
        Else
            UpdateLinesInputGrid()  'keep table updated when changes are made in the drawing
            DrawProfile()
        End If
    End Sub

#End Region ' Inlet EVENTS
End Class
