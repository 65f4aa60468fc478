' Builds tables of cumulative rainfall percentages and uses them to spread each storm's total
' depth over its time steps. LoadHuffData fills HuffCum with four 25-point curves, and
' LoadIndyHuffData fills IndyHuffCum with three 11-point curves for each of four zones. Each
' loader must run before Huff or IndyHuff reads its table, and calling a loader again replaces the
' earlier contents. Huff and IndyHuff follow the same procedure. They clear the Pt and Pr slices
' for StormIndex and split the storm into q steps. For every Y column, they place each step's
' percent of duration on a curve by linear interpolation and scale the result by Precip. The
' per-step difference goes into Pr.
Partial Module StormMod

    ''' <summary>
    ''' Rows 1 to 4 of HuffCum are selected by the Quartile argument of Huff. Column k holds the
    ''' cumulative percentage reached after k twenty-fourths of the storm duration. Each row starts
    ''' at 0, never decreases and ends at 100. This keeps the interpolated values in Huff between 0
    ''' and 100 and lets the last step of a storm reach the full Precip total.
    ''' </summary>
    Public Sub LoadHuffData()

        ' ReDim without Preserve discards earlier values. The bounds give indices 0 to 4 and 0 to
        ' 24. Row 0 is never assigned and stays all zero, so a Quartile of 0 passed to Huff would
        ' yield zero depth at every step.
        ReDim HuffCum(4, 24)

        'Huff curves

        'First Quartile
        HuffCum(1, 0) = 0.0
        ' Points are spaced 100/24 percent of duration apart, matching w in Huff. Changing the
        ' point count means changing both the ReDim bound and the Select Case segments there.
        HuffCum(1, 1) = 8.36
        HuffCum(1, 2) = 17.73
        HuffCum(1, 3) = 28.11
        HuffCum(1, 4) = 38.33
        HuffCum(1, 5) = 47.45
        HuffCum(1, 6) = 55.5
        HuffCum(1, 7) = 62.25
        HuffCum(1, 8) = 67.22
        HuffCum(1, 9) = 70.82
        HuffCum(1, 10) = 74.17
        HuffCum(1, 11) = 76.97
        HuffCum(1, 12) = 79.81
        HuffCum(1, 13) = 82.55
        HuffCum(1, 14) = 85.18
        HuffCum(1, 15) = 87.4
        HuffCum(1, 16) = 89.47
        HuffCum(1, 17) = 91.17
        HuffCum(1, 18) = 92.7
        HuffCum(1, 19) = 94.03
        HuffCum(1, 20) = 95.36
        HuffCum(1, 21) = 96.56
        HuffCum(1, 22) = 97.74
        HuffCum(1, 23) = 98.85
        HuffCum(1, 24) = 100.0

        'Second Quartile
        HuffCum(2, 0) = 0.0
        HuffCum(2, 1) = 2.29
        HuffCum(2, 2) = 4.82
        HuffCum(2, 3) = 7.78
        HuffCum(2, 4) = 11.33
        HuffCum(2, 5) = 15.79
        HuffCum(2, 6) = 21.39
        HuffCum(2, 7) = 28.41
        HuffCum(2, 8) = 36.44
        HuffCum(2, 9) = 45.29
        HuffCum(2, 10) = 54.35
        HuffCum(2, 11) = 62.38
        HuffCum(2, 12) = 69.76
        HuffCum(2, 13) = 75.48
        HuffCum(2, 14) = 80.38
        HuffCum(2, 15) = 84.7
        HuffCum(2, 16) = 87.81
        HuffCum(2, 17) = 90.22
        HuffCum(2, 18) = 92.17
        HuffCum(2, 19) = 93.81
        HuffCum(2, 20) = 95.29
        HuffCum(2, 21) = 96.57
        HuffCum(2, 22) = 97.74
        HuffCum(2, 23) = 98.84
        HuffCum(2, 24) = 100.0

        'Third Quartile
        HuffCum(3, 0) = 0.0
        HuffCum(3, 1) = 2.05
        HuffCum(3, 2) = 4.31
        HuffCum(3, 3) = 6.67
        HuffCum(3, 4) = 9.12
        HuffCum(3, 5) = 11.71
        HuffCum(3, 6) = 14.36
        HuffCum(3, 7) = 16.91
        HuffCum(3, 8) = 19.64
        HuffCum(3, 9) = 22.78
        HuffCum(3, 10) = 26.33
        HuffCum(3, 11) = 30.93
        HuffCum(3, 12) = 36.35
        HuffCum(3, 13) = 43.92
        HuffCum(3, 14) = 52.11
        HuffCum(3, 15) = 61.02
        HuffCum(3, 16) = 69.89
        HuffCum(3, 17) = 78.19
        HuffCum(3, 18) = 84.92
        HuffCum(3, 19) = 89.74
        HuffCum(3, 20) = 93.11
        HuffCum(3, 21) = 95.34
        HuffCum(3, 22) = 97.06
        HuffCum(3, 23) = 98.56
        HuffCum(3, 24) = 100.0

        'Fourth Quartile
        HuffCum(4, 0) = 0.0
        HuffCum(4, 1) = 2.31
        HuffCum(4, 2) = 4.79
        HuffCum(4, 3) = 7.12
        HuffCum(4, 4) = 9.78
        HuffCum(4, 5) = 12.53
        HuffCum(4, 6) = 15.23
        HuffCum(4, 7) = 17.91
        HuffCum(4, 8) = 20.33
        HuffCum(4, 9) = 22.83
        HuffCum(4, 10) = 25.41
        HuffCum(4, 11) = 28.35
        HuffCum(4, 12) = 31.25
        HuffCum(4, 13) = 33.9
        HuffCum(4, 14) = 36.33
        HuffCum(4, 15) = 38.61
        HuffCum(4, 16) = 41.24
        HuffCum(4, 17) = 45.08
        HuffCum(4, 18) = 51.29
        HuffCum(4, 19) = 59.31
        HuffCum(4, 20) = 69.19
        HuffCum(4, 21) = 80.05
        HuffCum(4, 22) = 89.71
        HuffCum(4, 23) = 96.04
        HuffCum(4, 24) = 100.0

    End Sub
    ''' <summary>
    ''' Distributes each Y column's storm total over q time steps using the Quartile row of HuffCum.
    ''' LoadHuffData must have run first, and Quartile must lie within 0 to 4 or the table read
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Public Sub Huff(Quartile As Integer)

        Dim q As Integer
        Dim w As Single
        Dim I As Single
        Dim yt1 As Single
        Dim yt2 As Single
        Dim xt1 As Single
        Dim yt As Single

        ' Clears the whole slice for StormIndex, including steps beyond q. A shorter storm
        ' therefore keeps no values from an earlier run, and Pt at step 0 is zero for the first
        ' difference below.
        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next
        Next

        ' Number of time steps, converted to Integer with VB's round-half-to-even rule. For
        ' example, StmDur 2 with Dur 5 gives 24, and StmDur 1.5 with Dur 10 gives 9. q must not
        ' exceed Pts, the upper step bound cleared above, or the writes to Pt fail. A q of 0 or
        ' less skips the inner loop and leaves the slice at zero.
        q = StmDur(StormIndex) * 60 / Dur
        ' Width of each of the 24 curve segments in percent of duration, about 4.1667.
        w = 100 / 24

        ' Each Y column uses the same curve shape, scaled by its own Precip total.
        For Y = 0 To Idf
            For X = 1 To q
                I = X / q * 100

                'locate position on huff curve
                Select Case I
                    ' Cases are tested in order and the first match wins, so a value exactly on a
                    ' boundary k*w takes the lower segment. The curve is continuous there, so
                    ' either segment gives the same value. Example with Quartile 1 and q = 10:
                    ' step 1 gives I = 10, which falls in the third case (8.333 to 12.5). Then yt
                    ' = 17.73 + (28.11 - 17.73) / 4.1667 * (10 - 8.333) ≈ 21.88 percent of the
                    ' total.
                    Case 0 To w
                        yt1 = HuffCum(Quartile, 0)
                        yt2 = HuffCum(Quartile, 1)
                        xt1 = 0
                    Case w To w * 2
                        yt1 = HuffCum(Quartile, 1)
                        yt2 = HuffCum(Quartile, 2)
                        xt1 = w
                    Case w * 2 To w * 3
                        yt1 = HuffCum(Quartile, 2)
                        yt2 = HuffCum(Quartile, 3)
                        xt1 = w * 2
                    Case w * 3 To w * 4
                        yt1 = HuffCum(Quartile, 3)
                        yt2 = HuffCum(Quartile, 4)
                        xt1 = w * 3
                    Case w * 4 To w * 5
                        yt1 = HuffCum(Quartile, 4)
                        yt2 = HuffCum(Quartile, 5)
                        xt1 = w * 4
                    Case w * 5 To w * 6
                        yt1 = HuffCum(Quartile, 5)
                        yt2 = HuffCum(Quartile, 6)
                        xt1 = w * 5
                    Case w * 6 To w * 7
                        yt1 = HuffCum(Quartile, 6)
                        yt2 = HuffCum(Quartile, 7)
                        xt1 = w * 6
                    Case w * 7 To w * 8
                        yt1 = HuffCum(Quartile, 7)
                        yt2 = HuffCum(Quartile, 8)
                        xt1 = w * 7
                    Case w * 8 To w * 9
                        yt1 = HuffCum(Quartile, 8)
                        yt2 = HuffCum(Quartile, 9)
                        xt1 = w * 8
                    Case w * 9 To w * 10
                        yt1 = HuffCum(Quartile, 9)
                        yt2 = HuffCum(Quartile, 10)
                        xt1 = w * 9
                    Case w * 10 To w * 11
                        yt1 = HuffCum(Quartile, 10)
                        yt2 = HuffCum(Quartile, 11)
                        xt1 = w * 10
                    Case w * 11 To w * 12
                        yt1 = HuffCum(Quartile, 11)
                        yt2 = HuffCum(Quartile, 12)
                        xt1 = w * 11
                    Case w * 12 To w * 13
                        yt1 = HuffCum(Quartile, 12)
                        yt2 = HuffCum(Quartile, 13)
                        xt1 = w * 12
                    Case w * 13 To w * 14
                        yt1 = HuffCum(Quartile, 13)
                        yt2 = HuffCum(Quartile, 14)
                        xt1 = w * 13
                    Case w * 14 To w * 15
                        yt1 = HuffCum(Quartile, 14)
                        yt2 = HuffCum(Quartile, 15)
                        xt1 = w * 14
                    Case w * 15 To w * 16
                        yt1 = HuffCum(Quartile, 15)
                        yt2 = HuffCum(Quartile, 16)
                        xt1 = w * 15
                    Case w * 16 To w * 17
                        yt1 = HuffCum(Quartile, 16)
                        yt2 = HuffCum(Quartile, 17)
                        xt1 = w * 16
                    Case w * 17 To w * 18
                        yt1 = HuffCum(Quartile, 17)
                        yt2 = HuffCum(Quartile, 18)
                        xt1 = w * 17
                    Case w * 18 To w * 19
                        yt1 = HuffCum(Quartile, 18)
                        yt2 = HuffCum(Quartile, 19)
                        xt1 = w * 18
                    Case w * 19 To w * 20
                        yt1 = HuffCum(Quartile, 19)
                        yt2 = HuffCum(Quartile, 20)
                        xt1 = w * 19
                    Case w * 20 To w * 21
                        yt1 = HuffCum(Quartile, 20)
                        yt2 = HuffCum(Quartile, 21)
                        xt1 = w * 20
                    Case w * 21 To w * 22
                        yt1 = HuffCum(Quartile, 21)
                        yt2 = HuffCum(Quartile, 22)
                        xt1 = w * 21
                    Case w * 22 To w * 23
                        yt1 = HuffCum(Quartile, 22)
                        yt2 = HuffCum(Quartile, 23)
                        xt1 = w * 22
                    Case Is > w * 23
                        yt1 = HuffCum(Quartile, 23)
                        yt2 = HuffCum(Quartile, 24)
                        xt1 = w * 23
                End Select

                'interpolate cumulative percentage on the curve
                yt = yt1 + (yt2 - yt1) / w * (I - xt1)

                'get cumulative rainfall
                Pt(StormIndex, X, Y) = yt * Precip(StormIndex, Y) * 0.01
                ' Per-step increment, equal to the current cumulative depth minus the previous
                ' step's. At X = 1 the previous value is the zero written by the clearing loop, so
                ' the first increment equals the first cumulative value. The increments over X = 1
                ' to q sum to the depth at X = q.
                Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y)

            Next
        Next

    End Sub
    ''' <summary>
    ''' Same procedure as Huff, but reads the 11-point curve IndyHuffCum(Zn, Quartile, k) filled by
    ''' LoadIndyHuffData, which must have run first. That table only allows Zn 0 to 4 and Quartile 0
    ''' to 3, and index 0 of either holds only zeros.
    ''' </summary>
    Public Sub IndyHuff(Zn As Integer, Quartile As Integer)

        Dim q As Integer
        Dim w As Single
        Dim I As Single
        Dim yt1 As Single
        Dim yt2 As Single
        Dim xt1 As Integer
        Dim yt As Single

        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next
        Next

        ' Step count is computed and bounded exactly as in Huff.
        q = StmDur(StormIndex) * 60 / Dur
        ' Ten segments of 10 percent of duration each, so the breakpoints below are fixed integers
        ' and xt1 can be an Integer.
        w = 10

        For Y = 0 To Idf
            For X = 1 To q
                I = X / q * 100

                'locate position on huff curve
                Select Case I
                    ' Example with Zn 1, Quartile 2 and q = 4: step 1 gives I = 25, matched by the
                    ' third case. Then yt = 18.13 + (35.85 - 18.13) / 10 * (25 - 20) = 26.99
                    ' percent. Step 4 gives I = 100 in the last case, so yt = 100. A value exactly
                    ' on a multiple of 10 takes the lower case, which yields the same value.
                    Case 0 To 10
                        yt1 = IndyHuffCum(Zn, Quartile, 0)
                        yt2 = IndyHuffCum(Zn, Quartile, 1)
                        xt1 = 0
                    Case 10 To 20
                        yt1 = IndyHuffCum(Zn, Quartile, 1)
                        yt2 = IndyHuffCum(Zn, Quartile, 2)
                        xt1 = 10
                    Case 20 To 30
                        yt1 = IndyHuffCum(Zn, Quartile, 2)
                        yt2 = IndyHuffCum(Zn, Quartile, 3)
                        xt1 = 20
                    Case 30 To 40
                        yt1 = IndyHuffCum(Zn, Quartile, 3)
                        yt2 = IndyHuffCum(Zn, Quartile, 4)
                        xt1 = 30
                    Case 40 To 50
                        yt1 = IndyHuffCum(Zn, Quartile, 4)
                        yt2 = IndyHuffCum(Zn, Quartile, 5)
                        xt1 = 40
                    Case 50 To 60
                        yt1 = IndyHuffCum(Zn, Quartile, 5)
                        yt2 = IndyHuffCum(Zn, Quartile, 6)
                        xt1 = 50
                    Case 60 To 70
                        yt1 = IndyHuffCum(Zn, Quartile, 6)
                        yt2 = IndyHuffCum(Zn, Quartile, 7)
                        xt1 = 60
                    Case 70 To 80
                        yt1 = IndyHuffCum(Zn, Quartile, 7)
                        yt2 = IndyHuffCum(Zn, Quartile, 8)
                        xt1 = 70
                    Case 80 To 90
                        yt1 = IndyHuffCum(Zn, Quartile, 8)
                        yt2 = IndyHuffCum(Zn, Quartile, 9)
                        xt1 = 80
                    Case Is > 90
                        yt1 = IndyHuffCum(Zn, Quartile, 9)
                        yt2 = IndyHuffCum(Zn, Quartile, 10)
                        xt1 = 90
                End Select

                'interpolate cumulative percentage on the curve
                yt = yt1 + (yt2 - yt1) / w * (I - xt1)

                'get cumulative rainfall
                Pt(StormIndex, X, Y) = yt * Precip(StormIndex, Y) * 0.01
                ' Same difference as in Huff; the zero at step 0 makes the first increment equal
                ' the first cumulative value.
                Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y)

            Next
        Next

    End Sub
    ''' <summary>
    ''' Fills IndyHuffCum with curves for zones 1 to 4 and quartiles 1 to 3. iz and iq select the
    ''' block, and the third index k holds the cumulative percentage after k tenths of the storm
    ''' duration. Every block rises from 0 to 100 without decreasing.
    ''' </summary>
    Public Sub LoadIndyHuffData()

        ' ReDim without Preserve rebuilds the array on each call. The bounds allow a zone index up
        ' to 4 but a quartile only up to 3, so IndyHuff with Quartile 4 fails with
        ' IndexOutOfRangeException. The unassigned zone 0 and quartile 0 blocks stay zero.
        ReDim IndyHuffCum(4, 3, 10)
        Dim iz As Integer = 0
        Dim iq As Integer = 0

        iz = 1
        iq = 1
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 20.0
        IndyHuffCum(iz, iq, 2) = 40.8
        IndyHuffCum(iz, iq, 3) = 54.95
        IndyHuffCum(iz, iq, 4) = 62.5
        IndyHuffCum(iz, iq, 5) = 68.75
        IndyHuffCum(iz, iq, 6) = 76.67
        IndyHuffCum(iz, iq, 7) = 83.05
        IndyHuffCum(iz, iq, 8) = 89.7
        IndyHuffCum(iz, iq, 9) = 95.0
        IndyHuffCum(iz, iq, 10) = 100.0
        iq = 2
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 6.5
        IndyHuffCum(iz, iq, 2) = 18.13
        IndyHuffCum(iz, iq, 3) = 35.85
        IndyHuffCum(iz, iq, 4) = 52.94
        IndyHuffCum(iz, iq, 5) = 67.86
        IndyHuffCum(iz, iq, 6) = 76.52
        IndyHuffCum(iz, iq, 7) = 83.81
        IndyHuffCum(iz, iq, 8) = 90.67
        IndyHuffCum(iz, iq, 9) = 95.89
        IndyHuffCum(iz, iq, 10) = 100.0
        iq = 3
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 5.26
        IndyHuffCum(iz, iq, 2) = 11.55
        IndyHuffCum(iz, iq, 3) = 17.06
        IndyHuffCum(iz, iq, 4) = 24.24
        IndyHuffCum(iz, iq, 5) = 37.78
        IndyHuffCum(iz, iq, 6) = 58.33
        IndyHuffCum(iz, iq, 7) = 78.03
        IndyHuffCum(iz, iq, 8) = 88.68
        IndyHuffCum(iz, iq, 9) = 95.29
        IndyHuffCum(iz, iq, 10) = 100.0

        iz = 2
        iq = 1
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 22.82
        IndyHuffCum(iz, iq, 2) = 44.69
        IndyHuffCum(iz, iq, 3) = 57.11
        IndyHuffCum(iz, iq, 4) = 65.33
        IndyHuffCum(iz, iq, 5) = 71.43
        IndyHuffCum(iz, iq, 6) = 78.15
        IndyHuffCum(iz, iq, 7) = 84.66
        IndyHuffCum(iz, iq, 8) = 90.0
        IndyHuffCum(iz, iq, 9) = 95.36
        IndyHuffCum(iz, iq, 10) = 100.0
        iq = 2
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 6.28
        IndyHuffCum(iz, iq, 2) = 17.33
        IndyHuffCum(iz, iq, 3) = 33.33
        IndyHuffCum(iz, iq, 4) = 53.09
        IndyHuffCum(iz, iq, 5) = 69.57
        IndyHuffCum(iz, iq, 6) = 78.57
        IndyHuffCum(iz, iq, 7) = 85.6
        IndyHuffCum(iz, iq, 8) = 91.72
        IndyHuffCum(iz, iq, 9) = 96.5
        IndyHuffCum(iz, iq, 10) = 100.0
        iq = 3
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 5.13
        IndyHuffCum(iz, iq, 2) = 11.11
        IndyHuffCum(iz, iq, 3) = 16.67
        IndyHuffCum(iz, iq, 4) = 25.44
        IndyHuffCum(iz, iq, 5) = 37.93
        IndyHuffCum(iz, iq, 6) = 57.39
        IndyHuffCum(iz, iq, 7) = 77.44
        IndyHuffCum(iz, iq, 8) = 88.54
        IndyHuffCum(iz, iq, 9) = 95.88
        IndyHuffCum(iz, iq, 10) = 100.0

        iz = 3
        iq = 1
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 20.0
        IndyHuffCum(iz, iq, 2) = 41.11
        IndyHuffCum(iz, iq, 3) = 54.83
        IndyHuffCum(iz, iq, 4) = 62.0
        IndyHuffCum(iz, iq, 5) = 68.42
        IndyHuffCum(iz, iq, 6) = 75.0
        IndyHuffCum(iz, iq, 7) = 81.62
        IndyHuffCum(iz, iq, 8) = 87.5
        IndyHuffCum(iz, iq, 9) = 93.75
        IndyHuffCum(iz, iq, 10) = 100.0
        iq = 2
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 6.67
        IndyHuffCum(iz, iq, 2) = 17.14
        IndyHuffCum(iz, iq, 3) = 34.17
        IndyHuffCum(iz, iq, 4) = 52.18
        IndyHuffCum(iz, iq, 5) = 66.67
        IndyHuffCum(iz, iq, 6) = 76.36
        IndyHuffCum(iz, iq, 7) = 84.29
        IndyHuffCum(iz, iq, 8) = 90.0
        IndyHuffCum(iz, iq, 9) = 95.56
        IndyHuffCum(iz, iq, 10) = 100.0
        iq = 3
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 6.0
        IndyHuffCum(iz, iq, 2) = 12.23
        IndyHuffCum(iz, iq, 3) = 18.86
        IndyHuffCum(iz, iq, 4) = 26.15
        IndyHuffCum(iz, iq, 5) = 38.46
        IndyHuffCum(iz, iq, 6) = 57.23
        IndyHuffCum(iz, iq, 7) = 76.11
        IndyHuffCum(iz, iq, 8) = 87.69
        IndyHuffCum(iz, iq, 9) = 95.08
        IndyHuffCum(iz, iq, 10) = 100.0

        iz = 4
        iq = 1
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 20.0
        IndyHuffCum(iz, iq, 2) = 40.0
        IndyHuffCum(iz, iq, 3) = 51.67
        IndyHuffCum(iz, iq, 4) = 60.89
        IndyHuffCum(iz, iq, 5) = 67.35
        IndyHuffCum(iz, iq, 6) = 75.0
        IndyHuffCum(iz, iq, 7) = 80.83
        IndyHuffCum(iz, iq, 8) = 86.67
        IndyHuffCum(iz, iq, 9) = 92.89
        IndyHuffCum(iz, iq, 10) = 100.0
        iq = 2
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 7.5
        IndyHuffCum(iz, iq, 2) = 18.57
        IndyHuffCum(iz, iq, 3) = 34.0
        IndyHuffCum(iz, iq, 4) = 52.43
        IndyHuffCum(iz, iq, 5) = 66.67
        IndyHuffCum(iz, iq, 6) = 75.17
        IndyHuffCum(iz, iq, 7) = 82.32
        IndyHuffCum(iz, iq, 8) = 89.89
        IndyHuffCum(iz, iq, 9) = 94.78
        IndyHuffCum(iz, iq, 10) = 100.0
        iq = 3
        IndyHuffCum(iz, iq, 0) = 0.0
        IndyHuffCum(iz, iq, 1) = 7.0
        IndyHuffCum(iz, iq, 2) = 13.33
        IndyHuffCum(iz, iq, 3) = 20.0
        IndyHuffCum(iz, iq, 4) = 27.5
        IndyHuffCum(iz, iq, 5) = 39.13
        IndyHuffCum(iz, iq, 6) = 58.46
        IndyHuffCum(iz, iq, 7) = 75.98
        IndyHuffCum(iz, iq, 8) = 86.79
        IndyHuffCum(iz, iq, 9) = 94.17
        IndyHuffCum(iz, iq, 10) = 100.0

    End Sub

End Module
