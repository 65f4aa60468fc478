' Builds the cumulative and incremental rainfall series for one storm, chosen by StormIndex, with
' one series for each depth index Y from 0 to Idf. SCSStorms first zeroes that storm's slice of Pt
' and Pr. It then picks a set of piecewise polynomials from the label in DistName(StormIndex).
' Each polynomial gives the fraction of the 24-hour depth that has fallen by time t in hours;
' multiplying by Precip(StormIndex, Y) gives the cumulative depth in Pt, and the difference from
' the previous step gives the increment in Pr. Dur, Idf, Pts, Precip and DistName are read, not
' set, so they must hold their values before the call.
Partial Module StormMod

#Region "SCS NRCS rainfall/runoff routines"

    ''' <summary>
    ''' Only the StormIndex slice of Pt and Pr is written; rows for other storms keep their values.
    ''' A DistName that matches none of the four Case labels leaves the slice all zero after the
    ''' reset.
    ''' </summary>
    Public Sub SCSStorms()
        'this subroutine assigns rainfall patterns for SCS - NRCS storms (Type I, IA, II and III)
        Dim A, B, C, D As Single
        ' Elapsed minutes at the end of step X. It chooses the interval and, divided by 60, is the
        ' time in hours fed to the polynomial.
        Dim Mintime As Integer

        ' The reset covers the full X range 0 to Pts, not just the steps filled below. Steps after
        ' the 24-hour point stay zero, and index 0 becomes the zero baseline that the first
        ' increment subtracts.
        For Y = 0 To Idf 'Initialize storm values to zero
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0 'first set all old values to 0
                Pr(StormIndex, X, Y) = 0
            Next
        Next

        Select Case DistName(StormIndex)

            Case "Type I"
                'this code was interpolated w/ scales from Debo and Reese App. A - Type I
                For Y = 0 To Idf
                    ' X counts time steps, not minutes. With Dur = 5 the loop exits at X = 288,
                    ' when Mintime reaches 1440, so only indexes 1 to 1440/Dur are filled when Dur
                    ' divides 1440.
                    For X = 1 To 1440
                        ' If Dur is 0, Mintime stays 0 and the exit test never fires. All 1440
                        ' steps then get depth 0, because every curve's first piece has A = 0.
                        Mintime = X * Dur
                        ' Select Case uses the first matching Case, and the ranges are whole
                        ' minutes. Adjacent pieces meet at equal values: at 120 minutes the first
                        ' gives 0.0174*2 + 0.00005*4 = 0.035 and the second gives 0.0056 +
                        ' 0.0118*2 + 0.00145*4 = 0.035, so Pt has no jump at the breakpoint.
                        Select Case Mintime
                            Case Is <= 120
                                A = 0
                                B = 0.0174
                                C = 0.00005
                                D = 0
                            Case 121 To 240
                                A = +0.0056
                                B = 0.0118
                                C = 0.00145
                                D = 0
                            Case 241 To 360
                                A = -0.0088
                                B = 0.019
                                C = 0.00055
                                D = 0
                            Case 361 To 420
                                A = 0.1658
                                B = -0.0392
                                C = 0.0054
                                D = 0
                            Case 421 To 480
                                A = -0.0204
                                B = 0.014
                                C = 0.0016
                                D = 0
                            Case 481 To 510
                                A = 1.2084
                                B = -0.2932
                                C = 0.0208
                                D = 0
                            Case 511 To 540
                                A = 1.0928
                                B = -0.266
                                C = 0.0192
                                D = 0
                            Case 541 To 570
                                A = 2.5184
                                B = -0.5828
                                C = 0.0368
                                D = 0
                            Case 571 To 585
                                A = 42.3728
                                B = -8.9732
                                C = 0.4784
                                D = 0
                            Case 586 To 600
                                A = 10549.745
                                B = -3209.867
                                C = 325.4784
                                D = -10.9984
                            Case 601 To 630
                                A = -10.295
                                B = 1.981
                                C = -0.09
                                D = 0
                            Case 631 To 660
                                A = -2.798
                                B = 0.553
                                C = -0.022
                                D = 0
                            Case 661 To 720
                                A = -1.104
                                B = 0.245
                                C = -0.008
                                D = 0
                            Case 721 To 840
                                A = -0.672
                                B = 0.173
                                C = -0.005
                                D = 0
                            Case 841 To 1440
                                A = 0.112
                                B = 0.061
                                C = -0.001
                                D = 0
                        End Select

                        ' The cumulative depth is the fraction at t = Mintime/60 hours times
                        ' Precip(StormIndex, Y), computed in Double and narrowed to Single on
                        ' storage. Example with Dur = 60 and Precip 3: X = 2 gives t = 2, fraction
                        ' 0.035, and Pt = 0.105.
                        Pt(StormIndex, X, Y) = CType((A + (B * (Mintime / 60)) + (C * (Mintime / 60) ^ 2) + (D * (Mintime / 60) ^ 3)) * Precip(StormIndex, Y), Single)
                        ' Pt for step X must be written before this line. Pt at step X - 1 comes
                        ' from the previous pass or, for X = 1, from the reset, so Pr at step 1
                        ' equals Pt at step 1. Continuing the example, Pt at 1 hour is (0.0174 +
                        ' 0.00005)*3 = 0.05235, so Pr at 2 hours is 0.105 - 0.05235 = 0.05265.
                        Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y)

                        ' Ends the series at the 24-hour point, after the step that reached 1440
                        ' minutes has been stored.
                        If Mintime >= 1440 Then Exit For
                    Next
                Next

            ' Uses the same loop as Type I, with more and shorter cubic pieces; every piece here
            ' sets all four coefficients.
            Case "Type IA"
                For Y = 0 To Idf
                    For X = 1 To 1440
                        Mintime = X * Dur 'Mintime now equals time in Minutes
                        Select Case Mintime
                            ' At Mintime 60 (t = 1) this piece gives 0.02333 - 0.01 + 0.006667 ≈
                            ' 0.02. The next piece gives the same value there: 0.00999 - 0.013333
                            ' + 0.03 - 0.006665 ≈ 0.02.
                            Case Is <= 60 'Interpolate values for every minute along curve 
                                A = 0.0
                                B = 0.02333
                                C = -0.01
                                D = 0.006667
                            Case 61 To 90
                                A = 0.00999
                                B = -0.013333
                                C = 0.03
                                D = -0.006665
                            Case 91 To 120
                                A = -0.014
                                B = 0.03866
                                C = -0.005999
                                D = 0.00133331
                            Case 121 To 150
                                A = 0.005996
                                B = 0.007334
                                C = 0.009998999
                                D = -0.001333
                            Case 151 To 180
                                A = -0.014
                                B = 0.032
                                C = 0.0
                                D = 0.0
                            Case 181 To 210
                                A = -0.084015
                                B = 0.103337
                                C = -0.024
                                D = 0.002667
                            Case 211 To 240
                                A = 0.084
                                B = -0.04267
                                C = 0.018
                                D = -0.0013333
                            Case 241 To 300
                                A = -0.08401
                                B = 0.084669
                                C = -0.014
                                D = 0.0013333
                            Case 301 To 330
                                A = 0.24599
                                B = -0.11466
                                C = 0.025999
                                D = -0.0013333
                            Case 331 To 360
                                A = -0.63404
                                B = 0.36801
                                C = -0.062
                                D = 0.0039999
                            Case 361 To 390
                                A = 1.65401
                                B = -0.78134
                                C = 0.13
                                D = -0.00666671
                            Case 391 To 450
                                A = -4.16998
                                B = 1.917329
                                C = -0.286
                                D = 0.0146667
                            ' The large coefficients cancel over this 30-minute piece. At t = 8 it
                            ' gives 81.825 - 31.91367*8 + 4.136*64 - 0.1773334*512 ≈ 0.425, and at
                            ' t = 7.5 about 0.31, which matches the end of the previous piece.
                            Case 451 To 480
                                A = 81.825
                                B = -31.91367
                                C = 4.136
                                D = -0.1773334
                            Case 481 To 510
                                A = -39.21493
                                B = 13.594989
                                C = -1.56
                                D = 0.06
                            Case 511 To 540
                                A = -6.575
                                B = 2.048368
                                C = -0.2
                                D = 0.00666651
                            Case 541 To 570
                                A = -8.51281
                                B = 2.695635
                                C = -0.272
                                D = 0.009333459
                            Case 571 To 600
                                A = -0.533301
                                B = 0.171
                                C = -0.006
                                D = 0
                            Case 601 To 630
                                A = -3.19311
                                B = 0.970348
                                C = -0.086
                                D = 0.00266663
                            Case 631 To 690
                                A = -0.344
                                B = 0.132
                                C = -0.004
                                D = 0
                            Case 691 To 750
                                A = -4.39214
                                B = 1.18935
                                C = -0.096
                                D = 0.00266663
                            Case 751 To 780
                                A = -2.69238
                                B = 0.711776
                                C = -0.05201
                                D = 0.00133363
                            Case 781 To 840
                                A = -3.39397
                                B = 0.817657
                                C = -0.055999
                                D = 0.0013333
                            ' At 1440 minutes, 0.11104 + 0.05528*24 - 0.00076*576 = 1.000, so the
                            ' Type IA series also closes at the full Precip depth.
                            Case 841 To 1440
                                A = 0.11104
                                B = 0.05528
                                C = -0.00076
                                D = 0
                        End Select
                        Pt(StormIndex, X, Y) = CType((A + (B * (Mintime / 60)) + (C * (Mintime / 60) ^ 2) + (D * (Mintime / 60) ^ 3)) * Precip(StormIndex, Y), Single) 'Calulate total rainfall for that point
                        Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y) 'Calculate incremental rainfall

                        '  +-- Add Up to a limit of 24 hours
                        '  |
                        If Mintime >= 1440 Then Exit For
                    Next
                Next


            ' Type II is a quadratic. D is set to 0 in the first piece and not touched after that,
            ' and the formula below does not read it.
            Case "Type II" 'Fitted from SCS Technical Release 20

                For Y = 0 To Idf
                    For X = 1 To 1440 '1 to 1440
                        Mintime = X * Dur 'Mintime now equals time in Minutes
                        Select Case Mintime

                            ' Worked step with Dur = 5: Mintime 5 gives t ≈ 0.0833 and fraction
                            ' 0.01*0.0833 + 0.0005*0.00694 ≈ 0.00084. At 240 minutes this piece
                            ' gives 0.04 + 0.008 = 0.048, the same as the next piece's 0.008 +
                            ' 0.024 + 0.016.
                            Case Is <= 240 'Interpolate values for every minute along curve 
                                A = 0.0
                                B = 0.01
                                C = 0.0005
                                D = 0.0
                            Case 241 To 480
                                A = +0.008
                                B = 0.006
                                C = 0.001
                            Case 481 To 540
                                A = 0.264
                                B = -0.058
                                C = 0.005
                            Case 541 To 570
                                A = -0.141
                                B = 0.032
                                C = 0.0
                            Case 571 To 600
                                A = 0.581
                                B = -0.12
                                C = 0.008
                            Case 601 To 630
                                A = 0.981
                                B = -0.2
                                C = 0.012
                            Case 631 To 660
                                A = 1.863
                                B = -0.368
                                C = 0.02
                            Case 661 To 690
                                A = 5.251
                                B = -0.984
                                C = 0.048
                            Case 691 To 705
                                A = 155.487
                                B = -27.112
                                C = 1.184
                            Case 706 To 715
                                A = 446.7068
                                B = -76.6813
                                C = 3.29333
                            ' Pieces near 720 minutes are only 5 to 15 minutes wide and steep. At
                            ' t = 12 this piece gives -1081.029 + 180.081*12 - 7.495*144 ≈ 0.663,
                            ' and the 721 to 750 piece gives the same value there.
                            Case 716 To 720
                                A = -1081.029
                                B = 180.081
                                C = -7.495
                            Case 721 To 750
                                A = -18.165
                                B = 2.937
                                C = -0.114
                            Case 751 To 780
                                A = -4.415
                                B = 0.737
                                C = -0.026
                            Case 781 To 810
                                A = -2.387
                                B = 0.425
                                C = -0.014
                            Case 811 To 840
                                A = -1.658
                                B = 0.317
                                C = -0.01
                            Case 841 To 960
                                A = -0.384
                                B = 0.135
                                C = -0.0035
                            Case 961 To 1200
                                A = 0.192
                                B = 0.063
                                C = -0.00125
                            ' At 1440 minutes, 0.592 + 0.023*24 - 0.00025*576 = 1.000, which
                            ' closes the Type II series at the full depth.
                            Case 1201 To 1440
                                A = 0.592
                                B = 0.023
                                C = -0.00025

                        End Select
                        ' Applies the same cumulative rule as the cubic branches, without the D
                        ' term.
                        Pt(StormIndex, X, Y) = CType((A + (B * (Mintime / 60)) + (C * (Mintime / 60) ^ 2)) * Precip(StormIndex, Y), Single) 'Calulate total rainfall for that point
                        Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y) 'Calculate incremental rainfall

                        '  +-- Add Up to a limit of 24 hours
                        '  |
                        If Mintime >= 1440 Then Exit For
                    Next
                Next


            ' Pieces after 720 minutes mirror earlier ones so that the fraction at 24 - t equals 1
            ' minus the fraction at t. For example, the 721 to 726 coefficients are those of 715
            ' to 720 mirrored this way, and the 715 to 720 piece gives 517.352 - 87.351*12 +
            ' 3.69*144 = 0.5 at t = 12.
            Case "Type III"
                'this code was interpolated w/ scales from Debo and Reese App. A - Type III

                For Y = 0 To Idf
                    For X = 1 To 1440 '1 to 1440
                        Mintime = X * Dur 'Mintime now equals time in Minutes
                        Select Case Mintime
                            ' D is assigned only here and in the last piece. The quadratic formula
                            ' below never reads it.
                            Case Is <= 120
                                A = 0
                                B = 0.01
                                C = 0
                                D = 0
                            Case 121 To 360
                                A = 0.003
                                B = 0.007
                                C = 0.00075
                            Case 361 To 480
                                A = 0.066
                                B = -0.014
                                C = 0.0025
                            Case 481 To 600
                                A = 0.274
                                B = -0.066
                                C = 0.00575
                            Case 601 To 660
                                A = 0.899
                                B = -0.191
                                C = 0.012
                            Case 661 To 690
                                A = 5.013
                                B = -0.939
                                C = 0.046
                            Case 691 To 714
                                A = 57.1195
                                B = -10.001
                                C = 0.44
                            Case 715 To 720
                                A = 517.352
                                B = -87.351
                                C = 3.69
                            Case 721 To 726
                                A = -545.368
                                B = 89.769
                                C = -3.69
                            Case 727 To 750
                                A = -69.5355
                                B = 11.119
                                C = -0.44
                            Case 751 To 780
                                A = -7.973
                                B = 1.269
                                C = -0.046
                            Case 781 To 840
                                A = -2.227
                                B = 0.385
                                C = -0.012
                            Case 841 To 960
                                A = -1.002
                                B = 0.21
                                C = -0.00575
                            Case 961 To 1080
                                A = -0.17
                                B = 0.106
                                C = -0.0025
                            Case 1081 To 1200
                                A = 0.397
                                B = 0.043
                                C = -0.00075
                            ' Mintime 1200 is taken by the 1081 to 1200 case above, since Select
                            ' Case uses the first match. Both pieces give 0.957 at t = 20 (0.397 +
                            ' 0.86 - 0.3 and 0.472 + 0.71 - 0.225), and at 1440 this one gives
                            ' 0.472 + 0.852 - 0.324 = 1.000.
                            Case 1200 To 1440
                                A = 0.472
                                B = 0.0355
                                C = -0.0005625
                                D = 0
                        End Select
                        ' Uses the same quadratic rule. With Precip 4, the step ending at 720
                        ' minutes gets Pt = 0.5*4 = 2.0.
                        Pt(StormIndex, X, Y) = CType((A + (B * (Mintime / 60)) + (C * (Mintime / 60) ^ 2)) * Precip(StormIndex, Y), Single) 'Calulate total rainfall for that point
                        Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y) 'Calculate incremental rainfall

                        '  +-- Add Up to a limit of 24 hours
                        '  |
                        If Mintime >= 1440 Then Exit For
                    Next
                Next

        End Select
    End Sub

#End Region

End Module
