Imports System.Runtime.InteropServices


Partial Module StormMod

#Region "Distributions"
    ''' <summary>
    ''' Builds a balanced storm for each frequency column from IDF coefficients, then derives the
    ''' unit profile in column 0. For each frequency it turns the intensity formula into per-step
    ''' depth increments, ranks them largest first, lays the ranks out alternately around the middle
    ''' step, and turns them into running totals in Pt while Pr keeps the increments. It reads the
    ''' shared StormIndex, Dur, StmDur, Pts, Idf, IdfType and the Coeff arrays, writes only storm
    ''' StormIndex, and leaves the shared FIndex at 0.
    ''' </summary>
    Private Sub SyntheticStorms()
        'purpose: generate synthetic storm patterns based on 1 hour balanced storm
        'method: holds the entire precip depth in first hr, second largest in 
        '   24th hr, 3rd largest in 2nd hr, 4th largest in the 23rd hr.....
        Dim hrs As Integer
        ' Coefficients of the frequency being built, copied from the Coeff arrays at the top of
        ' each pass of the frequency loop.
        Dim xB, xD, xE, xF As Single
        ' Holds the increments sorted from largest down, with rank 1 at index 1; index 0 is the
        ' ceiling that the first ranking pass compares against.
        Dim MaxIncr() As Single
        ' Sized to Pts so every rank up to the capped hrs has a slot; the placement loops read up
        ' to MaxIncr(hrs).
        ReDim MaxIncr(Pts)
        ' Largest candidate found in one ranking pass; starting it at 0 means only positive
        ' increments can ever be ranked.
        Dim MaxVal As Single
        ' Rank placed at the current step; it counts down by 2 before the peak and up by 2 after
        ' it.
        Dim newx As Integer
        ' Last step filled before the peak, so the second placement loop knows where to resume.
        Dim newy As Integer
        ' Running total at the last nonzero step seen; after the frequency loop it is the divisor
        ' that scales column 0 to 1.
        Dim PeakInt As Single
        ' Frequency column whose cumulative curve is copied into column 0; 0 means no positive
        ' total was found.
        Dim PeakType As Integer

        ' Every frequency column, including 0, is cleared before the storm is rebuilt.
        For Y = 0 To Idf
            ' Step 0 is cleared too and never written later, so it stays the zero baseline that
            ' every running total and every Pr difference starts from.
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next X
        Next Y

        ' This is the number of steps in the storm: hours times 60, divided by the step length Dur
        ' in minutes, rounded to Integer. A 24 h storm with Dur = 60 gives 24, and with Dur = 15
        ' gives 96. It is capped at Pts - 1 so MaxIncr(hrs) and the step loops stay inside arrays
        ' sized to Pts.
        hrs = StmDur(StormIndex) * 60 / Dur
        ' Worked numbers with Pts = 100: an hrs of 98 is left alone, while 99 or 150 both become
        ' 99.
        If hrs > Pts - 2 Then
            hrs = Pts - 1
        End If

        ' Each pass builds one frequency column from 1 to Idf on its own, using only that column's
        ' coefficients; column 0 is filled after the loop. With Idf = 0 the body never runs.
        For FIndex = 1 To Idf

            'storm parameters
            xB = CoeffB(FIndex)
            xD = CoeffD(FIndex)
            xE = CoeffE(FIndex)
            ' Only the Powell branch reads xF; the FHA formula has no fourth coefficient.
            xF = CoeffF(FIndex)

            ' Cumulative depth at the previous step; reset to 0 for each frequency so the first
            ' increment equals the first cumulative depth.
            Dim altsum As Single = 0
            ' AltVal is the cumulative depth at the current step and LogT the natural log of its
            ' elapsed minutes.
            Dim AltVal, LogT As Single
            ' Any IdfType other than the exact string FHA, including an empty one, takes the
            ' Powell branch.
            If IdfType = "FHA" Then
                ' Both branches fill steps 1 to hrs only; steps past hrs keep the zeros from the
                ' clearing loop.
                For X = 1 To hrs
                    ' FHA intensity B / (t + D)^E per hour at t = X * Dur minutes, multiplied by t
                    ' / 60 hours, gives the cumulative depth to step X. Subtracting the previous
                    ' cumulative leaves this step's increment.
                    AltVal = xB / (X * Dur + xD) ^ xE * X * Dur / 60
                    ' Worked example with xB = 100, xD = 10, xE = 1 and Dur = 60: step 1 gives 100
                    ' / 70 * 1 = 1.4286 and step 2 gives 100 / 130 * 2 = 1.5385, so the increments
                    ' are 1.4286 and 0.1099. An increment is negative whenever the cumulative
                    ' falls between steps, and such increments are never picked by the ranking
                    ' below.
                    Pt(StormIndex, X, FIndex) = AltVal - altsum
                    ' Carried forward so the next step subtracts this step's cumulative depth.
                    altsum = AltVal
                Next X
            Else 'POWELL
                ' Same step range and cumulative-to-increment scheme as FHA, with the intensity
                ' taken from a cubic in the log of elapsed minutes.
                For X = 1 To hrs
                    ' Math.Log is already the natural log, and the divisor ln(2.718282) is within
                    ' about one part in ten million of 1.
                    LogT = Math.Log(X * Dur) / Math.Log(2.718282) 'log base-e
                    ' Intensity is a cubic in ln t, then converted to cumulative depth the same
                    ' way as FHA.
                    AltVal = xB + xD * LogT + xE * Math.Pow(LogT, 2) + xF * Math.Pow(LogT, 3)
                    ' Intensity per hour times elapsed hours gives cumulative depth. Example: at X
                    ' * Dur = 60 the log is about 4.0943, so with xB = 1, xD = 0.5 and xE = xF = 0
                    ' the intensity is about 3.047, and over one hour so is the depth.
                    AltVal = AltVal * X * Dur / 60
                    ' The first step's increment is its full cumulative depth because altsum
                    ' starts at 0.
                    Pt(StormIndex, X, FIndex) = AltVal - altsum
                    altsum = AltVal
                Next X
            End If

            'find largest value....
            MaxIncr(0) = 10000
            ' Each pass takes the largest increment strictly below the previous rank, starting
            ' under the 10000 ceiling, so MaxIncr(1 to hrs) is descending. Equal increments
            ' produce only one rank and the leftover ranks become 0. Increments at or below 0, or
            ' at or above 10000, are never ranked.
            For Y = 1 To hrs
                ' Each pass starts from 0, so once no increment lies strictly between 0 and the
                ' previous rank, this rank and all later ones are 0.
                MaxVal = 0
                For X = 1 To hrs
                    ' Example: increments 0.05, 1.43, 0.11 give MaxIncr(1) = 1.43 on the first
                    ' pass, 0.11 on the second and 0.05 on the third.
                    If Pt(StormIndex, X, FIndex) > MaxVal And Pt(StormIndex, X, FIndex) < MaxIncr(Y - 1) Then
                        MaxVal = Pt(StormIndex, X, FIndex)
                    End If
                Next X
                ' Stored at rank Y; the next pass reads it through MaxIncr(Y - 1) as its ceiling.
                MaxIncr(Y) = MaxVal

                'small code to get rid of the asymptote problem.
                'main problem: first increment value is a classic spike
                MaxIncr(0) = 0
            Next Y

            'redistribute storm to get it in balanced pattern
            For X = 1 To hrs
                ' Ranks are laid out alternately around the middle. The first loop counts newx
                ' down by 2 toward the peak, and the second loop counts it up by 2 after the peak.
                ' For hrs = 24, steps 1 to 12 get ranks 23, 21, ..., 1 and steps 13 to 24 get
                ' ranks 2, 4, ..., 24. For hrs = 5, steps 1 to 5 get ranks 4, 2, 1, 3, 5.
                newx = hrs + 1 - 2 * X
                ' For hrs = 24 this exit happens at X = 13, where newx is -1, so steps 1 to 12 are
                ' filled by this loop.
                If newx < 1 Then Exit For
                ' For even hrs the largest increment lands here at step hrs / 2, step 12 for hrs =
                ' 24; for odd hrs this loop stops before rank 1 and the second loop places it at
                ' step (hrs + 1) / 2, step 3 for hrs = 5.
                Pt(StormIndex, X, FIndex) = MaxIncr(newx)
                ' When hrs is 1 the loop exits on its first pass before this line, newy stays 0,
                ' and the second loop places rank 1 at step 1.
                newy = X
            Next X
            ' The first loop exits with newx at -1 when hrs is even and at 0 when it is odd. This
            ' flips the value so the second loop starts at rank 2 for even hrs and rank 1 for odd
            ' hrs, and every rank from 1 to hrs is used once.
            If newx = -1 Then
                newx = 0
            Else
                newx = -1 'redistribute at first increment because it is much larger than 2nd increment.
            End If
            ' Runs from newy + 1 to hrs, so together with the first loop every step from 1 to hrs
            ' receives exactly one rank.
            For X = newy + 1 To hrs
                newx += 2
                ' The last read is MaxIncr(hrs) for both parities (rank 24 for hrs = 24, rank 5
                ' for hrs = 5), which is why MaxIncr must reach index hrs.
                Pt(StormIndex, X, FIndex) = MaxIncr(newx)
            Next X

            'starting at the first non-zero increment...add previous value
            'this takes care of enforcing a beginning time.
            For X = 1 To Pts - 1
                ' Pr keeps the balanced per-step increments before Pt is turned into running
                ' totals below.
                Pr(StormIndex, X, FIndex) = Pt(StormIndex, X, FIndex)
            Next X


            ' Zero steps are skipped rather than carried forward, so steps after hrs keep a
            ' cumulative of 0 instead of the storm total. PeakInt ends as the last nonzero running
            ' total, which is the frequency's storm total when no step inside the storm is zero.
            For X = 1 To Pts - 1
                ' Skipping also means a zero increment inside the storm leaves 0 at that step, so
                ' the next step's running total restarts from that 0 instead of the earlier total.
                If Pt(StormIndex, X, FIndex) = 0 Then
                    Continue For
                End If
                ' Running total from the step before. Example: balanced increments 0.05, 1.43,
                ' 0.11 become 0.05, 1.48, 1.59.
                Pt(StormIndex, X, FIndex) = Pt(StormIndex, X - 1, FIndex) + Pt(StormIndex, X, FIndex)
                ' Overwritten at every nonzero step, so only the last one survives the loop.
                PeakInt = Pt(StormIndex, X, FIndex)
                ' A running total that is not positive resets PeakType to 0, which blocks the
                ' column 0 scaling below unless a later step or frequency sets it again.
                If PeakInt > 0 Then
                    PeakType = FIndex
                Else
                    PeakType = 0
                End If
            Next X

        Next FIndex
        ' PeakType and PeakInt come from the last frequency that had a nonzero step, so column 0
        ' is that frequency's cumulative curve scaled to 1. With Idf = 0 both stay 0 and column 0
        ' is left cleared.
        If PeakType > 0 And PeakInt > 0 Then
            'the largest value is in each frequency storm is 1  
            '   full 100% of the total magnitude.
            For X = 1 To Pts - 1
                ' Column 0 takes the running totals of the single column PeakType, not a blend of
                ' frequencies; steps past the storm read 0 there and so give 0. This is the same
                ' column 0 unit profile that CustomStorm multiplies by Precip for each frequency.
                Pt(StormIndex, X, 0) = Pt(StormIndex, X, PeakType) / PeakInt
                ' The clip is needed because the cumulative drops back to 0 after the storm, which
                ' would give a negative increment at the first step past it. Example: total 2.0
                ' and running total 1.5 give 0.75 in column 0.
                Pr(StormIndex, X, 0) = Pt(StormIndex, X, 0) - Pt(StormIndex, X - 1, 0)
                If Pr(StormIndex, X, 0) < 0 Then
                    Pr(StormIndex, X, 0) = 0
                End If
            Next X
        End If
        ' The For loop leaves the shared FIndex at Idf + 1, so this puts it back to 0.
        FIndex = 0

    End Sub

#End Region

