Imports System.Runtime.InteropServices


Partial Module StormMod

#Region "Distributions"
    Private Sub SyntheticStorms()
        'purpose: generate synthetic storm patterns based on 1 hour balanced storm
        'method: holds the entire precip depth in first hr, second largest in 
        '   24th hr, 3rd largest in 2nd hr, 4th largest in the 23rd hr.....
        Dim hrs As Integer
        Dim xB, xD, xE, xF As Single
        Dim MaxIncr() As Single
        ReDim MaxIncr(Pts)
        Dim MaxVal As Single
        Dim newx As Integer
        Dim newy As Integer
        Dim PeakInt As Single
        Dim PeakType As Integer

        ' Every frequency column, including 0, is cleared before the storm is rebuilt.
        For Y = 0 To Idf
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
        If hrs > Pts - 2 Then
            hrs = Pts - 1
        End If

        For FIndex = 1 To Idf

            'storm parameters
            xB = CoeffB(FIndex)
            xD = CoeffD(FIndex)
            xE = CoeffE(FIndex)
            xF = CoeffF(FIndex)

            Dim altsum As Single = 0
            Dim AltVal, LogT As Single
            If IdfType = "FHA" Then
                For X = 1 To hrs
                    ' FHA intensity B / (t + D)^E per hour at t = X * Dur minutes, multiplied by t
                    ' / 60 hours, gives the cumulative depth to step X. Subtracting the previous
                    ' cumulative leaves this step's increment.
                    AltVal = xB / (X * Dur + xD) ^ xE * X * Dur / 60
                    Pt(StormIndex, X, FIndex) = AltVal - altsum
                    altsum = AltVal
                Next X
            Else 'POWELL
                For X = 1 To hrs
                    ' Math.Log is already the natural log, and the divisor ln(2.718282) is within
                    ' about one part in ten million of 1.
                    LogT = Math.Log(X * Dur) / Math.Log(2.718282) 'log base-e
                    ' Intensity is a cubic in ln t, then converted to cumulative depth the same
                    ' way as FHA.
                    AltVal = xB + xD * LogT + xE * Math.Pow(LogT, 2) + xF * Math.Pow(LogT, 3)
                    AltVal = AltVal * X * Dur / 60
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
                MaxVal = 0
                For X = 1 To hrs
                    If Pt(StormIndex, X, FIndex) > MaxVal And Pt(StormIndex, X, FIndex) < MaxIncr(Y - 1) Then
                        MaxVal = Pt(StormIndex, X, FIndex)
                    End If
                Next X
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
                If newx < 1 Then Exit For
                Pt(StormIndex, X, FIndex) = MaxIncr(newx)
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
            For X = newy + 1 To hrs
                newx += 2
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
                If Pt(StormIndex, X, FIndex) = 0 Then
                    Continue For
                End If
                Pt(StormIndex, X, FIndex) = Pt(StormIndex, X - 1, FIndex) + Pt(StormIndex, X, FIndex)
                PeakInt = Pt(StormIndex, X, FIndex)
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
    Public Sub NewNRCS(ByVal StmIndex As Integer)
        'purpose: generate new 1hr storms using interpolation method (due to changes in NRCS tables)
        Dim Intvals As Integer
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

        ' Unlike in FLStorms this is not capped, so StmDur * 60 / Dur must stay within Pts.
        Intvals = StmDur(StmIndex) * 60 / Dur 'number of rainfall depth increments.

        ' The tables hold 241 points, 0 to 240, each 100/240 (about 0.4167) percent of the
        ' duration apart. Example: Intvals = 24 and X = 6 give CurrPct = 25, which lands on point
        ' 60.
        IncrPct = 100 / 240
        ' Y starts at 0 here, so column 0 is filled too, scaled by Precip(StmIndex, 0).
        For Y = 0 To Idf

            For X = 1 To Intvals

                'Percent variables

                CurrPct = X / Intvals * 100

                For S = 0 To 239

                    ' S = 239 takes the last segment when rounding leaves CurrPct just above 100
                    ' and no segment matches. At a shared boundary the first matching S wins, and
                    ' either segment gives the same value there.
                    If (CurrPct >= S * IncrPct And CurrPct <= (S + 1) * IncrPct) Or S = 239 Then

                        ' StmIndex must be 60 to 79. Any other value matches no case, and X1 and
                        ' X2 keep their values from the previous step (0 on the first).
                        Select Case StmIndex
                            Case 60
                                X1 = MSE1Data(S)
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
                        Pt(StmIndex, X, Y) = Y2 * Precip(StmIndex, Y) * 0.01
                        ' On the first step X - 1 is 0, which was cleared above, so Pr at step 1
                        ' equals Pt at step 1.
                        Pr(StmIndex, X, Y) = Pt(StmIndex, X, Y) - Pt(StmIndex, X - 1, Y)
                        Exit For
                    End If
                Next S
            Next X
        Next Y

    End Sub


