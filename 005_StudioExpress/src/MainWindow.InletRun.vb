' Handles the inlet page of the main window: running an inlet calculation, clearing an inlet,
' copying one inlet's data to another, and panning or switching views on the inlet drawing canvas.
' Every handler works on the inlet selected by InNo, reading and writing the per-inlet arrays
' indexed by it. ButInOk_Click checks the geometry by inlet type and picks the flows to run from
' InMethod. It then calls ComputeInlet once per flow and copies each successful result from slot 0
' of the result arrays into slots 1 to imax, before refreshing the grids and the plot. The canvas
' handlers share pan state: IsPanningSurface, StartX/StartY and the Orig extents are set on mouse
' down, used on move and ended on mouse up.
Imports System.Math
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Checks the selected inlet's inputs, then computes one result point per flow. Each failed
    ''' check resets the bad field to 0, shows a message and leaves before any result array is
    ''' touched, so only the first bad field is reported per click.
    ''' </summary>
    Private Sub ButInOk_Click(sender As Object, e As RoutedEventArgs) Handles ButInOk.Click

        ' Inltype 0 is the state ClearInlet leaves, so an inlet with no type chosen cannot be run.
        If Inltype(InNo) = 0 Then
            Msg = "Please choose an Inlet"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' Marks results stale up front, so any early exit below leaves the inlet flagged as not
        ' calculated.
        InCurrentCalc(InNo) = False

        ' A blank ID gets a default such as "Inlet 3" for InNo 3, and the input grid is refreshed
        ' to show it.
        If InId(InNo) = "" Then
            InId(InNo) = "Inlet " & InNo.ToString
            UpdateInInputGrid()
        End If

        Dim imax As Integer             ' Max number of iterations
        Dim Incr As Single
        Dim z As Single
        Dim V As Single

        ' Types 1 to 3 share the gutter checks. Types 4 and 5 force Sw equal to Sx, so they have
        ' no separate gutter cross slope.
        Select Case Inltype(InNo)
            Case 1, 2, 3
                ' Type 2 skips the length and throat checks; types 1 and 3 need both.
                If Not Inltype(InNo) = 2 Then
                    If InL(InNo) <= 0.0 Then
                        InL(InNo) = 0
                        Msg = "Inlet Length must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                    If InTh(InNo) <= 0.0 Then
                        InTh(InNo) = 0
                        Msg = "Inlet Throat Height must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                End If
                ' Types 2 and 3 carry grate dimensions. The open area is required only when InlSag
                ' is 1; with any other InlSag value a zero area passes.
                If Inltype(InNo) > 1 Then
                    If GArea(InNo) <= 0 And InlSag(InNo) = 1 Then
                        GArea(InNo) = 0
                        Msg = "Grate's clear Open Area must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                    If GtW(InNo) <= 0.0 Then
                        GtW(InNo) = 0
                        Msg = "Grate Width must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                    If GtL(InNo) <= 0.0 Then
                        GtL(InNo) = 0
                        Msg = "Grate Length must be > 0"
                        MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Sub
                    End If
                End If
                If InSx(InNo) <= 0.0 Then
                    InSx(InNo) = 0
                    Msg = "Cross-slope Sx, must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                If InSw(InNo) <= 0.0 Then
                    InSw(InNo) = 0
                    Msg = "Cross-slope Sw, must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                If InGw(InNo) <= 0.0 Then
                    InGw(InNo) = 0
                    Msg = "Gutter Width must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                ' A zero depression is derived from the two cross slopes over the gutter width,
                ' (Sw - Sx) * Gw, scaled by InchesPerFt. With Sw 0.08, Sx 0.02 and Gw 2, V is
                ' 0.12, which becomes 1.44 if InchesPerFt is 12. When Sw equals Sx it stays 0, and
                ' a nonzero entered value is always kept.
                If DepInl(InNo) = 0.0 And InSw(InNo) <> InSx(InNo) Then
                    V = InSw(InNo) * InGw(InNo)              'Cross slope Area
                    V -= (InSx(InNo) * InGw(InNo))           'Cross slope Area
                    DepInl(InNo) = V * InchesPerFt
                End If
            Case 4        'Slotted Inlet
                ' Slotted inlets take their gutter slope Sw from Sx and are checked only for Sx,
                ' length and throat height.
                InSw(InNo) = InSx(InNo)
                If InSx(InNo) <= 0.0 Then
                    InSx(InNo) = 0
                    Msg = "Cross-slope Sx, must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                If InL(InNo) <= 0.0 Then
                    InL(InNo) = 0
                    Msg = "Inlet Length must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                If InTh(InNo) <= 0.0 Then
                    InTh(InNo) = 0
                    Msg = "Inlet Throat Height must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
            Case 5         'Combo Inlet
                InSw(InNo) = InSx(InNo)
                If InSx(InNo) <= 0.0 Then
                    InSx(InNo) = 0
                    Msg = "Cross-slope Sx, must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                ' As for types 2 and 3, the open area is only required when InlSag is 1.
                If GArea(InNo) <= 0 And InlSag(InNo) = 1 Then
                    GArea(InNo) = 0
                    Msg = "Grate's clear Open Area must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                If GtW(InNo) <= 0.0 Then
                    GtW(InNo) = 0
                    Msg = "Grate Width must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                If GtL(InNo) <= 0.0 Then
                    GtL(InNo) = 0
                    Msg = "Grate Length must be > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
        End Select
        ' Negative slopes are clamped to 0 first, so on grade a negative slope is reported by the
        ' check below rather than used. When InlSag is 1 the longitudinal slope is always forced
        ' to 0. An InlSag value other than 0 or 1 skips both branches.
        If InGs(InNo) < 0.0 Then InGs(InNo) = 0
        If InlSag(InNo) = 1 Then
            InGs(InNo) = 0.0
        ElseIf InlSag(InNo) = 0 And InGs(InNo) = 0.0 Then
            Msg = "Inlets On Grade must have positive longitudinal gutter slope"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If
        ' A GutterNv outside the open range 0 to 1 falls back to DGutterNv, and a Clog outside 0
        ' to just under 100 is reset to 0; neither case is reported to the user.
        If GutterNv(InNo) <= 0.0 Or GutterNv(InNo) >= 1.0 Then GutterNv(InNo) = DGutterNv
        If Clog(InNo) < 0.0 Or Clog(InNo) >= 100.0 Then Clog(InNo) = 0.0

        Select Case InMethod(InNo)

            Case 0    ' user selects to input calculations using q increment
                ' In auto-step mode InQIncr acts as the depth limit that ends the flow sweep
                ' below, not as a flow step. Values under 1 get a default of 150 in metric or 6
                ' otherwise, which is also written to row 21 of the input grid.
                If InQIncr(InNo) < 1 Then
                    If GoMetric Then
                        InInputGrid.Item(21, 0) = "150"
                        InQIncr(InNo) = 150
                    Else
                        InInputGrid.Item(21, 0) = "6"
                        InQIncr(InNo) = 6
                    End If
                End If
                NPointsIn(InNo) = 1
            ' Calculate values for range of flows (and tailwater) based on maximum and user supplied increment

            Case 1    ' User selects to input a specific q
                ' The known Q is entered in InQMin and mirrored to InQMax, which the run below
                ' uses as its single flow.
                InQMax(InNo) = InQMin(InNo)
                If InQMax(InNo) <= 0.0 Then
                    Msg = "Known Q must > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
                NPointsIn(InNo) = 1
            ' Calculate the individual flows listed in inUserQ

            Case 2
                ' Scans the discharge table for its largest entry and its smallest positive entry;
                ' 100000 is a start value that any smaller positive entry replaces. For example,
                ' entries 0, 5, 2 give a max of 5 and a min of 2. If no entry is positive, the
                ' range and increment are zeroed and the run stops.
                InQMax(InNo) = 0
                InQMin(InNo) = 100000
                For SharedIndex = 1 To MaxUserQs          ' user selects to input a table of qs
                    If InUserQs(SharedIndex, InNo) > InQMax(InNo) Then InQMax(InNo) = InUserQs(SharedIndex, InNo)
                    If InUserQs(SharedIndex, InNo) < InQMin(InNo) And InUserQs(SharedIndex, InNo) > 0 Then InQMin(InNo) = InUserQs(SharedIndex, InNo)
                Next SharedIndex
                If InQMax(InNo) <= 0 Then
                    InQMax(InNo) = 0
                    InQMin(InNo) = 0
                    InQIncr(InNo) = 0
                    Msg = "Undefined Qs" & Chr(13) & "Please check Discharge Table"
                    MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)
                    Exit Sub
                End If
        End Select

        Cursor = Cursors.Wait
        ErrorCalcStop = False
        ' Clears slots 1 to MaxPts only. Slot 0 is read back after each ComputeInlet call as the
        ' result for the flow just computed.
        For SharedIndex = 1 To MaxPts              ' Input Array
            CapturedFlow(InNo, SharedIndex) = 0
            FlowBypass(InNo, SharedIndex) = 0
            InletSpread(InNo, SharedIndex) = 0    ' u/s Spread
            GutterSpread(InNo, SharedIndex) = 0    ' Downstream Spread
            InletDepth(InNo, SharedIndex) = 0     ' Flow depth at u/s inlet
            GutterDepth(InNo, SharedIndex) = 0    ' Flow Depth at downstream end of inlet
            QIn(InNo, SharedIndex) = 0    ' Allowable inlet flow
        Next
        ErrorCalcStop = False
        InCurrentCalc(InNo) = False
        imax = 0
        Incr = 0
        ' z is the flow step taken from DQIncr. V climbs from 0 by that step, so the first flow
        ' tried is DQIncr itself.
        z = DQIncr
        V = 0
        Select Case InMethod(InNo)
            Case 0     'Auto Step
                imax = 0
                ' Each successful ComputeInlet adds a point. The sweep ends when the upstream
                ' depth reaches InQIncr / InchesPerFt (0.5 for InQIncr 6 if InchesPerFt is 12),
                ' when MaxPts points exist, or at the first failed flow; a failure keeps the
                ' points already found. ErrorCalcStop is cleared on failure so it does not block
                ' the next run.
                Do
                    V = V + z
                    ComputeInlet(V)
                    If Not ErrorCalcStop Then
                        InCurrentCalc(InNo) = True
                        imax += 1
                        QIn(InNo, 0) = V
                        QIn(InNo, imax) = QIn(InNo, 0)           ' Allowable inlet flow
                        CapturedFlow(InNo, imax) = CapturedFlow(InNo, 0)             ' Flow in gutter
                        FlowBypass(InNo, imax) = FlowBypass(InNo, 0)           ' Bypass at u/s end of unit
                        InletSpread(InNo, imax) = InletSpread(InNo, 0)           ' Allowable inlet spread
                        GutterSpread(InNo, imax) = GutterSpread(InNo, 0)         ' Flow spread at u/s end of unit
                        InletDepth(InNo, imax) = InletDepth(InNo, 0)     ' Flow Depth at u/s end of inlet
                        GutterDepth(InNo, imax) = GutterDepth(InNo, 0)   ' Flow Depth at d/s end of inlet
                        If InletDepth(InNo, 0) >= (InQIncr(InNo) / InchesPerFt) Or (imax >= MaxPts) Then Exit Do
                        ' InletDepth is normally same as GutterDepth for our inlets. This is better check as we don't always go downstream
                    Else
                        ErrorCalcStop = False
                        InCurrentCalc(InNo) = imax > 0
                        NPointsIn(InNo) = imax
                        Exit Do
                    End If
                Loop
                ' The first and last swept flows become the range. With no points, both read the 0
                ' that was cleared above.
                InQMin(InNo) = QIn(InNo, 1)
                InQMax(InNo) = QIn(InNo, Math.Max(imax, 1))
            Case 1     ' QKnown
                ' Runs a single flow, stored as point 1 on success.
                QIn(InNo, 0) = InQMax(InNo)
                imax = 1
                ComputeInlet(QIn(InNo, 0))
                If Not ErrorCalcStop Then
                    InCurrentCalc(InNo) = True
                    QIn(InNo, imax) = QIn(InNo, 0)           ' Allowable inlet flow
                    CapturedFlow(InNo, imax) = CapturedFlow(InNo, 0)             ' Flow in gutter
                    FlowBypass(InNo, imax) = FlowBypass(InNo, 0)           ' Bypass at u/s end of unit
                    InletSpread(InNo, imax) = InletSpread(InNo, 0)           ' Allowable inlet spread
                    GutterSpread(InNo, imax) = GutterSpread(InNo, 0)         ' Flow spread at u/s end of unit
                    InletDepth(InNo, imax) = InletDepth(InNo, 0)     ' Flow Depth at u/s end of inlet
                    GutterDepth(InNo, imax) = GutterDepth(InNo, 0)   ' Flow Depth at d/s end of inlet
                Else
                    ErrorCalcStop = False
                    InCurrentCalc(InNo) = False
                End If
                ' The range collapses to the single flow and the increment is zeroed.
                InQMin(InNo) = InQMax(InNo)
                InQIncr(InNo) = 0
            Case 2    'Calculate results for Discharge Table of Qs
                ' Walks the table in order and skips non-positive entries without counting them,
                ' so points are packed: entries 3, 0, 7 give points 1 and 2. The first failing
                ' flow ends the walk and keeps the earlier points.
                Dim QNo As Integer = 0
                imax = 0
                Do While QNo < MaxUserQs
                    ' Reads entry QNo+1 before incrementing QNo, so entries 1 to MaxUserQs are
                    ' visited.
                    Dim UserQ As Single = InUserQs(QNo + 1, InNo)
                    QNo += 1
                    If UserQ > 0.0 Then
                        QIn(InNo, 0) = UserQ
                        ComputeInlet(UserQ)
                        If Not ErrorCalcStop Then
                            InCurrentCalc(InNo) = True
                            imax = imax + 1
                            QIn(InNo, imax) = QIn(InNo, 0)
                            CapturedFlow(InNo, imax) = CapturedFlow(InNo, 0)
                            FlowBypass(InNo, imax) = FlowBypass(InNo, 0)
                            InletSpread(InNo, imax) = InletSpread(InNo, 0)
                            GutterSpread(InNo, imax) = GutterSpread(InNo, 0)
                            InletDepth(InNo, imax) = InletDepth(InNo, 0)
                            GutterDepth(InNo, imax) = GutterDepth(InNo, 0)
                        Else
                            ErrorCalcStop = False
                            InCurrentCalc(InNo) = imax > 0
                            NPointsIn(InNo) = imax
                            Exit Do
                        End If
                    End If
                Loop
        End Select

        ' In every method imax is the number of stored points. The clamp keeps the count within
        ' the MaxPts slots.
        NPointsIn(InNo) = imax
        If NPointsIn(InNo) > MaxPts Then NPointsIn(InNo) = MaxPts

        Cursor = Cursors.Arrow
        ' Refreshes both grids, then plots point 1; the output-grid selection handler picks other
        ' points. It also clears the IsEditingSurface flag that panning sets.
        UpdateInInputGrid()
        UpdateInOutputGrid()
        UpdateInPlotData(1)
        IsEditingSurface = False

        PlotDirectorIn()
    End Sub

    ''' <summary>
    ''' Only remembers which inlet to copy, and does nothing until the window is loaded. Nothing is
    ''' copied until paste, so edits made to the source before pasting are included.
    ''' </summary>
    Private Sub MenuCopyInList_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyInList.Click
        If Not Me.IsLoaded Then Exit Sub
        CopyInNo = InNo
        MenuPasteInList.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Resets every input and result of the selected inlet to zero or blank, including the user Q
    ''' table from entry 0. It then sets INeedSaved and refreshes the grids, list and plot. A
    ''' cleared inlet has Inltype 0, so ButInOk_Click rejects it until a type is chosen; its
    ''' GutterNv of 0 is replaced by DGutterNv at the next run.
    ''' </summary>
    Sub ClearInlet()
        InId(InNo) = ""
        InCurrentCalc(InNo) = False
        NPointsIn(InNo) = 0
        Inltype(InNo) = 0
        InL(InNo) = 0
        InGs(InNo) = 0
        InSw(InNo) = 0
        InSx(InNo) = 0
        InTh(InNo) = 0
        InGw(InNo) = 0
        GArea(InNo) = 0
        GtL(InNo) = 0
        GtW(InNo) = 0
        InlSag(InNo) = 0
        DepInl(InNo) = 0
        GutterNv(InNo) = 0
        Clog(InNo) = 0
        InMethod(InNo) = 0
        InQMin(InNo) = 0
        InQMax(InNo) = 0
        InQIncr(InNo) = 0
        For SharedIndex = 0 To MaxUserQs
            InUserQs(SharedIndex, InNo) = 0
            InUserQsID(SharedIndex, InNo) = ""
        Next
        For SharedIndex = 1 To MaxPts
            QIn(InNo, SharedIndex) = 0
            CapturedFlow(InNo, SharedIndex) = 0
            FlowBypass(InNo, SharedIndex) = 0
            InletSpread(InNo, SharedIndex) = 0
            GutterSpread(InNo, SharedIndex) = 0
            InletDepth(InNo, SharedIndex) = 0
            GutterDepth(InNo, SharedIndex) = 0
        Next SharedIndex
        INeedSaved = True
        UpdateInInputGrid()
        UpdateInOutputGrid()
        UpdateInList()
        IsEditingSurface = False
        PlotDirectorIn()
    End Sub

    ''' <summary>
    ''' Clears without the confirmation that ButInClr_Click asks for.
    ''' </summary>
    Private Sub MenuClearInList_Click(sender As Object, e As RoutedEventArgs) Handles MenuClearInList.Click
        ClearInlet()
    End Sub

    ''' <summary>
    ''' Only an explicit Yes clears. The "#0" format gives a prompt such as "Clear data for Inlet
    ''' 3?".
    ''' </summary>
    Private Sub ButInClr_Click(sender As Object, e As RoutedEventArgs) Handles ButInClr.Click
        Msg = "Clear data for Inlet " & Format(InNo, "#0") & "?"
        Dim Answer = MessageBox.Show(Msg, "Delete Inlet Data", MessageBoxButton.YesNo, MessageBoxImage.Question)
        Select Case Answer
            Case MessageBoxResult.No
                Exit Sub
            Case MessageBoxResult.Yes
                ClearInlet()
        End Select
    End Sub

    ''' <summary>
    ''' Copies inputs from the inlet remembered by MenuCopyInList_Click into the selected one. A
    ''' source outside 1 to Max, or one equal to the target, does nothing.
    ''' </summary>
    Private Sub MenuPasteInList_Click(sender As Object, e As RoutedEventArgs) Handles MenuPasteInList.Click

        If CopyInNo < 1 Or CopyInNo > Max Then Exit Sub
        If CopyInNo = InNo Then Exit Sub

        InId(InNo) = InId(CopyInNo)
        InCurrentCalc(InNo) = InCurrentCalc(CopyInNo)
        NPointsIn(InNo) = NPointsIn(CopyInNo)
        Inltype(InNo) = Inltype(CopyInNo)
        InL(InNo) = InL(CopyInNo)
        InGs(InNo) = InGs(CopyInNo)
        InSw(InNo) = InSw(CopyInNo)
        InSx(InNo) = InSx(CopyInNo)
        InTh(InNo) = InTh(CopyInNo)
        InGw(InNo) = InGw(CopyInNo)
        GArea(InNo) = GArea(CopyInNo)
        GtL(InNo) = GtL(CopyInNo)
        GtW(InNo) = GtW(CopyInNo)
        InlSag(InNo) = InlSag(CopyInNo)
        DepInl(InNo) = DepInl(CopyInNo)
        GutterNv(InNo) = GutterNv(CopyInNo)
        Clog(InNo) = Clog(CopyInNo)
        InMethod(InNo) = InMethod(CopyInNo)
        InQMin(InNo) = InQMin(CopyInNo)
        InQMax(InNo) = InQMax(CopyInNo)
        InQIncr(InNo) = InQIncr(CopyInNo)
        ' Copies table entries 1 to MaxUserQs; entry 0 of the target keeps its value.
        For SharedIndex = 1 To MaxUserQs
            InUserQsID(SharedIndex, InNo) = InUserQsID(SharedIndex, CopyInNo)
            InUserQs(SharedIndex, InNo) = InUserQs(SharedIndex, CopyInNo)
        Next
        ' Results are not carried over: the copied calc flag and point count are overwritten and
        ' the result slots cleared, so the target must be run again with ButInOk.
        InCurrentCalc(InNo) = False
        NPointsIn(InNo) = 0
        For SharedIndex = 1 To MaxPts             ' InputArray
            QIn(InNo, SharedIndex) = 0
            CapturedFlow(InNo, SharedIndex) = 0
            FlowBypass(InNo, SharedIndex) = 0
            InletSpread(InNo, SharedIndex) = 0    ' u/s Spread
            GutterSpread(InNo, SharedIndex) = 0    ' Downstream Spread
            InletDepth(InNo, SharedIndex) = 0     ' Flow depth at u/s inlet
            GutterDepth(InNo, SharedIndex) = 0    ' Flow Depth at downstream end of inlet
        Next
        UpdateInInputGrid()
        UpdateInOutputGrid()
        UpdateInList()
        PlotDirectorIn()
        ' Each copy allows one paste. The menu is disabled and CopyInNo reset to 0, a value the
        ' range check above rejects.
        MenuPasteInList.IsEnabled = False
        CopyInNo = 0
        INeedSaved = True
    End Sub

    ''' <summary>
    ''' Grid rows are 0-based and points 1-based, so selecting row 0 plots point 1. With a multi-row
    ''' selection, the bottom row is used.
    ''' </summary>
    Private Sub InOutputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles InOutputGrid.SelectionChanged
        Dim z As Integer = InOutputGrid.Selection.BottomRow
        UpdateInPlotData(z + 1)
        PlotDirectorIn()
    End Sub

    ''' <summary>
    ''' Ignored in rating mode and on right-button presses. A hit on a named TextBlock switches
    ''' which view of a diagram is drawn. A hit on bare canvas starts a pan by saving the press
    ''' point and the current plot extents.
    ''' </summary>
    Private Sub CanvasIn_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles CanvasIn.MouseDown
        ' Begin dragging the map.
        If BtnInRating.IsChecked Then Exit Sub
        ' RightButton is a MouseButtonState, which is nonzero when pressed.
        If Mouse.RightButton Then Exit Sub
        MousePoint = Mouse.GetPosition(CanvasIn)
        ' HitTest returns Nothing when no visual is under the point. Reading VisualHit then
        ' throws, and the Catch just clears result.
        result = VisualTreeHelper.HitTest(CanvasIn, MousePoint)
        Try

            ' If Result.VisualHit = TextBlock, Then this is the name displayed on the canvas
            If result.VisualHit.GetType Is GetType(TextBlock) Then
                Dim CanvasName As String = result.VisualHit.GetValue(FrameworkElement.NameProperty)
                Select Case CanvasName         ' of box clicked
                    Case "Inlet"      ' these just redraw the clicked view
                        InletView = True
                        PlotInSec()
                    Case "Gutter"
                        InletView = False
                        PlotInSec()
                    Case "CurbDiagram"
                        InletCurbView = 0
                        PlotCurbInletDiagram()
                    Case "GutterDiagram"
                        InletCurbView = 1
                        PlotCurbInletDiagram()
                    Case "DropCurbPlan"
                        InletDropCurbView = 0
                        PlotDropCurbDiagram()
                    Case "DropCurbSection"
                        InletDropCurbView = 1
                        PlotDropCurbDiagram()
                    Case "DropGratePlan"
                        InletDropGrateView = 0
                        PlotDropGrateDiagram()
                    Case "DropGrateSection"
                        InletDropGrateView = 1
                        PlotDropGrateDiagram()
                End Select
            ElseIf result.VisualHit.GetType Is GetType(Canvas) Then
                ' start panning the canvas
                CanvasIn.Cursor = Cursors.ScrollAll
                ' The saved extents are the base that every MouseMove offset is applied to.
                IsPanningSurface = True
                StartX = MousePoint.X
                StartY = MousePoint.Y
                OrigxMax = xMax3
                OrigxMin = xMin3
                OrigyMax = yMax3
                OrigyMin = yMin3
            End If
        Catch
            result = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' While panning, shifts the plot window by the world-coordinate distance moved since the
    ''' press. Both ends of each axis move by the same amount, so the span is unchanged: extents 0
    ''' to 10 with Dx 2 give -2 to 8, and the content follows the cursor. Subtracting from the
    ''' original extents, rather than the current ones, keeps repeated moves from accumulating.
    ''' </summary>
    Private Sub CanvasIn_MouseMove(sender As Object, e As MouseEventArgs) Handles CanvasIn.MouseMove
        If BtnInRating.IsChecked Then Exit Sub
        MousePoint = Mouse.GetPosition(CanvasIn)
        ' Keep panning the surface.
        If IsPanningSurface Then
            IsEditingSurface = True

            ' Get the change in world coordinates.
            Dx = XWorld3(MousePoint.X) - XWorld3(StartX)
            Dy = YWorld3(MousePoint.Y) - YWorld3(StartY)

            ' Translate the world coordinates back into pixels and display the results.
            xMin3 = OrigxMin - Dx
            xMax3 = OrigxMax - Dx
            yMin3 = OrigyMin - Dy
            yMax3 = OrigyMax - Dy

            PlotInSec()
        End If
    End Sub
    ''' <summary>
    ''' Ends any pan when the button is released, whether or not a pan was started.
    ''' </summary>
    Private Sub CanvasIn_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles CanvasIn.MouseUp
        ' Stop editing.
        IsPanningSurface = False
        CanvasIn.Cursor = Cursors.Arrow
    End Sub

End Class
