''' <summary>
''' Builds per-step rainfall arrays for one selected design storm: Pt holds cumulative depth and Pr
''' holds the depth falling in each time step, both indexed by storm slot and step number.
''' BuildStormArrays puts the first active slot into the shared StormIndex and dispatches to a
''' builder by slot number. Every builder reads StormIndex, the step length Dur in minutes and the
''' return-period index RtnPd(HyNo) from shared state rather than from parameters, and reuses the
''' shared SharedIndex and SecondaryIndex counters. The SCS builders scale a dimensionless
''' cumulative curve by a depth from Precip, while SyntheticStorms derives depths from IDF
''' coefficients and arranges them around a central peak. LoadUpStormNames must run before any
''' build, because StmDur and the names that SCSStorms matches come from it.
''' </summary>
Module StormMod

    ''' <summary>
    ''' Builds only one storm per call, the first active slot; StormIndex must be set here before
    ''' any builder runs, since the builders take no parameters.
    ''' </summary>
    Public Sub BuildStormArrays()

        ' Starts at 1 so that, when no slot is active, the 6-hour SCS curve is the one built.
        StormIndex = 1
        For SharedIndex = 1 To NoStorms
            If ActiveStorm(SharedIndex) = True Then
                StormIndex = SharedIndex
                Exit For
            End If
        Next
        Precip(StormIndex, 0) = 1
        ' Slot numbers follow LoadUpStormNames: 1 is the 6-hour curve, 2, 3, 4 and 6 are the
        ' 24-hour types matched by name in SCSStorms, 5 is Type II FL, and 7 to 12 are the
        ' synthetic durations. Slots 13 and above match cases with no body, so Pt and Pr are left
        ' as they were.
        Select Case StormIndex
            Case 1
                SCS6hr()
            Case 2, 3, 4, 6
                SCSStorms()
            Case 5
                Type2FL()
            Case 7, 8, 9, 10, 11, 12
                SyntheticStorms()
            Case 13, 14, 15, 16, 17, 18, 19, 20
            Case 21 To 30
        End Select
    End Sub


    ''' <summary>
    ''' Fills Pt and Pr for the 6-hour curve by linear interpolation in a table that gives the
    ''' cumulative percent of depth at every 2 percent of storm time.
    ''' </summary>
    Public Sub SCS6hr()

        ' Clearing from step 0 makes Pt(StormIndex, 0) = 0, which the first increment Pr(1) =
        ' Pt(1) - Pt(0) relies on, and removes values left from an earlier build of this slot.
        For SharedIndex = 0 To Pts
            Pt(StormIndex, SharedIndex) = 0
            Pr(StormIndex, SharedIndex) = 0
        Next

        Dim Tp As Integer
        ' Step count is storm hours times 60 over Dur, rounded by the Integer assignment. For
        ' example, 6 hours with Dur = 5 gives 72 steps, and Pt must have room for Tp steps in its
        ' second index.
        Tp = (StmDur(StormIndex) * 60 / Dur)
        Dim Ia As Single
        ' Width in percent of each table band; the interpolation divides the rise across a band by
        ' this width.
        Ia = 2
        ' Column of Precip to scale by, chosen by the return-period index of the current
        ' hydrograph.
        SecondaryIndex = RtnPd(HyNo)

        For SharedIndex = 1 To Tp
            Dim pct As Single
            ' Percent of storm time elapsed at the end of this step, from 100 / Tp up to exactly
            ' 100 at the last step.
            pct = (SharedIndex / Tp * 100)
            Dim p1 As Single, p2 As Single, Pa As Integer
            ' Each band gives the cumulative percent p1 at its start Pa and p2 at Pa + 2. Adjacent
            ' ranges share endpoints, and Select Case takes the first match, so an exact boundary
            ' such as 2 falls into the lower band, which yields the same 0.8 that the upper band
            ' would.
            Select Case pct
                Case 0 To 2
                    p1 = 0 : p2 = 0.8 : Pa = 0
                Case 2 To 4
                    p1 = 0.8 : p2 = 1.62 : Pa = 2
                Case 4 To 6
                    p1 = 1.62 : p2 = 2.46 : Pa = 4
                Case 6 To 8
                    p1 = 2.46 : p2 = 3.33 : Pa = 6
                Case 8 To 10
                    p1 = 3.33 : p2 = 4.25 : Pa = 8
                Case 10 To 12
                    p1 = 4.25 : p2 = 5.24 : Pa = 10
                Case 12 To 14
                    p1 = 5.24 : p2 = 6.3 : Pa = 12
                Case 14 To 16
                    p1 = 6.3 : p2 = 7.43 : Pa = 14
                Case 16 To 18
                    p1 = 7.43 : p2 = 8.63 : Pa = 16
                Case 18 To 20
                    p1 = 8.63 : p2 = 9.9 : Pa = 18
                Case 20 To 22
                    p1 = 9.9 : p2 = 11.24 : Pa = 20
                Case 22 To 24
                    p1 = 11.24 : p2 = 12.65 : Pa = 22
                Case 24 To 26
                    p1 = 12.65 : p2 = 14.2 : Pa = 24
                Case 26 To 28
                    p1 = 14.2 : p2 = 15.95 : Pa = 26
                Case 28 To 30
                    p1 = 15.95 : p2 = 18 : Pa = 28
                Case 30 To 32
                    p1 = 18 : p2 = 20.5 : Pa = 30
                Case 32 To 34
                    p1 = 20.5 : p2 = 25.5 : Pa = 32
                Case 34 To 36
                    p1 = 25.5 : p2 = 34.5 : Pa = 34
                Case 36 To 38
                    p1 = 34.5 : p2 = 43.7 : Pa = 36
                Case 38 To 40
                    p1 = 43.7 : p2 = 53 : Pa = 38
                Case 40 To 42
                    p1 = 53 : p2 = 60.3 : Pa = 40
                Case 42 To 44
                    p1 = 60.3 : p2 = 63.3 : Pa = 42
                Case 44 To 46
                    p1 = 63.3 : p2 = 66 : Pa = 44
                Case 46 To 48
                    p1 = 66 : p2 = 68.4 : Pa = 46
                Case 48 To 50
                    p1 = 68.4 : p2 = 70.5 : Pa = 48
                Case 50 To 52
                    p1 = 70.5 : p2 = 72.4 : Pa = 50
                Case 52 To 54
                    p1 = 72.4 : p2 = 74.2 : Pa = 52
                Case 54 To 56
                    p1 = 74.2 : p2 = 75.9 : Pa = 54
                Case 56 To 58
                    p1 = 75.9 : p2 = 77.5 : Pa = 56
                Case 58 To 60
                    p1 = 77.5 : p2 = 79 : Pa = 58
                Case 60 To 62
                    p1 = 79 : p2 = 80.43 : Pa = 60
                Case 62 To 64
                    p1 = 80.43 : p2 = 81.8 : Pa = 62
                Case 64 To 66
                    p1 = 81.8 : p2 = 83.12 : Pa = 64
                Case 66 To 68
                    p1 = 83.12 : p2 = 84.39 : Pa = 66
                Case 68 To 70
                    p1 = 84.39 : p2 = 85.61 : Pa = 68
                Case 70 To 72
                    p1 = 85.61 : p2 = 86.78 : Pa = 70
                Case 72 To 74
                    p1 = 86.78 : p2 = 87.9 : Pa = 72
                Case 74 To 76
                    p1 = 87.9 : p2 = 88.98 : Pa = 74
                Case 76 To 78
                    p1 = 88.98 : p2 = 90.02 : Pa = 76
                Case 78 To 80
                    p1 = 90.02 : p2 = 91.03 : Pa = 78
                Case 80 To 82
                    p1 = 91.03 : p2 = 92.01 : Pa = 80
                Case 82 To 84
                    p1 = 92.01 : p2 = 92.97 : Pa = 82
                Case 84 To 86
                    p1 = 92.97 : p2 = 93.91 : Pa = 84
                Case 86 To 88
                    p1 = 93.91 : p2 = 94.83 : Pa = 86
                Case 88 To 90
                    p1 = 94.83 : p2 = 95.73 : Pa = 88
                Case 90 To 92
                    p1 = 95.73 : p2 = 96.61 : Pa = 90
                Case 92 To 94
                    p1 = 96.61 : p2 = 97.47 : Pa = 92
                Case 94 To 96
                    p1 = 97.47 : p2 = 98.32 : Pa = 94
                Case 96 To 98
                    p1 = 98.32 : p2 = 99.16 : Pa = 96
                ' Takes everything above 98, including the last step at 100, where the
                ' interpolation gives 99.16 + 0.84 / 2 * 2 = 100 percent.
                Case Is > 98
                    p1 = 99.16 : p2 = 100 : Pa = 98
            End Select

            Dim pctp As Single
            ' Example with Tp = 72 at step 30: pct = 41.667 falls in 40 To 42, so pctp = 53 +
            ' (60.3 - 53) / 2 * 1.667 = 59.08 percent of the storm depth.
            pctp = p1 + (p2 - p1) / Ia * (pct - Pa)
            Pt(StormIndex, SharedIndex) = (pctp * Precip(StormIndex, SecondaryIndex) * 0.01)
            ' Per-step depth is the difference between successive cumulative values.
            Pr(StormIndex, SharedIndex) = Pt(StormIndex, SharedIndex) - Pt(StormIndex, SharedIndex - 1)
        Next

        Exit Sub
    End Sub


    ''' <summary>
    ''' Builds the 24-hour SCS curves by evaluating, at each step, a polynomial in elapsed hours
    ''' whose coefficients depend on the time band. The result is the cumulative fraction of the
    ''' total depth, scaled by Precip. The branch is chosen by DistName, so a slot whose name is
    ''' none of the four strings gets only the cleared arrays.
    ''' </summary>
    Public Sub SCSStorms()

        For SharedIndex = 0 To Pts
            Pt(StormIndex, SharedIndex) = 0
            Pr(StormIndex, SharedIndex) = 0
        Next

        Dim a As Single, b As Single, c As Single, d As Single
        Dim Tm As Integer

        Select Case DistName(StormIndex)

            'SCS Type I Distribution

            Case "Type I"
                SecondaryIndex = RtnPd(HyNo)
                For SharedIndex = 1 To 1440
                    ' Elapsed minutes at the end of this step; the bands below use whole minutes,
                    ' which fits Tm being an Integer.
                    Tm = SharedIndex * Dur
                    Select Case Tm
                        ' Coefficients are for a + b*h + c*h^2 + d*h^3 with h = Tm / 60 hours, and
                        ' d is nonzero only in the 586 To 600 band. For example, Tm = 60 gives
                        ' 0.0174 + 0.00005 = 0.01745 of the total.
                        Case Is <= 120
                            a = 0 : b = 0.0174 : c = 0.00005 : d = 0
                        Case 121 To 240
                            a = 0.0056 : b = 0.0118 : c = 0.00145 : d = 0
                        Case 241 To 360
                            a = -0.0088 : b = 0.019 : c = 0.00055 : d = 0
                        Case 361 To 420
                            a = 0.1658 : b = -0.0392 : c = 0.0054 : d = 0
                        Case 421 To 480
                            a = -0.0204 : b = 0.014 : c = 0.0016 : d = 0
                        Case 481 To 510
                            a = 1.2084 : b = -0.2932 : c = 0.0208 : d = 0
                        Case 511 To 540
                            a = 1.0928 : b = -0.266 : c = 0.0192 : d = 0
                        Case 541 To 570
                            a = 2.5184 : b = -0.5828 : c = 0.0368 : d = 0
                        Case 571 To 585
                            a = 42.3728 : b = -8.9732 : c = 0.4784 : d = 0
                        Case 586 To 600
                            a = 10549.745 : b = -3209.867 : c = 325.4784 : d = -10.9984
                        Case 601 To 630
                            a = -10.295 : b = 1.981 : c = -0.09 : d = 0
                        Case 631 To 660
                            a = -2.798 : b = 0.553 : c = -0.022 : d = 0
                        Case 661 To 720
                            a = -1.104 : b = 0.245 : c = -0.008 : d = 0
                        Case 721 To 840
                            a = -0.672 : b = 0.173 : c = -0.005 : d = 0
                        Case 841 To 1440
                            a = 0.112 : b = 0.061 : c = -0.001 : d = 0
                    End Select
                    ' Cumulative depth at this step: the band polynomial in hours times the depth
                    ' in the return-period column.
                    Pt(StormIndex, SharedIndex) = (a + b * (Tm / 60) + c * (Tm / 60) ^ 2 + d * (Tm / 60) ^ 3) * Precip(StormIndex, SecondaryIndex)
                    Pr(StormIndex, SharedIndex) = Pt(StormIndex, SharedIndex) - Pt(StormIndex, SharedIndex - 1)
                    ' Stops at the 24-hour mark. When Dur does not divide 1440, the last step
                    ' passes 1440 and matches no band, so it keeps the coefficients of the final
                    ' band.
                    If Tm >= 1440 Then Exit For
                Next

                'SCS Type IA Distribution

            Case "Type IA"
                SecondaryIndex = RtnPd(HyNo)
                For SharedIndex = 1 To 1440
                    Tm = SharedIndex * Dur
                    Select Case Tm
                        ' Type IA uses a full cubic in most bands, so all four coefficients are
                        ' set in each band.
                        Case Is <= 60
                            a = 0 : b = 0.02333 : c = -0.01 : d = 0.006667
                        Case 61 To 90
                            a = 0.00999 : b = -0.013333 : c = 0.03 : d = -0.006665
                        Case 91 To 120
                            a = -0.014 : b = 0.03866 : c = -0.005999 : d = 0.00133331
                        Case 121 To 150
                            a = 0.005996 : b = 0.007334 : c = 0.009998999 : d = -0.001333
                        Case 151 To 180
                            a = -0.014 : b = 0.032 : c = 0 : d = 0
                        Case 181 To 210
                            a = -0.084015 : b = 0.103337 : c = -0.024 : d = 0.002667
                        Case 211 To 240
                            a = 0.084 : b = -0.04267 : c = 0.018 : d = -0.0013333
                        Case 241 To 300
                            a = -0.08401 : b = 0.084669 : c = -0.014 : d = 0.0013333
                        Case 301 To 330
                            a = 0.24599 : b = -0.11466 : c = 0.025999 : d = -0.0013333
                        Case 331 To 360
                            a = -0.63404 : b = 0.36801 : c = -0.062 : d = 0.0039999
                        Case 361 To 390
                            a = 1.65401 : b = -0.78134 : c = 0.13 : d = -0.00666671
                        Case 391 To 450
                            a = -4.16998 : b = 1.917329 : c = -0.286 : d = 0.0146667
                        Case 451 To 480
                            a = 81.825 : b = -31.91367 : c = 4.136 : d = -0.1773334
                        Case 481 To 510
                            a = -39.21493 : b = 13.594989 : c = -1.56 : d = 0.06
                        Case 511 To 540
                            a = -6.575 : b = 2.048368 : c = -0.2 : d = 0.00666651
                        Case 541 To 570
                            a = -8.51281 : b = 2.695635 : c = -0.272 : d = 0.009333459
                        Case 571 To 600
                            a = -0.533301 : b = 0.171 : c = -0.006 : d = 0
                        Case 601 To 630
                            a = -3.19311 : b = 0.970348 : c = -0.086 : d = 0.00266663
                        Case 631 To 690
                            a = -0.344 : b = 0.132 : c = -0.004 : d = 0
                        Case 691 To 750
                            a = -4.39214 : b = 1.18935 : c = -0.096 : d = 0.00266663
                        Case 751 To 780
                            a = -2.69238 : b = 0.711776 : c = -0.05201 : d = 0.00133363
                        Case 781 To 840
                            a = -3.39397 : b = 0.817657 : c = -0.055999 : d = 0.0013333
                        Case 841 To 1440
                            a = 0.11104 : b = 0.05528 : c = -0.00076 : d = 0
                        Case Else
                    End Select
                    Pt(StormIndex, SharedIndex) = (a + b * (Tm / 60) + c * (Tm / 60) ^ 2 + d * (Tm / 60) ^ 3) * Precip(StormIndex, SecondaryIndex)
                    Pr(StormIndex, SharedIndex) = Pt(StormIndex, SharedIndex) - Pt(StormIndex, SharedIndex - 1)
                    If Tm >= 1440 Then Exit For
                Next

                'SCS Type II Distribution

            Case "Type II"
                SecondaryIndex = RtnPd(HyNo)
                For SharedIndex = 1 To 1440
                    Tm = SharedIndex * Dur
                    Select Case Tm
                        ' Type II bands after the first set only a, b and c. The d left over is
                        ' never read, because the formula for this type stops at the squared term.
                        Case Is <= 240
                            a = 0 : b = 0.01 : c = 0.0005 : d = 0
                        Case 241 To 480
                            a = 0.008 : b = 0.006 : c = 0.001
                        Case 481 To 540
                            a = 0.264 : b = -0.058 : c = 0.005
                        Case 541 To 570
                            a = -0.141 : b = 0.032 : c = 0
                        Case 571 To 600
                            a = 0.581 : b = -0.12 : c = 0.008
                        Case 601 To 630
                            a = 0.981 : b = -0.2 : c = 0.012
                        Case 631 To 660
                            a = 1.863 : b = -0.368 : c = 0.02
                        Case 661 To 690
                            a = 5.251 : b = -0.984 : c = 0.048
                        Case 691 To 705
                            ' Around Tm = 720 the narrow bands carry large coefficients whose
                            ' terms nearly cancel, which leaves a fraction between 0 and 1.
                            a = 155.487 : b = -27.112 : c = 1.184
                        Case 706 To 715
                            a = 446.7068 : b = -76.6813 : c = 3.29333
                        Case 716 To 720
                            a = -1081.029 : b = 180.081 : c = -7.495
                        Case 721 To 750
                            a = -18.165 : b = 2.937 : c = -0.114
                        Case 751 To 780
                            a = -4.415 : b = 0.737 : c = -0.026
                        Case 781 To 810
                            a = -2.387 : b = 0.425 : c = -0.014
                        Case 811 To 840
                            a = -1.658 : b = 0.317 : c = -0.01
                        Case 841 To 960
                            a = -0.384 : b = 0.135 : c = -0.0035
                        Case 961 To 1200
                            a = 0.192 : b = 0.063 : c = -0.00125
                        Case 1201 To 1440
                            a = 0.592 : b = 0.023 : c = -0.00025
                        Case Else
                    End Select
                    ' Example with Dur = 5 at step 144: Tm = 720 falls in 716 To 720, giving
                    ' -1081.029 + 180.081 * 12 - 7.495 * 144 = 0.663 of the total. At Tm = 1440
                    ' the last band gives 0.592 + 0.552 - 0.144 = 1.0.
                    Pt(StormIndex, SharedIndex) = (a + b * (Tm / 60) + c * (Tm / 60) ^ 2) * Precip(StormIndex, SecondaryIndex)
                    Pr(StormIndex, SharedIndex) = Pt(StormIndex, SharedIndex) - Pt(StormIndex, SharedIndex - 1)
                    If Tm >= 1440 Then Exit For
                Next

                'SCS Type III Distribution

            Case "Type III"
                SecondaryIndex = RtnPd(HyNo)
                For SharedIndex = 1 To 1440
                    Tm = SharedIndex * Dur
                    Select Case Tm
                        ' As with Type II, only a, b and c are read. Bands at matching distances
                        ' on either side of 720 minutes mostly carry c values of equal size and
                        ' opposite sign.
                        Case Is <= 120
                            a = 0 : b = 0.01 : c = 0 : d = 0
                        Case 121 To 360
                            a = 0.003 : b = 0.007 : c = 0.00075
                        Case 361 To 480
                            a = 0.066 : b = -0.014 : c = 0.0025
                        Case 481 To 600
                            a = 0.274 : b = -0.066 : c = 0.00575
                        Case 601 To 660
                            a = 0.899 : b = -0.191 : c = 0.012
                        Case 661 To 690
                            a = 5.013 : b = -0.939 : c = 0.046
                        Case 691 To 714
                            a = 57.1195 : b = -10.001 : c = 0.44
                        Case 715 To 720
                            a = 517.352 : b = -87.351 : c = 3.69
                        Case 721 To 726
                            a = -545.368 : b = 89.769 : c = -3.69
                        Case 727 To 750
                            a = -69.5355 : b = 11.119 : c = -0.44
                        Case 751 To 780
                            a = -7.973 : b = 1.269 : c = -0.046
                        Case 781 To 840
                            a = -2.227 : b = 0.385 : c = -0.012
                        Case 841 To 960
                            a = -1.002 : b = 0.21 : c = -0.00575
                        Case 961 To 1080
                            a = -0.17 : b = 0.106 : c = -0.0025
                        Case 1081 To 1320
                            a = 0.397 : b = 0.043 : c = -0.00075
                        Case 1321 To 1440
                            a = 0.472 : b = 0.0355 : c = -0.0005625 : d = 0
                    End Select
                    ' At Tm = 1440 the last band gives 0.472 + 0.852 - 0.324 = 1.0 of the total.
                    Pt(StormIndex, SharedIndex) = (a + b * (Tm / 60) + c * (Tm / 60) ^ 2) * Precip(StormIndex, SecondaryIndex)
                    Pr(StormIndex, SharedIndex) = Pt(StormIndex, SharedIndex) - Pt(StormIndex, SharedIndex - 1)
                    If Tm >= 1440 Then Exit For
                Next

        End Select

    End Sub


    ''' <summary>
    ''' Uses the same interpolation as SCS6hr, applied to a 24-hour table of 48 bands, each 100 / 48
    ''' = 2.08333 percent of storm time wide.
    ''' </summary>
    Public Sub Type2FL()

        For SharedIndex = 0 To Pts
            Pt(StormIndex, SharedIndex) = 0
            Pr(StormIndex, SharedIndex) = 0
        Next

        Dim Tp As Integer
        ' With the 24 hours set for slot 5 and Dur = 15, Tp = 96 steps.
        Tp = (StmDur(StormIndex) * 60 / Dur)
        Dim Ia As Single
        Ia = 2.08333
        SecondaryIndex = RtnPd(HyNo)

        For SharedIndex = 1 To Tp
            Dim pct As Single
            pct = (SharedIndex / Tp * 100)
            ' Pa is Single here because the band starts are fractional.
            Dim p1 As Single, p2 As Single, Pa As Single
            ' Bands are tested in order and the first match wins, so a shared endpoint such as 50
            ' goes to the lower band.
            Select Case pct
                Case 0 To 2.08333
                    p1 = 0 : p2 = 0.6 : Pa = 0
                Case 2.08333 To 4.16666
                    p1 = 0.6 : p2 = 1.2 : Pa = 2.08333
                Case 4.1666 To 6.25
                    p1 = 1.2 : p2 = 1.9 : Pa = 4.1666
                Case 6.25 To 8.3333
                    p1 = 1.9 : p2 = 2.5 : Pa = 6.25
                Case 8.3333 To 10.4166
                    p1 = 2.5 : p2 = 3.2 : Pa = 8.3333
                Case 10.4166 To 12.5
                    p1 = 3.2 : p2 = 3.9 : Pa = 10.4166
                Case 12.5 To 14.5833
                    p1 = 3.9 : p2 = 4.7 : Pa = 12.5
                Case 14.5833 To 16.666
                    p1 = 4.7 : p2 = 5.4 : Pa = 14.5833
                Case 16.6666 To 18.75
                    p1 = 5.4 : p2 = 6.2 : Pa = 16.6666
                Case 18.75 To 20.8333
                    p1 = 6.2 : p2 = 7.1 : Pa = 18.75
                Case 20.8333 To 22.9166
                    p1 = 7.1 : p2 = 8 : Pa = 20.8333
                Case 22.9166 To 25
                    p1 = 8 : p2 = 8.9 : Pa = 22.9166
                Case 25 To 27.0833
                    p1 = 8.9 : p2 = 9.9 : Pa = 25
                Case 27.0833 To 29.1666
                    p1 = 9.9 : p2 = 11 : Pa = 27.0833
                Case 29.1666 To 31.25
                    p1 = 11 : p2 = 12.2 : Pa = 29.1666
                Case 31.25 To 33.3333
                    p1 = 12.2 : p2 = 13.4 : Pa = 31.25
                Case 33.3333 To 35.417
                    p1 = 13.4 : p2 = 14.8 : Pa = 33.3333
                Case 35.417 To 37.5
                    p1 = 14.8 : p2 = 16.4 : Pa = 35.417
                Case 37.5 To 39.5833
                    p1 = 16.4 : p2 = 18.1 : Pa = 37.5
                Case 39.5833 To 41.6666
                    p1 = 18.1 : p2 = 20.1 : Pa = 39.5833
                Case 41.6666 To 43.75
                    p1 = 20.1 : p2 = 22.6 : Pa = 41.6666
                Case 43.75 To 45.8333
                    p1 = 22.6 : p2 = 25.8 : Pa = 43.75
                Case 45.8333 To 47.9166
                    p1 = 25.8 : p2 = 30.8 : Pa = 45.8333
                ' This band and the next hold the steepest rise, from 30.8 to 71.9 percent over
                ' about 4 percent of storm time.
                Case 47.9166 To 50
                    p1 = 30.8 : p2 = 60.7 : Pa = 47.9166
                Case 50 To 52.0833
                    p1 = 60.7 : p2 = 71.9 : Pa = 50
                Case 52.0833 To 54.1666
                    p1 = 71.9 : p2 = 75.7 : Pa = 52.0833
                Case 54.1666 To 56.25
                    p1 = 75.7 : p2 = 78.5 : Pa = 54.1666
                Case 56.25 To 58.3333
                    p1 = 78.5 : p2 = 80.7 : Pa = 56.25
                Case 58.3333 To 60.4166
                    p1 = 80.7 : p2 = 82.6 : Pa = 58.3333
                Case 60.4166 To 62.5
                    p1 = 82.6 : p2 = 84.2 : Pa = 60.4166
                Case 62.5 To 64.5833
                    p1 = 84.2 : p2 = 85.7 : Pa = 62.5
                Case 64.5833 To 66.6666
                    p1 = 85.7 : p2 = 87 : Pa = 64.5833
                Case 66.6666 To 68.75
                    p1 = 87 : p2 = 88.2 : Pa = 66.6666
                Case 68.75 To 70.8333
                    p1 = 88.2 : p2 = 89.3 : Pa = 68.75
                Case 70.8333 To 72.9166
                    p1 = 89.3 : p2 = 90.4 : Pa = 70.8333
                Case 72.9166 To 75
                    p1 = 90.4 : p2 = 91.3 : Pa = 72.9166
                Case 75 To 77.0833
                    p1 = 91.3 : p2 = 92.3 : Pa = 75
                Case 77.0833 To 79.1666
                    p1 = 92.3 : p2 = 93.1 : Pa = 77.0833
                Case 79.1666 To 81.25
                    p1 = 93.1 : p2 = 94 : Pa = 79.1666
                Case 81.25 To 83.3333
                    p1 = 94 : p2 = 94.8 : Pa = 81.25
                Case 83.3333 To 85.4166
                    p1 = 94.8 : p2 = 95.5 : Pa = 83.333
                Case 85.4166 To 87.5
                    p1 = 95.5 : p2 = 96.2 : Pa = 85.4166
                Case 87.5 To 89.5833
                    p1 = 96.2 : p2 = 96.9 : Pa = 87.5
                Case 89.5833 To 91.6666
                    p1 = 96.9 : p2 = 97.6 : Pa = 89.5833
                Case 91.6666 To 93.75
                    p1 = 97.6 : p2 = 98.3 : Pa = 91.6666
                Case 93.75 To 95.8333
                    p1 = 98.3 : p2 = 98.9 : Pa = 93.75
                Case 95.8333 To 97.9166
                    p1 = 98.9 : p2 = 99.5 : Pa = 95.8333
                Case Is > 97.9166
                    p1 = 99.5 : p2 = 100 : Pa = 97.9166
            End Select

            Dim pctp As Single
            ' Example with Tp = 96: step 48 gives pct = 50 in 47.9166 To 50, so pctp = 30.8 + 29.9
            ' / 2.08333 * 2.0834, about 60.7. Step 49 gives pct = 51.04 in 50 To 52.0833, so pctp
            ' = 60.7 + 11.2 / 2.08333 * 1.0417, about 66.3.
            pctp = p1 + (p2 - p1) / Ia * (pct - Pa)
            Pt(StormIndex, SharedIndex) = (pctp * Precip(StormIndex, SecondaryIndex) * 0.01)
            Pr(StormIndex, SharedIndex) = Pt(StormIndex, SharedIndex) - Pt(StormIndex, SharedIndex - 1)
        Next

        Exit Sub
    End Sub

    ''' <summary>
    ''' Builds a synthetic storm from an IDF relation in four stages. It computes the cumulative
    ''' depth at each step, turns these into increments, ranks the increments, and places them so
    ''' the largest sits near the middle. It then rebuilds cumulative totals. No depth comes from
    ''' Precip; the coefficient arrays indexed by return period set the magnitude.
    ''' </summary>
    Private Sub SyntheticStorms()

        For SharedIndex = 0 To Pts
            Pt(StormIndex, SharedIndex) = 0
            Pr(StormIndex, SharedIndex) = 0
        Next

        Dim Tp As Integer
        Tp = (StmDur(StormIndex) * 60 / Dur)


        ' Caps the step count at Pts - 1, so the Pt and Pr indices and the later loops to Pts - 1
        ' stay in range.
        If Tp > Pts - 2 Then Tp = Pts - 1

        Dim RP As Integer
        RP = RtnPd(HyNo)
        Dim CB As Single, CD As Single, Ce As Single, CF As Single

        CB = CoeffB(RP)
        CD = CoeffD(RP)
        Ce = CoeffE(RP)
        CF = CoeffF(RP)

        Dim Volm As Single, cv As Single
        Dim tmpArray() As Single
        ReDim tmpArray(Pts)


        Volm = 0

        ' For FHA, intensity is CB / (t + CD)^Ce with t = step * Dur minutes. Multiplying by t /
        ' 60 gives the depth over the first t minutes, and subtracting the previous total leaves
        ' this step's increment in Pt.
        If IdfType = "FHA" Then
            For SharedIndex = 1 To Tp
                cv = CB / ((SharedIndex * Dur + CD) ^ Ce) * SharedIndex * Dur / 60
                Pt(StormIndex, SharedIndex) = cv - Volm
                Volm = cv
            Next
        Else

            For SharedIndex = 1 To Tp
                Dim L As Single
                ' Math.Log is already natural, and Math.Log(2.718282) is very close to 1, so L is
                ' essentially ln(t).
                L = Math.Log(SharedIndex * Dur) / Math.Log(2.718282)
                ' Intensity here is a cubic in ln(t). It is then turned into cumulative depth over
                ' t minutes and differenced, as in the FHA branch.
                cv = (CB + CD * L + Ce * L ^ 2 + CF * L ^ 3)
                cv = (cv * SharedIndex * Dur) / 60
                Pt(StormIndex, SharedIndex) = cv - Volm
                Volm = cv
            Next

        End If

        ' Ranks the increments in descending order into tmpArray(1..Tp): each pass takes the
        ' largest Pt value below the previous rank, starting under the ceiling 10000. Both tests
        ' are strict, so zero or negative values, values of 10000 or more, and repeats of a value
        ' already ranked are skipped, and the ranks left over stay 0.
        tmpArray(0) = 10000
        For SecondaryIndex = 1 To Tp
            Dim P1 As Single = 0

            For SharedIndex = 1 To Tp
                If Pt(StormIndex, SharedIndex) > P1 And Pt(StormIndex, SharedIndex) < tmpArray(SecondaryIndex - 1) Then P1 = (Pt(StormIndex, SharedIndex))
            Next
            tmpArray(SecondaryIndex) = P1
            ' Once the first pass has used the ceiling, slot 0 is reset to 0.
            tmpArray(0) = 0
        Next

        ' Arranges the ranks so the storm rises to a peak and then falls. The first loop fills
        ' steps 1, 2 and onward with ranks Tp - 1, Tp - 3 and so on, down to 1 or 2, and the
        ' second loop fills the rest with the unused ranks in increasing order. For Tp = 6 the
        ' order is 5, 3, 1, 2, 4, 6, and for Tp = 5 it is 4, 2, 1, 3, 5.
        Dim P3 As Integer, P2 As Integer
        For SharedIndex = 1 To Tp
            P2 = Tp + 1 - 2 * SharedIndex
            If P2 < 1 Then Exit For
            Pt(StormIndex, SharedIndex) = tmpArray(P2)
            P3 = SharedIndex
        Next
        ' Sets the start for the second loop so it steps through the unused ranks. After an even
        ' Tp the first loop ends at P2 = -1 and the next ranks are 2, 4 and so on; after an odd Tp
        ' it ends at 0 and the next ranks are 1, 3 and so on.
        If P2 = -1 Then P2 = 0 Else P2 = -1

        For SharedIndex = P3 + 1 To Tp
            P2 = P2 + 2
            Pt(StormIndex, SharedIndex) = tmpArray(P2)
        Next

        ' Keeps the arranged increments in Pr before Pt is turned back into running totals.
        For SharedIndex = 1 To Pts - 1
            Pr(StormIndex, SharedIndex) = Pt(StormIndex, SharedIndex)
        Next

        Dim W As Integer
        For SharedIndex = 1 To Pts - 1
            ' Accumulates only where the increment is nonzero, so a zero step, including any past
            ' Tp, stays 0 instead of carrying the previous total. Pt(StormIndex, 0) is 0 from the
            ' clearing loop, so the sum starts at step 1.
            If Pt(StormIndex, SharedIndex) <> 0 Then
                Pt(StormIndex, SharedIndex) = Pt(StormIndex, SharedIndex - 1) + Pt(StormIndex, SharedIndex)
                cv = Pt(StormIndex, SharedIndex)
                If cv > 0 Then W = RP Else W = 0
            End If
        Next

        RP = 0

    End Sub

    ''' <summary>
    ''' Sets each slot's name and its duration in hours. BuildStormArrays dispatches on these slot
    ''' numbers and SCSStorms on the exact strings "Type I", "Type IA", "Type II" and "Type III", so
    ''' any renaming or renumbering must be matched there.
    ''' </summary>
    Public Sub LoadUpStormNames()
        DistName(1) = "SCS 6hr"
        StmDur(1) = 6
        DistName(2) = "Type I"
        StmDur(2) = 24
        DistName(3) = "Type IA"
        StmDur(3) = 24
        DistName(4) = "Type II"
        StmDur(4) = 24
        DistName(5) = "Type II FL"
        StmDur(5) = 24
        DistName(6) = "Type III"
        StmDur(6) = 24
        DistName(7) = "Synthetic"
        StmDur(7) = 1
        DistName(8) = "Synthetic"
        StmDur(8) = 2
        DistName(9) = "Synthetic"
        StmDur(9) = 3
        DistName(10) = "Synthetic"
        StmDur(10) = 6
        DistName(11) = "Synthetic"
        StmDur(11) = 12
        DistName(12) = "Synthetic"
        StmDur(12) = 24
        DistName(13) = "Huff1st"
        StmDur(13) = 1
        DistName(14) = "Huff1st"
        StmDur(14) = 2
        DistName(15) = "Huff1st"
        StmDur(15) = 3
        DistName(16) = "Huff1st"
        StmDur(16) = 6
        DistName(17) = "Huff2nd"
        StmDur(17) = 8
        DistName(18) = "Huff2nd"
        StmDur(18) = 12
        DistName(19) = "Huff3rd"
        StmDur(19) = 18
        DistName(20) = "Huff3rd"
        StmDur(20) = 24
        ' Slots 21 to NoStorms get numbered names but no duration. Str puts a leading space before
        ' a positive number, so slot 21's name has two spaces before the 1.
        For SharedIndex = 21 To NoStorms
            DistName(SharedIndex) = "My Custom Storm " & Str(SharedIndex - 20)
        Next
    End Sub

    ''' <summary>
    ''' Loads sample settings: slot 10, the 6-hour synthetic storm, as the only active storm, all
    ''' eight return-period flags on, and depths for slots 1 and 4.
    ''' </summary>
    Public Sub LoadDefaultPrecipData()

        PrecipFilename = "SamplePrecip.pcp"

        For SharedIndex = 1 To NoStorms
            ActiveStorm(SharedIndex) = False
        Next
        ' Slot 10 is built by SyntheticStorms, which reads IDF coefficients instead of Precip, so
        ' the sample depths below matter only when slot 1 or 4 is chosen.
        ActiveStorm(10) = True
        ActiveP(1) = True
        ActiveP(2) = True
        ActiveP(3) = True
        ActiveP(4) = True
        ActiveP(5) = True
        ActiveP(6) = True
        ActiveP(7) = True
        ActiveP(8) = True
        ' Rows are storm slots (1 is the 6-hour curve, 4 is Type II) and columns are the
        ' return-period index that the builders read through RtnPd(HyNo), with each depth scaled
        ' by SIPrecipFactor. Column 3 is 0 in both rows, so a storm built for that index has zero
        ' depth throughout.
        Precip(1, 1) = 1.2 * SIPrecipFactor
        Precip(1, 2) = 1.5 * SIPrecipFactor
        Precip(1, 3) = 0 * SIPrecipFactor
        Precip(1, 4) = 1.86 * SIPrecipFactor
        Precip(1, 5) = 2.18 * SIPrecipFactor
        Precip(1, 6) = 2.64 * SIPrecipFactor
        Precip(1, 7) = 3.01 * SIPrecipFactor
        Precip(1, 8) = 3.41 * SIPrecipFactor
        Precip(4, 1) = 1.82 * SIPrecipFactor
        Precip(4, 2) = 2.28 * SIPrecipFactor
        Precip(4, 3) = 0 * SIPrecipFactor
        Precip(4, 4) = 2.85 * SIPrecipFactor
        Precip(4, 5) = 3.31 * SIPrecipFactor
        Precip(4, 6) = 3.94 * SIPrecipFactor
        Precip(4, 7) = 4.43 * SIPrecipFactor
        Precip(4, 8) = 4.94 * SIPrecipFactor

    End Sub
End Module
