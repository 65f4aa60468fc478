' Draws the profile of one line, LNo, onto Canvas2 in a single call to DrawLineProfile. It first
' folds inverts, grade values, ground elevations and surface points into world extents, picks
' whole station and elevation steps, and widens xMin2..xMax2 and yMin2..yMax2 by fixed margins
' before any point is placed with XCanvas2/YCanvas2. It then clears the canvas and adds, in paint
' order: grid and axis labels, junction structures, the conduit body, any crossing, ground lines,
' HGL and EGL, short stubs of the downstream, upstream and sibling lines, and a legend row. Most
' coordinates pass through class-level scratch fields (CurrentX, CurrentY, MainMod.EndX/EndY,
' sData, CursorX, ColumnIndex, ConnectingScanIndex) that this routine shares with the helpers it
' calls, so the value those fields hold at each call matters.
Option Explicit On
Imports System.Windows
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Globalization

Partial Public Class CompositeReportWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Builds the whole profile of line LNo from the shared per-line arrays. Station 0 is the
    ''' line's downstream end and ReachLengths(LNo) is its upstream end. DnsLn(LNo) is 0 when no
    ''' line lies downstream, yet several lookups still index with it, and VB's And does not
    ''' short-circuit. Arrays such as InvU, Inltype, PSpan and LType therefore need an index 0.
    ''' </summary>
    Private Sub DrawLineProfile(ByVal LNo As Integer)

        'Draw Profile for this Line

        Dim ConduitCnts As Integer
        ' YTicksBest and BestScx stay 0 in this routine, so the ScaleX table and the computed
        ' StepY below are the values actually used.
        Dim YTicksBest As Single = 0
        Dim BestScx As Integer = 0
        Dim kay As Integer
        ' DoGrid, GridLineVert, ExtendTop, DoConduit and DoMinMaxLabel are set here and never
        ' reassigned. Each one gates a drawing branch below; DoConduit picks filled gray shapes
        ' over LineColor outlines.
        Dim DoGrid As Boolean = True
        Dim GridLineVert As Boolean = True
        Dim ExtendTop As Boolean = True
        Dim DoConduit As Boolean = True
        Dim DoMinMaxLabel As Boolean = True
        ' GroundON is a one-time copy of LineGrndOn. The ground range fold, the stub ground lines
        ' and the legend read this copy.
        Dim GroundON As Boolean = LineGrndOn
        Dim XTicks As Single
        Dim Ticky As Double
        Dim StepY As Single
        Dim iMin1 As Single
        Dim kay1 As Single
        Dim TickNo As Integer
        Dim tWid, tHD1 As Single
        Dim X21, Y21, X22, Y22 As Single
        Dim PathGrndDsgn As Path

        ' ConduitCnts stays 1, so XCord, YCord and the LeaderLab arrays get two entries
        ' (downstream and upstream end), and the stub section near the end is selected.
        ConduitCnts = 1
        YTicks = 0 'Make sure new Y calculated

        ReDim XCord(0 To ConduitCnts)
        ReDim YCord(0 To ConduitCnts)

        XCord(0) = 0
        ' Stations grow upstream: a 120-unit reach gives XCord = {0, 120}, with InvD drawn at 0
        ' and InvU at 120.
        XCord(1) = XCord(0) + ReachLengths(LNo)
        xMax2 = 0
        xMin2 = XCord(0)
        If XCord(1) > xMax2 Then xMax2 = XCord(1)
        ' yMin2 starts at a large sentinel and yMax2 at 0. Each test below folds one more
        ' elevation into the range.
        yMin2 = 100000
        yMax2 = 0
        Dim PRe As Single = 0
        Dim TopElev As Single = 0
        ConnectingScanIndex = LNo
        If InvD(LNo) < yMin2 Then yMin2 = InvD(LNo)
        If InvU(LNo) < yMin2 Then yMin2 = InvU(LNo)
        ' The downstream line's upstream invert joins the range only when a downstream line exists
        ' and its value is nonzero. InvU(0) is still evaluated when DnsLn(LNo) is 0.
        If InvU(DnsLn(LNo)) < yMin2 And DnsLn(LNo) > 0 And InvU(DnsLn(LNo)) <> 0 Then yMin2 = InvU(DnsLn(LNo))
        ' Grade lines, end elevations and downstream ground can only raise the top of the range.
        If HgUp(LNo) > yMax2 Then yMax2 = HgUp(LNo)
        If HgDn(LNo) > yMax2 Then yMax2 = HgDn(LNo)
        If EndElevations(LNo) > yMax2 Then yMax2 = EndElevations(LNo)
        If GroundElevationDown(LNo) > yMax2 Then yMax2 = GroundElevationDown(LNo)
        ' A surface point counts only when both its station and its elevation are positive, so
        ' zero slots are skipped. Surface points can move both ends of the range.
        If SurfaceON And GroundON Then
            For ColumnIndex = 1 To MaxGndPts
                If ProfileElevations(LNo, ColumnIndex) > 0 And ProfileStations(LNo, ColumnIndex) > 0 Then
                    If ProfileElevations(LNo, ColumnIndex) > yMax2 Then yMax2 = ProfileElevations(LNo, ColumnIndex)
                    If ProfileElevations(LNo, ColumnIndex) < yMin2 Then yMin2 = ProfileElevations(LNo, ColumnIndex)
                End If
            Next
        End If
        ' The same fold applies to the existing-surface arrays, and it is also gated by GroundON.
        If SurfaceONEx And GroundON Then
            For ColumnIndex = 1 To MaxGndPts
                If ProfileElevationsEx(LNo, ColumnIndex) > 0 And ProfileStationsEx(LNo, ColumnIndex) > 0 Then
                    If ProfileElevationsEx(LNo, ColumnIndex) > yMax2 Then yMax2 = ProfileElevationsEx(LNo, ColumnIndex)
                    If ProfileElevationsEx(LNo, ColumnIndex) < yMin2 Then yMin2 = ProfileElevationsEx(LNo, ColumnIndex)
                End If
            Next
        End If
        ' A zero PRise means no size is set, so MnPS / InchesPerFt is used as the rise. The same
        ' fallback appears wherever tCD is set below.
        If PRise(LNo) = 0 Then
            PRe = MnPS / InchesPerFt
        Else
            PRe = PRise(LNo)
        End If
        ' For closed conduits, the crown plus MCV at both ends must fit. For example, InvU 101.2,
        ' rise 1.5 and MCV 1 raise yMax2 to at least 103.7. Channels skip this step.
        If LType(LNo) <> jCHANNEL Then
            TopElev = InvD(LNo) + PRe + MCV
            If TopElev > yMax2 Then yMax2 = TopElev
            TopElev = InvU(LNo) + PRe + MCV
            If TopElev > yMax2 Then yMax2 = TopElev
        End If

        ' CrossConflict(LNo) runs before the Crossing conflict fields are read. A conflict counts
        ' only when X, Y and Z are all nonzero, and its top ConflictZ + Ht can then lower yMin2.
        If Crossing.Exist Then
            CrossConflict(LNo)
            If Crossing.ConflictX <> 0 And Crossing.ConflictY <> 0 And Crossing.ConflictZ <> 0 Then
                If Crossing.ConflictZ + Crossing.Ht < yMin2 Then
                    yMin2 = Crossing.ConflictZ + Crossing.Ht
                End If
            End If
        End If

        ' Minimum extents keep a short or low line from giving a tiny grid: at least 5 by 3 in
        ' metric units, otherwise at least 20 by 5.
        Select Case GoMetric
            Case True
                If xMax2 < 5 Then xMax2 = 5
                If yMax2 < 3 Then yMax2 = 3
            Case Else
                If xMax2 < 20 Then xMax2 = 20
                If yMax2 < 5 Then yMax2 = 5
        End Select


        ' If the bottom still lies above the top, the range is unusable, so the bottom falls back
        ' to 0.
        If yMin2 > yMax2 Then yMin2 = 0

        ' Station step chosen from the line length. Case arms are tested in order with inclusive
        ' bounds, so a boundary value takes the first matching arm. For example, 50 gives 5, 120
        ' gives 10 and 4500 gives 400. Anything above 5000 reaches the Is > 4000 arm and gives
        ' 500.
        If BestScx > 0 Then
            ScaleX = BestScx
        Else
            Select Case GoMetric
                Case False
                    Select Case xMax2
                        Case 5 To 50
                            ScaleX = 5
                        Case 50 To 150
                            ScaleX = 10
                        Case 150 To 300
                            ScaleX = 20
                        Case 300 To 400
                            ScaleX = 25
                        Case 400 To 800
                            ScaleX = 50
                        Case 800 To 1500
                            ScaleX = 100
                        Case 1500 To 3000
                            ScaleX = 200
                        Case 3000 To 5000
                            ScaleX = 400
                        Case Is > 4000
                            ScaleX = 500
                        Case Else
                            ScaleX = 10
                    End Select
                Case True

                    ' Metric lengths are at least 5 at this point, so exactly 5 gives 1, 12 gives
                    ' 2, 120 gives 10 and 900 gives 100.
                    Select Case xMax2
                        Case 1 To 5
                            ScaleX = 1
                        Case 5 To 15
                            ScaleX = 2
                        Case 15 To 50
                            ScaleX = 5
                        Case 50 To 200
                            ScaleX = 10
                        Case 200 To 400
                            ScaleX = 25
                        Case 400 To 800
                            ScaleX = 50
                        Case Is > 800
                            ScaleX = 100
                        Case Else
                            ScaleX = 5
                    End Select

            End Select

        End If

        ' Rounds the length up to the next whole step, and adds a full step even when it is
        ' already a multiple. With ScaleX 10, 120 becomes 130 and 130 becomes 140.
        xMax2 = (Fix(xMax2 / ScaleX) + 1) * ScaleX

        ' kay is the number of station intervals in the grid. It is taken before the check below,
        ' so for 130 it is 13 while xMax2 moves on to 140. The grid and labels use kay·ScaleX, and
        ' xMax2 is rebuilt from kay further down.
        kay = Int(xMax2 / ScaleX)
        If kay * ScaleX >= xMax2 Then
            xMax2 = xMax2 + ScaleX
        End If

        ' YTicks was zeroed at the top of the routine, so this block runs on every call and sets
        ' BeginY, EndY, ScaleY and YTicks.
        If YTicks = 0 Then
            YTicks = 6
            If GoMetric Then
                ' Metric bottoms are the truncated minimum. Other bottoms go one unit lower and
                ' then down to a multiple of 5.
                BeginY = Fix(yMin2)
            Else
                BeginY = CInt(yMin2 - 0.25 * (yMax2 - yMin2))
                BeginY = Fix(yMin2)
                ' Example: yMin2 95.3 gives Fix 95, then 94, then Fix(94 / 5)·5 = 90.
                BeginY = BeginY - 1
                ' Find the nearest multiple of 5 or 2
                Dim BestStart As Integer = BeginY
                BestStart = Fix(BeginY / 5) * 5 'smallest per FlowMaster
                ' Fix(BeginY / 5) is 0 whenever |BeginY| < 5, so small bottoms fall back to a
                ' multiple of 2: 3 becomes 2 and 1 becomes 0.
                If BestStart = 0 Then
                    BestStart = Fix(BeginY / 2) * 2 'smallest per FlowMaster
                End If
                BeginY = BestStart

            End If
            ' LNo 0 forces the elevation axis to start at zero.
            If LNo = 0 Then BeginY = 0

            ' Headroom above the top is 75% of the span with ExtendTop, otherwise 25%. BeginY 90
            ' and yMax2 98 give EndY = 98 + 8·0.75 = 104.
            If ExtendTop Then
                EndY = yMax2 + (yMax2 - BeginY) * (0.75)
            Else
                EndY = yMax2 + (yMax2 - BeginY) * (0.25)
            End If

            ' Raw step is the whole-unit sixth of the span: Fix(14 / 6) = 2 in the example.
            ScaleY = Fix((EndY - BeginY) / YTicks)
            ' This condition holds for either value of GoMetric, so both unit systems round the
            ' step the same way.
            If Not GoMetric Or GoMetric Then
                StepY = ScaleY
                ' Find the nearest multiple of 25, 20, 10, 5, or 2
                StepY = Fix(ScaleY / 25) * 25 'smallest per Flow-Master
                If StepY = 0 Then
                    StepY = Fix(ScaleY / 20) * 20 'smallest per Flow-Master

                    If StepY = 0 Then
                        StepY = Fix(ScaleY / 10) * 10 'smallest per Flow-Master
                        If StepY = 0 Then
                            StepY = Fix(ScaleY / 5) * 5
                            If StepY = 0 Then
                                StepY = Fix(ScaleY / 2) * 2
                                If StepY = 0 Then
                                    StepY = Fix(ScaleY)
                                    If StepY = 0 Then StepY = 0.5
                                End If
                            End If
                        End If
                    End If
                End If

                ' Tick count comes from the rounded step, then moves by one: filling or
                ' overshooting EndY drops a tick, and falling short adds one. With span 14 and
                ' step 2, 7 ticks reach 104 exactly and become 6.
                YTicks = (EndY - BeginY) / StepY
                If BeginY + StepY * YTicks < EndY Then
                    YTicks = YTicks + 1
                ElseIf BeginY + StepY * YTicks >= EndY Then
                    YTicks = YTicks - 1
                End If

                ' From here on, ScaleY is the rounded step rather than the raw sixth.
                If YTicksBest > 0 Then
                    ScaleY = YTicksBest
                Else
                    ScaleY = StepY
                End If
                ' Re-centers the bottom on the data. If 1.75 steps above BeginY is still at or
                ' below yMin2, the axis starts one step higher: BeginY 90, step 2 and yMin2 95.3
                ' give 93.5 ≤ 95.3, so BeginY becomes 92 with 5 ticks. If 0.75 of a step already
                ' reaches yMin2, the axis starts one step lower instead.
                If BeginY + 1.75 * ScaleY <= yMin2 Then
                    BeginY = BeginY + ScaleY
                    YTicks = YTicks - 1
                ElseIf BeginY + ScaleY * 0.75 >= yMin2 Then
                    BeginY = BeginY - ScaleY
                    YTicks = YTicks + 1
                End If
            End If
        End If

        ' The top is recomputed to sit exactly on the last tick: 92 + 2·5 = 102 in the example.
        EndY = BeginY + ScaleY * YTicks

        ' BeginX is the first grid station. It moves one step left of station 0 when a downstream
        ' line exists, leaving room for that line's stub.
        BeginX = XCord(0)

        'If draining a junction then extend grid
        If DnsLn(LNo) > 0 Then
            ' The extra interval is also counted in kay, so the grid spans from −ScaleX to the old
            ' right end.
            xMin2 = xMin2 - ScaleX
            BeginX = xMin2
            kay = kay + 1
        End If


        'Used for diversion line profile
        For CursorX = LNo + 1 To LastLineNo
            ' Only the first later-numbered line that drains into LNo is checked. If the right
            ' edge leaves no more than two steps past the upstream end, the grid grows by one
            ' interval. For example, XCord(1) 120, ScaleX 10 and xMax2 140 give 140 ≤ 140, so kay
            ' goes from 13 to 14.
            If DnsLn(CursorX) = LNo Then
                If xMax2 <= XCord(1) + 2 * ScaleX Then
                    kay = kay + 1
                    xMax2 = XCord(1) + 2 * ScaleX
                End If
                Exit For
            End If
        Next

        'Main line is longer or shorter than diversion line.
        If DivExist Then
            For CursorX = 1 To LNo - 1
                If IsDiversion(CursorX) = True And DivMateLine(CursorX) = LNo Then
                    If xMax2 <= XCord(1) + 2 * ScaleX Then
                    End If
                    Exit For
                End If
            Next
        End If

        ' Final world extents add margins around the grid: 30% of the elevation span above the top
        ' tick, and the same below BeginY (the expression reduces to BeginY − 0.3·span). Each side
        ' also gets 17.5% of the station span. BeginY 92 with span 10 gives yMin2 89 and yMax2
        ' 105; BeginX 0 with span 140 gives xMin2 −24.5 and xMax2 164.5. Later sizing treats xMax2
        ' − xMin2 as the world width that fills Canvas2.Width.
        yMax2 = BeginY + 1.3 * (ScaleY * YTicks)
        yMin2 = BeginY - 0.15 * (BeginY + 2 * (ScaleY * YTicks) - BeginY)
        xMin2 = BeginX - 0.175 * (ScaleX * kay)
        xMax2 = BeginX + 1.175 * (ScaleX * kay)

        ' LeaderLabX(0) and LeaderLabX(1) are the leader-label stations for the downstream and
        ' upstream ends. This routine only writes LeaderLabX and leaves LeaderLabY at its ReDim
        ' values.
        ReDim LeaderLabX(0 To ConduitCnts) 'Leader Line X coord of label
        ReDim LeaderLabY(0 To ConduitCnts) 'Leader Line Y coord of label

        ' A throwaway label is measured only to learn the pixel height of the station font.
        Dim lbl1 As Label = New Label
        lbl1.Foreground = System.Windows.Media.Brushes.Black
        lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
        lbl1.FontSize = 10
        Ticky = lbl1.FontSize
        ' Font size is 10 plus ProfFontScale, clamped to 4..36. A scale of −8 gives 4, and 30
        ' gives 36.
        Ticky = Ticky + ProfFontScale
        If Ticky < 4 Then Ticky = 4
        If Ticky > 36 Then Ticky = 36
        lbl1.FontSize = Ticky
        lbl1.Content = "Sta"
        ' Measuring against an unbounded size makes DesiredSize the label's natural size without
        ' placing the label on the canvas. Every label below is sized this way before it is
        ' positioned.
        lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim lblSize1 = lbl1.DesiredSize

        'Grid Proj -------------------------------------------
        Dim lblHgt As Double = lblSize1.Height * (xMax2 - xMin2) / Canvas2.Width
        Dim JcW As Double = lblHgt
        Dim JcL1 As Double
        Dim JcL2 As Double
        ' Leader spacing grows with the number of grade lines shown. Both HGL and EGL give 7 and 4
        ' label heights, one of them gives 5 and 3, and neither gives 3 and 2.
        If ProfHGLOn And LineEGLOn Then
            JcL1 = lblHgt * 7
            JcL2 = lblHgt * 4
        ElseIf LineEGLOn Or ProfHGLOn Then
            JcL1 = lblHgt * 5
            JcL2 = lblHgt * 3

        Else
            JcL1 = lblHgt * 3  'Normal
            JcL2 = lblHgt * 2
        End If
        Dim LabJcW2 As Double = lblHgt * 1.5
        ' With a downstream line, the downstream label sits at station 0. Otherwise it moves right
        ' by JcL2 in a reversed profile, or by 1.5 label heights.
        If DnsLn(LNo) <> 0 Then
            LeaderLabX(0) = XCord(0)
        Else
            If ProfReversed Then
                LeaderLabX(0) = XCord(0) + JcL2
            Else
                LeaderLabX(0) = XCord(0) + LabJcW2
            End If
        End If
        CursorX = ConduitCnts
        LeaderLabX(CursorX) = XCord(CursorX)

        Select Case ProfReversed
            Case False
                ' Keeps the upstream label plus its JcL2 leader inside the grid's right end. If it
                ' would then crowd the downstream label, it is pushed to JcL1 + JcW past that
                ' label.
                If LeaderLabX(CursorX) + JcL2 > BeginX + (ScaleX * kay) Then
                    LeaderLabX(CursorX) = BeginX + (ScaleX * kay) - JcL2
                End If
                If LeaderLabX(CursorX - 1) + JcL1 >= XCord(CursorX) - JcW Then LeaderLabX(CursorX) = LeaderLabX(CursorX - 1) + JcL1 + JcW
            Case True
                If LeaderLabX(CursorX) + JcL2 > BeginX + (ScaleX * kay) Then
                    LeaderLabX(CursorX) = BeginX + (ScaleX * kay) - JcL2
                End If
                ' Reversed profile: iMin1 is max(JcL1 − ScaleX, 0). The downstream label shifts
                ' right by that much when its leader would start more than one step left of
                ' station 0. JcL1 15 and ScaleX 10 shift it by 5.
                iMin1 = JcL1 - ScaleX
                If iMin1 < 0 Then iMin1 = 0
                If LeaderLabX(0) - JcL1 < XCord(0) - ScaleX Then LeaderLabX(0) = LeaderLabX(0) + iMin1
        End Select

        ' Everything on Canvas2 is removed first. Children are then added in paint order, so later
        ' shapes (structures, grade lines, legend) draw over the grid.
        Canvas2.Children.Clear()

        Dim Grid1 As Path
        If DoGrid Then
            Grid1 = New Path()
            sData = ""
            Grid1.Stroke = System.Windows.Media.Brushes.LightGray
            Grid1.StrokeThickness = 1
            Grid1.IsHitTestVisible = False

            ' fy is the number of minor subdivisions per tick: twice ScaleY, halved above 10, set
            ' to 5 at 10 or more, and at least 2. ScaleY 2 gives 4, 4 gives 8, 5 gives 5, 7 gives
            ' 7, 10 gives 5 and 0.5 gives 2.
            Dim fy As Single = CInt(ScaleY * 2)
            If fy > 10 Then fy = fy / 2
            If fy >= 10 Then fy = 5
            If fy < 2 Then fy = 2
            'Horizontal minor grid lines
            CurrentX = XCanvas2(BeginX)
            MainMod.EndX = XCanvas2(BeginX + (kay * ScaleX))
            ' For each tick interval the inner loop steps kay1 by 1/fy, drawing fy lines that end
            ' on the next tick. All minor lines share one path string and one Path.
            For CursorX = 0 To YTicks - 1
                kay1 = CursorX
                For ColumnIndex = 1 To fy
                    kay1 = kay1 + (1 / fy)
                    CurrentY = YCanvas2(BeginY + (kay1 * ScaleY))
                    MainMod.EndY = CurrentY
                    ' Numbers are written with the invariant culture so the path markup uses '.'
                    ' decimals whatever the user's locale. Geometry.Parse reads that form.
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                Next ColumnIndex
            Next CursorX
            Grid1.Data = System.Windows.Media.Geometry.Parse(sData)
            Canvas2.Children.Add(Grid1)
        End If

        'Vertical grid lines
        Dim WidSta As Single = 0
        Dim Path1 As Path
        Path1 = New Path()
        sData = ""
        Path1.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        Path1.StrokeThickness = 1
        Path1.IsHitTestVisible = False

        ' One vertical line per station from the bottom axis to EndY. GridLineVert is True here,
        ' so every station gets a line, not just the two ends.
        For CursorX = 0 To kay
            CurrentX = XCanvas2(BeginX + (CursorX * ScaleX))
            CurrentY = YCanvas2(BeginY)
            MainMod.EndX = CurrentX
            MainMod.EndY = YCanvas2(EndY)
            If GridLineVert Or CursorX = 0 Or CursorX = kay Then
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            End If

            'Station labels
            lbl1 = New Label()

            ' Negative stations get no label. That covers the extra step left of 0 added when a
            ' downstream line exists.
            WidSta = (BeginX + (CursorX * ScaleX))
            If WidSta >= 0 Then
                ' Format "0" rounds the station to a whole number.
                lbl1.Content = Format(WidSta, "0") 'Label1 Written here----------------------------------------
                lbl1.Foreground = System.Windows.Media.Brushes.Black
                lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl1.FontSize = DefaultFontSize
                lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim lSize = lbl1.DesiredSize
                ' Centers the label under its grid line, with its top on the bottom axis.
                Canvas.SetLeft(lbl1, CurrentX - (0.5 * lSize.Width))
                Canvas.SetTop(lbl1, CurrentY)

                Canvas2.Children.Add(lbl1)
            End If

        Next CursorX
        Path1.Data = System.Windows.Media.Geometry.Parse(sData)
        Canvas2.Children.Add(Path1)

        'Display horizontal axis
        lbl1 = New Label()
        lbl1.Content = "Reach (" & UnitFeet & ")"
        lbl1.Foreground = System.Windows.Media.Brushes.Black
        lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
        lbl1.FontSize = 12
        lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim lSizeTitle = lbl1.DesiredSize
        ' The axis title is centered on the grid, one title height below the axis line.
        CurrentX = XCanvas2(BeginX + (kay * ScaleX) * 0.5)
        CurrentY = YCanvas2(BeginY)
        Canvas.SetLeft(lbl1, CurrentX - (0.5 * lSizeTitle.Width))
        Canvas.SetTop(lbl1, CurrentY + (lSizeTitle.Height))
        Canvas2.Children.Add(lbl1)

        Dim LblRot1 As Single
        ' LblRot1 is a sign, not an angle. It flips the direction of the 1% overhang on the tick
        ' lines, paired with the ProfReversed label placement below.
        If ProfReversed Then
            LblRot1 = -1
        Else
            LblRot1 = 1
        End If
        Dim Path2 As Path
        Path2 = New Path()
        sData = ""
        Path2.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        Path2.StrokeThickness = 1
        Path2.IsHitTestVisible = False

        ' Draws YTicks + 1 horizontal tick lines from BeginY to EndY. Each overhangs the grid by
        ' 1% of the canvas width and carries the same elevation label at both ends.
        For TickNo = 0 To YTicks
            CurrentX = XCanvas2(BeginX) - (0.01 * Canvas2.Width * LblRot1)
            MainMod.EndX = XCanvas2(BeginX + (kay * ScaleX)) + (0.01 * Canvas2.Width * LblRot1)
            CurrentY = YCanvas2(BeginY + (TickNo * ScaleY))
            MainMod.EndY = CurrentY

            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

            'Left side label #1
            lbl1 = New Label()
            ' The elevation is truncated to two decimals before formatting, so 92.347 is shown
            ' through 92.34.
            lbl1.Content = Format(Fix((BeginY + (TickNo * ScaleY)) * 100) / 100, UnitFormat)
            lbl1.Foreground = System.Windows.Media.Brushes.Black
            lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl1.FontSize = DefaultFontSize
            lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim lSize = lbl1.DesiredSize

            ' Normal profile: the label is right-aligned with a gap of 0.2 label widths left of
            ' the tick end. Reversed profile: it starts 1% of the canvas width to the right.
            If ProfReversed Then
                Canvas.SetLeft(lbl1, CurrentX + 0.01 * Canvas2.Width)
            Else
                Canvas.SetLeft(lbl1, CurrentX - (1.2 * lSize.Width))
            End If

            Canvas.SetTop(lbl1, CurrentY - (0.5 * lSize.Height))

            Canvas2.Children.Add(lbl1)


            'Right side label #1
            lbl1 = New Label()
            lbl1.Content = Format(Fix((BeginY + (TickNo * ScaleY)) * 100) / 100, UnitFormat)
            lbl1.Foreground = System.Windows.Media.Brushes.Black
            lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl1.FontSize = DefaultFontSize
            lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lSize = lbl1.DesiredSize
            ' The right-hand label mirrors the left-hand one.
            If ProfReversed Then
                Canvas.SetLeft(lbl1, MainMod.EndX - (1.2 * lSize.Width))
            Else
                Canvas.SetLeft(lbl1, MainMod.EndX + 0.01 * Canvas2.Width)
            End If
            Canvas.SetTop(lbl1, CurrentY - (0.5 * lSize.Height))

            Canvas2.Children.Add(lbl1)

        Next TickNo
        Path2.Data = System.Windows.Media.Geometry.Parse(sData)

        Canvas2.Children.Add(Path2)

        'Left side label #2
        lbl1 = New Label()
        ' Elevation titles sit 1.5 label heights above the top tick, one at each side of the grid.
        lbl1.Content = "Elev (" & UnitFeet & ")"
        lbl1.Foreground = System.Windows.Media.Brushes.Black
        lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
        lbl1.FontSize = 12
        lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim lSizeL2 = lbl1.DesiredSize
        CurrentX = XCanvas2(BeginX) - (0.01 * Canvas2.Width * LblRot1)
        CurrentY = YCanvas2(EndY)
        If ProfReversed Then
            Canvas.SetLeft(lbl1, CurrentX + 0.01 * Canvas2.Width)
        Else
            Canvas.SetLeft(lbl1, CurrentX - (1.1 * lSizeL2.Width))
        End If
        Canvas.SetTop(lbl1, CurrentY - (1.5 * lSizeL2.Height))
        Canvas2.Children.Add(lbl1)

        'Right side label #2
        lbl1 = New Label()
        lbl1.Content = "Elev (" & UnitFeet & ")"
        lbl1.Foreground = System.Windows.Media.Brushes.Black
        lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
        lbl1.FontSize = 12
        lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Dim lSizeR2 = lbl1.DesiredSize
        CurrentX = XCanvas2(BeginX + (kay * ScaleX)) + (0.01 * Canvas2.Width * LblRot1)
        CurrentY = YCanvas2(EndY)
        If ProfReversed Then
            Canvas.SetLeft(lbl1, CurrentX - (1.1 * lSizeR2.Width))
        Else
            Canvas.SetLeft(lbl1, CurrentX + 0.01 * Canvas2.Width)
        End If
        Canvas.SetTop(lbl1, CurrentY - (1.5 * lSizeR2.Height))
        Canvas2.Children.Add(lbl1)

        'End of Grid Proj------------------------------------------------------

        'Draw Diameter
        'Structure size
        If GoMetric Then
            ' XTicks is a fixed structure size in world units. It sets the depth of each base
            ' slab, the width of a weir box (2·XTicks) and several weir offsets below.
            XTicks = 0.18
        Else
            XTicks = 0.5
        End If

        Dim tCD As Single = 0
        Dim tHU, tHD As Single
        Dim Wd, Wd2 As Single
        ' Jcw1 and Jcw2 are Integers, so the stub lengths assigned to them later are rounded to
        ' whole world units.
        Dim Jcw1 As Integer = 0
        Dim Jcw2 As Integer = 0

        If PRise(LNo) = 0 Then
            tCD = MnPS / InchesPerFt
        Else
            tCD = PRise(LNo)
        End If
        ' Half-width of the downstream structure. Weirs use XTicks and outlets 0. Others use half
        ' of DStrLen, or three quarters when the downstream line's span is at least DStrLen;
        ' DStrLen 4 and span 4.5 give 3.
        Select Case Inltype(DnsLn(LNo))
            Case iWEIR
                Wd = XTicks
            Case iOUTLET
                Wd = 0
            Case Else
                Wd = DStrLen * 0.5 'Default
                If PSpan(DnsLn(LNo)) >= DStrLen Then Wd = DStrLen * 0.75
        End Select

        'Structures are written in "increasing" order
        '  i.e. {Str 1) followed by (Str 2)
        '1st structure drains to 2nd structure
        If GroundElevationDown(LNo) = 0 Then
            ' Top of the downstream structure. With no downstream ground it is MCV above this
            ' line's downstream crown. Otherwise it is the ground there or, when a downstream line
            ' exists, that line's nonzero upstream EndElevations.
            tHU = MCV + InvD(LNo) + tCD
        Else
            If DnsLn(LNo) = 0 Then
                tHU = GroundElevationDown(LNo)
            Else
                tHU = EndElevations(DnsLn(LNo)) 'Downstream reach
                If tHU = 0 Then
                    tHU = GroundElevationDown(LNo)
                End If
            End If
        End If

        'Downstream junction--------------------------------------------------
        If DnsLn(LNo) <> 0 And Inltype(DnsLn(LNo)) <> iOUTLET Then
            ' The downstream junction is drawn only when a downstream line exists and it is not an
            ' outlet. Path1 is the base slab: a rectangle 2·Wd wide that hangs XTicks below the
            ' lowest invert.
            Path1 = New Path
            sData = ""
            If DoConduit Then
                Path1.Stroke = System.Windows.Media.Brushes.Gray
                If DStrType = "Cir" Then
                    Path1.Fill = ProfMHBrush
                Else
                    Path1.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                End If
                Path1.StrokeThickness = 1
            Else
                Path1.Stroke = LineColor
                Path1.StrokeThickness = 2
                Path1.Fill = LineColor
            End If

            CurrentX = XCanvas2(XCord(0) - Wd)
            MainMod.EndX = XCanvas2(XCord(0) + Wd)
            ' JuncInv is the lowest invert at the junction. It starts from the downstream line's
            ' upstream invert (this line's InvD if that is 0) and drops to the InvD of any line
            ' numbered after the downstream line that drains to the same junction. Weirs skip that
            ' scan.
            Dim JuncInv As Single = InvU(DnsLn(LNo))
            If JuncInv = 0 Then JuncInv = InvD(LNo)
            If Inltype(DnsLn(LNo)) <> iWEIR Then
                For ConnectingScanIndex = DnsLn(LNo) + 1 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = DnsLn(LNo) Then
                        If InvD(ConnectingScanIndex) < JuncInv Then JuncInv = InvD(ConnectingScanIndex)
                    End If
                Next
            End If
            CurrentY = YCanvas2(JuncInv)
            MainMod.EndY = YCanvas2(JuncInv - XTicks)

            ' Closed rectangle traced as M, then V down, H across, V up and H back.
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)

            Path1.Data = System.Windows.Media.Geometry.Parse(sData)
            ' Weir junctions get no slab; the path is built but not added.
            If Inltype(DnsLn(LNo)) <> iWEIR Then Canvas2.Children.Add(Path1)

            'Upstream junction--------------------------------------------------
            Path2 = New Path
            ' Path2 is the structure body, from JuncInv up to tHU. CurrentY still holds the slab's
            ' top from above.
            If DoConduit Then
                Path2.Stroke = System.Windows.Media.Brushes.Gray
                ' In a weir structure the body is light gray even when DStrType is "Cir".
                If DStrType = "Cir" And Inltype(DnsLn(LNo)) <> iWEIR Then
                    Path2.Fill = ProfMHBrush
                Else
                    Path2.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                End If
                Path2.StrokeThickness = 1
            Else
                Path2.Stroke = LineColor
                Path2.StrokeThickness = 2
            End If

            ' A weir body ends at station 0 and is 2·Wd = 2·XTicks wide. Other structures are
            ' centered on station 0.
            If Inltype(DnsLn(LNo)) = iWEIR Then
                CurrentX = XCanvas2(XCord(0) - (2 * Wd))
                MainMod.EndX = XCanvas2(XCord(0) - (0 * Wd))
            Else
                CurrentX = XCanvas2(XCord(0) - Wd)
                MainMod.EndX = XCanvas2(XCord(0) + Wd)
            End If

            sData = ""
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            MainMod.EndY = YCanvas2(tHU)
            sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)

            Path2.Data = System.Windows.Media.Geometry.Parse(sData)
            Canvas2.Children.Add(Path2)

        End If

        ' The label elevation is at least this line's downstream crown, so a low or missing top
        ' does not put the label under the pipe. Index 0 marks the downstream end.
        tHD = tHU
        If tHD < InvD(LNo) + tCD Then tHD = InvD(LNo) + tCD
        DrawProfileJunctLabel(0, tHD, LNo)

        ' Wd2 is the width-to-rise ratio of the pipe-end ellipses. An end with rise 2 is drawn 0.6
        ' wide at 0.3 and 0.2 wide at 0.1.
        Wd2 = 0.3 'Draw default pipe rise

        CursorX = 1
        ' The downstream half-width rule is applied again, now paired with an ellipse ratio. Weirs
        ' get 0 here, unlike the XTicks used for their box above.
        Select Case Inltype(DnsLn(LNo))
            Case iWEIR
                Wd = 0
                Wd2 = 0.1
            Case iOUTLET
                Wd = 0
                Wd2 = 0.1
            Case Else
                Wd = DStrLen * 0.5
                If PSpan(DnsLn(LNo)) >= DStrLen Then Wd = DStrLen * 0.75
                Wd2 = 0.3
        End Select

        ' tWid is the upstream structure's half-width: 0 for outlets, PRise(LNo) for weirs, and
        ' the DStrLen rule with this line's span for other types.
        Select Case Inltype(LNo)
            Case iOUTLET
                tWid = 0
                Wd2 = 0.1
            Case iWEIR
                tWid = PRise(LNo)

                Wd2 = 0.1
            Case Else
                tWid = DStrLen * 0.5
                If PSpan(LNo) >= DStrLen Then tWid = DStrLen * 0.75
                Wd2 = 0.3
        End Select

        Path2 = New Path()
        Path2.Name = "Line" & Format(LNo, "000")
        If PRise(LNo) = 0 Then
            tCD = MnPS / InchesPerFt
            Path2.StrokeDashArray = LineDashArray
        Else
            tCD = PRise(LNo)
        End If

        If PRise(LNo) = 0 Then
            tCD = MnPS / InchesPerFt
        Else
            tCD = PRise(LNo)
        End If

        ' Top of the upstream structure: EndElevations when set, otherwise MCV above the upstream
        ' crown.
        If EndElevations(LNo) = 0 Then
            tHU = MCV + InvU(LNo) + tCD
        Else
            tHU = EndElevations(LNo)
        End If

        'Upstream junction------------------------------------------------------------------
        Select Case Inltype(LNo)
            ' Weir box, 2·XTicks wide and ending at the upstream station. It runs from one stroke
            ' thickness (in pixels) above InvU up to tHU. The tooltip adds the overflow note only
            ' when WeirOvertop is 1.
            Case iWEIR
                'Weir structure
                Dim WeirBox As New Path()
                WeirBox.Name = "Line" & Format(LNo, "000")
                WeirBox.ToolTip = "Line " & Format(LNo, "0") & " - " & GetInletName(Inltype(LNo))
                If WeirOvertop(LNo) = 1 Then
                    WeirBox.ToolTip = WeirBox.ToolTip & " w/ Overflow Weir"
                End If

                sData = ""
                If DoConduit Then
                    WeirBox.Stroke = System.Windows.Media.Brushes.Gray
                    WeirBox.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                    WeirBox.StrokeThickness = 1
                Else
                    WeirBox.Stroke = LineColor
                    WeirBox.StrokeThickness = 2
                End If
                If ConduitCnts > 1 And LineNo = LNo Then
                    WeirBox.Fill = System.Windows.Media.Brushes.DarkRed
                    WeirBox.Opacity = 0.75
                End If
                CurrentX = XCanvas2(XCord(CursorX) - (2 * XTicks))
                CurrentY = YCanvas2(InvU(LNo)) - WeirBox.StrokeThickness
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                MainMod.EndY = YCanvas2(tHU)
                sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                MainMod.EndX = XCanvas2(XCord(CursorX))
                sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                CurrentY = YCanvas2(InvU(LNo)) - WeirBox.StrokeThickness
                sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                MainMod.EndX = CurrentX
                sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                WeirBox.Data = System.Windows.Media.Geometry.Parse(sData)
                Canvas2.Children.Add(WeirBox)

            ' An outlet gets a structure only when some line is a diversion whose DivMateLine is
            ' LNo. Only the first such line is drawn, with a full structure half-width and its own
            ' tooltip.
            Case iOUTLET

                If DivExist Then
                    For LNo2 As Integer = 1 To LastLineNo
                        If IsDiversion(LNo2) = True And DivMateLine(LNo2) = LNo Then
                            tWid = (DStrLen * 0.5)
                            If PSpan(LNo) >= DStrLen Then tWid = (DStrLen * 0.75)
                            Wd2 = 0.3 'Draw default pipe rise

                            Path1 = New Path()

                            Path1.ToolTip = "Main Diversion Line " & Format(LNo2, "0") & " - " & GetInletName(Inltype(LNo2))

                            sData = ""
                            If DoConduit Then
                                Path1.Stroke = System.Windows.Media.Brushes.Gray
                                If DStrType = "Cir" Then
                                    Path1.Fill = ProfMHBrush
                                Else
                                    Path1.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                                End If
                                Path1.StrokeThickness = 1
                            Else
                                Path1.Stroke = LineColor
                                Path1.StrokeThickness = 2
                                Path1.Fill = LineColor
                            End If

                            ' The slab is centered on the upstream station with the tWid just
                            ' reset for the diversion.
                            CurrentX = XCanvas2(XCord(CursorX) - tWid)
                            MainMod.EndX = XCanvas2(XCord(CursorX) + tWid)

                            Dim DivInv As Single = InvU(LNo)
                            ' The slab top is the lower of this line's upstream invert and the
                            ' diversion line's nonzero upstream invert.
                            If (InvU(LNo2) < DivInv And InvU(LNo2) <> 0) Then DivInv = InvU(LNo2)
                            CurrentY = YCanvas2(DivInv)
                            MainMod.EndY = YCanvas2(DivInv - XTicks)

                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                            sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)

                            Path1.Data = System.Windows.Media.Geometry.Parse(sData)
                            Canvas2.Children.Add(Path1)
                            ' The body rises from that invert to tHU over the same width, filled
                            ' or outlined like the junctions.
                            Dim DivPath As New Path()
                            DivPath.ToolTip = "Main Diversion Line " & Format(LNo2, "0") & " - " & GetInletName(Inltype(LNo2))

                            sData = ""
                            If DoConduit Then
                                DivPath.Stroke = System.Windows.Media.Brushes.Gray
                                If DStrType = "Cir" Then
                                    DivPath.Fill = ProfMHBrush
                                Else
                                    DivPath.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                                End If
                                DivPath.StrokeThickness = 1
                            Else
                                DivPath.Stroke = LineColor
                                DivPath.StrokeThickness = 2
                            End If

                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            MainMod.EndY = YCanvas2(tHU)
                            sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            MainMod.EndX = XCanvas2(XCord(CursorX) + tWid)
                            sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                            sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)

                            DivPath.Data = System.Windows.Media.Geometry.Parse(sData)
                            Canvas2.Children.Add(DivPath)
                            Exit For
                        End If
                    Next
                End If

            ' Ordinary upstream structure: a slab (LineUp) below the lowest invert and a body
            ' (LineUp2) up to tHU. Both carry the same name and tooltip as the line.
            Case Else 'Draw structure

                Dim LineUp As New System.Windows.Shapes.Path()
                LineUp.Name = "Line" & Format(LNo, "000")

                LineUp.ToolTip = "Line " & Format(LNo, "0") & " - " & GetInletName(Inltype(LNo))

                sData = ""

                If DoConduit Then
                    LineUp.Stroke = System.Windows.Media.Brushes.Gray
                    If DStrType = "Cir" Then
                        LineUp.Fill = ProfMHBrush
                    Else
                        LineUp.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                    End If

                    LineUp.StrokeThickness = 1
                Else
                    LineUp.Stroke = LineColor
                    LineUp.StrokeThickness = 2
                    LineUp.Fill = LineColor
                End If
                If ConduitCnts > 1 And LineNo = LNo Then

                    LineUp.Fill = System.Windows.Media.Brushes.DarkRed
                End If
                CurrentX = XCanvas2(XCord(CursorX) - tWid)
                MainMod.EndX = XCanvas2(XCord(CursorX) + tWid)

                ' UpInv starts at this line's upstream invert. It drops to any nonzero InvD of a
                ' later-numbered line that drains into LNo.
                Dim UpInv As Single = InvU(LNo)

                For ConnectingScanIndex = LNo + 1 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = LNo Then
                        If InvD(ConnectingScanIndex) < UpInv And InvD(ConnectingScanIndex) <> 0 Then UpInv = InvD(ConnectingScanIndex)
                    End If
                Next ConnectingScanIndex
                CurrentY = YCanvas2(UpInv)
                ' The slab is XTicks deep below UpInv.
                MainMod.EndY = YCanvas2(UpInv - XTicks)

                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)

                LineUp.Data = System.Windows.Media.Geometry.Parse(sData)
                Canvas2.Children.Add(LineUp)

                Dim LineUp2 As New System.Windows.Shapes.Path()
                LineUp2.Name = "Line" & Format(LNo, "000")

                LineUp2.ToolTip = "Line " & Format(LNo, "0") & " - " & GetInletName(Inltype(LNo))

                sData = ""

                ' With DoConduit off, the body is only outlined while the slab above is filled
                ' with LineColor.
                If DoConduit Then
                    LineUp2.Stroke = System.Windows.Media.Brushes.Gray
                    If DStrType = "Cir" Then
                        LineUp2.Fill = ProfMHBrush
                    Else
                        LineUp2.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                    End If

                    LineUp2.StrokeThickness = 1
                Else
                    LineUp2.Stroke = LineColor
                    LineUp2.StrokeThickness = 2
                End If

                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                MainMod.EndY = YCanvas2(tHU)
                sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                MainMod.EndX = XCanvas2(XCord(CursorX) + tWid)
                sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)

                LineUp2.Data = System.Windows.Media.Geometry.Parse(sData)
                Canvas2.Children.Add(LineUp2)
        End Select
        ' With no downstream line the conduit starts at station 0 itself, so the downstream offset
        ' is 0 and end ellipses use the narrow ratio.
        If DnsLn(LNo) = 0 Then
            Wd = 0
            Wd2 = 0.1
        End If
        'Pipe end sections
        If LType(LNo) <> jCHANNEL And DoConduit And LType(LNo) <> jRECTANGULAR And DStrType = "Cir" Then
            Dim myEllipse1 As New Ellipse()

            ' Downstream end, skipped when the downstream line is a channel or an outlet. The
            ' ellipse is tCD high and tCD·Wd2 wide, centered on the face at XCord(0) + Wd. Its
            ' height CurrentY − EndY assumes YCanvas2 gives a smaller canvas Y for a higher
            ' elevation, as all the shape sizing here does.
            If LType(DnsLn(LNo)) <> jCHANNEL And Inltype(DnsLn(LNo)) <> iOUTLET Then 'Downstream
                myEllipse1 = New Ellipse()
                Select Case LType(LNo)
                    Case jCIRCULAR, jCONDUIT
                        myEllipse1.Fill = LineBrush
                    Case jARCH
                        myEllipse1.Fill = LineBrushArchProf
                End Select
                myEllipse1.Stroke = System.Windows.Media.Brushes.Gray
                myEllipse1.StrokeThickness = 1
                CurrentY = YCanvas2(InvD(LNo))
                MainMod.EndY = YCanvas2(InvD(LNo) + tCD)
                CurrentX = XCanvas2(XCord(CursorX - 1) + Wd)
                MainMod.EndX = XCanvas2(XCord(CursorX - 1) + Wd + tCD * Wd2)
                myEllipse1.Height = (CurrentY - MainMod.EndY)
                myEllipse1.Width = Math.Abs(MainMod.EndX - CurrentX)
                Canvas.SetLeft(myEllipse1, CurrentX - (myEllipse1.Width * 0.5))
                Canvas.SetTop(myEllipse1, MainMod.EndY)
                Canvas2.Children.Add(myEllipse1)
            End If
            ' Upstream end, on the face at XCord(1) − tWid; skipped for weirs.
            If Inltype(LNo) <> iWEIR Then
                myEllipse1 = New Ellipse()

                Select Case LType(LNo)
                    Case jCIRCULAR, jCONDUIT
                        myEllipse1.Fill = LineBrush
                    Case jARCH
                        myEllipse1.Fill = LineBrushArchProf
                End Select

                myEllipse1.Stroke = System.Windows.Media.Brushes.Gray
                myEllipse1.StrokeThickness = 1
                CurrentY = YCanvas2(InvU(LNo))
                MainMod.EndY = YCanvas2(InvU(LNo) + tCD)
                CurrentX = XCanvas2(XCord(CursorX) - tWid)
                MainMod.EndX = XCanvas2(XCord(CursorX) - tWid - tCD * Wd2)
                myEllipse1.Height = (CurrentY - MainMod.EndY)
                myEllipse1.Width = Math.Abs(CurrentX - MainMod.EndX)
                Canvas.SetLeft(myEllipse1, CurrentX - (myEllipse1.Width * 0.5))
                Canvas.SetTop(myEllipse1, MainMod.EndY)
                Canvas2.Children.Add(myEllipse1)
            End If
        End If
        ' Conduit body. It is traced as a level band at InvD between the two faces and then tilted
        ' by a render transform, rather than drawn along the slope.
        If LType(LNo) <> jCHANNEL Then
            If DoConduit Then
                Select Case LType(LNo)
                    Case jRECTANGULAR
                        ' Rectangular conduits end up with the light-gray fill set on the next
                        ' line; the WhiteSmoke value is replaced at once.
                        Path2.Fill = System.Windows.Media.Brushes.WhiteSmoke
                        Path2.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                        Path2.StrokeThickness = 1

                    Case jARCH
                        Path2.Fill = LineBrushArchProf
                        Path2.StrokeThickness = 0

                    Case jCIRCULAR, jCONDUIT
                        Path2.Fill = LineBrush
                        Path2.StrokeThickness = 0
                End Select

                Path2.Stroke = System.Windows.Media.Brushes.Gray

            Else
                Path2.Stroke = LineColor
                Path2.StrokeThickness = 2
            End If

            sData = ""
            ' PaRise and PaRun are in canvas pixels, so PaAng is the on-screen slope angle. With
            ' canvas Y growing downward, a pipe that rises upstream gives a negative PaRise and a
            ' negative angle.
            Dim PaRise As Double = YCanvas2(InvU(LNo)) - YCanvas2(InvD(LNo))
            Dim PaRun As Double

            ' Inltype 7 runs the band to the upstream station itself instead of stopping tWid
            ' short of it.
            If Inltype(LNo) = 7 Then
                PaRun = XCanvas2(XCord(CursorX)) - XCanvas2(XCord(CursorX - 1) + Wd)
            Else
                PaRun = XCanvas2(XCord(CursorX) - tWid) - XCanvas2(XCord(CursorX - 1) + Wd)
            End If
            Dim PaAng As Double = Math.Atan(PaRise / PaRun)

            ' SkewLen = L/cos(angle) − L for reach length L: L 100 at 10° gives about 1.54. It is
            ' added at the upstream end of the band before the band is tilted.
            Dim SkewLen As Double = Math.Abs(ReachLengths(LNo) / Math.Cos(PaAng) - ReachLengths(LNo))
            ' A weir with InlEdge 2 gets a slanted upstream edge spanning PRise(LNo) horizontally.
            ' Every other case gets a vertical end.
            If Inltype(LNo) = iWEIR Then
                If InlEdge(LNo) = 2 Then
                    CurrentX = XCanvas2(XCord(CursorX) + SkewLen + PRise(LNo))
                    MainMod.EndX = XCanvas2(XCord(CursorX) + SkewLen)
                Else
                    CurrentX = XCanvas2(XCord(CursorX) + SkewLen)
                    MainMod.EndX = CurrentX
                End If
            Else
                CurrentX = XCanvas2(XCord(CursorX) - tWid + SkewLen)
                MainMod.EndX = CurrentX
            End If
            CurrentY = YCanvas2(InvD(LNo))
            ' For slopes of 0.05 or more in magnitude the band height is tCD·cos(angle): 2·cos 10°
            ' ≈ 1.97. Flatter pipes use the full rise.
            If Math.Abs(SLInv(LNo)) >= 0.05 Then
                MainMod.EndY = YCanvas2(InvD(LNo) + tCD * Math.Cos(PaAng))
            Else
                MainMod.EndY = YCanvas2(InvD(LNo) + tCD)
            End If

            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

            ' The downstream end is station 0 without a downstream line, otherwise the structure
            ' face at Wd.
            If DnsLn(LNo) = 0 Then
                MainMod.EndX = XCanvas2(XCord(CursorX - 1))
            Else
                MainMod.EndX = XCanvas2(XCord(CursorX - 1) + Wd)
            End If

            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

            If DnsLn(LNo) = 0 Then
                MainMod.EndX = XCanvas2(XCord(CursorX - 1))
            Else
                MainMod.EndX = XCanvas2(XCord(CursorX - 1) + Wd)
            End If
            ' MainMod.EndX/EndY now hold the downstream bottom corner, which becomes the rotation
            ' pivot below.
            MainMod.EndY = YCanvas2(InvD(LNo))

            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

            sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

            ' The skew and the rotation use the same angle, converted to degrees. The skew is
            ' centered on the upstream bottom corner, which has the same canvas Y as the
            ' downstream one, and the rotation pivots on the downstream bottom corner. That corner
            ' is therefore the one point neither transform moves.
            Dim TransformGrp As New TransformGroup()
            Dim oSkewX As New SkewTransform
            oSkewX.CenterX = CurrentX
            oSkewX.CenterY = CurrentY
            oSkewX.AngleX = (PaAng * 180) / Math.PI
            oSkewX.AngleY = 0

            TransformGrp.Children.Add(oSkewX)
            Dim oRotation As New RotateTransform()
            oRotation.CenterX = MainMod.EndX
            oRotation.CenterY = MainMod.EndY
            oRotation.Angle = (PaAng * 180) / Math.PI
            TransformGrp.Children.Add(oRotation)

            Path2.RenderTransform = TransformGrp
            Path2.Data = System.Windows.Media.Geometry.Parse(sData)
            Canvas2.Children.Add(Path2)

        Else
            'Channel Parabolic Bottom
            Path2.Opacity = 0.7
            ' A channel is a single 8 px yellow-green polyline along its bottom, not a filled
            ' body. Half the stroke is added to each Y so the stroke's top edge lies on the
            ' invert.
            Path2.Stroke = System.Windows.Media.Brushes.YellowGreen
            Path2.StrokeThickness = 8
            sData = ""

            ' Starts 1 px inside the upstream face at InvU. If a later-numbered line drains into
            ' LNo, the start shifts by half a stroke and moves to that line's downstream invert,
            ' giving a vertical drop into the channel.
            CurrentX = XCanvas2(XCord(CursorX) - tWid) + 1
            CurrentY = YCanvas2(InvU(LNo)) + Path2.StrokeThickness * 0.5

            If CursorX = ConduitCnts And ConduitCnts > 1 Then
                CurrentX = XCanvas2(XCord(CursorX) - tWid)
                CurrentY = YCanvas2(InvU(LNo)) + Path2.StrokeThickness * 0.5
            Else
                For ConnectingScanIndex = LNo + 1 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = LNo Then
                        CurrentX = CurrentX + Path2.StrokeThickness * 0.5 - 1
                        CurrentY = YCanvas2(InvD(ConnectingScanIndex))
                        Exit For
                    End If
                Next ConnectingScanIndex

            End If
            MainMod.EndX = CurrentX
            MainMod.EndY = YCanvas2(InvU(LNo)) + Path2.StrokeThickness * 0.5

            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

            ' Ends at the downstream face, pulled half a stroke left when a downstream line
            ' exists.
            MainMod.EndX = XCanvas2(XCord(CursorX - 1) + Wd)
            If DnsLn(LNo) > 0 Then MainMod.EndX = MainMod.EndX - (Path2.StrokeThickness * 0.5)
            MainMod.EndY = YCanvas2(InvD(LNo)) + Path2.StrokeThickness * 0.5

            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            If DnsLn(LNo) > 0 Then
                ' With a downstream line, the polyline then drops to that line's upstream invert,
                ' or to this line's InvD when that invert is 0.
                If InvU(DnsLn(LNo)) = 0 Then
                    MainMod.EndY = YCanvas2(InvD(LNo))
                Else
                    MainMod.EndY = YCanvas2(InvU(DnsLn(LNo)))
                End If
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            End If

            Path2.Data = System.Windows.Media.Geometry.Parse(sData)
            Canvas2.Children.Add(Path2)
            'Channel Parabolic Bottom
        End If

        ' The crossing is drawn only for LNo > 0 and a conflict with nonzero X and Y and positive
        ' Z. CrossConflict(LNo) runs again before the fields are read.
        If Crossing.Exist And LNo > 0 Then
            CrossConflict(LNo)
            If Crossing.ConflictX <> 0 And Crossing.ConflictY <> 0 And Crossing.ConflictZ > 0 Then

                Dim JuncTip As String = "Crossing"

                If Crossing.Shape = jCIRCULAR Then
                    JuncTip = "Circular " & JuncTip
                    ' The size is shown as Wid or Ht times InchesPerFt, rounded to a whole number
                    ' by Format "0".
                    JuncTip = JuncTip & " @ " & Format(Crossing.Wid * InchesPerFt, "0")
                    JuncTip = JuncTip & " " & UnitIn & " Dia"
                ElseIf Crossing.Shape = jRECTANGULAR Then
                    JuncTip = "Rectangular " & JuncTip
                    JuncTip = JuncTip & " @ " & Format(Crossing.Ht * InchesPerFt, "0") & " x " & Format(Crossing.Wid * InchesPerFt, "0")
                    JuncTip = JuncTip & " " & UnitIn
                End If

                ' Pipe invert and crown at the crossing station, measured from the downstream end
                ' with slope SLInv. InvD 100, distance 40, SLInv 0.01 and rise 2 give invert 100.4
                ' and crown 102.4.
                Dim ConfUppInv As Single = InvD(LNo) + (Crossing.ConflictLineDist * SLInv(LNo))
                Dim ConfLowCrown As Single = ConfUppInv + PRise(LNo)
                Dim ConfClearance As Single = 0
                ' Clearance is computed only when the shapes do not intersect. A crossing above
                ' the crown gives ConflictZ − crown: 104 gives 1.6 in the example. Otherwise it is
                ' the gap from the crossing's top, ConflictZ + Ht, up to the pipe invert.
                If Crossing.DoTheyCrash = False Then
                    If (Crossing.ConflictZ > ConfLowCrown) Then
                        ConfClearance = Crossing.ConflictZ - ConfLowCrown
                    Else
                        ConfClearance = (ConfUppInv) - Crossing.ConflictZ - Crossing.Ht
                    End If
                    JuncTip = JuncTip & vbCr & Format(ConfClearance, UnitFormat) & " " & UnitFeet & " clearance"
                End If

                'Draw Crossing Line
                Select Case Crossing.Shape
                    ' The crossing is drawn in section at its station, from ConflictZ to ConflictZ
                    ' + Ht. Its width converts world units to pixels with Canvas2.Width / (xMax2 −
                    ' xMin2): 2 units on 800 px over 189 units is about 8.5 px.
                    Case jCIRCULAR
                        Dim Conflict1 = New Ellipse()
                        Conflict1.Fill = System.Windows.Media.Brushes.WhiteSmoke
                        Conflict1.Stroke = LineColor
                        Conflict1.StrokeThickness = 2
                        Conflict1.ToolTip = JuncTip

                        CurrentY = YCanvas2(Crossing.ConflictZ)
                        MainMod.EndY = YCanvas2(Crossing.ConflictZ + Crossing.Ht)
                        CurrentX = XCanvas2(XCord(CursorX - 1) + Crossing.ConflictLineDist)
                        Conflict1.Height = (CurrentY - MainMod.EndY)
                        Conflict1.Width = Crossing.Wid * Canvas2.Width / (xMax2 - xMin2)

                        Canvas.SetLeft(Conflict1, CurrentX - (Conflict1.Width * 0.5))
                        Canvas.SetTop(Conflict1, MainMod.EndY)
                        Canvas2.Children.Add(Conflict1)
                    Case jRECTANGULAR
                        'Rectangular Crossing Line
                        Dim Conflict1 = New Rectangle()
                        Conflict1.Fill = System.Windows.Media.Brushes.WhiteSmoke
                        Conflict1.Stroke = LineColor
                        Conflict1.StrokeThickness = 2
                        ' A 4 px corner radius rounds the rectangular crossing.
                        Conflict1.RadiusX = 4
                        Conflict1.RadiusY = Conflict1.RadiusX
                        Conflict1.ToolTip = JuncTip
                        CurrentY = YCanvas2(Crossing.ConflictZ)
                        MainMod.EndY = YCanvas2(Crossing.ConflictZ + Crossing.Ht)
                        CurrentX = XCanvas2(XCord(CursorX - 1) + Crossing.ConflictLineDist)
                        Conflict1.Height = (CurrentY - MainMod.EndY)
                        Conflict1.Width = Crossing.Wid * Canvas2.Width / (xMax2 - xMin2)

                        Canvas.SetLeft(Conflict1, CurrentX - (Conflict1.Width * 0.5))
                        Canvas.SetTop(Conflict1, MainMod.EndY)
                        Canvas2.Children.Add(Conflict1)
                End Select

                ' A dimension line is drawn between the two facing surfaces, inset 5 px from each.
                If Crossing.DoTheyCrash = False Then
                    Dim Conflict2 = New Line()
                    Conflict2.Stroke = System.Windows.Media.Brushes.Black
                    Conflict2.StrokeThickness = 1
                    Conflict2.Opacity = 0.7
                    Conflict2.X1 = CurrentX
                    Conflict2.X2 = CurrentX
                    ' For a crossing above the pipe, the line spans crown to crossing bottom. For
                    ' one below, it spans crossing top to pipe invert.
                    If Crossing.ConflictZ > ConfLowCrown Then
                        Conflict2.Y1 = YCanvas2(ConfLowCrown) - 5
                        Conflict2.Y2 = CurrentY + 5
                    Else
                        Conflict2.Y1 = MainMod.EndY - 5
                        Conflict2.Y2 = YCanvas2(InvD(LNo) + (Crossing.ConflictLineDist * SLInv(LNo))) + 5
                    End If

                    ' The line, its arrows and its label appear only when the clearance is at
                    ' least half a tick step: 1 for a step of 2.
                    If ConfClearance >= ScaleY * 0.5 Then
                        Canvas2.Children.Add(Conflict2)

                        Dim Conflict3 As System.Windows.Shapes.Path = New Path()
                        sData = ""
                        Conflict3.Stroke = System.Windows.Media.Brushes.White
                        Conflict3.Fill = System.Windows.Media.Brushes.Black
                        Conflict3.Opacity = 0.7
                        Conflict3.StrokeThickness = 0.2

                        ' sData was cleared just above, so Conflict3's geometry is whatever the
                        ' two DrawLineArrow calls leave in it, one call for each direction.
                        DrawLineArrow(CurrentX, CurrentX, Conflict2.Y2, Conflict2.Y1)
                        DrawLineArrow(CurrentX, CurrentX, Conflict2.Y1, Conflict2.Y2)

                        Conflict3.Data = System.Windows.Media.Geometry.Parse(sData)
                        Canvas2.Children.Add(Conflict3)

                        'Font sizing
                        Ticky = 12
                        ' Label font is 12 plus ProfFontScale, clamped to 4..36.
                        Ticky = Ticky + ProfFontScale
                        If Ticky < 4 Then Ticky = 4
                        If Ticky > 36 Then Ticky = 36

                        'Crossing Clearance Vertical
                        Dim lbl3 As Label = New Label()
                        lbl3.Content = Format(ConfClearance, UnitFormat) & " " & UnitFeet 'Label1 Written here----------------------------------------

                        lbl3.Foreground = System.Windows.Media.Brushes.Black
                        lbl3.FontFamily = New System.Windows.Media.FontFamily("Arial")
                        lbl3.FontSize = Ticky
                        lbl3.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        Dim lablSize As Size = lbl3.DesiredSize
                        ' Rotated −90° about its top-left corner, the text runs upward from its
                        ' anchor, so its measured width becomes its vertical extent. Adding half
                        ' that width to the line's midpoint centers the label along the line, and
                        ' 5% of its height sets it off to the side.
                        lbl3.RenderTransformOrigin = New System.Windows.Point(0, 0)
                        lbl3.RenderTransform = New System.Windows.Media.RotateTransform(-90)
                        Canvas.SetLeft(lbl3, CurrentX + 0.05 * lablSize.Height)

                        Canvas.SetTop(lbl3, Conflict2.Y1 + (Conflict2.Y2 - Conflict2.Y1) * 0.5 + lablSize.Width * 0.5)
                        Canvas2.Children.Add(lbl3)
                    End If
                End If
            End If
        End If


        'Draw Structures Label if checked
        If DoMinMaxLabel = True Then
            ' The line label is added after the crossing, so it paints over it.
            DrawProfileLineLabel(LNo)
        End If

        ' Upstream junction label (index 1) at the greater of tHU and the upstream crown.
        tHD = tHU
        If tHD < InvU(LNo) + tCD Then tHD = InvU(LNo) + tCD
        DrawProfileJunctLabel(1, tHD, LNo)

        ' tHD is reused as the downstream ground elevation, falling back to MCV above the
        ' downstream crown.
        If GroundElevationDown(LNo) = 0 Then
            tHD = MCV + InvD(LNo) + tCD
        Else
            tHD = GroundElevationDown(LNo)
        End If
        Dim LineGrnd As New Path()
        ' The ground line is dashed when either end elevation is missing, even when a surface
        ' supplies the points.
        If GroundElevationDown(LNo) = 0 Or EndElevations(LNo) = 0 Then LineGrnd.StrokeDashArray = LineDashArray
        sData = ""

        LineGrnd.Stroke = System.Windows.Media.Brushes.DarkGreen
        LineGrnd.StrokeThickness = 4
        LineGrnd.Opacity = 0.7

        ' Existing surface: a dashed TINColorEx polyline starting at XCord(0) with the elevation
        ' in slot 0, then each stored point at its station from XCord(0).
        If SurfaceONEx Then
            Dim LineGrnd4 As New Path() 'Exist Surface TIN

            LineGrnd4.StrokeDashArray = LineDashArray

            Dim Sdata4 As String = ""
            LineGrnd4.Stroke = TINColorEx
            LineGrnd4.StrokeThickness = 2
            LineGrnd4.Opacity = 0.8
            CurrentX = XCanvas2(XCord(CursorX - 1))
            CurrentY = YCanvas2(ProfileElevationsEx(LNo, 0)) + LineGrnd4.StrokeThickness * 0.5
            Sdata4 = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            For ConnectingScanIndex = 1 To MaxGndPts
                ' A slot with both station and elevation 0 ends the list. A slot with only one of
                ' them 0 is still drawn.
                If ProfileStationsEx(LNo, ConnectingScanIndex) = 0 And ProfileElevationsEx(LNo, ConnectingScanIndex) = 0 Then Exit For
                MainMod.EndX = XCanvas2(XCord(CursorX - 1) + ProfileStationsEx(LNo, ConnectingScanIndex))
                MainMod.EndY = YCanvas2(ProfileElevationsEx(LNo, ConnectingScanIndex)) + LineGrnd4.StrokeThickness * 0.5

                Sdata4 = Sdata4 & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

            Next
            LineGrnd4.Data = System.Windows.Media.Geometry.Parse(Sdata4)
            Canvas2.Children.Add(LineGrnd4)
        End If

        ' Without a proposed surface the ground is a straight line from the downstream face at tHD
        ' to the upstream face at tHU. Inltype 7 ends it 2·XTicks short of the upstream station,
        ' the same offset as the weir box.
        If SurfaceON = False Then 'Level Ground
            If DnsLn(LNo) = 0 Then
                CurrentX = XCanvas2(XCord(CursorX - 1))
            Else
                CurrentX = XCanvas2(XCord(CursorX - 1) + Wd)
            End If
            CurrentY = YCanvas2(tHD) + LineGrnd.StrokeThickness * 0.5
            If Inltype(LNo) = 7 Then
                MainMod.EndX = XCanvas2(XCord(CursorX) - (XTicks * 2))
            Else
                MainMod.EndX = XCanvas2(XCord(CursorX) - tWid)
            End If
            MainMod.EndY = YCanvas2(tHU) + LineGrnd.StrokeThickness * 0.5

            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        Else
            ' Proposed surface: the same point walk over ProfileStations and ProfileElevations,
            ' stopping at the first all-zero slot.
            CurrentX = XCanvas2(XCord(CursorX - 1))
            CurrentY = YCanvas2(ProfileElevations(LNo, 0)) + LineGrnd.StrokeThickness * 0.5
            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            For ConnectingScanIndex = 1 To MaxGndPts
                If ProfileStations(LNo, ConnectingScanIndex) = 0 And ProfileElevations(LNo, ConnectingScanIndex) = 0 Then Exit For
                MainMod.EndX = XCanvas2(XCord(CursorX - 1) + ProfileStations(LNo, ConnectingScanIndex))
                MainMod.EndY = YCanvas2(ProfileElevations(LNo, ConnectingScanIndex)) + LineGrnd.StrokeThickness * 0.5

                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            Next

            ' Channels also get a dashed design line tCD above the bottom, from InvD + tCD to InvU
            ' + tCD. The legend's channel design depth entry is drawn under the same conditions.
            If LType(LNo) = jCHANNEL Then
                Dim sDataDesign As String = ""
                PathGrndDsgn = New Path()
                PathGrndDsgn.Stroke = System.Windows.Media.Brushes.DarkGreen
                PathGrndDsgn.StrokeThickness = 1
                PathGrndDsgn.StrokeDashArray = LineDashArray
                If DnsLn(LNo) = 0 Then
                    CurrentX = XCanvas2(XCord(CursorX - 1))
                Else
                    CurrentX = XCanvas2(XCord(CursorX - 1) + Wd)
                End If
                CurrentY = YCanvas2(InvD(LNo) + tCD)
                If Inltype(LNo) = 7 Then
                    MainMod.EndX = XCanvas2(XCord(CursorX) - (XTicks * 2))
                Else
                    MainMod.EndX = XCanvas2(XCord(CursorX) - tWid)
                End If

                MainMod.EndY = YCanvas2(InvU(LNo) + tCD)

                sDataDesign = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sDataDesign = sDataDesign & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                PathGrndDsgn.Data = System.Windows.Media.Geometry.Parse(sDataDesign)
                Canvas2.Children.Add(PathGrndDsgn)
            End If 'End if channel

        End If 'End if surfaceoff

        LineGrnd.Data = System.Windows.Media.Geometry.Parse(sData)

        Canvas2.Children.Add(LineGrnd)

        ' Grade lines need current results and positive flow QCh on this line.
        If ResultsAreCurrent And QCh(LNo) > 0 Then

            If ProfHGLOn Then
                Dim LineHGL As New Path()
                ' WdD and WdU set how far into each structure the grade line runs before its
                ' junction curve. By default they are the full downstream and upstream
                ' half-widths.
                Dim WdD As Single = Wd 'Used to know which end of structure HGL is on
                Dim WdU As Single = tWid

                If LType(LNo) <> jCHANNEL Then
                    If Inltype(LNo) = iOUTLET Then
                        ' Upstream outlet: half the rise. It becomes 0 when DepU equals
                        ' DischargeCoeff after both are truncated to three decimals; 1.2346 and
                        ' 1.2341 both become 1.234.
                        WdU = PRise(LNo) * 0.5
                        If Fix(DepU(LNo) * 1000) / 1000 = Fix(DischargeCoeff(LNo) * 1000) / 1000 Then WdU = 0
                    End If

                    ' When the downstream line is a non-channel outlet, the downstream run is half
                    ' of this line's rise.
                    If Inltype(DnsLn(LNo)) = iOUTLET And LType(DnsLn(LNo)) <> jCHANNEL Then WdD = 0.5 * PRise(LNo)
                End If

                sData = ""
                LineHGL.Stroke = System.Windows.Media.Brushes.DodgerBlue
                ' ConduitCnts is 1 here, which gives a 3 px stroke.
                If ConduitCnts > 1 Then LineHGL.StrokeThickness = 2 Else LineHGL.StrokeThickness = 3

                ' Hydraulic jump case. The line starts inside the downstream structure, half of
                ' AddLen from station 0. It starts at HgJa of the downstream junction, or at HgDn
                ' when there is no downstream line or that line is a channel.
                If Jump(LNo) = True Then
                    Dim AddLen As Single = 0
                    If DnsLn(LNo) > 0 Then
                        AddLen = WdD
                    End If
                    If Inltype(DnsLn(LNo)) = iOUTLET Then
                        ' When the downstream line is an outlet, the start moves to station 0.
                        CurrentX = XCanvas2(XCord(CursorX - 1))
                    Else
                        CurrentX = XCanvas2(XCord(CursorX - 1) + (AddLen * 0.5))
                    End If

                    If DnsLn(LNo) = 0 Then
                        CurrentY = YCanvas2(HgDn(LNo))
                    Else
                        If LType(DnsLn(LNo)) = jCHANNEL Then
                            CurrentY = YCanvas2(HgDn(LNo))
                        Else
                            CurrentY = YCanvas2(HgJa(DnsLn(LNo)))
                        End If
                    End If

                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                    ' A channel draining into a non-channel structure that is not full (DepU <
                    ' PRise) or is a weir gets an S-curve. The curve's horizontal length equals
                    ' DepD(LNo) in station units. In every other case a straight segment is drawn,
                    ' begun as a new subpath.
                    If LType(LNo) = jCHANNEL And DnsLn(LNo) > 0 Then 'Draw Parabolic Channel
                        If LType(DnsLn(LNo)) <> jCHANNEL And (DepU(DnsLn(LNo)) < PRise(DnsLn(LNo)) Or Inltype(DnsLn(LNo)) = iWEIR) Then
                            Y21 = CurrentY

                            X21 = XCanvas2(XCord(CursorX - 1) + DepD(LNo) * 0.5)
                            Y22 = YCanvas2(HgDn(LNo))
                            X22 = X21

                            MainMod.EndX = XCanvas2(XCord(CursorX - 1) + DepD(LNo))
                            MainMod.EndY = YCanvas2(HgDn(LNo))
                            sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        Else
                            MainMod.EndX = XCanvas2(XCord(CursorX - 1) + AddLen)
                            MainMod.EndY = YCanvas2(HgDn(LNo))
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If
                    Else
                        ' Each "C" uses two control points at one X: the first at the start level,
                        ' the second at the end level. The curve therefore leaves and arrives
                        ' level, a smooth step between the two grades.
                        Y21 = CurrentY

                        If Inltype(DnsLn(LNo)) = iOUTLET Then
                            X21 = XCanvas2(XCord(CursorX - 1) + 0.5 * WdD)
                        Else
                            ' The control X sits three quarters of the way across the run, or
                            ' halfway across WdD into an outlet.
                            X21 = XCanvas2(XCord(CursorX - 1) + 0.75 * AddLen)
                        End If
                        Y22 = YCanvas2(HgDn(LNo))
                        X22 = X21

                        MainMod.EndX = XCanvas2(XCord(CursorX - 1) + AddLen)
                        MainMod.EndY = Y22
                        sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    End If

                    'Jump hydraulics
                    MainMod.EndX = XCanvas2(XCord(CursorX - 1) + AddLen + JmpLoc(LNo))
                    ' A straight run reaches the jump at JmpLoc past the structure, at the HgJ2
                    ' level.
                    MainMod.EndY = YCanvas2(HgJ2(LNo))
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                    Dim JmpEnd As Single
                    ' The jump is an S-curve over JmpLen up to HgJ1. Its second control point is
                    ' lowered by half the invert drop over the jump, SLInv·JmpLen/2: 0.02 and 10
                    ' lower it by 0.1.
                    Dim JmpX As Single = XCord(CursorX - 1) + AddLen
                    Y22 = YCanvas2(HgJ1(LNo) - (SLInv(LNo) * JmpLen(LNo) * 0.5))
                    MainMod.EndY = YCanvas2(HgJ1(LNo))
                    X21 = XCanvas2(JmpX + JmpLoc(LNo) + JmpLen(LNo) * 0.5)
                    Y21 = YCanvas2(HgJ2(LNo))
                    X22 = X21
                    JmpEnd = XCanvas2(JmpX + JmpLoc(LNo) + JmpLen(LNo))
                    sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(JmpEnd, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    ' Channels hand the upstream end to UpstreamChnTrans with WdU. Closed conduits
                    ' run straight to HgUp, WdU short of the upstream station.
                    If LType(LNo) = jCHANNEL Then
                        UpstreamChnTrans(WdU, LNo)
                    Else
                        MainMod.EndX = XCanvas2(XCord(CursorX) - WdU)
                        MainMod.EndY = YCanvas2(HgUp(LNo))
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    End If
                Else
                    ' Without a jump: the same start and downstream transition, but no jump
                    ' segments.
                    If DnsLn(LNo) > 0 Then
                        If Inltype(DnsLn(LNo)) = iOUTLET Then
                            CurrentX = XCanvas2(XCord(CursorX - 1))
                        Else
                            CurrentX = XCanvas2(XCord(CursorX - 1) + (0.5 * WdD))
                        End If
                        If LType(DnsLn(LNo)) = jCHANNEL Then
                            CurrentY = YCanvas2(HgDn(LNo))
                        Else
                            CurrentY = YCanvas2(HgJa(DnsLn(LNo)))
                        End If
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                        If LType(LNo) = jCHANNEL Then 'Draw Parabolic Channel
                            If LType(DnsLn(LNo)) <> jCHANNEL And (DepU(DnsLn(LNo)) < PRise(DnsLn(LNo)) Or Inltype(DnsLn(LNo)) = iWEIR) Then
                                Y21 = CurrentY

                                X21 = XCanvas2(XCord(CursorX - 1) + DepD(LNo) * 0.5)
                                Y22 = YCanvas2(HgDn(LNo))
                                X22 = X21

                                MainMod.EndX = XCanvas2(XCord(CursorX - 1) + DepD(LNo))
                                MainMod.EndY = YCanvas2(HgDn(LNo))
                                sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            Else
                                ' Into a full non-weir structure the channel line runs straight to
                                ' the face at HgDn.
                                MainMod.EndX = XCanvas2(XCord(CursorX - 1) + WdD)
                                MainMod.EndY = YCanvas2(HgDn(LNo))
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If
                        Else
                            Y21 = CurrentY

                            If Inltype(DnsLn(LNo)) = iOUTLET Then
                                X21 = XCanvas2(XCord(CursorX - 1) + 0.5 * WdD)
                            Else
                                X21 = XCanvas2(XCord(CursorX - 1) + 0.75 * WdD)
                            End If
                            Y22 = YCanvas2(HgDn(LNo))
                            X22 = X21

                            MainMod.EndX = XCanvas2(XCord(CursorX - 1) + WdD)
                            MainMod.EndY = Y22
                            sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If

                        If LType(LNo) = jCHANNEL Then
                            UpstreamChnTrans(WdU, LNo)
                        Else
                            MainMod.EndX = XCanvas2(XCord(CursorX) - WdU)
                            MainMod.EndY = YCanvas2(HgUp(LNo))
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If
                    Else 'No downstream line

                        ' With no downstream line the HGL starts at station 0 at HgDn, with no
                        ' transition curve.
                        CurrentX = XCanvas2(XCord(CursorX - 1))
                        CurrentY = YCanvas2(HgDn(LNo))
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                        If LType(LNo) = jCHANNEL Then
                            UpstreamChnTrans(WdU, LNo)
                        Else
                            MainMod.EndX = XCanvas2(XCord(CursorX) - WdU)
                            MainMod.EndY = YCanvas2(HgUp(LNo))

                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If
                    End If

                End If

                ' Closed conduits finish with a level-ended curve from HgUp to HgJa of the
                ' upstream structure. It ends at the upstream station for Inltype 7 or outlets,
                ' and half of WdU past it otherwise.
                If LType(LNo) <> jCHANNEL Then
                    Y21 = YCanvas2(HgUp(LNo))

                    X21 = XCanvas2(XCord(CursorX) - 0.5 * WdU)
                    Y22 = YCanvas2(HgJa(LNo))
                    X22 = X21

                    If Inltype(LNo) = 7 Or Inltype(LNo) = iOUTLET Then
                        MainMod.EndX = XCanvas2(XCord(CursorX))
                    Else
                        MainMod.EndX = XCanvas2(XCord(CursorX) + 0.5 * WdU)
                    End If

                    MainMod.EndY = Y22
                    sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                ElseIf LType(LNo) = jCHANNEL Then

                    ' Channels are drawn as filled water. After the upstream end handled by
                    ' UpstreamChnTrans, the path drops to InvU at the last MainMod.EndX, then runs
                    ' back along the bottom to the downstream face; the fill closes the shape.
                    LineHGL.Fill = System.Windows.Media.Brushes.DodgerBlue
                    LineHGL.Opacity = 0.7

                    MainMod.EndY = YCanvas2(InvU(LNo))
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    MainMod.EndX = XCanvas2(XCord(CursorX - 1) + WdD)
                    MainMod.EndY = YCanvas2(InvD(LNo)) - (LineHGL.StrokeThickness * 0.5)
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                End If

                LineHGL.Data = System.Windows.Media.Geometry.Parse(sData)

                Canvas2.Children.Add(LineHGL)

                ' Overtopping band, drawn for an upstream weir when WeirOvertop is 1 and Qby is
                ' positive.
                If Inltype(LNo) = iWEIR And WeirOvertop(LNo) = 1 And Qby(LNo) > 0 Then

                    LineHGL = New Path()
                    LineHGL.ToolTip = "Overtopping Flow"

                    LineHGL.Stroke = System.Windows.Media.Brushes.DodgerBlue
                    LineHGL.Fill = System.Windows.Media.Brushes.DodgerBlue
                    LineHGL.Opacity = 0.7
                    LineHGL.StrokeThickness = 0

                    If Inltype(DnsLn(LNo)) = iOUTLET Then
                        CurrentX = XCanvas2(XCord(CursorX - 1))
                    Else
                        CurrentX = XCanvas2(XCord(CursorX - 1) + (0.5 * WdD))
                    End If

                    ' The lower edge runs from the downstream ground to the crest WeirElev at the
                    ' weir box. The upper edge runs from HgJa back to the downstream ground plus
                    ' GutterDepth, so ground 100 with gutter 0.5 gives a band 0.5 thick at the
                    ' downstream end.
                    CurrentY = YCanvas2(GroundElevationDown(LNo))
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    MainMod.EndX = XCanvas2(XCord(CursorX) - (2 * XTicks))
                    MainMod.EndY = YCanvas2(WeirElev(LNo))
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    MainMod.EndX = XCanvas2(XCord(CursorX))
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                    MainMod.EndY = YCanvas2(HgJa(LNo))
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                    MainMod.EndX = XCanvas2(XCord(CursorX) - (2 * XTicks))
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                    MainMod.EndX = CurrentX
                    MainMod.EndY = YCanvas2(GroundElevationDown(LNo) + GutterDepth(LNo))
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                    LineHGL.Data = System.Windows.Media.Geometry.Parse(sData)

                    Canvas2.Children.Add(LineHGL)
                End If
            End If
            ' The EGL repeats the HGL geometry with energy values: EgD, EgJa, EgU, and HgJ + HvJ
            ' at the jump. It is a 1 px dashed black line with no channel fill, and an upstream
            ' outlet uses a quarter of the rise rather than half.
            If LineEGLOn Then

                Dim WdD1 As Single = Wd
                Dim WdU1 As Single = tWid
                If LType(LNo) <> jCHANNEL Then
                    If Inltype(LNo) = iOUTLET Then
                        WdU1 = PRise(LNo) * 0.25
                        If Fix(DepU(LNo) * 1000) / 1000 = Fix(DischargeCoeff(LNo) * 1000) / 1000 Then WdU1 = 0
                    End If
                    If Inltype(DnsLn(LNo)) = iOUTLET And LType(DnsLn(LNo)) <> jCHANNEL Then WdD1 = 0.5 * PRise(LNo)
                End If

                Dim LineEGL As New Path()
                sData = ""
                LineEGL.Stroke = System.Windows.Media.Brushes.Black
                LineEGL.StrokeThickness = 1
                LineEGL.StrokeDashArray = LineDashArray
                ' Jump case: start and transition as for the HGL, then the jump from HgJ2 + HvJ2
                ' to HgJ1 + HvJ1.
                If Jump(LNo) = True Then

                    Dim AddLen As Single
                    If DnsLn(LNo) > 0 Then
                        AddLen = WdD1
                    Else
                        AddLen = 0
                    End If
                    If Inltype(DnsLn(LNo)) = iOUTLET Then
                        CurrentX = XCanvas2(XCord(CursorX - 1))
                    Else
                        CurrentX = XCanvas2(XCord(CursorX - 1) + (0.5 * AddLen))
                    End If
                    If DnsLn(LNo) = 0 Then
                        CurrentY = YCanvas2(EgD(LNo))
                    Else
                        If LType(DnsLn(LNo)) = jCHANNEL Then
                            CurrentY = YCanvas2(EgD(LNo))
                        Else
                            CurrentY = YCanvas2(EgJa(DnsLn(LNo)))
                        End If
                    End If
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    Y21 = CurrentY
                    If Inltype(DnsLn(LNo)) = iOUTLET Then
                        X21 = XCanvas2(XCord(CursorX - 1) + (0.5 * WdD1))
                    Else
                        X21 = XCanvas2(XCord(CursorX - 1) + (0.75 * AddLen))
                    End If
                    Y22 = YCanvas2(EgD(LNo))
                    X22 = X21
                    MainMod.EndX = XCanvas2(XCord(CursorX - 1) + AddLen)
                    MainMod.EndY = Y22
                    sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    MainMod.EndX = XCanvas2(XCord(CursorX - 1) + AddLen + JmpLoc(LNo))
                    MainMod.EndY = YCanvas2(HgJ2(LNo) + HvJ2(LNo))
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                    Dim JmpEnd As Single
                    Dim JmpX As Single = XCord(CursorX - 1) + AddLen
                    Y22 = YCanvas2(HgJ1(LNo) + HvJ1(LNo) - (SLInv(LNo) * JmpLen(LNo) * 0.5))
                    MainMod.EndY = YCanvas2(HgJ1(LNo) + HvJ1(LNo))

                    X21 = XCanvas2(JmpX + JmpLoc(LNo) + JmpLen(LNo) * 0.5)
                    Y21 = YCanvas2(HgJ2(LNo) + HvJ2(LNo))
                    X22 = X21
                    JmpEnd = XCanvas2(JmpX + JmpLoc(LNo) + JmpLen(LNo))
                    sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(JmpEnd, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    If LType(LNo) = jCHANNEL Then
                        UpstreamChnTransEGL(WdU1, LNo)
                    Else
                        ' Closed conduits run straight to EgU, WdU1 short of the upstream station.
                        MainMod.EndX = XCanvas2(XCord(CursorX) - WdU1)
                        MainMod.EndY = YCanvas2(EgU(LNo))

                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    End If
                Else
                    If DnsLn(LNo) > 0 Then
                        If Inltype(DnsLn(LNo)) = iOUTLET Then
                            CurrentX = XCanvas2(XCord(CursorX - 1))
                        Else
                            CurrentX = XCanvas2(XCord(CursorX - 1) + (0.5 * WdD1))
                        End If
                        If LType(DnsLn(LNo)) = jCHANNEL Then
                            CurrentY = YCanvas2(EgD(LNo))
                        Else
                            CurrentY = YCanvas2(EgJa(DnsLn(LNo)))
                        End If
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        Y21 = CurrentY
                        If Inltype(DnsLn(LNo)) = iOUTLET Then
                            X21 = XCanvas2(XCord(CursorX - 1) + (0.5 * WdD1))
                        Else
                            X21 = XCanvas2(XCord(CursorX - 1) + (0.75 * WdD1))
                        End If
                        Y22 = YCanvas2(EgD(LNo))
                        X22 = X21
                        MainMod.EndX = XCanvas2(XCord(CursorX - 1) + (WdD1))
                        MainMod.EndY = Y22
                        sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                        If LType(LNo) = jCHANNEL Then
                            UpstreamChnTransEGL(WdU1, LNo)
                        Else
                            MainMod.EndX = XCanvas2(XCord(CursorX) - WdU1)
                            MainMod.EndY = YCanvas2(EgU(LNo))
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If
                    Else
                        ' With no downstream line the EGL starts at station 0 at EgD.
                        CurrentX = XCanvas2(XCord(CursorX - 1))
                        CurrentY = YCanvas2(EgD(LNo))
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        If LType(LNo) = jCHANNEL Then
                            UpstreamChnTransEGL(WdU1, LNo)
                        Else
                            MainMod.EndX = XCanvas2(XCord(CursorX) - WdU1)
                            MainMod.EndY = YCanvas2(EgU(LNo))
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If
                    End If
                End If
                ' Closing curve into EgJa of the upstream structure, ending at the upstream
                ' station for weirs and outlets.
                If LType(LNo) <> jCHANNEL Then
                    Y21 = YCanvas2(EgU(LNo))

                    X21 = XCanvas2(XCord(CursorX) - 0.5 * WdU1)
                    Y22 = YCanvas2(EgJa(LNo))
                    X22 = X21

                    If Inltype(LNo) = iWEIR Or Inltype(LNo) = iOUTLET Then
                        MainMod.EndX = XCanvas2(XCord(CursorX))
                    Else
                        MainMod.EndX = XCanvas2(XCord(CursorX) + 0.5 * WdU1)
                    End If

                    MainMod.EndY = Y22
                    sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                End If

                LineEGL.Data = System.Windows.Media.Geometry.Parse(sData)

                Canvas2.Children.Add(LineEGL)
            End If
        End If

        ' Stub section. Short pieces of the downstream line, of each later-numbered upstream line
        ' and of each sibling draining to the same junction are drawn around this line.
        ' ConduitCnts is set to 1 at the top and not changed, so this section runs on every call.
        If ConduitCnts = 1 Then
            'This section is where Upstream and downstream pipe is drawn

            Dim PLen As Single
            Dim ConduitNo2 As Integer

            'Downstream Line----------------------------------------------------------
            If DnsLn(LNo) <> 0 Then
                ' If either downstream invert is 0, both become this line's InvD, giving a level
                ' stub.
                Dim EndInv As Single = InvU(DnsLn(LNo))
                Dim BegInv As Single = InvD(DnsLn(LNo))
                If EndInv = 0 Or BegInv = 0 Then
                    EndInv = InvD(LNo)
                    BegInv = EndInv
                End If

                Dim Line3 = New Path()

                Line3.ToolTip = "Line " & DnsLn(LNo).ToString & " - " & LId(DnsLn(LNo))

                ' Rise of the downstream line. When it is missing and DoConduit is off, the stub
                ' is dashed.
                If PRise(DnsLn(LNo)) = 0 Then
                    tCD = MnPS / InchesPerFt
                    If DoConduit = False Then Line3.StrokeDashArray = LineDashArray
                Else
                    tCD = PRise(DnsLn(LNo))
                End If

                Select Case Inltype(DnsLn(LNo))
                    Case iWEIR
                        Wd = 0
                    Case iOUTLET
                        Wd = 0
                    Case Else
                        Wd = DStrLen * 0.5
                        If PSpan(DnsLn(LNo)) >= DStrLen Then Wd = DStrLen * 0.75
                End Select

                ' ConnectingScanIndex is reused as the downstream line's index for the stub
                ' length.
                ConnectingScanIndex = DnsLn(LNo)

                ' Stub length is the downstream reach projected by this line's angle, capped so it
                ' ends one grid step left of the structure's centre. ScaleX 10 and Wd 2.25 allow
                ' 7.75, stored in the Integer Jcw1 as 8; a reach of 5 at 0° gives 5.
                If (ReachLengths(ConnectingScanIndex) * Math.Cos(Math.Abs(Ang(LNo)) * Math.PI / 180)) > (ScaleX - Wd) Then
                    Jcw1 = ScaleX - Wd
                Else
                    Jcw1 = (ReachLengths(ConnectingScanIndex) * Math.Cos(Math.Abs(Ang(LNo)) * Math.PI / 180))
                End If

                ' A negative length or an angle steeper than 45° leaves Jcw1 at 0. The downstream
                ' line is then shown only as an angled section at the junction.
                If Jcw1 < 0 Or Math.Abs(Ang(LNo)) > 45 Then Jcw1 = 0 'Don't Draw
                ' tHU and tHD1 are the downstream line's ground at its upstream and downstream
                ' ends, each falling back to MCV above its crown.
                If EndElevations(DnsLn(LNo)) = 0 Then
                    tHU = MCV + EndInv + tCD
                Else
                    tHU = EndElevations(DnsLn(LNo))  'Downstream reach
                End If
                If GroundElevationDown(DnsLn(LNo)) = 0 Then
                    tHD1 = MCV + BegInv + tCD
                Else
                    tHD1 = GroundElevationDown(DnsLn(LNo))
                End If

                If Jcw1 > 0 Then

                    sData = ""
                    ColumnIndex = DnsLn(LNo)
                    ' Non-channel stub: a filled polygon from the face at crown height out Jcw1 to
                    ' the left, dropping Jcw1·SLInv on the way (8 × 0.02 = 0.16), then down to the
                    ' invert and back to the face.
                    If LType(ColumnIndex) <> jCHANNEL Then
                        If DoConduit Then
                            If LType(ColumnIndex) = jRECTANGULAR Then
                                Line3.Stroke = System.Windows.Media.Brushes.Gray
                                Line3.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                                Line3.StrokeThickness = 1
                            Else
                                Select Case LType(ColumnIndex)
                                    Case jCIRCULAR, jCONDUIT
                                        Line3.Fill = LineBrush

                                    Case jARCH
                                        Line3.Fill = LineBrushArchProf

                                End Select

                                Line3.Stroke = System.Windows.Media.Brushes.Gray
                                Line3.StrokeThickness = 1

                            End If

                        Else
                            Line3.Stroke = LineColor
                            Line3.StrokeThickness = 2
                        End If
                        ' The downstream line's end ellipse sits on the junction face. For an
                        ' outlet it is squeezed to end at station 0.
                        If DoConduit And LType(ColumnIndex) <> jRECTANGULAR And DStrType = "Cir" And LType(LNo) <> jCHANNEL Then

                            Dim myEllipse1 = New Ellipse()
                            Select Case LType(ColumnIndex)
                                Case jCIRCULAR, jCONDUIT
                                    myEllipse1.Fill = LineBrush
                                Case jARCH
                                    myEllipse1.Fill = LineBrushArchProf
                            End Select

                            myEllipse1.Stroke = System.Windows.Media.Brushes.Gray
                            myEllipse1.StrokeThickness = 1
                            CurrentY = YCanvas2(EndInv)
                            MainMod.EndY = YCanvas2(EndInv + tCD)
                            CurrentX = XCanvas2(0 - Wd)
                            If Inltype(DnsLn(LNo)) = iOUTLET Then
                                MainMod.EndX = XCanvas2(0)
                            Else
                                MainMod.EndX = XCanvas2(0 - Wd - tCD * Wd2)
                            End If

                            myEllipse1.Height = (CurrentY - MainMod.EndY)
                            myEllipse1.Width = Math.Abs(CurrentX - MainMod.EndX)
                            Canvas.SetLeft(myEllipse1, CurrentX - (myEllipse1.Width * 0.5))
                            Canvas.SetTop(myEllipse1, MainMod.EndY)
                            Canvas2.Children.Add(myEllipse1)

                        End If

                        CurrentX = XCanvas2(0 - Wd)
                        CurrentY = YCanvas2(EndInv + tCD)
                        MainMod.EndX = XCanvas2(0 - Wd - Jcw1)
                        MainMod.EndY = YCanvas2(EndInv + tCD - Jcw1 * SLInv(ColumnIndex))
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                        MainMod.EndY = YCanvas2(EndInv - Jcw1 * SLInv(ColumnIndex))
                        sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                        ' A weir with InlEdge 2 closes the stub PRise to the right of the face,
                        ' matching its slanted edge.
                        If Inltype(ColumnIndex) = iWEIR And InlEdge(ColumnIndex) = 2 Then
                            MainMod.EndX = XCanvas2(0 - Wd + PRise(ColumnIndex))
                        Else
                            MainMod.EndX = XCanvas2(0 - Wd)
                        End If
                        MainMod.EndY = YCanvas2(EndInv)
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        Line3.Data = System.Windows.Media.Geometry.Parse(sData)

                        Canvas2.Children.Add(Line3)
                    Else
                        'Channel
                        Line3.Opacity = 0.7
                        ' Channel stub: vertical from this line's InvD to the downstream invert at
                        ' the face, then along the downstream slope for Jcw1.
                        Line3.Stroke = System.Windows.Media.Brushes.YellowGreen
                        Line3.StrokeThickness = 8
                        sData = ""
                        CurrentX = XCanvas2(0 - Wd) + Line3.StrokeThickness * 0.5
                        CurrentY = YCanvas2(InvD(LNo))
                        MainMod.EndX = CurrentX
                        MainMod.EndY = YCanvas2(EndInv) + Line3.StrokeThickness * 0.5
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        MainMod.EndX = XCanvas2(0 - Wd - Jcw1)
                        MainMod.EndY = YCanvas2(EndInv - Jcw1 * SLInv(ColumnIndex)) + Line3.StrokeThickness * 0.5
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        Line3.Data = System.Windows.Media.Geometry.Parse(sData)
                        Canvas2.Children.Add(Line3)
                    End If
                Else

                    'These form the fixed angle part of the downstream pipes
                    ConduitNo2 = LNo
                    ' Angled downstream line, shown in section at the junction. Its canvas width
                    ' is tCD·sin²(Ang), centered at −Wd·cos(Ang): 60°, rise 2 and Wd 2.25 give
                    ' width 1.5 centered at −1.125.
                    ColumnIndex = DnsLn(ConduitNo2)

                    Dim myRise As Single

                    ' myRise is the span, or the rise when no span is set, capped at the structure
                    ' width 2·Wd. Only DrawArchSection uses it.
                    myRise = PSpan(ColumnIndex)
                    If myRise = 0 Then myRise = tCD
                    If myRise > 2 * Wd Then myRise = 2 * Wd

                    CurrentX = XCanvas2(0 - Wd * Math.Cos(Ang(ConduitNo2) * Math.PI / 180))
                    MainMod.EndX = XCanvas2(0 - Wd * Math.Cos(Ang(ConduitNo2) * Math.PI / 180) + tCD * Math.Pow(Math.Sin(Ang(ConduitNo2) * Math.PI / 180), 2))
                    CurrentY = YCanvas2(EndInv + tCD)
                    MainMod.EndY = YCanvas2(EndInv)

                    If LType(ColumnIndex) = jRECTANGULAR Then
                        Dim Rect1 As Rectangle = New Rectangle()
                        If DoConduit Then
                            Rect1.Fill = System.Windows.Media.Brushes.LightGray
                            Rect1.Stroke = System.Windows.Media.Brushes.Gray
                            Rect1.StrokeThickness = 2
                        Else
                            Rect1.Stroke = LineColor
                            Rect1.StrokeThickness = 2
                        End If
                        ' The section is dashed and unfilled when Ang is negative in a normal
                        ' profile or positive in a reversed one. And binds tighter than Or, so the
                        ' test reads (Ang < 0 And Not reversed) Or (Ang > 0 And reversed).
                        If Ang(ConduitNo2) < 0 And Not ProfReversed Or Ang(ConduitNo2) > 0 And ProfReversed Then
                            Rect1.Fill = Nothing
                            Rect1.StrokeDashArray = LineDashArray
                            Rect1.StrokeThickness = 1
                        End If

                        Rect1.Height = (MainMod.EndY - CurrentY)
                        Rect1.Width = Math.Abs(MainMod.EndX - CurrentX)
                        Canvas.SetLeft(Rect1, CurrentX - (Rect1.Width * 0.5))
                        Canvas.SetTop(Rect1, CurrentY)
                        Canvas2.Children.Add(Rect1)
                    ElseIf LType(ColumnIndex) <> jCHANNEL Then

                        'This draws arch section
                        If LType(ColumnIndex) = jARCH Then
                            DrawArchSection(ColumnIndex, 0, myRise, tCD, Wd, Ang(ConduitNo2), False, "minus", DoConduit)

                        Else 'Ver 4.17.2
                            Dim Ellipse1 = New Ellipse()

                            If DoConduit Then
                                Ellipse1.Fill = System.Windows.Media.Brushes.LightGray
                                Ellipse1.Stroke = System.Windows.Media.Brushes.Gray
                                Ellipse1.StrokeThickness = 2
                            Else
                                Ellipse1.Stroke = LineColor
                                Ellipse1.StrokeThickness = 2
                            End If
                            If Ang(ConduitNo2) < 0 And Not ProfReversed Or Ang(ConduitNo2) > 0 And ProfReversed Then
                                Ellipse1.Fill = Nothing
                                Ellipse1.StrokeDashArray = LineDashArray
                                Ellipse1.StrokeThickness = 1
                            End If
                            Ellipse1.Height = (MainMod.EndY - CurrentY)
                            Ellipse1.Width = Math.Abs(MainMod.EndX - CurrentX)
                            Canvas.SetLeft(Ellipse1, CurrentX - (Ellipse1.Width * 0.5))
                            Canvas.SetTop(Ellipse1, CurrentY)
                            Canvas2.Children.Add(Ellipse1)
                        End If
                    End If

                End If

                ' Ground over the downstream stub, only with GroundON. It is dashed when either
                ' end elevation of the downstream line is missing.
                If GroundON Then
                    Dim LineGrnd1 As New Path()
                    If EndElevations(ColumnIndex) = 0 Or GroundElevationDown(ColumnIndex) = 0 Then LineGrnd1.StrokeDashArray = LineDashArray
                    sData = ""
                    LineGrnd1.Stroke = System.Windows.Media.Brushes.DarkGreen
                    LineGrnd1.StrokeThickness = 4
                    LineGrnd1.Opacity = 0.7
                    If SurfaceON Then
                        CurrentX = XCanvas2(0)
                        CurrentY = YCanvas2(ProfileElevations(LNo, 0)) + LineGrnd1.StrokeThickness * 0.5
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        ' CntMerge counts positive elevations in slots 0..MaxGndPts, minus one,
                        ' giving the index of the last point when points are stored contiguously.
                        ' The walk goes back from the point before it, placing each at its
                        ' distance from that last station, left of station 0. Distances are
                        ' clipped at Jcw1 + Wd, where the walk stops. Stations 0, 50 and 100 with
                        ' Jcw1 + Wd = 10.25 give one point at −10.25.
                        Dim CntMerge As Integer = -1
                        Dim Thickness As Double = 0
                        For ConnectingScanIndex = 0 To MaxGndPts
                            If ProfileElevations(DnsLn(LNo), ConnectingScanIndex) > 0 Then CntMerge += 1
                        Next
                        Dim MaxMerge As Integer = CntMerge - 1
                        For ConnectingScanIndex = MaxMerge To 0 Step -1
                            Thickness = ProfileStations(DnsLn(LNo), CntMerge) - ProfileStations(DnsLn(LNo), ConnectingScanIndex)
                            If Thickness > Jcw1 + Wd Then Thickness = Jcw1 + Wd
                            MainMod.EndX = XCanvas2(0 - Thickness)
                            MainMod.EndY = YCanvas2(ProfileElevations(DnsLn(LNo), ConnectingScanIndex)) + LineGrnd1.StrokeThickness * 0.5

                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            If Thickness = Jcw1 + Wd Then
                                Exit For
                            End If
                        Next

                    Else
                        ' Level ground: from the face (2·XTicks left of 0 for a weir) at tHU,
                        ' sloping toward tHD1 over Jcw1. tHU 110, tHD1 108, reach 100 and Jcw1 8
                        ' give 109.84 at the stub end.
                        If Inltype(DnsLn(LNo)) = iWEIR Then
                            CurrentX = XCanvas2(0 - XTicks * 2)
                        Else
                            CurrentX = XCanvas2(0 - Wd)
                        End If

                        CurrentY = YCanvas2(tHU) + LineGrnd1.StrokeThickness * 0.5
                        MainMod.EndX = XCanvas2(0 - Wd - Jcw1)

                        MainMod.EndY = YCanvas2(tHU - (tHU - tHD1) / ReachLengths(ColumnIndex) * Jcw1) + LineGrnd1.StrokeThickness * 0.5

                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    End If
                    LineGrnd1.Data = System.Windows.Media.Geometry.Parse(sData)
                    Canvas2.Children.Add(LineGrnd1)

                    'Draw exist ground boundary
                    If SurfaceONEx Then
                        ' Existing surface over the stub, using the same backward walk on the Ex
                        ' arrays.
                        LineGrnd1 = New Path()
                        LineGrnd1.StrokeDashArray = LineDashArray
                        sData = ""
                        LineGrnd1.Stroke = TINColorEx
                        LineGrnd1.StrokeThickness = 2
                        LineGrnd1.Opacity = 0.8
                        CurrentX = XCanvas2(0)
                        CurrentY = YCanvas2(ProfileElevationsEx(LNo, 0)) + LineGrnd1.StrokeThickness * 0.5
                        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        Dim CntMerge As Integer = -1
                        Dim Thickness As Double = 0
                        For ConnectingScanIndex = 0 To MaxGndPts
                            If ProfileElevationsEx(DnsLn(LNo), ConnectingScanIndex) > 0 Then CntMerge += 1
                        Next
                        Dim MaxMerge As Integer = CntMerge - 1
                        For ConnectingScanIndex = MaxMerge To 0 Step -1
                            Thickness = ProfileStationsEx(DnsLn(LNo), CntMerge) - ProfileStationsEx(DnsLn(LNo), ConnectingScanIndex)
                            If Thickness > Jcw1 + Wd Then Thickness = Jcw1 + Wd
                            MainMod.EndX = XCanvas2(0 - Thickness)
                            MainMod.EndY = YCanvas2(ProfileElevationsEx(DnsLn(LNo), ConnectingScanIndex)) + LineGrnd1.StrokeThickness * 0.5
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            If Thickness = Jcw1 + Wd Then
                                Exit For
                            End If
                        Next
                        LineGrnd1.Data = System.Windows.Media.Geometry.Parse(sData)
                        Canvas2.Children.Add(LineGrnd1)
                    End If
                End If
                ' Downstream grade stubs need current results and flow on the downstream line.
                If ResultsAreCurrent And QCh(DnsLn(LNo)) > 0 Then
                    If ProfHGLOn Then
                        Dim LineHGL1 As New Path()
                        sData = ""
                        LineHGL1.Stroke = System.Windows.Media.Brushes.DodgerBlue
                        LineHGL1.StrokeThickness = 3

                        CurrentX = XCanvas2(0 - Wd - Jcw1)
                        ' Starts Jcw1 past the face at the downstream line's HGL, interpolated
                        ' from HgUp toward HgDn. HgUp 104, HgDn 102, reach 100 and Jcw1 8 give
                        ' 103.84.
                        CurrentY = YCanvas2(HgUp(DnsLn(LNo)) - (HgUp(DnsLn(LNo)) - HgDn(DnsLn(LNo))) / ReachLengths(DnsLn(LNo)) * Jcw1)

                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                        ' A channel downstream line gets one curve into this line's HgDn at the
                        ' face. Its control levels are lowered by half the grade drop over Jcw1.
                        If LType(DnsLn(LNo)) = jCHANNEL Then

                            Dim SlopeDnc1 As Single = (HgUp(DnsLn(LNo)) - HgDn(DnsLn(LNo))) / ReachLengths(DnsLn(LNo))
                            Y21 = YCanvas2(HgUp(DnsLn(LNo)) - SlopeDnc1 * Jcw1 * 0.5)
                            X21 = XCanvas2(0 - Wd - Jcw1 * 0.5)
                            Y22 = YCanvas2(HgDn(LNo) - SlopeDnc1 * Jcw1 * 0.5)
                            X22 = X21

                            ' The end is pulled half a stroke left, so the 3 px stroke stops at
                            ' the face.
                            MainMod.EndX = XCanvas2(0 - Wd) - (0.5 * LineHGL1.StrokeThickness)

                            MainMod.EndY = YCanvas2(HgDn(LNo))

                            sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        Else
                            ' A conduit runs level to its face at HgUp (PRise left of 0 for a
                            ' weir), then curves into the junction's HgJa. The curve ends at
                            ' station 0 for a weir, or half a structure width past it otherwise.
                            If Inltype(DnsLn(LNo)) = iWEIR Then
                                MainMod.EndX = XCanvas2(0 - PRise(DnsLn(LNo)))
                            Else
                                MainMod.EndX = XCanvas2(0 - Wd)
                            End If

                            MainMod.EndY = YCanvas2(HgUp(DnsLn(LNo)))
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                            Y21 = MainMod.EndY

                            If Inltype(DnsLn(LNo)) = iWEIR Then
                                X21 = XCanvas2(0 - 0.5 * PRise(DnsLn(LNo)))
                            Else
                                X21 = XCanvas2(0 - 0.5 * Wd)
                            End If
                            Y22 = YCanvas2(HgJa(DnsLn(LNo)))
                            MainMod.EndY = Y22
                            X22 = X21

                            If Inltype(DnsLn(LNo)) = iWEIR Then
                                MainMod.EndX = XCanvas2(0)
                            Else
                                MainMod.EndX = XCanvas2(0 + (0.5 * Wd))
                            End If
                            sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If

                        If LType(DnsLn(LNo)) = jCHANNEL Then

                            ' The channel stub closes down to the channel bottom at the face and
                            ' at the stub end, then back to the start level, so the fill shows the
                            ' water area.
                            LineHGL1.Fill = System.Windows.Media.Brushes.DodgerBlue
                            LineHGL1.Opacity = 0.7

                            MainMod.EndX = XCanvas2(0 - Wd) - (0.5 * LineHGL1.StrokeThickness)

                            MainMod.EndY = YCanvas2(InvU(ColumnIndex)) - (LineHGL1.StrokeThickness * 0.5)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            MainMod.EndX = XCanvas2(0 - Wd - Jcw1) + (0.5 * LineHGL1.StrokeThickness)
                            MainMod.EndY = YCanvas2(InvU(ColumnIndex) - (Jcw1 * SLInv(ColumnIndex)))
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            MainMod.EndY = CurrentY
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If

                        LineHGL1.Data = System.Windows.Media.Geometry.Parse(sData)

                        Canvas2.Children.Add(LineHGL1)

                        ' Downstream weir overtopping. Ho2 is the head over the crest (HgJa 105.4
                        ' over crest 105 gives 0.4). Slp2 is the total ground drop over Jcw1, not
                        ' a per-unit slope.
                        If Inltype(DnsLn(LNo)) = iWEIR And WeirOvertop(DnsLn(LNo)) = 1 Then
                            Dim Ho2 As Single = HgJa(DnsLn(LNo)) - WeirElev(DnsLn(LNo))
                            Dim Slp2 As Single = (tHU - tHD1) / ReachLengths(ColumnIndex) * Jcw1
                            Dim CrestElev2 As Single = WeirElev(DnsLn(LNo))

                            If Ho2 > 0 Then

                                Dim overtop As Path = New Path()
                                overtop.ToolTip = "Overtopping Flow"

                                overtop.StrokeThickness = 3
                                overtop.Fill = System.Windows.Media.Brushes.DodgerBlue
                                overtop.Opacity = 0.7

                                ' The band rises from the crest at station 0 to crest + Ho2, runs
                                ' across 2·XTicks, then slopes with the ground to the stub end and
                                ' back down. It is drawn only for positive head.
                                CurrentX = XCanvas2(0)
                                CurrentY = YCanvas2(CrestElev2)
                                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                                MainMod.EndX = CurrentX
                                MainMod.EndY = YCanvas2(CrestElev2 + Ho2)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                MainMod.EndX = XCanvas2(0 - XTicks * 2)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                MainMod.EndY = YCanvas2(CrestElev2 + Ho2 - Slp2)
                                MainMod.EndX = XCanvas2(0 - Wd - Jcw1)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                MainMod.EndY = YCanvas2(CrestElev2 - Slp2)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                overtop.Data = System.Windows.Media.Geometry.Parse(sData)
                                Canvas2.Children.Add(overtop)
                            End If
                        End If

                    End If
                    ' The energy-line stub mirrors the HGL stub with EgU, EgD and EgJa, dashed and
                    ' unfilled.
                    If LineEGLOn Then
                        Dim EglSpartD As New Path()
                        sData = ""
                        EglSpartD.Stroke = System.Windows.Media.Brushes.Black
                        EglSpartD.StrokeThickness = 1
                        EglSpartD.StrokeDashArray = LineDashArray

                        CurrentX = XCanvas2(0 - Wd - Jcw1)

                        CurrentY = YCanvas2(EgU(DnsLn(LNo)) - (EgU(DnsLn(LNo)) - EgD(DnsLn(LNo))) / ReachLengths(DnsLn(LNo)) * Jcw1)

                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                        If LType(DnsLn(LNo)) = jCHANNEL Then

                            Dim SlopeDnc As Single = (EgU(DnsLn(LNo)) - EgD(DnsLn(LNo))) / ReachLengths(DnsLn(LNo))
                            Y21 = YCanvas2(EgU(DnsLn(LNo)) - SlopeDnc * Jcw1 * 0.5)
                            X21 = XCanvas2(0 - Wd - Jcw1 * 0.5)
                            Y22 = YCanvas2(EgD(LNo) - SlopeDnc * Jcw1 * 0.5)
                            X22 = X21

                            MainMod.EndX = XCanvas2(0 - Wd)

                            MainMod.EndY = YCanvas2(EgD(LNo))

                            sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        Else
                            If Inltype(DnsLn(LNo)) = iWEIR Then
                                MainMod.EndX = XCanvas2(0 - PRise(DnsLn(LNo)))
                            Else
                                MainMod.EndX = XCanvas2(0 - Wd)
                            End If

                            MainMod.EndY = YCanvas2(EgU(DnsLn(LNo)))
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                            Y21 = MainMod.EndY

                            If Inltype(DnsLn(LNo)) = iWEIR Then
                                X21 = XCanvas2(0 - 0.5 * PRise(DnsLn(LNo)))
                            Else
                                X21 = XCanvas2(0 - 0.5 * Wd)
                            End If
                            Y22 = YCanvas2(EgJa(DnsLn(LNo)))
                            MainMod.EndY = Y22
                            X22 = X21

                            If Inltype(DnsLn(LNo)) = iWEIR Then
                                MainMod.EndX = XCanvas2(0)
                            Else
                                MainMod.EndX = XCanvas2(0 + (0.5 * Wd))
                            End If
                            sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If

                        EglSpartD.Data = System.Windows.Media.Geometry.Parse(sData)

                        Canvas2.Children.Add(EglSpartD)
                    End If
                End If
            End If

            'Upstream line ---------------------------------------------------------------------------
            Dim Alfa As Single = 1

            ' Each later-numbered line draining into LNo gets a stub to the right of the upstream
            ' structure. Alfa sets stub opacity and is 1 here.
            For ConnectingScanIndex = LNo + 1 To LastLineNo
                If DnsLn(ConnectingScanIndex) = LNo Then
                    Dim myline1 As New Path()
                    myline1.ToolTip = "Line " & ConnectingScanIndex.ToString & " - " & LId(ConnectingScanIndex)
                    ' Rise of this upstream line, with the same dashed fallback as the downstream
                    ' stub.
                    If PRise(ConnectingScanIndex) = 0 Then
                        tCD = MnPS / InchesPerFt
                        If DoConduit = False Then myline1.StrokeDashArray = LineDashArray
                    Else
                        tCD = PRise(ConnectingScanIndex)
                    End If
                    ' The upstream structure's half-width is rebuilt here: 0 for weirs and
                    ' outlets.
                    Select Case Inltype(LNo)
                        Case iWEIR, iOUTLET
                            tWid = 0
                        Case Else
                            tWid = DStrLen * 0.5
                            If PSpan(LNo) >= DStrLen Then tWid = DStrLen * 0.75
                    End Select

                    ' Stub length is the upstream reach projected by its own angle, capped at one
                    ' grid step. It is zeroed for negative values or angles over 45°.
                    If (ReachLengths(ConnectingScanIndex) * Math.Cos(Math.Abs(Ang(ConnectingScanIndex)) * Math.PI / 180)) > ScaleX Then
                        Jcw2 = ScaleX
                    Else
                        Jcw2 = ReachLengths(ConnectingScanIndex) * Math.Cos(Math.Abs(Ang(ConnectingScanIndex)) * Math.PI / 180)
                    End If

                    If Jcw2 < 0 Or Math.Abs(Ang(ConnectingScanIndex)) > 45 Then Jcw2 = 0 'Don't Draw
                    ' The stub is trimmed to end at the grid's right edge, BeginX + kay·ScaleX.
                    ' XCord(1) 120, tWid 2 and an edge at 130 trim 10 to 8.
                    If XCord(1) + Jcw2 + tWid > BeginX + (ScaleX * kay) Then
                        Jcw2 = BeginX + (ScaleX * kay) - XCord(1) - tWid
                    End If

                    ' tHD1 is the upstream line's ground at its far (upstream) end and tHU at its
                    ' downstream end, with the MCV fallback.
                    If EndElevations(ConnectingScanIndex) = 0 Then
                        tHD1 = MCV + InvU(ConnectingScanIndex) + tCD
                    Else
                        tHD1 = EndElevations(ConnectingScanIndex)  'Upstream reach
                    End If
                    If GroundElevationDown(ConnectingScanIndex) = 0 Then
                        tHU = MCV + InvD(ConnectingScanIndex) + tCD
                    Else
                        tHU = GroundElevationDown(ConnectingScanIndex)
                    End If

                    If Jcw2 > 0 Then

                        sData = ""
                        ' Pipe stub: from the face at crown height, rising Jcw2·SLInv over Jcw2,
                        ' down to the invert and back. Its end ellipse sits on the face, squeezed
                        ' to the station itself for an outlet structure.
                        If LType(ConnectingScanIndex) <> jCHANNEL Then
                            If DoConduit Then
                                myline1.Opacity = Alfa
                                If LType(ConnectingScanIndex) = jRECTANGULAR Then
                                    myline1.Stroke = System.Windows.Media.Brushes.Gray
                                    myline1.Fill = New SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                                    myline1.StrokeThickness = 1
                                Else
                                    Select Case LType(ConnectingScanIndex)
                                        Case jCIRCULAR, jCONDUIT
                                            myline1.Fill = LineBrush
                                        Case jARCH
                                            myline1.Fill = LineBrushArchProf
                                    End Select

                                    myline1.Stroke = System.Windows.Media.Brushes.Gray
                                    myline1.StrokeThickness = 1

                                End If

                            Else
                                myline1.Stroke = LineColor
                                myline1.StrokeThickness = 2
                            End If
                            If DoConduit And LType(ConnectingScanIndex) <> jRECTANGULAR And DStrType = "Cir" And LType(LNo) <> jCHANNEL Then

                                Dim myEllipse1 = New Ellipse()

                                Select Case LType(ConnectingScanIndex)
                                    Case jCIRCULAR, jCONDUIT
                                        myEllipse1.Fill = LineBrush
                                    Case jARCH
                                        myEllipse1.Fill = LineBrushArchProf
                                End Select

                                myEllipse1.Stroke = System.Windows.Media.Brushes.Gray
                                myEllipse1.StrokeThickness = 1
                                myEllipse1.Opacity = Alfa
                                CurrentY = YCanvas2(InvD(ConnectingScanIndex))
                                MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + tCD)

                                CurrentX = XCanvas2(XCord(1) + tWid)
                                If Inltype(LNo) = iOUTLET Then

                                    MainMod.EndX = XCanvas2(XCord(1))

                                Else
                                    MainMod.EndX = XCanvas2(XCord(1) + tWid + (tCD * Wd2))
                                End If
                                myEllipse1.Height = (CurrentY - MainMod.EndY)
                                myEllipse1.Width = Math.Abs(MainMod.EndX - CurrentX)
                                Canvas.SetLeft(myEllipse1, CurrentX - (myEllipse1.Width * 0.5))
                                Canvas.SetTop(myEllipse1, MainMod.EndY)
                                Canvas2.Children.Add(myEllipse1)
                            End If

                            CurrentX = XCanvas2(XCord(1) + tWid)
                            CurrentY = YCanvas2(InvD(ConnectingScanIndex) + tCD)
                            MainMod.EndX = XCanvas2(XCord(1) + tWid + Jcw2)
                            MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + tCD + (Jcw2 * SLInv(ConnectingScanIndex)))
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                            MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + (Jcw2 * SLInv(ConnectingScanIndex)))
                            sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                            MainMod.EndX = XCanvas2(XCord(1) + tWid)
                            MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex))
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            myline1.Data = System.Windows.Media.Geometry.Parse(sData)

                            Canvas2.Children.Add(myline1)

                        Else

                            ' Channel stub. The vertical start is half a stroke left of the face
                            ' at this line's InvU when that is at or above the stub's invert.
                            ' Otherwise it is half a stroke right at the stub's invert. A channel
                            ' LNo always starts at InvU.
                            myline1.Opacity = 0.7
                            myline1.Stroke = System.Windows.Media.Brushes.YellowGreen
                            myline1.StrokeThickness = 8
                            sData = ""
                            If LType(LNo) <> jCHANNEL Then
                                If InvU(LNo) >= InvD(ConnectingScanIndex) Then
                                    CurrentY = YCanvas2(InvU(LNo))
                                    CurrentX = XCanvas2(XCord(1) + tWid) - (0.5 * myline1.StrokeThickness)
                                Else
                                    CurrentY = YCanvas2(InvD(ConnectingScanIndex))
                                    CurrentX = XCanvas2(XCord(1) + tWid) + (0.5 * myline1.StrokeThickness)
                                End If
                            Else
                                CurrentY = YCanvas2(InvU(LNo))
                                CurrentX = XCanvas2(XCord(1) + tWid) - (0.5 * myline1.StrokeThickness)
                            End If

                            MainMod.EndX = CurrentX
                            MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex)) + (0.5 * myline1.StrokeThickness)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                            MainMod.EndX = XCanvas2(XCord(1) + tWid + Jcw2)
                            MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + (Jcw2 * SLInv(ConnectingScanIndex))) + (0.5 * myline1.StrokeThickness)

                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            myline1.Data = System.Windows.Media.Geometry.Parse(sData)

                            Canvas2.Children.Add(myline1)
                            'Channel Round Bottom

                        End If
                    Else
                        ' Angled upstream line, shown in section at the upstream face. It is
                        ' centered at tWid·cos(Ang) past XCord(1) and is tCD·sin²(Ang) wide. PLen
                        ' (span or rise, capped at 2·tWid) goes to DrawArchSection.
                        PLen = PSpan(ConnectingScanIndex)
                        If PLen = 0 Then PLen = tCD
                        If PLen > (2 * tWid) Then PLen = 2 * tWid

                        CurrentX = XCanvas2(XCord(1) + (tWid * Math.Cos(Ang(ConnectingScanIndex) * Math.PI / 180)))

                        MainMod.EndX = XCanvas2((XCord(1) + (tWid * Math.Cos(Ang(ConnectingScanIndex) * Math.PI / 180)) + (tCD * (Math.Pow(Math.Sin(Ang(ConnectingScanIndex) * Math.PI / 180), 2)))))
                        CurrentY = YCanvas2(InvD(ConnectingScanIndex) + tCD)
                        MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex))

                        If LType(ConnectingScanIndex) = jRECTANGULAR Then
                            Dim Rect1 As Rectangle = New Rectangle()
                            If DoConduit Then
                                Rect1.Fill = System.Windows.Media.Brushes.LightGray
                                Rect1.Stroke = System.Windows.Media.Brushes.Gray
                                Rect1.StrokeThickness = 2
                            Else
                                Rect1.Stroke = LineColor
                                Rect1.StrokeThickness = 2
                            End If
                            ' Same dashed rule as the downstream section: negative angle in a
                            ' normal profile, or positive in a reversed one.
                            If Ang(ConnectingScanIndex) < 0 And Not ProfReversed Or Ang(ConnectingScanIndex) > 0 And ProfReversed Then
                                Rect1.Fill = Nothing
                                Rect1.StrokeDashArray = LineDashArray
                                Rect1.StrokeThickness = 1
                            End If
                            Rect1.Height = (MainMod.EndY - CurrentY)
                            Rect1.Width = Math.Abs(MainMod.EndX - CurrentX)
                            Canvas.SetLeft(Rect1, CurrentX - (Rect1.Width * 0.5))
                            Canvas.SetTop(Rect1, CurrentY)
                            Canvas2.Children.Add(Rect1)
                        Else
                            If LType(ConnectingScanIndex) = jARCH Then
                                DrawArchSection(ConnectingScanIndex, XCord(1), PLen, tCD, tWid, Ang(ConnectingScanIndex), False, "plus", DoConduit)

                            Else 'Ver4.17.2
                                Dim Ellipse1 = New Ellipse()

                                If DoConduit Then
                                    Ellipse1.Fill = System.Windows.Media.Brushes.LightGray
                                    Ellipse1.Stroke = System.Windows.Media.Brushes.Gray
                                    Ellipse1.StrokeThickness = 2
                                Else
                                    Ellipse1.Stroke = LineColor
                                    Ellipse1.StrokeThickness = 2
                                End If
                                If Ang(ConnectingScanIndex) < 0 And Not ProfReversed Or Ang(ConnectingScanIndex) > 0 And ProfReversed Then
                                    Ellipse1.Fill = Nothing
                                    Ellipse1.StrokeDashArray = LineDashArray
                                    Ellipse1.StrokeThickness = 1
                                End If
                                Ellipse1.Height = (MainMod.EndY - CurrentY)
                                Ellipse1.Width = Math.Abs(MainMod.EndX - CurrentX)
                                Canvas.SetLeft(Ellipse1, CurrentX - (Ellipse1.Width * 0.5))
                                Canvas.SetTop(Ellipse1, CurrentY)
                                Canvas2.Children.Add(Ellipse1)
                            End If
                        End If
                    End If


                    ' Ground over the upstream stub, dashed when either end elevation of that line
                    ' is missing.
                    If GroundON Then

                        Dim LineGrnd1 As New Path()
                        If EndElevations(ConnectingScanIndex) = 0 Or GroundElevationDown(ConnectingScanIndex) = 0 Then
                            LineGrnd1.StrokeDashArray = LineDashArray
                        End If

                        sData = ""

                        LineGrnd1.Stroke = System.Windows.Media.Brushes.DarkGreen
                        LineGrnd1.StrokeThickness = 4
                        LineGrnd1.Opacity = 0.7
                        ' A proposed surface walks the upstream line's points forward from
                        ' XCord(1). Each station is clipped at Jcw2 + tWid, and the walk stops at
                        ' the first clipped point.
                        If SurfaceON Then
                            CurrentX = XCanvas2(XCord(1))
                            CurrentY = YCanvas2(ProfileElevations(ConnectingScanIndex, 0)) + LineGrnd1.StrokeThickness * 0.5
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                            For ColumnIndex = 1 To MaxGndPts

                                PLen = ProfileStations(ConnectingScanIndex, ColumnIndex)
                                If PLen > (Jcw2 + tWid) Then
                                    PLen = Jcw2 + tWid

                                End If

                                MainMod.EndX = XCanvas2(XCord(1) + PLen)
                                MainMod.EndY = YCanvas2(ProfileElevations(ConnectingScanIndex, ColumnIndex)) + LineGrnd1.StrokeThickness * 0.5

                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                If PLen >= (Jcw2 + tWid) Then Exit For
                            Next
                        Else
                            ' Level ground slopes from tHU toward tHD1 over Jcw2: tHU 100, tHD1
                            ' 102, reach 50 and Jcw2 8 give 100.32.
                            CurrentX = XCanvas2(XCord(1) + tWid)
                            CurrentY = YCanvas2(tHU) + LineGrnd1.StrokeThickness * 0.5
                            MainMod.EndX = XCanvas2(XCord(1) + tWid + (Jcw2))
                            MainMod.EndY = YCanvas2(tHU + ((tHD1 - tHU) / ReachLengths(ConnectingScanIndex) * Jcw2)) + LineGrnd1.StrokeThickness * 0.5

                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                        End If
                        LineGrnd1.Data = System.Windows.Media.Geometry.Parse(sData)

                        Canvas2.Children.Add(LineGrnd1)

                        'Draw exist ground boundary
                        If SurfaceONEx Then

                            ' Existing surface over the upstream stub, using the same forward walk
                            ' on the Ex arrays.
                            LineGrnd1 = New Path()
                            LineGrnd1.StrokeDashArray = LineDashArray
                            sData = ""
                            LineGrnd1.Stroke = TINColorEx
                            LineGrnd1.StrokeThickness = 2
                            LineGrnd1.Opacity = 0.8
                            CurrentX = XCanvas2(XCord(1))
                            CurrentY = YCanvas2(ProfileElevationsEx(ConnectingScanIndex, 0)) + LineGrnd1.StrokeThickness * 0.5
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            For ColumnIndex = 1 To MaxGndPts
                                PLen = ProfileStationsEx(ConnectingScanIndex, ColumnIndex)
                                If PLen > (Jcw2 + tWid) Then
                                    PLen = Jcw2 + tWid
                                End If
                                MainMod.EndX = XCanvas2(XCord(1) + PLen)
                                MainMod.EndY = YCanvas2(ProfileElevationsEx(ConnectingScanIndex, ColumnIndex)) + LineGrnd1.StrokeThickness * 0.5
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                If PLen >= (Jcw2 + tWid) Then Exit For
                            Next
                            LineGrnd1.Data = System.Windows.Media.Geometry.Parse(sData)
                            Canvas2.Children.Add(LineGrnd1)
                        End If
                    End If

                    'HGL

                    If ResultsAreCurrent And QCh(ConnectingScanIndex) > 0 Then
                        ' HGL stub. It starts at the middle of the upstream structure, at
                        ' HgJa(LNo) or at the stub line's HgDn when LNo is a channel. It curves to
                        ' the stub's HgDn near the face, then runs to that line's HGL interpolated
                        ' over Jcw2.
                        If ProfHGLOn Then
                            Dim LineHGL1 As New Path()
                            sData = ""
                            LineHGL1.Stroke = System.Windows.Media.Brushes.DodgerBlue
                            LineHGL1.StrokeThickness = 3

                            CurrentX = XCanvas2(XCord(1) + (tWid * 0.5))
                            If LType(LNo) = jCHANNEL Then

                                CurrentY = YCanvas2(HgDn(ConnectingScanIndex))
                            Else
                                CurrentY = YCanvas2(HgJa(LNo))
                            End If

                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            ' A channel stub leaving a structure that is not full or is a weir
                            ' curves over DepD of the stub line. Otherwise it runs straight to the
                            ' face.
                            If LType(ConnectingScanIndex) = jCHANNEL Then 'Draw Parabolic Channel

                                If DepU(LNo) < PRise(LNo) Or Inltype(LNo) = iWEIR Then
                                    Y21 = CurrentY

                                    X21 = XCanvas2(XCord(1) + DepD(ConnectingScanIndex) * 0.5)
                                    Y22 = YCanvas2(HgDn(ConnectingScanIndex))
                                    X22 = X21

                                    MainMod.EndX = XCanvas2(XCord(1) + DepD(ConnectingScanIndex))
                                    MainMod.EndY = YCanvas2(HgDn(ConnectingScanIndex))
                                    sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                Else
                                    MainMod.EndX = XCanvas2(XCord(1) + tWid)
                                    MainMod.EndY = YCanvas2(HgDn(ConnectingScanIndex))
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                End If


                            Else

                                Y21 = CurrentY

                                ' An outlet upstream structure curves over a quarter and a half of
                                ' the stub's rise instead of the structure width.
                                If Inltype(LNo) = iOUTLET Then
                                    X21 = XCanvas2(XCord(1) + tCD * 0.25)
                                    X22 = X21
                                    MainMod.EndX = XCanvas2(XCord(1) + tCD * 0.5)
                                Else
                                    X21 = XCanvas2(XCord(1) + tWid * 0.75)
                                    X22 = X21
                                    MainMod.EndX = XCanvas2(XCord(1) + tWid)
                                End If
                                Y22 = YCanvas2(HgDn(ConnectingScanIndex))
                                MainMod.EndY = Y22

                                sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                            End If

                            ' HgDn 100, HgUp 102, reach 50 and Jcw2 8 give 100.32 at the stub end.
                            ' The X is pulled half a stroke back from the end.
                            MainMod.EndY = YCanvas2(HgDn(ConnectingScanIndex) + (((HgUp(ConnectingScanIndex) - HgDn(ConnectingScanIndex)) / ReachLengths(ConnectingScanIndex)) * Jcw2))
                            MainMod.EndX = XCanvas2(XCord(1) + tWid + Jcw2) - (0.5 * LineHGL1.StrokeThickness)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                            If LType(ConnectingScanIndex) = jCHANNEL Then

                                ' The channel stub closes down to its bottom at both ends and back
                                ' to the start level, so the fill shows water.
                                LineHGL1.Opacity = 0.7
                                LineHGL1.Fill = System.Windows.Media.Brushes.DodgerBlue

                                MainMod.EndX = XCanvas2(XCord(1) + tWid + Jcw2) - (0.5 * LineHGL1.StrokeThickness)

                                MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + (Jcw2 * SLInv(ConnectingScanIndex))) - (LineHGL1.StrokeThickness * 0.5)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                MainMod.EndX = XCanvas2(XCord(1) + tWid) + (0.5 * LineHGL1.StrokeThickness)

                                MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex)) - (LineHGL1.StrokeThickness * 0.5)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                MainMod.EndY = CurrentY
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If

                            LineHGL1.Data = System.Windows.Media.Geometry.Parse(sData)

                            Canvas2.Children.Add(LineHGL1)

                            ' Overtopping for an upstream weir line with WeirOvertop of at least 1
                            ' and a crest above 0. Ho is the head over the crest, and Slp is the
                            ' ground slope per unit along that line.
                            If Inltype(ConnectingScanIndex) = iWEIR And WeirOvertop(ConnectingScanIndex) >= 1 And WeirElev(ConnectingScanIndex) > 0 Then

                                Dim Ho As Single = HgJa(ConnectingScanIndex) - WeirElev(ConnectingScanIndex) 'Elev
                                Dim Slp As Single = (tHD1 - tHU) / ReachLengths(ConnectingScanIndex)

                                If Ho > 0 Then

                                    Dim overtop As Path = New Path()
                                    overtop.ToolTip = "Overtopping flow"
                                    overtop.Fill = System.Windows.Media.Brushes.DodgerBlue
                                    overtop.Opacity = 0.7

                                    CurrentX = XCanvas2(XCord(1) + tWid)
                                    ' The crest is projected down the line by Slp·ReachLengths to
                                    ' the junction end. The band's bottom follows that slope for
                                    ' Jcw2, and its top lies Ho higher.
                                    CurrentY = YCanvas2(WeirElev(ConnectingScanIndex) - (Slp * ReachLengths(ConnectingScanIndex))) + (0.5 * overtop.StrokeThickness)

                                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                                    MainMod.EndX = XCanvas2(XCord(1) + tWid + Jcw2)
                                    MainMod.EndY = YCanvas2(WeirElev(ConnectingScanIndex) - (Slp * (ReachLengths(ConnectingScanIndex) - Jcw2)))
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                    MainMod.EndY = YCanvas2(WeirElev(ConnectingScanIndex) - (Slp * (ReachLengths(ConnectingScanIndex) - Jcw2)) + Ho)
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                    MainMod.EndX = CurrentX
                                    MainMod.EndY = YCanvas2(WeirElev(ConnectingScanIndex) - (Slp * (ReachLengths(ConnectingScanIndex))) + Ho) + (0.5 * overtop.StrokeThickness)

                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                    overtop.Data = System.Windows.Media.Geometry.Parse(sData)
                                    Canvas2.Children.Add(overtop)
                                End If
                            End If
                        End If
                        ' Energy-line stub: the same start and curve using EgJa and EgD, then
                        ' straight to EgD interpolated over Jcw2.
                        If LineEGLOn Then
                            Dim LineEGL1 As New Path()
                            sData = ""
                            LineEGL1.Stroke = System.Windows.Media.Brushes.Black
                            LineEGL1.StrokeThickness = 1
                            LineEGL1.StrokeDashArray = LineDashArray

                            CurrentX = XCanvas2(XCord(1) + tWid * 0.5)
                            If LType(LNo) = jCHANNEL Then

                                CurrentY = YCanvas2(EgD(ConnectingScanIndex))
                            Else
                                CurrentY = YCanvas2(EgJa(LNo))
                            End If

                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                            If Inltype(LNo) = iOUTLET Then
                                X21 = XCanvas2(XCord(1) + tCD * 0.25)
                                X22 = X21
                                MainMod.EndX = XCanvas2(XCord(1) + tCD * 0.5)
                            Else
                                X21 = XCanvas2(XCord(1) + tWid * 0.75)
                                X22 = X21
                                MainMod.EndX = XCanvas2(XCord(1) + tWid)
                            End If

                            Y21 = CurrentY
                            Y22 = YCanvas2(EgD(ConnectingScanIndex))
                            MainMod.EndY = Y22

                            sData = sData & " C " & Convert.ToString(X21, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y21, CultureInfo.InvariantCulture) & "," & Convert.ToString(X22, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y22, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                            MainMod.EndY = YCanvas2(EgD(ConnectingScanIndex) + (((EgU(ConnectingScanIndex) - EgD(ConnectingScanIndex)) / ReachLengths(ConnectingScanIndex)) * Jcw2))
                            MainMod.EndX = XCanvas2(XCord(1) + tWid + Jcw2)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)


                            LineEGL1.Data = System.Windows.Media.Geometry.Parse(sData)

                            Canvas2.Children.Add(LineEGL1)
                        End If
                    End If
                End If
            Next
            Dim DS As Integer
            ' Siblings: every other line with the same nonzero downstream line is drawn in section
            ' at that junction.
            For DS = 1 To LastLineNo
                If DnsLn(DS) = DnsLn(LNo) And DS <> LNo And DnsLn(DS) <> 0 Then
                    Dim LineCircPart2 As New Path()
                    LineCircPart2.StrokeDashArray = Nothing
                    If PRise(DS) = 0 Then
                        tCD = MnPS / InchesPerFt
                        If DoConduit = False Then LineCircPart2.StrokeDashArray = LineDashArray
                    Else
                        tCD = PRise(DS)
                    End If
                    Select Case Inltype(DnsLn(LNo))
                        Case iWEIR, iOUTLET
                            Wd = 0
                        Case Else
                            Wd = DStrLen * 0.5
                            If PSpan(DnsLn(LNo)) >= DStrLen Then Wd = DStrLen * 0.75
                    End Select

                    ConduitNo2 = LNo
                    ' A1 = Ang(LNo) − Ang(DS) positions each sibling. 30° with Wd 2.25 centers it
                    ' about 1.95 right of station 0, with a world width of tCD·0.25.
                    Dim A1 As Double = Ang(ConduitNo2) - Ang(DS)
                    ' PLen is the span, or the rise when no span is set, capped at the junction
                    ' width 2·Wd; only DrawArchSection uses it.
                    PLen = PSpan(DS)
                    If PLen = 0 Then PLen = tCD
                    If PLen > (2 * Wd) Then PLen = 2 * Wd

                    CurrentX = XCanvas2(0 + (Wd * Math.Cos(A1 * Math.PI / 180)))
                    MainMod.EndX = XCanvas2(0 + ((Wd * Math.Cos(A1 * Math.PI / 180)) + (tCD * Math.Pow(Math.Sin(A1 * Math.PI / 180), 2))))

                    CurrentY = YCanvas2(InvD(DS) + tCD)
                    MainMod.EndY = YCanvas2(InvD(DS))

                    If LType(DS) = jRECTANGULAR Then
                        Dim Rect1 As Rectangle = New Rectangle()
                        If DoConduit Then
                            Rect1.Fill = System.Windows.Media.Brushes.LightGray
                            Rect1.Stroke = System.Windows.Media.Brushes.Gray
                            Rect1.StrokeThickness = 2
                        Else
                            Rect1.Stroke = LineColor
                            Rect1.StrokeThickness = 2
                        End If
                        ' Rectangles are dashed when |Ang(DS)| < Ang(LNo). Ellipses are dashed
                        ' when A1 is positive in a normal profile or negative in a reversed one.
                        If Math.Abs(Ang(DS)) < Ang(ConduitNo2) Then
                            Rect1.Fill = Nothing
                            Rect1.StrokeDashArray = LineDashArray
                            Rect1.StrokeThickness = 1
                        End If

                        Rect1.Height = (MainMod.EndY - CurrentY)
                        Rect1.Width = Math.Abs(MainMod.EndX - CurrentX)
                        Canvas.SetLeft(Rect1, CurrentX - (Rect1.Width * 0.5))
                        Canvas.SetTop(Rect1, CurrentY)
                        Canvas2.Children.Add(Rect1)
                    ElseIf LType(DS) <> jCHANNEL Then
                        If LType(DS) = jARCH Then
                            ' Arch siblings are drawn by DrawArchSection with the relative angle
                            ' A1 and True as the sixth argument, unlike the upstream and
                            ' downstream arch sections, which pass False.
                            DrawArchSection(DS, 0, PLen, tCD, Wd, A1, True, "plus", DoConduit)
                        Else
                            Dim Ellipse2 = New Ellipse()

                            If DoConduit Then
                                Ellipse2.Fill = System.Windows.Media.Brushes.LightGray
                                Ellipse2.Stroke = System.Windows.Media.Brushes.Gray
                                Ellipse2.StrokeThickness = 2
                            Else
                                Ellipse2.Stroke = LineColor
                                Ellipse2.StrokeThickness = 2
                            End If
                            If A1 > 0 And Not ProfReversed Or A1 < 0 And ProfReversed Then
                                Ellipse2.Fill = Nothing
                                Ellipse2.StrokeDashArray = LineDashArray
                                Ellipse2.StrokeThickness = 1
                            End If
                            Ellipse2.Height = (MainMod.EndY - CurrentY)
                            Ellipse2.Width = Math.Abs(MainMod.EndX - CurrentX)
                            Canvas.SetLeft(Ellipse2, CurrentX - (Ellipse2.Width * 0.5))
                            Canvas.SetTop(Ellipse2, CurrentY)
                            Canvas2.Children.Add(Ellipse2)
                        End If
                    End If
                End If
            Next DS

        End If

        'Draw Scale Labels
        Dim SumX As Integer = 0
        ' Legend row. SumX0 is the grid's left station, or the right one when reversed, stored as
        ' an Integer. SumX is the pixel offset of the next entry.
        Dim SumX0 As Integer = BeginX
        If ProfReversed Then
            SumX0 = BeginX + (kay * ScaleX)
        End If

        'Display GROUND vs EG vs HG label
        If GroundON Then
            ' Each entry is a 50 px sample line, a 10 px gap, the label and 20 px more, so a 60 px
            ' label moves SumX by 140. The row sits 2.5 label heights below the bottom axis.
            Dim lSize As Size
            lbl1 = New Label()
            ' The existing-surface entry comes first when shown, followed by the proposed or level
            ' ground entry.
            If SurfaceONEx = True Then
                'Display TIN Surface Exist
                lbl1.Content = "TIN Surface Exist"
                lbl1.Foreground = System.Windows.Media.Brushes.Black
                lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl1.FontSize = 12
                lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                lSize = lbl1.DesiredSize

                CurrentX = XCanvas2(SumX0)
                CurrentY = YCanvas2(BeginY) + (2.5 * lSize.Height)
                MainMod.EndX = XCanvas2(SumX0) + 50
                MainMod.EndY = CurrentY

                Canvas.SetLeft(lbl1, MainMod.EndX + 10)
                Canvas.SetTop(lbl1, CurrentY - (0.5 * lSize.Height))
                Canvas2.Children.Add(lbl1)

                SumX = SumX + 50 + 10 + (1 * lSize.Width) + 20

                Dim pathX1 As Path = New Path()
                sData = ""
                pathX1.Stroke = TINColorEx
                pathX1.StrokeThickness = 2
                pathX1.StrokeDashArray = LineDashArray
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                pathX1.Data = System.Windows.Media.Geometry.Parse(sData)
                Canvas2.Children.Add(pathX1)
            End If

            lbl1 = New Label()
            If SurfaceON Then
                lbl1.Content = "TIN Surface Proposed"
            Else
                lbl1.Content = "Grnd Surface"
            End If
            lbl1.Foreground = System.Windows.Media.Brushes.Black
            lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
            lbl1.FontSize = 12
            lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
            lSize = lbl1.DesiredSize

            CurrentX = XCanvas2(SumX0) + SumX
            CurrentY = YCanvas2(BeginY) + (2.5 * lSize.Height)
            MainMod.EndX = XCanvas2(SumX0) + 50 + SumX
            MainMod.EndY = CurrentY

            Canvas.SetLeft(lbl1, MainMod.EndX + 10)
            Canvas.SetTop(lbl1, CurrentY - (0.5 * lSize.Height))
            Canvas2.Children.Add(lbl1)

            SumX = SumX + 50 + 10 + (1 * lSize.Width) + 20

            Dim path2Y As Path = New Path()
            sData = ""
            path2Y.Stroke = System.Windows.Media.Brushes.DarkGreen
            path2Y.StrokeThickness = 2
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            path2Y.Data = System.Windows.Media.Geometry.Parse(sData)
            Canvas2.Children.Add(path2Y)


            ' The channel design depth entry appears only with a proposed surface and a channel
            ' line, the same conditions under which the dashed design line is drawn.
            If SurfaceON Then
                If LType(LNo) = jCHANNEL Then
                    lbl1 = New Label()
                    lbl1.Content = "Channel Design Depth"
                    lbl1.Foreground = System.Windows.Media.Brushes.Black
                    lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
                    lbl1.FontSize = 12
                    lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    lSize = lbl1.DesiredSize

                    CurrentX = XCanvas2(SumX0) + SumX
                    CurrentY = YCanvas2(BeginY) + (2.5 * lSize.Height)
                    MainMod.EndX = XCanvas2(SumX0) + 50 + SumX
                    MainMod.EndY = CurrentY

                    Canvas.SetLeft(lbl1, MainMod.EndX + 10)
                    Canvas.SetTop(lbl1, CurrentY - (0.5 * lSize.Height))
                    Canvas2.Children.Add(lbl1)

                    Dim path3Y As Path = New Path()

                    sData = ""
                    path3Y.Stroke = System.Windows.Media.Brushes.DarkGreen
                    path3Y.StrokeThickness = 1
                    path3Y.StrokeDashArray = LineDashArray
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    path3Y.Data = System.Windows.Media.Geometry.Parse(sData)
                    Canvas2.Children.Add(path3Y)

                    SumX = SumX + 50 + 10 + (1 * lSize.Width) + 20
                End If
            End If
        End If

        ' HGL and EGL entries appear whenever results are current and the lines are enabled,
        ' whether or not this line has flow.
        If ResultsAreCurrent Then


            If ProfHGLOn Then

                lbl1 = New Label()

                'Display HGL
                lbl1.Content = "HGL"

                ' When the RtnP test passes, the return period is appended: 10 gives "HGL -
                ' 10-yr".
                If Val(RtnP > 0) <> 0 Then
                    lbl1.Content = lbl1.Content & " - " & RtnP.ToString & "-yr"
                End If

                lbl1.Foreground = System.Windows.Media.Brushes.Black
                lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl1.FontSize = 12
                lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim lSize = lbl1.DesiredSize

                CurrentX = XCanvas2(SumX0) + SumX
                CurrentY = YCanvas2(BeginY) + (2.5 * lSize.Height)
                MainMod.EndX = XCanvas2(SumX0) + 50 + SumX
                MainMod.EndY = CurrentY

                Canvas.SetLeft(lbl1, MainMod.EndX + 10)
                Canvas.SetTop(lbl1, CurrentY - (0.5 * lSize.Height))
                Canvas2.Children.Add(lbl1)

                Dim path4Y As Path = New Path()
                sData = ""
                path4Y.Stroke = System.Windows.Media.Brushes.DodgerBlue
                path4Y.StrokeThickness = 2
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                path4Y.Data = System.Windows.Media.Geometry.Parse(sData)
                Canvas2.Children.Add(path4Y)

                SumX = SumX + 50 + 10 + (1 * lSize.Width) + 20

            End If
            If LineEGLOn Then
                'Display EGL
                lbl1 = New Label()
                lbl1.Content = "EGL"
                lbl1.Foreground = System.Windows.Media.Brushes.Black
                lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl1.FontSize = 12
                lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim lSize = lbl1.DesiredSize

                CurrentX = XCanvas2(SumX0) + SumX
                CurrentY = YCanvas2(BeginY) + (2.5 * lSize.Height)
                MainMod.EndX = XCanvas2(SumX0) + 50 + SumX
                MainMod.EndY = CurrentY

                Canvas.SetLeft(lbl1, MainMod.EndX + 10)
                Canvas.SetTop(lbl1, CurrentY - (0.5 * lSize.Height))
                Canvas2.Children.Add(lbl1)

                Dim path5Y As Path = New Path()
                sData = ""
                path5Y.Stroke = System.Windows.Media.Brushes.Black
                path5Y.StrokeThickness = 1
                path5Y.StrokeDashArray = LineDashArray
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                path5Y.Data = System.Windows.Media.Geometry.Parse(sData)
                Canvas2.Children.Add(path5Y)

                SumX = SumX + 50 + 10 + (1 * lSize.Width) + 20

            End If
        End If

        ' Crossing legend: a fixed 18 × 36 px symbol in the crossing's shape.
        If Crossing.Exist Then

            If Crossing.Exist And Crossing.ConflictX <> 0 And Crossing.ConflictY <> 0 And Crossing.ConflictZ <> 0 Then

                Select Case Crossing.Shape
                    Case jCIRCULAR

                        Dim Conflict1 = New Ellipse()
                        Conflict1.Fill = System.Windows.Media.Brushes.WhiteSmoke
                        Conflict1.Stroke = LineColor
                        Conflict1.StrokeThickness = 2

                        Conflict1.Height = 36
                        Conflict1.Width = 18

                        CurrentX = XCanvas2(SumX0) + SumX
                        CurrentY = YCanvas2(BeginY) + 32
                        MainMod.EndX = XCanvas2(SumX0) + 50 + SumX
                        MainMod.EndY = CurrentY

                        Canvas.SetLeft(Conflict1, CurrentX + (Conflict1.Width * 0.5))
                        Canvas.SetTop(Conflict1, MainMod.EndY)
                        Canvas2.Children.Add(Conflict1)
                    Case jRECTANGULAR
                        'Rectangular Crossing Line
                        Dim Conflict1 = New Rectangle()
                        Conflict1.Fill = System.Windows.Media.Brushes.WhiteSmoke
                        Conflict1.Stroke = LineColor
                        Conflict1.StrokeThickness = 2
                        Conflict1.RadiusX = 4
                        Conflict1.RadiusY = Conflict1.RadiusX
                        Conflict1.Height = 36
                        Conflict1.Width = 18

                        CurrentX = XCanvas2(SumX0) + SumX
                        CurrentY = YCanvas2(BeginY) + 32
                        MainMod.EndX = XCanvas2(SumX0) + 50 + SumX
                        MainMod.EndY = CurrentY

                        Canvas.SetLeft(Conflict1, CurrentX + (Conflict1.Width * 0.5))
                        Canvas.SetTop(Conflict1, MainMod.EndY)
                        Canvas2.Children.Add(Conflict1)
                End Select

                'Display Crossing Label
                lbl1 = New Label()
                lbl1.Content = "Crossing"
                ' The label shows the crossing's Id when set, otherwise "Crossing". It sits 35 px
                ' right of the entry start.
                If Crossing.Id <> "" Then
                    lbl1.Content = Crossing.Id
                End If

                lbl1.Foreground = System.Windows.Media.Brushes.Black
                lbl1.FontFamily = New System.Windows.Media.FontFamily("Arial")
                lbl1.FontSize = 12
                lbl1.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                Dim lSize = lbl1.DesiredSize

                CurrentX = XCanvas2(SumX0) + SumX
                CurrentY = YCanvas2(BeginY) + (2.5 * lSize.Height)
                MainMod.EndX = XCanvas2(SumX0) + SumX
                MainMod.EndY = CurrentY

                Canvas.SetLeft(lbl1, MainMod.EndX + 35)
                Canvas.SetTop(lbl1, CurrentY - (0.5 * lSize.Height))
                Canvas2.Children.Add(lbl1)
                ' The crossing entry advances SumX by a fixed 110 px instead of by its measured
                ' width.
                SumX = SumX + 110
            End If
        End If
    End Sub
End Class