#Region "NRCS"
    ''' <summary>
    ''' Fills every frequency column of storm StmIndex, column 0 included, from one dimensionless
    ''' table chosen by StmIndex. For step X of Intvals it takes the elapsed share of the duration,
    ''' finds the table segment around it, interpolates linearly and scales by that column's Precip.
    ''' The tables are read as percent, so the matching Load routine must have run first; Pr holds
    ''' each step's difference from the step before.
    ''' </summary>
    Public Sub NewNRCS(ByVal StmIndex As Integer)
        'purpose: generate new 1hr storms using interpolation method (due to changes in NRCS tables)
        Dim Intvals As Integer
        ' Segment width used both to find the segment and as the denominator of the interpolation
        ' slope.
        Dim IncrPct As Single
        ' Table values, in percent of total depth, at the start and end of the matching segment.
        Dim X1 As Single
        Dim X2 As Single
        ' Elapsed percent at the start of segment S.
        Dim Y1 As Single
        ' Interpolated cumulative percent at CurrPct.
        Dim Y2 As Single
        ' Elapsed percent of the duration at the end of step X; it reaches 100 at the last step.
        Dim CurrPct As Single

        ' StmIndex, not the shared StormIndex, selects the storm cleared and written here.
        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StmIndex, X, Y) = 0
                Pr(StmIndex, X, Y) = 0
            Next X
        Next Y

        ' Unlike in FLStorms this is not capped, so StmDur * 60 / Dur must stay within Pts.
        Intvals = StmDur(StmIndex) * 60 / Dur 'number of rainfall depth increments.

        ' The tables hold 241 points, 0 to 240, each 100/240 (about 0.4167) percent of the
        ' duration apart. Example: Intvals = 24 and X = 6 give CurrPct = 25, which lands on point
        ' 60.
        IncrPct = 100 / 240
        ' Y starts at 0 here, so column 0 is filled too, scaled by Precip(StmIndex, 0).
        For Y = 0 To Idf

            ' An Intvals of 0 leaves this loop empty, so the storm stays all zero after the
            ' clearing above.
            For X = 1 To Intvals

                'Percent variables

                CurrPct = X / Intvals * 100

                ' A linear scan from segment 0 for every step, so the work grows with Intvals
                ' times 240; the Exit For below ends it at the first hit.
                For S = 0 To 239

                    ' S = 239 takes the last segment when rounding leaves CurrPct just above 100
                    ' and no segment matches. At a shared boundary the first matching S wins, and
                    ' either segment gives the same value there.
                    If (CurrPct >= S * IncrPct And CurrPct <= (S + 1) * IncrPct) Or S = 239 Then

                        ' StmIndex must be 60 to 79. Any other value matches no case, and X1 and
                        ' X2 keep their values from the previous step (0 on the first).
                        Select Case StmIndex
                            ' Cases 60 to 65 read the six MSE tables in order; MSE3Data, case 62,
                            ' is also the table ApplyMse3Distribution reads directly.
                            Case 60
                                X1 = MSE1Data(S)
                                ' S + 1 reaches 240 at the last segment, so each table needs index
                                ' 240.
                                X2 = MSE1Data(S + 1)
                            Case 61
                                X1 = MSE2Data(S)
                                X2 = MSE2Data(S + 1)
                            Case 62
                                X1 = MSE3Data(S)
                                X2 = MSE3Data(S + 1)
                            Case 63
                                X1 = MSE4Data(S)
                                X2 = MSE4Data(S + 1)
                            Case 64
                                X1 = MSE5Data(S)
                                X2 = MSE5Data(S + 1)
                            Case 65
                                X1 = MSE6Data(S)
                                X2 = MSE6Data(S + 1)
                            ' Cases 66 to 69 read the NOAA tables A to D.
                            Case 66
                                X1 = NOAA_AData(S)
                                X2 = NOAA_AData(S + 1)
                            Case 67
                                X1 = NOAA_BData(S)
                                X2 = NOAA_BData(S + 1)
                            Case 68
                                X1 = NOAA_CData(S)
                                X2 = NOAA_CData(S + 1)
                            Case 69
                                X1 = NOAA_DData(S)
                                X2 = NOAA_DData(S + 1)
                            ' Cases 70 to 73 read the NRCC tables A to D.
                            Case 70
                                X1 = NRCC_AData(S)
                                X2 = NRCC_AData(S + 1)
                            Case 71
                                X1 = NRCC_BData(S)
                                X2 = NRCC_BData(S + 1)
                            Case 72
                                X1 = NRCC_CData(S)
                                X2 = NRCC_CData(S + 1)
                            Case 73
                                X1 = NRCC_DData(S)
                                X2 = NRCC_DData(S + 1)
                            ' Cases 74 to 79 read the six CA tables in order.
                            Case 74
                                X1 = CA1Data(S)
                                X2 = CA1Data(S + 1)
                            Case 75
                                X1 = CA2Data(S)
                                X2 = CA2Data(S + 1)
                            Case 76
                                X1 = CA3Data(S)
                                X2 = CA3Data(S + 1)
                            Case 77
                                X1 = CA4Data(S)
                                X2 = CA4Data(S + 1)
                            Case 78
                                X1 = CA5Data(S)
                                X2 = CA5Data(S + 1)
                            Case 79
                                X1 = CA6Data(S)
                                X2 = CA6Data(S + 1)
                        End Select


                        'MSE1 variables
                        Y1 = S * IncrPct
                        ' This interpolates linearly between points S and S + 1. The tables are in
                        ' percent after loading, so the 0.01 factor turns Y2 into a fraction of
                        ' Precip. Example: Y2 = 50 with Precip 3.0 gives 1.5.
                        Y2 = X1 + (X2 - X1) / IncrPct * (CurrPct - Y1)
                        ' At the last step CurrPct is 100, which lands in segment 239 or takes it
                        ' as the fallback; CurrPct - Y1 then equals IncrPct, Y2 equals the table's
                        ' final value of 100, and Pt ends at about Precip for this column.
                        Pt(StmIndex, X, Y) = Y2 * Precip(StmIndex, Y) * 0.01
                        ' On the first step X - 1 is 0, which was cleared above, so Pr at step 1
                        ' equals Pt at step 1.
                        Pr(StmIndex, X, Y) = Pt(StmIndex, X, Y) - Pt(StmIndex, X - 1, Y)
                        ' Leaves the segment scan once this step has been written, so each step is
                        ' written once.
                        Exit For
                    End If
                Next S
            Next X
        Next Y

    End Sub


#End Region

#Region "FLDOT"

    ''' <summary>
    ''' Builds every frequency column of storm StmIndex from one table chosen among cases 80 to 86,
    ''' in the same way as NewNRCS but with the table spacing set by Tincr. The number of table
    ''' segments is the storm's minutes divided by Tincr, and the output step count is capped below
    ''' Pts. Each step's elapsed percent is located in a segment, interpolated, read as percent and
    ''' scaled by that column's Precip.
    ''' </summary>
    Public Sub FLStorms(ByVal StmIndex As Integer, ByVal Tincr As Integer)
        'purpose: generate new 1hr storms using interpolation method (due to changes in NRCS tables)
        Dim Intvals As Integer
        ' Storm length in minutes; together with Tincr it fixes where each table point sits on the
        ' percent axis.
        Dim RainMins As Integer
        ' Index of the last table point; the scan below uses segments 0 to ArrayEnd - 1.
        Dim ArrayEnd As Integer
        Dim IncrPct As Single
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single

        Dim CurrPct As Single

        RainMins = StmDur(StmIndex) * 60 'number of rainfall minutes.
        ' Tincr is the table's time step in minutes and must be positive. ArrayEnd is the number
        ' of table segments, so the table needs ArrayEnd + 1 points. A 24 h storm with Tincr = 15
        ' gives 96 segments, 97 points and an IncrPct of about 1.0417.
        ArrayEnd = RainMins / Tincr

        'clear storm arrays
        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StmIndex, X, Y) = 0
                Pr(StmIndex, X, Y) = 0
            Next X
        Next Y

        ' Steps in the output storm, set by Dur and independent of Tincr, so the table and the
        ' output can use different step lengths.
        Intvals = StmDur(StmIndex) * 60 / Dur 'number of rainfall depth increments.
        ' Only the Else branch acts: an Intvals at or above Pts is cut to Pts - 1.
        If Intvals < Pts Then
        Else
            ' With Pts = 100, an Intvals of 100 or more becomes 99.
            Intvals = Pts - 1
        End If

        ' Percent of the duration covered by one table segment. Example: a 1 h storm with Tincr =
        ' 5 gives RainMins = 60, ArrayEnd = 12 and IncrPct = 8.333, so the table needs 13 points.
        ' When RainMins is a multiple of Tincr, ArrayEnd * IncrPct is 100.
        IncrPct = Tincr / RainMins * 100
        ' Column 0 is filled as well, scaled by Precip(StmIndex, 0).
        For Y = 0 To Idf

            For X = 1 To Intvals
                ' Example: Intvals = 96 and X = 48 give 50 percent.
                CurrPct = X / Intvals * 100

                ' If ArrayEnd is 0 the scan never runs and every column stays zero; if it is 1,
                ' segment 0 always matches through the fallback.
                For S = 0 To ArrayEnd - 1
                    '0 to 11 = 12  '0 to 12 = 13
                    If (CurrPct >= S * IncrPct And CurrPct <= (S + 1) * IncrPct) Or S = ArrayEnd - 1 Then

                        ' Only 80 to 86 select a table; any other StmIndex keeps X1 and X2 from
                        ' the previous step, which are 0 on the first.
                        Select Case StmIndex
                            Case 80
                                X1 = FLDOT1Data(S)
                                X2 = FLDOT1Data(S + 1)
                            Case 81
                                X1 = FLDOT2Data(S)
                                X2 = FLDOT2Data(S + 1)
                            Case 82
                                X1 = FLDOT4Data(S)
                                X2 = FLDOT4Data(S + 1)
                            Case 83
                                X1 = FLDOT8Data(S)
                                X2 = FLDOT8Data(S + 1)
                            Case 84
                                X1 = FLDOT24Data(S)
                                X2 = FLDOT24Data(S + 1)
                            Case 85
                                X1 = FLDOT72Data(S)
                                X2 = FLDOT72Data(S + 1)
                            Case 86
                                X1 = SFWMD72Data(S)
                                X2 = SFWMD72Data(S + 1)
                        End Select

                        'FLDOT Variables
                        Y1 = S * IncrPct
                        ' Example with IncrPct = 8.333: CurrPct = 45 lies in segment 5, which
                        ' starts at 41.667, so Y2 = X1 + 0.4 * (X2 - X1).
                        Y2 = X1 + (X2 - X1) / IncrPct * (CurrPct - Y1)


                        ' The 0.01 factor reads the table as percent of total depth, so a table
                        ' ending at 100 makes the last step about Precip.
                        Pt(StmIndex, X, Y) = Y2 * Precip(StmIndex, Y) * 0.01
                        ' Step 1 subtracts the cleared step 0, so its Pr equals its Pt.
                        Pr(StmIndex, X, Y) = Pt(StmIndex, X, Y) - Pt(StmIndex, X - 1, Y)
                        ' Each step is written by its first matching segment only.
                        Exit For
                    End If
                Next S
            Next X
        Next Y

    End Sub

#End Region

#Region "Austin TX"

    ''' <summary>
    ''' Same flow as NewNRCS for storms 87 and 88, with tables of 1441 points. Each step's elapsed
    ''' percent is located in one of 1440 segments, interpolated between points of AustinZ1Data or
    ''' AustinZ2Data, read as percent and scaled by Precip for each column from 0 to Idf. The step
    ''' count is not capped, so StmDur * 60 / Dur must stay within Pts.
    ''' </summary>
    Public Sub AustinStorms(ByVal StmIndex As Integer)
        'purpose: generate new 1hr storms using interpolation method (due to changes in NRCS tables)
        Dim Intvals As Integer
        ' About 0.06944 percent of the duration per segment.
        Dim IncrPct As Single
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        Dim CurrPct As Single

        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StmIndex, X, Y) = 0
                Pr(StmIndex, X, Y) = 0
            Next X
        Next Y

        ' Example: StmDur 24 with Dur 5 gives 288 steps.
        Intvals = StmDur(StmIndex) * 60 / Dur 'number of rainfall depth increments.

        ' The tables here have 1441 points and 1440 segments, each 100/1440 percent of the
        ' duration apart.
        IncrPct = 100 / 1440
        For Y = 0 To Idf

            For X = 1 To Intvals

                'Percent variables

                CurrPct = X / Intvals * 100

                ' The matching segment is near CurrPct / IncrPct; CurrPct 50 lands on segment 719
                ' or 720, and their shared boundary gives the same value from either.
                For S = 0 To 1439

                    ' Segment 1439 also serves as the fallback when CurrPct rounds just above 100.
                    If (CurrPct >= S * IncrPct And CurrPct <= (S + 1) * IncrPct) Or S = 1439 Then

                        ' Only 87 and 88 select a table; any other StmIndex keeps X1 and X2 from
                        ' the previous step, which are 0 on the first.
                        Select Case StmIndex
                            Case 87
                                X1 = AustinZ1Data(S)
                                ' S + 1 reaches 1440 at the last segment, so each table needs
                                ' index 1440.
                                X2 = AustinZ1Data(S + 1)
                            Case 88
                                X1 = AustinZ2Data(S)
                                X2 = AustinZ2Data(S + 1)
                        End Select


                        Y1 = S * IncrPct
                        Y2 = X1 + (X2 - X1) / IncrPct * (CurrPct - Y1)
                        ' Percent to a fraction of Precip, as in the other table methods.
                        Pt(StmIndex, X, Y) = Y2 * Precip(StmIndex, Y) * 0.01
                        Pr(StmIndex, X, Y) = Pt(StmIndex, X, Y) - Pt(StmIndex, X - 1, Y)


                        ' First matching segment wins; the rest of the 1440 are not scanned.
                        Exit For
                    End If
                Next S
            Next X
        Next Y

    End Sub


#End Region

