' Validates storm-sewer line data, sizes circular pipes and computes full-flow capacity, working
' on shared per-line arrays indexed by line number (rise, span, inverts, slope, n-value, inlet
' data). DataCheck walks lines from LastLineNo down to 1, fills inlet defaults and requires each
' line's downstream line to carry a lower number, so upstream lines always have higher numbers.
' DesignPipes relies on that numbering: it reads the rise and downstream inverts of
' already-designed upstream lines, so lines must be designed from the highest number downward.
' CapacityCalc then turns inverts into a slope and a Manning capacity per shape, scaled by barrel
' count. Failures are reported by message box and flagged through Cap = 10 or ErrorCalcStop for
' the caller to act on.
Imports System.Math

Partial Module CalcMod

    ''' <summary>
    ''' Module-level working values persist between calls and are visible to every part of the
    ''' partial module, so whatever one routine leaves in them is what the next reader sees.
    ''' </summary>
    Dim FrontalFlowRatio, TotalFlow, DepSlope As Single
    Dim MultiRun As Integer
    Dim FlowDepth, HeadOutlet, PreviousSpecificHead, ArchAngle, FlowPerBarrel, CriticalDepthTerm As Single
    Dim Ndas As Integer
    Dim CriticalAngle, HalfChord, CenterOffset As Single
    Dim FinishIndex, SearchMode As Integer
    Dim HydraulicRadiusDown, HydraulicRadiusUp, TLess, WettedPerimeter As Single
    Dim BestDifference, CurrentDifference, DesignDepth22 As Single
    Dim Sinv, Seav, AreaFull, WpFull, HrFull, Check As Single
    Dim DoneDiv As Boolean = False
    Dim FindNormal As Boolean = False

    Public Function GetCentroid(Cy As Single) As Single
        ' CInt rounds to the nearest whole number (ties to even), so the table is read at
        ' hundredths: Cy 0.456 gives 45.6, which rounds to index 46. An index outside the table's
        ' bounds throws.
        Dim index As Integer = CInt(Cy * 100)
        Return Centroid(index)
    End Function

    Public Sub CapacityCalc(J As Integer)
        'Calculate pipe/channel capacity 'Eq. 232-1
        Try
            ' A missing rise falls back to the minimum pipe size converted through InchesPerFt,
            ' with span equal to rise, so the divisions below never see a zero size.
            If PRise(J) <= 0 Then
                PRise(J) = MnPS / InchesPerFt
                PSpan(J) = PRise(J)
            End If
            Dim SLInvu, Area, WetPer, HR As Single
            ' An upstream invert of exactly 0 is the "not yet set" marker. In that case the slope
            ' is derived from the design velocity VD by solving Manning's equation for S, and the
            ' missing inverts are built from it.
            If InvU(J) = 0 Then
                Area = (PI / 4) * PRise(J) * PSpan(J) 'Full area
                Area = Area * BaseNodeCount(J)
                ' For a circular barrel this ratio reduces to D/4: (PI/4·D²·n)/(PI·D·n). It is
                ' then raised to the 0.667 power as in Manning's R^(2/3).
                HR = Area / (PI * PRise(J) * BaseNodeCount(J))
                HR = HR ^ 0.667
                SLInv(J) = (VD * ManningN(J)) / (ManningCoefficient * HR)
                SLInv(J) = SLInv(J) ^ 2
                ' MinSlope is a percent while SLInv is a fraction, so 0.4% is compared as
                ' 0.004·100 and stored as 0.004.
                If SLInv(J) * 100 < MinSlope Then SLInv(J) = MinSlope / 100
                If J = 1 Then
                    InvU(J) = InvD(J) + ReachLengths(J) * SLInv(J)
                Else
                    ' Upstream invert of the downstream line, plus ElevDrop when both pipes have
                    ' the same rise. Only a zero downstream invert is replaced: Align 0 matches
                    ' crowns (e.g. downstream rise 2.0, this rise 1.5, gives 0.5 above SLInvu),
                    ' and Align 1 matches inverts.
                    SLInvu = InvU(DnsLn(J)) : If PRise(J) = PRise(DnsLn(J)) Then SLInvu = SLInvu + ElevDrop
                    If InvD(J) = 0 And Align = 0 Then InvD(J) = SLInvu + PRise(DnsLn(J)) - PRise(J)
                    If InvD(J) = 0 And Align = 1 Then InvD(J) = SLInvu
                    InvU(J) = InvD(J) + ReachLengths(J) * SLInv(J)
                End If
            End If
            ' The slope is always recomputed from the final inverts, whether they were entered or
            ' derived above. A zero ReachLengths makes this a floating division rather than an
            ' exception, and DataCheck rejects such lengths.
            SLInv(J) = (InvU(J) - InvD(J)) / ReachLengths(J)
            Select Case LType(J)
                Case Is = 0 'Circular pipe 'Eq. 231-1(M)
                    ' Zero or adverse slope gives zero capacity. This also keeps SLInv ^ 0.5 from
                    ' being taken of a negative number.
                    If SLInv(J) > 0 Then
                        ' Full-flow circular capacity in the reduced form D^2.667·S^0.5 /
                        ' (n·ManholeDiameter), with ManholeDiameter acting as the combined
                        ' constant divisor. It is then multiplied by the number of barrels.
                        QCap(J) = (PRise(J) ^ 2.667 * SLInv(J) ^ 0.5) / (ManningN(J) * ManholeDiameter)
                        QCap(J) = QCap(J) * BaseNodeCount(J)
                    Else
                        QCap(J) = 0
                    End If
                Case Is = 1 'Box 'Eq. 231-1U
                    If SLInv(J) > 0 Then
                        ' Full box: area R·S and wetted perimeter 2R+2S. A 4 by 6 box gives 24 /
                        ' 20 = hydraulic radius 1.2.
                        QCap(J) = ManningCoefficient * (PRise(J) * PSpan(J)) * (PRise(J) * PSpan(J) / (2 * PRise(J) + 2 * PSpan(J))) ^ 0.667 * SLInv(J) ^ 0.5 / ManningN(J)
                        QCap(J) = QCap(J) * BaseNodeCount(J)
                    Else
                        QCap(J) = 0
                    End If
                Case Is = 2 'Ellipse 'Eq. 231-1
                    Area = (PI / 4) * PRise(J) * PSpan(J)
                    ' Wetted perimeter uses the simple ellipse approximation PI·(a+b)/2 on rise
                    ' and span. Rise 2 and span 3 give area 4.712 and perimeter 7.854, so HR is
                    ' 0.6.
                    WetPer = PI * (PRise(J) + PSpan(J)) / 2
                    HR = Area / WetPer
                    If SLInv(J) > 0 Then
                        QCap(J) = ManningCoefficient * Area * HR ^ 0.667 * SLInv(J) ^ 0.5 / ManningN(J)
                    Else
                        QCap(J) = 0
                    End If
                    QCap(J) = QCap(J) * BaseNodeCount(J)
                Case Is = 4 'Arch 'Eq. 231-1W
                    ' Arch is taken as half of an ellipse of height 2·rise and width span. Its
                    ' wetted perimeter is half that ellipse's approximate perimeter plus the flat
                    ' floor (span). Rise 2 and span 4 give area 6.283, perimeter 6.283 + 4 =
                    ' 10.283, and HR about 0.611.
                    Area = (PI / 4) * PRise(J) * 2 * PSpan(J) * 0.5
                    WetPer = PI * (PRise(J) * 2 + PSpan(J)) / 2 * 0.5
                    WetPer += PSpan(J)
                    HR = Area / WetPer
                    If SLInv(J) > 0 Then
                        QCap(J) = ManningCoefficient * Area * HR ^ 0.667 * SLInv(J) ^ 0.5 / ManningN(J)
                    Else
                        QCap(J) = 0
                    End If
                    QCap(J) = QCap(J) * BaseNodeCount(J)
                Case Is = 3 'Channel
                    ' Channel capacity at full depth uses ChArea for the area and is not
                    ' multiplied by BaseNodeCount. An LType outside 0 to 4 leaves QCap unchanged.
                    Area = ChArea(PRise(J), J)
                    If InSx(J) = 0 Then
                        WetPer = PSpan(J) + 2 * PRise(J)
                    Else
                        If PSpan(J) = 0 Then
                            ' InSx is the side slope, as horizontal run per unit rise: 0 means
                            ' vertical walls, and a zero base width means a V section. A base of
                            ' 4, depth 2 and InSx 3 gives 4 + 2·2·√10 ≈ 16.65.
                            WetPer = 2 * PRise(J) * (1 + InSx(J) ^ 2) ^ 0.5
                        Else
                            WetPer = PSpan(J) + 2 * PRise(J) * (1 + InSx(J) ^ 2) ^ 0.5
                        End If
                    End If
                    HR = Area / WetPer
                    If SLInv(J) > 0 Then
                        QCap(J) = ManningCoefficient * Area * HR ^ 0.667 * SLInv(J) ^ 0.5 / ManningN(J)
                    Else
                        QCap(J) = 0
                    End If
            End Select
        Catch
            ' Any exception in the calculation is reported with the line number, and ErrorCalcStop
            ' is raised so the caller can stop the run.
            Msg = "An error occurred during capacity calculations on Line " & Format(J, "##0") & ". Please check line data for integrity."
            System.Windows.MessageBox.Show(Msg, "Calculation Error", System.Windows.MessageBoxButton.OK)
            ErrorCalcStop = True
        End Try
    End Sub

    Public Sub DataCheck()

        Dim MsgTit As String
        Dim BCoeff As Single

        MsgTit = "Data Warning"
        'Check Rainfall Data
        BCoeff = CoeffB(GetReturnPeriodIndex(RtnP))
        ' A non-positive IDF B coefficient for a nonzero return period stops the check before any
        ' line is examined.
        If BCoeff <= 0 And RtnP > 0 Then
            Msg = "Invalid Return Period. Check IDF Curves."
            System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK)
            Cap = 10 : Exit Sub
        End If
        'Check Network
        'Check Links
        MsgTit = "Data Error"
        ' CursorX is not a local, so after an early exit it still holds the offending line. No
        ' code follows the loop, so Exit For and Exit Sub end the check the same way. Cap = 10 is
        ' the failure flag throughout.
        For CursorX = LastLineNo To 1 Step -1
            'Check invert elevations for outfall lines
            If DnsLn(CursorX) = 0 And InvD(CursorX) = 0 Then
                Msg = "Line " & Format(CursorX, "##0") & " : Please enter a downstream invert elevation for this Outfall Line"
                System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
                Cap = 10 : Exit For
            End If
            ' Circular pipes (type 0) are not checked here; CapacityCalc substitutes the minimum
            ' size for a missing rise.
            Select Case LType(CursorX)
                Case Is = 1 'Closed Box
                    If PRise(CursorX) <= 0 Then
                        Msg = "Line " & Format(CursorX, "##0") & " : Please enter the Line Rise."
                        System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
                Case Is = 2 'Auto-detect Ellipse
                    If PRise(CursorX) <= 0 Or PSpan(CursorX) <= 0 Then
                        Msg = "Line " & Format(CursorX, "##0") & " : Elliptical pipes must contain a Rise and Span."
                        System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
                Case Is = 4 'Auto-detect Arch
                    If PRise(CursorX) <= 0 Or PSpan(CursorX) <= 0 Then
                        Msg = "Line " & Format(CursorX, "##0") & " : Arch pipes must contain a Rise and Span."
                        System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
                Case Is = 3 'Channel
                    If PRise(CursorX) <= 0 Then
                        Msg = "Line " & Format(CursorX, "##0") & " : Open channel must contain a Depth."
                        System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
                    If PSpan(CursorX) < 0 Then PSpan(CursorX) = 0
                    ' Channel inverts of zero or below are rejected, because channels have no
                    ' derived-invert path.
                    If InvD(CursorX) <= 0 Or InvU(CursorX) <= 0 Then
                        Msg = "Line " & Format(CursorX, "##0") & " : Please enter invert elevation(s) for this channel"
                        System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
                    ' Code 7 or 8 at the downstream junction is required for an open channel,
                    ' matching the message's Headwall or None.
                    If DnsLn(CursorX) > 0 And Inltype(DnsLn(CursorX)) <> 7 And Inltype(DnsLn(CursorX)) <> 8 Then
                        Msg = "Line " & Format(CursorX, "##0") & " is an Open Channel." & vbCr & "It's downstream junction type must be a Headwall or None."
                        System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
            End Select
            If ReachLengths(CursorX) <= 0 Then
                Msg = "Line " & Format(CursorX, "##0") & " : Line length must be greater than 0."
                System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10
                Exit For
            End If
            If ManningN(CursorX) <= 0 Or ManningN(CursorX) > 1 Then
                Msg = "Line " & Format(CursorX, "##0") & " : Invalid n-Value."
                System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10
                Exit For
            End If
            'Check downstream connections
            If CursorX = 1 Then 'Head of outfall is downstream node defaults
                DnsLn(CursorX) = 0
            Else
                If DnsLn(CursorX) >= CursorX Then 'Invalid downstream connection to a downstream line
                    Msg = "Line " & Format(CursorX, "##0") & " : Invalid downstream line number."
                    System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10
                    Exit For
                End If
            End If
            ' Cap = 4 is a state set before this routine is called; it ends the check quietly with
            ' no message.
            If Cap = 4 Then Exit Sub
            ' Runoff data is only checked for inlet types 1 through 7, and only when area or C is
            ' given. Then both are required, and an inlet time as well; LineNo is set for the
            ' caller.
            If (Area(CursorX) > 0 Or RC(CursorX) > 0) And Inltype(CursorX) > 0 And Inltype(CursorX) < 8 Then
                If Area(CursorX) = 0 And RC(CursorX) > 0 Then
                    Msg = "Line " & Format(CursorX, "##0") & " : Runoff. Drainage Area is missing."
                    System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : LineNo = CursorX
                    Exit For
                End If
                If RC(CursorX) = 0 And Area(CursorX) > 0 Then
                    Msg = "Line " & Format(CursorX, "##0") & " : Runoff. Runoff Coefficient (C) is missing."
                    System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : LineNo = CursorX
                    Exit For
                End If
                If InTm(CursorX) = 0 And RC(CursorX) > 0 And Area(CursorX) > 0 Then
                    Msg = "Line " & Format(CursorX, "##0") & " : Runoff. Inlet Time is missing."
                    System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : LineNo = CursorX
                    Exit For
                End If
            End If
            'Diversion data check
            If IsDiversion(CursorX) = True Then
                ' The diversion's mate line loses its own flow and runoff and becomes inlet type
                ' 8. A lower-numbered mate is checked later in this loop with these cleared values
                ' and so skips the runoff checks.
                DQ(DivMateLine(CursorX)) = 0 : Area(DivMateLine(CursorX)) = 0 : RC(DivMateLine(CursorX)) = 0 : Inltype(DivMateLine(CursorX)) = 8
            End If
            'Inlet data check
            If Inltype(CursorX) = 4 Or Inltype(CursorX) = 7 Then InlSag(CursorX) = 1 'Headwall and closed pipe only allowed in sag.
            Select Case Inltype(CursorX)
                ' Blank values take the program defaults first. Only a default that is itself
                ' non-positive raises an error.
                Case 1 To 3, 5 To 6 'Curb opening, 2 grate, 3 combination, 5 slotted drain
                    'Defaults
                    If InGw(CursorX) <= 0 Then InGw(CursorX) = DGutterWidth
                    If InGw(CursorX) <= 0 Then
                        Msg = "Line " & Format(CursorX, "##0") & " : Inlet. Gutter width must be > 0."
                        System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit For
                    End If
                    Select Case InlSag(CursorX)
                        Case Is = 0
                            If InSx(CursorX) <= 0 Then InSx(CursorX) = DefaultSx
                            If InSw(CursorX) <= 0 Then InSw(CursorX) = DefaultSw
                            If GutterNv(CursorX) <= 0 Then GutterNv(CursorX) = DGutterNv
                            If GutterNv(CursorX) <= 0 Then
                                Msg = "Line " & Format(CursorX, "##0") & " : Inlet on grade. Invalid gutter n-value."
                                System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                            End If
                            If InSx(CursorX) <= 0 Then
                                Msg = "Line " & Format(CursorX, "##0") & " : Inlet on grade. Road cross-slope, Sx must be > 0."
                                System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                            End If
                            If InSw(CursorX) <= 0 Then
                                Msg = "Line " & Format(CursorX, "##0") & " : Inlet on grade. Gutter cross-slope,Sw must be > 0."
                                System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                            End If
                            ' Longitudinal gutter slope has no default; an on-grade inlet without
                            ' one is rejected.
                            If InGs(CursorX) <= 0 Then
                                Msg = "Line " & Format(CursorX, "##0") & " : Inlet on grade. Longitudinal gutter slope must be > 0."
                                System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                            End If
                        Case Is = 1
                            ' A sag inlet has no longitudinal slope, so any entered value is
                            ' cleared.
                            InGs(CursorX) = 0
                            If InSx(CursorX) <= 0 Then InSx(CursorX) = DefaultSx
                            If InSw(CursorX) <= 0 Then InSw(CursorX) = DefaultSw
                            If InSx(CursorX) <= 0 Then
                                Msg = "Line " & Format(CursorX, "##0") & " : Inlet in sag. Road cross-slope, Sx must be > 0."
                                System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                            End If
                            If InSw(CursorX) <= 0 Then
                                Msg = "Line " & Format(CursorX, "##0") & " : Inlet in sag. Gutter cross-slope, Sw must be > 0."
                                System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                            End If
                    End Select
            End Select
            Select Case Inltype(CursorX)
                ' Throat height is required for type 1 whether it sits on grade or in sag, even
                ' though the message says sag.
                Case Is = 1, 4
                    If InTh(CursorX) <= 0 Then InTh(CursorX) = DThroatHt
                    If InTh(CursorX) <= 0 Then
                        Msg = "Line " & Format(CursorX, "##0") & " : Inlet in sag. Throat height must be > 0."
                        System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
                Case Is = 2, 5
                    If GtW(CursorX) <= 0 Then GtW(CursorX) = DGrateWidth
                    If GtW(CursorX) <= 0 Then
                        Msg = "Line " & Format(CursorX, "##0") & " : Inlet in sag. Grate width must be > 0."
                        System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
                Case Is = 3
                    If GtW(CursorX) <= 0 Then GtW(CursorX) = DGrateWidth
                    If GtW(CursorX) <= 0 Then
                        Msg = "Line " & Format(CursorX, "##0") & " : Combination inlet. Grate width must be > 0."
                        System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
                    If InTh(CursorX) <= 0 Then InTh(CursorX) = DThroatHt
                    If InTh(CursorX) <= 0 Then
                        Msg = "Line " & Format(CursorX, "##0") & " : Combination inlet. Throat height must be > 0."
                        System.Windows.MessageBox.Show(Msg, MsgTit, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
            End Select
            ' When the weir overtop option is on, the weir crest is taken from the line's end
            ' elevation and must sit above the pipe crown (upstream invert plus rise).
            If Inltype(CursorX) = 7 Then
                If WeirOvertop(CursorX) = 1 Then
                    WeirElev(CursorX) = EndElevations(CursorX)
                    If WeirElev(CursorX) <= InvU(CursorX) + PRise(CursorX) Then
                        Msg = "Weir elevation must be above top of pipe, " & Format(InvU(CursorX) + PRise(CursorX), UnitFormat)
                        System.Windows.MessageBox.Show(Msg, MsgTit & " On Line " & CursorX.ToString, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
                    If WeirLen(CursorX) <= 0 Then
                        Msg = "Weir Length must be > 0"
                        System.Windows.MessageBox.Show(Msg, MsgTit & " On Line " & CursorX.ToString, System.Windows.MessageBoxButton.OK) : Cap = 10 : Exit Sub
                    End If
                End If
            End If
        Next CursorX

    End Sub

    Public Sub DesignPipes(X As Integer)
        Dim PL, EndCover As Single
        Dim PSize, Area, WetPer, HR As Single
        Dim OverDep As Single
        Dim Drop As Single

        ' Zero cover at outfall lines applies only when MCVZeroOut is set; every other line uses
        ' MCV. This cover is used only at the downstream end.
        If DnsLn(X) = 0 And MCVZeroOut = True Then
            EndCover = 0
        Else
            EndCover = MCV
        End If

        ' Diameter from continuity per barrel: D = √(4Q/(n·PI·VD)). For Q 20, one barrel and VD 4:
        ' √6.366 ≈ 2.52. The line is made circular whatever its previous type.
        PL = (QCh(X) / BaseNodeCount(X) * 4 / (PI * VD)) ^ 0.5 : LType(X) = 0 'Circular
        PSize = (ManholeDiameter * ManningN(X) * QCh(X) / PL ^ 2.67) ^ 2
        If PSize * 100 < MinSlope Then PSize = MinSlope / 100
        If GoMetric = True Then
            ' Metric sizes are in millimetres. At 2550 and above they round down to 300, from 950
            ' down to 150, and from 150 to the nearest 75 (CInt). Below 150 OverDep stays 0 and is
            ' lifted to MnPS. For example, 1234 becomes Int(8.23)·150 = 1200.
            PSize = PL * 1000 'pipe diameter mm
            If PSize >= 2550 Then
                OverDep = Int(PSize / 300) : OverDep = OverDep * 300
            ElseIf PSize >= 950 Then 'Set increments: 75, 150, 300 mm
                OverDep = Int(PSize / 150) : OverDep = OverDep * 150
            ElseIf PSize >= 150 Then
                OverDep = CInt(PSize / 75) : OverDep = OverDep * 75
            End If
            ' Omitted sizes step down to the next smaller standard size.
            If OverDep = 525 And Omit21 = True Then OverDep = 450
            If OverDep = 675 And Omit27 = True Then OverDep = 600
            If OverDep = 825 And Omit33 = True Then OverDep = 750
            If OverDep < MnPS Then OverDep = MnPS
            If OverDep > MxPS Then OverDep = MxPS
            PRise(X) = OverDep / InchesPerFt : PSpan(X) = PRise(X)
        Else
            PSize = PL * InchesPerFt
            If PSize >= 37.5 Then
                ' Inch sizes from 37.5 up round down to multiples of 6. From 10.5 they round to
                ' the nearest 3, e.g. 30.28 gives CInt(10.09)·3 = 30. Below that they round down
                ' to multiples of 2, so 9.9 gives 8.
                OverDep = Int(PSize / 6) : OverDep = OverDep * 6
            ElseIf PSize >= 10.5 Then 'Set increments: 2"(min), 3" rise or greater
                OverDep = CInt(PSize / 3) : OverDep = OverDep * 3
            Else
                OverDep = Int(PSize / 2) : OverDep = OverDep * 2
            End If
            If OverDep = 21 And Omit21 = True Then OverDep = 18
            If OverDep = 27 And Omit27 = True Then OverDep = 24
            If OverDep = 33 And Omit33 = True Then OverDep = 30
            If OverDep < MnPS Then OverDep = MnPS
            If OverDep > MxPS Then OverDep = MxPS
            PRise(X) = OverDep / InchesPerFt : PSpan(X) = PRise(X)
        End If
        ' Without PipeDecrease, the line takes the largest rise among its non-channel upstream
        ' lines, so size never shrinks downstream. Because upstream lines have higher numbers,
        ' scanning from X upward finds them all, provided they were designed first.
        If PipeDecrease = False Then 'Check for pipe size decrease downstream
            For ColumnIndex = X To LastLineNo
                If DnsLn(ColumnIndex) = X And PRise(ColumnIndex) > PRise(X) And LType(ColumnIndex) <> 3 Then PRise(X) = PRise(ColumnIndex) : PSpan(X) = PRise(X)
            Next ColumnIndex
        End If
        'Set first estimate of upstream invert
        InvU(X) = 0
        ' OverDep is reused as a 1/0 factor: crown alignment when Align is 0, invert alignment
        ' when it is 1.
        If Align = 0 Then OverDep = 1 Else OverDep = 0
        For ColumnIndex = 1 To LastLineNo
            ' The highest-numbered line cannot have upstream lines, so its upstream invert comes
            ' from ground minus cover minus rise.
            If X = LastLineNo Then InvU(X) = EndElevations(X) - MCV - PRise(X) 'Outfall line
            'Check for a downstream line with a smaller pipe
            If DnsLn(ColumnIndex) = X And InvU(X) <> 0 And InvD(ColumnIndex) + (PRise(ColumnIndex) - PRise(X)) * OverDep < InvU(X) Then
                InvU(X) = InvD(ColumnIndex) + (PRise(ColumnIndex) - PRise(X)) * OverDep
            End If
            'Check for downstream line with equal pipe size
            If DnsLn(ColumnIndex) = X And InvU(X) = 0 Then InvU(X) = InvD(ColumnIndex) + (PRise(ColumnIndex) - PRise(X)) * OverDep

            ' When an upstream pipe of equal size would join at the same invert, the drop ElevDrop
            ' is applied: 100.00 with ElevDrop 0.1 gives 99.90.
            If DnsLn(ColumnIndex) = X And InvU(X) <> 0 And InvD(ColumnIndex) = InvU(X) And PRise(X) = PRise(ColumnIndex) Then
                InvU(X) = InvD(ColumnIndex) - ElevDrop
            End If
        Next ColumnIndex
        ' No upstream line set an invert, so it is placed at minimum cover below the upstream end
        ' elevation.
        If InvU(X) = 0 Then InvU(X) = EndElevations(X) - MCV - PRise(X)
        If InvU(X) < 0 Then InvU(X) = 0 'bypass
        ' The upstream invert is always capped to keep MCV of cover at the upstream end.
        If EndElevations(X) - MCV - PRise(X) < InvU(X) Then InvU(X) = EndElevations(X) - MCV - PRise(X)
        If FollowGrade = False Then
            Area = (PI / 4) * PRise(X) * PSpan(X)
            Area = Area * BaseNodeCount(X)
            HR = Area / (PI * PRise(X) * BaseNodeCount(X))
            HR = HR ^ 0.667
            ' Minimum slope for the design velocity, the same Manning solution CapacityCalc uses,
            ' floored at MinSlope percent.
            SLInv(X) = (VD * ManningN(X)) / (ManningCoefficient * HR)
            SLInv(X) = SLInv(X) ^ 2
            If SLInv(X) * 100 < MinSlope Then SLInv(X) = MinSlope / 100
            InvD(X) = InvU(X) - ReachLengths(X) * SLInv(X)
            ' If the downstream end lacks cover, both ends drop by the shortfall, so the slope is
            ' kept. For example, InvU 100, L 200, S 0.005 gives InvD 99. With ground 101, cover 2
            ' and rise 1.5 the limit is 97.5, so both ends drop by 1.5.
            If GroundElevationDown(X) - EndCover - PRise(X) < InvD(X) Then
                Drop = InvD(X) - (GroundElevationDown(X) - EndCover - PRise(X))
                InvU(X) = InvU(X) - Drop : InvD(X) = InvD(X) - Drop
            End If
        Else
            ' Following grade, the downstream invert is the lower of the cover limit and the
            ' minimum-slope line. The pipe can therefore run steeper than minimum where the ground
            ' falls.
            If (GroundElevationDown(X) - EndCover - PRise(X)) < InvU(X) - ReachLengths(X) * MinSlope * 0.01 Then
                InvD(X) = GroundElevationDown(X) - EndCover - PRise(X)
            Else
                InvD(X) = InvU(X) - ReachLengths(X) * MinSlope * 0.01
            End If
            SLInv(X) = (InvU(X) - InvD(X)) / ReachLengths(X)
            ' Slopes above MaxSlope percent are flattened by raising the downstream invert. The
            ' cover check that follows can then push both ends down together.
            If MaxSlope * 0.01 < SLInv(X) Then
                SLInv(X) = MaxSlope * 0.01 : InvD(X) = InvU(X) - ReachLengths(X) * SLInv(X)
            End If
            If GroundElevationDown(X) - EndCover - PRise(X) < InvD(X) Then
                Drop = InvD(X) - (GroundElevationDown(X) - EndCover - PRise(X))
                InvU(X) = InvU(X) - Drop : InvD(X) = InvD(X) - Drop
            End If
        End If

    End Sub

End Module
