' Builds rainfall time series for the storm at StormIndex. Type2FL and HuffOld each zero that
' storm's Pt and Pr slices and split the storm into TEnd steps of Dur minutes. For every Idf
' column they turn each step into a percent of storm time and interpolate a cumulative-percent
' curve at that point. They scale the result by that column's Precip into cumulative depth (Pt)
' and take per-step depth (Pr) as the difference from the prior step. Type2FL keeps its 48-segment
' curve inline, while HuffOld reads a 20-segment row of HuffCum, which LoadHuffDataOld must have
' filled first.
Partial Module StormMod

#Region "Storm Distributions"

    ''' <summary>
    ''' The cumulative curve has 48 equal segments of time, each given by its start percent and the
    ''' cumulative percent at its two ends.
    ''' </summary>
    Public Sub Type2FL()
        'Initialize
        For Y = 0 To Idf
            ' Clearing runs through Pts, not just TEnd, so every step past the storm's end stays
            ' at zero depth.
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next X
        Next Y
        'Compute Pt
        Dim TEnd As Integer
        Dim T As Single
        Dim R As Single
        Dim Slope As Single
        Dim Y1 As Single
        Dim Y2 As Single
        Dim X1 As Single
        ' The quotient of storm hours in minutes over the step length is rounded to an Integer on
        ' assignment. For example, 24 hours at Dur = 15 gives 96 steps. A TEnd of 0 skips the fill
        ' loop and leaves everything zero, and a zero Dur makes the conversion fail. TEnd must not
        ' exceed the second bound of Pt and Pr, or the writes below go out of range.
        TEnd = StmDur(StormIndex) * 60 / Dur
        ' Segment width in percent of storm time, 100 / 48.
        T = 2.08333
        For Y = 0 To Idf
            For X = 1 To TEnd
                ' X starts at 1, so R is always above 0 and reaches exactly 100 at the last step.
                R = X / TEnd * 100.0
                ' Select Case takes the first matching Case, so an R that falls on a shared bound,
                ' such as exactly 50.0, uses the lower segment. The value is the same either way,
                ' because the segments meet at the same cumulative percent.
                Select Case R
                    ' Worked case with TEnd = 96 and X = 1: R = 1.041667, which lands here, giving
                    ' 0 + 0.6 / 2.08333 × 1.041667 = 0.3 percent.
                    Case 0.0 To 2.08333 'T1
                        Y1 = 0.0
                        Y2 = 0.6
                        X1 = 0.0
                    Case 2.08333 To 4.16666 'T2
                        Y1 = 0.6
                        Y2 = 1.2
                        X1 = 2.08333
                    Case 4.1666 To 6.25 'T3
                        Y1 = 1.2
                        Y2 = 1.9
                        X1 = 4.1666
                    Case 6.25 To 8.3333 'T4
                        Y1 = 1.9
                        Y2 = 2.5
                        X1 = 6.25
                    Case 8.3333 To 10.4166 'T5
                        Y1 = 2.5
                        Y2 = 3.2
                        X1 = 8.3333
                    Case 10.4166 To 12.5 'T6
                        Y1 = 3.2
                        Y2 = 3.9
                        X1 = 10.4166
                    Case 12.5 To 14.5833 'T7
                        Y1 = 3.9
                        Y2 = 4.7
                        X1 = 12.5
                    Case 14.5833 To 16.666 'T8
                        Y1 = 4.7
                        Y2 = 5.4
                        X1 = 14.5833
                    Case 16.6666 To 18.75 'T9
                        Y1 = 5.4
                        Y2 = 6.2
                        X1 = 16.6666
                    Case 18.75 To 20.8333 'T10
                        Y1 = 6.2
                        Y2 = 7.1
                        X1 = 18.75
                    Case 20.8333 To 22.9166 'T11
                        Y1 = 7.1
                        Y2 = 8.0
                        X1 = 20.8333
                    Case 22.9166 To 25.0 'T12
                        Y1 = 8.0
                        Y2 = 8.9
                        X1 = 22.9166
                    Case 25.0 To 27.0833 'T13
                        Y1 = 8.9
                        Y2 = 9.9
                        X1 = 25.0
                    Case 27.0833 To 29.1666 'T14
                        Y1 = 9.9
                        Y2 = 11.0
                        X1 = 27.0833
                    Case 29.1666 To 31.25 'T15
                        Y1 = 11.0
                        Y2 = 12.2
                        X1 = 29.1666
                    Case 31.25 To 33.3333 'T16
                        Y1 = 12.2
                        Y2 = 13.4
                        X1 = 31.25
                    Case 33.3333 To 35.417 'T17
                        Y1 = 13.4
                        Y2 = 14.8
                        X1 = 33.3333
                    Case 35.417 To 37.5 'T18
                        Y1 = 14.8
                        Y2 = 16.4
                        X1 = 35.417
                    Case 37.5 To 39.5833 'T19
                        Y1 = 16.4
                        Y2 = 18.1
                        X1 = 37.5
                    Case 39.5833 To 41.6666 'T20
                        Y1 = 18.1
                        Y2 = 20.1
                        X1 = 39.5833
                    Case 41.6666 To 43.75 'T21
                        Y1 = 20.1
                        Y2 = 22.6
                        X1 = 41.6666
                    Case 43.75 To 45.8333 'T22
                        Y1 = 22.6
                        Y2 = 25.8
                        X1 = 43.75
                    Case 45.8333 To 47.9166 'T23
                        Y1 = 25.8
                        Y2 = 30.8
                        X1 = 45.8333
                    ' The steepest segment: about 30 percent of the total falls in the 2.08
                    ' percent of storm time just before the midpoint. With TEnd = 96 and X = 48, R
                    ' = 50 matches here and gives 30.8 + 29.9 / 2.08333 × 2.0834 ≈ 60.7 percent.
                    Case 47.9166 To 50.0 'T24
                        Y1 = 30.8
                        Y2 = 60.7
                        X1 = 47.9166
                    Case 50.0 To 52.0833 'T25
                        Y1 = 60.7
                        Y2 = 71.9
                        X1 = 50.0
                    Case 52.0833 To 54.1666 'T26
                        Y1 = 71.9
                        Y2 = 75.7
                        X1 = 52.0833
                    Case 54.1666 To 56.25 'T27
                        Y1 = 75.7
                        Y2 = 78.5
                        X1 = 54.1666
                    Case 56.25 To 58.3333 'T28
                        Y1 = 78.5
                        Y2 = 80.7
                        X1 = 56.25
                    Case 58.3333 To 60.4166 'T29
                        Y1 = 80.7
                        Y2 = 82.6
                        X1 = 58.3333
                    Case 60.4166 To 62.5 'T30
                        Y1 = 82.6
                        Y2 = 84.2
                        X1 = 60.4166
                    Case 62.5 To 64.5833 'T31
                        Y1 = 84.2
                        Y2 = 85.7
                        X1 = 62.5
                    Case 64.5833 To 66.6666 'T32
                        Y1 = 85.7
                        Y2 = 87.0
                        X1 = 64.5833
                    Case 66.6666 To 68.75 'T33
                        Y1 = 87.0
                        Y2 = 88.2
                        X1 = 66.6666
                    Case 68.75 To 70.8333 'T34
                        Y1 = 88.2
                        Y2 = 89.3
                        X1 = 68.75
                    Case 70.8333 To 72.9166 'T35
                        Y1 = 89.3
                        Y2 = 90.4
                        X1 = 70.8333
                    Case 72.9166 To 75.0 'T36
                        Y1 = 90.4
                        Y2 = 91.3
                        X1 = 72.9166
                    Case 75.0 To 77.0833 'T37
                        Y1 = 91.3
                        Y2 = 92.3
                        X1 = 75.0
                    Case 77.0833 To 79.1666 'T38
                        Y1 = 92.3
                        Y2 = 93.1
                        X1 = 77.0833
                    Case 79.1666 To 81.25 'T39
                        Y1 = 93.1
                        Y2 = 94.0
                        X1 = 79.1666
                    Case 81.25 To 83.3333 'T40
                        Y1 = 94.0
                        Y2 = 94.8
                        X1 = 81.25
                    Case 83.3333 To 85.4166 'T41
                        Y1 = 94.8
                        Y2 = 95.5
                        X1 = 83.333
                    Case 85.4166 To 87.5 'T42
                        Y1 = 95.5
                        Y2 = 96.2
                        X1 = 85.4166
                    Case 87.5 To 89.5833 'T43
                        Y1 = 96.2
                        Y2 = 96.9
                        X1 = 87.5
                    Case 89.5833 To 91.6666 'T44
                        Y1 = 96.9
                        Y2 = 97.6
                        X1 = 89.5833
                    Case 91.6666 To 93.75 'T45
                        Y1 = 97.6
                        Y2 = 98.3
                        X1 = 91.6666
                    Case 93.75 To 95.8333 'T46
                        Y1 = 98.3
                        Y2 = 98.9
                        X1 = 93.75
                    Case 95.8333 To 97.9166 'T47
                        Y1 = 98.9
                        Y2 = 99.5
                        X1 = 95.8333
                    ' This open-ended Case covers everything up to R = 100, where the
                    ' interpolation gives 99.5 + 0.5 = 100 percent, so Pt at the last step equals
                    ' the full Precip.
                    Case Is > 97.9166 'T48
                        Y1 = 99.5
                        Y2 = 100.0
                        X1 = 97.9166
                End Select
                ' Despite its name, Slope holds the interpolated cumulative percent, Y1 plus the
                ' segment's rise times the fraction of the segment elapsed.
                Slope = Y1 + (Y2 - Y1) / T * (R - X1)
                ' Percent becomes depth. For example, 0.3 percent of a Precip of 5 gives 0.015.
                Pt(StormIndex, X, Y) = Slope * Precip(StormIndex, Y) * 0.01
                ' At X = 1 this reads Pt at step 0, which the clearing loop set to zero, so the
                ' first increment equals the first cumulative value.
                Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Quartile selects a row of HuffCum. With the table from LoadHuffDataOld, only rows 1 to 4
    ''' hold curves; row 0 is all zeros and gives zero depth everywhere. An index past the array's
    ''' bounds fails.
    ''' </summary>
    Public Sub HuffOld(ByVal Quartile As Integer)
        'Initialize
        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next X
        Next Y
        'Compute Pt
        Dim TEnd As Integer
        Dim R As Single
        Dim Slope As Single
        Dim RT As Single
        Dim Y1 As Single
        Dim Y2 As Single
        Dim X1 As Integer
        ' Same step count as Type2FL: storm hours in minutes divided by Dur, rounded to an
        ' Integer.
        TEnd = StmDur(StormIndex) * 60 / Dur
        ' Segment width in percent of storm time: 20 segments of 5 percent, matching HuffCum
        ' indexes 0 to 20.
        RT = 5.0
        For Y = 0 To Idf
            For X = 1 To TEnd
                R = X / TEnd * 100.0
                ' Case ranges share their bounds, and the first match wins, so R = 10.0 uses the
                ' 5–10 segment and ends exactly at HuffCum index 2.
                Select Case R
                    ' Worked case with Quartile 1 and R = 7.5: the 5–10 Case applies, with Y1 =
                    ' 16, Y2 = 33 and X1 = 5. That gives 16 + 17 / 5 × 2.5 = 24.5 percent.
                    Case 0.0 To 5.0
                        Y1 = HuffCum(Quartile, 0)
                        Y2 = HuffCum(Quartile, 1)
                        X1 = 0.0
                    Case 5.0 To 10.0
                        Y1 = HuffCum(Quartile, 1)
                        Y2 = HuffCum(Quartile, 2)
                        X1 = 5
                    Case 10.0 To 15.0
                        Y1 = HuffCum(Quartile, 2)
                        Y2 = HuffCum(Quartile, 3)
                        X1 = 10
                    Case 15.0 To 20.0
                        Y1 = HuffCum(Quartile, 3)
                        Y2 = HuffCum(Quartile, 4)
                        X1 = 15
                    Case 20.0 To 25.0
                        Y1 = HuffCum(Quartile, 4)
                        Y2 = HuffCum(Quartile, 5)
                        X1 = 20
                    Case 25.0 To 30.0
                        Y1 = HuffCum(Quartile, 5)
                        Y2 = HuffCum(Quartile, 6)
                        X1 = 25
                    Case 30.0 To 35.0
                        Y1 = HuffCum(Quartile, 6)
                        Y2 = HuffCum(Quartile, 7)
                        X1 = 30
                    Case 35.0 To 40.0
                        Y1 = HuffCum(Quartile, 7)
                        Y2 = HuffCum(Quartile, 8)
                        X1 = 35
                    Case 40.0 To 45.0
                        Y1 = HuffCum(Quartile, 8)
                        Y2 = HuffCum(Quartile, 9)
                        X1 = 40
                    Case 45.0 To 50.0
                        Y1 = HuffCum(Quartile, 9)
                        Y2 = HuffCum(Quartile, 10)
                        X1 = 45
                    Case 50.0 To 55.0
                        Y1 = HuffCum(Quartile, 10)
                        Y2 = HuffCum(Quartile, 11)
                        X1 = 50
                    Case 55.0 To 60.0
                        Y1 = HuffCum(Quartile, 11)
                        Y2 = HuffCum(Quartile, 12)
                        X1 = 55
                    Case 60.0 To 65.0
                        Y1 = HuffCum(Quartile, 12)
                        Y2 = HuffCum(Quartile, 13)
                        X1 = 60
                    Case 65.0 To 70.0
                        Y1 = HuffCum(Quartile, 13)
                        Y2 = HuffCum(Quartile, 14)
                        X1 = 65
                    Case 70.0 To 75.0
                        Y1 = HuffCum(Quartile, 14)
                        Y2 = HuffCum(Quartile, 15)
                        X1 = 70
                    Case 75.0 To 80.0
                        Y1 = HuffCum(Quartile, 15)
                        Y2 = HuffCum(Quartile, 16)
                        X1 = 75
                    Case 80.0 To 85.0
                        Y1 = HuffCum(Quartile, 16)
                        Y2 = HuffCum(Quartile, 17)
                        X1 = 80
                    Case 85.0 To 90.0
                        Y1 = HuffCum(Quartile, 17)
                        Y2 = HuffCum(Quartile, 18)
                        X1 = 85
                    Case 90.0 To 95.0
                        Y1 = HuffCum(Quartile, 18)
                        Y2 = HuffCum(Quartile, 19)
                        X1 = 90
                    ' This open-ended Case covers the final 5 percent up to R = 100, where the
                    ' result is the row's last entry, 100 in the loaded table.
                    Case Is > 95.0
                        Y1 = HuffCum(Quartile, 19)
                        Y2 = HuffCum(Quartile, 20)
                        X1 = 95
                End Select
                ' Same interpolation as Type2FL. X1 is an Integer, which is safe here because
                ' every segment starts on a whole percent.
                Slope = Y1 + (Y2 - Y1) / RT * (R - X1)
                Pt(StormIndex, X, Y) = Slope * Precip(StormIndex, Y) * 0.01
                ' Step 0 of Pt was cleared above, so the first step's increment is its whole
                ' cumulative depth.
                Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Each of the four rows rises without ever falling from 0 to 100, so HuffOld's Pt never drops
    ''' and ends at the full Precip. Pr is then never negative whenever Precip isn't.
    ''' </summary>
    Public Sub LoadHuffDataOld()
        ' ReDim without Preserve discards any earlier contents and makes a fresh 0..4 by 0..20
        ' array. Row 0 is never assigned below and keeps its zeros.
        ReDim HuffCum(4, 20)
        ' Row 1 puts the most rain early, reaching 52 percent by a fifth of the storm.
        HuffCum(1, 0) = 0.0
        HuffCum(1, 1) = 16.0
        HuffCum(1, 2) = 33.0
        HuffCum(1, 3) = 43.0
        HuffCum(1, 4) = 52.0
        HuffCum(1, 5) = 60.0
        HuffCum(1, 6) = 66.0
        HuffCum(1, 7) = 71.0
        HuffCum(1, 8) = 75.0
        HuffCum(1, 9) = 79.0
        HuffCum(1, 10) = 82.0
        HuffCum(1, 11) = 84.0
        HuffCum(1, 12) = 86.0
        HuffCum(1, 13) = 88.0
        HuffCum(1, 14) = 90.0
        HuffCum(1, 15) = 92.0
        HuffCum(1, 16) = 94.0
        HuffCum(1, 17) = 96.0
        HuffCum(1, 18) = 97.0
        HuffCum(1, 19) = 98.0
        HuffCum(1, 20) = 100.0
        HuffCum(2, 0) = 0.0
        HuffCum(2, 1) = 3.0
        HuffCum(2, 2) = 8.0
        HuffCum(2, 3) = 12.0
        HuffCum(2, 4) = 16.0
        HuffCum(2, 5) = 22.0
        HuffCum(2, 6) = 29.0
        HuffCum(2, 7) = 39.0
        HuffCum(2, 8) = 51.0
        HuffCum(2, 9) = 62.0
        HuffCum(2, 10) = 70.0
        HuffCum(2, 11) = 76.0
        HuffCum(2, 12) = 81.0
        HuffCum(2, 13) = 85.0
        HuffCum(2, 14) = 88.0
        HuffCum(2, 15) = 91.0
        HuffCum(2, 16) = 93.0
        HuffCum(2, 17) = 95.0
        HuffCum(2, 18) = 97.0
        HuffCum(2, 19) = 98.0
        HuffCum(2, 20) = 100.0
        HuffCum(3, 0) = 0.0
        HuffCum(3, 1) = 3.0
        HuffCum(3, 2) = 6.0
        HuffCum(3, 3) = 9.0
        HuffCum(3, 4) = 12.0
        HuffCum(3, 5) = 15.0
        HuffCum(3, 6) = 19.0
        HuffCum(3, 7) = 23.0
        HuffCum(3, 8) = 27.0
        HuffCum(3, 9) = 32.0
        HuffCum(3, 10) = 38.0
        HuffCum(3, 11) = 45.0
        HuffCum(3, 12) = 57.0
        HuffCum(3, 13) = 70.0
        HuffCum(3, 14) = 79.0
        HuffCum(3, 15) = 85.0
        HuffCum(3, 16) = 89.0
        HuffCum(3, 17) = 92.0
        HuffCum(3, 18) = 95.0
        HuffCum(3, 19) = 97.0
        HuffCum(3, 20) = 100.0
        ' Row 4 puts the most rain late, holding only 45 percent at 70 percent of storm time and
        ' 72 percent at 85.
        HuffCum(4, 0) = 0.0
        HuffCum(4, 1) = 2.0
        HuffCum(4, 2) = 5.0
        HuffCum(4, 3) = 8.0
        HuffCum(4, 4) = 10.0
        HuffCum(4, 5) = 13.0
        HuffCum(4, 6) = 16.0
        HuffCum(4, 7) = 19.0
        HuffCum(4, 8) = 22.0
        HuffCum(4, 9) = 25.0
        HuffCum(4, 10) = 28.0
        HuffCum(4, 11) = 32.0
        HuffCum(4, 12) = 35.0
        HuffCum(4, 13) = 39.0
        HuffCum(4, 14) = 45.0
        HuffCum(4, 15) = 51.0
        HuffCum(4, 16) = 59.0
        HuffCum(4, 17) = 72.0
        HuffCum(4, 18) = 84.0
        HuffCum(4, 19) = 92.0
        HuffCum(4, 20) = 100.0
    End Sub

#End Region

End Module
