' Builds each built-in storm's rainfall time series into shared arrays indexed by storm, time step
' and a Y column. BuildStormArrays walks every storm number and dispatches to a generator routine,
' which reads the shared StormIndex to know which storm it is filling. SCS6hr is one such
' generator: it turns a table of cumulative percentages into cumulative depths (Pt) and per-step
' increments (Pr) for every column. Afterwards StormIndex is left pointing at the first active
' storm.
Imports System.Math
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid


Partial Module StormMod

#Region "Storm Time Series Pts"

    ''' <summary>
    ''' Rebuilds the Pt/Pr series for storms 1 to NoStorms in order. SCS6hr takes no storm argument
    ''' and indexes everything by StormIndex, so this loop's current value selects the storm being
    ''' filled. Several storm numbers share one routine, sometimes with different arguments. Because
    ''' the loop leaves StormIndex changed, the code after it resets StormIndex to a valid
    ''' selection.
    ''' </summary>
    Public Sub BuildStormArrays()
        'Called whenever a new program is run or project is accessed
        'Ensures these arrays don't get overwritten and that storms' hyets are easily recalled

        'Building all built-in Storm time series...

        For StormIndex = 1 To NoStorms
            ' Forces column 0's depth to 1 before the generator runs. In SCS6hr this makes column
            ' 0 hold the pattern as plain fractions of the total, e.g. Ph = 70.5 gives Pt = 70.5 *
            ' 1 * 0.01 = 0.705.
            Precip(StormIndex, 0) = 1
            ' Only storm numbers 1 to 88 have a case. Any other number falls through and builds
            ' nothing for that storm.
            Select Case StormIndex
                Case 1
                    SCS6hr()
                Case 2
                    SCSStorms()
                Case 3
                    SCSStorms()
                Case 4
                    SCSStorms()
                Case 5
                    Type2FL()
                Case 6
                    SCSStorms()
                Case 7
                    SyntheticStorms()
                Case 8
                    SyntheticStorms()
                Case 9
                    SyntheticStorms()
                Case 10
                    SyntheticStorms()
                Case 11
                    SyntheticStorms()
                Case 12
                    SyntheticStorms()
                Case 13
                    Huff(1)
                Case 14
                    Huff(1)
                Case 15
                    Huff(1)
                Case 16
                    Huff(1)
                Case 17
                    Huff(2)
                Case 18
                    Huff(2)
                Case 19
                    Huff(3)
                Case 20
                    Huff(3)
                ' Storms 21 to 30 all share CustomStorm with no argument, so they are told apart
                ' only by StormIndex.
                Case 21 To 30
                    CustomStorm()
                Case 31
                    IndyHuff(1, 1)
                Case 32
                    IndyHuff(1, 1)
                Case 33
                    IndyHuff(1, 1)
                Case 34
                    IndyHuff(1, 1)
                Case 35
                    IndyHuff(1, 1)
                Case 36
                    IndyHuff(1, 2)
                Case 37
                    IndyHuff(1, 3)
                Case 38
                    IndyHuff(2, 1)
                Case 39
                    IndyHuff(2, 1)
                Case 40
                    IndyHuff(2, 1)
                Case 41
                    IndyHuff(2, 1)
                Case 42
                    IndyHuff(2, 1)
                Case 43
                    IndyHuff(2, 2)
                Case 44
                    IndyHuff(2, 3)
                Case 45
                    IndyHuff(3, 1)
                Case 46
                    IndyHuff(3, 1)
                Case 47
                    IndyHuff(3, 1)
                Case 48
                    IndyHuff(3, 1)
                Case 49
                    IndyHuff(3, 1)
                Case 50
                    IndyHuff(3, 2)
                Case 51
                    IndyHuff(3, 3)
                Case 52
                    IndyHuff(4, 1)
                Case 53
                    IndyHuff(4, 1)
                Case 54
                    IndyHuff(4, 1)
                Case 55
                    IndyHuff(4, 1)
                Case 56
                    IndyHuff(4, 1)
                Case 57
                    IndyHuff(4, 2)
                Case 58
                    IndyHuff(4, 3)
                Case 59
                    NJDEP()
                ' These calls pass the storm number explicitly, as well as leaving it in
                ' StormIndex.
                Case 60 To 79
                    NewNRCS(StormIndex)
                Case 80 To 84
                    FLStorms(StormIndex, 6)
                Case 85
                    FLStorms(StormIndex, 30)
                Case 86
                    FLStorms(StormIndex, 6)
                Case 87
                    AustinStorms(StormIndex)
                Case 88
                    AustinStorms(StormIndex)
            End Select
        Next

        ' Selects the lowest-numbered storm whose ActiveStorm flag is True. If none is flagged,
        ' StormIndex stays at 1.
        StormIndex = 1
        For X = 1 To NoStorms
            If ActiveStorm(X) = True Then
                StormIndex = X
                Exit For
            End If
        Next

        ' Cleared on every rebuild, regardless of which storm ends up selected.
        FIndex = 0

    End Sub

#End Region

#Region "Rainfall Time Series Subs"

    ''' <summary>
    ''' Fills Pt and Pr for storm StormIndex from a table of cumulative percentages tabulated at
    ''' every 2% of the storm duration. D = Round(StmDur * 60 / Dur) gives the number of steps, e.g.
    ''' StmDur = 6 and Dur = 5 give D = 72. If D is 0, the step loop never runs and the series stay
    ''' all zero.
    ''' </summary>
    Sub SCS6hr()

        ' All five are Single in VB.NET, so Dist keeps its fractional part, e.g. 1/72*100 =
        ' 1.3889.
        Dim R, Dist, Ph, Ph1, Ph2 As Single
        Dim D, H As Integer

        ' Clears every step up to Pts in every column. This makes Pt(X - 1) read 0 for the first
        ' step, and leaves steps beyond D at zero when the storm is shorter than the array.
        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next
        Next

        'Break the storm duration into time steps
        D = Round(StmDur(StormIndex) * 60 / Dur)
        ' R is the width of each table band in percent of duration, and is used as the
        ' interpolation divisor below.
        R = 2

        ' Each Y column gets the same time pattern, scaled by that column's total depth
        ' Precip(StormIndex, Y).
        For Y = 0 To Idf
            For X = 1 To D
                ' Dist is the percent of the duration elapsed at the end of step X. For example, X
                ' = 36 with D = 72 gives 50, and X = D always gives 100.
                Dist = X / D * 100

                ' Neighbouring ranges share their end points, and Select Case takes the first
                ' match. A boundary value such as Dist = 2 therefore uses the lower band (Case 0
                ' To 2). Because each band's Ph2 equals the next band's Ph1, both bands give the
                ' same value there, so the curve stays continuous.
                Select Case Dist
                    Case 0 To 2
                        Ph1 = 0
                        Ph2 = 0.8
                        H = 0
                    Case 2 To 4
                        Ph1 = 0.8
                        Ph2 = 1.62
                        H = 2
                    Case 4 To 6
                        Ph1 = 1.62
                        Ph2 = 2.46
                        H = 4
                    Case 6 To 8
                        Ph1 = 2.46
                        Ph2 = 3.33
                        H = 6
                    Case 8 To 10
                        Ph1 = 3.33
                        Ph2 = 4.25
                        H = 8
                    Case 10 To 12
                        Ph1 = 4.25
                        Ph2 = 5.24
                        H = 10
                    Case 12 To 14
                        Ph1 = 5.24
                        Ph2 = 6.3
                        H = 12
                    Case 14 To 16
                        Ph1 = 6.3
                        Ph2 = 7.43
                        H = 14
                    Case 16 To 18
                        Ph1 = 7.43
                        Ph2 = 8.63
                        H = 16
                    Case 18 To 20
                        Ph1 = 8.63
                        Ph2 = 9.9
                        H = 18
                    Case 20 To 22
                        Ph1 = 9.9
                        Ph2 = 11.24
                        H = 20
                    Case 22 To 24
                        Ph1 = 11.24
                        Ph2 = 12.65
                        H = 22
                    Case 24 To 26
                        Ph1 = 12.65
                        Ph2 = 14.2
                        H = 24
                    Case 26 To 28
                        Ph1 = 14.2
                        Ph2 = 15.95
                        H = 26
                    Case 28 To 30
                        Ph1 = 15.95
                        Ph2 = 18
                        H = 28
                    Case 30 To 32
                        Ph1 = 18
                        Ph2 = 20.5
                        H = 30
                    Case 32 To 34
                        Ph1 = 20.5
                        Ph2 = 25.5
                        H = 32
                    Case 34 To 36
                        Ph1 = 25.5
                        Ph2 = 34.5
                        H = 34
                    Case 36 To 38
                        Ph1 = 34.5
                        Ph2 = 43.7
                        H = 36
                    Case 38 To 40
                        Ph1 = 43.7
                        Ph2 = 53
                        H = 38
                    Case 40 To 42
                        Ph1 = 53
                        Ph2 = 60.3
                        H = 40
                    Case 42 To 44
                        Ph1 = 60.3
                        Ph2 = 63.3
                        H = 42
                    Case 44 To 46
                        Ph1 = 63.3
                        Ph2 = 66
                        H = 44
                    Case 46 To 48
                        Ph1 = 66
                        Ph2 = 68.4
                        H = 46
                    Case 48 To 50
                        Ph1 = 68.4
                        Ph2 = 70.5
                        H = 48
                    Case 50 To 52
                        Ph1 = 70.5
                        Ph2 = 72.4
                        H = 50
                    Case 52 To 54
                        Ph1 = 72.4
                        Ph2 = 74.2
                        H = 52
                    Case 54 To 56
                        Ph1 = 74.2
                        Ph2 = 75.9
                        H = 54
                    Case 56 To 58
                        Ph1 = 75.9
                        Ph2 = 77.5
                        H = 56
                    Case 58 To 60
                        Ph1 = 77.5
                        Ph2 = 79
                        H = 58
                    Case 60 To 62
                        Ph1 = 79
                        Ph2 = 80.43
                        H = 60
                    Case 62 To 64
                        Ph1 = 80.43
                        Ph2 = 81.8
                        H = 62
                    Case 64 To 66
                        Ph1 = 81.8
                        Ph2 = 83.12
                        H = 64
                    Case 66 To 68
                        Ph1 = 83.12
                        Ph2 = 84.39
                        H = 66
                    Case 68 To 70
                        Ph1 = 84.39
                        Ph2 = 85.61
                        H = 68
                    Case 70 To 72
                        Ph1 = 85.61
                        Ph2 = 86.78
                        H = 70
                    Case 72 To 74
                        Ph1 = 86.78
                        Ph2 = 87.9
                        H = 72
                    Case 74 To 76
                        Ph1 = 87.9
                        Ph2 = 88.98
                        H = 74
                    Case 76 To 78
                        Ph1 = 88.98
                        Ph2 = 90.02
                        H = 76
                    Case 78 To 80
                        Ph1 = 90.02
                        Ph2 = 91.03
                        H = 78
                    Case 80 To 82
                        Ph1 = 91.03
                        Ph2 = 92.01
                        H = 80
                    Case 82 To 84
                        Ph1 = 92.01
                        Ph2 = 92.97
                        H = 82
                    Case 84 To 86
                        Ph1 = 92.97
                        Ph2 = 93.91
                        H = 84
                    Case 86 To 88
                        Ph1 = 93.91
                        Ph2 = 94.83
                        H = 86
                    Case 88 To 90
                        Ph1 = 94.83
                        Ph2 = 95.73
                        H = 88
                    Case 90 To 92
                        Ph1 = 95.73
                        Ph2 = 96.61
                        H = 90
                    Case 92 To 94
                        Ph1 = 96.61
                        Ph2 = 97.47
                        H = 92
                    Case 94 To 96
                        Ph1 = 97.47
                        Ph2 = 98.32
                        H = 94
                    Case 96 To 98
                        Ph1 = 98.32
                        Ph2 = 99.16
                        H = 96
                    ' Catches everything above 98, including 100 at the last step. Exactly 98 was
                    ' already taken by Case 96 To 98.
                    Case Is > 98
                        Ph1 = 99.16
                        Ph2 = 100
                        H = 98
                End Select

                ' Linear interpolation within the 2%-wide band, with H as the band's start.
                ' Example: Dist = 50 picks Case 48 To 50 and gives 68.4 + (70.5 - 68.4) / 2 * (50
                ' - 48) = 70.5. Dist = 100 gives 99.16 + 0.84 / 2 * 2 = 100, so the last step
                ' always reaches the full depth.
                Ph = Ph1 + (Ph2 - Ph1) / R * (Dist - H)

                ' Converts the cumulative percent into cumulative depth for this column. Example:
                ' 70.5% of a Precip value of 4 gives 2.82.
                Pt(StormIndex, X, Y) = Ph * Precip(StormIndex, Y) * 0.01
                ' The increment for step X is the difference from the previous cumulative value.
                ' This relies on X running upward from 1, so Pt(X - 1) is already set, or is 0
                ' from the reset at X = 1.
                Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y)

            Next
        Next
    End Sub

#End Region


End Module