#Region "Memphis MSE3 Contour Map Dimensionless Plot"

    ''' <summary>
    ''' This uses the same interpolation as NewNRCS, but works on the shared StormIndex and always
    ''' reads MSE3Data.
    ''' </summary>
    Public Sub ApplyMse3Distribution()
        'purpose: generate new 1hr storms using interpolation method (due to changes in NRCS tables)
        Dim Intvals As Integer
        Dim IncrPct As Single
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        Dim CurrPct As Single

        ' Clears the storm at the shared StormIndex, so the caller must set StormIndex before
        ' calling.
        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next X
        Next Y

        ' Example: StmDur 6 with Dur 15 gives 24 steps, each about 4.1667 percent of the duration
        ' apart.
        Intvals = StmDur(StormIndex) * 60 / Dur 'number of rainfall depth increments.

        IncrPct = 100 / 240
        ' Every column from 0 to Idf gets the same dimensionless shape, differing only by
        ' Precip(StormIndex, Y).
        For Y = 0 To Idf

            For X = 1 To Intvals

                'Percent variables

                CurrPct = X / Intvals * 100

                ' Same 240-segment scan and last-segment fallback as NewNRCS.
                For S = 0 To 239

                    If (CurrPct >= S * IncrPct And CurrPct <= (S + 1) * IncrPct) Or S = 239 Then

                        ' MSE3Data must already hold the percent values that LoadMSE3Data
                        ' produces.
                        X1 = MSE3Data(S)
                        X2 = MSE3Data(S + 1)

                        Y1 = S * IncrPct
                        Y2 = X1 + (X2 - X1) / IncrPct * (CurrPct - Y1)
                        ' Example: a table value of 40 with Precip 2.5 gives 1.0.
                        Pt(StormIndex, X, Y) = Y2 * Precip(StormIndex, Y) * 0.01
                        Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y)

                        Exit For
                    End If
                Next S
            Next X
        Next Y

    End Sub

    ''' <summary>
    ''' Fills MSE1Data with the cumulative shape NewNRCS reads for StmIndex 60. Each call assigns
    ''' the literal afresh and then scales it, so calling it again resets the table instead of
    ''' scaling it twice.
    ''' </summary>
    Public Sub LoadMSE1Data()

        ' The array literal replaces the ReDim array. The loop below needs 241 values, points 0
        ' through 240.
        ReDim MSE1Data(240)
        ' Cumulative fractions of total depth, 0.0 at the first point and 1.0 at the last, one
        ' value per table point.
        MSE1Data = {0.0, 0.000066, 0.000147, 0.000244, 0.000356, 0.000484, 0.000627, 0.000787, 0.000961, 0.00115, 0.00136, 0.00158,
            0.00181, 0.00207, 0.00234, 0.00262, 0.00292, 0.00323, 0.00356, 0.00391, 0.00427, 0.00465, 0.00504, 0.00545, 0.00587, 0.00631,
            0.00676, 0.00723, 0.00772, 0.00822, 0.00874, 0.00927, 0.00982, 0.01038, 0.01096, 0.01155, 0.01216, 0.01279, 0.01343, 0.01409,
            0.01476, 0.01545, 0.01615, 0.01687, 0.01761, 0.01836, 0.01912, 0.0199, 0.0207, 0.02151, 0.02234, 0.02318, 0.02404, 0.02492, 0.02581,
            0.02671, 0.02763, 0.02857, 0.02952, 0.03049, 0.03147, 0.03247, 0.03349, 0.03452, 0.03556, 0.03663, 0.0377, 0.03879, 0.0399, 0.04103,
            0.04216, 0.04332, 0.04449, 0.04568, 0.04688, 0.04809, 0.04933, 0.05057, 0.05184, 0.05312, 0.05441, 0.05572, 0.05705, 0.05839, 0.05974,
            0.06112, 0.0625, 0.06391, 0.06533, 0.06676, 0.06821, 0.07078, 0.07338, 0.07603, 0.07872, 0.08144, 0.08421, 0.08701, 0.08985, 0.09274,
            0.09566, 0.09863, 0.10163, 0.10467, 0.10776, 0.11088, 0.1158, 0.12157, 0.12817, 0.13562, 0.14391, 0.15305, 0.16302, 0.17384, 0.1855,
            0.198, 0.21836, 0.24537, 0.28381, 0.34005, 0.45048, 0.65995, 0.71619, 0.75463, 0.78164, 0.802, 0.8145, 0.82616, 0.83698, 0.84695, 0.85609,
            0.86438, 0.87183, 0.87843, 0.8842, 0.88912, 0.89224, 0.89533, 0.89837, 0.90137, 0.90434, 0.90726, 0.91015, 0.91299, 0.91579, 0.91856, 0.92128,
            0.92397, 0.92662, 0.92922, 0.93179, 0.93324, 0.93467, 0.93609, 0.9375, 0.93888, 0.94026, 0.94161, 0.94295, 0.94428, 0.94559, 0.94688, 0.94816,
            0.94943, 0.95067, 0.95191, 0.95312, 0.95432, 0.95551, 0.95668, 0.95784, 0.95897, 0.9601, 0.96121, 0.9623, 0.96337, 0.96444, 0.96548, 0.96651,
            0.96753, 0.96853, 0.96951, 0.97048, 0.97143, 0.97237, 0.97329, 0.97419, 0.97508, 0.97596, 0.97682, 0.97766, 0.97849, 0.9793, 0.9801, 0.98088,
            0.98164, 0.98239, 0.98313, 0.98385, 0.98455, 0.98524, 0.98591, 0.98657, 0.98721, 0.98784, 0.98845, 0.98904, 0.98962, 0.99018, 0.99073, 0.99126,
            0.99178, 0.99228, 0.99277, 0.99324, 0.99369, 0.99413, 0.99455, 0.99496, 0.99535, 0.99573, 0.99609, 0.99644, 0.99677, 0.99708, 0.99738, 0.99766,
            0.99793, 0.99819, 0.99842, 0.99864, 0.99885, 0.999039, 0.999213, 0.999372, 0.999516, 0.999644, 0.999756, 0.999853, 0.999934, 1.0}

        ' This scales the fractions 0 to 1 into percent, the unit the interpolation's 0.01 factor
        ' expects.
        For X = 0 To 240
            ' After this the last point is 100, which is what lets the final storm step reach
            ' Precip.
            MSE1Data(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Builds MSE2Data, the table NewNRCS uses for StmIndex 61, with the same assign-then-scale
    ''' steps as LoadMSE1Data.
    ''' </summary>
    Public Sub LoadMSE2Data()

        ' The array literal on the next line replaces this allocation, so the size of the table
        ' comes from the literal.
        ReDim MSE2Data(240)
        ' Fractions of total depth, 0.0 at the first point and 1.0 at the last.
        MSE2Data = {0.0, 0.00017, 0.000359, 0.000565, 0.00079, 0.00103, 0.00129, 0.00157, 0.00187, 0.00218, 0.00251, 0.00286, 0.00323, 0.00362,
            0.00402, 0.00444, 0.00488, 0.00534, 0.00581, 0.00631, 0.00682, 0.00735, 0.00789, 0.00846, 0.00904, 0.00964, 0.01026, 0.0109, 0.01155,
            0.01223, 0.01292, 0.01363, 0.01435, 0.0151, 0.01586, 0.01664, 0.01744, 0.01825, 0.01909, 0.01994, 0.02081, 0.0217, 0.0226, 0.02353, 0.02447,
            0.02543, 0.02641, 0.0274, 0.02842, 0.02945, 0.0305, 0.03156, 0.03265, 0.03375, 0.03487, 0.03601, 0.03717, 0.03835, 0.03954, 0.04075,
            0.04198, 0.04322, 0.04449, 0.04577, 0.04707, 0.04839, 0.04973, 0.05108, 0.05245, 0.05384, 0.05525, 0.05668, 0.05812, 0.05958, 0.06106,
            0.06256, 0.06408, 0.06561, 0.06716, 0.06873, 0.07032, 0.07193, 0.07355, 0.07519, 0.07685, 0.07853, 0.08022, 0.08194, 0.08367, 0.08542, 0.08718,
            0.09012, 0.0931, 0.09612, 0.09919, 0.10229, 0.10545, 0.10864, 0.11188, 0.11516, 0.11849, 0.12185, 0.12527, 0.12872, 0.13222, 0.13576, 0.14115,
            0.14732, 0.15428, 0.16203, 0.17056, 0.17988, 0.18998, 0.20087, 0.21254, 0.225, 0.24398, 0.26912, 0.30466, 0.35622, 0.45627, 0.64378, 0.69534,
            0.73088, 0.75602, 0.775, 0.78746, 0.79913, 0.81002, 0.82012, 0.82944, 0.83797, 0.84572, 0.85268, 0.85885, 0.86424, 0.86778, 0.87128, 0.87473,
            0.87815, 0.88151, 0.88484, 0.88812, 0.89136, 0.89455, 0.89771, 0.90081, 0.90388, 0.9069, 0.90988, 0.91282, 0.91458, 0.91633, 0.91806, 0.91978,
            0.92147, 0.92315, 0.92481, 0.92645, 0.92807, 0.92968, 0.93127, 0.93284, 0.93439, 0.93592, 0.93744, 0.93894, 0.94042, 0.94188, 0.94332, 0.94475,
            0.94616, 0.94755, 0.94892, 0.95027, 0.95161, 0.95293, 0.95423, 0.95551, 0.95678, 0.95802, 0.95925, 0.96046, 0.96165, 0.96283, 0.96399, 0.96513,
            0.96625, 0.96735, 0.96844, 0.9695, 0.97055, 0.97158, 0.9726, 0.97359, 0.97457, 0.97553, 0.97647, 0.9774, 0.9783, 0.97919, 0.98006, 0.98091,
            0.98175, 0.98256, 0.98336, 0.98414, 0.9849, 0.98565, 0.98637, 0.98708, 0.98777, 0.98845, 0.9891, 0.98974, 0.99036, 0.99096, 0.99154, 0.99211,
            0.99265, 0.99318, 0.99369, 0.99419, 0.99466, 0.99512, 0.99556, 0.99598, 0.99638, 0.99677, 0.99714, 0.99749, 0.99782, 0.99813, 0.99843, 0.99871,
            0.99897, 0.99921, 0.999435, 0.999641, 0.99983, 1.0}

        ' Indices 0 to 240 must all exist in the literal, or this loop raises an index error.
        For X = 0 To 240
            MSE2Data(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads MSE3Data, which NewNRCS reads for StmIndex 62 and ApplyMse3Distribution reads whatever
    ''' the storm index; both expect the percent values this routine leaves behind.
    ''' </summary>
    Public Sub LoadMSE3Data()

        ' Replaced by the literal on the next line.
        ReDim MSE3Data(240)
        ' Cumulative fractions from 0.0 to 1.0, read pairwise as the ends of each interpolation
        ' segment.
        MSE3Data = {0.0, 0.00027, 0.00055, 0.00086, 0.00119, 0.00153, 0.0019, 0.00229, 0.00269, 0.00312, 0.00356, 0.00403, 0.00451, 0.00501, 0.00554,
            0.00608, 0.00665, 0.00723, 0.00783, 0.00845, 0.0091, 0.00976, 0.01044, 0.01114, 0.01186, 0.0126, 0.01336, 0.01414, 0.01494, 0.01576,
            0.0166, 0.01746, 0.01834, 0.01924, 0.02016, 0.02109, 0.02205, 0.02303, 0.02403, 0.02504, 0.02608, 0.02714, 0.02821, 0.02931, 0.03042,
            0.03156, 0.03271, 0.03389, 0.03508, 0.0363, 0.03753, 0.03878, 0.04006, 0.04135, 0.04266, 0.04399, 0.04535, 0.04672, 0.04811, 0.04952,
            0.05095, 0.0524, 0.05387, 0.05536, 0.05687, 0.0584, 0.05995, 0.06152, 0.06311, 0.06472, 0.06635, 0.06799, 0.06966, 0.07135, 0.07306,
            0.07478, 0.07653, 0.0783, 0.08008, 0.08189, 0.08371, 0.08556, 0.08742, 0.08931, 0.09121, 0.09314, 0.09508, 0.09704, 0.09903, 0.10103,
            0.10305, 0.10628, 0.10956, 0.11289, 0.11626, 0.11967, 0.12314, 0.12664, 0.1302, 0.1338, 0.13744, 0.14113, 0.14487, 0.14866, 0.15248,
            0.15636, 0.16212, 0.16863, 0.17591, 0.18394, 0.19272, 0.20226, 0.21256, 0.22362, 0.23543, 0.248, 0.2663, 0.29062, 0.32445, 0.37245,
            0.46289, 0.62755, 0.67555, 0.70938, 0.7337, 0.752, 0.76457, 0.77638, 0.78744, 0.79774, 0.80728, 0.81606, 0.82409, 0.83137, 0.83788,
            0.84364, 0.84752, 0.85134, 0.85513, 0.85887, 0.86256, 0.8662, 0.8698, 0.87336, 0.87686, 0.88033, 0.88374, 0.88711, 0.89044, 0.89372,
            0.89695, 0.89897, 0.90097, 0.90296, 0.90492, 0.90686, 0.90879, 0.91069, 0.91258, 0.91444, 0.91629, 0.91811, 0.91992, 0.9217, 0.92347,
            0.92522, 0.92694, 0.92865, 0.93034, 0.93201, 0.93365, 0.93528, 0.93689, 0.93848, 0.94005, 0.9416, 0.94313, 0.94464, 0.94613, 0.9476,
            0.94905, 0.95048, 0.95189, 0.95328, 0.95465, 0.95601, 0.95734, 0.95865, 0.95994, 0.96122, 0.96247, 0.9637, 0.96492, 0.96611, 0.96729,
            0.96844, 0.96958, 0.97069, 0.97179, 0.97286, 0.97392, 0.97496, 0.97597, 0.97697, 0.97795, 0.97891, 0.97984, 0.98076, 0.98166, 0.98254,
            0.9834, 0.98424, 0.98506, 0.98586, 0.98664, 0.9874, 0.98814, 0.98886, 0.98956, 0.99024, 0.9909, 0.99155, 0.99217, 0.99277, 0.99335,
            0.99392, 0.99446, 0.99499, 0.99549, 0.99597, 0.99644, 0.99688, 0.99731, 0.99771, 0.9981, 0.99847, 0.99881, 0.99914, 0.99945, 0.99973, 1.0}

        ' Runs on the fresh literal each call, so the values end at 0 to 100 however often this
        ' routine is called.
        For X = 0 To 240
            MSE3Data(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads MSE4Data for NewNRCS case 63, assigning the fractions and then converting them to
    ''' percent.
    ''' </summary>
    Public Sub LoadMSE4Data()

        ReDim MSE4Data(240)
        ' Cumulative fractions from 0.0 to 1.0; the interpolation takes consecutive entries as the
        ' ends of each segment.
        MSE4Data = {0.0, 0.0004, 0.00081, 0.00125, 0.00171, 0.00219, 0.00269, 0.00321, 0.00376, 0.00433, 0.00491, 0.00552, 0.00615, 0.0068, 0.00747,
            0.00817, 0.00888, 0.00962, 0.01038, 0.01116, 0.01196, 0.01278, 0.01362, 0.01449, 0.01537, 0.01628, 0.01721, 0.01816, 0.01913, 0.02012,
            0.02114, 0.02217, 0.02323, 0.02431, 0.02541, 0.02653, 0.02767, 0.02883, 0.03002, 0.03123, 0.03245, 0.0337, 0.03497, 0.03626, 0.03758,
            0.03891, 0.04027, 0.04164, 0.04304, 0.04446, 0.0459, 0.04736, 0.04885, 0.05035, 0.05188, 0.05342, 0.05499, 0.05658, 0.0582, 0.05983,
            0.06148, 0.06316, 0.06485, 0.06657, 0.06831, 0.07007, 0.07186, 0.07366, 0.07548, 0.07733, 0.0792, 0.08109, 0.083, 0.08493, 0.08688,
            0.08886, 0.09085, 0.09287, 0.09491, 0.09697, 0.09905, 0.10115, 0.10327, 0.10542, 0.10758, 0.10977, 0.11198, 0.11421, 0.11646, 0.11874,
            0.12103, 0.12455, 0.12812, 0.13174, 0.1354, 0.13911, 0.14287, 0.14668, 0.15053, 0.15444, 0.15839, 0.16239, 0.16643, 0.17053, 0.17467,
            0.17886, 0.18492, 0.1917, 0.19919, 0.20739, 0.2163, 0.22592, 0.23625, 0.24729, 0.25904, 0.2715, 0.28889, 0.31192, 0.34351, 0.38757,
            0.46856, 0.61243, 0.65649, 0.68808, 0.71111, 0.7285, 0.74096, 0.75271, 0.76375, 0.77408, 0.7837, 0.79261, 0.80081, 0.8083, 0.81508,
            0.82114, 0.82533, 0.82947, 0.83357, 0.83761, 0.84161, 0.84556, 0.84947, 0.85332, 0.85713, 0.86089, 0.8646, 0.86826, 0.87188, 0.87545,
            0.87897, 0.88126, 0.88354, 0.88579, 0.88802, 0.89023, 0.89242, 0.89458, 0.89673, 0.89885, 0.90095, 0.90303, 0.90509, 0.90713, 0.90915,
            0.91114, 0.91312, 0.91507, 0.917, 0.91891, 0.9208, 0.92267, 0.92452, 0.92634, 0.92814, 0.92993, 0.93169, 0.93343, 0.93515, 0.93684,
            0.93852, 0.94017, 0.9418, 0.94342, 0.94501, 0.94658, 0.94812, 0.94965, 0.95115, 0.95264, 0.9541, 0.95554, 0.95696, 0.95836, 0.95973,
            0.96109, 0.96242, 0.96374, 0.96503, 0.9663, 0.96755, 0.96877, 0.96998, 0.97117, 0.97233, 0.97347, 0.97459, 0.97569, 0.97677, 0.97783,
            0.97886, 0.97988, 0.98087, 0.98184, 0.98279, 0.98372, 0.98463, 0.98551, 0.98638, 0.98722, 0.98804, 0.98884, 0.98962, 0.99038, 0.99112,
            0.99183, 0.99253, 0.9932, 0.99385, 0.99448, 0.99509, 0.99567, 0.99624, 0.99679, 0.99731, 0.99781, 0.99829, 0.99875, 0.99919, 0.99961, 1.0}

        ' Converts every point, including the first 0.0 and the last 1.0, which become 0 and 100.
        For X = 0 To 240
            MSE4Data(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads MSE5Data for NewNRCS case 64, using the same two steps as the other loaders.
    ''' </summary>
    Public Sub LoadMSE5Data()

        ReDim MSE5Data(240)
        ' Fractions of total depth, starting at 0.0 and ending at 1.0.
        MSE5Data = {0.0, 0.000544, 0.00111, 0.0017, 0.00231, 0.00295, 0.00361, 0.00429, 0.005, 0.00572, 0.00647, 0.00725, 0.00804, 0.00886, 0.00971,
            0.01057, 0.01146, 0.01237, 0.0133, 0.01426, 0.01524, 0.01624, 0.01727, 0.01832, 0.01939, 0.02048, 0.0216, 0.02274, 0.0239, 0.02509, 0.0263,
            0.02753, 0.02879, 0.03006, 0.03136, 0.03269, 0.03403, 0.0354, 0.03679, 0.03821, 0.03965, 0.04111, 0.04259, 0.0441, 0.04563, 0.04718, 0.04876,
            0.05036, 0.05198, 0.05362, 0.05529, 0.05698, 0.05869, 0.06043, 0.06219, 0.06397, 0.06577, 0.0676, 0.06945, 0.07132, 0.07322, 0.07514, 0.07708,
            0.07905, 0.08103, 0.08304, 0.08508, 0.08714, 0.08921, 0.09132, 0.09344, 0.09559, 0.09776, 0.09996, 0.10217, 0.10441, 0.10668, 0.10896, 0.11127,
            0.1136, 0.11596, 0.11833, 0.12074, 0.12316, 0.1256, 0.12807, 0.13057, 0.13308, 0.13562, 0.13818, 0.14076, 0.14459, 0.14846, 0.15239, 0.15636,
            0.16038, 0.16446, 0.16858, 0.17275, 0.17698, 0.18125, 0.18557, 0.18994, 0.19436, 0.19883, 0.20335, 0.20974, 0.21681, 0.22454, 0.23295, 0.24202,
            0.25177, 0.2622, 0.27329, 0.28506, 0.2975, 0.31419, 0.33626, 0.3658, 0.40565, 0.4756, 0.59435, 0.6342, 0.66374, 0.68581, 0.7025, 0.71494, 0.72671,
            0.7378, 0.74823, 0.75798, 0.76705, 0.77546, 0.78319, 0.79026, 0.79665, 0.80117, 0.80564, 0.81006, 0.81443, 0.81875, 0.82302, 0.82725, 0.83142,
            0.83554, 0.83962, 0.84364, 0.84761, 0.85154, 0.85541, 0.85924, 0.86182, 0.86438, 0.86692, 0.86943, 0.87193, 0.8744, 0.87684, 0.87926, 0.88167,
            0.88404, 0.8864, 0.88873, 0.89104, 0.89332, 0.89559, 0.89783, 0.90004, 0.90224, 0.90441, 0.90656, 0.90868, 0.91079, 0.91286, 0.91492, 0.91696,
            0.91897, 0.92095, 0.92292, 0.92486, 0.92678, 0.92868, 0.93055, 0.9324, 0.93423, 0.93603, 0.93781, 0.93957, 0.94131, 0.94302, 0.94471, 0.94638,
            0.94802, 0.94964, 0.95124, 0.95282, 0.95437, 0.9559, 0.95741, 0.95889, 0.96035, 0.96179, 0.96321, 0.9646, 0.96597, 0.96731, 0.96864, 0.96994,
            0.97121, 0.97247, 0.9737, 0.97491, 0.9761, 0.97726, 0.9784, 0.97952, 0.98061, 0.98168, 0.98273, 0.98376, 0.98476, 0.98574, 0.9867, 0.98763,
            0.98854, 0.98943, 0.99029, 0.99114, 0.99196, 0.99275, 0.99353, 0.99428, 0.995, 0.99571, 0.99639, 0.99705, 0.99769, 0.9983, 0.99889, 0.999456, 1.0}
        ' Percent scaling; NewNRCS multiplies by 0.01 later to return to a fraction of Precip.
        For X = 0 To 240
            MSE5Data(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads MSE6Data for NewNRCS case 65; a later call rebuilds it from the literal.
    ''' </summary>
    Public Sub LoadMSE6Data()

        ReDim MSE6Data(240)
        ' Cumulative shape from 0.0 to 1.0, one value per point of the 240-segment grid.
        MSE6Data = {0.0, 0.00071, 0.00145, 0.00221, 0.003, 0.0038, 0.00464, 0.00549, 0.00637, 0.00727, 0.0082, 0.00915, 0.01013, 0.01112, 0.01215,
            0.01319, 0.01426, 0.01535, 0.01647, 0.01761, 0.01878, 0.01996, 0.02118, 0.02241, 0.02367, 0.02495, 0.02626, 0.02759, 0.02894, 0.03032,
            0.03172, 0.03315, 0.0346, 0.03607, 0.03757, 0.03909, 0.04063, 0.0422, 0.04379, 0.0454, 0.04704, 0.04871, 0.05039, 0.0521, 0.05384,
            0.05559, 0.05737, 0.05918, 0.06101, 0.06286, 0.06474, 0.06664, 0.06856, 0.07051, 0.07248, 0.07447, 0.07649, 0.07853, 0.0806, 0.08269,
            0.0848, 0.08694, 0.0891, 0.09129, 0.09349, 0.09573, 0.09798, 0.10026, 0.10256, 0.10489, 0.10724, 0.10962, 0.11201, 0.11444, 0.11688,
            0.11935, 0.12184, 0.12436, 0.1269, 0.12947, 0.13205, 0.13467, 0.1373, 0.13996, 0.14264, 0.14535, 0.14808, 0.15083, 0.15361, 0.15641,
            0.15924, 0.16327, 0.16735, 0.17148, 0.17566, 0.1799, 0.18418, 0.18851, 0.19289, 0.19732, 0.2018, 0.20632, 0.2109, 0.21553, 0.22021,
            0.22494, 0.23145, 0.23857, 0.2463, 0.25465, 0.2636, 0.27316, 0.28333, 0.29411, 0.3055, 0.3175, 0.33312, 0.35347, 0.38046, 0.4166, 0.47904,
            0.5834, 0.61954, 0.64653, 0.66688, 0.6825, 0.6945, 0.70589, 0.71667, 0.72684, 0.7364, 0.74535, 0.7537, 0.76143, 0.76855, 0.77506, 0.77979,
            0.78447, 0.7891, 0.79368, 0.7982, 0.80268, 0.80711, 0.81149, 0.81582, 0.8201, 0.82434, 0.82852, 0.83265, 0.83673, 0.84076, 0.84359,
            0.84639, 0.84917, 0.85192, 0.85465, 0.85736, 0.86004, 0.8627, 0.86533, 0.86795, 0.87053, 0.8731, 0.87564, 0.87816, 0.88065, 0.88312,
            0.88556, 0.88799, 0.89038, 0.89276, 0.89511, 0.89744, 0.89974, 0.90202, 0.90427, 0.90651, 0.90871, 0.9109, 0.91306, 0.9152, 0.91731,
            0.9194, 0.92147, 0.92351, 0.92553, 0.92752, 0.92949, 0.93144, 0.93336, 0.93526, 0.93714, 0.93899, 0.94082, 0.94263, 0.94441, 0.94616,
            0.9479, 0.94961, 0.95129, 0.95296, 0.9546, 0.95621, 0.9578, 0.95937, 0.96091, 0.96243, 0.96393, 0.9654, 0.96685, 0.96828, 0.96968,
            0.97106, 0.97241, 0.97374, 0.97505, 0.97633, 0.97759, 0.97882, 0.98004, 0.98122, 0.98239, 0.98353, 0.98465, 0.98574, 0.98681, 0.98785,
            0.98888, 0.98987, 0.99085, 0.9918, 0.99273, 0.99363, 0.99451, 0.99536, 0.9962, 0.997, 0.99779, 0.99855, 0.99929, 1.0}

        ' Example: 0.0625 in a table becomes 6.25 here, and 1.0 becomes 100.
        For X = 0 To 240
            MSE6Data(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads NOAA_AData, which NewNRCS reads for StmIndex 66, and leaves it in percent.
    ''' </summary>
    Public Sub LoadNOAA_AData()

        ReDim NOAA_AData(240)
        ' Fractions of total depth, 0.0 first and 1.0 last.
        NOAA_AData = {0.0, 0.00078, 0.00141, 0.00205, 0.0027, 0.00336, 0.00403, 0.00471, 0.00539, 0.00609, 0.00679, 0.00751, 0.00823, 0.00897,
            0.00971, 0.01046, 0.01122, 0.01199, 0.01277, 0.01356, 0.01435, 0.01516, 0.01598, 0.0168, 0.01764, 0.01848, 0.01933, 0.02019, 0.02106,
            0.02194, 0.02283, 0.02373, 0.02464, 0.02556, 0.02648, 0.02742, 0.02836, 0.02932, 0.03028, 0.03125, 0.03223, 0.03322, 0.03422, 0.03523,
            0.03625, 0.03727, 0.03831, 0.03936, 0.04041, 0.04147, 0.04255, 0.04363, 0.04472, 0.04582, 0.04693, 0.04805, 0.04918, 0.05032, 0.05146,
            0.05262, 0.05378, 0.05498, 0.05622, 0.0575, 0.05881, 0.06016, 0.06154, 0.06297, 0.06442, 0.06592, 0.06745, 0.06902, 0.07063, 0.07227,
            0.07395, 0.07567, 0.07742, 0.07921, 0.08104, 0.0829, 0.0848, 0.08674, 0.08871, 0.09072, 0.09277, 0.09485, 0.09697, 0.09913, 0.10132,
            0.10355, 0.10582, 0.10824, 0.11081, 0.11354, 0.11643, 0.11946, 0.12265, 0.12599, 0.12949, 0.13314, 0.13695, 0.1409, 0.14502, 0.14928,
            0.1537, 0.15827, 0.16348, 0.16932, 0.1758, 0.18291, 0.19065, 0.19971, 0.21009, 0.22179, 0.23481, 0.249, 0.27176, 0.29572, 0.32954, 0.3782,
            0.4666, 0.6218, 0.67046, 0.70428, 0.72824, 0.751, 0.76519, 0.77821, 0.78991, 0.80029, 0.80935, 0.81709, 0.8242, 0.83068, 0.83652, 0.84173,
            0.8463, 0.85072, 0.85498, 0.8591, 0.86305, 0.86686, 0.87051, 0.87401, 0.87735, 0.88054, 0.88357, 0.88646, 0.88919, 0.89176, 0.89418,
            0.89645, 0.89868, 0.90087, 0.90303, 0.90515, 0.90723, 0.90928, 0.91129, 0.91326, 0.9152, 0.9171, 0.91896, 0.92079, 0.92258, 0.92433,
            0.92605, 0.92773, 0.92937, 0.93098, 0.93255, 0.93408, 0.93558, 0.93703, 0.93846, 0.93984, 0.94119, 0.9425, 0.94378, 0.94502, 0.94622,
            0.94738, 0.94854, 0.94968, 0.95082, 0.95195, 0.95307, 0.95418, 0.95528, 0.95637, 0.95745, 0.95853, 0.95959, 0.96064, 0.96169, 0.96273,
            0.96375, 0.96477, 0.96578, 0.96678, 0.96777, 0.96875, 0.96972, 0.97068, 0.97164, 0.97258, 0.97352, 0.97444, 0.97536, 0.97627, 0.97717,
            0.97806, 0.97894, 0.97981, 0.98067, 0.98152, 0.98236, 0.9832, 0.98402, 0.98484, 0.98565, 0.98644, 0.98723, 0.98801, 0.98878, 0.98954,
            0.99029, 0.99103, 0.99177, 0.99249, 0.99321, 0.99391, 0.99461, 0.99529, 0.99597, 0.99664, 0.9973, 0.99795, 0.99859, 0.99922, 1.0}

        ' Each point is multiplied once per call, on values just assigned from the literal.
        For X = 0 To 240
            NOAA_AData(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads NOAA_BData for NewNRCS case 67.
    ''' </summary>
    Public Sub LoadNOAA_BData()

        ReDim NOAA_BData(240)
        ' Cumulative fractions from 0.0 to 1.0, read at S and S + 1 for each segment.
        NOAA_BData = {0.0, 0.00101, 0.00182, 0.00265, 0.00348, 0.00433, 0.00518, 0.00605, 0.00692, 0.0078, 0.0087, 0.0096, 0.01051, 0.01144, 0.01237,
            0.01331, 0.01426, 0.01522, 0.01619, 0.01718, 0.01817, 0.01917, 0.02018, 0.0212, 0.02223, 0.02327, 0.02432, 0.02538, 0.02644, 0.02752,
            0.02861, 0.02971, 0.03082, 0.03193, 0.03306, 0.0342, 0.03534, 0.0365, 0.03767, 0.03884, 0.04003, 0.04122, 0.04243, 0.04364, 0.04487,
            0.0461, 0.04735, 0.0486, 0.04986, 0.05114, 0.05242, 0.05371, 0.05501, 0.05633, 0.05765, 0.05898, 0.06032, 0.06167, 0.06303, 0.0644,
            0.06578, 0.0672, 0.06866, 0.07016, 0.07169, 0.07327, 0.07488, 0.07653, 0.07822, 0.07996, 0.08172, 0.08353, 0.08538, 0.08727, 0.08919,
            0.09116, 0.09316, 0.0952, 0.09728, 0.0994, 0.10156, 0.10376, 0.10599, 0.10827, 0.11058, 0.11294, 0.11533, 0.11776, 0.12023, 0.12274,
            0.12529, 0.12799, 0.13085, 0.13386, 0.13703, 0.14035, 0.14382, 0.14745, 0.15123, 0.15517, 0.15926, 0.16351, 0.16791, 0.17247, 0.17718,
            0.18204, 0.18752, 0.19362, 0.20033, 0.20765, 0.21559, 0.22476, 0.23515, 0.24677, 0.25962, 0.2735, 0.29545, 0.31855, 0.35037, 0.39488,
            0.4729, 0.60512, 0.64963, 0.68145, 0.70455, 0.7265, 0.74038, 0.75323, 0.76485, 0.77524, 0.78441, 0.79235, 0.79967, 0.80638, 0.81248,
            0.81796, 0.82282, 0.82753, 0.83209, 0.83649, 0.84074, 0.84483, 0.84877, 0.85255, 0.85618, 0.85965, 0.86297, 0.86614, 0.86915, 0.87201,
            0.87471, 0.87726, 0.87977, 0.88224, 0.88467, 0.88706, 0.88942, 0.89173, 0.89401, 0.89624, 0.89844, 0.9006, 0.90272, 0.9048, 0.90684,
            0.90884, 0.91081, 0.91273, 0.91462, 0.91647, 0.91828, 0.92004, 0.92178, 0.92347, 0.92512, 0.92673, 0.92831, 0.92984, 0.93134, 0.9328,
            0.93422, 0.9356, 0.93697, 0.93833, 0.93968, 0.94102, 0.94235, 0.94367, 0.94499, 0.94629, 0.94758, 0.94886, 0.95014, 0.9514, 0.95265,
            0.9539, 0.95513, 0.95636, 0.95757, 0.95878, 0.95997, 0.96116, 0.96233, 0.9635, 0.96466, 0.9658, 0.96694, 0.96807, 0.96918, 0.97029,
            0.97139, 0.97248, 0.97356, 0.97462, 0.97568, 0.97673, 0.97777, 0.9788, 0.97982, 0.98083, 0.98183, 0.98282, 0.98381, 0.98478, 0.98574,
            0.98669, 0.98763, 0.98856, 0.98949, 0.9904, 0.9913, 0.9922, 0.99308, 0.99396, 0.99482, 0.99567, 0.99652, 0.99735, 0.99818, 0.99899, 1.0}

        ' Brings the table into percent, matching the 0.01 factor in NewNRCS.
        For X = 0 To 240
            NOAA_BData(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads NOAA_CData for NewNRCS case 68, replacing any earlier contents.
    ''' </summary>
    Public Sub LoadNOAA_CData()

        ReDim NOAA_CData(240)
        ' Fractions of total depth, starting at 0.0 and ending at 1.0.
        NOAA_CData = {0.0, 0.00128, 0.00231, 0.00335, 0.00441, 0.00547, 0.00654, 0.00763, 0.00872, 0.00982, 0.01093, 0.01206, 0.01319, 0.01433,
            0.01548, 0.01665, 0.01782, 0.019, 0.02019, 0.0214, 0.02261, 0.02383, 0.02506, 0.02631, 0.02756, 0.02882, 0.03009, 0.03137, 0.03267,
            0.03397, 0.03528, 0.0366, 0.03793, 0.03927, 0.04062, 0.04199, 0.04336, 0.04474, 0.04613, 0.04753, 0.04894, 0.05036, 0.05179, 0.05324,
            0.05469, 0.05615, 0.05762, 0.0591, 0.06059, 0.06209, 0.0636, 0.06512, 0.06665, 0.06819, 0.06974, 0.0713, 0.07287, 0.07445, 0.07604,
            0.07764, 0.07925, 0.0809, 0.08259, 0.08432, 0.08609, 0.0879, 0.08975, 0.09164, 0.09356, 0.09553, 0.09754, 0.09959, 0.10168, 0.1038,
            0.10597, 0.10818, 0.11042, 0.11271, 0.11503, 0.1174, 0.11981, 0.12225, 0.12474, 0.12726, 0.12982, 0.13243, 0.13507, 0.13776, 0.14048,
            0.14324, 0.14605, 0.149, 0.1521, 0.15536, 0.15876, 0.16231, 0.16602, 0.16987, 0.17387, 0.17803, 0.18233, 0.18678, 0.19139, 0.19614,
            0.20104, 0.2061, 0.21173, 0.21793, 0.22471, 0.23206, 0.23999, 0.24899, 0.25907, 0.27022, 0.28245, 0.2955, 0.31572, 0.337, 0.36618,
            0.40669, 0.4766, 0.59331, 0.63382, 0.663, 0.68428, 0.7045, 0.71755, 0.72978, 0.74093, 0.75101, 0.76001, 0.76794, 0.77529, 0.78207,
            0.78827, 0.7939, 0.79896, 0.80386, 0.80861, 0.81322, 0.81767, 0.82197, 0.82613, 0.83013, 0.83398, 0.83769, 0.84124, 0.84464, 0.8479,
            0.851, 0.85395, 0.85676, 0.85952, 0.86224, 0.86493, 0.86757, 0.87018, 0.87274, 0.87526, 0.87775, 0.88019, 0.8826, 0.88497, 0.88729,
            0.88958, 0.89182, 0.89403, 0.8962, 0.89832, 0.90041, 0.90246, 0.90447, 0.90644, 0.90836, 0.91025, 0.9121, 0.91391, 0.91568, 0.91741,
            0.9191, 0.92075, 0.92236, 0.92396, 0.92555, 0.92713, 0.9287, 0.93026, 0.93181, 0.93335, 0.93488, 0.9364, 0.93791, 0.93941, 0.9409,
            0.94238, 0.94385, 0.94531, 0.94676, 0.94821, 0.94964, 0.95106, 0.95247, 0.95387, 0.95526, 0.95664, 0.95801, 0.95938, 0.96073, 0.96207,
            0.9634, 0.96472, 0.96603, 0.96733, 0.96863, 0.96991, 0.97118, 0.97244, 0.97369, 0.97494, 0.97617, 0.97739, 0.9786, 0.97981, 0.981,
            0.98218, 0.98335, 0.98452, 0.98567, 0.98681, 0.98794, 0.98907, 0.99018, 0.99128, 0.99237, 0.99346, 0.99453, 0.99559, 0.99665, 0.99769,
            0.99872, 1.0}

        ' Scales points 0 to 240 to percent; a shorter literal would stop this loop with an index
        ' error.
        For X = 0 To 240
            NOAA_CData(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads NOAA_DData for NewNRCS case 69.
    ''' </summary>
    Public Sub LoadNOAA_DData()

        ReDim NOAA_DData(240)
        ' Cumulative fractions from 0.0 to 1.0.
        NOAA_DData = {0.0, 0.0011, 0.0022, 0.00332, 0.00445, 0.00559, 0.00674, 0.0079, 0.00907, 0.01025, 0.01145, 0.01265, 0.01387, 0.0151, 0.01634,
            0.01759, 0.01885, 0.02012, 0.0214, 0.0227, 0.024, 0.02532, 0.02665, 0.02799, 0.02934, 0.0307, 0.03207, 0.03346, 0.03485, 0.03626, 0.03767,
            0.0391, 0.04054, 0.04199, 0.04345, 0.04493, 0.04641, 0.04791, 0.04941, 0.05093, 0.05246, 0.054, 0.05555, 0.05711, 0.05869, 0.06027,
            0.06187, 0.06347, 0.06509, 0.06672, 0.06836, 0.07001, 0.07167, 0.07335, 0.07503, 0.07673, 0.07843, 0.08015, 0.08188, 0.08362, 0.08537,
            0.08717, 0.08901, 0.0909, 0.09283, 0.0948, 0.09682, 0.09888, 0.10099, 0.10314, 0.10534, 0.10758, 0.10987, 0.1122, 0.11458, 0.117, 0.11946,
            0.12197, 0.12453, 0.12712, 0.12977, 0.13246, 0.13519, 0.13796, 0.14079, 0.14365, 0.14656, 0.14952, 0.15252, 0.15556, 0.15865, 0.1619,
            0.1653, 0.16887, 0.17259, 0.17647, 0.18051, 0.1847, 0.18906, 0.19357, 0.19824, 0.20307, 0.20805, 0.2132, 0.2185, 0.22396, 0.23, 0.23662,
            0.24382, 0.2516, 0.25995, 0.26933, 0.27972, 0.29113, 0.30356, 0.317, 0.3351, 0.35415, 0.38028, 0.41654, 0.47909, 0.58346, 0.61972,
            0.64585, 0.6649, 0.683, 0.69644, 0.70887, 0.72028, 0.73067, 0.74005, 0.7484, 0.75618, 0.76338, 0.77, 0.77604, 0.7815, 0.7868, 0.79195,
            0.79693, 0.80176, 0.80643, 0.81094, 0.8153, 0.81949, 0.82353, 0.82741, 0.83113, 0.8347, 0.8381, 0.84135, 0.84444, 0.84748, 0.85048,
            0.85344, 0.85635, 0.85921, 0.86204, 0.86481, 0.86754, 0.87023, 0.87288, 0.87547, 0.87803, 0.88054, 0.883, 0.88542, 0.8878, 0.89013,
            0.89242, 0.89466, 0.89686, 0.89901, 0.90112, 0.90318, 0.9052, 0.90717, 0.9091, 0.91099, 0.91283, 0.91463, 0.91638, 0.91812, 0.91985,
            0.92157, 0.92327, 0.92497, 0.92665, 0.92833, 0.92999, 0.93164, 0.93328, 0.93491, 0.93653, 0.93813, 0.93973, 0.94131, 0.94289, 0.94445,
            0.946, 0.94754, 0.94907, 0.95059, 0.95209, 0.95359, 0.95507, 0.95655, 0.95801, 0.95946, 0.9609, 0.96233, 0.96374, 0.96515, 0.96654,
            0.96793, 0.9693, 0.97066, 0.97201, 0.97335, 0.97468, 0.976, 0.9773, 0.9786, 0.97988, 0.98115, 0.98241, 0.98366, 0.9849, 0.98613, 0.98735,
            0.98855, 0.98975, 0.99093, 0.9921, 0.99326, 0.99441, 0.99555, 0.99668, 0.99779, 0.9989, 1.0}

        ' Converts the fresh literal to percent, so the final point becomes 100.
        For X = 0 To 240
            NOAA_DData(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads NRCC_AData, which NewNRCS reads for StmIndex 70, in percent.
    ''' </summary>
    Public Sub LoadNRCC_AData()

        ReDim NRCC_AData(240)
        ' Fractions of total depth, 0.0 first and 1.0 last, one per point of the grid NewNRCS
        ' walks.
        NRCC_AData = {0.0, 0.00098, 0.00177, 0.00257, 0.00338, 0.0042, 0.00503, 0.00587, 0.00671, 0.00757, 0.00844, 0.00932, 0.0102, 0.0111, 0.01201,
            0.01292, 0.01385, 0.01478, 0.01573, 0.01668, 0.01764, 0.01862, 0.0196, 0.02059, 0.02159, 0.0226, 0.02362, 0.02466, 0.0257, 0.02674,
            0.0278, 0.02887, 0.02995, 0.03104, 0.03214, 0.03324, 0.03436, 0.03549, 0.03662, 0.03777, 0.03892, 0.04009, 0.04126, 0.04244, 0.04364,
            0.04484, 0.04605, 0.04727, 0.0485, 0.04974, 0.05099, 0.05225, 0.05352, 0.0548, 0.05609, 0.05739, 0.0587, 0.06002, 0.06134, 0.06268,
            0.06403, 0.06541, 0.06683, 0.06829, 0.06979, 0.07133, 0.07291, 0.07452, 0.07617, 0.07786, 0.07959, 0.08136, 0.08317, 0.08501, 0.08689,
            0.08881, 0.09077, 0.09277, 0.0948, 0.09688, 0.09899, 0.10114, 0.10333, 0.10555, 0.10782, 0.11012, 0.11246, 0.11484, 0.11726, 0.11972,
            0.12221, 0.12486, 0.12766, 0.13061, 0.13372, 0.13698, 0.1404, 0.14396, 0.14768, 0.15156, 0.15558, 0.15976, 0.16409, 0.16858, 0.17322,
            0.17801, 0.18342, 0.18943, 0.19606, 0.2033, 0.21116, 0.22023, 0.23052, 0.24203, 0.25475, 0.2685, 0.29024, 0.31312, 0.34504, 0.39033,
            0.47094, 0.60967, 0.65496, 0.68688, 0.70976, 0.7315, 0.74525, 0.75797, 0.76948, 0.77977, 0.78884, 0.7967, 0.80394, 0.81057, 0.81658,
            0.82199, 0.82678, 0.83142, 0.83591, 0.84024, 0.84442, 0.84844, 0.85232, 0.85604, 0.8596, 0.86302, 0.86628, 0.86939, 0.87234, 0.87514,
            0.87779, 0.88028, 0.88274, 0.88516, 0.88754, 0.88988, 0.89218, 0.89445, 0.89667, 0.89886, 0.90101, 0.90312, 0.9052, 0.90723, 0.90923,
            0.91119, 0.91311, 0.91499, 0.91683, 0.91864, 0.92041, 0.92214, 0.92383, 0.92548, 0.92709, 0.92867, 0.93021, 0.93171, 0.93317, 0.93459,
            0.93597, 0.93732, 0.93866, 0.93998, 0.9413, 0.94261, 0.94391, 0.9452, 0.94648, 0.94775, 0.94901, 0.95026, 0.9515, 0.95273, 0.95395,
            0.95516, 0.95636, 0.95756, 0.95874, 0.95991, 0.96108, 0.96223, 0.96338, 0.96451, 0.96564, 0.96676, 0.96786, 0.96896, 0.97005, 0.97113,
            0.9722, 0.97326, 0.9743, 0.97534, 0.97638, 0.9774, 0.97841, 0.97941, 0.9804, 0.98138, 0.98236, 0.98332, 0.98427, 0.98522, 0.98615,
            0.98708, 0.98799, 0.9889, 0.9898, 0.99068, 0.99156, 0.99243, 0.99329, 0.99413, 0.99497, 0.9958, 0.99662, 0.99743, 0.99823, 0.99902, 1.0}

        ' Percent scaling applied once per call to the newly assigned values.
        For X = 0 To 240
            NRCC_AData(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads NRCC_BData for NewNRCS case 71.
    ''' </summary>
    Public Sub LoadNRCC_BData()

        ReDim NRCC_BData(240)
        ' Cumulative fractions from 0.0 to 1.0, consumed pairwise by the interpolation.
        NRCC_BData = {0.0, 0.0012, 0.00217, 0.00315, 0.00414, 0.00514, 0.00615, 0.00717, 0.0082, 0.00924, 0.01029, 0.01134, 0.01241, 0.01349, 0.01458,
            0.01567, 0.01678, 0.0179, 0.01902, 0.02016, 0.02131, 0.02246, 0.02363, 0.0248, 0.02598, 0.02718, 0.02838, 0.0296, 0.03082, 0.03205,
            0.0333, 0.03455, 0.03581, 0.03708, 0.03836, 0.03966, 0.04096, 0.04227, 0.04359, 0.04492, 0.04626, 0.04761, 0.04897, 0.05034, 0.05172,
            0.0531, 0.0545, 0.05591, 0.05733, 0.05875, 0.06019, 0.06164, 0.0631, 0.06456, 0.06604, 0.06752, 0.06902, 0.07052, 0.07204, 0.07356,
            0.0751, 0.07667, 0.07828, 0.07993, 0.08162, 0.08335, 0.08512, 0.08693, 0.08877, 0.09065, 0.09258, 0.09454, 0.09654, 0.09858, 0.10066,
            0.10277, 0.10493, 0.10713, 0.10936, 0.11163, 0.11394, 0.11629, 0.11868, 0.12111, 0.12358, 0.12608, 0.12863, 0.13121, 0.13383, 0.1365,
            0.1392, 0.14204, 0.14504, 0.14818, 0.15148, 0.15492, 0.1585, 0.16224, 0.16613, 0.17016, 0.17434, 0.17867, 0.18314, 0.18777, 0.19254,
            0.19746, 0.20296, 0.20902, 0.21566, 0.22286, 0.23064, 0.2395, 0.24944, 0.26046, 0.27256, 0.2855, 0.30562, 0.3268, 0.35636, 0.39831,
            0.47304, 0.60169, 0.64364, 0.6732, 0.69438, 0.7145, 0.72744, 0.73954, 0.75056, 0.7605, 0.76936, 0.77714, 0.78434, 0.79098, 0.79704,
            0.80254, 0.80746, 0.81223, 0.81686, 0.82133, 0.82566, 0.82984, 0.83387, 0.83776, 0.8415, 0.84508, 0.84852, 0.85182, 0.85496, 0.85796,
            0.8608, 0.8635, 0.86617, 0.86879, 0.87137, 0.87392, 0.87642, 0.87889, 0.88132, 0.88371, 0.88606, 0.88837, 0.89064, 0.89287, 0.89507,
            0.89723, 0.89934, 0.90142, 0.90346, 0.90546, 0.90742, 0.90935, 0.91123, 0.91307, 0.91488, 0.91665, 0.91838, 0.92007, 0.92172, 0.92333,
            0.9249, 0.92644, 0.92796, 0.92948, 0.93098, 0.93248, 0.93396, 0.93544, 0.9369, 0.93836, 0.93981, 0.94125, 0.94267, 0.94409, 0.9455,
            0.9469, 0.94828, 0.94966, 0.95103, 0.95239, 0.95374, 0.95508, 0.95641, 0.95773, 0.95904, 0.96034, 0.96164, 0.96292, 0.96419, 0.96545,
            0.9667, 0.96795, 0.96918, 0.9704, 0.97162, 0.97282, 0.97401, 0.9752, 0.97637, 0.97754, 0.97869, 0.97984, 0.98098, 0.9821, 0.98322,
            0.98433, 0.98542, 0.98651, 0.98759, 0.98866, 0.98971, 0.99076, 0.9918, 0.99283, 0.99385, 0.99486, 0.99586, 0.99685, 0.99783, 0.9988, 1.0}

        ' Brings every point into percent, as NewNRCS expects.
        For X = 0 To 240
            NRCC_BData(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads NRCC_CData for NewNRCS case 72, replacing any earlier contents.
    ''' </summary>
    Public Sub LoadNRCC_CData()

        ReDim NRCC_CData(240)
        ' Fractions of total depth, starting at 0.0 and ending at 1.0.
        NRCC_CData = {0.0, 0.00112, 0.00224, 0.00337, 0.00451, 0.00566, 0.00683, 0.008, 0.00919, 0.01038, 0.01159, 0.01281, 0.01404, 0.01528, 0.01653,
            0.01779, 0.01906, 0.02034, 0.02164, 0.02294, 0.02426, 0.02558, 0.02692, 0.02827, 0.02963, 0.031, 0.03238, 0.03377, 0.03517, 0.03658,
            0.03801, 0.03944, 0.04089, 0.04235, 0.04381, 0.04529, 0.04678, 0.04828, 0.04979, 0.05132, 0.05285, 0.05439, 0.05595, 0.05751, 0.05909,
            0.06068, 0.06228, 0.06388, 0.0655, 0.06714, 0.06878, 0.07043, 0.07209, 0.07377, 0.07545, 0.07715, 0.07886, 0.08057, 0.0823, 0.08404,
            0.08579, 0.08759, 0.08942, 0.09131, 0.09323, 0.0952, 0.09721, 0.09926, 0.10136, 0.10351, 0.10569, 0.10792, 0.11019, 0.11251, 0.11487,
            0.11727, 0.11972, 0.12221, 0.12474, 0.12732, 0.12994, 0.1326, 0.13531, 0.13806, 0.14086, 0.14369, 0.14658, 0.1495, 0.15247, 0.15548,
            0.15854, 0.16174, 0.16511, 0.16862, 0.17229, 0.17611, 0.18008, 0.18421, 0.18849, 0.19292, 0.1975, 0.20224, 0.20713, 0.21218, 0.21737,
            0.22272, 0.22863, 0.23509, 0.24211, 0.24969, 0.25782, 0.26692, 0.27699, 0.28803, 0.30004, 0.313, 0.3304, 0.34872, 0.37436, 0.41087,
            0.47619, 0.58913, 0.62564, 0.65128, 0.6696, 0.687, 0.69996, 0.71197, 0.72301, 0.73308, 0.74218, 0.75031, 0.75789, 0.76491, 0.77137,
            0.77728, 0.78263, 0.78782, 0.79287, 0.79776, 0.8025, 0.80708, 0.81151, 0.81579, 0.81992, 0.82389, 0.82771, 0.83138, 0.83489, 0.83826,
            0.84146, 0.84452, 0.84753, 0.8505, 0.85342, 0.85631, 0.85914, 0.86194, 0.86469, 0.8674, 0.87006, 0.87268, 0.87526, 0.87779, 0.88028,
            0.88273, 0.88513, 0.88749, 0.88981, 0.89208, 0.89431, 0.89649, 0.89864, 0.90074, 0.90279, 0.9048, 0.90677, 0.90869, 0.91058, 0.91241,
            0.91421, 0.91596, 0.9177, 0.91943, 0.92114, 0.92285, 0.92455, 0.92623, 0.92791, 0.92957, 0.93122, 0.93286, 0.9345, 0.93612, 0.93772,
            0.93932, 0.94091, 0.94249, 0.94405, 0.94561, 0.94715, 0.94868, 0.95021, 0.95172, 0.95322, 0.95471, 0.95619, 0.95765, 0.95911, 0.96056,
            0.96199, 0.96342, 0.96483, 0.96623, 0.96762, 0.969, 0.97037, 0.97173, 0.97308, 0.97442, 0.97574, 0.97706, 0.97836, 0.97966, 0.98094,
            0.98221, 0.98347, 0.98472, 0.98596, 0.98719, 0.98841, 0.98962, 0.99081, 0.992, 0.99317, 0.99434, 0.99549, 0.99663, 0.99776, 0.99888, 1.0}

        ' Scales to percent; because the literal was just reassigned, repeat calls give the same
        ' result.
        For X = 0 To 240
            NRCC_CData(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads NRCC_DData for NewNRCS case 73.
    ''' </summary>
    Public Sub LoadNRCC_DData()

        ReDim NRCC_DData(240)
        ' Cumulative fractions from 0.0 to 1.0.
        NRCC_DData = {0.0, 0.00146, 0.00287, 0.0043, 0.00573, 0.00718, 0.00863, 0.0101, 0.01158, 0.01306, 0.01456, 0.01607, 0.01759, 0.01912, 0.02066,
            0.02221, 0.02378, 0.02535, 0.02693, 0.02853, 0.03013, 0.03175, 0.03337, 0.03501, 0.03665, 0.03831, 0.03998, 0.04166, 0.04335, 0.04505,
            0.04676, 0.04848, 0.05021, 0.05195, 0.05371, 0.05547, 0.05724, 0.05903, 0.06082, 0.06263, 0.06445, 0.06627, 0.06811, 0.06996, 0.07182,
            0.07369, 0.07557, 0.07746, 0.07936, 0.08127, 0.08319, 0.08512, 0.08707, 0.08902, 0.09099, 0.09296, 0.09495, 0.09694, 0.09895, 0.10097,
            0.103, 0.10507, 0.10718, 0.10934, 0.11153, 0.11377, 0.11606, 0.11838, 0.12075, 0.12316, 0.12561, 0.1281, 0.13064, 0.13322, 0.13584,
            0.1385, 0.14121, 0.14396, 0.14675, 0.14958, 0.15246, 0.15538, 0.15834, 0.16134, 0.16439, 0.16747, 0.1706, 0.17378, 0.17699, 0.18025,
            0.18355, 0.18699, 0.19056, 0.19428, 0.19814, 0.20214, 0.20628, 0.21055, 0.21497, 0.21953, 0.22423, 0.22906, 0.23404, 0.23915, 0.24441,
            0.2498, 0.25568, 0.26205, 0.2689, 0.27624, 0.28406, 0.29268, 0.30208, 0.31228, 0.32327, 0.335, 0.35037, 0.36655, 0.38919, 0.42143,
            0.47904, 0.57857, 0.61081, 0.63345, 0.64963, 0.665, 0.67673, 0.68772, 0.69792, 0.70732, 0.71594, 0.72376, 0.7311, 0.73795, 0.74432,
            0.7502, 0.75559, 0.76085, 0.76596, 0.77094, 0.77577, 0.78047, 0.78503, 0.78945, 0.79372, 0.79786, 0.80186, 0.80572, 0.80944, 0.81301,
            0.81645, 0.81975, 0.82301, 0.82622, 0.8294, 0.83253, 0.83561, 0.83866, 0.84166, 0.84462, 0.84754, 0.85042, 0.85325, 0.85604, 0.85879,
            0.8615, 0.86416, 0.86678, 0.86936, 0.8719, 0.87439, 0.87684, 0.87925, 0.88162, 0.88394, 0.88623, 0.88847, 0.89066, 0.89282, 0.89493,
            0.897, 0.89903, 0.90105, 0.90306, 0.90505, 0.90704, 0.90901, 0.91098, 0.91293, 0.91488, 0.91681, 0.91873, 0.92064, 0.92254, 0.92443,
            0.92631, 0.92818, 0.93004, 0.93189, 0.93373, 0.93555, 0.93737, 0.93918, 0.94097, 0.94276, 0.94453, 0.94629, 0.94805, 0.94979, 0.95152,
            0.95324, 0.95495, 0.95665, 0.95834, 0.96002, 0.96169, 0.96335, 0.96499, 0.96663, 0.96825, 0.96987, 0.97147, 0.97307, 0.97465, 0.97622,
            0.97779, 0.97934, 0.98088, 0.98241, 0.98393, 0.98544, 0.98694, 0.98842, 0.9899, 0.99137, 0.99282, 0.99427, 0.9957, 0.99713, 0.99854, 1.0}

        ' Converts points 0 to 240 to percent, so the last storm step reaches Precip.
        For X = 0 To 240
            NRCC_DData(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads CA1Data, which NewNRCS reads for StmIndex 74, in percent.
    ''' </summary>
    Public Sub LoadCA1Data()

        ReDim CA1Data(240)
        ' Fractions of total depth, 0.0 first and 1.0 last.
        CA1Data = {0.0, 0.00314, 0.00625, 0.00936, 0.01248, 0.01561, 0.01874, 0.02189, 0.02503, 0.02819, 0.03135, 0.03452, 0.03769, 0.04087, 0.04406,
            0.04725, 0.05045, 0.05366, 0.05687, 0.06009, 0.06332, 0.06656, 0.0698, 0.07304, 0.0763, 0.07956, 0.08282, 0.0861, 0.08938, 0.09266,
            0.09596, 0.09925, 0.10256, 0.10587, 0.10919, 0.11252, 0.11585, 0.11919, 0.12254, 0.12589, 0.12925, 0.13261, 0.13599, 0.13936, 0.14275,
            0.14614, 0.14954, 0.15295, 0.15636, 0.15978, 0.1632, 0.16663, 0.17007, 0.17352, 0.17697, 0.18043, 0.18389, 0.18736, 0.19084, 0.19432,
            0.19781, 0.20133, 0.20488, 0.20845, 0.21204, 0.21567, 0.21931, 0.22299, 0.22669, 0.23042, 0.23418, 0.23796, 0.24177, 0.2456, 0.24946,
            0.25335, 0.25726, 0.2612, 0.26517, 0.26916, 0.27318, 0.27722, 0.2813, 0.28539, 0.28952, 0.29367, 0.29785, 0.30205, 0.30628, 0.31054,
            0.31482, 0.31917, 0.32358, 0.32806, 0.3326, 0.33721, 0.34189, 0.34662, 0.35143, 0.3563, 0.36123, 0.36623, 0.37129, 0.37642, 0.38162,
            0.38688, 0.39232, 0.39794, 0.40375, 0.40974, 0.41591, 0.42229, 0.4289, 0.43573, 0.44277, 0.45, 0.45787, 0.46615, 0.47567, 0.48607,
            0.49874, 0.51393, 0.52433, 0.53385, 0.54213, 0.55, 0.55723, 0.56427, 0.5711, 0.57771, 0.58409, 0.59026, 0.59625, 0.60206, 0.60768,
            0.61312, 0.61838, 0.62358, 0.62871, 0.63377, 0.63877, 0.6437, 0.64857, 0.65338, 0.65811, 0.66279, 0.6674, 0.67194, 0.67642, 0.68083,
            0.68518, 0.68946, 0.69372, 0.69795, 0.70215, 0.70633, 0.71048, 0.71461, 0.7187, 0.72278, 0.72682, 0.73084, 0.73483, 0.7388, 0.74274,
            0.74665, 0.75054, 0.7544, 0.75823, 0.76204, 0.76582, 0.76958, 0.77331, 0.77701, 0.78069, 0.78433, 0.78796, 0.79155, 0.79512, 0.79867,
            0.80219, 0.80568, 0.80916, 0.81264, 0.81611, 0.81957, 0.82303, 0.82648, 0.82993, 0.83337, 0.8368, 0.84022, 0.84364, 0.84705, 0.85046,
            0.85386, 0.85725, 0.86064, 0.86401, 0.86739, 0.87075, 0.87411, 0.87746, 0.88081, 0.88415, 0.88748, 0.89081, 0.89413, 0.89744, 0.90075,
            0.90404, 0.90734, 0.91062, 0.9139, 0.91718, 0.92044, 0.9237, 0.92696, 0.9302, 0.93344, 0.93668, 0.93991, 0.94313, 0.94634, 0.94955,
            0.95275, 0.95594, 0.95913, 0.96231, 0.96548, 0.96865, 0.97181, 0.97497, 0.97811, 0.98126, 0.98439, 0.98752, 0.99064, 0.99375, 0.99686, 1.0}

        ' Each call scales only the values just assigned, never an already scaled table.
        For X = 0 To 240
            CA1Data(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads CA2Data for NewNRCS case 75.
    ''' </summary>
    Public Sub LoadCA2Data()

        ReDim CA2Data(240)
        ' Cumulative fractions from 0.0 to 1.0, read as segment ends by the interpolation.
        CA2Data = {0.0, 0.0025, 0.00501, 0.00753, 0.01006, 0.0126, 0.01515, 0.01771, 0.02027, 0.02285, 0.02544, 0.02803, 0.03064, 0.03326, 0.03588,
            0.03851, 0.04116, 0.04381, 0.04648, 0.04915, 0.05183, 0.05452, 0.05722, 0.05994, 0.06266, 0.06539, 0.06813, 0.07088, 0.07363, 0.0764,
            0.07918, 0.08197, 0.08477, 0.08757, 0.09039, 0.09322, 0.09605, 0.0989, 0.10175, 0.10462, 0.10749, 0.11037, 0.11327, 0.11617, 0.11908,
            0.122, 0.12493, 0.12787, 0.13083, 0.13379, 0.13675, 0.13973, 0.14272, 0.14572, 0.14873, 0.15175, 0.15477, 0.15781, 0.16086, 0.16391,
            0.16698, 0.17008, 0.17322, 0.1764, 0.17962, 0.18288, 0.18617, 0.18951, 0.19288, 0.19629, 0.19974, 0.20322, 0.20675, 0.21031, 0.21391,
            0.21755, 0.22123, 0.22495, 0.2287, 0.23249, 0.23632, 0.24019, 0.2441, 0.24805, 0.25203, 0.25605, 0.26012, 0.26421, 0.26835, 0.27253,
            0.27674, 0.28106, 0.28549, 0.29002, 0.29465, 0.2994, 0.30424, 0.3092, 0.31425, 0.31942, 0.32469, 0.33006, 0.33554, 0.34113, 0.34682,
            0.35262, 0.35874, 0.36518, 0.37194, 0.37902, 0.38643, 0.39427, 0.40254, 0.41126, 0.42041, 0.43, 0.44109, 0.45275, 0.46612, 0.48066,
            0.4983, 0.51934, 0.53388, 0.54725, 0.55891, 0.57, 0.57959, 0.58874, 0.59746, 0.60573, 0.61357, 0.62098, 0.62806, 0.63482, 0.64126,
            0.64738, 0.65318, 0.65887, 0.66446, 0.66994, 0.67531, 0.68058, 0.68575, 0.6908, 0.69576, 0.7006, 0.70535, 0.70998, 0.71451, 0.71894,
            0.72326, 0.72747, 0.73165, 0.73579, 0.73988, 0.74395, 0.74797, 0.75195, 0.7559, 0.75981, 0.76368, 0.76751, 0.7713, 0.77505, 0.77877,
            0.78245, 0.78609, 0.78969, 0.79325, 0.79678, 0.80026, 0.80371, 0.80712, 0.81049, 0.81383, 0.81712, 0.82038, 0.8236, 0.82678, 0.82992,
            0.83302, 0.83609, 0.83914, 0.84219, 0.84523, 0.84825, 0.85127, 0.85428, 0.85728, 0.86027, 0.86325, 0.86621, 0.86917, 0.87213, 0.87507,
            0.878, 0.88092, 0.88383, 0.88673, 0.88963, 0.89251, 0.89538, 0.89825, 0.9011, 0.90395, 0.90678, 0.90961, 0.91243, 0.91523, 0.91803,
            0.92082, 0.9236, 0.92637, 0.92912, 0.93187, 0.93461, 0.93734, 0.94006, 0.94278, 0.94548, 0.94817, 0.95085, 0.95352, 0.95619, 0.95884,
            0.96149, 0.96412, 0.96674, 0.96936, 0.97197, 0.97456, 0.97715, 0.97973, 0.98229, 0.98485, 0.9874, 0.98994, 0.99247, 0.99499, 0.9975, 1.0}

        ' Brings the table into percent for the 0.01 factor in NewNRCS.
        For X = 0 To 240
            CA2Data(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads CA3Data for NewNRCS case 76, replacing any earlier contents.
    ''' </summary>
    Public Sub LoadCA3Data()

        ReDim CA3Data(240)
        ' Fractions of total depth, starting at 0.0 and ending at 1.0.
        CA3Data = {0.0, 0.00203, 0.00406, 0.0061, 0.00815, 0.01021, 0.01228, 0.01435, 0.01644, 0.01854, 0.02065, 0.02276, 0.02489, 0.02702, 0.02917,
            0.03132, 0.03349, 0.03566, 0.03784, 0.04003, 0.04224, 0.04445, 0.04667, 0.0489, 0.05114, 0.05339, 0.05565, 0.05792, 0.06019, 0.06248,
            0.06478, 0.06709, 0.0694, 0.07173, 0.07406, 0.07641, 0.07876, 0.08112, 0.0835, 0.08588, 0.08827, 0.09067, 0.09309, 0.09551, 0.09794,
            0.10038, 0.10283, 0.10529, 0.10775, 0.11023, 0.11272, 0.11522, 0.11772, 0.12024, 0.12276, 0.1253, 0.12784, 0.1304, 0.13296, 0.13553,
            0.13812, 0.14074, 0.1434, 0.14609, 0.14883, 0.1516, 0.15441, 0.15726, 0.16015, 0.16307, 0.16604, 0.16904, 0.17208, 0.17516, 0.17827,
            0.18142, 0.18462, 0.18785, 0.19111, 0.19442, 0.19776, 0.20115, 0.20457, 0.20802, 0.21152, 0.21506, 0.21863, 0.22224, 0.22589, 0.22957,
            0.2333, 0.23713, 0.24108, 0.24513, 0.2493, 0.25358, 0.25796, 0.26246, 0.26706, 0.27178, 0.27661, 0.28154, 0.28659, 0.29175, 0.29702,
            0.3024, 0.30812, 0.31419, 0.32062, 0.32738, 0.3345, 0.34211, 0.35022, 0.35882, 0.36792, 0.3775, 0.38892, 0.40093, 0.41776, 0.44171,
            0.48448, 0.55829, 0.58224, 0.59907, 0.61108, 0.6225, 0.63208, 0.64118, 0.64978, 0.65789, 0.6655, 0.67262, 0.67938, 0.68581, 0.69188,
            0.6976, 0.70298, 0.70825, 0.71341, 0.71846, 0.72339, 0.72822, 0.73294, 0.73754, 0.74204, 0.74642, 0.7507, 0.75487, 0.75892, 0.76287,
            0.7667, 0.77043, 0.77411, 0.77776, 0.78137, 0.78494, 0.78848, 0.79198, 0.79543, 0.79885, 0.80224, 0.80558, 0.80889, 0.81215, 0.81538,
            0.81858, 0.82173, 0.82484, 0.82792, 0.83096, 0.83396, 0.83693, 0.83985, 0.84274, 0.84559, 0.8484, 0.85117, 0.85391, 0.8566, 0.85926,
            0.86188, 0.86447, 0.86704, 0.8696, 0.87216, 0.8747, 0.87724, 0.87976, 0.88228, 0.88478, 0.88728, 0.88977, 0.89225, 0.89471, 0.89717,
            0.89962, 0.90206, 0.90449, 0.90691, 0.90933, 0.91173, 0.91412, 0.9165, 0.91887, 0.92124, 0.92359, 0.92594, 0.92827, 0.9306, 0.93291,
            0.93522, 0.93752, 0.93981, 0.94208, 0.94435, 0.94661, 0.94886, 0.9511, 0.95333, 0.95555, 0.95776, 0.95997, 0.96216, 0.96434, 0.96651,
            0.96868, 0.97083, 0.97298, 0.97511, 0.97724, 0.97935, 0.98146, 0.98356, 0.98565, 0.98772, 0.98979, 0.99185, 0.9939, 0.99594, 0.99797, 1.0}

        ' Percent scaling over indices 0 to 240, the range NewNRCS reads.
        For X = 0 To 240
            CA3Data(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads CA4Data for NewNRCS case 77.
    ''' </summary>
    Public Sub LoadCA4Data()

        ReDim CA4Data(240)
        ' Cumulative fractions from 0.0 to 1.0, one per grid point.
        CA4Data = {0.0, 0.00262, 0.00524, 0.00787, 0.01051, 0.01315, 0.0158, 0.01846, 0.02113, 0.0238, 0.02648, 0.02917, 0.03187, 0.03457, 0.03728,
            0.04, 0.04272, 0.04545, 0.04819, 0.05094, 0.05369, 0.05645, 0.05922, 0.062, 0.06478, 0.06757, 0.07037, 0.07317, 0.07598, 0.0788, 0.08163,
            0.08446, 0.0873, 0.09015, 0.09301, 0.09587, 0.09874, 0.10162, 0.1045, 0.1074, 0.11029, 0.1132, 0.11612, 0.11904, 0.12197, 0.1249, 0.12785,
            0.1308, 0.13375, 0.13672, 0.13969, 0.14267, 0.14566, 0.14865, 0.15165, 0.15466, 0.15768, 0.1607, 0.16373, 0.16677, 0.16982, 0.17289,
            0.176, 0.17913, 0.18229, 0.18548, 0.1887, 0.19195, 0.19523, 0.19854, 0.20188, 0.20524, 0.20864, 0.21206, 0.21552, 0.219, 0.22251, 0.22605,
            0.22963, 0.23323, 0.23685, 0.24051, 0.2442, 0.24792, 0.25166, 0.25544, 0.25924, 0.26308, 0.26694, 0.27083, 0.27475, 0.27875, 0.28282,
            0.28697, 0.29119, 0.29549, 0.29986, 0.30431, 0.30884, 0.31344, 0.31811, 0.32286, 0.32769, 0.33259, 0.33757, 0.34262, 0.3479, 0.35339,
            0.35909, 0.36502, 0.37117, 0.37759, 0.38428, 0.39125, 0.39849, 0.406, 0.41434, 0.42311, 0.43561, 0.45377, 0.48711, 0.54623, 0.56439,
            0.57689, 0.58566, 0.594, 0.60151, 0.60875, 0.61572, 0.62241, 0.62883, 0.63498, 0.64091, 0.64661, 0.6521, 0.65738, 0.66243, 0.66741,
            0.67231, 0.67714, 0.68189, 0.68656, 0.69116, 0.69569, 0.70014, 0.70451, 0.70881, 0.71303, 0.71718, 0.72125, 0.72525, 0.72917, 0.73306,
            0.73692, 0.74076, 0.74456, 0.74834, 0.75208, 0.7558, 0.75949, 0.76315, 0.76677, 0.77037, 0.77394, 0.77749, 0.781, 0.78448, 0.78794,
            0.79136, 0.79476, 0.79812, 0.80146, 0.80477, 0.80805, 0.8113, 0.81452, 0.81771, 0.82087, 0.824, 0.82711, 0.83018, 0.83323, 0.83627,
            0.8393, 0.84232, 0.84534, 0.84835, 0.85135, 0.85434, 0.85733, 0.86031, 0.86328, 0.86625, 0.8692, 0.87215, 0.8751, 0.87803, 0.88096,
            0.88388, 0.8868, 0.88971, 0.8926, 0.8955, 0.89838, 0.90126, 0.90413, 0.90699, 0.90985, 0.9127, 0.91554, 0.91837, 0.9212, 0.92402, 0.92683,
            0.92963, 0.93243, 0.93522, 0.938, 0.94078, 0.94355, 0.94631, 0.94906, 0.95181, 0.95455, 0.95728, 0.96, 0.96272, 0.96543, 0.96813, 0.97083,
            0.97352, 0.9762, 0.97887, 0.98154, 0.9842, 0.98685, 0.98949, 0.99213, 0.99476, 0.99738, 1.0}

        ' Converts to percent once per call, so the first point stays 0 and the last becomes 100.
        For X = 0 To 240
            CA4Data(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads CA5Data for NewNRCS case 78.
    ''' </summary>
    Public Sub LoadCA5Data()

        ReDim CA5Data(240)
        ' Fractions of total depth, 0.0 first and 1.0 last.
        CA5Data = {0.0, 0.00216, 0.00431, 0.00648, 0.00865, 0.01083, 0.01302, 0.01522, 0.01743, 0.01965, 0.02188, 0.02412, 0.02637, 0.02862, 0.03089,
            0.03316, 0.03545, 0.03774, 0.04005, 0.04236, 0.04468, 0.04702, 0.04936, 0.05171, 0.05407, 0.05644, 0.05882, 0.0612, 0.0636, 0.06601,
            0.06842, 0.07085, 0.07329, 0.07573, 0.07818, 0.08065, 0.08312, 0.0856, 0.08809, 0.09059, 0.0931, 0.09562, 0.09815, 0.10069, 0.10324,
            0.1058, 0.10836, 0.11094, 0.11352, 0.11612, 0.11872, 0.12134, 0.12396, 0.12659, 0.12923, 0.13188, 0.13454, 0.13721, 0.13989, 0.14258,
            0.14528, 0.14801, 0.15079, 0.1536, 0.15645, 0.15933, 0.16225, 0.16522, 0.16821, 0.17125, 0.17432, 0.17743, 0.18058, 0.18377, 0.18699,
            0.19025, 0.19355, 0.19689, 0.20026, 0.20367, 0.20712, 0.21061, 0.21413, 0.21769, 0.22129, 0.22493, 0.2286, 0.23231, 0.23606, 0.23985,
            0.24367, 0.24761, 0.25164, 0.25579, 0.26004, 0.2644, 0.26887, 0.27344, 0.27812, 0.28291, 0.2878, 0.2928, 0.29791, 0.30313, 0.30845,
            0.31388, 0.31964, 0.32574, 0.33217, 0.33893, 0.34603, 0.35359, 0.36162, 0.37012, 0.37909, 0.3885, 0.39964, 0.41136, 0.4274, 0.44957,
            0.48753, 0.55043, 0.5726, 0.58864, 0.60036, 0.6115, 0.62091, 0.62988, 0.63838, 0.64641, 0.65397, 0.66107, 0.66783, 0.67426, 0.68036,
            0.68612, 0.69155, 0.69687, 0.70209, 0.7072, 0.7122, 0.71709, 0.72188, 0.72656, 0.73113, 0.7356, 0.73996, 0.74421, 0.74836, 0.75239,
            0.75633, 0.76015, 0.76394, 0.76769, 0.7714, 0.77507, 0.77871, 0.78231, 0.78587, 0.78939, 0.79288, 0.79633, 0.79974, 0.80311, 0.80645,
            0.80975, 0.81301, 0.81623, 0.81942, 0.82257, 0.82568, 0.82875, 0.83179, 0.83478, 0.83775, 0.84067, 0.84355, 0.8464, 0.84921, 0.85199,
            0.85472, 0.85742, 0.86011, 0.86279, 0.86546, 0.86812, 0.87077, 0.87341, 0.87604, 0.87866, 0.88128, 0.88388, 0.88648, 0.88906, 0.89164,
            0.8942, 0.89676, 0.89931, 0.90185, 0.90438, 0.9069, 0.90941, 0.91191, 0.9144, 0.91688, 0.91935, 0.92182, 0.92427, 0.92671, 0.92915,
            0.93158, 0.93399, 0.9364, 0.9388, 0.94118, 0.94356, 0.94593, 0.94829, 0.95064, 0.95298, 0.95532, 0.95764, 0.95995, 0.96226, 0.96455,
            0.96684, 0.96911, 0.97138, 0.97363, 0.97588, 0.97812, 0.98035, 0.98257, 0.98478, 0.98698, 0.98917, 0.99135, 0.99352, 0.99568, 0.99784, 1.0}

        ' Scales the fresh literal to percent, as every loader here does.
        For X = 0 To 240
            CA5Data(X) *= 100    'ctr
        Next X

    End Sub

    ''' <summary>
    ''' Loads CA6Data for NewNRCS case 79, the last of the cases it handles.
    ''' </summary>
    Public Sub LoadCA6Data()

        ReDim CA6Data(240)
        ' Cumulative fractions from 0.0 to 1.0, read pairwise by the interpolation.
        CA6Data = {0.0, 0.00098, 0.00195, 0.00294, 0.00393, 0.00494, 0.00595, 0.00698, 0.00802, 0.00907, 0.01013, 0.0112, 0.01229, 0.01338, 0.01448,
            0.0156, 0.01672, 0.01786, 0.01901, 0.02017, 0.02134, 0.02252, 0.02371, 0.02491, 0.02612, 0.02735, 0.02858, 0.02983, 0.03108, 0.03235,
            0.03363, 0.03492, 0.03622, 0.03753, 0.03885, 0.04018, 0.04153, 0.04288, 0.04425, 0.04562, 0.04701, 0.04841, 0.04982, 0.05124, 0.05267,
            0.05411, 0.05556, 0.05702, 0.0585, 0.05998, 0.06148, 0.06298, 0.0645, 0.06603, 0.06757, 0.06912, 0.07068, 0.07225, 0.07383, 0.07543,
            0.07703, 0.07868, 0.08037, 0.0821, 0.08388, 0.0857, 0.08757, 0.08948, 0.09143, 0.09343, 0.09547, 0.09755, 0.09968, 0.10185, 0.10406,
            0.10632, 0.10862, 0.11096, 0.11335, 0.11578, 0.11825, 0.12077, 0.12333, 0.12594, 0.12858, 0.13128, 0.13401, 0.13679, 0.13961, 0.14248,
            0.14539, 0.14845, 0.15168, 0.15507, 0.15861, 0.16232, 0.16618, 0.1702, 0.17438, 0.17872, 0.18322, 0.18788, 0.1927, 0.19767, 0.20281,
            0.2081, 0.21399, 0.22047, 0.22755, 0.23522, 0.24349, 0.25284, 0.26327, 0.27477, 0.28735, 0.301, 0.31979, 0.33956, 0.36711, 0.4061,
            0.47527, 0.5939, 0.63289, 0.66044, 0.68021, 0.699, 0.71265, 0.72523, 0.73673, 0.74716, 0.75651, 0.76478, 0.77245, 0.77953, 0.78601,
            0.7919, 0.79719, 0.80233, 0.8073, 0.81212, 0.81678, 0.82128, 0.82562, 0.8298, 0.83382, 0.83768, 0.84139, 0.84493, 0.84832, 0.85155,
            0.85461, 0.85752, 0.86039, 0.86321, 0.86599, 0.86872, 0.87142, 0.87406, 0.87667, 0.87923, 0.88175, 0.88422, 0.88665, 0.88904, 0.89138,
            0.89368, 0.89594, 0.89815, 0.90032, 0.90245, 0.90453, 0.90657, 0.90857, 0.91052, 0.91243, 0.9143, 0.91612, 0.9179, 0.91963, 0.92132,
            0.92297, 0.92457, 0.92617, 0.92775, 0.92932, 0.93088, 0.93243, 0.93397, 0.9355, 0.93702, 0.93852, 0.94002, 0.9415, 0.94298, 0.94444,
            0.94589, 0.94733, 0.94876, 0.95018, 0.95159, 0.95299, 0.95438, 0.95575, 0.95712, 0.95847, 0.95982, 0.96115, 0.96247, 0.96378, 0.96508,
            0.96637, 0.96765, 0.96892, 0.97017, 0.97142, 0.97265, 0.97388, 0.97509, 0.97629, 0.97748, 0.97866, 0.97983, 0.98099, 0.98214, 0.98328,
            0.9844, 0.98552, 0.98662, 0.98771, 0.9888, 0.98987, 0.99093, 0.99198, 0.99302, 0.99405, 0.99506, 0.99607, 0.99706, 0.99805, 0.99902, 1.0}

        ' Converts every point to percent, so NewNRCS's 0.01 factor turns the final point back
        ' into the full Precip.
        For X = 0 To 240
            CA6Data(X) *= 100    'ctr
        Next X

    End Sub

#End Region

End Module
