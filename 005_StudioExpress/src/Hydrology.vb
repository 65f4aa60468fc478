' Turns intensity–duration–frequency coefficients and cumulative storm rainfall into runoff
' hydrographs for three methods (Rational, Modified Rational and NRCS unit hydrograph), and
' estimates the storage needed to hold flow to a target. Each compute routine works on the
' hydrograph chosen by the shared HyNo index. It reads inputs such as TimeOfConcentration, RtnPd
' and QT, writes HydrographFlows, Qpk, Tpk and Vol, and calls StorageEstStd when a target below
' the peak is set. Intensity reads the coefficient arrays, so OpenIDFFile or LoadDefaultIDFData
' must fill them first. SharedIndex and SecondaryIndex are shared counters that every routine
' overwrites. PreModRat sets the MRSDF factor that ComputeModRatHyd reads.
Imports System.Windows

Module Hydrology
    ''' <summary>
    ''' Dimensionless ordinates for successive hydrograph nodes: SecondaryIndex 1 gives the full
    ''' peak and 2 gives zero, which is what makes the Rational shapes rise to Qpk and return to
    ''' zero; element 0 is never read because SecondaryIndex is incremented before use.
    ''' </summary>
    Private UE() As Single = {0, 1, 0}
    ''' <summary>
    ''' Storage estimate written by QuickStorEstimate and compared by PreModRat while it searches
    ''' storm durations.
    ''' </summary>
    Private EstStor As Single

    ''' <summary>
    ''' Rainfall intensity for IDF slot R at duration Tc. A slot whose B, D and E are all zero
    ''' yields 0. The FHA type uses B/(Tc + D)^E and ignores F; any other type uses a cubic in
    ''' ln(Tc). With the default slot 2 data, 58.12145/(5 + 10.3)^0.8106 ≈ 6.37, matching its Min5
    ''' value, all times siIntensity.
    ''' </summary>
    Function Intensity(ByVal R As Integer, ByVal Tc As Integer) As Single
        Dim Tc2, LogTc As Single
        If CoeffB(R) = 0 And CoeffD(R) = 0 And CoeffE(R) = 0 Then
            Intensity = 0
            Exit Function
        End If
        ' Durations below MinTc are evaluated at MinTc, so a very short Tc cannot read the curve
        ' beyond that lower limit.
        If Tc < MinTc Then
            Tc2 = MinTc
        Else
            Tc2 = Tc
        End If
        Select Case IdfType
            Case = "FHA"
                Intensity = CoeffB(R) / (Tc2 + CoeffD(R)) ^ CoeffE(R)
            Case Else
                ' Math.Log is already base e, so dividing by Log(2.718282) leaves a natural log to
                ' within rounding.
                LogTc = Math.Log(Tc2) / Math.Log(2.718282)
                Intensity = CoeffB(R) + CoeffD(R) * LogTc + CoeffE(R) * LogTc ^ 2 + CoeffF(R) * LogTc ^ 3
        End Select
    End Function

    ''' <summary>
    ''' Year label for an RpIndex slot, used in messages; any other value gives an empty string.
    ''' </summary>
    Function GetReturnPeriod(ByVal RtPd As Integer) As String
        Select Case RtPd
            Case RpIndex.One : Return "1"
            Case RpIndex.Two : Return "2"
            Case RpIndex.Three : Return "3"
            Case RpIndex.Five : Return "5"
            Case RpIndex.Ten : Return "10"
            Case RpIndex.TwentyFive : Return "25"
            Case RpIndex.Fifty : Return "50"
            Case RpIndex.Hundred : Return "100"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Maps a period in years to its coefficient-array slot, e.g. 25 to 6 and 100 to 8. Periods 0
    ''' to 3 keep their own number, and any unlisted value falls back to slot 2, the same slot a
    ''' 2-year input gets.
    ''' </summary>
    Function GetReturnPeriodIndex(ByVal RtPd As Integer) As Integer
        Select Case RtPd
            Case 0 : Return 0
            Case 1 : Return 1
            Case 2 : Return 2
            Case 3 : Return 3
            Case 5 : Return 4
            Case 10 : Return 5
            Case 25 : Return 6
            Case 50 : Return 7
            Case 100 : Return 8
            Case Else : Return 2
        End Select
    End Function

    ''' <summary>
    ''' Reads a line-based IDF file: title, units flag, development method, curve type, chart title,
    ''' two header lines, Idf rows of scale,B,D,E,F, one header line, then Idf rows of four
    ''' tabulated intensities. Fields go through Val, so non-numeric text reads as 0, while a row
    ''' with too few fields throws and is reported by the Catch; rows stored before the failure stay
    ''' in the arrays.
    ''' </summary>
    Sub OpenIDFFile(ByVal filename As String)
        Dim fileNum As Integer = FreeFile()
        Dim tmpString As String = ""
        Dim tmp() As String
        Try
            FileOpen(fileNum, filename, OpenMode.Input)
            tmpString = LineInput(fileNum) 'Skip Title
            ' The units line is converted to Boolean, so it must read as True/False or a number; a
            ' file in the other unit system is refused before any curve data is changed.
            Dim metric As Boolean = LineInput(fileNum)
            If Not metric = GoMetric Then
                Msg = "This file has inconsistant units with this project. Cannot Open"
                MessageBox.Show(Msg, "Cannot Open IDF Curves", MessageBoxButton.OK)
                FileClose(fileNum)
                Exit Sub
            End If
            IDFDevMethod = LineInput(fileNum)
            IdfType = LineInput(fileNum)
            IDFChartTitle = LineInput(fileNum)
            tmpString = LineInput(fileNum) 'skip header
            tmpString = LineInput(fileNum) 'skip header
            For SharedIndex = 1 To Idf
                tmpString = LineInput(fileNum)
                tmp = tmpString.Split(",")
                IdfScaleFactors(SharedIndex) = CType(Val(tmp(0)), Single)
                CoeffB(SharedIndex) = CType(Val(tmp(1)), Single)
                CoeffD(SharedIndex) = CType(Val(tmp(2)), Single)
                CoeffE(SharedIndex) = CType(Val(tmp(3)), Single)
                CoeffF(SharedIndex) = CType(Val(tmp(4)), Single)
            Next
            tmpString = LineInput(fileNum) 'skip header
            For SharedIndex = 1 To Idf
                tmpString = LineInput(fileNum)
                tmp = tmpString.Split(",")
                Min5(SharedIndex) = CType(Val(tmp(0)), Single)
                Min15(SharedIndex) = CType(Val(tmp(1)), Single)
                Min30(SharedIndex) = CType(Val(tmp(2)), Single)
                Min60(SharedIndex) = CType(Val(tmp(3)), Single)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Runs on every path, including the units mismatch and a parse error, so the file
            ' number is always released.
            FileClose(fileNum)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the same arrays as OpenIDFFile with a built-in FHA curve set, so Intensity works
    ''' without a file. Slots 1 and 3 are left all-zero, which makes Intensity return 0 for them. B
    ''' and the tabulated intensities are multiplied by siIntensity, while D and E are not, since D
    ''' is added to the duration and E is an exponent.
    ''' </summary>
    Sub LoadDefaultIDFData()
        IdfType = "FHA"
        IDFDevMethod = 1
        IDFChartTitle = "Sample IDF Curves"
        IdfFilename = "SampleIDF.idf"
        IdfScaleFactors(1) = 1
        CoeffB(1) = 0
        CoeffD(1) = 0
        CoeffE(1) = 0
        CoeffF(1) = 0
        IdfScaleFactors(2) = 1
        CoeffB(2) = 58.12145 * siIntensity
        CoeffD(2) = 10.3
        CoeffE(2) = 0.8106123
        CoeffF(2) = 0
        IdfScaleFactors(3) = 1
        CoeffB(3) = 0
        CoeffD(3) = 0
        CoeffE(3) = 0
        CoeffF(3) = 0
        IdfScaleFactors(4) = 1
        CoeffB(4) = 57.14459 * siIntensity
        CoeffD(4) = 10.3
        CoeffE(4) = 0.754244
        CoeffF(4) = 0
        IdfScaleFactors(5) = 1
        CoeffB(5) = 58.87803 * siIntensity
        CoeffD(5) = 10.3
        CoeffE(5) = 0.7302822
        CoeffF(5) = 0
        IdfScaleFactors(6) = 1
        CoeffB(6) = 63.54975 * siIntensity
        CoeffD(6) = 10.4
        CoeffE(6) = 0.7096595
        CoeffF(6) = 0
        IdfScaleFactors(7) = 1
        CoeffB(7) = 67.79652 * siIntensity
        CoeffD(7) = 10.5
        CoeffE(7) = 0.6985808
        CoeffF(7) = 0
        IdfScaleFactors(8) = 1
        CoeffB(8) = 72.20026 * siIntensity
        CoeffD(8) = 10.6
        CoeffE(8) = 0.6898187
        CoeffF(8) = 0

        ' Tabulated intensities per slot, in the order of an IDF file's second table; they agree
        ' with the FHA coefficients, e.g. slot 2 gives 58.12145/70.3^0.8106 ≈ 1.85, the Min60
        ' value.
        Min5(1) = 0
        Min15(1) = 0
        Min30(1) = 0
        Min60(1) = 0
        Min5(2) = 6.372 * siIntensity
        Min15(2) = 4.28 * siIntensity
        Min30(2) = 2.9044 * siIntensity
        Min60(2) = 1.85 * siIntensity
        Min5(3) = 0
        Min15(3) = 0
        Min30(3) = 0
        Min60(3) = 0
        Min5(4) = 7.313808 * siIntensity
        Min15(4) = 4.90856 * siIntensity
        Min30(4) = 3.51709 * siIntensity
        Min60(4) = 2.31164 * siIntensity
        Min5(5) = 8.036652 * siIntensity
        Min15(5) = 5.3916 * siIntensity
        Min30(5) = 3.959383 * siIntensity
        Min60(5) = 2.637273 * siIntensity
        Min5(6) = 9.132336 * siIntensity
        Min15(6) = 6.12436 * siIntensity
        Min30(6) = 4.603945 * siIntensity
        Min60(6) = 3.10432 * siIntensity
        Min5(7) = 9.998412 * siIntensity
        Min15(7) = 6.70368 * siIntensity
        Min30(7) = 5.108225 * siIntensity
        Min60(7) = 3.46815 * siIntensity
        Min5(8) = 10.86 * siIntensity
        Min15(8) = 7.28 * siIntensity
        Min30(8) = 5.6098 * siIntensity
        Min60(8) = 3.83 * siIntensity

    End Sub

    '*****************************************************************************
    '*********************** Rational Hydrograph *********************************
    '*****************************************************************************
    Sub ComputeRatHyd()
        ' Builds a triangular Rational hydrograph for HyNo: peak C·i·A·UnitScaleKu at Tc, rising
        ' in a straight line from zero at time 0 and falling to zero at 2·Tc. RF and Jp are the
        ' rising and falling limb lengths as multiples of Tc; both are 1, so the limbs are equal.
        ' Flows are first laid out one slot per minute and then resampled to the Dur step.
        Dim R, Htype, GM As Integer
        Dim G, GT, Tf As Single
        Dim RF As Single = 1.0
        Dim Jp As Single = 1.0

        R = RtnPd(HyNo)
        Htype = HydType(HyNo)

        Intens(HyNo) = Intensity(R, TimeOfConcentration(HyNo))
        ' The IDF scale factor times the runoff coefficient is capped at 1 before it multiplies
        ' the intensity and area.
        GT = IdfScaleFactors(R) * RunoffCoefficients(HyNo)
        If GT > 1 Then GT = 1
        Qpk(HyNo) = GT * Intens(HyNo) * DArea(HyNo) * UnitScaleKu
        If Qpk(HyNo) < 0 Then Qpk(HyNo) = 0

        ' Clear the whole column first, because only the slots under the triangle are written and
        ' the zero at slot 0 is the start of the rising limb.
        For SharedIndex = 0 To Pts
            HydrographFlows(SharedIndex, HyNo) = 0
        Next

        Tpk(HyNo) = RF * TimeOfConcentration(HyNo)
        SecondaryIndex = 0
        ' Visits two nodes, Tc and 2·Tc. At each node the flow is set from UE, and the slots back
        ' to the previous node, Tc minutes earlier, are filled by a straight line of slope G.
        ' Example: Tc = 10 and Qpk = 5 give G = 0.5, flows 0, 0.5 … 5 at slot 10, then 4.5 … 0 at
        ' slot 20.
        For SharedIndex = RF * TimeOfConcentration(HyNo) To (RF + Jp) * TimeOfConcentration(HyNo) Step Jp * TimeOfConcentration(HyNo)
            SecondaryIndex = SecondaryIndex + 1
            If SecondaryIndex = 1 Then
                Tf = RF
            Else
                Tf = Jp
            End If
            HydrographFlows(SharedIndex, HyNo) = UE(SecondaryIndex) * Qpk(HyNo)
            G = (HydrographFlows(SharedIndex, HyNo) - HydrographFlows(SharedIndex - Fix(Tf * TimeOfConcentration(HyNo)), HyNo)) / (Fix(TimeOfConcentration(HyNo) * Tf))
            For GM = (SharedIndex - Fix(TimeOfConcentration(HyNo) * Tf) + 1) To (SharedIndex - 1)
                HydrographFlows(GM, HyNo) = HydrographFlows(GM - 1, HyNo) + G
            Next GM
        Next SharedIndex

        ' For a step other than one minute, slot i takes the flow at minute i·Dur, compressing the
        ' curve in place; with Dur = 2, slot 5 takes minute 10. Going upward works for Dur of at
        ' least 1 because slot i·Dur has not yet been overwritten.
        If (Not Dur = 1) Then
            For SharedIndex = 1 To (RF + Jp) * TimeOfConcentration(HyNo)
                HydrographFlows(SharedIndex, HyNo) = HydrographFlows(SharedIndex * Dur, HyNo)
            Next SharedIndex
        End If

        ' Triangle area, base (RF + Jp)·Tc minutes and height Qpk, then ×60 for seconds: Tc = 10
        ' and Qpk = 5 give 50, then 3000.
        Vol(HyNo) = (TimeOfConcentration(HyNo) * Qpk(HyNo)) * (RF + Jp) / 2
        Vol(HyNo) = Vol(HyNo) * 60

        ' Storage is estimated only when a target flow is set and lies below the peak.
        If (QT(HyNo) > 0 And QT(HyNo) < Qpk(HyNo)) Then StorageEstStd(Htype)

    End Sub

    ''' <summary>
    ''' Builds a trapezoidal Modified Rational hydrograph: the storm lasts RF = Tc·MRSDF minutes and
    ''' its intensity is read at that duration. The flow rises to Qpk over Tc, holds until RF and
    ''' falls to zero at RF + Tc. MRSDF must already be set, e.g. by PreModRat. Any runtime error
    ''' zeroes the results, marks the hydrograph not current and shows a message.
    ''' </summary>
    Sub ComputeModRatHyd()
        Dim Tf, G, RF As Single
        Dim R, Htype As Integer
        R = RtnPd(HyNo)
        Htype = HydType(HyNo)
        Try
            RF = TimeOfConcentration(HyNo) * MRSDF(HyNo)
            ' Intensity takes an Integer duration, so RF is rounded to whole minutes for the
            ' lookup.
            Intens(HyNo) = Intensity(R, RF)
            Dim CR = IdfScaleFactors(R) * RunoffCoefficients(HyNo)
            If CR > 1.0 Then CR = 1.0
            Qpk(HyNo) = CR * Intens(HyNo) * DArea(HyNo) * UnitScaleKu
            If Qpk(HyNo) < 0 Then Qpk(HyNo) = 0
            For SharedIndex = 0 To Pts
                HydrographFlows(SharedIndex, HyNo) = 0
            Next
            Tpk(HyNo) = TimeOfConcentration(HyNo)
            SecondaryIndex = 0
            ' Two nodes: the peak at Tc and the zero at Tc + RF. Example: Tc = 10 and MRSDF = 1.5
            ' give RF = 15, a plateau over slots 10–15 and recession to zero at slot 25.
            For SharedIndex = TimeOfConcentration(HyNo) To TimeOfConcentration(HyNo) * (1 + MRSDF(HyNo)) Step RF
                SecondaryIndex = SecondaryIndex + 1
                HydrographFlows(SharedIndex, HyNo) = UE(SecondaryIndex) * Qpk(HyNo)
                G = (HydrographFlows(SharedIndex, HyNo) - HydrographFlows(SharedIndex - Fix(TimeOfConcentration(HyNo)), HyNo)) / Fix(TimeOfConcentration(HyNo))
                For Tf = (SharedIndex - Fix(TimeOfConcentration(HyNo)) + 1) To (SharedIndex - 1)
                    HydrographFlows(Tf, HyNo) = HydrographFlows(Tf - 1, HyNo) + G
                Next
                ' The plateau is written while at the first node, so when the second node's ramp
                ' starts from slot RF it finds Qpk there; without this order the recession would
                ' start from zero.
                If SecondaryIndex = 1 Then
                    For Tf = TimeOfConcentration(HyNo) To RF
                        HydrographFlows(Tf, HyNo) = Qpk(HyNo)
                    Next
                End If
            Next SharedIndex
            ' Same in-place resampling to the Dur step as in ComputeRatHyd.
            If (Not Dur = 1) Then
                For SharedIndex = 1 To (1 + MRSDF(HyNo)) * TimeOfConcentration(HyNo)
                    HydrographFlows(SharedIndex, HyNo) = HydrographFlows(SharedIndex * Dur, HyNo)
                Next SharedIndex
            End If
            ' Trapezoid area equals Qpk·RF: the two limbs together add Tc·Qpk and the plateau adds
            ' (RF − Tc)·Qpk. With Qpk = 4 and RF = 15 that is 60, then ×60 gives 3600.
            Vol(HyNo) = RF * Qpk(HyNo) * 60
            If (QT(HyNo) > 0 And QT(HyNo) < Qpk(HyNo)) Then StorageEstStd(Htype)
        Catch
            Msg = "An error occurred during calculation for the " & GetReturnPeriod(R).ToString & "-yr return period."
            Msg = Msg & vbCr & vbCr & "Please check your inputs. Q Target cannot exceed Q Peak."
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            QT(HyNo) = 0
            Intens(HyNo) = 0
            Qpk(HyNo) = 0
            Vol(HyNo) = 0
            Tpk(HyNo) = 0
            HyCurrentCalc(HyNo) = False
        End Try
    End Sub

    ''' <summary>
    ''' Tries duration factors from 1.1 upward in steps of 0.1. For each one it builds the trapezoid
    ''' in one-minute slots and gets a storage estimate from QuickStorEstimate, keeping the factor
    ''' with the largest estimate. The search stops once the peak drops below QT. If no estimate
    ''' exceeds zero, MRSDF ends as 0.
    ''' </summary>
    Sub PreModRat() 'this determines the MRSDF and initial MRStorage
        Dim R, Htype, Ts As Integer
        Dim RF As Single = 1.0
        Dim PrevMRS, PrevMRSTS, Tb, Rate, SkipVal As Single
        R = RtnPd(HyNo)
        Htype = HydType(HyNo)
        ' Nothing is changed when no target flow is set.
        If QT(HyNo) > 0 Then
            PrevMRS = 0
            SkipVal = 0.1
            MRSDF(HyNo) = 1.0
            For MRSDF(HyNo) = MRSDF(HyNo) + SkipVal To 100 Step SkipVal
                Tb = TimeOfConcentration(HyNo) * MRSDF(HyNo)
                Dim CR As Single = IdfScaleFactors(R) * RunoffCoefficients(HyNo)
                If CR > 1.0 Then CR = 1.0
                ' On a falling IDF curve a longer duration lowers the intensity, so the peak
                ' shrinks as MRSDF grows; this is what eventually reaches the QT exit below.
                Qpk(HyNo) = CR * Intensity(R, Tb) * DArea(HyNo) * UnitScaleKu
                If Qpk(HyNo) < 0 Then Qpk(HyNo) = 0
                For SharedIndex = 0 To Pts
                    HydrographFlows(SharedIndex, HyNo) = 0
                Next
                Tpk(HyNo) = TimeOfConcentration(HyNo)
                SecondaryIndex = 0
                For SharedIndex = TimeOfConcentration(HyNo) To (1 + MRSDF(HyNo)) * TimeOfConcentration(HyNo) Step Tb
                    ' The trapezoid ends at (1 + MRSDF)·Tc; once that reaches Pts the needed
                    ' duration no longer fits the array, so the search is abandoned with both
                    ' results zeroed.
                    If SharedIndex >= Pts Then
                        Msg = "Unable to complete this calculation."
                        Msg = Msg & vbCr & vbCr & "Storm duration exceeded limit. Q Target may be too low."
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        MRSDF(HyNo) = 0
                        MRStor(HyNo) = 0
                        Exit Sub
                    End If
                    SecondaryIndex = SecondaryIndex + 1
                    HydrographFlows(SharedIndex, HyNo) = UE(SecondaryIndex) * Qpk(HyNo)
                    Rate = (HydrographFlows(SharedIndex, HyNo) - HydrographFlows(SharedIndex - Fix(TimeOfConcentration(HyNo)), HyNo)) / Fix(TimeOfConcentration(HyNo))
                    For Ts = (SharedIndex - Fix(TimeOfConcentration(HyNo)) + 1) To (SharedIndex - 1)
                        HydrographFlows(Ts, HyNo) = HydrographFlows(Ts - 1, HyNo) + Rate
                    Next
                    If SecondaryIndex = 1 Then
                        ' Plateau from Tc to Tb, stopped at Pts to stay inside the array.
                        For Ts = RF * TimeOfConcentration(HyNo) To Tb
                            If Ts >= Pts Then Exit For
                            HydrographFlows(Ts, HyNo) = Qpk(HyNo)
                        Next
                    End If
                Next
                ' Same area as Modified Rational: Tc·Qpk for the two limbs plus Qpk·(Tb − Tc) for
                ' the plateau, i.e. Qpk·Tb, then ×60.
                Vol(HyNo) = TimeOfConcentration(HyNo) * Qpk(HyNo)
                Vol(HyNo) = Vol(HyNo) + Qpk(HyNo) * (Tb - TimeOfConcentration(HyNo))
                Vol(HyNo) = Vol(HyNo) * 60
                ' No Dur resampling is done here, so QuickStorEstimate works on the one-minute
                ' layout with its own step of 1.
                QuickStorEstimate(HyNo)
                If EstStor > PrevMRS Then
                    PrevMRS = EstStor
                    PrevMRSTS = MRSDF(HyNo)
                End If
                ' The factor whose peak first falls below QT is still evaluated and can win if its
                ' estimate is the largest.
                If Qpk(HyNo) < QT(HyNo) Then Exit For
            Next
            MRSDF(HyNo) = PrevMRSTS
            MRStor(HyNo) = PrevMRS
        End If
    End Sub

    ''' <summary>
    ''' Approximates storage for a one-minute hydrograph: inflow volume Vol minus a triangular
    ''' outflow of height QT whose base runs from time 0 to the first zero flow at or after the
    ''' peak. Example: Tc = 10, Tb = 15, Qpk = 4, QT = 2 end at minute 25, so EstStor = 3600 −
    ''' 25·60·2·0.5 = 2100. The result goes to EstStor, not MRStor.
    ''' </summary>
    Sub QuickStorEstimate(ByVal Inflow As Integer)
        Dim Tb As Integer
        Dim tagnod1, tagnod2 As Single
        Dim DurCoeff = 1

        Dim K As Integer = Pts - 1
        ' Find the first slot at or after the peak whose flow has dropped to QT; if none does, the
        ' loop leaves SharedIndex at Pts.
        For SharedIndex = 0 To K
            Tb = SharedIndex * DurCoeff
            If HydrographFlows(SharedIndex, Inflow) <= QT(Inflow) And Tb >= Tpk(Inflow) Then Exit For
        Next SharedIndex
        ' Step back one slot when the previous flow is closer to QT, so Tb is the nearer of the
        ' two crossing candidates.
        tagnod1 = Math.Abs(QT(Inflow) - HydrographFlows(SharedIndex, Inflow))
        tagnod2 = Math.Abs(QT(Inflow) - HydrographFlows(SharedIndex - 1, Inflow))
        If tagnod1 > tagnod2 Then
            SharedIndex -= 1
            Tb = SharedIndex * DurCoeff
        End If
        ' QT/Qpk scales the inflow into an outflow shape, written to HyStor and delayed by the gap
        ' between the crossing time and the peak.
        Dim CoeffRat As Single = QT(Inflow) / Qpk(Inflow) 'this is the Ratio for the Storage Volume calc
        Dim Background As Integer = (Tb - Tpk(Inflow)) / DurCoeff
        For SharedIndex = 0 To Pts
            HyStor(SharedIndex, HyNo) = 0
        Next SharedIndex
        For SharedIndex = 0 To Pts - Background
            HyStor(SharedIndex + Background, Inflow) = HydrographFlows(SharedIndex, Inflow) * CoeffRat
        Next SharedIndex
        Dim MRComputeTime As Integer = Tpk(Inflow) / DurCoeff
        ' Walk from the peak to the first zero flow; that slot count, in minutes, is the base of
        ' the outflow triangle.
        For SharedIndex = MRComputeTime To Pts
            If HydrographFlows(SharedIndex, Inflow) = 0 Then Exit For
        Next
        EstStor = (SharedIndex * DurCoeff * 60) * QT(Inflow) * 0.5
        EstStor = Vol(Inflow) - EstStor
    End Sub

    ''' <summary>
    ''' Estimates required storage MRStor for hydrograph HyNo in Dur-minute slots and writes an
    ''' outflow curve into HyStor, choosing the method by HType: 1 and 2 are the Rational types and
    ''' 3 is NRCS, as in GetHydName. Any other HType leaves MRStor as it was apart from the final
    ''' clamp at zero.
    ''' </summary>
    Sub StorageEstStd(ByVal HType As Integer)
        Dim Tb As Integer
        Dim tagnod2 As Single
        ' Tb is the crossing time in minutes: the first slot at or after Tpk whose flow is at most
        ' QT, moved back one slot if the previous flow is closer to QT.
        For SharedIndex = 0 To Pts - 1
            Tb = SharedIndex * Dur
            If HydrographFlows(SharedIndex, HyNo) <= QT(HyNo) And Tb >= Tpk(HyNo) Then Exit For
        Next SharedIndex
        Dim tagnod1 As Single = Math.Abs(QT(HyNo) - HydrographFlows(SharedIndex, HyNo))
        tagnod2 = Math.Abs(QT(HyNo) - HydrographFlows(SharedIndex - 1, HyNo))
        If tagnod1 > tagnod2 Then
            SharedIndex -= 1
            Tb = SharedIndex * Dur
        End If
        For SharedIndex = 0 To Pts
            HyStor(SharedIndex, HyNo) = 0
        Next SharedIndex
        Select Case HType
            Case 1, 2
                ' Outflow rises in a straight line from 0 at slot 0 to QT at the crossing slot B;
                ' QT = 2 and B = 10 give 0.2 per slot.
                Dim B As Single = Tb / Dur
                For SharedIndex = 0 To Tb / Dur
                    HyStor(SharedIndex, HyNo) = (QT(HyNo) / B) * SharedIndex
                Next
                Dim MRComputeTime As Integer = Tpk(HyNo) / Dur
                For SharedIndex = MRComputeTime To Pts
                    If HydrographFlows(SharedIndex, HyNo) = 0 Then Exit For
                Next
                ' Storage is inflow volume minus a triangle of height QT spanning time 0 to the
                ' hydrograph's end, found as the first zero flow at or after the peak slot.
                MRStor(HyNo) = (SharedIndex * Dur * 60) * QT(HyNo) * 0.5
                MRStor(HyNo) = Vol(HyNo) - MRStor(HyNo)
            Case 3
                Dim TargetQDs As Single = (QT(HyNo) / Qpk(HyNo)) 'this is the Ratio for the Storage Volume calc
                ' NRCS case: the outflow starts as the inflow delayed by Background slots, the gap
                ' between crossing and peak.
                Dim Background As Integer = ((Tb - Tpk(HyNo)) / Dur)
                For SharedIndex = 0 To (Pts - Background)
                    HyStor(SharedIndex + Background, HyNo) = HydrographFlows(SharedIndex, HyNo)
                Next SharedIndex
                Dim SurCoeff As Double = 1
                ' Per-slot drop of the scaling factor. One step is added first, so the first
                ' subtraction lands on 1 at slot 0; the factor falls to QT/Qpk by the crossing
                ' slot and stays there. QT/Qpk = 0.5 with the crossing at slot 10 gives 0.05 per
                ' slot, so slot 4 is scaled by 0.8.
                Dim Suprapun = (1 - (TargetQDs)) / (Tb / Dur)
                SurCoeff += Suprapun
                For SharedIndex = 0 To (Pts - Background)
                    SurCoeff -= Suprapun
                    If SurCoeff < TargetQDs Then SurCoeff = TargetQDs
                    HyStor(SharedIndex, HyNo) *= SurCoeff
                Next SharedIndex
                MRStor(HyNo) = 0
                ' Storage sums the excess of inflow over outflow as volume per slot (flow·Dur·60),
                ' only up to the crossing slot, then takes 90 percent of the total.
                For SharedIndex = 0 To Tb / Dur Step 1
                    If HydrographFlows(SharedIndex, HyNo) > HyStor(SharedIndex, HyNo) Then
                        MRStor(HyNo) += ((HydrographFlows(SharedIndex, HyNo) - HyStor(SharedIndex, HyNo)) * Dur * 60)
                    End If
                Next SharedIndex
                MRStor(HyNo) = MRStor(HyNo) * 0.9
        End Select
        ' A negative estimate, where outflow volume exceeds inflow volume, is reported as zero
        ' storage.
        If MRStor(HyNo) < 0 Then MRStor(HyNo) = 0
    End Sub

    '*****************************************************************************
    '********************** NRCS Hydrograph *************************************
    '****************************************************************************
    Sub OpenPrecipFile(ByVal filename As String)
        ' Reads storm rainfall data: title and units flag, then for each of NoStorms storms its
        ' name, duration and active flag. Each storm then has, for every one of the Idf return
        ' periods, an active-flag line and a rainfall-depth line. Conversions use CType, so a
        ' malformed line throws and is reported by the Catch, leaving values read earlier in
        ' place.
        Dim fileNum As Integer = FreeFile()
        Dim tmpString As String = ""
        Try
            FileOpen(fileNum, filename, OpenMode.Input)
            tmpString = LineInput(fileNum) 'Skip Title
            Dim metric As Boolean = LineInput(fileNum)
            ' As in OpenIDFFile, a units mismatch stops reading before any storm data is stored.
            If Not metric = GoMetric Then
                MsgBox("This file has inconsistant units with this project. Cannot Open")
                FileClose(fileNum)
                Exit Sub
            End If
            For SecondaryIndex = 1 To NoStorms
                DistName(SecondaryIndex) = LineInput(fileNum)
                StmDur(SecondaryIndex) = CType(LineInput(fileNum), Single)
                ActiveStorm(SecondaryIndex) = CType(LineInput(fileNum), Boolean)
                For SharedIndex = 1 To Idf
                    ' ActiveP is indexed by return period only, so each storm writes the same
                    ' slots and the flags of the last storm read are the ones kept.
                    ActiveP(SharedIndex) = CType(LineInput(fileNum), Boolean)
                    Precip(SecondaryIndex, SharedIndex) = CType(LineInput(fileNum), Single)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(fileNum)
        End Try
    End Sub

    ''' <summary>
    ''' NRCS hydrograph by weighted volume. Each subarea with positive area and curve number gets
    ''' its own triangular unit hydrograph and runoff depths, convolved into a TempHyd column. The
    ''' columns are then summed into HydrographFlows. Time to peak, lag and Tc are shared by all
    ''' subareas. If a subarea fails the time-step check, the routine exits with HydrographFlows
    ''' already cleared.
    ''' </summary>
    Sub ComputeSCSHydWV()
        Dim CNxx As Single = 0
        Dim Lu As Single = 0
        Dim Comp1, Tp As Integer
        ' Holds S = 1000/CN − 10 of the curve-number method, with RunoffCoefficients(HyNo) as CN,
        ' scaled by SIPrecipFactor; in this routine it only feeds the Lag formula, since each
        ' subarea recomputes it later.
        Dim Ia As Single = ((1000 / RunoffCoefficients(HyNo)) - 10)
        Ia *= SIPrecipFactor
        ' Time to peak in minutes is (Tc + Dur)/1.7 for the first two methods; Tc = 30 and Dur = 2
        ' give 18.8.
        Select Case TcMethod(HyNo)
            Case 0 'user-defined
                LagTimes(HyNo) = TimeOfConcentration(HyNo) * 0.6
                TotalPeakUnits = (TimeOfConcentration(HyNo) + Dur) / 1.7
            Case 1 'TR55
                LagTimes(HyNo) = TimeOfConcentration(HyNo) * 0.6
                TotalPeakUnits = (TimeOfConcentration(HyNo) + Dur) / 1.7
            Case 2 'Desk and Lag User
                If GoMetric Then
                    ' Lag method: lag in hours from HydrographLength, S and BasinStorage, then Tc
                    ' = 1.67·lag; both are converted to minutes and Tc is truncated to one
                    ' decimal. The metric branch divides S by 2.54 and uses 735 in place of 1900.
                    LagTimes(HyNo) = ((HydrographLength(HyNo) ^ 0.8 * ((Ia / 2.54) + 1) ^ 0.7) / (735 * BasinStorage(HyNo) ^ 0.5))
                Else
                    LagTimes(HyNo) = ((HydrographLength(HyNo) ^ 0.8 * (Ia + 1) ^ 0.7) / (1900 * BasinStorage(HyNo) ^ 0.5))
                End If
                TimeOfConcentration(HyNo) = 1.67 * LagTimes(HyNo)
                LagTimes(HyNo) *= 60
                TimeOfConcentration(HyNo) *= 60
                TimeOfConcentration(HyNo) = Fix(TimeOfConcentration(HyNo) * 10) / 10   'jic forgot to round Tc
                TotalPeakUnits = (TimeOfConcentration(HyNo) + Dur) / 1.7
        End Select
        For SharedIndex = 0 To Pts
            HydrographFlows(SharedIndex, HyNo) = 0
        Next SharedIndex
        Dim TempHyd(Pts, MaxComposite) As Single
        For Comp1 = 1 To MaxComposite
            Lu = CompA(HyNo, Comp1) 'Entries should be in Acres.
            CNxx = CompC(HyNo, Comp1)
            If (Lu > 0 And CNxx > 0) Then
                ' Round the time to peak to whole Dur steps: 18.8 with Dur = 2 becomes 9 steps, 18
                ' minutes. Repeating this for later subareas leaves the already whole value
                ' unchanged.
                Tp = TotalPeakUnits / Dur 'whole number of time steps until peak
                TotalPeakUnits = Tp * Dur
                Dim a1, B1 As Single
                ' Triangular unit hydrograph: a1 = ShapeFactor/0.278 (metric) or /645.33, and the
                ' base (1 + (2 − a1)/a1)·Tp = 2·Tp/a1 is rounded to whole steps; ShapeFactor 484
                ' gives a1 = 0.75 and a base of 2.67·Tp. The peak per unit runoff depth is
                ' ShapeFactor times the area divided by 640 or 100, over Tp in hours.
                If GoMetric Then
                    a1 = ShapeFactor / 0.278
                    B1 = (2 - a1) / a1
                    TotalBaseUnits = (1 + B1) * TotalPeakUnits
                    Tp = TotalBaseUnits / Dur 'whole number of time steps until end of base time
                    TotalBaseUnits = Tp * Dur
                    PeakFlowPerUnit = ShapeFactor * (Lu / 100) / (TotalPeakUnits / 60)
                Else
                    a1 = ShapeFactor / 645.33
                    B1 = (2 - a1) / a1
                    TotalBaseUnits = (1 + B1) * TotalPeakUnits
                    Tp = TotalBaseUnits / Dur 'whole number of time steps until end of base time
                    TotalBaseUnits = Tp * Dur
                    PeakFlowPerUnit = ShapeFactor * (Lu / 640) / (TotalPeakUnits / 60)
                End If
                ' A step longer than half the time to peak leaves too few slots on the rising
                ' limb, so the run is refused and marked not current.
                If Dur > (TotalPeakUnits * 0.5) Then
                    MessageBox.Show(Dur.ToString & " minute time interval for Hyd. " & Str(HyNo) & " is > 50% of the Time to Peak." & vbCr _
                       & "Results may be inaccurate. Please select a smaller Time Interval.", "Data Check", MessageBoxButton.OK, MessageBoxImage.Warning)
                    HyCurrentCalc(HyNo) = False
                    Exit Sub
                End If

                Dim R = RtnPd(HyNo)
                Dim LocalVol(Pts) As Single
                ' Only a return period flagged active in ActiveP produces flow; otherwise this
                ' subarea adds nothing.
                If ActiveP(R) Then
                    ReDim InstantaneousFlows(Pts)
                    ReDim Unit(Pts)

                    Array.Clear(LocalVol, 0, Pts)
                    ' Rising limb: slot i holds PeakFlowPerUnit·i·Dur/TotalPeakUnits, reaching the
                    ' peak at slot XR, which is capped at Pts − 1 to stay in the array.
                    Dim XR As Integer = TotalPeakUnits / Dur
                    Dim J As Integer
                    Dim Abs, B As Single
                    Dim M2 As Integer
                    Dim G As Integer
                    Dim M2Dims As Integer
                    SharedIndex = -1
                    If XR > Pts - 1 Then XR = Pts - 1
                    Do
                        SharedIndex = SharedIndex + 1
                        Unit(SharedIndex) = ((PeakFlowPerUnit / TotalPeakUnits) * SharedIndex) * Dur
                        If SharedIndex >= XR Then Exit Do
                    Loop
                    M2 = XR + 1
                    J = (TotalBaseUnits - TotalPeakUnits) / Dur

                    ' Recession of J steps, each dropping PeakFlowPerUnit·Dur/(base − peak) and
                    ' floored at 0; when it would run past the array it is cut so its last slot is
                    ' Pts − 1.
                    If (Not (XR > Pts - 2)) Then
                        If (J + XR > Pts - 2) Then
                            XR = Pts - 1 - XR
                        Else
                            XR = J
                        End If
                        M2Dims = M2 + XR - 1
                        For SharedIndex = M2 To M2Dims
                            Unit(SharedIndex) = Unit(SharedIndex - 1) - ((PeakFlowPerUnit / (TotalBaseUnits - TotalPeakUnits)) * Dur)
                            If Unit(SharedIndex) < 0 Then Unit(SharedIndex) = 0
                        Next
                    End If
                    'get the precip distribution
                    Ia = (1000 / CNxx) - 10
                    ' S now comes from the subarea's own curve number CNxx, so each subarea holds
                    ' back a different initial amount of rainfall.
                    Ia *= SIPrecipFactor
                    ' Pt holds cumulative rainfall per slot for the current storm; slot 0 is
                    ' forced to zero as the base for differencing.
                    Pt(StormIndex, 0) = 0
                    SharedIndex = 0
                    Do
                        SharedIndex = SharedIndex + 1
                        If Pt(StormIndex, SharedIndex) <= 0 Then Exit Do
                        ' Cumulative runoff by the curve-number equation Q = (P − 0.2S)²/(P +
                        ' 0.8S), zero while P ≤ 0.2S; P = 3 and S = 2 give 2.6²/4.6 ≈ 1.47. The
                        ' scan stops at the first non-positive rainfall or at slot Pts − 1.
                        Abs = (Pt(StormIndex, SharedIndex) - (0.2 * Ia)) ^ 2
                        B = Pt(StormIndex, SharedIndex) + (0.8 * Ia)
                        LocalVol(SharedIndex) = Abs / B
                        If Pt(StormIndex, SharedIndex) <= 0.2 * Ia Then LocalVol(SharedIndex) = 0
                        If SharedIndex = Pts - 1 Then Exit Do
                    Loop
                    ' Unless the distribution is named Synthetic, runoff in slot 1 is dropped when
                    ' slot 2 is still zero; after differencing the same check applies to every
                    ' distribution and the first increment is capped at the second.
                    If LocalVol(2) = 0 And Not DistName(StormIndex) = "Synthetic" Then LocalVol(1) = 0

                    ' Turn cumulative runoff into per-slot increments from the end backward, so
                    ' each slot still subtracts its predecessor's cumulative value; zero slots are
                    ' left alone.
                    For SharedIndex = (Pts - 1) To 1 Step -1
                        If LocalVol(SharedIndex) > 0 Then LocalVol(SharedIndex) = LocalVol(SharedIndex) - LocalVol(SharedIndex - 1)
                    Next

                    If LocalVol(2) = 0 Then LocalVol(1) = 0

                    If LocalVol(2) < LocalVol(1) Then LocalVol(1) = LocalVol(2)

                    ' Discrete convolution: the increment of slot i adds Unit(m)·increment to slot
                    ' i + m − 1, for m from 1 until the unit hydrograph reaches zero or the output
                    ' reaches slot Pts − 1; negative sums are clamped to zero.
                    For SharedIndex = 1 To Pts - 1
                        M2 = 0
                        If SharedIndex > Pts - 2 Then Exit For
                        Do
                            M2 += 1
                            G = M2 + SharedIndex - 1
                            If G = Pts - 1 Or Unit(M2) = 0 Then Exit Do
                            InstantaneousFlows(G) = Unit(M2) * LocalVol(SharedIndex) + InstantaneousFlows(G)
                            If InstantaneousFlows(G) < 0 Then InstantaneousFlows(G) = 0
                            If M2 >= Pts - 1 Then Exit Do
                        Loop
                    Next

                    ' Move the result into this subarea's column and clear the scratch arrays for
                    ' the next subarea.
                    SharedIndex = -1
                    Do
                        SharedIndex = SharedIndex + 1
                        TempHyd(SharedIndex, Comp1) = InstantaneousFlows(SharedIndex)
                        InstantaneousFlows(SharedIndex) = 0
                        Unit(SharedIndex) = 0
                        If SharedIndex >= Pts - 1 Then Exit Do
                    Loop
                End If 'active
            End If
        Next 'comp1

        ' Sum the subarea columns, then derive volume (flow·Dur·60 per slot), the peak and its
        ' time in minutes; the first slot holding the maximum wins.
        If ActiveP(RtnPd(HyNo)) Then
            For Comp1 = 1 To MaxComposite
                For SharedIndex = 0 To Pts
                    HydrographFlows(SharedIndex, HyNo) += TempHyd(SharedIndex, Comp1)
                Next
            Next
            Vol(HyNo) = 0
            Qpk(HyNo) = 0
            Tpk(HyNo) = 0
            For SharedIndex = 0 To Pts - 1
                Vol(HyNo) += ((HydrographFlows(SharedIndex, HyNo) * Dur) * 60)
                If HydrographFlows(SharedIndex, HyNo) > Qpk(HyNo) Then
                    Qpk(HyNo) = HydrographFlows(SharedIndex, HyNo)
                    Tpk(HyNo) = SharedIndex * Dur
                End If
            Next
            If QT(HyNo) > 0 And QT(HyNo) < Qpk(HyNo) Then StorageEstStd(HydType(HyNo))
        Else
            ' With the return period inactive, the hydrograph and its totals are all zero.
            Vol(HyNo) = 0
            Qpk(HyNo) = 0
            Tpk(HyNo) = 0
            For SharedIndex = 0 To Pts
                HydrographFlows(SharedIndex, HyNo) = 0
            Next
        End If
    End Sub

    ''' <summary>
    ''' Single-area NRCS hydrograph for HyNo, using DArea and RunoffCoefficients(HyNo) as the curve
    ''' number. When weighted volume is requested and at least two subareas have positive area and
    ''' curve number, work passes to ComputeSCSHydWV. The steps after that mirror the weighted
    ''' version for one area: time to peak, unit hydrograph, runoff increments, convolution, then
    ''' volume, peak and storage.
    ''' </summary>
    Sub ComputeSCSHyd()
        Dim Ia As Single
        Dim Tp, R, J, M2, M2Dims, G As Integer
        Dim Abs, B As Single
        If UseWeightedVol(HyNo) Then
            Dim Counter As Integer = 0
            For SharedIndex = 1 To MaxComposite
                If CompA(HyNo, SharedIndex) > 0 And CompC(HyNo, SharedIndex) > 0 Then
                    Counter = Counter + 1
                End If
            Next
            If Counter >= 2 Then
                ComputeSCSHydWV()
                Exit Sub
            Else
                ' Fewer than two usable subareas: weighted mode is switched off and the subarea
                ' entries, Comp and TotalA are wiped, so later runs take the single-area path.
                UseWeightedVol(HyNo) = False
                Comp = 0
                TotalA = 0
                For SharedIndex = 1 To MaxComposite
                    CompDesc(HyNo, SharedIndex) = ""
                    CompA(HyNo, SharedIndex) = 0
                    CompC(HyNo, SharedIndex) = 0
                Next
            End If
        End If

        Ia = ((1000 / RunoffCoefficients(HyNo)) - 10)
        Ia *= SIPrecipFactor
        Select Case TcMethod(HyNo)
            Case 0 'user-defined
                LagTimes(HyNo) = TimeOfConcentration(HyNo) * 0.6
                TotalPeakUnits = (TimeOfConcentration(HyNo) + Dur) / 1.7
            Case 1 'TR55
                LagTimes(HyNo) = TimeOfConcentration(HyNo) * 0.6
                TotalPeakUnits = (TimeOfConcentration(HyNo) + Dur) / 1.7
            Case 2 'Desk and Lag User
                If GoMetric Then
                    LagTimes(HyNo) = ((HydrographLength(HyNo) ^ 0.8 * ((Ia / 2.54) + 1) ^ 0.7) / (735 * BasinStorage(HyNo) ^ 0.5))
                Else
                    LagTimes(HyNo) = ((HydrographLength(HyNo) ^ 0.8 * (Ia + 1) ^ 0.7) / (1900 * BasinStorage(HyNo) ^ 0.5))
                End If
                TimeOfConcentration(HyNo) = 1.67 * LagTimes(HyNo)
                LagTimes(HyNo) *= 60
                TimeOfConcentration(HyNo) *= 60
                TimeOfConcentration(HyNo) = Fix(TimeOfConcentration(HyNo) * 10) / 10   'jic forgot to round Tc
                TotalPeakUnits = (TimeOfConcentration(HyNo) + Dur) / 1.7
        End Select

        ' Same rounding to whole Dur steps as in the weighted version.
        Tp = TotalPeakUnits / Dur 'whole number of time steps until peak
        TotalPeakUnits = Tp * Dur

        Dim a1, B1 As Single
        If GoMetric Then
            a1 = ShapeFactor / 0.278
            B1 = (2 - a1) / a1
            TotalBaseUnits = (1 + B1) * TotalPeakUnits
            Tp = TotalBaseUnits / Dur 'whole number of time steps until end of base time
            TotalBaseUnits = Tp * Dur
            ' PeakFlowPerUnit uses the whole drainage area DArea here.
            PeakFlowPerUnit = ShapeFactor * (DArea(HyNo) / 100) / (TotalPeakUnits / 60)
        Else
            a1 = ShapeFactor / 645.33
            B1 = (2 - a1) / a1
            TotalBaseUnits = (1 + B1) * TotalPeakUnits
            Tp = TotalBaseUnits / Dur 'whole number of time steps until end of base time
            TotalBaseUnits = Tp * Dur
            PeakFlowPerUnit = ShapeFactor * (DArea(HyNo) / 640) / (TotalPeakUnits / 60)
        End If

        If Dur > (TotalPeakUnits * 0.5) Then
            MessageBox.Show(Dur.ToString & " minute time interval for Hyd. " & Str(HyNo) & " is > 50% of the Time to Peak." & vbCr _
               & "Results may be inaccurate. Please select a smaller Time Interval.", "Data Check", MessageBoxButton.OK, MessageBoxImage.Warning)
            HyCurrentCalc(HyNo) = False
            Exit Sub
        End If

        R = RtnPd(HyNo)
        Dim LocalVol(Pts) As Single
        If ActiveP(R) Then
            ReDim InstantaneousFlows(Pts)
            ReDim Unit(Pts)

            Array.Clear(LocalVol, 0, Pts)
            Dim XR As Integer = TotalPeakUnits / Dur
            SharedIndex = -1
            If XR > Pts - 1 Then XR = Pts - 1
            Do
                SharedIndex = SharedIndex + 1
                Unit(SharedIndex) = ((PeakFlowPerUnit / TotalPeakUnits) * SharedIndex) * Dur
                If SharedIndex >= XR Then Exit Do
            Loop
            M2 = XR + 1
            J = (TotalBaseUnits - TotalPeakUnits) / Dur
            If (Not (XR > Pts - 2)) Then
                If (J + XR > Pts - 2) Then
                    XR = Pts - 1 - XR
                Else
                    XR = J
                End If
                M2Dims = M2 + XR - 1
                For SharedIndex = M2 To M2Dims
                    Unit(SharedIndex) = Unit(SharedIndex - 1) - ((PeakFlowPerUnit / (TotalBaseUnits - TotalPeakUnits)) * Dur)
                    If Unit(SharedIndex) < 0 Then Unit(SharedIndex) = 0
                Next
            End If
            'get the precip distribution
            Ia = (1000 / RunoffCoefficients(HyNo)) - 10
            ' Unlike the weighted version, one S from the hydrograph's own curve number applies to
            ' the whole area.
            Ia *= SIPrecipFactor
            Pt(StormIndex, 0) = 0
            SharedIndex = 0
            Do
                SharedIndex = SharedIndex + 1

                If Pt(StormIndex, SharedIndex) <= 0 Then Exit Do
                Abs = (Pt(StormIndex, SharedIndex) - (0.2 * Ia)) ^ 2
                B = Pt(StormIndex, SharedIndex) + (0.8 * Ia)
                LocalVol(SharedIndex) = Abs / B
                If Pt(StormIndex, SharedIndex) <= 0.2 * Ia Then LocalVol(SharedIndex) = 0
                If SharedIndex = Pts - 1 Then Exit Do
            Loop
            If LocalVol(2) = 0 And Not DistName(StormIndex) = "Synthetic" Then LocalVol(1) = 0
            For SharedIndex = (Pts - 1) To 1 Step -1
                If LocalVol(SharedIndex) > 0 Then LocalVol(SharedIndex) = LocalVol(SharedIndex) - LocalVol(SharedIndex - 1)
            Next
            If LocalVol(2) = 0 Then LocalVol(1) = 0
            If LocalVol(2) < LocalVol(1) Then LocalVol(1) = LocalVol(2)

            For SharedIndex = 1 To Pts - 1
                M2 = 0
                If SharedIndex > Pts - 2 Then Exit For
                Do
                    M2 = M2 + 1
                    G = M2 + SharedIndex - 1
                    If G = Pts - 1 Or Unit(M2) = 0 Then Exit Do
                    InstantaneousFlows(G) = Unit(M2) * LocalVol(SharedIndex) + InstantaneousFlows(G)
                    If InstantaneousFlows(G) < 0 Then InstantaneousFlows(G) = 0
                    If M2 >= Pts - 1 Then Exit Do
                Loop
            Next

            SharedIndex = -1
            Do
                SharedIndex = SharedIndex + 1
                ' Copy the convolved flows into the hydrograph and clear the scratch arrays.
                HydrographFlows(SharedIndex, HyNo) = InstantaneousFlows(SharedIndex)
                InstantaneousFlows(SharedIndex) = 0
                Unit(SharedIndex) = 0
                If SharedIndex >= Pts - 1 Then Exit Do
            Loop
            ' Volume, peak and time to peak are derived as in ComputeSCSHydWV, with the first
            ' maximum slot setting Tpk.
            Vol(HyNo) = 0
            Qpk(HyNo) = 0
            Tpk(HyNo) = 0
            For SharedIndex = 0 To Pts - 1
                Vol(HyNo) += ((HydrographFlows(SharedIndex, HyNo) * Dur) * 60)
                If HydrographFlows(SharedIndex, HyNo) > Qpk(HyNo) Then
                    Qpk(HyNo) = HydrographFlows(SharedIndex, HyNo)
                    Tpk(HyNo) = SharedIndex * Dur
                End If
            Next
            If QT(HyNo) > 0 And QT(HyNo) < Qpk(HyNo) Then StorageEstStd(HydType(HyNo))

        Else
            Vol(HyNo) = 0
            Qpk(HyNo) = 0
            Tpk(HyNo) = 0
            For SharedIndex = 0 To Pts
                HydrographFlows(SharedIndex, HyNo) = 0
            Next
        End If
    End Sub

    '*****************************************************************************
    '************************* Miscellaneous Tools *******************************
    '*****************************************************************************

    Function GetHydName(ByVal Htype As Integer) As String
        ' Label for hydrograph type 1–3; the same numbers select the branches of StorageEstStd.
        ' Other values give an empty string.
        Select Case Htype
            Case 1 : Return "Rational"
            Case 2 : Return "Modified Rational"
            Case 3 : Return "NRCS"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Picks a numeric format string so larger flows show fewer decimals: metric 150 gets "0", 12.3
    ''' gets "0.0" and 0.5 gets "0.0000"; US 12.3 gets "0.00" and anything above 0 and below 10 gets
    ''' "0.000". Zero and negative flows get "0.00" in both systems.
    ''' </summary>
    Function FormatQ(ByVal Flow As Single) As String
        If GoMetric Then
            If Flow >= 100 Then
                Return "0"
            ElseIf Flow >= 10 Then
                Return "0.0"
            ElseIf Flow >= 1 Then
                Return "0.00"
            ElseIf Flow <= 0 Then
                Return "0.00"
            Else
                Return "0.0000"
            End If
        Else
            If Flow >= 100 Then
                Return "0.0"
            ElseIf Flow >= 10 Then
                Return "0.00"
            ElseIf Flow <= 0 Then
                Return "0.00"
            Else
                Return "0.000"
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the hours label for any T above 3 and the minutes label otherwise.
    ''' </summary>
    Function TimeFormat(ByVal T As Integer) As String
        If T > 3 Then
            Return "(hrs)"
        Else
            Return "(min)"
        End If
    End Function

    ''' <summary>
    ''' Display name for a Tc method index; unknown values are shown as User-Defined.
    ''' </summary>
    Function GetTcMethod(ByVal T As Integer) As String
        Select Case T
            Case TcIndex.User : Return "User-Defined"
            Case TcIndex.TR55 : Return "TR55"
            Case TcIndex.Lag : Return "Lag"
            Case TcIndex.Kirpich : Return "Kirpich"
            Case Else : Return "User-Defined"
        End Select
    End Function

End Module
