' Validates the inputs of the channel selected by ChannelNumber, builds its table of results, and
' manages that channel's output grid, clearing and copying. Every routine here works on one slot
' of shared per-channel arrays indexed by ChannelNumber, so that index must be set before any
' handler runs. ButChOk_Click checks geometry and discharge inputs, calls ComputeChCoords once,
' then calls ComputeChannel once per point, reading each result from row 0 of the result tables
' and copying it into rows 1 to PtCount. ErrorCalcStop is the shared failure signal for those
' calls, and ChCurrentCalc records whether a channel holds a usable result.
Imports System.Windows
Imports System.Windows.Input
Imports System.Math
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Runs in a fixed order: clear the current flag, default the name, reject bad geometry, derive
    ''' the discharge range for the chosen method, then compute. Any Exit Sub during validation
    ''' leaves ChCurrentCalc False and the earlier result rows untouched, because the rows are only
    ''' zeroed after all checks pass.
    ''' </summary>
    Private Sub ButChOk_Click(sender As Object, e As RoutedEventArgs) Handles ButChOk.Click
        ' fix problem of current flag
        ChCurrentCalc(ChannelNumber) = False

        ' An empty name gets a default such as "Channel 3" for ChannelNumber 3, and the input grid
        ' is refreshed so the new name shows.
        If ChannelId(ChannelNumber) = "" Then
            ChannelId(ChannelNumber) = "Channel " & ChannelNumber.ToString
            UpdateChInputGrid()
        End If

        '''''' check Channel Input data
        If ChType(ChannelNumber) = 2 Or ChType(ChannelNumber) = 3 Then
            ' Types 2 and 3 have no bottom width, so any entered value is forced to zero. Types 0
            ' and 1 must have a positive width.
            ChBWidth(ChannelNumber) = 0.0!
        ElseIf ChBWidth(ChannelNumber) <= 0.0 And (ChType(ChannelNumber) = 0 Or ChType(ChannelNumber) = 1) Then
            Msg = "Bottom Width must be > 0"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' Only types 1 and 2 use side slopes. Negative slopes are raised to zero first, so the
        ' test below refuses only the case where both end up zero. For example, 0 and 2 passes,
        ' while 0 and -1 becomes 0 and 0 and fails. Other types have both slopes zeroed.
        If ChType(ChannelNumber) = 1 Or ChType(ChannelNumber) = 2 Then
            If SideSlopeL(ChannelNumber) < 0.0 Then SideSlopeL(ChannelNumber) = 0.0
            If SideSlopeR(ChannelNumber) < 0.0 Then SideSlopeR(ChannelNumber) = 0.0
            If SideSlopeL(ChannelNumber) <= 0.0 And SideSlopeR(ChannelNumber) <= 0.0 Then
                Msg = "At least one Side Slope must be >= 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
        Else
            SideSlopeL(ChannelNumber) = 0.0
            SideSlopeR(ChannelNumber) = 0.0
        End If

        ' Type 3 is exempt from this depth test and from the n-value test below.
        If ChDepthDia(ChannelNumber) <= 0.0 And ChType(ChannelNumber) <> 3 Then
            Msg = "Depth must be > 0"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' Refuses elevations beyond plus or minus 10000 and exactly zero, so the zero that
        ' ClearChannel leaves cannot pass.
        If Abs(ChInvEl(ChannelNumber)) > 10000 Or ChInvEl(ChannelNumber) = 0 Then
            Msg = "Invalid invert elevation"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' Slope must be strictly positive; zero is refused as well as negatives.
        If ChSlinv(ChannelNumber) <= 0.0 Then
            Msg = "Slope must be > 0"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' The n-value must lie strictly between 0 and 1: 0.013 passes, while 0 and 1.0 fail.
        If (ChannelManningN(ChannelNumber) <= 0 Or ChannelManningN(ChannelNumber) >= 1) And ChType(ChannelNumber) <> 3 Then
            Msg = "Invalid n-value"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ''''''  check Discharge data
        Select Case ChMethod(ChannelNumber)
            ' ChQIncr is the number of depth steps. Values above MaxPts are capped and values
            ' below 1 become 10, which also keeps the later division by ChQIncr away from zero.
            Case 0  ''equal increment
                If ChQIncr(ChannelNumber) > MaxPts Then ChQIncr(ChannelNumber) = MaxPts
                If ChQIncr(ChannelNumber) < 1 Then ChQIncr(ChannelNumber) = 10
                NPointsCh(ChannelNumber) = ChQIncr(ChannelNumber)

            Case 1  ''specified Q
                ' The single specified discharge is held in ChQMin, and ChQMax is set to match
                ' because the compute stage reads ChQMax.
                ChQMax(ChannelNumber) = ChQMin(ChannelNumber)
                NPointsCh(ChannelNumber) = 1

            Case 2  ''known depth
                NPointsCh(ChannelNumber) = 1
                ' The known depth must be strictly below the total depth, so equality is refused
                ' here. A non-positive value is refused after this Select.
                If ChKnownD(ChannelNumber) >= ChDepthDia(ChannelNumber) Then
                    Msg = "Known Depth exceeds Total Depth"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If

            Case 3  ''Arbitrary Qs
                ' ChQMin starts at 100000 so the first positive entry replaces it. Zero and
                ' negative entries never set the minimum and are skipped in the compute loop. For
                ' Qs of 5, 0 and 12, the range becomes 5 to 12.
                ChQMax(ChannelNumber) = 0.0!
                ChQMin(ChannelNumber) = 100000.0!
                For ItemIndex = 1 To MaxUserQs
                    If ChUserQs(ItemIndex, ChannelNumber) > ChQMax(ChannelNumber) Then ChQMax(ChannelNumber) = ChUserQs(ItemIndex, ChannelNumber)
                    If ChUserQs(ItemIndex, ChannelNumber) < ChQMin(ChannelNumber) And ChUserQs(ItemIndex, ChannelNumber) > 0.0 Then ChQMin(ChannelNumber) = ChUserQs(ItemIndex, ChannelNumber)
                Next ItemIndex
                ' If no entry is positive, ChQMax stays at 0, so the range and increment are
                ' zeroed and the run stops.
                If ChQMax(ChannelNumber) <= 0.0 Then
                    ChQMax(ChannelNumber) = 0.0!
                    ChQMin(ChannelNumber) = 0.0!
                    ChQIncr(ChannelNumber) = 0
                    Msg = "Undefined Qs" & vbCr & "Please check Discharge Table"
                    MessageBox.Show(Msg, "Data Error")
                    Exit Sub
                End If

            Case 4 ''Rational
                Dim intQt As Single
                ' Each IDF entry gives one flow: the runoff coefficient times the intensity at
                ' this channel's time of concentration, times RationalKFactor, the entry's scale
                ' factor and DAreaCh. For example, 0.5, 4, 1, 1 and 10 give 20.
                For ItemIndex = 1 To IdfCount
                    ChannelRationalFlowTable(ChannelNumber, ItemIndex) = 0.0!
                    intQt = Intensity(ItemIndex, ChannelTimeOfConcentration(ChannelNumber)) ''from MainMod
                    ChannelRationalFlowTable(ChannelNumber, ItemIndex) = (ChannelRunoffCoefficient(ChannelNumber) * intQt * RationalKFactor * IdfScaleFactor(ItemIndex) * DAreaCh(ChannelNumber))
                Next ItemIndex

                ' The range is found the same way as for arbitrary Qs, with the same 100000
                ' starting minimum. If every flow is zero, the run stops with a message.
                ChQMax(ChannelNumber) = 0.0!
                ChQMin(ChannelNumber) = 100000.0!
                For ItemIndex = 1 To IdfCount
                    If ChannelRationalFlowTable(ChannelNumber, ItemIndex) > ChQMax(ChannelNumber) Then ChQMax(ChannelNumber) = ChannelRationalFlowTable(ChannelNumber, ItemIndex)
                    If ChannelRationalFlowTable(ChannelNumber, ItemIndex) < ChQMin(ChannelNumber) And ChannelRationalFlowTable(ChannelNumber, ItemIndex) > 0.0 Then ChQMin(ChannelNumber) = ChannelRationalFlowTable(ChannelNumber, ItemIndex)
                Next ItemIndex
                If ChQMax(ChannelNumber) <= 0.0 Then
                    ChQMax(ChannelNumber) = 0.0
                    ChQMin(ChannelNumber) = 0.0
                    ChQIncr(ChannelNumber) = 0
                    Msg = "Undefined Qs. Please check runoff data."
                    MessageBox.Show(Msg, "Rational Method Data Error")
                    Exit Sub
                End If
        End Select

        ' Adds the lower bound for the known depth; the upper bound was already checked inside the
        ' Select.
        If ChMethod(ChannelNumber) = 2 And (ChKnownD(ChannelNumber) > ChDepthDia(ChannelNumber) Or ChKnownD(ChannelNumber) <= 0.0) Then
            Msg = "Invalid Known Depth"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub

        End If

        ''// compute stage and channel charcteristics
        Cursor = Cursors.Wait
        ' ErrorCalcStop is cleared before ComputeChCoords so that only a failure raised by that
        ' call skips the computation. The wait cursor is restored to the arrow on both branches.
        ErrorCalcStop = False
        ComputeChCoords()

        If Not ErrorCalcStop Then
            '''''' zero out arrays

            For ItemIndex = 1 To MaxPts
                ' Rows 1 to MaxPts are cleared so no rows from an earlier, longer run survive. Row
                ' 0 is the row each result is read from and is not cleared here.
                ChannelFlowTable(ChannelNumber, ItemIndex) = 0.0!
                ChannelCompositeNTable(ChannelNumber, ItemIndex) = 0.0!
                ChDepth(ChannelNumber, ItemIndex) = 0.0!
                ChArea(ChannelNumber, ItemIndex) = 0.0!
                ChannelVelocityTable(ChannelNumber, ItemIndex) = 0.0!
                ChannelWettedPerimeterTable(ChannelNumber, ItemIndex) = 0.0!
                ChannelCriticalDepthTable(ChannelNumber, ItemIndex) = 0.0!
                ChTopWid(ChannelNumber, ItemIndex) = 0.0!
                ChannelEglTable(ChannelNumber, ItemIndex) = 0.0!
            Next ItemIndex

            ErrorCalcStop = False
            ErrorHGL = False
            ChCurrentCalc(ChannelNumber) = False

            Dim Q0 As Single
            Dim PtCount As Integer
            Dim DQ As Single
            Dim QowQ0 As Single
            PtCount = 0
            Q0 = 0

            Select Case ChMethod(ChannelNumber)
                Case 0 '//equal increment
                    PtCount = 0
                    ' Here the argument to ComputeChannel is a depth, not a flow: the total depth
                    ' is split into ChQIncr equal steps. With depth 2 and ChQIncr 10, DQ is 0.2
                    ' and depths 0.2, 0.4 ... 2.0 are computed. The extra 0.001 on the limit keeps
                    ' the last step at full depth despite single-precision rounding of the running
                    ' sum.
                    Q0 = ChDepthDia(ChannelNumber)
                    DQ = Q0 / ChQIncr(ChannelNumber)
                    For TempY As Single = DQ To Q0 + 0.001 Step DQ
                        If TempY > 0.0 Then
                            ComputeChannel(TempY)
                            If Not ErrorCalcStop Then
                                ChCurrentCalc(ChannelNumber) = True
                                PtCount += 1
                                ' Row 0 holds the result of the call just made. It is copied to
                                ' the next row so that row 0 can be reused by the following step.
                                ChannelCompositeNTable(ChannelNumber, PtCount) = ChannelCompositeNTable(ChannelNumber, 0)
                                ChannelFlowTable(ChannelNumber, PtCount) = ChannelFlowTable(ChannelNumber, 0)
                                ChDepth(ChannelNumber, PtCount) = ChDepth(ChannelNumber, 0)
                                ChArea(ChannelNumber, PtCount) = ChArea(ChannelNumber, 0)
                                ChannelVelocityTable(ChannelNumber, PtCount) = ChannelVelocityTable(ChannelNumber, 0)
                                ChannelWettedPerimeterTable(ChannelNumber, PtCount) = ChannelWettedPerimeterTable(ChannelNumber, 0)
                                ChannelCriticalDepthTable(ChannelNumber, PtCount) = ChannelCriticalDepthTable(ChannelNumber, 0)
                                ChTopWid(ChannelNumber, PtCount) = ChTopWid(ChannelNumber, 0)
                                ChannelEglTable(ChannelNumber, PtCount) = ChannelEglTable(ChannelNumber, 0)

                            Else
                                ' A failing step adds no row: the channel stays marked current, the
                                ' loop ends and the rows already computed are kept.
                                ErrorCalcStop = False
                                ChCurrentCalc(ChannelNumber) = True
                                NPointsCh(ChannelNumber) = PtCount
                                Exit For
                            End If
                        End If
                    Next

                    ' The discharge range is read back from the first and last computed rows.
                    ' Math.Max keeps the index at 1 when no step succeeded, which gives a range of
                    ' 0 to 0 from the cleared rows.
                    ChQMin(ChannelNumber) = ChannelFlowTable(ChannelNumber, 1)
                    ChQMax(ChannelNumber) = ChannelFlowTable(ChannelNumber, Math.Max(PtCount, 1))

                Case 1  '//specified Q
                    ' The flow is preset in row 0 and ComputeChannel is called with 0, unlike the
                    ' depth argument of the equal-increment case.
                    ChannelFlowTable(ChannelNumber, 0) = ChQMax(ChannelNumber)
                    QowQ0 = 0.0!
                    PtCount = 1
                    ComputeChannel(QowQ0)  '//compute with QowQo=0.0

                    If Not ErrorCalcStop Then
                        ChCurrentCalc(ChannelNumber) = True
                        ChannelCompositeNTable(ChannelNumber, PtCount) = ChannelCompositeNTable(ChannelNumber, 0)
                        ChannelFlowTable(ChannelNumber, PtCount) = ChannelFlowTable(ChannelNumber, 0)
                        ChDepth(ChannelNumber, PtCount) = ChDepth(ChannelNumber, 0)
                        ChArea(ChannelNumber, PtCount) = ChArea(ChannelNumber, 0)
                        ChannelVelocityTable(ChannelNumber, PtCount) = ChannelVelocityTable(ChannelNumber, 0)
                        ChannelWettedPerimeterTable(ChannelNumber, PtCount) = ChannelWettedPerimeterTable(ChannelNumber, 0)
                        ChannelCriticalDepthTable(ChannelNumber, PtCount) = ChannelCriticalDepthTable(ChannelNumber, 0)
                        ChTopWid(ChannelNumber, PtCount) = ChTopWid(ChannelNumber, 0)
                        ChannelEglTable(ChannelNumber, PtCount) = ChannelEglTable(ChannelNumber, 0)

                    Else
                        ErrorCalcStop = False
                        ' On failure the channel is marked not current. PtCount stays 1 here and
                        ' becomes NPointsCh below, with row 1 left cleared.
                        ChCurrentCalc(ChannelNumber) = False
                    End If

                    ' Min and max are both the specified flow, and the increment is zeroed because
                    ' only one point exists.
                    ChQMin(ChannelNumber) = ChQMax(ChannelNumber)
                    ChQIncr(ChannelNumber) = 0

                Case 2  '''''known depth
                    ''''''set discharge = 0.0
                    ChannelFlowTable(ChannelNumber, 0) = 0.0!
                    ' Here the preset flow is zero and the known depth is the argument to
                    ' ComputeChannel.
                    QowQ0 = ChKnownD(ChannelNumber)

                    PtCount = 1
                    ComputeChannel(QowQ0)

                    If Not ErrorCalcStop Then
                        ChCurrentCalc(ChannelNumber) = True

                        ChannelCompositeNTable(ChannelNumber, PtCount) = ChannelCompositeNTable(ChannelNumber, 0)
                        ChannelFlowTable(ChannelNumber, PtCount) = ChannelFlowTable(ChannelNumber, 0)
                        ChDepth(ChannelNumber, PtCount) = ChDepth(ChannelNumber, 0)
                        ChArea(ChannelNumber, PtCount) = ChArea(ChannelNumber, 0)
                        ChannelVelocityTable(ChannelNumber, PtCount) = ChannelVelocityTable(ChannelNumber, 0)
                        ChannelWettedPerimeterTable(ChannelNumber, PtCount) = ChannelWettedPerimeterTable(ChannelNumber, 0)
                        ChannelCriticalDepthTable(ChannelNumber, PtCount) = ChannelCriticalDepthTable(ChannelNumber, 0)
                        ChTopWid(ChannelNumber, PtCount) = ChTopWid(ChannelNumber, 0)
                        ChannelEglTable(ChannelNumber, PtCount) = ChannelEglTable(ChannelNumber, 0)

                    Else
                        ErrorCalcStop = False
                        ChCurrentCalc(ChannelNumber) = False
                    End If

                    ' Both ends of the range come from the single row. After a failed call, row 1
                    ' is still cleared, so the range is 0 to 0.
                    ChQMin(ChannelNumber) = ChannelFlowTable(ChannelNumber, 1)
                    ChQMax(ChannelNumber) = ChannelFlowTable(ChannelNumber, 1)
                    ChQIncr(ChannelNumber) = 0

                Case 3, 4 '''' arbitrary Qs / Rational
                    ' Methods 3 and 4 share one loop. UserQIndex walks the user table up to
                    ' MaxUserQs, or the rational table up to IdfCount. Entries not above zero are
                    ' skipped without using a row, and each positive flow is preset in row 0 and
                    ' computed with argument 0. For example, entries of 8, 0 and 15 yield two
                    ' rows, for 8 and 15.
                    Dim UserQIndex As Integer = 0
                    PtCount = 0
                    QowQ0 = 0.0!
                    Dim TempQ As Single
                    Do
                        If ChMethod(ChannelNumber) = 3 Then
                            If UserQIndex >= MaxUserQs Then Exit Do
                            TempQ = ChUserQs(UserQIndex + 1, ChannelNumber)
                        Else
                            If UserQIndex >= IdfCount Then Exit Do
                            TempQ = ChannelRationalFlowTable(ChannelNumber, UserQIndex + 1)
                        End If
                        UserQIndex += 1

                        If TempQ > 0.0 Then
                            ChannelFlowTable(ChannelNumber, 0) = TempQ
                            ComputeChannel(QowQ0)  ''compute with QowQo=0.0

                            If Not ErrorCalcStop Then
                                ChCurrentCalc(ChannelNumber) = True
                                PtCount += 1
                                ChannelCompositeNTable(ChannelNumber, PtCount) = ChannelCompositeNTable(ChannelNumber, 0)
                                ChannelFlowTable(ChannelNumber, PtCount) = ChannelFlowTable(ChannelNumber, 0)
                                ChDepth(ChannelNumber, PtCount) = ChDepth(ChannelNumber, 0)
                                ChArea(ChannelNumber, PtCount) = ChArea(ChannelNumber, 0)
                                ChannelVelocityTable(ChannelNumber, PtCount) = ChannelVelocityTable(ChannelNumber, 0)
                                ChannelWettedPerimeterTable(ChannelNumber, PtCount) = ChannelWettedPerimeterTable(ChannelNumber, 0)
                                ChannelCriticalDepthTable(ChannelNumber, PtCount) = ChannelCriticalDepthTable(ChannelNumber, 0)
                                ChTopWid(ChannelNumber, PtCount) = ChTopWid(ChannelNumber, 0)
                                ChannelEglTable(ChannelNumber, PtCount) = ChannelEglTable(ChannelNumber, 0)

                            Else
                                ErrorCalcStop = False
                                ChCurrentCalc(ChannelNumber) = True
                                NPointsCh(ChannelNumber) = PtCount
                                Exit Do
                            End If
                        End If
                    Loop
            End Select

            ' The final point count is PtCount capped at MaxPts, and it replaces any count set
            ' inside the loops. The grids and plot are then refreshed from the new rows.
            NPointsCh(ChannelNumber) = PtCount
            If NPointsCh(ChannelNumber) > MaxPts Then NPointsCh(ChannelNumber) = MaxPts
            Cursor = Cursors.Arrow
            UpdateChInputGrid()
            UpdateChOutputGrid()
            UpdateChPlotData(1)
            PlotDirectorCh()
        Else
            Cursor = Cursors.Arrow
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the output grid for the current channel with one row per computed point plus one.
    ''' It expects the grid to already have at least nine columns and two column-header rows, since
    ''' it writes header cells 0 to 8 in both rows. The first header row names each quantity and the
    ''' second shows its unit.
    ''' </summary>
    Public Sub SetupChOutputGrid()
        ChOutputGrid.Rows.Clear()
        For ItemIndex = 1 To NPointsCh(ChannelNumber) + 1
            ChOutputGrid.Rows.Add(New Row)
        Next
        Dim r As Row
        r = ChOutputGrid.ColumnHeaders.Rows(0)
        r.AllowMerging = True
        ChOutputGrid.Marquee.StrokeThickness = 1.0#
        ChOutputGrid.IsReadOnly = True

        With ChOutputGrid
            .ColumnHeaders.Rows(0).Height = "22"
            .ColumnHeaders.Rows(0).AllowMerging = True
            .ColumnHeaders.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            ' Header row 0 allows merging, and columns 0 and 1 share the heading Discharge.
            .ColumnHeaders(0, 0) = "Discharge"
            .ColumnHeaders(0, 1) = "Discharge"
            .ColumnHeaders(0, 2) = "Depth"
            .ColumnHeaders(0, 3) = "Area"
            .ColumnHeaders(0, 4) = "Velocity"
            .ColumnHeaders(0, 5) = "Wetted Perim"
            .ColumnHeaders(0, 6) = "Critical Depth"
            .ColumnHeaders(0, 7) = "Top Width"
            .ColumnHeaders(0, 8) = "Energy"

            .ColumnHeaders.Rows(1).Height = "22"
            .ColumnHeaders.Rows(1).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = "Ret Pd"
            .ColumnHeaders(1, 1) = "(" & UnitQ & ")"
            .ColumnHeaders(1, 2) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 3) = "(" & UnitArea & ")"
            .ColumnHeaders(1, 4) = "(" & UnitVel & ")"
            .ColumnHeaders(1, 5) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 6) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 7) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 8) = "(" & UnitFeet & ")"
            For ItemIndex = 0 To ChOutputGrid.Columns.Count - 1
                .Columns(ItemIndex).Width = New GridLength(75.0)
                .Columns(ItemIndex).HorizontalAlignment = Windows.HorizontalAlignment.Center
            Next ItemIndex

            ' Columns 5 and 6 are widened to 100 after the loop set every column to 75, to fit
            ' their longer headings.
            ChOutputGrid.Columns(5).Width = New GridLength(100.0)
            ChOutputGrid.Columns(6).Width = New GridLength(100.0)
        End With

        ' A trailing column with star width takes up any leftover width, with a minimum of 10. It
        ' is added after the width loop, so it keeps its star width.
        ChOutputGrid.Columns.Add(New Column)
        ChOutputGrid.Columns(ChOutputGrid.Columns.Count - 1).MinWidth = 10.0
        ChOutputGrid.Columns(ChOutputGrid.Columns.Count - 1).Width = New GridLength(1.0, GridUnitType.Star)
    End Sub

    ''' <summary>
    ''' Asks for confirmation before clearing; only Yes reaches ClearChannel.
    ''' </summary>
    Private Sub ButChClr_Click(sender As Object, e As RoutedEventArgs) Handles ButChClr.Click
        Msg = "Clear data for Channel " & Format(ChannelNumber, "#0") & "?"
        Dim MsgResult = MessageBox.Show(Msg, "Delete Channel", MessageBoxButton.YesNo, MessageBoxImage.Question)
        Select Case MsgResult
            Case Windows.MessageBoxResult.No
                Exit Sub
            Case Windows.MessageBoxResult.Yes
                ClearChannel()
        End Select
    End Sub

    ''' <summary>
    ''' The list menu clears the current channel without asking.
    ''' </summary>
    Private Sub MenuClearChList_Click(sender As Object, e As RoutedEventArgs) Handles MenuClearChList.Click
        ClearChannel()
    End Sub

    ''' <summary>
    ''' Resets every input and result of the current channel to its empty state. ChQIncr returns to
    ''' 10, the same default ButChOk_Click applies to an increment below 1. The loops start at index
    ''' 0, so row 0 of the result tables and entry 0 of the user tables are cleared too. The file is
    ''' then marked as needing a save, and the grids, list and plot are refreshed.
    ''' </summary>
    Public Sub ClearChannel()
        ' An empty name makes the next OK click assign the default name.
        ChannelId(ChannelNumber) = ""
        ChCurrentCalc(ChannelNumber) = False
        NPointsCh(ChannelNumber) = 0
        ChType(ChannelNumber) = 0
        ChBWidth(ChannelNumber) = 0.0!
        SideSlopeL(ChannelNumber) = 0.0!
        SideSlopeR(ChannelNumber) = 0.0!
        ChDepthDia(ChannelNumber) = 0.0!
        ChSlinv(ChannelNumber) = 0.0!
        ChannelManningN(ChannelNumber) = 0.0!
        ChMethod(ChannelNumber) = 0
        ChQMin(ChannelNumber) = 0.0!
        ChQMax(ChannelNumber) = 0.0!
        ChQIncr(ChannelNumber) = 10
        DAreaCh(ChannelNumber) = 0.0!
        ChannelRunoffCoefficient(ChannelNumber) = 0.0!
        ChannelTimeOfConcentration(ChannelNumber) = 0.0!
        ChKnownD(ChannelNumber) = 0.0!
        For ItemIndex = 0 To MaxUserPts
            StationElevation(ItemIndex, 0, ChannelNumber) = 0.0!
            StationElevation(ItemIndex, 1, ChannelNumber) = 0.0!
            ChannelUserManningN(ItemIndex, ChannelNumber) = 0.0!
        Next ItemIndex
        For ItemIndex = 0 To MaxUserQs
            ChUserQsID(ItemIndex, ChannelNumber) = ""
            ChUserQs(ItemIndex, ChannelNumber) = 0.0!
        Next ItemIndex
        ChInvEl(ChannelNumber) = 0.0!
        CompNV(ChannelNumber) = 0.0!

        For ItemIndex = 0 To MaxPts
            ChannelFlowTable(ChannelNumber, ItemIndex) = 0.0!
            ChannelCompositeNTable(ChannelNumber, ItemIndex) = 0.0!
            ChDepth(ChannelNumber, ItemIndex) = 0.0!
            ChArea(ChannelNumber, ItemIndex) = 0.0!
            ChannelVelocityTable(ChannelNumber, ItemIndex) = 0.0!
            ChannelWettedPerimeterTable(ChannelNumber, ItemIndex) = 0.0!
            ChannelCriticalDepthTable(ChannelNumber, ItemIndex) = 0.0!
            ChTopWid(ChannelNumber, ItemIndex) = 0.0!
            ChannelEglTable(ChannelNumber, ItemIndex) = 0.0!
        Next ItemIndex
        INeedSaved = True

        UpdateChInputGrid()
        UpdateChOutputGrid()
        UpdateChList()
        PlotDirectorCh()
    End Sub
    ''' <summary>
    ''' Ignored until the window has loaded. Only the source channel number is recorded and pasting
    ''' is enabled; no channel data is copied at this point.
    ''' </summary>
    Private Sub MenuCopyChList_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyChList.Click
        If Not Me.IsLoaded Then Exit Sub
        CopyChNo = ChannelNumber
        MenuPasteChList.IsEnabled = True
    End Sub
End Class