#End Region

#Region "FLDOT"

    Public Sub FLStorms(ByVal StmIndex As Integer, ByVal Tincr As Integer)
        'purpose: generate new 1hr storms using interpolation method (due to changes in NRCS tables)
        Dim Intvals As Integer
        Dim RainMins As Integer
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

        Intvals = StmDur(StmIndex) * 60 / Dur 'number of rainfall depth increments.
        ' Only the Else branch acts: an Intvals at or above Pts is cut to Pts - 1.
        If Intvals < Pts Then
        Else
            Intvals = Pts - 1
        End If

        IncrPct = Tincr / RainMins * 100
        For Y = 0 To Idf

            For X = 1 To Intvals
                CurrPct = X / Intvals * 100

                For S = 0 To ArrayEnd - 1
                    '0 to 11 = 12  '0 to 12 = 13
                    If (CurrPct >= S * IncrPct And CurrPct <= (S + 1) * IncrPct) Or S = ArrayEnd - 1 Then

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
                        Y2 = X1 + (X2 - X1) / IncrPct * (CurrPct - Y1)


                        Pt(StmIndex, X, Y) = Y2 * Precip(StmIndex, Y) * 0.01
                        Pr(StmIndex, X, Y) = Pt(StmIndex, X, Y) - Pt(StmIndex, X - 1, Y)
                        Exit For
                    End If
                Next S
            Next X
        Next Y

    End Sub

#End Region

#Region "Austin TX"

    Public Sub AustinStorms(ByVal StmIndex As Integer)
        'purpose: generate new 1hr storms using interpolation method (due to changes in NRCS tables)
        Dim Intvals As Integer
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

        Intvals = StmDur(StmIndex) * 60 / Dur 'number of rainfall depth increments.

        ' The tables here have 1441 points and 1440 segments, each 100/1440 percent of the
        ' duration apart.
        IncrPct = 100 / 1440
        For Y = 0 To Idf

            For X = 1 To Intvals

                'Percent variables

                CurrPct = X / Intvals * 100

                For S = 0 To 1439

                    If (CurrPct >= S * IncrPct And CurrPct <= (S + 1) * IncrPct) Or S = 1439 Then

                        Select Case StmIndex
                            Case 87
                                X1 = AustinZ1Data(S)
                                X2 = AustinZ1Data(S + 1)
                            Case 88
                                X1 = AustinZ2Data(S)
                                X2 = AustinZ2Data(S + 1)
                        End Select


                        Y1 = S * IncrPct
                        Y2 = X1 + (X2 - X1) / IncrPct * (CurrPct - Y1)
                        Pt(StmIndex, X, Y) = Y2 * Precip(StmIndex, Y) * 0.01
                        Pr(StmIndex, X, Y) = Pt(StmIndex, X, Y) - Pt(StmIndex, X - 1, Y)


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

        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next X
        Next Y

        Intvals = StmDur(StormIndex) * 60 / Dur 'number of rainfall depth increments.

        IncrPct = 100 / 240
        For Y = 0 To Idf

            For X = 1 To Intvals

                'Percent variables

                CurrPct = X / Intvals * 100

                For S = 0 To 239

                    If (CurrPct >= S * IncrPct And CurrPct <= (S + 1) * IncrPct) Or S = 239 Then

                        X1 = MSE3Data(S)
                        X2 = MSE3Data(S + 1)

                        Y1 = S * IncrPct
                        Y2 = X1 + (X2 - X1) / IncrPct * (CurrPct - Y1)
                        Pt(StormIndex, X, Y) = Y2 * Precip(StormIndex, Y) * 0.01
                        Pr(StormIndex, X, Y) = Pt(StormIndex, X, Y) - Pt(StormIndex, X - 1, Y)

                        Exit For
                    End If
                Next S
            Next X
        Next Y

    End Sub

    Public Sub LoadMSE1Data()

        ' The array literal replaces the ReDim array. The loop below needs 241 values, points 0
        ' through 240.
        ReDim MSE1Data(240)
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
            MSE1Data(X) *= 100    'ctr
        Next X

    End Sub

    Public Sub LoadMSE2Data()

        ReDim MSE2Data(240)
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

        For X = 0 To 240
            MSE2Data(X) *= 100    'ctr
        Next X

    End Sub

    Public Sub LoadMSE5Data()

        ReDim MSE5Data(240)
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
        For X = 0 To 240
            MSE5Data(X) *= 100    'ctr
        Next X

    End Sub

#End Region

End Module
