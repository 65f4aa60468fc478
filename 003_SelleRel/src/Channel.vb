' Computes open-channel hydraulics for the channel picked by the shared ChannelNumber index,
' writing results into slot 0 of shared per-channel tables. ComputeChannel chooses a path by
' ChMethod: flow from a given depth by Manning's equation, a depth search for a known flow, or
' flow at a known depth. Each of these three paths also calls ChCritical for the critical depth.
' ComputeArea is the geometry routine they all rely on, and for user-defined sections it also sums
' CompNV for a composite n. ComputeChCoords builds or checks the station-elevation points, and
' errors show a message box and set ErrorCalcStop.
Imports System.Windows

Module Channel
    ''' <summary>
    ''' Maps the shape code used by ChType to a display name, 0 to 3 in the same order as
    ''' ComputeArea's cases; any other code returns ChShape's initial value unchanged.
    ''' </summary>
    Public Function GetChShape(ByVal C As Integer) As String
        Dim ChShape As String = ""
        Select Case C
            Case 0
                ChShape = "Rectangular"
            Case 1
                ChShape = "Trapezoidal"
            Case 2
                ChShape = "Triangular"
            Case 3
                ChShape = "User-defined"
        End Select
        GetChShape = ChShape
    End Function

    ''' <summary>
    ''' D is the given depth only for method 0; method 2 takes its depth from ChKnownD, and methods
    ''' 1, 3 and 4 reuse D as the search variable.
    ''' </summary>
    Public Sub ComputeChannel(ByVal D As Single)

        ' Flow is not cleared because methods 1, 3 and 4 read the known Q from ChannelFlowTable;
        ' clearing ChDepth lets the check after the search see that no depth was found.
        ChDepth(ChannelNumber, 0) = 0 : ChArea(ChannelNumber, 0) = 0 : ChannelVelocityTable(ChannelNumber, 0) = 0
        ChannelWettedPerimeterTable(ChannelNumber, 0) = 0 : ChannelCriticalDepthTable(ChannelNumber, 0) = 0 : ChTopWid(ChannelNumber, 0) = 0 : ChannelEglTable(ChannelNumber, 0) = 0

        Dim Area, TopWid, Wp, Q As Single


        Select Case ChMethod(ChannelNumber)
            Case 0 ' find normal depth
                ComputeArea(D)
                If ChType(ChannelNumber) = 3 Then
                    ' For a user-defined section n is the composite (sum of wetted length times
                    ' n^1.5, divided by total wetted perimeter)^0.667, using the CompNV that
                    ' ComputeArea just summed.
                    ChannelManningN(ChannelNumber) = (CompNV(ChannelNumber) / ChannelWettedPerimeterTable(ChannelNumber, 0)) ^ 0.667
                    ChannelCompositeNTable(ChannelNumber, 0) = ChannelManningN(ChannelNumber)
                End If
                ' Manning's equation: Q = constant * A * R^0.667 * sqrt(S) / n, with hydraulic
                ' radius R = area / wetted perimeter.
                Q = ManningEquationConstant * ChArea(ChannelNumber, 0) * (ChArea(ChannelNumber, 0) / ChannelWettedPerimeterTable(ChannelNumber, 0)) ^ 0.667
                ' ChSlinv is treated as a percent slope, so 0.5 becomes 0.005 before the square
                ' root.
                Q *= (ChSlinv(ChannelNumber) * 0.01) ^ 0.5
                Q /= ChannelManningN(ChannelNumber)
                ChannelFlowTable(ChannelNumber, 0) = Q
                ' ChCritical reads the stored flow and calls ComputeArea at many depths, which
                ' overwrites area, perimeter and top width, so ComputeArea(D) has to run after it.
                ChCritical()
                ComputeArea(D)
                ChDepth(ChannelNumber, 0) = D
                ChannelVelocityTable(ChannelNumber, 0) = ChannelFlowTable(ChannelNumber, 0) / ChArea(ChannelNumber, 0)
                ' Energy grade line is depth plus the velocity head V^2 / 2g.
                ChannelEglTable(ChannelNumber, 0) = ChDepth(ChannelNumber, 0) + ChannelVelocityTable(ChannelNumber, 0) ^ 2 / (2 * Gravity)
            Case 1, 3, 4 ' known Q, find normal depth
                ' find Yc
                ChCritical()

                ' Linear search from 0.01 up to the full depth, with 0.001 added so the last step
                ' is still reached despite Single rounding. The first depth whose Manning capacity
                ' meets the known Q is kept, so the result is rounded up to the next 0.01; a full
                ' depth of 2 means at most about 200 trials.
                Dim Step0, FirstD, LastD, Step1 As Single
                Step0 = 1 / 100
                FirstD = Step0
                LastD = ChDepthDia(ChannelNumber)
                Step1 = Step0
                For D = FirstD To LastD + 0.001 Step Step1
                    ComputeArea(D)
                    If ChType(ChannelNumber) = 3 Then
                        ChannelManningN(ChannelNumber) = (CompNV(ChannelNumber) / ChannelWettedPerimeterTable(ChannelNumber, 0)) ^ 0.667
                        ChannelCompositeNTable(ChannelNumber, 0) = ChannelManningN(ChannelNumber)
                    End If
                    Q = ManningEquationConstant * ChArea(ChannelNumber, 0) * (ChArea(ChannelNumber, 0) / ChannelWettedPerimeterTable(ChannelNumber, 0)) ^ 0.667
                    Q *= (ChSlinv(ChannelNumber) * 0.01) ^ 0.5
                    Q /= ChannelManningN(ChannelNumber)
                    If Q >= ChannelFlowTable(ChannelNumber, 0) Then
                        ' compute velocity, EGL
                        ChDepth(ChannelNumber, 0) = D
                        ChannelVelocityTable(ChannelNumber, 0) = ChannelFlowTable(ChannelNumber, 0) / ChArea(ChannelNumber, 0)
                        ChannelEglTable(ChannelNumber, 0) = ChDepth(ChannelNumber, 0) + ChannelVelocityTable(ChannelNumber, 0) ^ 2 / (2 * Gravity)
                        Exit For
                    End If
                Next D
                ' When no depth met Q, ChDepth keeps the zero set at the start and D has run past
                ' LastD; the first test covers a hit inside the 0.001 margin above the full depth.
                ' Either way velocity and EGL stay zero and ErrorCalcStop is set.
                If ChDepth(ChannelNumber, 0) > LastD Then
                    Msg = "Total depth exceeded. Try smaller Q or larger depth."
                    MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    ErrorCalcStop = True
                    Exit Sub
                ElseIf ChDepth(ChannelNumber, 0) = 0 And D > LastD Then
                    Msg = "Total depth exceeded. Try smaller Q or larger depth."
                    MessageBox.Show(Msg, "Calculation Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    ErrorCalcStop = True
                    Exit Sub
                End If

            Case 2 ' known Q & Y, find critical depth
                Dim YY As Single
                ' The known depth comes from ChKnownD, replacing the D passed in.
                YY = ChDepthDia(ChannelNumber) : D = ChKnownD(ChannelNumber)
                ComputeArea(D)

                If ChType(ChannelNumber) = 3 Then
                    ChannelManningN(ChannelNumber) = (CompNV(ChannelNumber) / ChannelWettedPerimeterTable(ChannelNumber, 0)) ^ 0.667
                    ChannelCompositeNTable(ChannelNumber, 0) = ChannelManningN(ChannelNumber)
                End If
                Q = ManningEquationConstant * ChArea(ChannelNumber, 0) * (ChArea(ChannelNumber, 0) / ChannelWettedPerimeterTable(ChannelNumber, 0)) ^ 0.667
                Q *= (ChSlinv(ChannelNumber) * 0.01) ^ 0.5
                Q /= ChannelManningN(ChannelNumber)
                ChannelFlowTable(ChannelNumber, 0) = Q
                ' compute velocity, EGL
                ChDepth(ChannelNumber, 0) = D
                ChannelVelocityTable(ChannelNumber, 0) = ChannelFlowTable(ChannelNumber, 0) / ChArea(ChannelNumber, 0)
                ChannelEglTable(ChannelNumber, 0) = ChDepth(ChannelNumber, 0) + ChannelVelocityTable(ChannelNumber, 0) ^ 2 / (2 * Gravity)

                ' The geometry at the known depth is saved here and put back after ChCritical
                ' instead of being recomputed.
                Area = ChArea(ChannelNumber, 0) ' save
                Wp = ChannelWettedPerimeterTable(ChannelNumber, 0)
                TopWid = ChTopWid(ChannelNumber, 0)
                ChCritical()

                ChArea(ChannelNumber, 0) = Area
                ChannelWettedPerimeterTable(ChannelNumber, 0) = Wp
                ChTopWid(ChannelNumber, 0) = TopWid
        End Select
    End Sub

    ''' <summary>
    ''' Steps depth upward until A^3 / T reaches Q^2 / g, the critical-flow condition, using the
    ''' flow already in ChannelFlowTable; the step is 0.005 when GoMetric is set and 0.01 otherwise.
    ''' If no depth up to the full depth qualifies, the full depth is stored. For a rectangle 2
    ''' wide, A^3 / T = 4D^3, so with Q^2 / g = 0.5 the scan stops at about D = 0.5. It leaves the
    ''' last trial geometry in the tables.
    ''' </summary>
    Sub ChCritical()

        Dim FirstD, Step0, LastD, Step1 As Single
        If GoMetric = True Then Step0 = 0.5 / 100 Else Step0 = 1 / 100
        FirstD = Step0
        LastD = ChDepthDia(ChannelNumber) + 1 / 1000
        Step1 = Step0
        Dim A, B, D As Single
        For D = FirstD To LastD Step Step1
            ComputeArea(D)
            A = ChArea(ChannelNumber, 0) ^ 3 / ChTopWid(ChannelNumber, 0)
            B = ChannelFlowTable(ChannelNumber, 0) ^ 2 / Gravity
            If A >= B Then
                ChannelCriticalDepthTable(ChannelNumber, 0) = D
                Exit Sub
            End If
        Next D
        ChannelCriticalDepthTable(ChannelNumber, 0) = ChDepthDia(ChannelNumber)

    End Sub

    ''' <summary>
    ''' Writes area, wetted perimeter and top width at depth D into slot 0 of ChArea,
    ''' ChannelWettedPerimeterTable and ChTopWid; a ChType outside 0 to 3 stores zeros.
    ''' </summary>
    Public Sub ComputeArea(ByVal D As Single)

        ' Compute area, wetted perimeter

        Dim Area, TopWid, Wp As Single
        Dim A, P, K1, K2, SS, GradElLeft, Step0, Step3 As Single
        Dim YDepth, GradElRight, Elev As Single


        Select Case ChType(ChannelNumber)
            Case 0 ' rectangular
                A = ChBWidth(ChannelNumber)
                Area = A * D
                P = A * D / (A + 2 * D)
                Wp = 2 * D + A
                TopWid = A
            Case 1 ' trapezoid
                ' Side slopes are horizontal run per unit rise, so each side adds K*D^2/2 of area
                ' and D*sqrt(K^2+1) of wetted length. With bottom 3, both slopes 2 and D = 1: area
                ' 5, perimeter about 7.47, top width 7.
                A = ChBWidth(ChannelNumber) : K1 = SideSlopeL(ChannelNumber) : K2 = SideSlopeR(ChannelNumber)
                Area = D ^ 2 * K1 * 0.5 + D * A + D ^ 2 * K2 * 0.5
                Wp = ((K1 * D) ^ 2 + D ^ 2) ^ 0.5 + A +
                     ((K2 * D) ^ 2 + D ^ 2) ^ 0.5
                P = Area / Wp
                TopWid = K1 * D + A + K2 * D
            Case 2 ' triangular
                ' Same as the trapezoid with no bottom width.
                K1 = SideSlopeL(ChannelNumber) : K2 = SideSlopeR(ChannelNumber)
                Area = D ^ 2 * K1 * 0.5 + D ^ 2 * K2 * 0.5
                Wp = ((K1 * D) ^ 2 + D ^ 2) ^ 0.5 + ((K2 * D) ^ 2 + D ^ 2) ^ 0.5
                P = Area / Wp
                TopWid = D * (K1 + K2)
            Case 3 ' user-defined channel
                ' Sums the section segment by segment between consecutive points, against the
                ' water surface elevation; CompNV is reset because it is accumulated here.
                Area = 0 : TopWid = 0 : Wp = 0 : CompNV(ChannelNumber) = 0
                Elev = D + ChInvEl(ChannelNumber)
                For ItemIndex = 1 To MaxUserPts
                    ' A row counts as a point when its station or elevation is positive, so
                    ' all-zero rows are skipped; point 1 only serves as the left end of the first
                    ' segment.
                    If StationElevation(ItemIndex, 0, ChannelNumber) > 0 Or StationElevation(ItemIndex, 1, ChannelNumber) > 0 Then
                        ' Water is above point i's bed. If it is at or below point i-1, only part
                        ' of the segment is wet: the dry run near i-1 comes from linear
                        ' interpolation and depth goes from 0 to A. Points (0,10) and (4,6) with
                        ' surface 8 give A = 2, dry run 2, wet width 2, area 2 and wetted length
                        ' about 2.83. Otherwise both ends are wet, with depths YDepth and A over
                        ' the full width.
                        If Elev > StationElevation(ItemIndex, 1, ChannelNumber) And ItemIndex > 1 Then
                            A = Elev - StationElevation(ItemIndex, 1, ChannelNumber)
                            If Elev <= StationElevation(ItemIndex - 1, 1, ChannelNumber) Then
                                GradElLeft = StationElevation(ItemIndex, 0, ChannelNumber) - StationElevation(ItemIndex - 1, 0, ChannelNumber)
                                GradElLeft *= StationElevation(ItemIndex - 1, 1, ChannelNumber) - Elev
                                GradElLeft /= Math.Abs(StationElevation(ItemIndex, 1, ChannelNumber) - StationElevation(ItemIndex - 1, 1, ChannelNumber))
                                YDepth = 0
                                GradElRight = StationElevation(ItemIndex, 0, ChannelNumber) - (StationElevation(ItemIndex - 1, 0, ChannelNumber) + GradElLeft)

                                Step3 = (GradElRight ^ 2 + A ^ 2) ^ 0.5
                                Wp += Step3
                            Else
                                YDepth = Elev - StationElevation(ItemIndex - 1, 1, ChannelNumber) : GradElRight = (StationElevation(ItemIndex, 0, ChannelNumber) - StationElevation(ItemIndex - 1, 0, ChannelNumber))
                                Step3 = (GradElRight ^ 2 + (A - YDepth) ^ 2) ^ 0.5
                                Wp += Step3
                            End If
                            ' Each wet piece is a trapezoid: width times the average of its two
                            ' end depths.
                            SS = (A + YDepth) * 0.5 ' avg ht w/n station
                            Step0 = (GradElRight * SS) ' avg area w/n station
                            Area += Step0
                            TopWid += GradElRight

                            ' Adds wetted length times n^1.5, using the n stored with the
                            ' segment's right-hand point.
                            CompNV(ChannelNumber) += (Step3 * ChannelUserManningN(ItemIndex, ChannelNumber) ^ 1.5)
                        ElseIf Elev <= StationElevation(ItemIndex, 1, ChannelNumber) And ItemIndex > 1 And Elev > StationElevation(ItemIndex - 1, 1, ChannelNumber) Then
                            YDepth = Elev - StationElevation(ItemIndex - 1, 1, ChannelNumber)
                            If Elev <= StationElevation(ItemIndex, 1, ChannelNumber) Then
                                GradElLeft = StationElevation(ItemIndex, 0, ChannelNumber) - StationElevation(ItemIndex - 1, 0, ChannelNumber)
                                GradElLeft *= StationElevation(ItemIndex, 1, ChannelNumber) - Elev
                                GradElLeft /= StationElevation(ItemIndex, 1, ChannelNumber) - StationElevation(ItemIndex - 1, 1, ChannelNumber)

                                A = 0
                                GradElRight = StationElevation(ItemIndex, 0, ChannelNumber) - GradElLeft - StationElevation(ItemIndex - 1, 0, ChannelNumber)
                                Step3 = (GradElRight ^ 2 + YDepth ^ 2) ^ 0.5
                                Wp += Step3
                            Else
                                A = Elev - StationElevation(ItemIndex, 1, ChannelNumber)
                                GradElRight = StationElevation(ItemIndex, 0, ChannelNumber) - StationElevation(ItemIndex - 1, 0, ChannelNumber)
                                Step3 = (GradElRight ^ 2 + (A - YDepth) ^ 2) ^ 0.5
                                Wp += Step3
                            End If
                            SS = (A + YDepth) * 0.5 ' avg ht w/n station
                            Step0 = (GradElRight * SS) ' avg area w/n station
                            Area += Step0
                            TopWid += GradElRight

                            CompNV(ChannelNumber) += (Step3 * ChannelUserManningN(ItemIndex, ChannelNumber) ^ 1.5)
                        End If
                    End If
                Next
        End Select
        ChArea(ChannelNumber, 0) = Area
        ChannelWettedPerimeterTable(ChannelNumber, 0) = Wp : ChTopWid(ChannelNumber, 0) = TopWid
    End Sub

    ''' <summary>
    ''' For standard shapes it rebuilds four points: left bank top at station 0, left toe, right toe
    ''' and right bank top; bottom 3, depth 1, slopes 2 and invert 100 give (0,101), (2,100),
    ''' (5,100), (7,101). For user-defined sections it instead derives full depth and invert from
    ''' the points and checks them.
    ''' </summary>
    Sub ComputeChCoords()

        Select Case ChType(ChannelNumber)
            Case 0, 1, 2
                ' All rows are zeroed first so points left from an earlier user-defined section
                ' are not read later by ComputeArea.
                For ItemIndex = 1 To MaxUserPts
                    StationElevation(ItemIndex, 0, ChannelNumber) = 0 : StationElevation(ItemIndex, 1, ChannelNumber) = 0
                Next
                StationElevation(1, 0, ChannelNumber) = 0
                StationElevation(1, 1, ChannelNumber) = ChInvEl(ChannelNumber) + ChDepthDia(ChannelNumber)

                StationElevation(2, 0, ChannelNumber) = StationElevation(1, 0, ChannelNumber) + ChDepthDia(ChannelNumber) * SideSlopeL(ChannelNumber)
                StationElevation(2, 1, ChannelNumber) = ChInvEl(ChannelNumber)

                StationElevation(3, 0, ChannelNumber) = StationElevation(2, 0, ChannelNumber) + ChBWidth(ChannelNumber)
                StationElevation(3, 1, ChannelNumber) = ChInvEl(ChannelNumber)

                StationElevation(4, 0, ChannelNumber) = StationElevation(3, 0, ChannelNumber) + ChDepthDia(ChannelNumber) * SideSlopeR(ChannelNumber)
                StationElevation(4, 1, ChannelNumber) = ChInvEl(ChannelNumber) + ChDepthDia(ChannelNumber)
            Case 3
                Dim NoUnNv As Single = 0
                ' ChDepthDia first holds the highest elevation, and ChInvEl starts high so that
                ' any positive elevation replaces it.
                ChDepthDia(ChannelNumber) = 0 : ChInvEl(ChannelNumber) = 100000
                For ItemIndex = 1 To MaxUserPts
                    If StationElevation(ItemIndex, 1, ChannelNumber) > ChDepthDia(ChannelNumber) Then ChDepthDia(ChannelNumber) = StationElevation(ItemIndex, 1, ChannelNumber)
                    ' Elevations of zero or below never become the invert, since zero marks an
                    ' unused row.
                    If StationElevation(ItemIndex, 1, ChannelNumber) < ChInvEl(ChannelNumber) And StationElevation(ItemIndex, 1, ChannelNumber) > 0 Then ChInvEl(ChannelNumber) = StationElevation(ItemIndex, 1, ChannelNumber)
                    ' Each used point after the first needs an n strictly between 0 and 1; point
                    ' 1's n is not read by ComputeArea.
                    If ItemIndex > 1 And StationElevation(ItemIndex, 1, ChannelNumber) > 0 And (ChannelUserManningN(ItemIndex, ChannelNumber) <= 0 Or ChannelUserManningN(ItemIndex, ChannelNumber) >= 1) Then NoUnNv = 1
                Next
                ' Highest minus lowest elevation: elevations 105, 100 and 104 give a depth of 5
                ' above an invert of 100.
                ChDepthDia(ChannelNumber) = ChDepthDia(ChannelNumber) - ChInvEl(ChannelNumber)
                ' On bad data NPointsCh is zeroed and ErrorCalcStop set so the calling code can
                ' stop the calculation.
                If ChDepthDia(ChannelNumber) <= 0 Then
                    NPointsCh(ChannelNumber) = 0 : NoUnNv = 0
                    Msg = "Invalid User-defined Channel Data." & vbCr & "Please check Station-Elevation Data."
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    ErrorCalcStop = True
                    Exit Sub
                Else
                    If NoUnNv = 1 Then
                        NPointsCh(ChannelNumber) = 0 : NoUnNv = 0
                        Msg = "Missing User-defined Channel n-Value(s)"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                        ErrorCalcStop = True
                        Exit Sub
                    End If
                End If
        End Select
    End Sub


End Module
