' Interpolates target pond stages from the storage each storm requires, clears those targets,
' finds the elevation at a given horizontal inset from a pond's contour or stage-area table, and
' builds stage-storage tables for underground pipe, box, arch and chamber systems. Every routine
' works on the reservoir selected by Rno, reading and writing arrays indexed by storm (1 to Idf),
' by table row and by reservoir. The underground builders fill the Stg, Elev, Cnt, Ts and Ins rows
' at StorageIndex, one row per equal stage step, and leave the final cumulative volume in
' TotChStorage. CalcUGStorManuf writes forced encasement, slope and header settings into the
' reservoir arrays, so a later CalcUGStorage call reads those values unless they are set again.
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits Window


    'Estimate stage targets given the required storage
    Public Sub ComputeStageTarget()
        Dim StageDiffFx As Single, AreaDiffFx As Single
        Dim ZTop As Single, PondTooSmall As Boolean

        'first, set all stages to zero for this reservoir before estimating new stages

        For X = 1 To Idf
            ' Clearing first means a storm skipped below, for having no storage or being inactive,
            ' ends with a zero target rather than a stale one.
            StageTarget(X, Rno) = 0 'reset to zero
        Next


        ZTop = 0
        ShowStageTargets = False
        ' Both labels start hidden and stay hidden when no storm qualifies in the loop below.
        StorageWarning.Visibility = Windows.Visibility.Hidden
        StorageWarning2.Visibility = Windows.Visibility.Hidden
        ' ZTop becomes the largest required storage over all storms, active or not, and is the
        ' figure quoted in both warning labels.
        For Y = 1 To Idf
            If ReqStor(Y, Rno) > ZTop Then ZTop = ReqStor(Y, Rno)
        Next

        For Y = 1 To Idf
            If ReqStor(Y, Rno) > 0 And ActiveP(Y) Then
                For X = 1 To PondPts
                    ' Stops at the first point whose Acst exceeds the required storage, so the
                    ' target lies between points X-1 and X; this relies on Acst rising with X.
                    If Acst(X, Rno) > ReqStor(Y, Rno) Then Exit For
                Next
                ' When no point exceeds the storage, the loop leaves X at PondPts + 1; clamping
                ' reuses the last segment, so the interpolation extends that segment's slope past
                ' the last tabulated elevation.
                If X > PondPts Then X = PondPts
                AreaDiffFx = Acst(X, Rno) - Acst(X - 1, Rno)
                StageDiffFx = Ele(X, Rno) - Ele(X - 1, Rno)
                If AreaDiffFx > 0 Then
                    ' Linear interpolation of elevation against Acst: with Acst 1000 and 3000 at
                    ' elevations 101 and 102, a required storage of 2000 gives 1 * 1000 / 2000 +
                    ' 101 = 101.5.
                    StageTarget(Y, Rno) = StageDiffFx * (ReqStor(Y, Rno) - Acst(X - 1, Rno)) / AreaDiffFx + Ele(X - 1, Rno)
                Else
                    ' A flat or falling Acst segment cannot be interpolated, so the upper
                    ' elevation is taken directly.
                    StageTarget(Y, Rno) = Ele(X, Rno)
                End If
                ' Subtracting the bottom elevation Ele(0) turns the elevation into a depth;
                ' continuing the example, bottom 100 gives 1.5, and an elevation of 0 becomes
                ' -Ele(0), which the next test catches.
                StageTarget(Y, Rno) = StageTarget(Y, Rno) - Ele(0, Rno)
                ' ShowStageTargets is set by any storm that reaches this point, whether or not its
                ' target fits inside the pond.
                ShowStageTargets = True

                ' Both labels are set for each qualifying storm, but once any storm exceeds the
                ' pond the 'below' message is kept.
                If StageTarget(Y, Rno) > CurrentTopOfPond(Rno) Or StageTarget(Y, Rno) = -Ele(0, Rno) Then
                    PondTooSmall = True
                    StorageWarning.Content = "Below estimated required storage of " & Format(ZTop, "#,##0") & " (" & UnitVol & ")"
                    StorageWarning.Visibility = Windows.Visibility.Visible
                    StorageWarning2.Content = "Below estimated required storage of " & Format(ZTop, "#,##0") & " (" & UnitVol & ")"
                    StorageWarning2.Visibility = Windows.Visibility.Visible
                Else
                    ' ZTop is the largest ReqStor, so this holds for every storm whose stage fits
                    ' within the pond, unless an earlier storm exceeded it.
                    If ZTop >= ReqStor(Y, Rno) And Not PondTooSmall Then
                        StorageWarning.Content = "Exceeds estimated required storage of " & Format(ZTop, "#,##0") & " (" & UnitVol & ")"
                        StorageWarning.Visibility = Windows.Visibility.Visible
                        StorageWarning2.Content = "Exceeds estimated required storage of " & Format(ZTop, "#,##0") & " (" & UnitVol & ")"
                        StorageWarning2.Visibility = Windows.Visibility.Visible
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Asks for confirmation, then zeroes the per-storm results for the current reservoir and
    ''' redraws the empty table and stage-storage plot.
    ''' </summary>
    Private Sub EstStorClearBut_Click(sender As Object, e As RoutedEventArgs) Handles EstStorClearBut.Click
        Dim ClearResponse As Object
        ClearResponse = MessageBox.Show("Clear Target Qs?", "Clear Inputs", System.Windows.MessageBoxButton.YesNo, MessageBoxImage.Question)
        If ClearResponse = vbNo Then
            Exit Sub
        End If
        Dim i As Integer
        For X = 1 To Idf
            StageTarget(X, Rno) = 0
            ReqStor(X, Rno) = 0
            QTarget(X, Rno) = 0
            ' Only slot 0 of the first index of Qpk, Mel, Vol, Mstor and Hyd is cleared here;
            ' other slots keep their values.
            Qpk(0, X) = 0
            Mel(0, X) = 0
            Vol(0, X) = 0
            Mstor(0, X) = 0
            ' Zeroes the slot 0 hydrograph of this storm over points 0 to Pts.
            For Y = 0 To Pts
                Hyd(Y, 0, X) = 0
            Next
        Next
        ShowStageTargets = False
        For i = 1 To Idf
            ' Grid rows are zero-based while storms start at 1, hence i - 1; only columns 2 and 3
            ' are blanked.
            EstStorGrid(i - 1, 2) = ""
            EstStorGrid(i - 1, 3) = ""
        Next
        EstStorTargetcmb.SelectedIndex = 0
        EstStorTarget(Rno) = 0
        ' The chart is emptied and hidden until new results are plotted.
        EstStorChart.Reset(True)
        EstStorChart.Visibility = Visibility.Hidden
        ' The table and plot are rebuilt after the arrays are zeroed so they show the cleared
        ' values.
        SetupEstStorTable()
        PlotStageStorage()
    End Sub

    Public Sub Plot3DSurface()
    End Sub


    ''' <summary>
    ''' Walks contour rows from Grows down to 1, adding up an inset distance per row pair, and
    ''' interpolates Elev once that running distance reaches Dx.
    ''' </summary>
    Public Function GetContourElev(ByVal Dx As Single) As Single
        Dim DiffDist As Single, DiffAv As Single, DiffElev As Single, Dxdiff As Single
        Dim ResultElev As Single
        Dim Distance As Single
        Distance = 0
        ResultElev = 0
        For X = Grows To 1 Step -1
            ' Pairs where either row has no positive Cnt are skipped without adding distance.
            If Cnt(0, X, Rno) > 0 And Cnt(0, X - 1, Rno) > 0 Then
                ' Treating each Cnt as a square of side sqrt(Cnt), half the side difference is the
                ' inward step per edge; Cnt 10000 and 6400 give (100 - 80) * 0.5 = 10.
                Distance = Distance + ((Cnt(0, X, Rno) ^ 0.5) - (Cnt(0, X - 1, Rno) ^ 0.5)) * 0.5
                If Distance >= Dx Then
                    DiffAv = ((Cnt(0, X, Rno) ^ 0.5) - (Cnt(0, X - 1, Rno) ^ 0.5)) * 0.5
                    DiffElev = Elev(0, X, Rno) - Elev(0, X - 1, Rno)
                    Dxdiff = Distance - Dx
                    DiffDist = DiffElev * Dxdiff / DiffAv
                    ' Dxdiff is how far the running distance overshoots Dx, measured from the
                    ' lower row: step 10, Elev 105 above and 104 below, and Dx = 4 give 104 + 1 *
                    ' 6 / 10 = 104.6.
                    ResultElev = Elev(0, X - 1, Rno) + DiffDist
                    Exit For
                Else
                    ' If Dx is never reached, Elev(0, 0) is returned, but only when the row 1 pair
                    ' passed the positive test; otherwise the result stays 0.
                    If X = 1 Then
                        ResultElev = Elev(0, 0, Rno)
                    End If
                End If
            End If
        Next
        Return ResultElev
    End Function
    ''' <summary>
    ''' Applies the inset-distance interpolation of GetContourElev to the Cta and Ele tables,
    ''' sampling every tenth point from PondPts down.
    ''' </summary>
    Public Function GetCtaElev(ByVal Dx As Single) As Single
        Dim DiffDist As Single, DiffAv As Single, DiffElev As Single, Dxdiff As Single
        Dim elev As Single
        Dim Distance As Single
        Distance = 0
        elev = 0
        For X = PondPts To 10 Step -10
            If Cta(X, Rno) > 0 And Cta(X - 10, Rno) > 0 Then
                Distance = Distance + ((Cta(X, Rno) ^ 0.5) - (Cta(X - 10, Rno) ^ 0.5)) * 0.5
                If Distance >= Dx Then
                    DiffAv = ((Cta(X, Rno) ^ 0.5) - (Cta(X - 10, Rno) ^ 0.5)) * 0.5
                    DiffElev = Ele(X, Rno) - Ele(X - 10, Rno)
                    Dxdiff = Distance - Dx
                    DiffDist = DiffElev * Dxdiff / DiffAv
                    elev = Ele(X - 10, Rno) + DiffDist
                    Exit For
                Else
                    ' The fallback to Ele(0) applies only when the loop lands on X = 10, which
                    ' needs PondPts to be a multiple of 10 and Cta(10) and Cta(0) positive;
                    ' otherwise an unreached Dx returns 0.
                    If X = 10 Then
                        elev = Ele(0, Rno)
                    End If
                End If
            End If
        Next
        Return elev
    End Function
    ''' <summary>
    ''' Each table row integrates flow area at the downstream end, midpoint and upstream end of a
    ''' sloped run.
    ''' </summary>
    Public Sub CalcUGStorage()
        'This procedure estimates the storage in a pipe, culvert, or boxes,
        'given the slope.
        Dim i As Double
        Dim Area1 As Single, Area2 As Single, Area3 As Single
        Dim CrossSectArea As Single, TotCrossSect As Single, WettedArea As Single
        Dim Y7 As Single, Y8 As Single, Y9 As Single
        Dim InvElev As Single, Area As Single, TopElev As Single
        Dim UGAreaPerLength As Single, HorRadius As Single, VerRadius As Single, ArchArea As Single
        Dim EncArea As Single
        ' Without encasement the table spans invert to crown; with encasement it starts at the
        ' encasement bottom and ends at the higher of encasement top and pipe crown.
        If UGEncasement(Rno) = False Then
            InvElev = UGInv(Rno)
            TopElev = InvElev + UGRise(Rno)
        Else
            InvElev = UGEncElev(Rno)
            If InvElev + UGEncHt(Rno) > UGInv(Rno) + UGRise(Rno) Then
                TopElev = InvElev + UGEncHt(Rno)
            Else
                TopElev = UGInv(Rno) + UGRise(Rno)
            End If
        End If

        If UGShape(Rno) = "Arch" Then
            VerRadius = UGRise(Rno)
            HorRadius = UGSpan(Rno) * 0.5
            ' ArchArea is a half ellipse with semi-axes rise and half span, the full arch area;
            ' rise 2 and span 4 give 2 * 2 * PI * 0.5 = 6.28.
            ArchArea = VerRadius * HorRadius * PI * 0.5
        End If

        If UGEncasement(Rno) = True Then
            TotCrossSect = Nb(Rno) * UGEncWidth(Rno)
        Else
            ' Without encasement, plan width counts each span plus half a span between neighbours:
            ' Nb 3 with span 4 gives 12 + 4 = 16.
            TotCrossSect = Nb(Rno) * UGSpan(Rno) + (Nb(Rno) - 1) * UGSpan(Rno) * 0.5
        End If
        If Header(Rno) = False Then
            UGAreaPerLength = UGLength(Rno)
        Else
            'with a header, the area covers the header width at both ends as well
            UGAreaPerLength = UGLength(Rno) + UGEncWidth(Rno) * 2
        End If

        Elev(StorageIndex, 0, Rno) = InvElev
        If UGSlope(Rno) = 0 Then
            ' Only a flat run has plan area at zero depth; a sloped run starts at 0.
            Cnt(StorageIndex, 0, Rno) = UGAreaPerLength * TotCrossSect
        Else
            Cnt(StorageIndex, 0, Rno) = 0
        End If

        TotChStorage(Rno) = 0

        For X = 1 To Grows
            ' Each step adds an equal share of the height plus the drop over the length (slope in
            ' percent), so the top row also fills the upstream end; height 4, length 100, slope 1
            ' and Grows 10 give 0.5 per row.
            Stg(StorageIndex, X, Rno) = Stg(StorageIndex, X - 1, Rno) + ((TopElev - InvElev) + UGLength(Rno) * UGSlope(Rno) * 0.01) / Grows
            Cnt(StorageIndex, X, Rno) = 0
            Elev(StorageIndex, X, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, X, Rno)  'add to the invert elevation
            ' Area1, Area2 and Area3 are water depths above the pipe invert at the downstream end,
            ' midpoint and upstream end, each reduced by the invert rise along the slope and
            ' floored at 0.
            Area1 = InvElev + Stg(StorageIndex, X, Rno) - UGInv(Rno)
            If Area1 < 0 Then Area1 = 0
            Area2 = Area1 - UGLength(Rno) / 2 * (UGSlope(Rno) * 0.01)
            If Area2 < 0 Then Area2 = 0
            Area3 = Area1 - UGLength(Rno) * (UGSlope(Rno) * 0.01)
            If Area3 < 0 Then Area3 = 0
            CrossSectArea = 0 : WettedArea = 0 : Area = 0
            If UGEncasement(Rno) = True Then
                ' Y7, Y8 and Y9 are the same three depths measured from the encasement bottom;
                ' without encasement they are never set and stay 0.
                Y7 = Stg(StorageIndex, X, Rno)
                If Y7 < 0 Then Y7 = 0
                Y8 = Y7 - UGLength(Rno) / 2 * (UGSlope(Rno) * 0.01)
                If Y8 < 0 Then Y8 = 0
                Y9 = Y7 - UGLength(Rno) * (UGSlope(Rno) * 0.01)
                If Y9 < 0 Then Y9 = 0
                ' Y1 is the drop over the plan length; while water has not reached the upstream
                ' end (Y9 = 0), the wetted plan length is the full length scaled by depth over
                ' drop, otherwise the full plan area applies.
                Y1 = UGAreaPerLength * (UGSlope(Rno) * 0.01)
                X1 = UGAreaPerLength
                If Y9 = 0 Then
                    Y2 = Y7
                    X2 = Y2 * X1 / Y1
                    Cnt(StorageIndex, X, Rno) = X2 * TotCrossSect
                Else
                    Cnt(StorageIndex, X, Rno) = UGAreaPerLength * TotCrossSect
                End If
            End If
            Dim tempRise As Single = 0
            If Area1 > 0 Then
                Select Case UGShape(Rno)
                    Case "Circular"
                        ' The central angle steps by 0.001 radians until the segment height
                        ' reaches the depth, then the segment area D^2/8 * (angle - sin angle) is
                        ' used; depth at or above the rise jumps to a full circle. For D = 2 and
                        ' depth 1 the angle reaches PI, giving PI / 2.
                        i = 0.001
                        Do
                            If Area1 >= UGRise(Rno) Then i = PI * 2
                            tempRise = UGRise(Rno) * 0.5 * (1.0 - Cos(i * 0.5))
                            If tempRise >= Area1 Or i = PI * 2 Then
                                CrossSectArea = UGRise(Rno) * UGRise(Rno) * 0.125 * (i - Sin(i))
                                Exit Do
                            End If
                            i = i + 0.001
                        Loop Until i > PI * 2
                    Case "Box"
                        If Area1 < UGRise(Rno) Then
                            CrossSectArea = UGSpan(Rno) * Area1
                        Else
                            CrossSectArea = UGSpan(Rno) * UGRise(Rno)
                        End If
                    Case "Arch"
                        If Area1 < UGRise(Rno) Then
                            CrossSectArea = VerRadius * HorRadius
                            ' Ellipse area below height y above its centre, less the lower
                            ' half-ellipse, leaves the arch area up to y: 0 at y = 0 and ArchArea
                            ' at y = rise.
                            CrossSectArea = CrossSectArea * (PI * 0.5 + Asin(Area1 / VerRadius))
                            CrossSectArea = CrossSectArea + HorRadius * Area1 * (VerRadius ^ 2 - Area1 ^ 2) ^ 0.5 / VerRadius
                            CrossSectArea = CrossSectArea - ArchArea
                        Else
                            CrossSectArea = ArchArea
                        End If
                End Select
                If UGEncasement(Rno) = True And Y7 > 0 Then
                    'this adds any additional encasement area stored at the depth
                    EncArea = Y7 * UGEncWidth(Rno)
                    ' Encasement stores only its void percentage outside the pipe: encasement 6,
                    ' pipe 1.571 and 40 percent voids give 4.429 * 0.4 + 1.571 = 3.34.
                    CrossSectArea = (EncArea - CrossSectArea) * UGVoids(Rno) * 0.01 + CrossSectArea
                    If CrossSectArea < 0 Then CrossSectArea = 0
                End If
            ElseIf Y7 > 0 And UGEncasement(Rno) = True Then
                CrossSectArea = Y7 * UGEncWidth(Rno) * UGVoids(Rno) * 0.01
                'this is the area around or above the pipe, or in the void volume for each given depth (which represents
                'storage within the pipe encasement in rock for example)
            Else
                CrossSectArea = 0
            End If
            tempRise = 0
            ' The midpoint depth Area2 goes through the same shape and encasement rules, giving
            ' WettedArea.
            If Area2 > 0 Then
                Select Case UGShape(Rno)
                    Case "Circular"
                        i = 0.001
                        Do
                            If Area2 >= UGRise(Rno) Then i = PI * 2
                            tempRise = UGRise(Rno) * 0.5 * (1.0 - Cos(i * 0.5))
                            If tempRise >= Area2 Or i = PI * 2 Then
                                WettedArea = UGRise(Rno) * UGRise(Rno) * 0.125 * (i - Sin(i))
                                Exit Do
                            End If
                            i = i + 0.001
                        Loop Until i > PI * 2
                    Case "Box"
                        If Area2 < UGRise(Rno) Then
                            WettedArea = UGSpan(Rno) * Area2
                        Else
                            WettedArea = UGSpan(Rno) * UGRise(Rno)
                        End If
                    Case "Arch"
                        If Area2 < UGRise(Rno) Then
                            WettedArea = VerRadius * HorRadius
                            WettedArea = WettedArea * (PI * 0.5 + Asin(Area2 / VerRadius))
                            WettedArea = WettedArea + HorRadius * Area2 * (VerRadius ^ 2 - Area2 ^ 2) ^ 0.5 / VerRadius
                            WettedArea = WettedArea - ArchArea
                        Else
                            WettedArea = ArchArea
                        End If
                End Select

                If UGEncasement(Rno) = True And Y8 > 0 Then
                    EncArea = Y8 * UGEncWidth(Rno)
                    WettedArea = (EncArea - WettedArea) * UGVoids(Rno) * 0.01 + WettedArea
                    If WettedArea < 0 Then WettedArea = 0
                End If
            ElseIf Y8 > 0 And UGEncasement(Rno) = True Then
                WettedArea = Y8 * UGEncWidth(Rno) * UGVoids(Rno) * 0.01
            Else
                WettedArea = 0
            End If

            tempRise = 0
            ' The upstream depth Area3 goes through the same rules again, giving Area.
            If Area3 > 0 Then
                Select Case UGShape(Rno)
                    Case "Circular"
                        i = 0.001
                        Do
                            If Area3 >= UGRise(Rno) Then i = PI * 2
                            tempRise = UGRise(Rno) * 0.5 * (1.0 - Cos(i * 0.5))
                            If tempRise >= Area3 Or i = PI * 2 Then
                                Area = UGRise(Rno) * UGRise(Rno) * 0.125 * (i - Sin(i))
                                Exit Do
                            End If
                            i = i + 0.001
                        Loop Until i > PI * 2
                    Case "Box"
                        If Area3 < UGRise(Rno) Then
                            Area = UGSpan(Rno) * Area3
                        Else
                            Area = UGSpan(Rno) * UGRise(Rno)
                        End If
                    Case "Arch"
                        If Area3 < UGRise(Rno) Then
                            Area = VerRadius * HorRadius
                            Area = Area * (PI * 0.5 + Asin(Area3 / VerRadius))
                            Area = Area + HorRadius * Area3 * (VerRadius ^ 2 - Area3 ^ 2) ^ 0.5 / VerRadius
                            Area = Area - ArchArea
                        Else
                            Area = ArchArea
                        End If
                End Select

                If UGEncasement(Rno) = True And Y9 > 0 Then
                    EncArea = Y9 * UGEncWidth(Rno)
                    Area = (EncArea - Area) * UGVoids(Rno) * 0.01 + Area
                    If Area < 0 Then Area = 0
                End If
            ElseIf Y9 > 0 And UGEncasement(Rno) = True Then
                Area = Y9 * UGEncWidth(Rno) * UGVoids(Rno) * 0.01
            Else
                Area = 0
            End If
            'The following line comes from the varied flow BasicChannelRoutines.pdf
            Ts(StorageIndex, X, Rno) = UGLength(Rno) * 0.1667 * (CrossSectArea + 4 * WettedArea + Area)

            ' The volume above weights end, middle and end areas by one sixth of the length
            ' (0.1667): areas 1, 2 and 3 over length 60 give about 10 * 12 = 120; it is then
            ' scaled by Nb.
            Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) * Nb(Rno)
            If Header(Rno) = True Then
                'with a header, the end areas at the front and rear are added over the whole cross section
                Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) + CrossSectArea * TotCrossSect
                Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) + Area * TotCrossSect
            End If
            ' Ins holds the storage this row adds; TotChStorage ends as the cumulative volume of
            ' the last row.
            Ins(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) - Ts(StorageIndex, X - 1, Rno)
            TotChStorage(Rno) = Ts(StorageIndex, X, Rno)
        Next
    End Sub

    ''' <summary>
    ''' Dimensions come in inches and are converted with InchesPerFt; the layout values derived here
    ''' are written back to the reservoir arrays before the table is built.
    ''' </summary>
    Public Sub CalcUGStorManuf()
        Dim InvElev As Single, CrossSectArea As Single, TotCrossSect As Single
        Dim y1 As Single, y2 As Single
        Dim Y10 As Single, ts89 As Single
        Dim UGAreaPerLength As Single, i As Double, y6 As Single
        Dim TopElev As Single, VerRadius As Single, HorRadius As Single, ArchArea As Single, TempArea As Single
        'This routine estimates the storage volume of a manufactured UG pipe system, including the
        'void storage in the encasement around the pipes.

        Dim VoidsVolume As Single, TotalVolume As Single, SandVolume As Single
        Dim EndCapVol As Single
        Dim RiseFt As Single, SpanFt As Single
        EndCapVol = 0
        VoidsVolume = 0
        SandVolume = 0

        'Here we assume full "encasement"
        RiseFt = UGRise(Rno) / InchesPerFt
        SpanFt = UGSpan(Rno) / InchesPerFt
        ' These forced settings stay in the shared arrays after the call.
        UGEncasement(Rno) = True
        UGSlope(Rno) = 0
        Header(Rno) = False
        ' Encasement height is stone below plus rise plus stone above; width is span plus spacing
        ' when there is more than one row.
        UGEncHt(Rno) = (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
        If UGRows(Rno) > 1 Then
            UGEncWidth(Rno) = (UGSpan(Rno) + UGSpacing(Rno)) / InchesPerFt
        Else
            UGEncWidth(Rno) = UGSpan(Rno) / InchesPerFt
        End If

        ' The chamber invert sits UGBelow above the encasement bottom, while the table starts at
        ' the encasement bottom.
        UGInv(Rno) = UGEncElev(Rno) + UGBelow(Rno) / InchesPerFt
        InvElev = UGEncElev(Rno)
        If InvElev + UGEncHt(Rno) > UGInv(Rno) + RiseFt Then
            TopElev = InvElev + UGEncHt(Rno)
        Else
            TopElev = UGInv(Rno) + RiseFt
        End If

        ' Plan width adds two side allowances, every span and the spacing between rows: sides 12,
        ' three rows of span 50 and spacing 6 give 24 + 150 + 12 = 186 inches before conversion.
        TotCrossSect = (UGSides(Rno) * 2 + UGRows(Rno) * UGSpan(Rno) + (UGRows(Rno) - 1) * UGSpacing(Rno)) / InchesPerFt
        If UGShape(Rno) = "Arch" Then
            VerRadius = RiseFt
            HorRadius = SpanFt * 0.5
            ArchArea = VerRadius * HorRadius * PI * 0.5
            ' TempArea is the per-length section from UGChStor; the span shrinks by 0.01 (0.001
            ' metric) from SpanFt until the half ellipse fits, so rise 2.5, span 4.2 and TempArea
            ' 7.5 stop near span 3.82.
            TempArea = UGChStor(Rno) / UGLength(Rno)
            If GoMetric Then
                Y10 = -0.001
            Else
                Y10 = -0.01
            End If
            For ts89 = SpanFt To 0.01 Step Y10
                HorRadius = ts89 * 0.5
                ArchArea = VerRadius * HorRadius * PI * 0.5
                If ArchArea <= TempArea Then
                    Exit For
                End If
            Next
            ' ArchArea is then set to TempArea exactly, so the full-rise area matches UGChStor /
            ' UGLength while HorRadius keeps the searched width.
            ArchArea = TempArea
        End If
        'UGChStor() is the storage of the header chambers
        'UGEnds is the storage in the end caps
        UGAreaPerLength = UGLength(Rno) * Nb(Rno) / UGRows(Rno)
        ' Plan length is UGLength times Nb over UGRows, plus UGEnds and EndCapLen at both ends.
        UGAreaPerLength = UGAreaPerLength + 2 * UGEnds(Rno) / InchesPerFt + 2 * EndCapLen / InchesPerFt

        Elev(StorageIndex, 0, Rno) = InvElev
        If UGSlope(Rno) = 0 Then
            Cnt(StorageIndex, 0, Rno) = UGAreaPerLength * TotCrossSect
        Else
            Cnt(StorageIndex, 0, Rno) = 0
        End If

        TotChStorage(Rno) = 0

        For X = 1 To Grows
            VoidsVolume = 0
            SandVolume = 0
            EndCapVol = 0
            ' With slope forced to 0, each step is the table height divided by Grows.
            Stg(StorageIndex, X, Rno) = Stg(StorageIndex, X - 1, Rno) + ((TopElev - InvElev) + UGLength(Rno) * UGSlope(Rno) * 0.01) / Grows
            Cnt(StorageIndex, X, Rno) = 0
            Elev(StorageIndex, X, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, X, Rno)  'add to the invert elevation
            y1 = InvElev + Stg(StorageIndex, X, Rno) - UGInv(Rno)
            If y1 < 0 Then y1 = 0
            CrossSectArea = 0
            ' y1 is depth above the chamber invert and y2 depth above the encasement bottom;
            ' SandVolume is the gross volume of the whole plan area up to y2.
            y2 = Stg(StorageIndex, X, Rno)
            If y2 < 0 Then y2 = 0

            Cnt(StorageIndex, X, Rno) = UGAreaPerLength * TotCrossSect
            SandVolume = y2 * Cnt(StorageIndex, X, Rno)

            y6 = 0
            If y1 > 0 Then
                Select Case UGShape(Rno)
                    Case "Circular"
                        ' Same angle search as CalcUGStorage, using rise and span converted to
                        ' feet.
                        i = 0.001
                        Do
                            If y1 >= RiseFt Then i = PI * 2
                            y6 = RiseFt * 0.5 * (1.0 - Cos(i * 0.5))
                            If y6 >= y1 Or i = PI * 2 Then
                                CrossSectArea = RiseFt * RiseFt * 0.125 * (i - Sin(i))
                                Exit Do
                            End If
                            i = i + 0.001
                        Loop Until i > PI * 2
                    Case "Box"
                        If y1 < RiseFt Then
                            CrossSectArea = SpanFt * y1
                        Else
                            CrossSectArea = SpanFt * RiseFt
                        End If
                    Case "Arch"
                        If y1 < RiseFt Then
                            CrossSectArea = VerRadius * HorRadius
                            CrossSectArea = CrossSectArea * (PI * 0.5 + Asin(y1 / VerRadius))
                            CrossSectArea = CrossSectArea + HorRadius * y1 * (VerRadius ^ 2 - y1 ^ 2) ^ 0.5 / VerRadius
                            CrossSectArea = CrossSectArea - ArchArea
                        Else
                            CrossSectArea = ArchArea
                        End If
                        ' For arches, end cap storage scales with the filled fraction of the arch
                        ' area, times two ends per row.
                        If EndCapStor > 0 Then
                            Dim tempRatio As Single
                            tempRatio = CrossSectArea / ArchArea
                            EndCapVol = EndCapStor * tempRatio * UGRows(Rno) * 2      'both ends 
                        End If

                End Select
                ' Chamber volume is section times length times Nb plus end caps; below the chamber
                ' invert it stays 0, leaving only stone voids.
                VoidsVolume = CrossSectArea * UGLength(Rno) * Nb(Rno) + EndCapVol
            End If
            ' Stone outside the chambers keeps its void percentage and chamber volume is scaled by
            ' Chvoids: gross 1000, chambers 300, voids 40 and Chvoids 1 give 280 + 300 = 580.
            TotalVolume = (SandVolume - VoidsVolume) * UGVoids(Rno) * 0.01  'the encasement storage that is void
            TotalVolume = TotalVolume + VoidsVolume * Chvoids   'the storage within the chambers

            Ts(StorageIndex, X, Rno) = TotalVolume
            ' Ins is the row increment and TotChStorage the cumulative volume of the last row, as
            ' in CalcUGStorage.
            Ins(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) - Ts(StorageIndex, X - 1, Rno)
            TotChStorage(Rno) = Ts(StorageIndex, X, Rno)
        Next
    End Sub


End Class
