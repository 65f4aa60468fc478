' Builds and edits the chain of river reaches in the channel plan. Reaches are imported from a
' comma-separated survey file, edited one at a time through ReachInputGrid, and can be bent into
' curves at their downstream joints. Each reach lives in parallel arrays indexed by reach number:
' an upstream point (XcrdR/YcrdR), a downstream point (XcrdRD/YcrdRD) copied from the upstream
' point of the reach named in DnsRn, a chord length and bearing, and an optional PI. After
' geometry changes, RInc is reset to StaInc over the total channel length so that GetRiverStation
' samples the path about once per station increment. RchNo and SecNo also serve as the current
' selection, and several methods leave them reset when they finish.
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Ink
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits Window

    'Drawing extents, aspect and offsets


    Public Sub ImportReaches(filename As String)

        Dim FileNumberX As Integer
        Dim FeatureCodePos As Integer = -1
        Dim EastingPos As Integer = -1
        Dim NorthingPos As Integer = -1

        Try
            FileNumberX = FreeFile()
            FileOpen(FileNumberX, filename, OpenMode.Input)
            ' The first line is a header. Each column name is matched exactly against
            ' ImportFeatureCode, ImportXCode and ImportYCode, and if a heading appears twice the
            ' later column wins, because the loop keeps overwriting the position.
            Dim S As String = LineInput(FileNumberX)
            Dim StrArray() As String
            StrArray = S.Split(","c)
            For X = 0 To UBound(StrArray)
                If StrArray(X) = ImportFeatureCode Then FeatureCodePos = X
                If StrArray(X) = ImportXCode Then EastingPos = X
                If StrArray(X) = ImportYCode Then NorthingPos = X
            Next X

            ' A missing heading aborts before TotRch or any reach array is touched, so the
            ' existing model is left as it was.
            If FeatureCodePos = -1 Then
                Msg = "No FeatureCode heading found"
                MessageBox.Show(Msg, "Import Error", MessageBoxButton.OK)
                FileClose(FileNumberX)
                Exit Sub
            End If

            If EastingPos = -1 Then
                Msg = "No Easting heading found"
                MessageBox.Show(Msg, "Import Error", MessageBoxButton.OK)
                FileClose(FileNumberX)
                Exit Sub
            End If

            If NorthingPos = -1 Then
                Msg = "No Northing heading found"
                MessageBox.Show(Msg, "Import Error", MessageBoxButton.OK)
                FileClose(FileNumberX)
                Exit Sub
            End If

            Dim I As Integer = 0
            Dim LastX As Integer = 0
            TotRch = 0
            RchNo = 0

            ' In this order the file runs from the downstream end upward. The first CU row becomes
            ' point 0, the downstream end of reach 1, and each later CU row starts a new reach
            ' whose downstream point is the previous row's point. Rows P0, P1, P2 give reach 1
            ' from P0 to P1 and reach 2 from P1 to P2.
            If ImportDir = "Upstream" Then
                While Not EOF(FileNumberX)
                    If I >= MaxRch Then
                        Msg = "Number of reaches cannot exceed  " & Format(MaxRch, "##0")
                        MessageBox.Show(Msg, "Add New Reach", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit While
                    End If
                    S = LineInput(FileNumberX)
                    StrArray = S.Split(","c)
                    ' Only rows whose feature code contains the text CU are channel points. Other
                    ' rows are skipped and do not change any count.
                    If StrArray(FeatureCodePos).Contains("CU") Then

                        If LastX = 0 Then
                            XcrdR(0) = Val(StrArray(EastingPos))
                            YcrdR(0) = Val(StrArray(NorthingPos))
                        Else
                            I = I + 1
                            TotRch = I
                            RchNo = I
                            XcrdR(RchNo) = Val(StrArray(EastingPos))
                            YcrdR(RchNo) = Val(StrArray(NorthingPos))
                            DnsRn(RchNo) = RchNo - 1
                            XcrdRD(RchNo) = XcrdR(DnsRn(RchNo))
                            YcrdRD(RchNo) = YcrdR(DnsRn(RchNo))
                            ' Length and bearing are computed as soon as both end points are set.
                            ' The PT bearing starts equal to the chord bearing, so each imported
                            ' reach begins straight.
                            ComputeReachLength(RchNo)
                            ChRlc(RchNo) = Rlc(RchNo)
                            ComputeBearingAngle(RchNo, RchNo)
                            BearingRPt(RchNo) = BearingR(RchNo)
                            AngRPt(RchNo) = 0
                        End If
                        LastX = LastX + 1
                    End If
                End While
            Else
                ' Otherwise the file runs from upstream to downstream, so CU points are buffered
                ' from index 1 and then reversed. With points P1..P4, P4 becomes the downstream
                ' end of reach 1, and reaches 1 to 3 get upstream points P3, P2 and P1.
                Dim TmpX(0) As Double
                Dim TmpY(0) As Double
                While Not EOF(FileNumberX)
                    If I >= MaxRch Then
                        Msg = "Number of reaches cannot exceed  " & Format(MaxRch, "##0")
                        MessageBox.Show(Msg, "Add New Reach", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit While
                    End If
                    S = LineInput(FileNumberX)
                    StrArray = S.Split(","c)
                    If StrArray(FeatureCodePos).Contains("CU") Then
                        I = I + 1
                        TotRch = I
                        ReDim Preserve TmpX(TotRch)
                        ReDim Preserve TmpY(TotRch)
                        TmpX(TotRch) = Val(StrArray(EastingPos))
                        TmpY(TotRch) = Val(StrArray(NorthingPos))
                    End If
                End While

                ' At this point TotRch still holds the point count. It drops by one on the next
                ' lines because N points make N-1 reaches.
                XcrdRD(1) = TmpX(TotRch)
                YcrdRD(1) = TmpY(TotRch)
                DnsRn(1) = 0
                LastX = TotRch
                TotRch = TotRch - 1
                For X = 1 To TotRch
                    XcrdR(X) = TmpX(LastX - X)
                    YcrdR(X) = TmpY(LastX - X)
                Next X
                ' Reach 1 already has its downstream point; every later reach joins the upstream
                ' point of the reach numbered one below it.
                For RchNo = 2 To TotRch
                    DnsRn(RchNo) = RchNo - 1
                    XcrdRD(RchNo) = XcrdR(DnsRn(RchNo))
                    YcrdRD(RchNo) = YcrdR(DnsRn(RchNo))
                Next RchNo
                For RchNo = 1 To TotRch
                    ComputeReachLength(RchNo)
                    ChRlc(RchNo) = Rlc(RchNo)
                    ComputeBearingAngle(RchNo, RchNo)
                    BearingRPt(RchNo) = BearingR(RchNo)
                    AngRPt(RchNo) = 0
                    ' Unlike the Upstream branch, this branch also clears any PI left over from an
                    ' earlier model.
                    XCrdRPI(RchNo) = 0
                    YCrdRPI(RchNo) = 0
                Next RchNo
            End If

            FileClose(FileNumberX)

            ' Fewer than two CU points leave TotRch at zero or below, which is reported as a
            ' failed import and clears ImportType.
            If TotRch > 0 Then
                RchNo = 0
                ' For example, StaInc 10 over a 500-unit channel gives 0.02, which means 51
                ' sampled fractions.
                RInc = StaInc / ChRlc.Skip(1).Take(TotRch).Sum()     'the sampling step of GetRiverStation, as ButReachOk sets it
                DrawingExtents()
                ' A positive overbank thickness is reset to zero through SliderChWid. Only when it
                ' is already zero is the plan redrawn directly here.
                If OverBThickness > 0 Then
                    OverBThickness = 0
                    SliderChWid.Value = OverBThickness
                Else
                    RefreshPlan()
                End If
                Msg = "Adjust the Drawing's Reach Width, Section Lines and Section No. sizes using Model Drawing Preference Sliders."
                MessageBox.Show(Msg, "Import Was Successfull", MessageBoxButton.OK)
            Else
                Msg = "There was a problem importing."
                MessageBox.Show(Msg, "Import Not Successfull", MessageBoxButton.OK)
                ImportType = ""
            End If
        Catch ex As Exception
            ' Any exception, such as a short row lacking one of the heading columns, zeroes the
            ' reach count so a half-read model is not shown as reaches.
            TotRch = 0
            Msg = "There was a problem importing."
            MessageBox.Show(Msg, "Import Not Successfull", MessageBoxButton.OK)
            ImportType = ""
        Finally
            FileClose(FileNumberX)
        End Try
    End Sub

    Private Sub ButNextReach_Click(sender As Object, e As RoutedEventArgs) Handles ButNextReach.Click
        ' Steps forward through reaches 1 to TotRch and wraps from the last reach back to 1.
        If RchNo < TotRch Then
            RchNo = RchNo + 1
        Else
            RchNo = 1
        End If
        ' ImEditingReach is true only while the grid and plan are refreshed, so both calls see an
        ' edit in progress.
        ImEditingReach = True
        UpdateReachInputGrid()
        RefreshPlan()
        ImEditingReach = False
    End Sub

    Private Sub ButPrevReach_Click(sender As Object, e As RoutedEventArgs) Handles ButPrevReach.Click
        ' Steps backward and wraps from reach 1, or from no selection, to the last reach.
        If RchNo > 1 Then
            RchNo = RchNo - 1
        Else
            RchNo = TotRch
        End If
        ImEditingReach = True
        UpdateReachInputGrid()
        RefreshPlan()
        ImEditingReach = False
    End Sub

    Private Sub ReachInputGrid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles ReachInputGrid.CellEditEnded
        ' Only the first cell edit after ButReachOk records an undo step. StillGridEditing stays
        ' true until ButReachOk clears it, so a run of edits undoes as one.
        If Not StillGridEditing And RchNo > 0 Then
            SetUndoRedo("Edit Reach", True)
            StillGridEditing = True
        End If
        ButReachOk.IsEnabled = True
    End Sub

    Private Sub ReachInputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles ReachInputGrid.SelectionChanged
        Dim R As Integer = ReachInputGrid.Selection.TopRow
        ' Rows 1, 5 and 9 cannot be selected. Moving down onto one jumps to the row below, and
        ' moving up onto one jumps to the row above. With LastRow 0, selecting row 1 lands on row
        ' 2; coming from row 2, it lands on row 0.
        If R = 1 Or R = 5 Or R = 9 Then
            Select Case R
                Case Is > LastRow
                    R = R + 1
                Case Else
                    R = R - 1
            End Select
            ReachInputGrid.Select(R, 0)
        End If
    End Sub

    Private Sub ReachInputGrid_SelectionChanging(sender As Object, e As CellRangeEventArgs) Handles ReachInputGrid.SelectionChanging
        ' Records the row before the change so that SelectionChanged can tell which direction the
        ' selection moved.
        LastRow = ReachInputGrid.Selection.TopRow
    End Sub

    Private Sub ButReachOk_Click(sender As Object, e As RoutedEventArgs) Handles ButReachOk.Click

        StillGridEditing = False
        ' Column 0 is read by row: row 0 is the ID, rows 2 and 3 the downstream point, and rows 6
        ' and 7 the upstream point.
        ReachId(RchNo) = ReachInputGrid(0, 0)
        ' Only reach 1 takes its downstream point from the grid. Every other reach's downstream
        ' point follows from the reach it drains into.
        If RchNo = 1 Then
            XcrdRD(1) = Val(ReachInputGrid(2, 0))
            YcrdRD(1) = Val(ReachInputGrid(3, 0))
        End If
        XcrdR(RchNo) = Val(ReachInputGrid(6, 0))
        YcrdR(RchNo) = Val(ReachInputGrid(7, 0))

        ' Every reach that drains into the edited one has its downstream point moved to the new
        ' upstream point. Only reaches numbered RchNo and above are checked, which covers the
        ' links import creates, where DnsRn is one less.
        For X = TotRch To RchNo Step -1
            If DnsRn(X) = RchNo Then
                XcrdRD(X) = XcrdR(RchNo)
                YcrdRD(X) = YcrdR(RchNo)
            End If
        Next X

        ' With a single reach, extents are recomputed only when its downstream point lies below
        ' the minimums or its upstream point lies above the maximums.
        If TotRch = 1 And RchNo = 1 Then
            If XcrdRD(1) < xMin Or XcrdR(1) > xMax Or YcrdRD(1) < yMin Or YcrdR(1) > yMax Then
                DrawingExtents()
            End If
        End If

        ' The order matters: the PI uses the new chord length and bearing, and the channel lengths
        ' are computed after the PI.
        ComputeReachLength(RchNo)
        ComputeBearingAngle(RchNo, RchNo)

        ComputeReachPI(RchNo)

        ComputeChannelReachLengths()

        ' Finishing an add or an edit ends any drag or pan and clears both the reach and section
        ' selection.
        If ImAddingReach Or ImEditingReach Then
            ImAddingReach = False
            IsDragging = False
            IsPanning = False
            ImEditingReach = False
            Canvas1.Cursor = Cursors.Arrow
            DragSelector = False
            RchNo = 0
            SecNo = 0
        End If

        ' Uses the same RInc rule as ImportReaches, so GetRiverStation samples the changed channel
        ' at the current station spacing.
        If TotRch > 0 Then
            Dim TotalReachDist As Single = 0
            For X = 1 To TotRch
                TotalReachDist = TotalReachDist + ChRlc(X)
            Next X
            RInc = StaInc / TotalReachDist
        End If

        UpdateReachInputGrid()
        ImEditingReach = True
        RefreshPlan()
        ImEditingReach = False

        ButPrevReach.IsEnabled = True
        ButNextReach.IsEnabled = True
        ButAddNewReach.IsEnabled = True

    End Sub

    Private Sub MenuUserDefinedLables_Click(sender As Object, e As RoutedEventArgs) Handles MenuUserDefinedLables.Click
        RefreshPlan()
    End Sub

    Private Sub MenuImportReach_Click(sender As Object, e As RoutedEventArgs) Handles MenuImportReach.Click
        ' ImportType is set before the dialog opens. The model is then marked unsaved with stale
        ' results, whatever the import outcome.
        ImportType = "Reach"
        OpenImportDialog()
        Initialize()
        INeedSaved = True
        ResultsAreCurrent = False
    End Sub

    Private Sub MenuImportSec_Click(sender As Object, e As RoutedEventArgs) Handles MenuImportSec.Click
        ImportType = "Sections"
        OpenImportDialog()
        Initialize()
        INeedSaved = True
        ResultsAreCurrent = False
    End Sub

    ''' <summary>
    ''' Snaps a clicked point to the nearest sampled point on RGeometry, turns it into a river
    ''' station rounded to StaInc, and lays section SecNo across the channel there. It stores the
    ''' centerline point, both ends and the marker point in world coordinates.
    ''' </summary>
    Sub GetRiverStation(rpoint As Point)

        Dim RiverStationFraction As Double
        Dim X As Integer = SecNo
        Dim ClickPoint As Point
        ClickPoint.X = XCanvas(rpoint.X)
        ClickPoint.Y = YCanvas(rpoint.Y)
        Dim PGPt As Point
        Dim PocT As Point
        Dim SecL As Double
        Dim MinDist As Double = 100000000.0
        ' A brute-force search over fractions 0, RInc, 2·RInc and so on up to 1. The nearest
        ' sample wins, a tie keeps the earlier fraction, and precision is one RInc step.
        For L = 0 To 1.0 Step RInc
            RGeometry.GetPointAtFractionLength(L, PGPt, PocT)
            SecL = GetDistBetweenTwoPts(PGPt, ClickPoint)
            If SecL < MinDist Then
                MinDist = SecL
                RiverStationFraction = L
            End If
        Next L
        RGeometry.GetPointAtFractionLength(RiverStationFraction, PGPt, PocT)
        Dim rs As Double
        rs = SecRiverSta(RiverStationFraction)
        ' Rounds to the nearest multiple of StaInc. CInt rounds halves to even, so with StaInc 10
        ' a station of 137 becomes 140 and 125 becomes 120.
        rs = CInt(rs / StaInc) * StaInc

        RiverSta(X) = rs
        XcrdSCL(X) = XWorld(PGPt.X)
        YcrdSCL(X) = YWorld(PGPt.Y)
        ' The section runs perpendicular to the tangent, so its slope is -1/Slope.
        Dim Slope As Single = PocT.Y / PocT.X
        Dim slopeSect As Single

        ' A horizontal tangent has no finite perpendicular slope. The tangent is swapped for (0,1)
        ' with slopeSect set to ±1, and a leftward tangent gets +1 so the top end keeps the same
        ' side relative to the direction of travel.
        If Slope = 0 Then
            If PocT.X = -1 Then
                slopeSect = 1
                PocT.Y = 1
                PocT.X = 0
            Else
                slopeSect = -1
                PocT.Y = 1
                PocT.X = 0
            End If
        Else
            slopeSect = -1 / Slope
        End If

        ' A vertical tangent makes Slope infinite and -1/Slope zero. The tangent is then swapped
        ' for (1,0) and slopeSect takes the opposite sign of Slope.
        If slopeSect = 0 Then
            slopeSect = -Math.Sign(Slope)
            PocT.X = 1
            PocT.Y = 0
        End If

        ' Each end lies along the tangent's perpendicular, SecLen out per side for a unit tangent,
        ' scaled to canvas units separately on each axis. For tangent (0.6,0.8), slopeSect is
        ' -0.75 and the top-end offset is (0.8,-0.6)·SecLen before scaling.
        X2 = PGPt.X - (PocT.X / slopeSect * SecLen * Me.Canvas1.Width / (xMax - xMin))
        Y2 = PGPt.Y + (PocT.Y * slopeSect * SecLen * Me.Canvas1.Height / (yMax - yMin))
        X1 = PGPt.X + (PocT.X / slopeSect * SecLen * Me.Canvas1.Width / (xMax - xMin))
        Y1 = PGPt.Y - (PocT.Y * slopeSect * SecLen * Me.Canvas1.Height / (yMax - yMin))
        ' SecType is fixed to Channel here, so the marker point X3,Y3 lands SecCirRad beyond the
        ' top end.
        SecType = "Channel"

        Select Case SecType
            Case "Channel"
                X3 = PGPt.X - (PocT.X / slopeSect * (SecLen + SecCirRad) * Me.Canvas1.Width / (xMax - xMin))
                Y3 = PGPt.Y + (PocT.Y * slopeSect * (SecLen + SecCirRad) * Me.Canvas1.Height / (yMax - yMin))
            Case "Bridge", "Culvert", "Weir"
                X3 = PGPt.X + (PocT.X / slopeSect * (SecLen + SecCirRad) * Me.Canvas1.Width / (xMax - xMin))
                Y3 = PGPt.Y - (PocT.Y * slopeSect * (SecLen + SecCirRad) * Me.Canvas1.Height / (yMax - yMin))
        End Select

        XcrdST(X) = XWorld(X2)
        YcrdST(X) = YWorld(Y2)
        XcrdSB(X) = XWorld(X1)
        YcrdSB(X) = YWorld(Y1)
        XcrdSC(X) = XWorld(X3)
        YcrdSC(X) = YWorld(Y3)
        ChType(X) = 0
        SectionType(X) = "Channel"

    End Sub

    ''' <summary>
    ''' Places the PI of reach RchNo from the deflection to its downstream reach's PT bearing.
    ''' </summary>
    Private Sub ComputeReachPI(ByVal RchNo As Integer)
        Dim Ang1 As Double
        ' Deflection between this reach's chord and the PT bearing of its downstream reach, in
        ' radians. The difference is folded into 0 to 180 degrees, so bearings of 350 and 10 give
        ' 20 degrees.
        Ang1 = Math.Abs(BearingR(RchNo) - BearingRPt(DnsRn(RchNo))) * Math.PI / 180
        If Ang1 > Math.PI Then Ang1 = 2 * Math.PI - Ang1
        If Ang1 = 0 Or RchNo = 1 Then
            BearingRPt(RchNo) = BearingR(RchNo)
            AngRPt(RchNo) = 0
            XCrdRPI(RchNo) = 0
            YCrdRPI(RchNo) = 0
        Else
            ' Deflection is capped at 45 degrees, so any sharper joint is drawn with a 45-degree
            ' curve.
            If Ang1 > Math.PI / 4 Then
                Ang1 = Math.PI / 4
            End If

            Dim Rad As Double
            ' With Rlc 100 and 30 degrees, Rad = 100/(2·0.5) = 100 and Dis = 100·tan 30° ≈ 57.7.
            ' At the 45-degree cap, both Rad and Dis are about 70.7.
            Rad = Math.Abs(Rlc(RchNo) / (2 * Math.Sin(Ang1)))
            Dim Dis As Double
            Dis = Math.Abs(Rad * Math.Tan(Ang1))
            Dim Bear As Double
            Bear = BearingRPt(DnsRn(RchNo))
            ' The PI sits Dis out from this reach's downstream point along the downstream reach's
            ' PT bearing. The Y term is negated, so a bearing of 90 degrees moves the PI toward
            ' lower Y.
            XCrdRPI(RchNo) = XcrdRD(RchNo) + (Dis * Math.Cos(Bear * Math.PI / 180))
            YCrdRPI(RchNo) = YcrdRD(RchNo) + (Dis * Math.Sin(Bear * Math.PI / 180) * -1)
            ComputePTBearingAngle(RchNo)
        End If
    End Sub

    Public Sub ConvertReachestoCurves()

        ' Runs in increasing reach number. Each PI reads the downstream reach's BearingRPt, which
        ' is already updated when downstream reaches are numbered lower, as import links them. The
        ' loop uses the RchNo field itself, so UpdateReachInputGrid shows each reach in turn.
        For RchNo = 2 To TotRch

            ComputeReachLength(RchNo)
            ComputeBearingAngle(RchNo, RchNo)

            ComputeReachPI(RchNo)

            ComputeChannelReachLengths()
            UpdateReachInputGrid()

        Next
        ' Each section is placed again from its stored station on the reshaped channel, with SecNo
        ' pointing at it during the call.
        If TotSec > 0 Then
            For SecNo = 1 To TotSec
                SetSectionAutomatically(RiverSta(SecNo))
            Next
        End If
        SecNo = 0
        ' Ends with reach 1 selected and no section selected.
        RchNo = 1
        UpdateReachInputGrid()
        RefreshPlan()
    End Sub

    Public Sub ConvertReachesStraight()
        For RchNo = 2 To TotRch
            ' Straightening resets only the PT bearing and the deflection; the PI coordinates keep
            ' their values.
            BearingRPt(RchNo) = BearingR(RchNo)
            AngRPt(RchNo) = 0

            ComputeChannelReachLengths()
            UpdateReachInputGrid()

        Next
        If TotSec > 0 Then
            For SecNo = 1 To TotSec
                SetSectionAutomatically(RiverSta(SecNo))
            Next
        End If
        SecNo = 0
        ' Unlike the curve conversion, this leaves no reach selected and also refreshes the
        ' section grid.
        RchNo = 0
        UpdateSecInputGrid()
        UpdateReachInputGrid()
        RefreshPlan()
    End Sub

    Private Sub ButCurves_Click(sender As Object, e As RoutedEventArgs) Handles ButCurves.Click
        ' The menu items are enabled only when reaches exist, and the context menu is opened by
        ' code on a normal click.
        ButCurves.ContextMenu.IsEnabled = True
        If TotRch = 0 Then
            MenuReachCurves.IsEnabled = False
            MenuReachStraight.IsEnabled = False
        Else
            MenuReachCurves.IsEnabled = True
            MenuReachStraight.IsEnabled = True
        End If
        ButCurves.ContextMenu.IsOpen = True
    End Sub

    Private Sub MenuReachCurves_Click(sender As Object, e As RoutedEventArgs) Handles MenuReachCurves.Click
        ConvertReachestoCurves()
    End Sub

    Private Sub MenuReachStraight_Click(sender As Object, e As RoutedEventArgs) Handles MenuReachStraight.Click
        ConvertReachesStraight()
    End Sub

    ''' <summary>
    ''' Rebuilds section SNo's points about its centerline point XcrdSCL, keeping the line's current
    ''' direction. The top end lies CLSta out, the bottom end MaxSta − CLSta out, and the bank
    ''' points are measured back from the bottom end.
    ''' </summary>
    Private Sub SetSectionLinesActual(SNo As Integer)

        Dim MaxSta As Single = FindMaxSta(SNo)
        Dim CLSt As Single = CLSta(SNo)
        ' Without a centerline station the section is centred, so MaxSta 200 gives 100 on each
        ' side.
        If CLSt = 0 Then CLSt = CSng(MaxSta * 0.5)
        Dim SLTopW As Single = CLSt
        Dim SLBotW As Single = MaxSta - CLSt
        ' With MaxSta 200 and BStaL 60, the left bank point sits 140 from the bottom end, toward
        ' the top.
        Dim SLOB_W As Single = MaxSta - BStaL(SNo)
        Dim SLOB_W2 As Single = MaxSta - BStaR(SNo)
        ' With no station data, the section spans SecLen on each side and both bank points sit on
        ' the bottom end.
        If MaxSta = 0.0 Then
            SLTopW = SecLen
            SLBotW = SecLen
            SLOB_W = 0.0
            SLOB_W2 = 0.0
        End If

        Z = SNo
        Dy = YcrdST(Z) - YcrdSB(Z)
        Dx = XcrdST(Z) - XcrdSB(Z)
        Dim thet As Double
        ' Atan returns only angles between -90 and 90 degrees, so the sign of Dx decides which way
        ' cos and sin point. For Dx < 0 the signs are flipped so each end stays on the side it was
        ' on. A Dx of zero with nonzero Dy gives ±90 degrees and takes Case Else.
        thet = Math.Atan(Dy / Dx)
        Select Case Dx
            Case Is < 0
                XcrdST(Z) = XcrdSCL(Z) - SLTopW * Math.Cos(thet)
                YcrdST(Z) = YcrdSCL(Z) - SLTopW * Math.Sin(thet)
                XcrdSB(Z) = XcrdSCL(Z) + SLBotW * Math.Cos(thet)
                YcrdSB(Z) = YcrdSCL(Z) + SLBotW * Math.Sin(thet)
                ' The marker point goes SecCirRad past the top end for Channel, and past the
                ' bottom end for Bridge, Culvert and Weir. Other types leave it unchanged.
                Select Case SectionType(Z)
                    Case "Channel"
                        XcrdSC(Z) = XcrdSCL(Z) - (SLTopW + SecCirRad) * Math.Cos(thet)
                        YcrdSC(Z) = YcrdSCL(Z) - (SLTopW + SecCirRad) * Math.Sin(thet)
                    Case "Bridge", "Culvert", "Weir"
                        XcrdSC(Z) = XcrdSCL(Z) + (SLBotW + SecCirRad) * Math.Cos(thet)
                        YcrdSC(Z) = YcrdSCL(Z) + (SLBotW + SecCirRad) * Math.Sin(thet)
                End Select
            Case Else
                XcrdST(Z) = XcrdSCL(Z) + SLTopW * Math.Cos(thet)
                YcrdST(Z) = YcrdSCL(Z) + SLTopW * Math.Sin(thet)
                XcrdSB(Z) = XcrdSCL(Z) - SLBotW * Math.Cos(thet)
                YcrdSB(Z) = YcrdSCL(Z) - SLBotW * Math.Sin(thet)
                Select Case SectionType(Z)
                    Case "Channel"
                        XcrdSC(Z) = XcrdSCL(Z) + (SLTopW + SecCirRad) * Math.Cos(thet)
                        YcrdSC(Z) = YcrdSCL(Z) + (SLTopW + SecCirRad) * Math.Sin(thet)
                    Case "Bridge", "Culvert", "Weir"
                        XcrdSC(Z) = XcrdSCL(Z) - (SLBotW + SecCirRad) * Math.Cos(thet)
                        YcrdSC(Z) = YcrdSCL(Z) - (SLBotW + SecCirRad) * Math.Sin(thet)
                End Select
        End Select
        ' Bank points step from the bottom end back toward the top, using the same direction flip
        ' as the end points.
        Select Case Dx
            Case Is < 0
                XcrdSLOB(Z) = XcrdSB(Z) - SLOB_W * Math.Cos(thet)
                YcrdSLOB(Z) = YcrdSB(Z) - SLOB_W * Math.Sin(thet)
                XcrdSROB(Z) = XcrdSB(Z) - SLOB_W2 * Math.Cos(thet)
                YcrdSROB(Z) = YcrdSB(Z) - SLOB_W2 * Math.Sin(thet)
            Case Else
                XcrdSLOB(Z) = XcrdSB(Z) + SLOB_W * Math.Cos(thet)
                YcrdSLOB(Z) = YcrdSB(Z) + SLOB_W * Math.Sin(thet)
                XcrdSROB(Z) = XcrdSB(Z) + SLOB_W2 * Math.Cos(thet)
                YcrdSROB(Z) = YcrdSB(Z) + SLOB_W2 * Math.Sin(thet)
        End Select
    End Sub

End Class
