Imports System.Windows

Partial Module CalcMod

    Public Sub FlowCalc()
        Dim n As Integer
        Dim ct As Integer
        Dim Tct As Single
        Dim CntD As Integer
        Dim DivY As Integer
        ' Re-dimensioning zeroes every working array on each call, so no value carries over from
        ' an earlier run.
        ReDim SumA(Max), SumCA(Max), PipTm(Max), QCh(Max), TcTable(Max), Qby(Max), QIn(Max), LsubT(Max)
        Try
            ' If InletCalc sets ErrorCalcStop, the flow calculation stops here and the arrays stay
            ' zeroed.
            InletCalc()
            If ErrorCalcStop Then
                Return
            End If
            ' Cntr is 0 on the first pass and 1 on the rerun that uses normal-depth travel times.
            Dim Cntr As Integer = 0
            Do
                Dim tc As Single
                Dim Tco As Single
                Dim MateRise As Single
                Dim ECap As Single
                Dim Vpc As Single
                Dim ACpy As Single
                'Determines flow coming into network by accumulating it from the Qla's
                If Not UseInletCaptured Then
                    If AddKnownQs Then
                        For n = LastLineNo To 1 Step -1
                            QCh(n) = DQ(n)
                            For ColumnIndex = 2 To LastLineNo
                                If DnsLn(ColumnIndex) = n Or (DnsLn(ColumnIndex) = 0 And QOutLineNo(ColumnIndex) = n) Then
                                    QCh(n) = QCh(n) + QCh(ColumnIndex)
                                End If
                            Next
                        Next
                    Else
                        For n = 1 To LastLineNo
                            QCh(n) = DQ(n)
                        Next
                    End If
                End If

                ' Only the first diversion line found has its flow split.
                For CursorX = 1 To LastLineNo
                    If IsDiversion(CursorX) = True Then
                        SplitFlows(CursorX)
                        Exit For
                    End If
                Next

                Dim RunoffCoef As Single = 0
                'Calculates flow travel via pipes and channels
                For n = 1 To LastLineNo
                    SumA(n) = Area(n)
                    ' The runoff coefficient is scaled by the return-period factor and capped at
                    ' 1. For example, RC 0.9 times 1.25 gives 1.125, which becomes 1.
                    RunoffCoef = RC(n) * Coefficients(GetReturnPeriodIndex(RtnP))
                    If (RunoffCoef > 1) Then RunoffCoef = 1
                    SumCA(n) = RunoffCoef * Area(n)

                    ' With Cap 2 and Syst above 1, velocity is the mean of the downstream and
                    ' upstream velocities, and falls back to VD when that mean is not positive.
                    If Cap = 2 And Syst > 1 Then
                        Vpc = (VDn(n) + VUp(n)) / 2
                        If Vpc <= 0 Then Vpc = VD
                        PipTm(n) = ReachLengths(n) / (60 * Vpc)
                    Else
                        ' The empty branch keeps the PipTm that the first pass's normal-depth step
                        ' set.
                        If Cntr = 1 And Cap = 1 Then
                        Else
                            PipTm(n) = ReachLengths(n) / (60 * VD)
                        End If
                    End If
                    If SupressTc = True Then PipTm(n) = 0
                Next
                'Adds the SumCA from the upper and lower legs of the watershed going downstream
                For n = LastLineNo To 1 Step -1
                    ct = 0
                    Tct = 0
                    For ColumnIndex = 2 To LastLineNo
                        If DnsLn(ColumnIndex) = n Or (DnsLn(ColumnIndex) = 0 And QOutLineNo(ColumnIndex) = n) Then
                            SumA(n) = SumA(n) + SumA(ColumnIndex)
                            SumCA(n) = SumCA(n) + SumCA(ColumnIndex)
                            ' Any upstream line sets ct to 1 in either branch; only Tct depends on
                            ' the comparison.
                            If PipTm(ColumnIndex) + TcTable(ColumnIndex) > Tct Then
                                Tct = TcTable(ColumnIndex) + PipTm(ColumnIndex)
                                ct = 1
                            Else
                                ct = 1
                            End If
                        End If
                    Next
                    If ct = 0 Then TcTable(n) = InTm(n)
                    If ct = 1 Then TcTable(n) = Tct
                    If ct = 1 And TcTable(n) < InTm(n) Then TcTable(n) = InTm(n)
                Next
                Dim DivLine As Integer
                For DivLine = 1 To LastLineNo
                    If IsDiversion(DivLine) = True Then
                        Tco = 0
                        MateRise = 0
                        Tco = PRise(DivLine)
                        MateRise = PRise(DivMateLine(DivLine))
                        ' DivRatio is shared, and once it is nonzero it is reused rather than
                        ' recomputed. Example: a rise of 1.5 here and a mate rise of 3 give
                        ' 1/(0.5^2.67+1), about 0.86.
                        If Tco > 0 And MateRise > 0 And DivRatio = 0 And Not DoneDiv Then
                            DivRatio = (MateRise ^ 2.67) / (Tco ^ 2.67 + MateRise ^ 2.67)
                        End If
                        If DivRatio = 0 And Not DoneDiv Then DivRatio = 0.5
                        ' The mate takes the diversion line's Tc, and its accumulated area is
                        ' replaced, not added to, by the diverted share.
                        TcTable(DivMateLine(DivLine)) = TcTable(DivLine)
                        ECap = SumA(DivLine) * DivRatio
                        ACpy = SumCA(DivLine) * DivRatio
                        SumA(DivMateLine(DivLine)) = SumA(DivLine) * DivRatio
                        SumA(DivLine) = SumA(DivLine) * (1 - DivRatio)
                        SumCA(DivMateLine(DivLine)) = SumCA(DivLine) * DivRatio
                        SumCA(DivLine) = SumCA(DivLine) * (1 - DivRatio)


                        'decrease Amount diverted in area for d#1 down stream
                        CntD = DivLine
                        ' Removes the diverted area from every line below the diversion. The walk
                        ' ends only at a line whose DnsLn is 0.
                        Do
                            ColumnIndex = DnsLn(CntD)
                            If ColumnIndex = 0 Then Exit Do
                            SumA(ColumnIndex) = SumA(ColumnIndex) - ECap
                            SumCA(ColumnIndex) = SumCA(ColumnIndex) - ACpy
                            CntD = ColumnIndex
                        Loop

                        'increase Amount diverted in area for d#2 down stream
                        DivY = DivMateLine(DivLine)
                        ' Adds the diverted area to every line below the mate.
                        Do
                            ColumnIndex = DnsLn(DivY)
                            If ColumnIndex = 0 Then Exit Do
                            SumA(ColumnIndex) = SumA(ColumnIndex) + ECap
                            SumCA(ColumnIndex) = SumCA(ColumnIndex) + ACpy
                            DivY = ColumnIndex
                        Loop

                        'SumA increases in D#2 from above line

                        'updated Tco at junction
                        CntD = DnsLn(DivMateLine(DivLine))
                        For n = CntD To 1 Step -1
                            ct = 0
                            Tct = 0
                            For ColumnIndex = 2 To LastLineNo
                                If DnsLn(ColumnIndex) = n Or (DnsLn(ColumnIndex) = 0 And QOutLineNo(ColumnIndex) = n) Then
                                    If PipTm(ColumnIndex) + TcTable(ColumnIndex) > Tct Then
                                        Tct = TcTable(ColumnIndex) + PipTm(ColumnIndex)
                                        ct = 1
                                    Else
                                        ct = 1
                                    End If
                                End If
                            Next
                            If ct = 0 Then TcTable(n) = InTm(n)
                            If ct = 1 Then TcTable(n) = Tct
                            If ct = 1 And TcTable(n) < InTm(n) Then TcTable(n) = InTm(n)
                        Next

                        Exit For
                    End If
                Next

                'Calculates total flow Q for the pipe via the Rat Method 10
                For n = LastLineNo To 1 Step -1
                    ' Lines with zero Tc get no runoff flow. Otherwise Tc is floored at MinTc and
                    ' C·A·i·RationalK is added to the known flow already in QCh. Example: SumCA
                    ' 2.5, intensity 4 and RationalK 1 add 10.
                    If TcTable(n) > 0 Then
                        If TcTable(n) < MinTc Then
                            tc = MinTc
                        Else
                            tc = TcTable(n)
                        End If
                        LoopIndex(n) = Intensity(GetReturnPeriodIndex(RtnP), tc)
                        QCh(n) = QCh(n) + Math.Abs(SumCA(n) * LoopIndex(n) * RationalK)
                        ' LoopIndex keeps the intensity, but it is zeroed for lines that carry no
                        ' runoff area.
                        If SumCA(n) = 0 Then LoopIndex(n) = 0
                    End If
                Next

                ' Discards the computed flows and rebuilds QCh from the captured Qc, accumulated
                ' downstream by the same linking rule.
                If UseInletCaptured Then
                    ReDim QCh(Max)
                    For n = LastLineNo To 1 Step -1
                        QCh(n) = Qc(n)
                        For ColumnIndex = 2 To LastLineNo
                            If DnsLn(ColumnIndex) = n Or (DnsLn(ColumnIndex) = 0 And QOutLineNo(ColumnIndex) = n) Then
                                QCh(n) = QCh(n) + QCh(ColumnIndex)
                            End If
                        Next
                    Next
                End If
                ' Only Cap 1 gets a second pass, and only one.
                If Cap <> 1 Or Cntr <> 0 Then Exit Do

                'Main program can be used for channel or pipes

                Dim Ary As Single = 0
                Dim rrr As Single = 0
                For n = 1 To LastLineNo
                    ' Lines without a positive rise and span keep the PipTm they already have.
                    If PRise(n) > 0 And PSpan(n) > 0 Then
                        Select Case LType(n)
                            Case 2
                                NormalDepthEll(n)
                                Ary = ArDn(n)
                            Case 1
                                NormalDepthBox(n)
                                Ary = ArDn(n)
                            Case 3
                                ' For channels, NormalDepthCh returns a depth for this flow and
                                ' ChArea turns it into a flow area; the other shapes leave the
                                ' area in ArDn.
                                Ary = NormalDepthCh(QCh(n), n)
                                Ary = ChArea(Ary, n) 'calc norm depth for ch
                            Case 4
                                NormalDepthArch(n)
                                Ary = ArDn(n)
                            Case Else
                                NormalDepth(n)
                                Ary = ArDn(n)
                        End Select

                        rrr = Ary

                        If rrr > 0 Then
                            ' Velocity is flow over area. Example: 20 cfs through 4 sq ft gives 5
                            ' fps, so a 300 ft reach takes 1 minute.
                            ECap = QCh(n) / rrr
                            If ECap <= 0 Then ECap = VD
                            'rlc in ft, ECap in fps. then convert from seconds to minutes by dividing by 60
                            If SupressTc = False Then
                                PipTm(n) = ReachLengths(n) / (60 * ECap)
                            Else
                                PipTm(n) = 0
                            End If
                        End If
                    End If
                Next
                Cntr = 1
                ' QCh and TcTable are cleared because the rerun adds flows into QCh and rebuilds
                ' Tc; the other arrays are overwritten during the pass.
                ReDim QCh(Max)
                ReDim TcTable(Max)
                'go back and re-run for channel flows
            Loop
            Cntr = 0 ' reset the counter so it still works
        Catch ex As Exception
            ' n is whatever line the active loop had reached when the exception was raised.
            Msg = "An error occurred during flow calculations on Line " & Format(n, "##0") & "." & vbCr & "Please check line Flow Data and/or IDF-curves for integrity."
            If UseInletCaptured Then Msg += vbCr & vbCr & "Tip: 'Use inlet captured flows' has been checked ON in the Compute Tab. You might need to check this OFF."
            MessageBox.Show(Msg, "Flow Calculation Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            ' FlowCalc itself checks this flag after InletCalc to stop early.
            ErrorCalcStop = True
        End Try
    End Sub
    ''' <summary>
    ''' Moves the DivRatio share of line Xx's flow to its mate and along both downstream paths, and
    ''' does nothing for a line that is not a diversion. ColumnIndex and ConnectingScanIndex are not
    ''' local, so each call overwrites them.
    ''' </summary>
    Public Sub SplitFlows(Xx As Integer)
        Dim ECap As Single = 0
        Dim Tco As Single = 0
        Dim ECapy As Single = 0
        Dim DivX As Single = 0
        Dim Tcu As Single = 0

        If IsDiversion(Xx) = True Then

            Tcu = PRise(Xx)
            DivX = PRise(DivMateLine(Xx))
            ' Uses the same shared ratio rule as the area split in FlowCalc.
            If Tcu > 0 And DivX > 0 And DivRatio = 0 And Not DoneDiv Then
                DivRatio = (DivX ^ 2.67) / (Tcu ^ 2.67 + DivX ^ 2.67)
            End If

            If DivRatio = 0 And Not DoneDiv Then DivRatio = 0.5
            ' Example: QCh 10 with a ratio of 0.3 moves 3 to the mate and leaves 7.
            ECapy = QCh(Xx) * DivRatio
            QCh(Xx) = QCh(Xx) - ECapy

            'this is updating flows updown stream
            ConnectingScanIndex = Xx
            ' Every line below Xx had accumulated the full flow, so the diverted share is taken
            ' off each of them.
            Do
                ColumnIndex = DnsLn(ConnectingScanIndex)
                If ColumnIndex = 0 Then Exit Do
                QCh(ColumnIndex) = QCh(ColumnIndex) - ECapy
                ConnectingScanIndex = ColumnIndex
            Loop


            ConnectingScanIndex = DivMateLine(Xx)
            ' The mate gains the diverted flow, and so does every line below it.
            QCh(ConnectingScanIndex) = QCh(ConnectingScanIndex) + ECapy
            Do
                ColumnIndex = DnsLn(ConnectingScanIndex)
                If ColumnIndex = 0 Then Exit Do
                QCh(ColumnIndex) = QCh(ColumnIndex) + ECapy
                ConnectingScanIndex = ColumnIndex
            Loop


        End If

    End Sub

End Module
